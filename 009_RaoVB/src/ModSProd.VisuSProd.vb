' Opens the Word document for a product code from the fixed files folder, or creates and saves a
' blank one under that name, then prepares it through Word macros and adds it to the module's
' shared arrays of open documents. When the InitDocumentAuthentic macro returns 1, the document is
' saved. For types other than "F" on an unprotected document, its colon-prefixed variable names
' are also merged into the global gVBATabDep arrays, filled through VBGetTabVarFromC and set to
' state 2. Any failure in that stage is traced and shown to the user, and a SAV_ copy of the file
' is made and sent. Types "D" and "A" then start StartMonteFic.
Imports Microsoft.Office.Interop
Imports Authentic.Data.Rao

Partial Module ModSProd

    Public Sub VisuSProd(ByVal aSProd As String, ByVal aNomProd As String, ByVal aNumProd As Integer, ByVal aNbProd As Integer, ByVal aSType As String)

        Dim lDocProd As Word.Document
        ModTrace.WriteTrace("VisuSProd - " & aSProd)

        If System.IO.File.Exists("C:\Pelvimex\Authentic\Fichiers\" & aSProd & ".doc") Then
            ' Both branches open the same path, and only the last OpenDocSecure argument changes
            ' with gNewInterfaceProd.
            If ModNewRao.gNewInterfaceProd Then
                lDocProd = ModWord.OpenDocSecure(gMonWord, "C:\Pelvimex\Authentic\Fichiers\" & aSProd & ".doc", False, False)
            Else
                lDocProd = ModWord.OpenDocSecure(gMonWord, "C:\Pelvimex\Authentic\Fichiers\" & aSProd & ".doc", False, True)
            End If

        Else

            ModTrace.WriteTrace("VisuSProd : Document non trouvé")

            ' The new blank document is saved right away, so later steps that rebuild the path
            ' from lDocProd.Name, such as the SAV_ copy, point to a real file.
            lDocProd = gMonWord.Documents.Add()
            lDocProd.SaveAs("C:\Pelvimex\Authentic\Fichiers\" & aSProd & ".doc")

        End If
        AfficherGenerationDocSprod(lDocProd, aSProd & ".doc", aNomProd, aNumProd, aNbProd)

        AddVarDtRepInDoc()
        AddVarVersionBibleHistoInDoc(1)

        ' The macro's result is kept in the global gIsAuthenticDoc, and only the value 1 enters
        ' the processing branch.
        gIsAuthenticDoc = gMonWord.Run("InitDocumentAuthentic")

        If gIsAuthenticDoc = 1 Then
            gMonWord.Run("DocumentAuthentic", 0)

            ' A failure to switch to print view is ignored and does not stop processing.
            Try
                gMonWord.ActiveWindow.View.Type = Word.WdViewType.wdPrintView
            Catch ex As Exception

            End Try

            ModWord.ContentSaveSecure(lDocProd)

            Try
                If aSType <> "F" Then

                    If lDocProd.ProtectionType = Word.WdProtectionType.wdNoProtection Then

                        gMonWord.Run("RaoOpenDlgFiltre")

                        Dim lVTabDepNomVar() As String
                        Dim lVTabNomDepVal() As String
                        Dim lVTabNomDepId() As String
                        Dim lVTabNomDepEtat() As String


                        VarFromDoc(lDocProd.Name, lVTabDepNomVar, lVTabNomDepVal, lVTabNomDepEtat, lVTabNomDepId)


                        ' VarFromDoc can leave the name array as Nothing, and then the merge is
                        ' skipped.
                        If Not lVTabDepNomVar Is Nothing Then
                            Dim i As Integer
                            Dim j As Integer

                            For i = 0 To UBound(lVTabDepNomVar)
                                If lVTabDepNomVar(i)(0) = ":" Then

                                    ' j stays -1 when the global list is Nothing or lacks the
                                    ' name, so names already present are not added twice.
                                    j = If(gVBATabDepNomVar Is Nothing, -1, Array.IndexOf(gVBATabDepNomVar, lVTabDepNomVar(i)))
                                    If j = -1 Then
                                        If gVBATabDepNomVar Is Nothing Then
                                            j = 0
                                            ReDim gVBATabDepNomVar(0)
                                            ReDim gVBATabDepEtatVar(0)
                                            ReDim gVBATabDepValVar(0)
                                            ReDim gVBATabDepIdVar(0)
                                        Else
                                            ' A one-element array holding "" counts as an empty
                                            ' slot and is reused. For example, {""} gives j = 0,
                                            ' while {":a"} gives j = 1 and all four arrays grow to
                                            ' length 2.
                                            If gVBATabDepNomVar.Length = 1 Then
                                                If gVBATabDepNomVar(0) = "" Then
                                                    j = 0
                                                End If
                                            End If

                                            If j = -1 Then
                                                j = gVBATabDepNomVar.Length

                                                ' The four arrays are resized together so that one
                                                ' index describes the same variable in each.
                                                ReDim Preserve gVBATabDepNomVar(j), gVBATabDepEtatVar(j), gVBATabDepValVar(j), gVBATabDepIdVar(j)
                                            End If

                                        End If
                                        gVBATabDepNomVar(j) = lVTabDepNomVar(i)
                                    End If
                                End If
                            Next i

                            ' Errors from the fill are swallowed, so the document still opens
                            ' without values.
                            Try
                                If Not gVBATabDepNomVar(0) Is Nothing Then

                                    ModGlo.VBGetTabVarFromC(gVBATabDepNomVar, gVBATabDepEtatVar, gVBATabDepValVar, gVBATabDepIdVar, 1, 1)
                                    If Not gVBATabDepEtatVar Is Nothing Then
                                        For i = 0 To UBound(gVBATabDepEtatVar)
                                            gVBATabDepEtatVar(i) = 2
                                        Next
                                    End If
                                End If

                            Catch ex As Exception

                            End Try

                        End If
                    End If
                End If

                ' The macro runs again after the merge, and the document is saved once more.
                gMonWord.Run("DocumentAuthentic", 0)
                ModWord.ContentSaveSecure(lDocProd)

            Catch ex As Exception
                ModTrace.WriteTraceException(ex)
                ModTrace.MsgBoxTrace("Un problème est survenu lors du traitement du document Authentic. " & vbCr & "Certaines fonctionnalités vont être désactivées pour tenter de prendre " & vbCr & "en charge votre document. ", MsgBoxStyle.OkOnly, "Rédaction interactive")
                ' A SAV_ copy is made before the file is sent under the SAV_ name with the
                ' original name as a second argument.
                ModFile.CopyFic("C:\Pelvimex\Authentic\Fichiers\" & lDocProd.Name, "C:\Pelvimex\Authentic\Fichiers\SAV_" & lDocProd.Name)
                SDosFileSendRenameFtp("SAV_" & lDocProd.Name, lDocProd.Name)
                ModTrace.WriteTrace(ex.Message)
                Exit Try
            End Try

        End If


        AfficherDocSprod(lDocProd, aNumProd, aNbProd)

        ' The document is appended to five parallel arrays. For example, gNbDoc going from 2 to 3
        ' fills index 2 in each array with type "V" and zero flags.
        gNbDoc = gNbDoc + 1
        ReDim Preserve gTabDoc(gNbDoc - 1)
        ReDim Preserve gTabDocName(gNbDoc - 1)
        ReDim Preserve gTabSSave(gNbDoc - 1)
        ReDim Preserve gTabMajDtVar(gNbDoc - 1)
        ReDim Preserve gTabDocType(gNbDoc - 1)

        gTabMajDtVar(gNbDoc - 1) = 0
        gTabSSave(gNbDoc - 1) = 0
        gTabDoc(gNbDoc - 1) = lDocProd
        gTabDocName(gNbDoc - 1) = lDocProd.Name
        gTabDocType(gNbDoc - 1) = "V"

        ' The document name and this process's id are passed to the WordStartCancelSave macro.
        gMonWord.Run("WordStartCancelSave", lDocProd.Name, System.Diagnostics.Process.GetCurrentProcess.Id)

        ' An empty first command argument makes StartMonteFic take flag 1, and otherwise 0. Either
        ' way it runs only for types "D" and "A".
        If gCmdArgs(1) = "" Then
            If aSType = "D" Or aSType = "A" Then
                StartMonteFic(lDocProd.Name, gSProdList, 1)
            End If
        Else
            If aSType = "D" Or aSType = "A" Then
                StartMonteFic(lDocProd.Name, gSProdList, 0)
            End If
        End If
    End Sub
End Module
