Namespace Authentic.Rao.Aglae.Text.RichText

    ''' <summary>
    ''' Une feuille de styles AGLAE. Elle peut dériver d'une feuille parente : un nom absent de la
    ''' feuille est cherché dans la parente, et un style de la parente y est adapté par
    ''' <see cref="GetStyleAdapteOf"/>.
    ''' </summary>
    Public Class StyleSheet

        Private ReadOnly _styles As New Dictionary(Of String, Style)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly _ordre As New List(Of String)
        Private _maxLevelCombinedStyles As Integer?

        Public Sub New(ByVal name As String, ByVal parent As StyleSheet)
            Me.Name = name
            Me.Parent = parent
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Parent As StyleSheet

        ''' <summary>
        ''' Nombre de niveaux de styles combinés dans la mise en forme d'un texte converti :
        ''' 1 = le style du paragraphe seul, 2 = le style du paragraphe puis le style de caractère
        ''' du texte (sa couleur par exemple). Sans valeur propre, celle de la feuille parente,
        ''' sinon 1.
        ''' </summary>
        Public Property MaxLevelCombinedStyles As Integer
            Get
                If _maxLevelCombinedStyles.HasValue Then Return _maxLevelCombinedStyles.Value
                If Parent IsNot Nothing Then Return Parent.MaxLevelCombinedStyles
                Return 1
            End Get
            Set(value As Integer)
                _maxLevelCombinedStyles = value
            End Set
        End Property

        ''' <summary>Les styles visibles de la feuille : les siens, puis ceux de la parente qu'elle ne redéfinit pas.</summary>
        Public ReadOnly Iterator Property Styles As IEnumerable(Of Style)
            Get
                Dim vus As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                Dim f As StyleSheet = Me
                While f IsNot Nothing
                    For Each nom In f._ordre
                        If vus.Add(nom) Then Yield f._styles(nom)
                    Next
                    f = f.Parent
                End While
            End Get
        End Property

        ''' <summary>Le style de ce nom, de la feuille ou de ses parentes ; Nothing s'il n'existe pas.</summary>
        Public Function GetStyle(ByVal name As String) As Style
            Dim s As Style = Nothing
            If name IsNot Nothing AndAlso _styles.TryGetValue(name, s) Then Return s
            Return Parent?.GetStyle(name)
        End Function

        ''' <summary>Ajoute ou remplace le style de ce nom dans la feuille.</summary>
        Public Function AddStyle(ByVal style As Style) As Style
            If Not _styles.ContainsKey(style.Name) Then _ordre.Add(style.Name)
            _styles(style.Name) = style
            Return style
        End Function

        ''' <summary>
        ''' Le style de cette feuille qui adapte <paramref name="style"/> : il est créé au premier
        ''' appel, sous le même nom, sans propriété propre (tout vient du style adapté).
        ''' </summary>
        Public Function GetStyleAdapteOf(ByVal style As Style) As Style
            Dim s As Style = Nothing
            If _styles.TryGetValue(style.Name, s) AndAlso s.Adapte Is style Then Return s
            Return AddStyle(New Style(style.Name, style.IsCharacterStyle) With {.Adapte = style})
        End Function

    End Class

End Namespace
