Imports System.Configuration

Module ModUtile

    ''' <summary>
    ''' Lit une clé des appSettings de la configuration du programme hôte (son .exe.config).
    ''' Une clé absente donne Nothing.
    ''' </summary>
    Public Function GetConfig(ByVal aKeyName As String) As String
        Return ConfigurationManager.AppSettings(aKeyName)
    End Function

End Module
