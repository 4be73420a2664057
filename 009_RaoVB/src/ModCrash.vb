' Transfers a document named "AC_<id>" and its data files to the server after a save anomaly, as
' the user prompt words it. The per-document parameter file is copied over the shared Fparam.txt
' before LitParam and InitGlo read class 1. Unless the user declines, leftover EFF and ORI block
' files are deleted for each class. The class tables come back from GetTabBienOfClasse as
' unmanaged pointers; they are walked with Marshal, and each block string and each table is freed
' with FreeCoTaskMem. The *SendFtp helpers then run in a fixed order, and DeInitGlo is called on
' every path that reached InitGlo.
Imports System
Imports Newtonsoft.Json

Imports Authentic.Rao.Aglae
Imports Authentic.Rao.Aglae.Word
Imports Authentic.Rao.Data.IO
Imports Authentic.Rao.Aglae.Data.IO

Imports Authentic.Rao.IO
Imports Authentic.Utile

Imports System.Runtime.InteropServices

Module ModCrash
    Dim log As Common.Logging.ILog = Common.Logging.LogManager.GetLogger(GetType(ModCrash))

    Sub MakeRaoTransfert(aDocName As String, aSaveAs As Integer)

        WriteTrace("  MakeRaoTransfert")

        Dim vbNroClasse As Integer
        Dim sFileClientMod As String


        ' Only names that start with "AC_" are handled. Both early exits happen before InitGlo, so
        ' nothing needs undoing.
        If aDocName.IndexOf("AC_") <> 0 Then
            Exit Sub
        End If

        ' Takes the text between the first "_" and the next ".", so "AC_1234.doc" gives "1234".
        ' With no "." after the "_", the whole text after the "_" is taken.
        Dim sIjja As String = aDocName.Substring(aDocName.IndexOf("_") + 1)
        If sIjja.IndexOf(".") >= 0 Then
            sIjja = sIjja.Substring(0, sIjja.IndexOf("."))
        End If

        ' The parameter file is chosen per document, so "AC_1234.doc" needs Fparam1234.txt;
        ' without it the method does nothing.
        sFileClientMod = "C:\Pelvimex\Authentic\Fichiers\Fparam" + sIjja + ".txt"
        If Not System.IO.File.Exists(sFileClientMod) Then
            Exit Sub
        End If

        ' File.Copy without the overwrite flag throws if the target exists, so the shared file is
        ' deleted first.
        If System.IO.File.Exists("C:\Pelvimex\Authentic\Fichiers\Fparam.txt") Then
            System.IO.File.Delete("C:\Pelvimex\Authentic\Fichiers\Fparam.txt")
        End If

        System.IO.File.Copy(sFileClientMod, "C:\Pelvimex\Authentic\Fichiers\Fparam.txt")
        vbNroClasse = 1

        Call LitParam(gpxGlo, vbNroClasse)
        Call InitGlo(vbNroClasse)


        Dim sDtClientMod As String
        Dim vbRc As Integer
        vbRc = VBGetNameLocal(sDtClientMod, gpxGlo, 25)

        Dim iSinceLastModifDt As TimeSpan
        Dim dtDtClientMod As Date = System.IO.File.GetLastWriteTime(sDtClientMod)
        iSinceLastModifDt = Now.Subtract(dtDtClientMod)

        Dim iStep As Integer = 1

        ' Only when aSaveAs is 0 is the user asked. Answering No skips the whole transfer but
        ' still reaches DeInitGlo.
        If aSaveAs = 0 Then
            If MsgBox("Une anomalie a été détectée pendant" + vbCrLf + "l'enregistrement de votre document." + vbCrLf + "Voulez-vous transférer celui-ci sur le serveur ?", vbYesNo + vbCritical, "Authen.tic") = vbNo Then
                WriteTrace("  transférer => Non")
                iStep = 0
            Else
                WriteTrace("  transférer => Oui")
            End If
        End If

        If iStep = 1 Then

            gRaoTermo.ShowMe("Transfert en cours...")
            ' Any exception here skips every remaining step; it is logged and reported. HideMe and
            ' DeInitGlo still run afterwards.
            Try

                ' Ten increments of 10 run when aSaveAs is 0, and eleven on the other path because
                ' of the extra one after CopyFic.
                gRaoTermo.ProgressBar1.Increment(10)

                'On nettoie les documents EFFi_          

                Dim lsValVarName(0 To 8) As String
                Dim lsValVarRetour(0 To 8) As String
                Dim lsValVarInfo(0 To 8) As String
                Dim lsValVarFic(0 To 8) As String

                Dim viLongMaxMsg As Integer = 4 * IntPtr.Size


                lsValVarName(0) = ":V_21.1"
                lsValVarName(1) = ":V_22.1"
                lsValVarName(2) = ":V_23.1"
                lsValVarName(3) = ":V_24.1"
                lsValVarName(4) = ":V_25.1"
                lsValVarName(5) = ":V_26.1"
                lsValVarName(6) = ":V_27.1"
                lsValVarName(7) = ":V_28.1"
                lsValVarName(8) = ":V_29.1"

                ' The nine class variables fill parallel arrays. Only the Info array is used, to
                ' decide which classes have blocks to clean.
                Call VBGetTabVarFromC(lsValVarName, lsValVarRetour, lsValVarInfo, lsValVarFic, 0, 1)
                Dim viClas As Integer
                Dim pxTabVarVar As IntPtr
                Dim pvVarBlo As IntPtr


                For viClas = 0 To 8
                    ' Val returns 0 for empty or non-numeric text, so such classes are skipped.
                    ' Class numbers passed on are 1 to 9.
                    If Val(lsValVarInfo(viClas)) > 0 Then

                        ' The structure carries the table pointer into GetTabBienOfClasse. The
                        ' count and the pointer are read back after the call, and the method is
                        ' responsible for freeing them.
                        Dim xTabVar As New XVBCTABVARIABLE
                        xTabVar.VbNbVar = 0
                        xTabVar.VbTabVar = pxTabVarVar
                        Call GetTabBienOfClasse(xTabVar, gpxGlo, viClas + 1)
                        Dim viNbVar As Integer = xTabVar.VbNbVar
                        pxTabVarVar = xTabVar.VbTabVar

                        Dim vsBte As String
                        Dim viNumBte, viIndexBte As Integer
                        Dim vsName, vsValSTK As String

                        Try
                        For viIndexBte = 0 To viNbVar - 1
                            Dim lsValVarAllBlocNames(0) As String
                            Dim lsValVarAllBlocRetours(0) As String
                            Dim lsValVarAllBlocInfos(0) As String
                            Dim lsValVarAllBlocFics(0) As String

                            ' Entry i is read at offset i × viLongMaxMsg. With 8-byte pointers
                            ' that is 4 × 8 = 32, so entry 2 is read at byte 64.
                            pvVarBlo = Marshal.ReadIntPtr(pxTabVarVar, viIndexBte * viLongMaxMsg)
                            Try
                            vsBte = Marshal.PtrToStringAnsi(pvVarBlo)
                            ' The block number is the first three characters, so "012..." gives
                            ' 12. For class 3 the variable becomes ":3B_1.12". Non-numeric text
                            ' throws and ends the whole transfer through the outer Catch.
                            viNumBte = CInt(Mid(vsBte, 1, 3))
                            lsValVarAllBlocNames(0) = ":" & CStr(viClas + 1) & "B_1." & viNumBte
                            Call VBGetTabVarFromC(lsValVarAllBlocNames, lsValVarAllBlocRetours, lsValVarAllBlocInfos, lsValVarAllBlocFics, 1, 1)
                            ' With class 1, file text "X" and block 12, the name is
                            ' "EFF1_X.12.rtf". The delete helper is called only when the file
                            ' exists locally.
                            vsName = "EFF" & CStr(viClas + 1) & "_" & lsValVarAllBlocFics(0) & "." & viNumBte & ".rtf"

                            If System.IO.File.Exists("C:\Pelvimex\Authentic\Fichiers\" & vsName) Then
                                Call SDosFileDeleteFtp(vsName)
                            End If

                            vsName = "ORI" & CStr(viClas + 1) & "_" & lsValVarAllBlocFics(0) & "." & viNumBte & ".rtf"
                            If System.IO.File.Exists("C:\Pelvimex\Authentic\Fichiers\" & vsName) Then
                                Call SDosFileDeleteFtp(vsName)
                            End If
                            Finally
                            ' Each block string is freed as soon as it has been used, even if the
                            ' lookups above throw.
                            If Not pvVarBlo.Equals(IntPtr.Zero) Then
                                System.Runtime.InteropServices.Marshal.FreeCoTaskMem(pvVarBlo)
                            End If
                            End Try
                        Next
                        Finally
                        ' After a normal run viIndexBte is past the end, so this loop does
                        ' nothing. After an exception at entry k, it frees entries k+1 onward,
                        ' which the inner Finally never reached.
                        For viIndexBte = viIndexBte + 1 To viNbVar - 1
                            pvVarBlo = Marshal.ReadIntPtr(pxTabVarVar, viIndexBte * viLongMaxMsg)
                            If Not pvVarBlo.Equals(IntPtr.Zero) Then
                                System.Runtime.InteropServices.Marshal.FreeCoTaskMem(pvVarBlo)
                            End If
                        Next
                        If Not pxTabVarVar.Equals(IntPtr.Zero) Then
                            System.Runtime.InteropServices.Marshal.FreeCoTaskMem(pxTabVarVar)
                        End If
                        End Try
                    End If
                Next

                gRaoTermo.ProgressBar1.Increment(10)


                Call DtChoixSendFtp()


                gRaoTermo.ProgressBar1.Increment(10)

                Call DtIndexaSendFtp()

                gRaoTermo.ProgressBar1.Increment(10)

                Call DtVarSendFtp()

                gRaoTermo.ProgressBar1.Increment(10)

                gRaoTermo.ProgressBar1.Increment(10)

                Call ClaSendFtp()

                gRaoTermo.ProgressBar1.Increment(10)

                Call MenuSendFtp()

                gRaoTermo.ProgressBar1.Increment(10)

                ' After an anomaly the document goes through DtActeSendFtp. Otherwise a SAV_ copy
                ' is sent and renamed to the real name on the server, and the local copy is then
                ' removed.
                If aSaveAs = 0 Then
                    Call DtActeSendFtp()
                Else

                    ' "AC_1234" becomes "AC_1234.doc", so the local path and the server name both
                    ' carry the extension.
                    If aDocName.EndsWith(".doc") = False Then
                        aDocName = aDocName & ".doc"
                    End If

                    Call CopyFic("C:\Pelvimex\Authentic\Fichiers\" & aDocName, "C:\Pelvimex\Authentic\Fichiers\SAV_" & aDocName)
                    gRaoTermo.ProgressBar1.Increment(10)
                    Call SDosFileSendRenameFtp("SAV_" & aDocName, aDocName)

                    If System.IO.File.Exists("C:\Pelvimex\Authentic\Fichiers\SAV_" & aDocName) Then
                        System.IO.File.Delete("C:\Pelvimex\Authentic\Fichiers\SAV_" & aDocName)
                    End If

                End If

                gRaoTermo.ProgressBar1.Increment(10)

                gRaoTermo.ProgressBar1.Increment(10)

            Catch ex As Exception
                log.Error("MakeRaoTransfert", ex)
                MsgBox("Le transfert sur le serveur a échoué." + vbCrLf + ex.Message, vbOKOnly + vbCritical, "Authen.tic")
            End Try

            gRaoTermo.HideMe()

        End If
        ' This runs whether the user accepted, declined or the transfer failed, pairing with the
        ' InitGlo call above.
        Call DeInitGlo()

    End Sub

End Module
