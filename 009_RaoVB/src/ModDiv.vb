' Launches an external divorce-calculation program and keeps the Word document's divorce clauses
' in step with it. Div and DivCalculateur read server and path settings through the shared gpxGlo
' context, join them into a pipe-separated argument string and start the process without waiting.
' DivCalculateur also loads parameters itself and leaves a marker file, whose presence
' CtrlBloqueDiv tests. IsDivorceBloque reports whether the program is running. CtrlM5 compares DI
' file fingerprints with stored values and removes stale clauses through SupprClauseDocDI, and
' ChargerVarCleDiv loads two groups of key variables.
Imports System.IO
Imports Authentic.Rao
Imports System.Reflection
Imports Common.Logging

Public Module ModDiv

    Dim log As ILog = LogManager.GetLogger(GetType(ModDiv))

    Public Sub Div()
        ' Exécution du calcul de divorce

        Dim lCommande As String
        Dim lFTPserv As String, lFTPUser As String, lFTPPassword As String, lFTPPath As String, lFTPScan As String
        Dim lPsFTPserv As String, lPsFTPUser As String, lPsFTPPassword As String, lPsFTPPath As String

        Dim lProcess As New Process()

        VBCVarDiv(gpxGlo)
        VBGetParamsFtp(lFTPserv, lFTPUser, lFTPPassword, lFTPPath, gpxGlo, 8)
        lFTPPath = lFTPPath.Replace("\", "/")
        ' Keeps the directory part with its trailing slash, e.g. "a/b/c.txt" gives "a/b/"; with no
        ' slash LastIndexOf returns -1 and the result is empty.
        lFTPScan = lFTPPath.Substring(0, lFTPPath.LastIndexOf("/") + 1)
        VBGetParamsDS(lFTPserv, gpxGlo)
        ' Slashes are normalised after VBGetParamsDS, so whatever server value that call leaves is
        ' the one sent.
        lFTPserv = lFTPserv.Replace("\", "/")

        VBGetParamsFtp(lPsFTPserv, lPsFTPUser, lPsFTPPassword, lPsFTPPath, gpxGlo, 5)
        lPsFTPPath = lPsFTPPath.Replace("\", "/")
        ' Drops the last character, e.g. "dir/sub/" becomes "dir/sub"; an empty path makes
        ' Substring throw.
        lPsFTPPath = lPsFTPPath.Substring(0, lPsFTPPath.Length - 1)
        ' Argument layout is server|second server plus path|scan directory|second command
        ' argument, e.g. "srv|ps/dir|a/b/|X".
        lCommande = lFTPserv & "|" & lPsFTPserv & lPsFTPPath & "|" & lFTPScan & "|" & gCmdArgs(1)
        lProcess.StartInfo.FileName = "C:\Pelvimex\Authentic\exe\CalculDivorce.exe"
        lProcess.StartInfo.Arguments = lCommande

        ' Start returns at once; the calculation runs alongside this program.
        lProcess.Start()

    End Sub

    Public Sub DivCalculateur()
        ' Exécution du calculateur de divorce

        Dim lCommande As String
        Dim lFTPserv As String, lFTPUser As String, lFTPPassword As String, lFTPPath As String, lFTPScan As String
        Dim lPsFTPserv As String, lPsFTPUser As String, lPsFTPPassword As String, lPsFTPPath As String

        Dim lProcess As New Process()

        ' Unlike Div, this entry point loads parameters and initialises globals itself before
        ' gpxGlo is read.
        LitParam(gpxGlo, 0)
        ' initialise les variables globales
        InitGlo(0)

        VBCVarDiv(gpxGlo)
        VBGetParamsFtp(lFTPserv, lFTPUser, lFTPPassword, lFTPPath, gpxGlo, 8)
        lFTPPath = lFTPPath.Replace("\", "/")
        lFTPScan = lFTPPath.Substring(0, lFTPPath.LastIndexOf("/") + 1)
        VBGetParamsDS(lFTPserv, gpxGlo)
        lFTPserv = lFTPserv.Replace("\", "/")

        VBGetParamsFtp(lPsFTPserv, lPsFTPUser, lPsFTPPassword, lPsFTPPath, gpxGlo, 5)
        lPsFTPPath = lPsFTPPath.Replace("\", "/")
        lPsFTPPath = lPsFTPPath.Substring(0, lPsFTPPath.Length - 1)
        ' Same layout as Div with a fifth field, AUTO.
        lCommande = lFTPserv & "|" & lPsFTPserv & lPsFTPPath & "|" & lFTPScan & "|" & gCmdArgs(1) & "|AUTO"
        lProcess.StartInfo.FileName = "C:\Pelvimex\Authentic\exe\CalculDivorce.exe"
        lProcess.StartInfo.Arguments = lCommande

        lProcess.Start()

        Try
            ' FileMode.Create leaves an empty marker file; only its existence matters to
            ' CtrlBloqueDiv, and any failure is ignored so the launch still stands.
            Dim lFileStream As FileStream = File.Open("C:\Pelvimex\Authentic\exe\Evt\BloqueDIV.txt", FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
            Dim lStreamWriter As New StreamWriter(lFileStream)
            lStreamWriter.Close()

        Catch ex As Exception
        End Try

    End Sub

    Public Function IsDivorceBloque() As Boolean
        ' Savoir si le calcul de divorce est bloqué

        Dim lIsBloque As Boolean = False
        Dim lPros As Process()

        Try
            ' Recherche si au moins un process existe
            lPros = Process.GetProcessesByName("CalculDivorce")
            ' True for any running process of that name, whichever entry point started it; an
            ' enumeration error yields False.
            If lPros.Length > 0 Then
                Return True
            End If

        Catch ex As Exception
        End Try
        Return False

    End Function

    Public Sub CtrlM5()
        ' Décalage des INT_DI pour éviter de merger les interventions du calculateur avec la rédaction

        Dim lStrDI As Integer = 39

        ' Thirty-nine slots, index 0 to 38 matching DI01 to DI39.
        Dim lTabVar(lStrDI - 1) As String
        Dim lTabVal(lStrDI - 1) As String
        Dim lTabValFic(lStrDI - 1) As String
        Dim lTabValNullLoad(lStrDI - 1) As String

        Dim docCurrent As Microsoft.Office.Interop.Word.Range

        ' Continues only for the DIV command or when the tree file ends with DIVNEW_1 or DIVNEW_9.
        If gCmdArgs(0) <> "DIV" AndAlso Not gArboFileName.EndsWith("\DIVNEW_1.txt") AndAlso Not gArboFileName.EndsWith("\DIVNEW_9.txt") Then
            Exit Sub
        End If

        Dim lNameLocal As String = ""
        VBGetNameLocal(lNameLocal, gpxGlo, 24)
        Dim lMd5DTRep As String = CrypterEnMD5(lNameLocal)

        ' The Word macro runs only when the name's hash differs from the stored one; gMd5DtRep is
        ' updated only after success, so a failure retries on the next call.
        If gMd5DtRep <> lMd5DTRep Then
            Try
                ' Saves the selection, jumps to the document start for the macro, then restores
                ' the selection.
                docCurrent = gMonWord.Selection.Range
                gMonWord.Selection.HomeKey(Unit:=Microsoft.Office.Interop.Word.WdUnits.wdStory, Extend:=False)
                ActiveUserWindow()
                gMonWord.Run("RéponseAuxVariablesAutomatique", 1)
                docCurrent.Select()
                gMd5DtRep = lMd5DTRep
            Catch
            End Try
        End If

        For I As Integer = 1 To lStrDI
            ' For I = 7 this gives "M5-DI07.1".
            lTabVar(I - 1) = "M5-DI" & I.ToString.PadLeft(2, "0"c) & ".1"
        Next

        VBGetTabVarFromC(lTabVar, lTabVal, lTabValFic, lTabValNullLoad, 0, 1)

        For I As Integer = 1 To lStrDI

            If File.Exists("C:\Pelvimex\Authentic\Fichiers\DI" & I.ToString.PadLeft(2, "0"c) & ".txt") Then
                Dim lMd5 As String = CrypterEnMD5("C:\Pelvimex\Authentic\Fichiers\DI" & I.ToString.PadLeft(2, "0"c) & ".txt")

                ' A mismatch with the stored file value for the same index flags recovery and
                ' removes that DI clause.
                If lMd5 <> lTabValFic(I - 1) Then
                    gDeclencheRecup = 1
                    SupprClauseDocDI(I.ToString.PadLeft(2, "0"c))
                End If
            End If
        Next

    End Sub

    Public Sub SupprClauseDocDI(aNumDi As String)
        ' Only the first clause name containing the DI tag is removed, because of Exit For; the
        ' next name bounds the deletion, or an empty string when it is the last entry, and errors
        ' are swallowed.
        For j As Integer = 0 To gTabInsertNomClause.Length - 1
            If gTabInsertNomClause(j).IndexOf("INT_DI" & aNumDi) >= 0 Then
                Try
                    If j = gTabInsertNomClause.Length - 1 Then
                        gMonWord.Run("RaoSupprIntDiv", gTabInsertNomClause(j), "")
                    Else
                        gMonWord.Run("RaoSupprIntDiv", gTabInsertNomClause(j), gTabInsertNomClause(j + 1))
                    End If
                    RemoveAddinInTab(gTabInsertNomClause(j))
                Catch ex As Exception
                End Try
                Exit For
            End If
        Next
    End Sub

    Public Sub CtrlBloqueDiv()
        ' Création du fichier BloqueDiv pour signifier que la clause est verrouillée

        If Not (gCmdArgs(0) <> "DIV" AndAlso Not gArboFileName.EndsWith("\DIVNEW_1.txt")) OrElse gArboFileName.EndsWith("\DIVNEW_9.txt") Then
            Try
                If File.Exists("C:\Pelvimex\Authentic\exe\Evt\BloqueDIV.txt") Then
                    ' Le fichier existe donc pas d'événement
                    gWordEvt = 0
                Else
                    ' Records that this call created the marker rather than finding it.
                    gBloqueDIVCreate = 1
                    Dim lFileStream As FileStream = File.Open("C:\Pelvimex\Authentic\exe\Evt\BloqueDIV.txt", FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
                    Dim lStreamWriter As New StreamWriter(lFileStream)
                    lStreamWriter.Close()
                End If

            Catch ex As Exception
                MsgBoxTrace(ex.Message & vbCrLf & ex.Source & vbCrLf & ex.StackTrace, MsgBoxStyle.OkOnly, "Rédaction interactive")
            End Try
        End If

    End Sub

    Public Sub ChargerVarCleDiv()
        ' Charger en mémoire les variables spécifiques pour les clés de la rédaction
        Dim lMaKey As String = ""

        If gCmdArgs(0) <> "DIV" AndAlso Not gArboFileName.EndsWith("\DIVNEW_1.txt") AndAlso Not gArboFileName.EndsWith("\DIVNEW_9.txt") Then
            Exit Sub
        End If

        ' Two passes of six variables each, 901 to 906, read with key variable 3: first the 1H
        ' group, then the 1F group.
        Dim lNbVar As Integer = 6

        Dim lTabVar(lNbVar - 1) As String
        Dim lTabVal(lNbVar - 1) As String
        Dim lTabValFic(lNbVar - 1) As String
        Dim lTabValNullLoad(lNbVar - 1) As String

        lMaKey = ":1H_3.1"

        lTabVar(0) = ":1H_901.1"
        lTabVar(1) = ":1H_902.1"
        lTabVar(2) = ":1H_903.1"
        lTabVar(3) = ":1H_904.1"
        lTabVar(4) = ":1H_905.1"
        lTabVar(5) = ":1H_906.1"

        ' Variables restant à charger en local

        VBGetTabVarFromC(lTabVar, lTabVal, lTabValFic, lTabValNullLoad, 1, 0)

        ' Variables contexte couple
        VBGetTabVarFromFicheC(lMaKey, lTabVar, lTabVal, lTabValFic, lTabValNullLoad)

        ' ReDim gives fresh empty arrays so the 1F pass does not start from values filled by the
        ' 1H pass.
        ReDim lTabVar(lNbVar - 1)
        ReDim lTabVal(lNbVar - 1)
        ReDim lTabValFic(lNbVar - 1)
        ReDim lTabValNullLoad(lNbVar - 1)

        lMaKey = ":1F_3.1"

        lTabVar(0) = ":1F_901.1"
        lTabVar(1) = ":1F_902.1"
        lTabVar(2) = ":1F_903.1"
        lTabVar(3) = ":1F_904.1"
        lTabVar(4) = ":1F_905.1"
        lTabVar(5) = ":1F_906.1"

        ' Variables restant à charger en local

        VBGetTabVarFromC(lTabVar, lTabVal, lTabValFic, lTabValNullLoad, 1, 0)

        ' Variables contexte couple
        VBGetTabVarFromFicheC(lMaKey, lTabVar, lTabVal, lTabValFic, lTabValNullLoad)


    End Sub


End Module
