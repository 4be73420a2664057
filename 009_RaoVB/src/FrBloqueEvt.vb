Imports Common.Logging

''' <summary>
''' Notice that ModWord.StartBloqueEvt shows while a step must not be interrupted by the user, and
''' StopBloqueEvt hides and disposes.
''' </summary>
Public Class FrBloqueEvt

    Private Shared log As ILog = LogManager.GetLogger(GetType(FrBloqueEvt))

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
