' Reads a fixed configuration file on every call and returns the value of the first appSettings
' entry whose key matches exactly.
Imports Authentic.Configuration
Imports Common.Logging

Module ModConfig
    Dim log As ILog = LogManager.GetLogger(GetType(ModConfig))

    Public gAuthenticConfig As configuration

    Public Function GetAuthenticConfig(aKeyName As String) As String

        Try
            gAuthenticConfig = DeSerializeObjectUtf8("C:\Fichorga\Authentic.Config", GetType(configuration))

            If gAuthenticConfig IsNot Nothing Then
                Dim ind As Integer

                For ind = 0 To gAuthenticConfig.appSettings.Length - 1

                    ' Case-sensitive match; later duplicate keys are ignored.
                    If gAuthenticConfig.appSettings(ind).key = aKeyName Then
                        Return gAuthenticConfig.appSettings(ind).value
                    End If
                Next
            End If
        Catch ex As Exception

        End Try

        ' An empty result covers any caught exception, a Nothing configuration, or no matching
        ' key.
        Return ""

    End Function

End Module
