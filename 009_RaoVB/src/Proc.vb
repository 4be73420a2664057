''' <summary>
''' One opening of a deed in Access.xml: the file, its container, folder and sub-folder, the
''' process id, and the entry and exit times as dd/MM/yyyy HH:mm:ss ("" until stamped).
''' </summary>
Public Class Proc

    Public Cont As String
    Public Dos As String
    Public SDos As String
    Public Pid As String
    Public File As String
    Public Entree As String
    Public Sortie As String

End Class
