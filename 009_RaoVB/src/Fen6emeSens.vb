' Holds only a logger shared by the whole class and defines no other members.
Imports System.Windows.Forms
Imports Common.Logging

Public Class Fen6emeSens
    Private Shared log As ILog = LogManager.GetLogger(GetType(Fen6emeSens))

End Class
