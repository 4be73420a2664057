' Opens a document in Word, WordPad or Notepad. Each function first creates an empty file at the
' given path if none exists, then starts the editor with that path and returns at once without
' waiting for it.
Imports Authentic.Rao.Aglae
Module ModEdit
    Dim log As Common.Logging.ILog = Common.Logging.LogManager.GetLogger(GetType(ModEdit))
    Public Function OpenDocWord(ByVal aDocName As String) As Integer
        If System.IO.File.Exists(aDocName) = False Then
            System.IO.File.Create(aDocName).Close()
        End If
        Dim vProc As New System.Diagnostics.Process()
        vProc.StartInfo.FileName = "Winword.exe"
        ' Quoting passes a path containing spaces as a single argument.
        vProc.StartInfo.Arguments = """" & aDocName & """"
        vProc.Start()
        ' The result is always 1; a failed Process.Start raises an exception rather than returning
        ' another value.
        OpenDocWord = 1
    End Function
    Public Function OpenDocWordPad(ByVal aDocName As String) As Integer
        If System.IO.File.Exists(aDocName) = False Then
            System.IO.File.Create(aDocName).Close()
        End If
        Dim vProc As New System.Diagnostics.Process()
        vProc.StartInfo.FileName = "Wordpad.exe"
        vProc.StartInfo.Arguments = """" & aDocName & """"
        vProc.Start()
        OpenDocWordPad = 1
    End Function
    Public Function OpenDocNotePad(ByVal aDocName As String) As Integer
        If System.IO.File.Exists(aDocName) = False Then
            System.IO.File.Create(aDocName).Close()
        End If
        Dim vProc As New System.Diagnostics.Process()
        vProc.StartInfo.FileName = "Notepad.exe"
        vProc.StartInfo.Arguments = """" & aDocName & """"
        vProc.Start()
        OpenDocNotePad = 1
    End Function
End Module
