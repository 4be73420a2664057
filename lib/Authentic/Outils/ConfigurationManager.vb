Namespace Authentic.Outils

    ''' <summary>
    ''' La configuration courante du poste : celle que Authentic.Configuration.AppConfig.Configuration.Load
    ''' a lue, ou les valeurs par défaut avant le premier chargement.
    ''' </summary>
    Public Class ConfigurationManager

        Public Shared Property Configuration As New Global.Authentic.Configuration.AppConfig.Configuration()

    End Class

End Namespace
