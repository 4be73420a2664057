Imports System.Configuration

Module ModUtile

    ''' <summary>
    ''' Lit une clé des appSettings du fichier de configuration du programme hôte (son .exe.config).
    ''' Une clé absente donne Nothing.
    ''' </summary>
    Public Function GetConfig(ByVal aKeyName As String) As String
        ' Le fichier est ouvert lui-même : sous Mono, une fois un SoapHttpClientProtocol construit,
        ' ConfigurationManager.AppSettings passe par la configuration web de System.Web et ne voit
        ' plus celle du programme.
        Dim vParam As KeyValueConfigurationElement = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).AppSettings.Settings(aKeyName)
        If vParam Is Nothing Then Return Nothing
        Return vParam.Value
    End Function

End Module
