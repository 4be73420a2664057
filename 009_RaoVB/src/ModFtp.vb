Option Explicit On
Option Strict On

Imports System.IO
Imports System.Runtime.InteropServices
Imports Common.Logging


Module ModFtp


    Private log As ILog = LogManager.GetLogger(GetType(ModFtp))

    '##############################################################################
    '#  VBGetNameLocal ----------------------------------------------------------
    '# Renvoie de chaine AUTHENTIC_LOCAL
    '0 Distinction WORD / Align
    '1 
    '2 Function
    '3 
    '4 @param asFileName : Nom du fichier(Attention chaine à mémoire allouée)
    '5 @param apxVbCGlo : 
    '7 @date 2010-04-08 : Gestion pb WORD
    '= FIN
    '# VBGetNameLocal --------------------------------------------------------

    Public Function VBGetNameLocal(ByRef asFileName As String, ByRef apxVbCGlo As XVBCGlo, ByRef aA0PT_Code As Integer) As Integer
        Dim psFileName As IntPtr
        Dim lqFileNameLen As Integer
        Dim lcr As Integer

        lqFileNameLen = 255
        psFileName = Marshal.StringToCoTaskMemAnsi(StrDup(256, vbNullChar))

        lcr = ModC.VBCGetNameLocal(lqFileNameLen, psFileName, apxVbCGlo, aA0PT_Code)

        asFileName = Marshal.PtrToStringAnsi(psFileName)

        If Not psFileName.Equals(IntPtr.Zero) Then
            Marshal.FreeCoTaskMem(psFileName)
        End If

        VBGetNameLocal = lcr
    End Function
    '-----------------------------------------------------------  FIN VBGetNameLocal
    '# VBGetNameLocal ------------------------------------------
    '= Renvoie la valeur de AUTHENTIC_LOCAL et sinon le 'C:\Authentic'
    '0 
    '1 
    '2 Function
    '3 #!ByVal apxVbCGlo As XVBCGlo : 
    '4 #!aA0PT_Code : (Non utilisé)
    '5 #!asFileName As String (Retour de Fonction): Valeur de AUTHENTIC_LOCAL
    '6 #!VBGetNameLocal As Integer (Retour de Fonction) : 0 AUTHENTIC_LOCAL a été trouvé C:\Authentic sinon et Share a été renvoyé
    '7 
    '8 @date 2010-04-08 : Gestion pb WORD
    '11 @see : ModC.VBCGetNameLocal Retour de la fonction ModC.VBCGetNameLocal
    '= FIN
    '# VBGetNameLocal ----------------------------------------

    ''' <summary>
    ''' The office's description number aiNum of Fparam.txt (SecFiche: 0 name, 1 street, 2 town).
    ''' </summary>
    Public Function VBGetA0SecFiche(ByRef asText As String, ByRef apxVbCGlo As XVBCGlo, ByVal aiNum As Integer) As Integer
        Dim psText As IntPtr = Marshal.StringToCoTaskMemAnsi(StrDup(256, vbNullChar))
        Dim lcr As Integer = ModC.VBCGetA0SecFiche(255, psText, apxVbCGlo, aiNum)
        asText = Marshal.PtrToStringAnsi(psText)
        Marshal.FreeCoTaskMem(psText)
        Return lcr
    End Function

    '##############################################################################
    '#  VBGetParamsFtp ----------------------------------------------------------
    '# Renvoie le Fichier par defaut
    '0 Distinction WORD / Align
    '1 
    '2 Sub
    '3 
    '7 @param asFileName : Nom du fichier (attention chaine à mémoire allouée)
    '8 @param apxVbCGlo : 
    '9 @param aA0PT_BIBLE : A0PT_BIBLE
    '10 @date 2010-04-08 : Gestion pb WORD
    '= FIN
    '# VBGetParamsFtp --------------------------------------------------------

    Public Sub VBGetParamsFtp(ByRef asFileName As String, ByRef apxVbCGlo As XVBCGlo, ByRef aA0PT_BIBLE As Integer)
        Dim psSrvNom As IntPtr
        Dim psLogin As IntPtr
        Dim psPassword As IntPtr
        Dim psFileName As IntPtr
        Dim vlStrLen As Integer
        Dim lcr As Integer

        vlStrLen = 255
        psSrvNom = Marshal.StringToCoTaskMemAnsi(StrDup(256, vbNullChar))   ' sera libéré par FreeCoTaskMem()

        psLogin = Marshal.StringToCoTaskMemAnsi(StrDup(256, vbNullChar))    ' sera libéré par FreeCoTaskMem()

        psPassword = Marshal.StringToCoTaskMemAnsi(StrDup(256, vbNullChar)) ' sera libéré par FreeCoTaskMem()

        psFileName = Marshal.StringToCoTaskMemAnsi(StrDup(256, vbNullChar)) ' sera libéré par FreeCoTaskMem()

        lcr = ModC.VBCGetParamsFtp(vlStrLen, psSrvNom, psLogin, psPassword, psFileName, apxVbCGlo, aA0PT_BIBLE)

        asFileName = Marshal.PtrToStringAnsi(psFileName)

        If Not psSrvNom.Equals(IntPtr.Zero) Then
            Marshal.FreeCoTaskMem(psSrvNom)
        End If
        If Not psLogin.Equals(IntPtr.Zero) Then
            Marshal.FreeCoTaskMem(psLogin)
        End If
        If Not psPassword.Equals(IntPtr.Zero) Then
            Marshal.FreeCoTaskMem(psPassword)
        End If
        If Not psFileName.Equals(IntPtr.Zero) Then
            Marshal.FreeCoTaskMem(psFileName)
        End If
    End Sub
    '-----------------------------------------------------------  FIN VBGetParamsFtp
    '# VBGetParamsFtp ------------------------------------------
    '= Renvoie le Fichier par defaut
    '0 
    '1 
    '2 Sub
    '3 #!ByVal apxVbCGlo As XVBCGlo : 
    '4 #!ByVal aA0PT_BIBLE As Integer : A0PT_BIBLE
    '5 #!ByRef asFileName As String (Retour de Fonction): Nom du fichier 
    '7 
    '8 @date 2010-04-08 : Gestion pb WORD
    '10 @see : ModC.VBCGetParamsFtp Retour de la fonction ModC.VBCGetParamsFtp
    '= FIN
    '# VBGetParamsFtp ----------------------------------------

    '##############################################################################
    '#  VBGetParamsFtp ----------------------------------------------------------
    '# Renvoie le Server,Login,password et Fichier par defautLe nom du fichier
    '0 Distinction WORD / Align
    '1 
    '2 Sub
    '3 
    '4 @param asSrvNom : Server
    '5 @param asLogin As String
    '6 @param asPassword As String
    '7 @param asFileName : Nom du fichier (attention chaine à mémoire allouée)
    '8 @param apxVbCGlo : 
    '9 @param aA0PT_BIBLE : A0PT_BIBLE
    '0 @date 2010-06-14
    '= FIN
    '# VBGetParamsFtp --------------------------------------------------------
    Public Sub VBGetParamsFtp(ByRef aSrvNom As String, ByRef asLogin As String, ByRef asPassword As String, ByRef asFileName As String, ByRef apxVbCGlo As XVBCGlo, ByRef aA0PT_BIBLE As Integer)
        Dim psSrvNom As IntPtr
        Dim psLogin As IntPtr
        Dim psPassword As IntPtr
        Dim psFileName As IntPtr
        Dim vlStrLen As Integer
        Dim lcr As Integer

        vlStrLen = 255
        psSrvNom = Marshal.StringToCoTaskMemAnsi(StrDup(256, vbNullChar))
        psLogin = Marshal.StringToCoTaskMemAnsi(StrDup(256, vbNullChar))
        psPassword = Marshal.StringToCoTaskMemAnsi(StrDup(256, vbNullChar))
        psFileName = Marshal.StringToCoTaskMemAnsi(StrDup(256, vbNullChar))   ' sera libéré par FreeCoTaskMem()

        lcr = ModC.VBCGetParamsFtp(vlStrLen, psSrvNom, psLogin, psPassword, psFileName, apxVbCGlo, aA0PT_BIBLE)

        aSrvNom = Marshal.PtrToStringAnsi(psSrvNom)
        asLogin = Marshal.PtrToStringAnsi(psLogin)
        asPassword = Marshal.PtrToStringAnsi(psPassword)
        asFileName = Marshal.PtrToStringAnsi(psFileName)

        If Not psSrvNom.Equals(IntPtr.Zero) Then
            Marshal.FreeCoTaskMem(psSrvNom)
        End If
        If Not psLogin.Equals(IntPtr.Zero) Then
            Marshal.FreeCoTaskMem(psLogin)
        End If
        If Not psPassword.Equals(IntPtr.Zero) Then
            Marshal.FreeCoTaskMem(psPassword)
        End If
        If Not psFileName.Equals(IntPtr.Zero) Then
            Marshal.FreeCoTaskMem(psFileName)
        End If

    End Sub
    '-----------------------------------------------------------  FIN VBGetParamsFtp
    '# VBGetParamsFtp ------------------------------------------
    '= Renvoie le Server,Login,password et Fichier par defaut avec la chaine 
    '0 
    '1 
    '1 #! sub (déclaration)
    '2 #!ByVal apxVbCGlo As XVBCGlo : 
    '3 #!ByVal aA0PT_BIBLE As Integer : A0PT_BIBLE
    '4 #!ByRef aSrvNom     As String  : IP du serveur
    '5 #!ByRef aLogin      As String  : nom d'utilisateur
    '6 #!ByRef aPassword   As String  : mot de passe FTP
    '7 #!ByRef asFileName  As String  : nom du fichier (avec chemin relatif)
    '8 @notes asSrvNom,asLogin et asPassword renvoient des chaines à mémoire allouée
    '9 
    '0 @date 2010-06-14
    '= FIN
    '# VBGetParamsFtp ----------------------------------------

    '##############################################################################
    '#  VBGetParamsDS ----------------------------------------------------------
    '# Renvoie le Server
    '0 Distinction WORD / Align
    '1 
    '2 Sub
    '3 
    '4 @param asSrvNom : Server
    '5 @param apxVbCGlo : 
    '7 @date 2010-04-08 : Gestion pb WORD
    '= FIN
    '# VBGetParamsDS --------------------------------------------------------

    Public Sub VBGetParamsDS(ByRef aSrvNom As String, ByRef apxVbCGlo As XVBCGlo)
        WriteTrace("  VBGetParamsDS")

        Dim vlStrLen As Integer
        Dim psSrvNom As IntPtr
        Dim lcr As Integer

        vlStrLen = 1024
        psSrvNom = Marshal.StringToCoTaskMemAnsi(StrDup(1024, vbNullChar))   ' sera libéré par FreeCoTaskMem()

        lcr = ModC.VBCGetParamsDS(vlStrLen, psSrvNom, apxVbCGlo)

        aSrvNom = Marshal.PtrToStringAnsi(psSrvNom)

        If Not psSrvNom.Equals(IntPtr.Zero) Then
            Marshal.FreeCoTaskMem(psSrvNom)
        End If

    End Sub
    '-----------------------------------------------------------  FIN VBGetParamsDS
    '# VBGetParamsDS ------------------------------------------
    '= Renvoie le Server
    '0 
    '1 
    '2 Sub
    '3 #!ByVal apxVbCGlo As XVBCGlo : 
    '4 #!aSrvNom As String (Retour de Fonction)  : Server
    '5 @notes asSrvNom renvoie des chaines à mémoire allouée
    '6 
    '7 @date 2010-04-08 : Gestion pb WORD
    '= FIN
    '# VBGetParamsDS ----------------------------------------

    Public Function JavaAspGetFile() As Integer
        WriteTrace("  JavaAspGetFile")
        Dim lsFichier As String
        Dim lsRepDest As String
        Dim lbRoleSend As Boolean
        Dim lOptEdition As Asp.ModAsp.E_ASP_ZONE
        Dim lTypeEdition As Integer
        Dim lInfoFichier As FileInfo
        Dim lHeureApresAppli As DateTime

        lbRoleSend = False

        lsFichier = gCmdArgs(1).Replace(":443", "").Replace(Asp.AccesAsp.GetServeurAuthenticV2().Replace("/", "\") & "\Pelvimex\Mails\", "") & gCmdArgs(2)

        Dim lsRepBase As String = "C:\Pelvimex\Authentic\Fichiers\"
        lsRepDest = lsRepBase & gCmdArgs(2).ToLower
        lOptEdition = Asp.ModAsp.StringToZone(gCmdArgs(3))
        lTypeEdition = 0

        If gCmdArgs.Length > 4 Then
            lTypeEdition = CInt(gCmdArgs(4))
        End If

        If EstDansRepertoire(lsRepDest, lsRepBase) AndAlso gAsp.GetFile(lsFichier, lsRepDest, lOptEdition, gIdAsp, False) Then

            ' Tentative d'ouverture
            If lTypeEdition > 0 Then
                Try

                    lInfoFichier = New FileInfo(lsRepDest)
                    lHeureApresAppli = lInfoFichier.LastWriteTime

                    Dim myprocess As New Process

                    If lsRepDest.EndsWith(".doc") Or lsRepDest.EndsWith(".docx") Or lsRepDest.EndsWith(".cr") Or lsRepDest.EndsWith(".rtf") Then
                        myprocess.StartInfo.FileName = "winword.exe"
                        myprocess.StartInfo.Arguments = "/w """ & lsRepDest & """"
                    ElseIf lsRepDest.EndsWith(".xls") Or lsRepDest.EndsWith(".xlsx") Or lsRepDest.EndsWith(".csv") Then
                        myprocess.StartInfo.FileName = "excel.exe"
                        myprocess.StartInfo.Arguments = "/x """ & lsRepDest & """"
                    Else
                        myprocess.StartInfo.FileName = lsRepDest
                    End If

                    myprocess.Start()
                    myprocess.WaitForExit()

                    If lTypeEdition > 1 Then
                        ' Le test n'est que sur la date de dernière modification.
                        lInfoFichier = New FileInfo(lsRepDest)

                        If lHeureApresAppli <> lInfoFichier.LastWriteTime Then
                            Dim lContinue As Fen2Boutons
                            lContinue = New Fen2Boutons("Voulez-vous enregistrer vos modifications sur le serveur ?", "Oui", "Non")
                            lContinue.ShowDialog()

                            If lContinue.returnValue = 1 Then
                                gAsp.PutFile(lsFichier, lsRepDest, lOptEdition, gIdAsp, False)
                            End If
                            lContinue.Dispose()

                        End If

                    End If

                    ' Effacement des fichiers temporaires
                    Try
                        If Not lsRepDest.ToLower.EndsWith(".jpg") AndAlso Not lsRepDest.ToLower.EndsWith(".png") AndAlso Not lsRepDest.ToLower.EndsWith(".msg") AndAlso Not lsRepDest.ToLower.EndsWith(".pdf") AndAlso Not lsRepDest.ToLower.EndsWith(".zip") Then
                            File.Delete(lsRepDest)
                        End If

                    Catch ex As Exception
                        WriteTrace("Erreur Suppression fichier : " & lsRepDest)
                        WriteTraceException(ex)
                    End Try

                Catch ex As Exception
                    WriteTrace("Erreur Ouverture fichier : " & lsRepDest)
                    WriteTraceException(ex)
                End Try
            End If
        Else
            MsgBox("Erreur à l'ouverture du fichier." & vbCrLf & "Le fichier est peut-être déjà ouvert ou inexistant.")
            WriteTrace("Erreur à l'ouverture du fichier : " & lsFichier)
        End If

    End Function

    Private Function EstDansRepertoire(ByVal aChemin As String, ByVal aBase As String) As Boolean
        Try
            Dim lsBase As String = Path.GetFullPath(aBase.Replace("\"c, Path.DirectorySeparatorChar))
            If Not lsBase.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
                lsBase = lsBase & Path.DirectorySeparatorChar.ToString()
            End If
            Dim lsChemin As String = Path.GetFullPath(aChemin.Replace("\"c, Path.DirectorySeparatorChar))
            Return lsChemin.Length > lsBase.Length AndAlso lsChemin.StartsWith(lsBase, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function JavaFtpGetFile() As Integer
        WriteTrace("  JavaFtpGetFile")

        Dim cr As Integer
        Dim lsFichier As String
        Dim lsRepDest As String
        Dim OptEdition As String

        lsFichier = gCmdArgs(5).Replace(gCmdArgs(1), ".")
        lsRepDest = gCmdArgs(4)
        OptEdition = CStr(1) ' 1 = Edition dans un fichier local, 0 = Edition dans un fichier du passepartout
        If lsFichier.IndexOf("/container") > 0 Then
            OptEdition = CStr(3)
            lsFichier = AspFormatCheminContainers(lsFichier)
        End If

        If Not EstDansRepertoire(lsRepDest, "C:\Pelvimex\Authentic\Fichiers\") OrElse Not gAsp.GetFile(lsFichier, lsRepDest, CType(CInt(OptEdition), Asp.ModAsp.E_ASP_ZONE), gIdAsp, False) Then
            cr = -1
        End If

        Return cr
    End Function

End Module
