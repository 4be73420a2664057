Imports Asp
Imports System.Reflection
Imports Authentic.Portail
Imports Common.Logging

''' <summary>
'''   Module d'accès à l'ASP
''' </summary>
Module ModAsp

    ''' <summary>
    '''   Id de la session courante
    ''' </summary>
    Public gIdAsp As String

    ''' <summary>
    ''' Token d'accès a l'asp
    ''' </summary>
    Public gToken As AuthenticToken

    ''' <summary>
    '''   Accès à l'asp
    ''' </summary>
    Public gAsp As Asp.AccesAsp

    Private log As Common.Logging.ILog = Common.Logging.LogManager.GetLogger(GetType(ModAsp))

    ''' <summary>
    '''   Initialise l'accès à l'asp
    ''' </summary>
    Public Sub InitAsp()
        gAsp = New Asp.AccesAsp(AccesAsp.GetServeurAuthenticV2() + "/fichiers/", "RaoVBTrace.txt")
        gIdAsp = Asp.AccesAsp.GetIdSessionAuthV2

        ' Built from gAsp.BaseServerUrl, so gAsp must be assigned before this line.
        gToken = New AuthenticToken(gAsp.BaseServerUrl, "YOUR_APPLICATION_ID")
    End Sub

    ''' <summary>
    ''' Normalise les chemins pour l'asp
    ''' </summary>
    Function AspFormatCheminContainers(pCheminFtp As String) As String
        ' Backslashes become slashes first so the prefix removals below can match. Example:
        ' "\\Pelvimex\Dossiers\a" becomes "//Pelvimex/Dossiers/a", then "/Pelvimex/Dossiers/a",
        ' then "/a". Only the three listed casings are stripped.
        Return pCheminFtp.Replace("\", "/") _
                            .Replace("//", "/") _
                            .Replace("./Pelvimex/Dossiers/", "") _
                            .Replace("Pelvimex/Dossiers/", "") _
                            .Replace("Pelvimex/dossiers/", "") _
                            .Replace("pelvimex/dossiers/", "")
    End Function


    ''' <summary>
    '''   Donne le dossier du serveur ftp à partir d'un paramétrage fparam
    ''' </summary>
    Function AspGetServerDirFromFParam(pAiTypeFile As Integer) As String
        Dim lAo As String = ""
        Dim lLogin As String = ""
        Dim lPassword As String = ""
        Dim lChemin As String = ""
        ModFtp.VBGetParamsFtp(lChemin, lAo, lLogin, lPassword, gpxGlo, pAiTypeFile)

        ' The leading "." turns a result that starts with "/" into a relative "./..." path.
        Return "." & AspFormatCheminContainers(lPassword.Replace("\", "/"))
    End Function

End Module
