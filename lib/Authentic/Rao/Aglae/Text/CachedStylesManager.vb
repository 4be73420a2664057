Imports Authentic.Rao.Aglae.Text.RichText

Namespace Authentic.Rao.Aglae.Text

    ''' <summary>
    ''' Cherche les styles dans une feuille de styles, puis dans un gestionnaire de repli s'il y en
    ''' a un, et garde chaque réponse : une clause relit ses styles sans refaire la recherche.
    ''' </summary>
    Public Class CachedStylesManager(Of TStyle As Style)
        Implements IStylesManager(Of TStyle)

        Private ReadOnly _styleSheet As StyleSheet
        Private ReadOnly _parent As IStylesManager(Of TStyle)
        Private ReadOnly _cache As New Dictionary(Of String, TStyle)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(ByVal styleSheet As StyleSheet, ByVal parent As IStylesManager(Of TStyle))
            _styleSheet = styleSheet
            _parent = parent
        End Sub

        Public Function GetStyle(ByVal name As String) As TStyle Implements IStylesManager(Of TStyle).GetStyle
            Dim s As TStyle = Nothing
            If name Is Nothing Then Return Nothing
            If Not _cache.TryGetValue(name, s) Then
                s = TryCast(_styleSheet?.GetStyle(name), TStyle)
                If s Is Nothing AndAlso _parent IsNot Nothing Then s = _parent.GetStyle(name)
                _cache(name) = s
            End If
            Return s
        End Function

    End Class

End Namespace
