' Stand-in for Visual Basic's GetObject with a file name (Microsoft.VisualBasic.Interaction.GetObject),
' which binds the file through COM: Mono has no COM, and its runtime answers every such call with
' error 429. RaoVB's unqualified calls reach this one first. As COM binds a file, the program the
' file belongs to (Word, for RaoVB's documents) gives the document of that file, opened for the
' call in a Word that does not show.
Module ModGetObject

    ''' <summary>The Word document of the file PathName; an error when Word cannot open it.</summary>
    Public Function GetObject(ByVal PathName As String) As Object
        Return CType(CreateObject("Word.Application"), Microsoft.Office.Interop.Word.Application).Documents.Open(PathName)
    End Function

End Module
