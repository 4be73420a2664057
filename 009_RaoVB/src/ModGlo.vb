' Downloads and uploads the working files of an acte between a local files folder and a server
' through gAsp, and exchanges variable tables with native code through gpxGlo. Most transfers turn
' an A0PT_ type code into a server path with AspGetServerDirFromFParam and a local path with
' VBGetNameLocal, then call gAsp.GetFile or PutFile; the SDos helpers instead append a bare file
' name to the server directory of A0PT_SDOSSIER and to the local files folder. When giTypeProd is
' 0 the names come from the type codes; otherwise they are built from gCmdArgs, with prefixes
' chosen by gCmdArgs(2) being "SP" or "AV". DocRecupFtp sets gConserverActeLocal and gNumActe,
' which FileRecupFtp, the DtRep, DtRepActe and Md5 retrievals and the DtFlag transfers then read.
' The VBGetTabVar routines build a pointer table, hand it to native code, read four strings back
' per entry and free every block.
Imports Common.Logging
Imports Authentic.Rao
Imports Authentic.Rao.Data.IO

Imports Authentic.Data.Rao
Imports Authentic.Notariat.Fichier
Imports RaoVB.Arborescence
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Runtime.ExceptionServices

Module ModGlo
    ''' <summary>
    ''' Logger used only by ArborRecupFtp to record a tree file that could not be obtained.
    ''' </summary>
    Private log As ILog = LogManager.GetLogger(GetType(ModGlo))

    'Projet Ftp Work Types de Fichiers
    'Types de fichiers Rao
    Public Const A0PT_DOC As Integer = 0
    ''' <summary>
    ''' File type codes, numbered 0 to 31 without gaps, passed as aiTypeFile to VBGetNameLocal,
    ''' AspGetServerDirFromFParam and the native layer to pick which file a call works on.
    ''' </summary>
    Public Const A0PT_NOT As Integer = 1
    Public Const A0PT_CSTE As Integer = 2
    Public Const A0PT_CALCUL As Integer = 3
    Public Const A0PT_FISC As Integer = 4
    Public Const A0PT_BIBLE As Integer = 5
    Public Const A0PT_SPECIF As Integer = 6
    Public Const A0PT_RAO As Integer = 7
    Public Const A0PT_DSARTICLE As Integer = 8
    Public Const A0PT_DSCLAUSE As Integer = 9
    'Authentic
    Public Const A0PT_DONATION As Integer = 10
    Public Const A0PT_MODEL As Integer = 11
    Public Const A0PT_DOSSIER As Integer = 12
    ''' <summary>
    ''' The server directory returned for this code is the prefix to which the SDos helpers append
    ''' bare file names.
    ''' </summary>
    Public Const A0PT_SDOSSIER As Integer = 13
    Public Const A0PT_CLIENT As Integer = 14
    Public Const A0PT_IMMEUBLE As Integer = 15
    Public Const A0PT_CONTACT As Integer = 16
    Public Const A0PT_ACTE As Integer = 17
    ''' <summary>
    ''' The three Z codes are fetched by GloRecupFtp only when giTypeProd is 0; their local names
    ''' are cut to the bare file name first.
    ''' </summary>
    Public Const A0PT_Z1 As Integer = 18
    Public Const A0PT_Z2 As Integer = 19
    Public Const A0PT_Z3 As Integer = 20
    'Fichiers de Controle
    Public Const A0PT_DTCHOIX As Integer = 21
    Public Const A0PT_DTINDEXA As Integer = 22
    Public Const A0PT_DTVAR As Integer = 23
    ''' <summary>
    ''' The Md5 file's name is derived from this code's local name by replacing "DtRep" with "Md5".
    ''' </summary>
    Public Const A0PT_DTREP As Integer = 24
    ''' <summary>
    ''' Code of the acte document itself; DocRecupFtp takes gNumActe from the text of its local name
    ''' between the last "_" and the following ".".
    ''' </summary>
    Public Const A0PT_DTACTE As Integer = 25
    Public Const A0PT_VARACTE As Integer = 26
    Public Const A0PT_CLA As Integer = 27
    Public Const A0PT_MENU As Integer = 28
    Public Const A0PT_CODENATURE As Integer = 29
    Public Const A0PT_CODESOUSNATURE As Integer = 30
    Public Const A0PT_REFNATURE As Integer = 31
    'Projet Rao Fiche
    Public Const A0FICHE_ADR As Integer = 0
    ''' <summary>
    ''' The A0FICHE_ codes form a separate numbering that starts again at 0, so they must not be
    ''' mixed with the A0PT_ codes.
    ''' </summary>
    Public Const A0FICHE_LOG As Integer = 1
    Public Const A0FICHE_PASW As Integer = 2

    ''' <summary>The installed Authentic folder, which holds exe\ and Fichiers\.</summary>
    Public Const cStrPathAFTP As String = "C:\Pelvimex\Authentic"
    Public gInterHdl As Integer
    Public gProtocole As Integer


    ''' <summary>
    ''' Downloads every file the acte needs before ChargeFichiers loads them into gpxGlo, so the
    ''' order of these two calls matters.
    ''' </summary>
    Public Sub InitGlo(ByVal aiTypeDoc As Integer)
        WriteTrace("  InitGlo")
        GloRecupFtp()
        ChargeFichiers(gpxGlo)
    End Sub

    ''' <summary>
    ''' Counterpart of InitGlo, handing gpxGlo to VBCFreeActe0 when the acte is closed.
    ''' </summary>
    Public Sub DeInitGlo()
        WriteTrace("  DeInitGlo")
        VBCFreeActe0(gpxGlo)
    End Sub

    '/RECUPERATION DEPUIS LE FTP LES FICHIERS NECESSAIRES POUR OUVRIR L'ACTE (RAO.DOC)
    '/********************************************************************************
    Public Sub GloRecupFtp()
        WriteTrace("  GloRecupFtp")
        ConstantRecupFtp()
        DossierRecupFtp()
        VarActeRecupFtp()
        ClientRecupFtp()
        ImmeubleRecupFtp()
        ContactRecupFtp()
        ' With giTypeProd 0 the three Z files are named by the native layer; otherwise three
        ' choice files are fetched from the server sub-folder by names built from arguments 5, 6
        ' and 7, so gCmdArgs(5) = "12" gives "ROA_12_DtChoix.txt" and the third one uses the ROS_
        ' prefix.
        If (giTypeProd = 0) Then
            ZRecupFtp(A0PT_Z1)
            ZRecupFtp(A0PT_Z2)
            ZRecupFtp(A0PT_Z3)
        Else
            SDosFileRecupFtp("ROA_" & gCmdArgs(5) & "_DtChoix.txt")
            SDosFileRecupFtp("ROA_" & gCmdArgs(6) & "_DtChoix.txt")
            SDosFileRecupFtp("ROS_" & gCmdArgs(7) & "_DtChoix.txt")
        End If
    End Sub

    ''' <summary>
    ''' This helper and the five after it each fetch a single type code through FileRecupFtp; the
    ''' first argument only names the folder to create, since the download target comes from
    ''' VBGetNameLocal.
    ''' </summary>
    Public Sub ConstantRecupFtp()
        WriteTrace("  ConstantRecupFtp")
        FileRecupFtp("C:\Pelvimex\Authentic\Fichiers", A0PT_CSTE)
    End Sub

    Public Sub DossierRecupFtp()
        WriteTrace("  DossierRecupFtp")
        FileRecupFtp("C:\Pelvimex\Authentic\Fichiers", A0PT_DOSSIER)
    End Sub

    Public Sub VarActeRecupFtp()
        WriteTrace("  VarActeRecupFtp")
        FileRecupFtp("C:\Pelvimex\Authentic\Fichiers", A0PT_VARACTE)
    End Sub

    Public Sub ClientRecupFtp()
        WriteTrace("  ClientRecupFtp")
        ' VB identifiers ignore case, so A0PT_clIent and A0PT_Immeuble resolve to A0PT_CLIENT and
        ' A0PT_IMMEUBLE.
        FileRecupFtp("C:\Pelvimex\Authentic\Fichiers", A0PT_clIent)
    End Sub

    Public Sub ImmeubleRecupFtp()
        WriteTrace("  ImmeubleRecupFtp")
        FileRecupFtp("C:\Pelvimex\Authentic\Fichiers", A0PT_Immeuble)
    End Sub

    Public Sub ContactRecupFtp()
        WriteTrace("  ContactRecupFtp")
        FileRecupFtp("C:\Pelvimex\Authentic\Fichiers", A0PT_CONTACT)
    End Sub

    ''' <summary>
    ''' SDosFileRecupFtp expects a bare name, so only the text after the last backslash of the
    ''' native local path is kept: "a\b\Z1.txt" becomes "Z1.txt"; with no backslash LastIndexOf
    ''' gives -1 and the whole string is kept.
    ''' </summary>
    Public Sub ZRecupFtp(ByVal aiTypeFile As Integer)
        WriteTrace("  ZRecupFtp")
        Dim fileName As String
        ' fileName is filled by VBGetNameLocal through its first argument, which is why it is
        ' passed uninitialised.
        VBGetNameLocal(fileName, gpxGlo, aiTypeFile)
        'Pelvimex est trop gourmand et bouffe la moitié du vrai chemin pour le ftp
        fileName = fileName.Substring(fileName.LastIndexOf("\") + 1)
        SDosFileRecupFtp(fileName)
    End Sub

    'Récupérer doc
    Public Sub DocRecupFtp()
        ' Resolves the acte file, reattaches to a Word instance that already holds it, decides
        ' between the local and the server copy, replaces an empty file with the blank template
        ' and finally passes the bare name to IsActeBloquer; along the way it sets
        ' gConserverActeLocal and gNumActe for later calls.
        WriteTrace("  DocRecupFtp")
        Const ldLocal As String = "C:\Pelvimex\Authentic\Fichiers"
        Dim lDocLen As Long
        Dim fileName As String
        Dim hWinProcess As Long

        ' With giTypeProd 0 the native layer supplies the path; otherwise it is the files folder
        ' plus arg2_arg3.doc, so arguments "AV" and "15" give "AV_15.doc".
        If (giTypeProd = 0) Then
            VBGetNameLocal(fileName, gpxGlo, A0PT_DTACTE)
        Else
            fileName = ldLocal & "\" & gCmdArgs(2) & "_" & gCmdArgs(3) & ".doc"
        End If
        WriteAcess(fileName.Substring(fileName.LastIndexOf("\") + 1), TypeAcces.StartRao)

        ' Opening with FileShare.None fails while any other process holds the file, so iResult
        ' stays 1 and the acte is treated as already open; any exception, including access denied,
        ' counts the same way, and a successful open is closed at once and sets 0.
        If File.Exists(fileName) Then
            WriteTrace($"Fichier {fileName} existe en local")
            Dim iResult As Integer = 1

            Try

                Dim fs As Stream = File.Open(fileName, FileMode.Open, FileAccess.Read, FileShare.None)
                fs.Close()
                iResult = 0

            Catch exp As Exception

            End Try

            If (iResult = 1) Then
                WriteTrace("Acte déjà ouvert")
                Dim aProcess() As Process
                aProcess = Process.GetProcessesByName("WINWORD")
                ' Reattachment is only tried while some WINWORD process runs; otherwise execution
                ' falls through to the normal retrieval below.
                If (aProcess.Length > 0) Then

                    Try
                        ' GetObject on the file path yields the open document, and its Parent is
                        ' cast to the Word application that owns it.
                        gActe0Doc = CType(GetObject(fileName), Microsoft.Office.Interop.Word.Document)
                        gMonWord = CType(gActe0Doc.Parent, Microsoft.Office.Interop.Word.Application)
                        gMonWordManager = Authentic.Word.WordManager.GetOrAddManager(gMonWord)

                        gRaoTermo.HideMe()
                        gMonWord.Activate()

                        gMonWord.Application.DefaultSaveFormat = "Doc"
                        gMonWord.Options.BackgroundSave = False

                        Dim currentProcess As Process
                        ' Application.Run calls a macro named GetHwnd inside Word to get its main
                        ' window handle, which is narrowed with CInt for the two Win32 calls that
                        ' bring that window to the front.
                        hWinProcess = gMonWord.Run("GetHwnd")
                        ClassWin32Api.SetForegroundWindow(CInt(hWinProcess))
                        ClassWin32Api.BringWindowToTop(CInt(hWinProcess))


                        ' When gNbAppRun is 1 the user is told to save and restart before this
                        ' process exits.
                        If (gNbAppRun = 1) Then
                            Dim msg As New MsgRao() With {
                                .TextMsg = "Une anomalie a été détectée lors de la réactivation de l'acte." & vbCrLf & "Sauvegardez votre travail et redémarrez votre poste.",
                                .AsBtAnnul = 0,
                                .AsBtNon = 0
                            }
                            msg.ShowDialog()
                            msg.Dispose()

                        End If

                        ' After a successful reattach the process records "Sortir" and a Finish
                        ' access, then kills itself, so the caller never resumes and the user
                        ' continues in the reactivated Word window.
                        WriteRaoVbArg("Sortir")
                        WriteAcess(fileName.Substring(fileName.LastIndexOf("\") + 1), TypeAcces.Finish)
                        currentProcess = Process.GetCurrentProcess()
                        currentProcess.Kill()
                        WriteTrace("Reactivation du process existant OK")

                    Catch e As Exception
                        ' If reattaching fails, the Word references are dropped and the manager
                        ' disposed, and retrieval carries on as if the file were not open.
                        gMonWord = Nothing
                        gMonWordManager?.Dispose()
                        gMonWordManager = Nothing
                    End Try
                End If
            End If
        End If

        ' Only the type 0 path compares the local acte with the server copy; the other path always
        ' downloads the .doc from the server sub-folder.
        If (giTypeProd = 0) Then
            ' Récupère le nom du fichier Acte.rao
            VBGetNameLocal(fileName, gpxGlo, A0PT_DTACTE)
            ' Récupère le nom du fichier de metadonnées associé à l'acte
            Dim infosFileName$ = Path.GetFileNameWithoutExtension(fileName) & "_infos.txt"

            ' The metadata file takes the acte's base name plus "_infos.txt", so "X_42.doc" looks
            ' for "X_42_infos.txt" in the server sub-folder.
            SDosFileRecupFtp(infosFileName)

            ' fileName est valorisé correctement
            ' Fichier en local présent ?
            If (File.Exists(fileName)) Then
                WriteTrace("Acte existe en local")
                Dim ldMtime As DateTime = DateTime.MinValue
                Dim MD5VersionFtp$ = String.Empty
                ' The local last-write time and MD5 are taken before any download so they describe
                ' the copy already on disk.
                Dim lDateLocale = New FileInfo(fileName).LastWriteTime
                Dim MD5LocalVersion = CrypterEnMd5(fileName)
                Try
                    Using fs As Stream = File.Open(ldLocal & "\" & infosFileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                        Dim sr As New StreamReader(fs)
                        ' The first line of the infos file is a timestamp parsed as day/month/year
                        ' hours:minutes:seconds, the escaped slashes keeping "/" literal whatever
                        ' the culture, and the second line is the server MD5; if the file is
                        ' missing or unreadable, ldMtime stays at DateTime.MinValue and the trace
                        ' records the problem.
                        ldMtime = DateTime.ParseExact(sr.ReadLine(), "dd\/MM\/yyyy HH:mm:ss", Nothing)
                        MD5VersionFtp = sr.ReadLine()
                        sr.Close()
                    End Using
                    ' Suppression du fichier infos en local
                    File.Delete(ldLocal & "\" & infosFileName)
                Catch exp As Exception
                    WriteTrace("  Pb lors de la récupération du fichier infos" & exp.Message)
                    ' Fichier sur FTP absent
                End Try

                Try
                    ' Creation du dossier de sauvegarde local si inexistant
                    System.IO.Directory.CreateDirectory("C:\Pelvimex\Authentic\Sauvegarde")
                Catch exp As Exception

                End Try

                Try
                    ' On effectue une sauvegarde de l'acte local avant est écrasé par l'acte du ftp
                    Dim ldNow As Date = Now
                    ' The backup name prefixes the acte's name with the current year, then month
                    ' and day padded to two digits, an underscore, hour, minute and second padded
                    ' to two digits and a final underscore; a second backup within the same second
                    ' would collide, and File.Copy without overwrite would then throw into the
                    ' empty Catch.
                    Dim ActeBak$ = $"{ldNow.Year}{Format(ldNow.Month, "00")}{Format(ldNow.Day, "00")}_{Format(ldNow.Hour, "00")}{Format(ldNow.Minute, "00")}{Format(ldNow.Second, "00")}_"

                    File.Copy(fileName, "C:\Pelvimex\Authentic\Sauvegarde\" & ActeBak & fileName.Substring(fileName.LastIndexOf("\") + 1))
                Catch exp As Exception

                End Try

                ' Si le fichier est plus récent en local, on ne le télécharge pas du ftp
                If (Not MD5VersionFtp.Equals(MD5LocalVersion) AndAlso DateTime.Compare(ldMtime, lDateLocale) < 0) Then
                    WriteTrace("Acte plus récent en local")
                    WriteTrace($"Date en local : {lDateLocale.ToShortDateString()} {lDateLocale.ToShortTimeString()}")
                    WriteTrace($"Date serveur  : {ldMtime.ToShortDateString()} {ldMtime.ToShortTimeString()}")
                    gConserverActeLocal = True
                Else
                    WriteTrace("Acte plus récent sur le FTP")
                    gConserverActeLocal = False

                End If
            End If
            ' When the local acte file is absent, the block above is skipped and
            ' gConserverActeLocal keeps whatever value it already had; FileRecupFtp also skips the
            ' download when that flag is set and the file exists.
            If Not gConserverActeLocal Then
                FileRecupFtp("C:\Pelvimex\Authentic\Fichiers", A0PT_DTACTE)
            End If
            ' gNumActe is the text between the last "_" and the next ".", so a local name ending
            ' in "ROA_42.doc" gives "42".
            gNumActe = fileName.Substring(fileName.LastIndexOf("_") + 1)
            gNumActe = gNumActe.Substring(0, gNumActe.IndexOf("."))
            ' A previous FparamNN.txt is deleted first because File.Copy without overwrite throws
            ' when the target already exists.
            If File.Exists("C:\Pelvimex\Authentic\Fichiers\Fparam.txt") Then
                If File.Exists("C:\Pelvimex\Authentic\Fichiers\Fparam" & gNumActe & ".txt") Then
                    File.Delete("C:\Pelvimex\Authentic\Fichiers\Fparam" & gNumActe & ".txt")
                End If
                File.Copy("C:\Pelvimex\Authentic\Fichiers\Fparam.txt", "C:\Pelvimex\Authentic\Fichiers\Fparam" & gNumActe & ".txt")
            End If
        Else
            SDosFileRecupFtp(gCmdArgs(2) & "_" & gCmdArgs(3) & ".doc")
            fileName = ldLocal & "\" & gCmdArgs(2) & "_" & gCmdArgs(3) & ".doc"

        End If

        ' FileLen throws on a missing file, which is then handled exactly like an empty one.
        Try
            lDocLen = FileLen(fileName)
        Catch
            lDocLen = 0

        End Try


        'Si fichier RAO.DOC égale à zéro octets on recharge RAO.DOC
        If lDocLen = 0 Then
            FileRecupFtp("C:\Pelvimex\Authentic\Fichiers", A0PT_DOC)
            Try
                KillSecure(fileName)
            Catch ex2 As Exception

            End Try

            'copie du modèle d'acte vide
            Dim ldFichierActe$ = "C:\Pelvimex\Authentic\Fichiers\Acte.doc"
            If Not File.Exists(ldFichierActe) Then
                MsgBox("Impossible de trouver le modèle d'acte vide." & vbCrLf & " Veuillez contrôler la présence du acte.doc.")
                Throw New Exception("Impossible d'ouvrir l'acte.")
            Else
                Try
                    ' A failed move is only traced, so the acte path may still point to the file
                    ' that failed to be replaced.
                    MoveSecure(ldFichierActe, fileName)
                Catch e As Exception
                    'Probablement déjà ouvert
                    WriteTraceException(e)
                End Try

            End If
        End If

        ' IsActeBloquer receives only the bare file name after the last backslash.
        IsActeBloquer(fileName.Substring(fileName.LastIndexOf("\") + 1))
    End Sub

    ''' <summary>
    ''' With giTypeProd 0 the choice file is fetched by type code; otherwise "SP" fetches
    ''' ROS_&lt;n&gt;_DtChoix.txt and "AV" fetches ROP_&lt;n&gt;_DtChoix.txt, n being gCmdArgs(4),
    ''' and any other value fetches nothing.
    ''' </summary>
    Public Sub DtChoixRecupFtp()
        WriteTrace("  DtChoixRecupFtp")
        If (giTypeProd = 0) Then
            FileRecupFtp("C:\Pelvimex\Authentic\Fichiers", A0PT_DTCHOIX)
        Else
            If gCmdArgs(2) = "SP" Then
                SDosFileRecupFtp("ROS_" & gCmdArgs(4) & "_DtChoix.txt")
            End If
            If gCmdArgs(2) = "AV" Then
                SDosFileRecupFtp("ROP_" & gCmdArgs(4) & "_DtChoix.txt")
            End If
        End If
    End Sub


    Public Sub DtFlagRecupFtp()
        WriteTrace("  DtFlagRecupFtp")

        ' The flag file lives beside the choice file on the server, so its path is the choice file
        ' path with "DtChoix" replaced by "DtFlag".
        Dim sServer$ = AspGetServerDirFromFParam(A0PT_DTCHOIX).Replace("DtChoix", "DtFlag")
        ' The local name depends on gNumActe, so DocRecupFtp must already have set it: "42" gives
        ' ROA_42_DtFlag.txt in the files folder.
        Dim sLocal$ = $"C:\Pelvimex\Authentic\Fichiers\ROA_{gNumActe}_DtFlag.txt"

        ' importFlagRao runs only when GetFile reports success, so a missing server flag file
        ' leaves the current flags untouched.
        If gAsp.GetFile(sServer, sLocal, Asp.ModAsp.E_ASP_ZONE.ZONE_FICHIER, gIdAsp) Then
            importFlagRao()
        End If
    End Sub


    Public Sub DtIndexaRecupFtp()
        WriteTrace("  DtIndexaRecupFtp")
        ' Same choice of names as DtChoixRecupFtp, with the DtIndexa suffix.
        If (giTypeProd = 0) Then
            FileRecupFtp("C:\Pelvimex\Authentic\Fichiers", A0PT_DTINDEXA)
        Else
            If gCmdArgs(2) = "SP" Then
                SDosFileRecupFtp("ROS_" & gCmdArgs(4) & "_DtIndexa.txt")
            End If
            If gCmdArgs(2) = "AV" Then
                SDosFileRecupFtp("ROP_" & gCmdArgs(4) & "_DtIndexa.txt")
            End If
        End If
    End Sub

    Public Sub DtVarRecupFtp()
        WriteTrace("  DtVarRecupFtp")
        ' Same choice of names as DtChoixRecupFtp, with the DtVar suffix.
        If (giTypeProd = 0) Then
            FileRecupFtp("C:\Pelvimex\Authentic\Fichiers", A0PT_DTVAR)
        Else
            If gCmdArgs(2) = "SP" Then
                SDosFileRecupFtp("ROS_" & gCmdArgs(4) & "_DtVar.txt")
            End If
            If gCmdArgs(2) = "AV" Then
                SDosFileRecupFtp("ROP_" & gCmdArgs(4) & "_DtVar.txt")
            End If
        End If
    End Sub


    Public Sub DtRepRecupFtp()
        WriteTrace("  DtRepRecupFtp")

        Dim dtrepPath$
        VBGetNameLocal(dtrepPath, gpxGlo, A0PT_DTREP)
        ' The server copy is downloaded unless the local acte is kept and its DtRep file already
        ' exists locally.
        If (Not gConserverActeLocal OrElse Not File.Exists(dtrepPath)) Then
            FileRecupFtp("C:\Pelvimex\Authentic\Fichiers", A0PT_DTREP)

        Else
            WriteTrace("Conservation " & dtrepPath & " Local")

        End If


        Try
            Dim dtRep$ = GetFic(dtrepPath)
            ' When the file ends in a bare LF, that LF is replaced by CRLF and the file rewritten,
            ' so "...x" + LF becomes "...x" + CRLF; a file shorter than two characters or a
            ' missing file throws into the empty Catch.
            If (dtRep.Chars(dtRep.Length - 2) <> vbCr And dtRep.Chars(dtRep.Length - 1) = vbLf) Then
                dtRep = dtRep.Substring(0, dtRep.Length - 1)
                dtRep &= vbCrLf
                setFic(dtrepPath, dtRep)
            End If
        Catch ex As Exception

        End Try
        Try
            Dim strDtrep$ = GetFic(dtrepPath)
            Dim debAutrePart$ = "[/AUTRE]"
            ' If "[/AUTRE]" occurs more than once, everything after its first occurrence is
            ' dropped, a CRLF appended and the result saved and uploaded; with the marker first at
            ' index 100 and last at 250, the first 108 characters are kept, and with no marker
            ' both positions are 7 so nothing changes.
            Dim iPosDebAutre% = strDtrep.IndexOf(debAutrePart) + debAutrePart.Length
            Dim iPosLastAutre% = strDtrep.LastIndexOf(debAutrePart) + debAutrePart.Length
            If (iPosDebAutre <> iPosLastAutre) Then
                strDtrep = strDtrep.Substring(0, iPosDebAutre) & vbCrLf
                setFic(dtrepPath, strDtrep)
                FileSendFtp("C:\Pelvimex\Authentic\Fichiers", A0PT_DTREP)
            End If
        Catch ex As Exception

        End Try

    End Sub

    Public Sub DtRepActeRecupFtp()
        WriteTrace("  DtRepActeRecupFtp")

        Dim dtrepactePath$ = GetDtRepActeName()
        ' The existence check uses the bare name from GetDtRepActeName joined to the files folder,
        ' matching where SDosFileRecupFtp writes it.
        If (Not gConserverActeLocal OrElse Not File.Exists("C:\Pelvimex\Authentic\Fichiers\" & dtrepactePath)) Then

            SDosFileRecupFtp(dtrepactePath)

        Else
            WriteTrace("Conservation " & dtrepactePath & " Local")

        End If


    End Sub

    Public Sub Md5RecupFtp()
        WriteTrace("  Md5RecupFtp")
        Dim md5Path$
        VBGetNameLocal(md5Path, gpxGlo, A0PT_DTREP)
        ' Replace acts on every "DtRep" in the path, so "X_DtRep.txt" becomes "X_Md5.txt";
        ' existence is tested on the full path before it is cut to the bare name for the server
        ' sub-folder.
        md5Path = md5Path.Replace("DtRep", "Md5")

        If (Not gConserverActeLocal OrElse Not File.Exists(md5Path)) Then

            md5Path = md5Path.Substring(md5Path.LastIndexOf("\") + 1)
            SDosFileRecupFtp(md5Path)

        Else
            WriteTrace("Conservation " & md5Path & " Local")

        End If
    End Sub

    Public Sub ClaRecupFtp()
        WriteTrace("  ClaRecupFtp")
        ' Clause file names follow the argument pattern: "SP" fetches Cls_<n>.txt and "AV" fetches
        ' Clp_<n>.txt, n being gCmdArgs(4).
        If (giTypeProd = 0) Then
            FileRecupFtp("C:\Pelvimex\Authentic\Fichiers", A0PT_CLA)
        Else
            If gCmdArgs(2) = "SP" Then
                SDosFileRecupFtp("Cls_" & gCmdArgs(4) & ".txt")
            End If
            If gCmdArgs(2) = "AV" Then
                SDosFileRecupFtp("Clp_" & gCmdArgs(4) & ".txt")
            End If
        End If
    End Sub

    Public Sub MenuRecupFtp()
        WriteTrace("  MenuRecupFtp")
        ' Menu file names follow the same pattern with a "_Menu" suffix, for example
        ' Cls_7_Menu.txt.
        If (giTypeProd = 0) Then
            FileRecupFtp("C:\Pelvimex\Authentic\Fichiers", A0PT_MENU)
        Else
            If gCmdArgs(2) = "SP" Then
                SDosFileRecupFtp("Cls_" & gCmdArgs(4) & "_Menu.txt")
            End If
            If gCmdArgs(2) = "AV" Then
                SDosFileRecupFtp("Clp_" & gCmdArgs(4) & "_Menu.txt")
            End If
        End If

    End Sub

    Public Sub GetArboFileName()
        Dim iProtoLen As Integer = 255
        Dim iret As Integer
        Dim pProto As IntPtr
        Dim aProto As String

        ' Allocates 256 NUL characters plus a terminator of ANSI memory from the COM task
        ' allocator as an output buffer; VBCGetArboFileName is told it may use 255 of them.
        pProto = System.Runtime.InteropServices.Marshal.StringToCoTaskMemAnsi(StrDup(256, Microsoft.VisualBasic.ChrW(0)))

        If (giTypeProd = 0) Then
            iret = VBCGetArboFileName(gpxGlo, pProto, iProtoLen, giTypeProd, 0)
        Else
            ' Outside type 0 the last argument is gCmdArgs(4) converted with CInt, which throws if
            ' that argument is not numeric.
            iret = VBCGetArboFileName(gpxGlo, pProto, iProtoLen, giTypeProd, CInt(gCmdArgs(4)))
        End If
        ' PtrToStringAnsi reads up to the first NUL, so the unused tail of the buffer is not part
        ' of gArboFileName.
        aProto = System.Runtime.InteropServices.Marshal.PtrToStringAnsi(pProto)

        gArboFileName = aProto
        If (Not pProto.Equals(System.IntPtr.Zero)) Then
            System.Runtime.InteropServices.Marshal.FreeCoTaskMem(pProto)
        End If
    End Sub

    Public Sub ArborRecupFtp()
        WriteTrace("  ArborRecupFtp")
        Dim protoPath$, dir$, file$

        If (giTypeProd = 0) Then
            ' For type 0 the tree file comes from the file provider, keyed by the acte's nature
            ' and sub-nature code, asking for the final version at gVersionBibleHisto.
            Dim fileArborescence = gRaoFileProvider.EtudeProvider.GetArbor(gActe.Nature.Code.NatureSousNature, vFinal:=True, binaryVersion:=gVersionBibleHisto)
            ' A missing tree file is logged, the user is told the acte may not be at its latest
            ' version, FrHisto is shown modally and the method returns without a tree file.
            If Not fileArborescence.FileInfo.Exists Then
                Dim message$ = $"Erreur lors de la récupération du paramétrage juridique : {gActe.Nature.Code.Reference}"
                Dim msg$ = "Erreur lors de la récupération du paramétrage juridique : " + gActe.Nature.Code.Reference + vbCrLf + vbCrLf + "Ceci est peut être du au fait que" + vbCrLf + "votre acte n'est pas en dernière version." + vbCrLf + "Tentez de mettre a jour en dernière version."
                log.Error(message)
                MsgRao.ShowOk(msg)
                Dim form As New FrHisto
                form.ShowDialog()
                Return
            End If

        Else
            GetArboFileName()
            protoPath = gArboFileName

            dir = "\Pelvimex\Produit\"
            ' The server path is "." plus a fixed product folder plus the bare name from
            ' gArboFileName, while the download goes to the full local path that GetArboFileName
            ' returned.
            file = protoPath.Substring(protoPath.LastIndexOf("\") + 1)
            Dim fullDirPath = "." & dir & file
            Dim protoPathLocal = protoPath

            If (Not gAsp.GetFileHisto(fullDirPath, protoPathLocal, Asp.ModAsp.E_ASP_ZONE.ZONE_PROGRAMME, gIdAsp, binaryVersion:=gVersionBibleHisto)) Then

                ' A failed download only shows a message naming both paths; the method does not
                ' stop the caller.
                MsgBox("Le fichier d'arborescence <." & dir & file & "> n'a pas été récupéré dans <" & protoPath & ">")
            End If

        End If
    End Sub

    Public Sub CalculFiscRecupFtp()
        WriteTrace("  CalculFiscRecupFtp")

        ' The calculation and tax files are requested at gVersionBibleHisto and the department tax
        ' file without a version, all through the provider rather than FileRecupFtp.
        gRaoFileProvider.EtudeProvider.GetCalcul(gVersionBibleHisto, True)
        gRaoFileProvider.EtudeProvider.GetFisc(gVersionBibleHisto, True)
        gRaoFileProvider.EtudeProvider.GetFiscTaxDep(True)
    End Sub

    Public Sub SDosFileRecupFtp(ByVal aFileName As String)
        WriteTrace("  SDosFileRecupFtp")
        ' An empty name returns at once, before any folder is created or server path resolved.
        If (aFileName = "") Then Exit Sub

        CreateDirectorySecure("C:\Pelvimex\Authentic\Fichiers\")

        Dim sDir As String
        Dim lDir As String
        ' The server directory of A0PT_SDOSSIER is used as a prefix, so it must end with a
        ' separator for the bare name to land inside it.
        sDir = AspGetServerDirFromFParam(A0PT_SDOSSIER)
        sDir = sDir & aFileName

        lDir = "C:\Pelvimex\Authentic\Fichiers\" & aFileName

        ' The result of GetFile is not checked here, so callers learn about a failed download only
        ' from what is on disk.
        gAsp.GetFile(sDir, lDir, Asp.ModAsp.E_ASP_ZONE.ZONE_FICHIER, gIdAsp)
    End Sub

    Public Sub SDosFileDeleteFtp(ByVal aFileName As String)
        WriteTrace("  SDosFileDeleteFtp :" & aFileName)
        CreateDirectorySecure("C:\Pelvimex\Authentic\Fichiers\")

        Dim sDir As String
        sDir = AspGetServerDirFromFParam(A0PT_SDOSSIER)
        sDir = sDir & aFileName

        ' Deletes the named file from the server sub-folder; the local folder is created although
        ' no local file is touched.
        gAsp.DeleteFile(sDir, Asp.ModAsp.E_ASP_ZONE.ZONE_FICHIER, gIdAsp, False)
    End Sub

    Public Sub SDosFileRenameFtp(ByVal aFileName As String, ByVal aNewFileName As String)
        WriteTrace("  SDosFileRenameFtp")
        Dim sDir As String
        sDir = AspGetServerDirFromFParam(A0PT_SDOSSIER)
        sDir = sDir & aFileName

        ' aNewFileName is passed as given, so callers supply a bare name rather than a full server
        ' path.
        gAsp.RenameFile(sDir, aNewFileName, Asp.ModAsp.E_ASP_ZONE.ZONE_FICHIER, gIdAsp)
    End Sub

    Public Sub DtChoixSendFtp()
        WriteTrace("  DtChoixSendFtp")
        Dim fileName As String
        If (giTypeProd = 0) Then
            ' For type 0 the choice file is updated by DtChoixSetPartieMonisUn before upload, so
            ' the server receives that change.
            DtChoixSetPartieMonisUn()

            FileSendFtp("C:\Pelvimex\Authentic\Fichiers", A0PT_DTCHOIX)
        Else
            If gCmdArgs(2) = "SP" Then
                VBGetNameLocal(fileName, gpxGlo, A0PT_DTCHOIX)
                Try
                    ' The local file is renamed first because SDosFileSendFtp reads it from the
                    ' files folder under the ROS_ name; any failure in renaming or uploading is
                    ' swallowed.
                    Rename(fileName, "ROS_" & gCmdArgs(4) & "_DtChoix.txt")
                    SDosFileSendFtp("ROS_" & gCmdArgs(4) & "_DtChoix.txt")
                Catch ex As Exception
                End Try

            End If
            If gCmdArgs(2) = "AV" Then
                VBGetNameLocal(fileName, gpxGlo, A0PT_DTCHOIX)
                Try
                    Rename(fileName, "ROP_" & gCmdArgs(4) & "_DtChoix.txt")
                    SDosFileSendFtp("ROP_" & gCmdArgs(4) & "_DtChoix.txt")
                Catch ex As Exception
                End Try

            End If
        End If
    End Sub


    Public Sub DtFlagSendFtp()
        WriteTrace("  DtFlagSendFtp")
        ' Uses the same server path derivation and the same gNumActe-based local name as
        ' DtFlagRecupFtp, so both sides address the same file.
        Dim sServer$ = AspGetServerDirFromFParam(A0PT_DTCHOIX).Replace("DtChoix", "DtFlag")
        Dim sLocal$ = $"C:\Pelvimex\Authentic\Fichiers\ROA_{gNumActe}_DtFlag.txt"

        gAsp.PutFile(sServer, sLocal, Asp.ModAsp.E_ASP_ZONE.ZONE_FICHIER, gIdAsp)
    End Sub

    Public Sub DtIndexaSendFtp()
        WriteTrace("  DtIndexaSendFtp")
        Dim fileName As String
        ' Same rename-then-upload pattern as DtChoixSendFtp, for the DtIndexa file.
        If (giTypeProd = 0) Then
            FileSendFtp("C:\Pelvimex\Authentic\Fichiers", A0PT_DTINDEXA)
        Else
            If gCmdArgs(2) = "SP" Then
                VBGetNameLocal(fileName, gpxGlo, A0PT_DTINDEXA)
                Try
                    Rename(fileName, "ROS_" & gCmdArgs(4) & "_DtIndexa.txt")
                    SDosFileSendFtp("ROS_" & gCmdArgs(4) & "_DtIndexa.txt")
                Catch ex As Exception
                End Try
            End If
            If gCmdArgs(2) = "AV" Then
                VBGetNameLocal(fileName, gpxGlo, A0PT_DTINDEXA)
                Try
                    Rename(fileName, "ROP_" & gCmdArgs(4) & "_DtIndexa.txt")
                    SDosFileSendFtp("ROP_" & gCmdArgs(4) & "_DtIndexa.txt")
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub

    Public Sub DtVarSendFtp()
        WriteTrace("  DtVarSendFtp")
        Dim fileName As String
        ' Same rename-then-upload pattern as DtChoixSendFtp, for the DtVar file.
        If (giTypeProd = 0) Then
            FileSendFtp("C:\Pelvimex\Authentic\Fichiers", A0PT_DTVAR)
        Else
            If gCmdArgs(2) = "SP" Then
                VBGetNameLocal(fileName, gpxGlo, A0PT_DTVAR)
                Try
                    Rename(fileName, "ROS_" & gCmdArgs(4) & "_DtVar.txt")
                    SDosFileSendFtp("ROS_" & gCmdArgs(4) & "_DtVar.txt")
                Catch ex As Exception
                End Try
            End If
            If gCmdArgs(2) = "AV" Then
                VBGetNameLocal(fileName, gpxGlo, A0PT_DTVAR)
                Try
                    Rename(fileName, "ROP_" & gCmdArgs(4) & "_DtVar.txt")
                    SDosFileSendFtp("ROP_" & gCmdArgs(4) & "_DtVar.txt")
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub

    Public Sub DtRepSendFtp()
        WriteTrace("  DtRepSendFtp")
        FileSendFtp("C:\Pelvimex\Authentic\Fichiers", A0PT_DTREP)
        Dim dtrepPath, infosPath As String
        VBGetNameLocal(dtrepPath, gpxGlo, A0PT_DTREP)
        ' The infos file is named after the DtRep file's base name, so "X_DtRep.txt" gives
        ' "X_DtRep_infos.txt" in the files folder.
        infosPath = "C:\Pelvimex\Authentic\Fichiers\" & Path.GetFileNameWithoutExtension(dtrepPath) & "_infos.txt"
        ' Génère un fichier de metadonnées contenant un hash de l'acte ainsi qu'une date
        ' en vue de le transmettre sur le FTP.
        GenererFichierInfosDtrep(infosPath)
    End Sub

    Public Sub Md5SendFtp()
        WriteTrace("  Md5SendFtp")
        Dim md5Path$
        ' The Md5 name is derived exactly as in Md5RecupFtp and always uploaded, with no check of
        ' gConserverActeLocal.
        VBGetNameLocal(md5Path, gpxGlo, A0PT_DTREP)
        md5Path = md5Path.Replace("DtRep", "Md5")
        md5Path = md5Path.Substring(md5Path.LastIndexOf("\") + 1)
        SDosFileSendFtp(md5Path)
    End Sub

    Public Sub ClaSendFtp()
        WriteTrace("  ClaSendFtp")
        Dim fileName As String
        ' Same rename-then-upload pattern as DtChoixSendFtp, using the Cls_ and Clp_ clause names.
        If (giTypeProd = 0) Then
            FileSendFtp("C:\Pelvimex\Authentic\Fichiers", A0PT_CLA)
        Else
            If gCmdArgs(2) = "SP" Then
                VBGetNameLocal(fileName, gpxGlo, A0PT_CLA)
                Try
                    Rename(fileName, "Cls_" & gCmdArgs(4) & ".txt")
                    SDosFileSendFtp("Cls_" & gCmdArgs(4) & ".txt")
                Catch ex As Exception
                End Try
            End If
            If gCmdArgs(2) = "AV" Then
                VBGetNameLocal(fileName, gpxGlo, A0PT_CLA)
                Try
                    Rename(fileName, "Clp_" & gCmdArgs(4) & ".txt")
                    SDosFileSendFtp("Clp_" & gCmdArgs(4) & ".txt")
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub

    Public Sub MenuSendFtp()
        WriteTrace("  MenuSendFtp")
        Dim fileName As String
        ' Same rename-then-upload pattern, using the Cls_/Clp_ menu names with the "_Menu" suffix.
        If (giTypeProd = 0) Then
            FileSendFtp("C:\Pelvimex\Authentic\Fichiers", A0PT_MENU)
        Else
            If gCmdArgs(2) = "SP" Then
                VBGetNameLocal(fileName, gpxGlo, A0PT_MENU)
                Try
                    Rename(fileName, "Cls_" & gCmdArgs(4) & "_Menu.txt")
                    SDosFileSendFtp("Cls_" & gCmdArgs(4) & "_Menu.txt")
                Catch ex As Exception
                End Try
            End If
            If gCmdArgs(2) = "AV" Then
                VBGetNameLocal(fileName, gpxGlo, A0PT_MENU)
                Try
                    Rename(fileName, "Clp_" & gCmdArgs(4) & "_Menu.txt")
                    SDosFileSendFtp("Clp_" & gCmdArgs(4) & "_Menu.txt")
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub

    '/ENVOI DES FICHIERS DE L'ACTE VERS LE FTP (RAO.DOC)
    '/*************************************************
    Public Sub DtActeSendFtp()
        WriteTrace("  DtActeSendFtp")
        ' Type 0 uploads the acte by type code; otherwise it uploads arg2_arg3.doc from the files
        ' folder into the server sub-folder, the same name DocRecupFtp builds.
        If (giTypeProd = 0) Then
            FileSendFtp("C:\Pelvimex\Authentic\Fichiers\", A0PT_DTACTE)

        Else
            SDosFileSendFtp(gCmdArgs(2) & "_" & gCmdArgs(3) & ".doc")

        End If
    End Sub


    Public Sub FileRecupFtp(ByVal aDirDestLoc As String, ByVal aiTypeFile As Integer)
        WriteTrace("     FileRecupFtp")
        Dim lWord As String
        Dim lDir As String
        Dim fileName As String
        Dim lTypeDir As Asp.ModAsp.E_ASP_ZONE

        'Préparation des paramètres
        lWord = AspGetServerDirFromFParam(aiTypeFile)
        VBGetNameLocal(fileName, gpxGlo, aiTypeFile)

        'Créer le dossier si besoin
        Try
            ' Only this folder is created; the download target is the native local path, which may
            ' lie elsewhere, and creation errors are ignored.
            Directory.CreateDirectory(aDirDestLoc)

        Catch exp As Exception


        End Try


        ' IndexOf must be greater than 0, so a server path beginning with "container" is treated
        ' as the program zone like one without it.
        If lWord.IndexOf("container") > 0 Then
            lTypeDir = Asp.ModAsp.E_ASP_ZONE.ZONE_FICHIER
        Else
            lTypeDir = Asp.ModAsp.E_ASP_ZONE.ZONE_PROGRAMME
        End If
        ' While gDosActe is empty, the first server path containing "/Sous" fills three globals
        ' with the segments that start with "container", "dossier" and "Sous", each cut at the
        ' next "/": ".../container7/dossier3/Sous5/f.txt" gives "container7", "dossier3" and
        ' "Sous5".
        If gDosActe = "" Then
            If lWord.IndexOf("/Sous") > 0 Then
                Dim x As Integer
                x = lWord.IndexOf("container")
                gContActe = lWord.Substring(x)
                gContActe = gContActe.Substring(0, gContActe.IndexOf("/"))
                gDosActe = lWord.Substring(lWord.IndexOf("dossier", x))
                gDosActe = gDosActe.Substring(0, gDosActe.IndexOf("/"))
                gSDosActe = lWord.Substring(lWord.IndexOf("Sous", x))
                gSDosActe = gSDosActe.Substring(0, gSDosActe.IndexOf("/"))
            End If
        End If
        ' The download is skipped only when the local acte is kept and the target file already
        ' exists.
        If (Not gConserverActeLocal OrElse Not File.Exists(fileName)) Then
            gAsp.GetFile(lWord, fileName, lTypeDir, gIdAsp)
        Else
            WriteTrace("conservation " & fileName & " local")
        End If


        ' Begin : ROA:36783
        If (fileName.IndexOf("_DtChoix.txt") >= 0) Then
            If File.Exists(fileName) Then
                gPreSelectNoAsk = 1
            End If
        End If
        ' End : ROA:36783

    End Sub

    Public Sub SDosFileSendFtp(ByVal aFileName As String)
        WriteTrace("  SDosFileSendFtp")
        ' Mirror of SDosFileRecupFtp without the empty-name check: uploads the named file from the
        ' files folder into the server sub-folder.
        CreateDirectorySecure("C:\Pelvimex\Authentic\Fichiers\")

        Dim sDir As String
        Dim lDir As String
        sDir = AspGetServerDirFromFParam(A0PT_SDOSSIER)
        sDir = sDir & aFileName

        lDir = "C:\Pelvimex\Authentic\Fichiers\" & aFileName

        gAsp.PutFile(sDir, lDir, Asp.ModAsp.E_ASP_ZONE.ZONE_FICHIER, gIdAsp)
    End Sub

    Public Sub SDosFileSendRenameFtp(ByVal aSrcFileName As String, ByVal aDestFileName As String)
        WriteTrace("  SDosFileSendRenameFtp")

        Dim sDestDir As String = AspGetServerDirFromFParam(A0PT_SDOSSIER)
        sDestDir = sDestDir & aDestFileName

        Dim lSrcDir As String = "C:\Pelvimex\Authentic\Fichiers\" & aSrcFileName

        ' Uploads local aSrcFileName under aDestFileName on the server, so "a.txt" is stored
        ' remotely as "b.txt" while the local file keeps its name.
        gAsp.PutFile(sDestDir, lSrcDir, Asp.ModAsp.E_ASP_ZONE.ZONE_FICHIER, gIdAsp)
    End Sub

    Public Sub FileSendFtp(ByVal aDirDestLoc As String, ByVal aiTypeFile As Integer)
        WriteTrace("  FileSendFtp")
        Dim lWord As String
        Dim fileName As String
        Dim lTypeDir As Asp.ModAsp.E_ASP_ZONE

        'Préparation des paramètres
        lWord = AspGetServerDirFromFParam(aiTypeFile)
        VBGetNameLocal(fileName, gpxGlo, aiTypeFile)
        ' Same zone rule as FileRecupFtp; the upload reads from the native local path, not from
        ' aDirDestLoc.
        If lWord.IndexOf("container") > 0 Then
            lTypeDir = Asp.ModAsp.E_ASP_ZONE.ZONE_FICHIER
        Else
            lTypeDir = Asp.ModAsp.E_ASP_ZONE.ZONE_PROGRAMME
        End If

        gAsp.PutFile(lWord, fileName, lTypeDir, gIdAsp)
    End Sub

    '/Passage de la structure XVBCTABVARIABLE depuis le C
    '/****************************************************
    <HandleProcessCorruptedStateExceptions>
    Sub VBGetTabVarFromC(ByRef aVBATabNomVar() As String, ByRef aVBATabEtatVar() As String, ByRef aVBATabValVar() As String, ByRef aVBATabIdVar() As String, ByVal abMemo As Integer, ByVal aInTxt As Integer)
        ' Sends the names in aVBATabNomVar to RecupVarVal and replaces all four arrays with the
        ' names, states, values and ids it returns; the attribute lets the Try around the native
        ' call catch corrupted-state exceptions such as access violations on runtimes that honour
        ' it.
        WriteTrace("  VBGetTabVarFromC")
        Dim lInd As Integer
        Dim lNbVar As Integer
        Dim lSizeOfContact As Integer       'sizeof(XVBCCONTACT)  -> sizeof = taille en octets + alignement de variables
        Dim lpTabTraVar As IntPtr           'Pointeur sur le Tableau chainé des variables
        Dim VBTabVarChain As XVBCTABVARIABLE


        ' The entry count comes from the upper bound of the name array, so UBound 2 gives 3
        ' entries; the other three arrays are only written, never read.
        lNbVar = Information.UBound(aVBATabNomVar) + 1 'Nombre d'objet contact a remplir
        ' Each entry is four pointers (name, state, value, id), one pointer size apart.
        lSizeOfContact = 4 * IntPtr.Size 'Taille de la strucutre XVBCCONTACT alignée
        ' One block holds every entry: three entries with 8-byte pointers take 3 * 32 = 96 bytes.
        lpTabTraVar = System.Runtime.InteropServices.Marshal.AllocCoTaskMem(lNbVar * lSizeOfContact)          'Reservation de la place necessaire en memoire

        For lInd = 0 To (lNbVar - 1)
            'Déclarations
            Dim lpLongeur As IntPtr
            Dim lpType As IntPtr
            Dim lpFormat As IntPtr

            ' Only the name slot of each entry gets a string here; the other three are set to
            ' null. This string is released in the read-back loop through the pointer found at
            ' offset 0.
            lpLongeur = System.Runtime.InteropServices.Marshal.StringToCoTaskMemAnsi(aVBATabNomVar(lInd))                       'Allocation pour le nom de variable

            System.Runtime.InteropServices.Marshal.WriteIntPtr(lpTabTraVar, lInd * lSizeOfContact, lpLongeur)          'Copie du pointeur sur le tableau en C
            System.Runtime.InteropServices.Marshal.WriteIntPtr(lpTabTraVar, lInd * lSizeOfContact + IntPtr.Size, IntPtr.Zero)
            System.Runtime.InteropServices.Marshal.WriteIntPtr(lpTabTraVar, lInd * lSizeOfContact + 2 * IntPtr.Size, IntPtr.Zero)
            System.Runtime.InteropServices.Marshal.WriteIntPtr(lpTabTraVar, lInd * lSizeOfContact + 3 * IntPtr.Size, IntPtr.Zero)
        Next

        ' The structure carries the count and table pointer to native code, which may replace
        ' both, so they are read back after the call.
        VBTabVarChain.VbNbVar = lNbVar                      'Copie De la longueur en C
        VBTabVarChain.VbTabVar = lpTabTraVar                'Copie du pointeur sur la structure en C


        Try
            ' An exception from the native call is only traced, and the read-back below still uses
            ' whatever the structure holds.
            RecupVarVal(VBTabVarChain, gpxGlo, abMemo)                  'Appel de la fonction en C

        Catch exp As Exception
            WriteTrace(exp.Message)
            WriteTrace(exp.StackTrace)
        End Try


        lNbVar = VBTabVarChain.VbNbVar                      'Recuperation de la longueur
        lpTabTraVar = VBTabVarChain.VbTabVar                'Recuperation du pointeur sur le tableau

        ' Each array is resized to the returned count, dropping the input names; a count of 0
        ' gives ReDim (-1), i.e. empty arrays.
        ReDim aVBATabNomVar(lNbVar - 1)                     'Reservation de la taille
        ReDim aVBATabEtatVar(lNbVar - 1)                    'Reservation de la taille
        ReDim aVBATabValVar(lNbVar - 1)                     'Reservation de la taille
        ReDim aVBATabIdVar(lNbVar - 1)                      'Reservation de la taille

        For lInd = 0 To (lNbVar - 1)
            Dim lpNomVar As IntPtr
            Dim lpEtatVar As IntPtr
            Dim lpValVar As IntPtr
            Dim lpIdVar As IntPtr

            ' Entry i starts at i * lSizeOfContact and its four pointers follow one pointer size
            ' apart: with 8-byte pointers the value pointer of entry 2 is at 2 * 32 + 16 = 80.
            lpNomVar = System.Runtime.InteropServices.Marshal.ReadIntPtr(lpTabTraVar, lInd * lSizeOfContact)  'Recupération du pointeur sur chaque chaine
            lpEtatVar = System.Runtime.InteropServices.Marshal.ReadIntPtr(lpTabTraVar, lInd * lSizeOfContact + IntPtr.Size)  'Recupération du pointeur sur chaine
            lpValVar = System.Runtime.InteropServices.Marshal.ReadIntPtr(lpTabTraVar, lInd * lSizeOfContact + 2 * IntPtr.Size)  'Recupération du pointeur sur chaine
            lpIdVar = System.Runtime.InteropServices.Marshal.ReadIntPtr(lpTabTraVar, lInd * lSizeOfContact + 3 * IntPtr.Size)  'Recupération du pointeur sur chaine

            ' PtrToStringAnsi returns Nothing for a null pointer, so fields left empty by native
            ' code come back as Nothing.
            aVBATabNomVar(lInd) = System.Runtime.InteropServices.Marshal.PtrToStringAnsi(lpNomVar)          'Recupération de la chaine ds le tblx fctx
            aVBATabEtatVar(lInd) = System.Runtime.InteropServices.Marshal.PtrToStringAnsi(lpEtatVar)          'Recupération de la chaine ds le tblx fctx
            aVBATabValVar(lInd) = System.Runtime.InteropServices.Marshal.PtrToStringAnsi(lpValVar)          'Recupération de la chaine ds le tblx fctx
            ' When aInTxt is 0 every CRLF in a value becomes the RTF paragraph marker, so "a" CRLF
            ' "b" becomes "a\par b"; Nothing values are skipped.
            If aInTxt = 0 AndAlso aVBATabValVar(lInd) IsNot Nothing Then
                aVBATabValVar(lInd) = aVBATabValVar(lInd).Replace(vbCrLf, "\par ")
            End If
            aVBATabIdVar(lInd) = System.Runtime.InteropServices.Marshal.PtrToStringAnsi(lpIdVar)          'Recupération de la chaine ds le tblx fctx

            ' Each non-null string is released with FreeCoTaskMem, which requires every returned
            ' string to come from the COM task allocator, as the names allocated above do.
            If Not (lpNomVar.Equals(IntPtr.Zero)) Then
                System.Runtime.InteropServices.Marshal.FreeCoTaskMem(lpNomVar)
            End If
            If Not (lpEtatVar.Equals(IntPtr.Zero)) Then
                System.Runtime.InteropServices.Marshal.FreeCoTaskMem(lpEtatVar)
            End If
            If Not (lpValVar.Equals(IntPtr.Zero)) Then
                System.Runtime.InteropServices.Marshal.FreeCoTaskMem(lpValVar)
            End If
            If Not (lpIdVar.Equals(IntPtr.Zero)) Then
                System.Runtime.InteropServices.Marshal.FreeCoTaskMem(lpIdVar)
            End If
        Next

        ' The table is freed last, after all its pointers have been read, through the pointer
        ' returned by native code.
        System.Runtime.InteropServices.Marshal.FreeCoTaskMem(lpTabTraVar)

    End Sub

    Sub VBGetTabVarFromFicheC(ByVal aNomVar As String, ByRef aVBATabNomVar() As String, ByRef aVBATabEtatVar() As String, ByRef aVBATabValVar() As String, ByRef aVBATabIdVar() As String)
        ' Same exchange as VBGetTabVarFromC, but the table goes to VBCMonteFiche with its entries
        ' left as allocated and the field name aNomVar passed separately; the input array only
        ' sets the initial count, and there is neither exception handling nor CRLF conversion.
        WriteTrace("  VBGetTabVarFromFicheC")
        Dim lInd As Integer
        Dim lNbVar As Integer
        Dim lSizeOfContact As Integer       'sizeof(XVBCCONTACT)  -> sizeof = taille en octets + alignement de variables
        Dim lpTabTraVar As IntPtr           'Pointeur sur le Tableau chainé des variables
        Dim VBTabVarChain As XVBCTABVARIABLE


        lNbVar = Information.UBound(aVBATabNomVar) + 1 'Nombre d'objet contact a remplir
        lSizeOfContact = 4 * IntPtr.Size 'Taille de la strucutre XVBCCONTACT alignée
        lpTabTraVar = System.Runtime.InteropServices.Marshal.AllocCoTaskMem(lNbVar * lSizeOfContact)          'Reservation de la place necessaire en memoire

        VBTabVarChain.VbNbVar = lNbVar                      'Copie De la longueur en C
        VBTabVarChain.VbTabVar = lpTabTraVar                'Copie du pointeur sur la structure en C

        ' The field name is copied to ANSI task memory only for the duration of the native call
        ' and freed right after it.
        Dim lpNomVar As IntPtr = Marshal.StringToCoTaskMemAnsi(aNomVar)    'Allocation pour rechercher le champ
        VBCMonteFiche(VBTabVarChain, gpxGlo, lpNomVar)              'Appel de la fonction en C
        System.Runtime.InteropServices.Marshal.FreeCoTaskMem(lpNomVar)

        ' Count and table pointer are read back because VBCMonteFiche may replace them; the loop
        ' below reads and frees entries exactly as in VBGetTabVarFromC.
        lNbVar = VBTabVarChain.VbNbVar                      'Recuperation de la longueur
        lpTabTraVar = VBTabVarChain.VbTabVar                'Recuperation du pointeur sur le tableau

        ReDim aVBATabNomVar(lNbVar - 1)                     'Reservation de la taille
        ReDim aVBATabEtatVar(lNbVar - 1)                    'Reservation de la taille
        ReDim aVBATabValVar(lNbVar - 1)                     'Reservation de la taille
        ReDim aVBATabIdVar(lNbVar - 1)                      'Reservation de la taille

        For lInd = 0 To (lNbVar - 1)
            Dim lpNomVar1 As IntPtr
            Dim lpEtatVar As IntPtr
            Dim lpValVar As IntPtr
            Dim lpIdVar As IntPtr

            lpNomVar1 = System.Runtime.InteropServices.Marshal.ReadIntPtr(lpTabTraVar, lInd * lSizeOfContact)  'Recupération du pointeur sur chaque chaine
            lpEtatVar = System.Runtime.InteropServices.Marshal.ReadIntPtr(lpTabTraVar, lInd * lSizeOfContact + IntPtr.Size)  'Recupération du pointeur sur chaine
            lpValVar = System.Runtime.InteropServices.Marshal.ReadIntPtr(lpTabTraVar, lInd * lSizeOfContact + 2 * IntPtr.Size)  'Recupération du pointeur sur chaine
            lpIdVar = System.Runtime.InteropServices.Marshal.ReadIntPtr(lpTabTraVar, lInd * lSizeOfContact + 3 * IntPtr.Size)  'Recupération du pointeur sur chaine

            aVBATabNomVar(lInd) = System.Runtime.InteropServices.Marshal.PtrToStringAnsi(lpNomVar1)          'Recupération de la chaine ds le tblx fctx
            aVBATabEtatVar(lInd) = System.Runtime.InteropServices.Marshal.PtrToStringAnsi(lpEtatVar)          'Recupération de la chaine ds le tblx fctx
            aVBATabValVar(lInd) = System.Runtime.InteropServices.Marshal.PtrToStringAnsi(lpValVar)          'Recupération de la chaine ds le tblx fctx
            aVBATabIdVar(lInd) = System.Runtime.InteropServices.Marshal.PtrToStringAnsi(lpIdVar)          'Recupération de la chaine ds le tblx fctx

            If Not (lpNomVar1.Equals(IntPtr.Zero)) Then
                System.Runtime.InteropServices.Marshal.FreeCoTaskMem(lpNomVar1)
            End If
            If Not (lpEtatVar.Equals(IntPtr.Zero)) Then
                System.Runtime.InteropServices.Marshal.FreeCoTaskMem(lpEtatVar)
            End If
            If Not (lpValVar.Equals(IntPtr.Zero)) Then
                System.Runtime.InteropServices.Marshal.FreeCoTaskMem(lpValVar)
            End If
            If Not (lpIdVar.Equals(IntPtr.Zero)) Then
                System.Runtime.InteropServices.Marshal.FreeCoTaskMem(lpIdVar)
            End If
        Next
        System.Runtime.InteropServices.Marshal.FreeCoTaskMem(lpTabTraVar)
    End Sub

    'Passage de la structure XVBCTABVARIABLE depuis le C
    Sub VBGetTabVarFromStartRao(ByRef aVBATabNomVar() As String, ByRef aVBATabEtatVar() As String, ByRef aVBATabValVar() As String, ByRef aVBATabIdVar() As String)
        ' Same exchange through VBCVarStartRao, which receives only the structure and gpxGlo; the
        ' input array sets only the initial count.
        WriteTrace("  VBGetTabVarFromStartRao")
        Dim lInd As Integer
        Dim lNbVar As Integer
        Dim lSizeOfContact As Integer       'sizeof(XVBCCONTACT)  -> sizeof = taille en octets + alignement de variables
        Dim lpTabTraVar As IntPtr           'Pointeur sur le Tableau chainé des variables
        Dim VBTabVarChain As XVBCTABVARIABLE


        lNbVar = Information.UBound(aVBATabNomVar) + 1 'Nombre d'objet contact a remplir
        lSizeOfContact = 4 * IntPtr.Size 'Taille de la strucutre XVBCCONTACT alignée
        lpTabTraVar = System.Runtime.InteropServices.Marshal.AllocCoTaskMem(lNbVar * lSizeOfContact)          'Reservation de la place necessaire en memoire

        VBTabVarChain.VbNbVar = lNbVar                      'Copie De la longueur en C
        VBTabVarChain.VbTabVar = lpTabTraVar                'Copie du pointeur sur la structure en C

        VBCVarStartRao(VBTabVarChain, gpxGlo)              'Appel de la fonction en C


        ' Count and table pointer are read back because VBCVarStartRao may replace them; every
        ' string and then the table are freed as in VBGetTabVarFromC.
        lNbVar = VBTabVarChain.VbNbVar                      'Recuperation de la longueur
        lpTabTraVar = VBTabVarChain.VbTabVar                'Recuperation du pointeur sur le tableau

        ReDim aVBATabNomVar(lNbVar - 1)                     'Reservation de la taille
        ReDim aVBATabEtatVar(lNbVar - 1)                    'Reservation de la taille
        ReDim aVBATabValVar(lNbVar - 1)                     'Reservation de la taille
        ReDim aVBATabIdVar(lNbVar - 1)                      'Reservation de la taille

        For lInd = 0 To (lNbVar - 1)
            Dim lpNomVar As IntPtr
            Dim lpEtatVar As IntPtr
            Dim lpValVar As IntPtr
            Dim lpIdVar As IntPtr

            lpNomVar = System.Runtime.InteropServices.Marshal.ReadIntPtr(lpTabTraVar, lInd * lSizeOfContact)  'Recupération du pointeur sur chaque chaine
            lpEtatVar = System.Runtime.InteropServices.Marshal.ReadIntPtr(lpTabTraVar, lInd * lSizeOfContact + IntPtr.Size)  'Recupération du pointeur sur chaine
            lpValVar = System.Runtime.InteropServices.Marshal.ReadIntPtr(lpTabTraVar, lInd * lSizeOfContact + 2 * IntPtr.Size)  'Recupération du pointeur sur chaine
            lpIdVar = System.Runtime.InteropServices.Marshal.ReadIntPtr(lpTabTraVar, lInd * lSizeOfContact + 3 * IntPtr.Size)  'Recupération du pointeur sur chaine

            aVBATabNomVar(lInd) = System.Runtime.InteropServices.Marshal.PtrToStringAnsi(lpNomVar)          'Recupération de la chaine ds le tblx fctx
            aVBATabEtatVar(lInd) = System.Runtime.InteropServices.Marshal.PtrToStringAnsi(lpEtatVar)          'Recupération de la chaine ds le tblx fctx
            aVBATabValVar(lInd) = System.Runtime.InteropServices.Marshal.PtrToStringAnsi(lpValVar)          'Recupération de la chaine ds le tblx fctx
            aVBATabIdVar(lInd) = System.Runtime.InteropServices.Marshal.PtrToStringAnsi(lpIdVar)          'Recupération de la chaine ds le tblx fctx

            If Not (lpNomVar.Equals(IntPtr.Zero)) Then
                System.Runtime.InteropServices.Marshal.FreeCoTaskMem(lpNomVar)
            End If
            If Not (lpEtatVar.Equals(IntPtr.Zero)) Then
                System.Runtime.InteropServices.Marshal.FreeCoTaskMem(lpEtatVar)
            End If
            If Not (lpValVar.Equals(IntPtr.Zero)) Then
                System.Runtime.InteropServices.Marshal.FreeCoTaskMem(lpValVar)
            End If
            If Not (lpIdVar.Equals(IntPtr.Zero)) Then
                System.Runtime.InteropServices.Marshal.FreeCoTaskMem(lpIdVar)
            End If
        Next

        System.Runtime.InteropServices.Marshal.FreeCoTaskMem(lpTabTraVar)
    End Sub

    ''' <summary>
    ''' Shifts the elements after aDelItem one place left, then shrinks the array by one: {5, 6, 7}
    ''' with aDelItem 1 becomes {5, 7}; a one-element array becomes empty, an index at or past the
    ''' end drops only the last element, and an empty array makes ReDim (-2) throw.
    ''' </summary>
    Sub RemoveTabInt32Elem(ByRef aTabInt32() As Int32, ByVal aDelItem As Integer)
        Dim lCpt As Integer

        For lCpt = aDelItem To aTabInt32.Length - 2
            aTabInt32(lCpt) = aTabInt32(lCpt + 1)
        Next
        ReDim Preserve aTabInt32(aTabInt32.Length - 2)
    End Sub

    ''' <summary>
    ''' String version of RemoveTabInt32Elem, with the same shifting, shrinking and edge cases.
    ''' </summary>
    Sub RemoveTabStringElem(ByRef aTabString() As String, ByVal aDelItem As Integer)
        Dim lCpt As Integer

        For lCpt = aDelItem To aTabString.Length - 2
            aTabString(lCpt) = aTabString(lCpt + 1)
        Next
        ReDim Preserve aTabString(aTabString.Length - 2)
    End Sub

End Module
