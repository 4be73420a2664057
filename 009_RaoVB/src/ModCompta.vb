' Passes the given text straight to SetClipTxt for the clipboard.
Imports Common.Logging

Module ModCompta
    Private log As ILog = LogManager.GetLogger(GetType(ModCompta))

    Function ToClipboard(ByVal aClipTxt As String) As Integer

        SetClipTxt(aClipTxt)

    End Function

  
End Module
