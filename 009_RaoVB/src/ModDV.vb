' Launches the external DonatVifs program and keeps the open Word document in line with the DV
' files it works from. DV reads connection and path settings through VBGetParamsFtp and
' VBGetParamsDS, packs them into one pipe-separated argument string and starts the program without
' waiting for it. CtrlM5 runs only when the first command-line argument is "DV". It refreshes
' automatic answers when a local name's MD5 changes, then compares the current hash of each of ten
' DV files with its stored one. For each file whose hash changed, SupprClauseDocDV removes the
' matching inserted clause. CtrlBloqueDV uses a marker file to set either gWordEvt or
' gBloqueDVCreate.
Imports System.IO
Imports Word = Microsoft.Office.Interop.Word
Imports Authentic.Rao.Aglae
Module ModDV
    Dim log As Common.Logging.ILog = Common.Logging.LogManager.GetLogger(GetType(ModDV))
    ''' <summary>
    ''' Lancement de DonatVifs avec les paramètres de connexion
    ''' </summary>
    Public Sub DV()
        Dim vFichDp As String
        Dim vNumDp As String
        Dim vNbDp As String
        Dim vNumpart As String
        Dim vIdx As Integer
        Dim vProc As New Process
        Dim vBlocNIV0 As IntPtr
        Dim vBlocNIV1 As IntPtr
        Dim vFichFin As String
        Dim vPath As String
        Dim vFichion As String
        Dim vIdent As String
        Dim vMotDpPat As String
        Dim vNomDir As String
        Dim vFichRepon As String
        Dim vMotDpDir As String

        ' Récup Infos Branchement aglae (base)
        VBGetParamsFtp(vFichDp, vNumDp, vNbDp, vNumpart, gpxGlo, 8)
        ' Backslashes become slashes so LastIndexOf("/") finds the last separator; vFichFin keeps
        ' the directory with its trailing slash, e.g. "a\b\c.dat" gives "a/b/". A value with no
        ' separator gives an empty string.
        vNumpart = vNumpart.Replace("\", "/") 'Numero de la partition
        vFichFin = vNumpart.Substring(0, vNumpart.LastIndexOf("/") + 1)

        'Recup Config VbParamDS
        VBGetParamsDS(vFichDp, gpxGlo)
        vFichDp = vFichDp.Replace("\", "/") 'Sauvegarde ZMM finale

        'Recup Config VbParamFTP
        VBGetParamsFtp(vFichion, vIdent, vMotDpPat, vMotDpDir, gpxGlo, 5)
        vMotDpDir = vMotDpDir.Replace("\", "/")
        ' Drops the last character of the directory, so "x/y/" becomes "x/y" before it is joined
        ' to vFichion.
        vMotDpDir = vMotDpDir.Substring(0, vMotDpDir.Length - 1)
        ' Four fields joined by "|": the DS save path, vFichion followed by the trimmed directory,
        ' the partition directory, and the second command-line argument, which must exist.
        vFichDp = vFichDp & "|" & vFichion & vMotDpDir & "|" & vFichFin & "|" & gCmdArgs(1)

        '
        ' *** Execution Donat
        '

        Try
            vProc.StartInfo.FileName = "C:\Pelvimex\Authentic\exe\DonatVifs.exe"
            vProc.StartInfo.Arguments = vFichDp
            vProc.Start()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Suppression des clauses du document dont le fichier DV a été modifié
    ''' </summary>
    Public Sub CtrlM5()
        Dim vNormDpName As String
        Dim vNumDp As String
        Dim vNbDp As Integer
        Dim vNumpart As String
        Dim vIdx As Integer
        Dim vFichDp() As String
        Dim vNumDpBlanc() As String
        Dim vStatutDp() As String
        Dim vMd5Ws() As String
        Dim vFichNewRep As String
        Dim vMotDpPat As String
        Dim vPath As String
        Dim vMd5Concat As String
        Dim vMd5New As String
        Dim vMd5DtRep As String
        If gCmdArgs(0) = "DV" Then
            vNbDp = 10

            ReDim vFichDp(vNbDp - 1)
            ReDim vNumDpBlanc(vNbDp - 1)
            ReDim vStatutDp(vNbDp - 1)
            ReDim vMd5Ws(vNbDp - 1)

            VBGetNameLocal(vNormDpName, gpxGlo, 24)
            vMd5New = CrypterEnMD5(vNormDpName)
            ' gMd5DtRep holds the last hash handled and is updated only after the macro runs
            ' without error, so a failed run is retried on the next call.
            If gMd5DtRep <> vMd5New Then
                'Synchro Msg avec fic resp
                Try
                    ActiveUserWindow()
                    ' The user's selection is saved before jumping to the document start and
                    ' reselected after the macro, so the cursor does not move.
                    Dim range As Word.Range = gMonWord.Selection.Range
                    gMonWord.Selection.HomeKey(Word.WdUnits.wdStory, False)
                    gMonWord.Run("RéponseAuxVariablesAutomatique", 1)
                    range.Select()
                    gMd5DtRep = vMd5New
                Catch

                End Try
            End If
            'Constitue un Tableau de Suivi du Statut Indépendant et Synchronisé
            For vIdx = 1 To vNbDp
                ' Builds the variable names "M5-DV01.1" through "M5-DV10.1"; index i in every
                ' parallel array refers to file number i+1.
                vFichDp(vIdx - 1) = "M5-DV" & vIdx.ToString.PadLeft(2, "0"c) & ".1"
            Next
            'Remplit avec les valeurs actuelles
            VBGetTabVarFromC(vFichDp, vNumDpBlanc, vMd5Ws, vStatutDp, 0, 1)

            'vérifie si le fichier a été modifié depuis Md5Ws
            For vIdx = 1 To vNbDp
                ' Paths run from DV01.txt to DV10.txt; a file that does not exist is skipped and
                ' leaves its clause alone.
                If File.Exists("C:\Pelvimex\Authentic\Fichiers\DV" & vIdx.ToString.PadLeft(2, "0"c) & ".txt") Then
                    vMd5Concat = CrypterEnMD5("C:\Pelvimex\Authentic\Fichiers\DV" & vIdx.ToString.PadLeft(2, "0"c) & ".txt")
                    ' A mismatch sets gDeclencheRecup and removes the clause for the two-digit
                    ' number, e.g. index 3 targets clauses containing "INTDV03".
                    If vMd5Concat <> vMd5Ws(vIdx - 1) Then
                        gDeclencheRecup = 1
                        SupprClauseDocDV(vIdx.ToString.PadLeft(2, "0"c))
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Finds the first entry of gTabInsertNomClause containing "INTDV" plus the number, as a
    ''' substring match, and handles only that entry.
    ''' </summary>
    Public Sub SupprClauseDocDV(ByVal aNumDp As String)
        Dim vIdx As Integer
        For vIdx = 0 To gTabInsertNomClause.Length - 1
            If gTabInsertNomClause(vIdx).IndexOf("INTDV" & aNumDp) >= 0 Then
                Try
                    ' The entry after the match, or an empty string when there is none, is the
                    ' macro's second argument; RemoveAddinInTab runs only if the macro does not throw.
                    gMonWord.Run("RaoSupprIntDp", gTabInsertNomClause(vIdx), If(vIdx + 1 < gTabInsertNomClause.Length, gTabInsertNomClause(vIdx + 1), ""))
                    RemoveAddinInTab(gTabInsertNomClause(vIdx))
                Catch ex As Exception
                End Try
                ' The loop stops after the first match even when the macro throws.
                Exit For
            End If
        Next
    End Sub
    Sub CtrlBloqueDV()
        Dim vFst As Stream
        Dim vSw As StreamWriter
        Dim e As Exception

        If gCmdArgs(0) = "DV" Then
            Try
                If File.Exists("C:\Pelvimex\Authentic\exe\Evt\BloqueDV.txt") = True Then
                    ' An existing marker only clears gWordEvt. Otherwise gBloqueDVCreate is set
                    ' and an empty marker is created. FileMode.Create truncates any file there,
                    ' and closing the writer also closes the stream.
                    gWordEvt = 0
                Else
                    gBloqueDVCreate = 1
                    vFst = CType(IO.File.Open("C:\Pelvimex\Authentic\exe\Evt\BloqueDV.txt", FileMode.Create, FileAccess.Write, IO.FileShare.ReadWrite), System.IO.Stream)
                    vSw = New StreamWriter(vFst)
                    vSw.Close()
                End If
            Catch e
                MsgBoxTrace(e.Message & vbCrLf & e.Source & vbCrLf & e.StackTrace, MsgBoxStyle.OkOnly, "Rédaction interactive")
            End Try
        End If
    End Sub
End Module
