Imports System.IO
Imports System.Text

Namespace Authentic.Rao.IO.Text.RichText

    ''' <summary>
    ''' Un document RTF en mémoire : l'en-tête (jeu de caractères, feuille de styles) et le corps
    ''' (sections de paragraphes de texte et de tableaux). Il se construit par le code, se lit d'un
    ''' texte RTF et s'enregistre en RTF que Word et les autres lecteurs RTF ouvrent.
    ''' </summary>
    Partial Public Class RichTextFormat

        ''' <summary>Un document vide, sans section ; <paramref name="newLine"/> sépare les paragraphes dans le texte ajouté.</summary>
        Public Sub New(ByVal newLine As String)
            Me.NewLine = If(String.IsNullOrEmpty(newLine), vbCrLf, newLine)
            Header = New HeaderGroup()
            Document = New DocumentGroup(Me)
        End Sub

        ''' <summary>Le document que décrit le texte RTF lu.</summary>
        Public Sub New(ByVal reader As TextReader)
            Me.New(vbCrLf)
            RtfParser.Parse(reader.ReadToEnd(), Me)
        End Sub

        Public ReadOnly Property NewLine As String
        Public ReadOnly Property Header As HeaderGroup
        Public ReadOnly Property Document As DocumentGroup

        ''' <summary>Écrit le document en RTF.</summary>
        Public Sub Save(ByVal writer As TextWriter, Optional ByVal options As SaveOptions = Nothing)
            RtfWriter.Write(Me, writer, If(options, New SaveOptions()))
        End Sub

        ''' <summary>Enregistre le document en RTF dans le fichier, qu'il remplace.</summary>
        Public Sub SaveAs(ByVal file As FileInfo, Optional ByVal options As SaveOptions = Nothing)
            ' Le RTF écrit n'a que des caractères ASCII : les autres y sont codés (\'e9, \u8364?).
            Using w As New StreamWriter(file.FullName, False, Encoding.ASCII)
                Save(w, options)
            End Using
            file.Refresh()
        End Sub

        Public Class SaveOptions

            Public ReadOnly Property StyleSheetSaveOptions As New StyleSheetSaveOptionsGroup

            Public Class StyleSheetSaveOptionsGroup
                ''' <summary>
                ''' True : chaque style de la feuille de styles est écrit avec sa mise en forme ;
                ''' False : avec son seul nom (la mise en forme reste écrite sur chaque texte).
                ''' </summary>
                Public Property SaveFormattingProperties As Boolean
            End Class

        End Class

    End Class

End Namespace
