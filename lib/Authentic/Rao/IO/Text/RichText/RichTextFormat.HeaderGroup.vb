Imports System.Text

Namespace Authentic.Rao.IO.Text.RichText

    Partial Public Class RichTextFormat

        ''' <summary>L'en-tête RTF : jeu de caractères et feuille de styles.</summary>
        Public Class HeaderGroup

            Public ReadOnly Property CharacterSet As New CharacterSetGroup
            Public ReadOnly Property StyleSheet As New StyleSheetGroup

            ''' <summary>Le jeu de caractères du document (\ansicpg), 1252 par défaut.</summary>
            Public Class CharacterSetGroup

                Public Property CodePage As Integer = 1252

                Public ReadOnly Property Encoding As Encoding
                    Get
                        Try
                            Return Encoding.GetEncoding(CodePage)
                        Catch ex As Exception
                            Return Encoding.GetEncoding("iso-8859-1")
                        End Try
                    End Get
                End Property

            End Class

            ''' <summary>Une police, désignée par son nom.</summary>
            Public Class FontInfo

                Public Sub New(ByVal name As String)
                    Me.Name = name
                End Sub

                Public ReadOnly Property Name As String

            End Class

            ''' <summary>La feuille de styles RTF (\stylesheet).</summary>
            Public Class StyleSheetGroup

                Public Sub New()
                    BuiltInStyles = New BuiltInStylesGroup(Me)
                End Sub

                Public ReadOnly Property Styles As New List(Of StyleGroup)
                Public ReadOnly Property BuiltInStyles As BuiltInStylesGroup

                ''' <summary>Le style de ce nom, Nothing s'il n'y est pas.</summary>
                Public Function GetStyle(ByVal name As String) As StyleGroup
                    Return Styles.FirstOrDefault(Function(s) String.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase))
                End Function

                ''' <summary>Ajoute un style, numéroté après les autres si <paramref name="number"/> est Nothing.</summary>
                Public Function AddStyle(ByVal name As String, ByVal isCharacterStyle As Boolean, Optional ByVal number As Integer? = Nothing) As StyleGroup
                    Dim n As Integer = If(number, If(Styles.Count = 0, 0, Styles.Max(Function(s) s.Number) + 1))
                    Dim st As New StyleGroup(name, isCharacterStyle, n)
                    Styles.Add(st)
                    Return st
                End Function

                ''' <summary>Un style : paragraphe (\sN) ou caractère (\csN), et sa mise en forme.</summary>
                Public Class StyleGroup

                    Public Sub New(ByVal name As String, ByVal isCharacterStyle As Boolean, ByVal number As Integer)
                        Me.Name = name
                        Me.IsCharacterStyle = isCharacterStyle
                        Me.Number = number
                    End Sub

                    Public ReadOnly Property Name As String
                    Public ReadOnly Property IsCharacterStyle As Boolean
                    Public ReadOnly Property Number As Integer
                    ''' <summary>Le style dont celui-ci reprend la mise en forme non définie (\sbasedon).</summary>
                    Public Property BasedOn As StyleGroup
                    Public Property CharacterFormatting As New DocumentGroup.CharacterFormattingGroup
                    Public Property ParagraphFormatting As New DocumentGroup.ParagraphGroup.ParagraphFormattingGroup

                    ''' <summary>Une mise en forme nouvelle, de ce style, sans rien de plus.</summary>
                    Public Function InstantiateFormat() As DocumentGroup.FormattingGroup
                        Return New DocumentGroup.FormattingGroup(Me)
                    End Function

                    Public Overrides Function ToString() As String
                        Return Name
                    End Function

                End Class

                Public Class BuiltInStylesGroup

                    Private ReadOnly _owner As StyleSheetGroup

                    Friend Sub New(ByVal owner As StyleSheetGroup)
                        _owner = owner
                    End Sub

                    ''' <summary>Le style Normal, ajouté à la feuille s'il n'y est pas.</summary>
                    Public ReadOnly Property Normal As StyleGroup
                        Get
                            Return If(_owner.GetStyle("Normal"), _owner.AddStyle("Normal", False))
                        End Get
                    End Property

                End Class

            End Class

        End Class

    End Class

End Namespace
