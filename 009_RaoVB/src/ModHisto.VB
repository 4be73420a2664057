Module ModHisto

    Private log As Common.Logging.ILog = Common.Logging.LogManager.GetLogger(GetType(ModHisto))

    Sub HistoGetNumVersion(ByVal aTypeVersion As Authentic.Portail.Services.E_HISTO_VERSION, ByRef aVersion As String)
        Try
            WriteTrace("HistoGetNumVersion")
            Dim Reponse As Authentic.Portail.Services.GetVersionReponse
            Dim serv As Authentic.Portail.Services.IHistorisationService = New Authentic.Portail.Services.Rest.HistorisationService(gAsp)
            Reponse = serv.GetNumVersion(aTypeVersion)
            aVersion = Reponse.version
        Catch ex As Exception
            WriteTrace(" ERREUR HistoGetNumVersion : ")
            WriteTraceException(ex)
        End Try
    End Sub


    Sub HistoGetNumVersionActe(ByRef aAJour As Boolean, ByRef aVersion As String)
        Dim FichierActe As String
        WriteTrace("****** HistoBible ****** RECUPERATION DU NUMERO DE VERSION DE L'ACTE ************")
        Try
            If gNumActe Is Nothing OrElse gNumActe = "" Then
                VBGetNameLocal(FichierActe, gpxGlo, 25)
                gNumActe = FichierActe.Substring(FichierActe.LastIndexOf("_") + 1)
                gNumActe = gNumActe.Substring(0, gNumActe.IndexOf("."))
            End If
        Catch ex As Exception
        End Try

        Try
            WriteTrace("HistoGetNumVersionActe" & gNumActe)
            Dim Reponse As Authentic.Portail.Services.GetVersionReponse
            Dim serv As Authentic.Portail.Services.IHistorisationService = New Authentic.Portail.Services.Rest.HistorisationService(gAsp)
            Reponse = serv.GetNumVersionActe(gNumActe)
            aAJour = Reponse.aJour
            aVersion = Reponse.version

            If aAJour Then
                gwNewRao.BtHistoChange.Visible = False
            Else
                gwNewRao.BtHistoChange.Visible = True
            End If

            WriteTrace("****** HistoBible ****** ACTE EN VERSION """ & aVersion & """ ************")
        Catch ex As Exception
            WriteTrace(" ERREUR HistoGetNumVersionActe : ")
            WriteTraceException(ex)

        End Try
        Try
            If System.Version.TryParse(aVersion, gVersionBibleHistoEx) = False Then
                If aVersion.Length = 6 Then
                    Dim NewVersion As String = aVersion
                    NewVersion = NewVersion.Insert(4, ".")
                    NewVersion = NewVersion.Insert(2, ".")
                    gVersionBibleHistoEx = New System.Version(NewVersion)
                End If
            End If
        Catch ex As Exception
            gVersionBibleHistoEx = Authentic.Outils.Versions.J2_2_13
            WriteTraceException(ex)
        End Try
    End Sub

    Sub HistoSetNumVersionActe(ByRef aAJour As Boolean, ByRef aVersion As String)
        Dim FichierActe As String
        WriteTrace("****** HistoBible ****** FORCAGE DU NUMERO DE VERSION DE L'ACTE EN  """ & aVersion & """ ************")
        Try
            If gNumActe Is Nothing OrElse gNumActe = "" Then
                VBGetNameLocal(FichierActe, gpxGlo, 25)
                gNumActe = FichierActe.Substring(FichierActe.LastIndexOf("_") + 1)
                gNumActe = gNumActe.Substring(0, gNumActe.IndexOf("."))
            End If
        Catch ex As Exception
        End Try

        Try
            WriteTrace("HistoSetNumVersionActe" & gNumActe)
            Dim Reponse As Authentic.Portail.Services.GetVersionReponse
            Dim serv As Authentic.Portail.Services.IHistorisationService = New Authentic.Portail.Services.Rest.HistorisationService(gAsp)
            Reponse = serv.SetNumVersionActe(gNumActe, aVersion)
            aAJour = Reponse.aJour
            aVersion = Reponse.version
        Catch ex As Exception
            WriteTrace(" ERREUR HistoSetNumVersionActe : ")
            WriteTraceException(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Records in the deed the Bible version it is now drafted in (FrHisto, after an update).
    ''' </summary>
    Sub HistoSetVersionDoc()
        WriteTrace("HistoSetVersionDoc " & gVersionBibleHisto)
        gActe0Doc.Activate()
        AddVarVersionBibleHistoInDoc(1)
    End Sub

End Module
