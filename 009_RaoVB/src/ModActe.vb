' Opens documents (actes) read-only in Word and records who works on them. The two viewing
' routines start or reuse Word and fetch the document to a local file, from a web service or from
' a remote file zone. They then open it, hand control to DoLoopVisuActe, delete the local copy,
' and quit Word if no document is left open. When a local settings file switches blocking on, the
' blocking routines check, create and remove a remote lock file named after the document, holding
' the user's domain, machine, profile and login name. WriteAcess downloads a shared XML log of
' entries and exits per user and process, updates it and uploads it back, identifying the user
' through GetUserXml.
Imports System.IO
Imports System.Text

Imports Authentic.Windows

Partial Module ModActe
    Private log As Common.Logging.ILog = Common.Logging.LogManager.GetLogger(GetType(ModActe))

    ''' <summary>
    ''' Visualisation de l'acte dans word
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub VisuActeUI(ByVal IdActe As String, Optional ByVal versionActe As String = "0")

        '-- 20150331 Appel méthode CreateApplicationWord
        CreateApplicationWord()

        Dim lHWND As Int64
        ' The Word macro GetHwnd returns Word's main window handle, and the two Win32 calls below
        ' use it to bring Word in front.
        lHWND = gMonWord.Run("GetHwnd")

        ClassWin32Api.SetForegroundWindow(lHWND)
        ClassWin32Api.BringWindowToTop(lHWND)

        ' Word is made visible and restored to its normal window state so a hidden or minimized
        ' instance still shows the document.
        gMonWord.Visible = True
        gMonWord.WindowState = Microsoft.Office.Interop.Word.WdWindowState.wdWindowStateNormal

        ' The local name joins the work folder, the id and the version; id 123 and version 0 give
        ' AC_123_0.doc. The folder setting must end with a separator, since none is added.
        Dim gActeName As String = My.Settings.RepertoireTravail & "AC_" & IdActe & "_" & versionActe & ".doc"

        Dim vFile As New FileInfo(gActeName)

        ' The service, built with the token held in ModAsp, writes the document for this id and
        ' version into vFile, the same path opened below.
        Dim service As New Authentic.Portail.Services.Rest.ActeService(ModAsp.gToken)
        service.GetActe(IdActe, versionActe, vFile)

        gMonWord.Activate()

        ' A plain read-only open is tried first. If Word throws, the file is opened again with
        ' OpenAndRepair and automatic format detection. An error on that second attempt is not
        ' caught here.
        Try
            gMonDoc = gMonWord.Documents.Open(FileName:=gActeName, ConfirmConversions:=False, ReadOnly:=True)
        Catch ex As Exception
            gMonDoc = gMonWord.Documents.Open(FileName:=gActeName, ConfirmConversions:=False, ReadOnly:=True, AddToRecentFiles:=False, PasswordDocument:="", PasswordTemplate:="", Revert:=False, _
                                    WritePasswordDocument:="", WritePasswordTemplate:="", Format:=Microsoft.Office.Interop.Word.WdOpenFormat.wdOpenFormatAuto, Visible:=True, OpenAndRepair:=True)
        End Try

        Try

            gDocName = gMonDoc.Name

            gMonDoc.Activate()

            ' Runs the Word macro WordStartCancelSave with the document name and this process id.
            gMonWord.Run("WordStartCancelSave", gMonDoc.Name, System.Diagnostics.Process.GetCurrentProcess.Id)

            DoLoopVisuActe()

            ' The local copy is deleted after DoLoopVisuActe returns. Any exception in this
            ' block is traced and the deletion is attempted again.
            KillSecure(gActeName)
        Catch ex As Exception
            WriteTrace("ERREUR VisuActeUI : ", ex)
            KillSecure(gActeName)
        End Try
        ' Word is quit without saving only when no document remains open, so a session holding
        ' other documents keeps running.
        If gMonWord.Documents.Count = 0 Then
            gMonWord.Quit(False)
        End If
    End Sub

    Public Sub VisuActe()

        '-- 20150331 Appel méthode CreateApplicationWord
        CreateApplicationWord()

        Dim lHWND As Int64
        lHWND = gMonWord.Run("GetHwnd")
        ClassWin32Api.SetForegroundWindow(lHWND)
        ClassWin32Api.BringWindowToTop(lHWND)

        gMonWord.Visible = True
        gMonWord.WindowState = Microsoft.Office.Interop.Word.WdWindowState.wdWindowStateNormal

        Dim gActeName As String
        Dim vNomFicUnix As String
        Dim vNomRepUnix As String

        ' The local file name comes from command-line argument 5. The remote path is .\ followed
        ' by arguments 4 and 5 concatenated with no separator, then formatted by
        ' AspFormatCheminContainers.
        gActeName = "C:\Pelvimex\Authentic\Fichiers\" & gCmdArgs(5)

        vNomFicUnix = gActeName
        vNomRepUnix = gAsp.AspFormatCheminContainers(".\" & gCmdArgs(4) & gCmdArgs(5))

        ' Downloads from the TEMP zone straight to the full local file name built above.
        gAsp.GetFile(vNomRepUnix, _
                    vNomFicUnix, _
                    Asp.ModAsp.E_ASP_ZONE.TEMP, _
                    gIdAsp, _
                    False)


        gMonWord.Activate()

        Try
            gMonDoc = gMonWord.Documents.Open(FileName:=gActeName, ConfirmConversions:=False, ReadOnly:=True)
        Catch ex As Exception
            gMonDoc = gMonWord.Documents.Open(FileName:=gActeName, ConfirmConversions:=False, ReadOnly:=True, AddToRecentFiles:=False, PasswordDocument:="", PasswordTemplate:="", Revert:=False, _
                                    WritePasswordDocument:="", WritePasswordTemplate:="", Format:=Microsoft.Office.Interop.Word.WdOpenFormat.wdOpenFormatAuto, Visible:=True, OpenAndRepair:=True)
        End Try

        Try

            gDocName = gMonDoc.Name

            gMonDoc.Activate()

            gMonWord.Run("WordStartCancelSave", gMonDoc.Name, System.Diagnostics.Process.GetCurrentProcess.Id)

            DoLoopVisuActe()

            KillSecure(gActeName)
        Catch ex As Exception
            WriteTrace("ERREUR VisuActe : ", ex)
            KillSecure(gActeName)
        End Try
        If gMonWord.Documents.Count = 0 Then
            gMonWord.Quit(False)
        End If
    End Sub


    ''' <summary>
    ''' 0 pas de blocage
    ''' 1 blocage lecture seule
    ''' 2 blocage blocant
    ''' </summary>
    ''' <returns>Type de verrou</returns>
    ''' <remarks></remarks>
    Function gBlocage() As Integer

        ' The lock mode is the first character of Blocage.txt: '1' gives 1, '2' gives 2, and any
        ' other character or a missing file gives 0. FileShare.ReadWrite lets the file be read
        ' while another process has it open.
        If File.Exists("C:\Pelvimex\Authentic\exe\Blocage.txt") Then
            Dim vStream As Stream
            Dim vReader As StreamReader
            Dim vChaineBlocage As String


            vStream = File.Open("C:\Pelvimex\Authentic\exe\Blocage.txt", FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            vReader = New StreamReader(vStream, System.Text.Encoding.GetEncoding(28591))
            vChaineBlocage = vReader.ReadToEnd()
            vReader.Close()
            If vChaineBlocage.Substring(0, 1) = "1" Then
                Return 1
            ElseIf vChaineBlocage.Substring(0, 1) = "2" Then
                Return 2
            End If
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Determine si l'acte passé en paramètre est bloqué par un utilisateur
    ''' </summary>
    ''' <param name="aActeName">Nom de l'acte</param>
    ''' <remarks></remarks>
    Sub IsActeBloquer(ByVal aActeName As String)
        Dim iRetBlocage As Integer 'as0.1.1 Blocage
        Dim vFrmUsr As FenBlocageActe
        Dim vNomFic As String
        Dim vUserBlocage, vUser As UserGroup
        'as0.1.1 Debut Blocage

        iRetBlocage = gBlocage()

        WriteTrace("  IsActeBloquer : Activation blocage : " & iRetBlocage)
        Try
            ' At 1 or 2 the remote lock file is fetched fresh. Its local copy is deleted first, so
            ' the existence check below reflects only the download.
            If iRetBlocage >= 1 Then
                ' The lock name is BL_ plus the document name up to its first dot plus .xml, so
                ' AC_123_0.doc gives BL_AC_123_0.xml. A name with no dot makes IndexOf return -1,
                ' Substring throws, and the Catch traces it.
                vNomFic = "BL_" & aActeName.Substring(0, aActeName.IndexOf(".")) & ".xml"
                If File.Exists("C:\Pelvimex\Authentic\Fichiers\" & vNomFic) Then
                    System.IO.File.Delete("C:\Pelvimex\Authentic\Fichiers\" & vNomFic)
                End If
                SDosFileRecupFtp(vNomFic)

                'as0.1.1 FIN Blocage

                If File.Exists("C:\Pelvimex\Authentic\Fichiers\" & vNomFic) Then
                    vUserBlocage = DeSerializeObject("C:\Pelvimex\Authentic\Fichiers\" & vNomFic, GetType(UserGroup))
                    vUser = GetUserXml()
                    ' The lock counts as someone else's when domain, machine or profile differ;
                    ' the login name is not compared. If all three match, the user already holds
                    ' the lock and nothing more is done.
                    If vUserBlocage.User(0).Domaine <> vUser.User(0).Domaine Or vUserBlocage.User(0).Machine <> vUser.User(0).Machine Or vUserBlocage.User(0).Profil <> vUser.User(0).Profil Then
                        Dim frmMessage As New MsgRao

                        WriteTrace("Acte bloqué")
                        vFrmUsr = New FenBlocageActe

                        ' The form gets the lock mode and the holder's profile, machine and login
                        ' name.
                        vFrmUsr.AfficherInfos(iRetBlocage, vUserBlocage.User(0).Profil, vUserBlocage.User(0).Machine, vUserBlocage.User(0).Libelle)

                        vFrmUsr.ShowDialog() 'as0.1.1 Blocage

                        ' gRetBeforeClose is read after the dialog closes. Yes sets argument 1 to
                        ' BLOCAGE, which makes DeBlocageActe leave the other user's lock in place.
                        ' Cancel deletes that lock and writes one for the current user. Any other
                        ' result changes nothing.
                        If gRetBeforeClose = System.Windows.Forms.DialogResult.Yes Then
                            gCmdArgs(1) = "BLOCAGE"
                        ElseIf gRetBeforeClose = System.Windows.Forms.DialogResult.Cancel Then
                            SDosFileDeleteFtp(vNomFic)
                            BlocageActe(aActeName)
                        End If
                    End If
                Else

                    ' No lock exists, so the current user takes it.
                    BlocageActe(aActeName)

                End If
            End If
        Catch ex As Exception
            WriteTrace("ERREUR IsActeBloquer : ", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Blocage de l'acte
    ''' </summary>
    ''' <param name="aActeName">Nom de l'acte</param>
    ''' <remarks></remarks>
    Sub BlocageActe(ByVal aActeName As String)
        Dim UserGroup As UserGroup
        Dim vNomFic As String

        WriteTrace("  BlocageActe")
        ' The mode is read again here, so a call with blocking off does nothing. The lock is
        ' serialized locally, sent through SDosFileSendFtp, then its local copy is removed.
        If gBlocage() >= 1 Then 'as0.1.1 Blocage
            UserGroup = GetUserXml()
            vNomFic = "BL_" & aActeName.Substring(0, aActeName.IndexOf(".")) & ".xml"

            SerializeObject("C:\Pelvimex\Authentic\Fichiers\" & vNomFic, UserGroup)


            SDosFileSendFtp(vNomFic)
            System.IO.File.Delete("C:\Pelvimex\Authentic\Fichiers\" & vNomFic)

        End If

    End Sub

    ''' <summary>
    ''' Dé-blocage de l'acte
    ''' </summary>
    ''' <param name="aActeName">Nom de l'acte</param>
    ''' <remarks></remarks>
    Sub DeBlocageActe(ByVal aActeName As String)
        Dim vNomFic As String
        WriteTrace("  DeBlocageActe")
        If gBlocage() >= 1 Then 'as0.1.1 Blocage

            ' Argument 1 is BLOCAGE when this run opened a document locked by someone else, so
            ' that user's remote lock is kept.
            If gCmdArgs(1) <> "BLOCAGE" Then

                ' A bare name gets .doc so the up-to-the-dot rule still applies; AC_123_0 gives
                ' BL_AC_123_0.xml. WriteAcess also receives the extended name.
                If aActeName.IndexOf(".") < 0 Then aActeName = aActeName & ".doc"
                vNomFic = "BL_" & aActeName.Substring(0, aActeName.IndexOf(".")) & ".xml"

                SDosFileDeleteFtp(vNomFic)
            End If
        End If
        ' The exit is logged with mode 2 whether or not blocking is on.
        WriteAcess(aActeName, 2)

    End Sub

    ''' <summary>
    ''' Récupération des informations de l'utilisateur courant
    ''' </summary>
    ''' <returns>Informations utilisateurs</returns>
    ''' <remarks></remarks>
    Function GetUserXml() As UserGroup

        Dim vReader As StreamReader
        Dim vLigne As String
        Dim UserGroup As New UserGroup
        Dim vIdD, vIdF As Integer

        ' A single-element User array holds the current user. Domain, machine and profile are
        ' upper-cased, so the comparisons in IsActeBloquer don't depend on how the system reports
        ' their case.
        UserGroup.User = New User(0) {}

        UserGroup.User(0) = New User()

        UserGroup.User(0).Domaine = System.Environment.UserDomainName.ToUpper()
        UserGroup.User(0).Machine = System.Environment.MachineName.ToUpper
        UserGroup.User(0).Profil = System.Environment.UserName.ToUpper

        vReader = New StreamReader("C:\Pelvimex\Authentic\exe\Evt\login.txt", System.Text.Encoding.GetEncoding("ISO-8859-1"))
        vLigne = vReader.ReadToEnd()
        vReader.Close()

        vIdD = vLigne.IndexOf("<USER>")
        vIdF = vLigne.IndexOf("</USER>")

        ' Libelle is the text between the first <USER> and the first </USER>, and 6 skips the
        ' opening tag. For <USER>ABC</USER>, vIdD is 0 and vIdF is 9, so Substring(6, 3) gives
        ' ABC.
        UserGroup.User(0).Libelle = vLigne.Substring(vIdD + 6, vIdF - vIdD - 6)

        Return UserGroup


    End Function

    ''' <summary>
    ''' Edition juridique
    ''' </summary>
    ''' <param name="aFileName">Nom du fichier</param>
    ''' <remarks></remarks>
    Sub EditionJuridique(ByVal aFileName As String)
        Dim vProcess As New Process

        Try

            vProcess.StartInfo.FileName = "C:\Pelvimex\Authentic\exe\editChoix.exe"
            ' editChoix.exe gets the file name up to its first dot as its only argument. The
            ' process is not waited on, and a failure to start it is ignored.
            vProcess.StartInfo.Arguments = aFileName.Substring(0, aFileName.IndexOf("."))
            vProcess.Start()

        Catch

        End Try

    End Sub

    ''' <summary>
    ''' Gestion des acces utilisateurs
    ''' </summary>
    ''' <param name="aActeName">Nom de l'acte</param>
    ''' <param name="aInOut">Entrée ou sortie </param>
    ''' <remarks></remarks>
    Sub WriteAcess(ByVal aActeName As String, ByVal aInOut As Int32)

        Dim vIndex As Integer
        Dim vDateFile As String
        Dim vUser As UserGroup
        Dim vPid As String
        Dim vUserIndex, vProcIndex As Integer
        Dim Acces As Acces
        Dim vNomFicUnix As String
        Dim vNomRepUnix As String

        ' aInOut 1 records an entry and 2 an exit; other values add a record with neither time
        ' set. The whole log is downloaded, changed in memory and uploaded again.
        WriteTrace("  WriteAcess")
        Try
            ' Deleting the local copy first means the check after GetFile sees only what it fetched. If
            ' the download fails, the log starts from an empty Acces.
            If File.Exists("C:\Pelvimex\Authentic\Fichiers\Access.xml") Then
                System.IO.File.Delete("C:\Pelvimex\Authentic\Fichiers\Access.xml")
            End If
            vNomRepUnix = "./Pelvimex/tmp/Access.xml"
            vNomFicUnix = "C:\Pelvimex\Authentic\Fichiers\Access.xml"


            gAsp.GetFile(vNomRepUnix, _
                     vNomFicUnix, _
                     Asp.ModAsp.E_ASP_ZONE.DEFAUT, _
                     gIdAsp, _
                     False)

            If Not File.Exists("C:\Pelvimex\Authentic\Fichiers\Access.xml") Then

                Acces = New Acces

            Else

                Try
                    Acces = DeSerializeObjectUtf8("C:\Pelvimex\Authentic\Fichiers\Access.xml", GetType(Acces))
                Catch ex As Exception
                    ' An unreadable log is replaced by an empty one. First, a copy is uploaded
                    ' under a name holding the year, month and day joined by underscores, without
                    ' zero padding.
                    Acces = New Acces
                    If File.Exists("C:\Pelvimex\Authentic\Fichiers\Access.xml") Then
                        vDateFile = Now.Year & "_" & Now.Month & "_" & Now.Day

                        vNomRepUnix = "./Pelvimex/tmp/Access_" & vDateFile & ".xml"
                        vNomFicUnix = "C:\Pelvimex\Authentic\Fichiers\Access.xml"


                        gAsp.PutFile(vNomRepUnix, _
                                 vNomFicUnix, _
                                 Asp.ModAsp.E_ASP_ZONE.DEFAUT, _
                                 gIdAsp, _
                                 False)

                    End If
                End Try

            End If

            vUser = GetUserXml()
            ' The process id is stored as a string; exits are matched on it together with the file
            ' name.
            vPid = System.Diagnostics.Process.GetCurrentProcess.Id

            vUserIndex = -1
            vProcIndex = -1

            If Not Acces.Utilisateurs Is Nothing Then

                For vIndex = 0 To Acces.Utilisateurs.Length - 1
                    ' Users are matched on login name, machine and profile; the domain is not kept
                    ' in the log.
                    If Acces.Utilisateurs(vIndex).User = vUser.User(0).Libelle And Acces.Utilisateurs(vIndex).Machine = vUser.User(0).Machine And Acces.Utilisateurs(vIndex).Profil = vUser.User(0).Profil Then

                        vUserIndex = vIndex

                        If aInOut = 2 Then
                            Dim vIndexProc As Integer
                            ' Newest records sit at index 0, so scanning from the start stamps
                            ' the exit on the newest record with the same Pid and file.
                            For vIndexProc = 0 To Acces.Utilisateurs(vIndex).Proc.Length - 1
                                If Acces.Utilisateurs(vIndex).Proc(vIndexProc).Pid = vPid And Acces.Utilisateurs(vIndex).Proc(vIndexProc).File = aActeName Then
                                    Acces.Utilisateurs(vIndex).Proc(vIndexProc).Sortie = Format(Now, "dd/MM/yyyy HH:mm:ss")
                                    ' Any value other than -1 stops the add below from adding a
                                    ' record. With no matching record, an exit still adds a
                                    ' new record that has only Sortie filled.
                                    vProcIndex = 1
                                    Exit For
                                End If
                            Next
                        End If
                        Exit For
                    End If
                Next

            End If

            ' A user not yet in the log is appended at the end of Utilisateurs, and vUserIndex
            ' then points at that new slot.
            If vUserIndex = -1 Then
                If Acces.Utilisateurs Is Nothing Then
                    ReDim Acces.Utilisateurs(0)
                Else

                    ReDim Preserve Acces.Utilisateurs(Acces.Utilisateurs.Length)
                End If
                vUserIndex = Acces.Utilisateurs.Length - 1

                Acces.Utilisateurs(vUserIndex) = New Utilisateur

                Acces.Utilisateurs(vUserIndex).Machine = vUser.User(0).Machine
                Acces.Utilisateurs(vUserIndex).Profil = vUser.User(0).Profil
                Acces.Utilisateurs(vUserIndex).User = vUser.User(0).Libelle

            End If

            ' A new record is added for every entry, and for an exit that matched no record.
            If vProcIndex = -1 Then

                If Acces.Utilisateurs(vUserIndex).Proc Is Nothing Then
                    ReDim Acces.Utilisateurs(vUserIndex).Proc(0)
                Else

                    ' Records stay newest first and number at most 50. With 50 or more, the array
                    ' is cut to 50 and the shift drops the last record; with fewer it grows by
                    ' one. For example, 3 records grow to 4, and Array.Copy moves 0..2 to 1..3,
                    ' coping with the overlap in one array, which frees index 0.
                    If Acces.Utilisateurs(vUserIndex).Proc.Length > 49 Then
                        ReDim Preserve Acces.Utilisateurs(vUserIndex).Proc(49)
                    Else
                        ReDim Preserve Acces.Utilisateurs(vUserIndex).Proc(Acces.Utilisateurs(vUserIndex).Proc.Length)
                    End If
                    Array.Copy(Acces.Utilisateurs(vUserIndex).Proc, 0, Acces.Utilisateurs(vUserIndex).Proc, 1, Acces.Utilisateurs(vUserIndex).Proc.Length - 1)

                End If
                vProcIndex = 0
                Acces.Utilisateurs(vUserIndex).Proc(vProcIndex) = New Proc

                ' Cont, Dos and SDos take the shared gContActe, gDosActe and gSDosActe minus their
                ' first 9, 7 and 4 characters. A shorter value makes Substring throw, and the
                ' Catch skips the whole upload.
                Acces.Utilisateurs(vUserIndex).Proc(vProcIndex).Cont = gContActe.Substring(9)
                Acces.Utilisateurs(vUserIndex).Proc(vProcIndex).Dos = gDosActe.Substring(7)
                Acces.Utilisateurs(vUserIndex).Proc(vProcIndex).SDos = gSDosActe.Substring(4)
                Acces.Utilisateurs(vUserIndex).Proc(vProcIndex).Pid = vPid
                Acces.Utilisateurs(vUserIndex).Proc(vProcIndex).File = aActeName
                Acces.Utilisateurs(vUserIndex).Proc(vProcIndex).Entree = ""
                Acces.Utilisateurs(vUserIndex).Proc(vProcIndex).Sortie = ""

                Select Case aInOut
                    Case 1
                        Acces.Utilisateurs(vUserIndex).Proc(vProcIndex).Entree = Format(Now, "dd/MM/yyyy HH:mm:ss")
                    Case 2
                        Acces.Utilisateurs(vUserIndex).Proc(vProcIndex).Sortie = Format(Now, "dd/MM/yyyy HH:mm:ss")
                End Select

            End If

            ' The log is written as UTF-8 and uploaded to the same remote path it was fetched
            ' from.
            SerializeObjectUtf8("C:\Pelvimex\Authentic\Fichiers\Access.xml", Acces)

            vNomRepUnix = "./Pelvimex/tmp/Access.xml"
            vNomFicUnix = "C:\Pelvimex\Authentic\Fichiers\Access.xml"


            gAsp.PutFile(vNomRepUnix, _
                vNomFicUnix, _
                Asp.ModAsp.E_ASP_ZONE.DEFAUT, _
                gIdAsp, _
                False)
        Catch ex As Exception
            WriteTrace("ERREUR WriteAcess : ", ex)
        End Try

    End Sub


End Module
