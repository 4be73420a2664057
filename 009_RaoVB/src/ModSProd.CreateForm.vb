' Builds a Word document for one product from its stored field values and an optional template,
' then saves it and records it in the session's tables of open documents. Field names and values
' are loaded as index-paired arrays from the product file. An .rtf template is filled by splicing
' each value's RTF text into the matching form field's result in the raw markup. A Word template
' is opened as it is and filled by a Word macro, and with no template the document starts blank.
' The result is saved as a .doc beside the product file, appended to the global parallel arrays
' counted by gNbDoc, and, outside PDF generation, shown and optionally saved through SaveSProd.
Imports System.IO
Imports Microsoft.Office.Interop

Partial Module ModSProd
    ''' <summary>
    ''' aSProd is the base file name shared by the variables file and the generated .rtf and .doc
    ''' files. aNomProd, aNumProd and aNbProd are passed on to the display and tag steps. A zero
    ''' aNoSave requests SaveSProd at the end.
    ''' </summary>
    Public Sub CreateFormSProd(ByVal aSProd As String, ByVal aSModel As String, ByVal aNomProd As String, ByVal aNumProd As Integer, ByVal aNbProd As Integer, ByVal aNoSave As Integer)
        ModTrace.WriteTrace("CreateFormSProd")
        Dim CurDoc As Microsoft.Office.Interop.Word.Document, i As Integer
        Dim vTabNomCham() As String = Nothing
        Dim vTabVarCham() As String = Nothing
        ' Fills vTabNomCham and vTabVarCham so that entry i of one is the value of entry i of the
        ' other; every later step relies on that pairing.
        ChargeTabSProdVar("C:\Pelvimex\Authentic\Fichiers\" & aSProd, vTabNomCham, vTabVarCham)
        Dim vSDeb As Integer, vSFin As Integer, vSTot As String, vRTBox As RichTextBox, vStr As Stream, vSReader As StreamReader, vS As String, sw As Stream, vSWriter As StreamWriter
        ' Boucle sur toutes les variables du modèle de saisie libre
        If aSModel <> "" Then
            If aSModel.EndsWith(".rtf") Then
                vRTBox = New RichTextBox()
                ' Mono writes text set through Text at the box's own size: 8.5 pt is the \fs17 sought below.
                vRTBox.Font = New Font(vRTBox.Font.FontFamily, 8.5F)
                gRaoTermo.ShowMe("Constitution en cours...")
                ' 07/04/2005
                vRTBox.Rtf = "{\rtf1\ansi\ansicpg1252\deff0\deflang1036{\fonttbl{\f0\fnil\fcharset0 Microsoft Sans Serif;}}\viewkind4\uc1\pard\f0\fs17 B 2005 00766 /  - TEST FISC 2006\par }"
                ' Opening with FileShare.ReadWrite lets the template be read even while another
                ' process holds it open.
                vStr = File.Open("C:\Pelvimex\Authentic\Fichiers\" & aSModel, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                vSReader = New StreamReader(vStr)
                vS = vSReader.ReadToEnd
                vSReader.Close()
                ' RTF ignores line breaks, so removing them keeps the meaning intact while
                ' stopping a wrapped line from splitting the markers that IndexOf looks for.
                vS = vS.Replace(vbCrLf, "")
                For i = 0 To vTabNomCham.Length - 1
                    gRaoTermo.ProgressBar1.Increment(CInt((i * 100) / vTabNomCham.Length))
                    ' Fields with an empty value are skipped, so their template result text stays
                    ' unchanged.
                    If vTabVarCham(i) <> "" Then
                        vSTot = "{\*\ffname " & vTabNomCham(i) & "}"
                        vSDeb = vS.IndexOf(vSTot)
                        ' Each pass handles one occurrence of the field's name marker. The loop
                        ' ends when IndexOf returns -1, so a field used several times is replaced
                        ' everywhere after index 0.
                        Do While vSDeb > 0
                            vSDeb = vS.IndexOf("{\fldrslt", vSDeb)
                            If vSDeb > 0 Then
                                ' "{\fldrslt" is 9 characters, so with the marker at 100, index
                                ' 110 is the character after the following space. Only a result
                                ' that opens a group there is replaced.
                                If vS.Substring(vSDeb + 10, 1) = "{" Then
                                    vSFin = FinSequenceRtf(vS, vSDeb + 10)
                                    vSDeb = vS.IndexOf(" ", vSDeb + 10) + 1
                                    ' Removes the old result text, starting after the first space
                                    ' past that position and ending at the end position from
                                    ' FinSequenceRtf.
                                    vS = vS.Remove(vSDeb, vSFin - vSDeb)
                                    vRTBox.Text = vTabVarCham(i)
                                    Dim vSTemp As String = vRTBox.Rtf
                                    Dim vSDebTemp As Integer = vSTemp.IndexOf("\fs17 ")
                                    Dim vSFinTemp As Integer = vSTemp.LastIndexOf("\par")
                                    ' Keeps only the body between "\fs17 " (6 characters) and the
                                    ' last "\par". For example, "...\fs17 abc\par }" gives "abc",
                                    ' which is inserted where the old text was.
                                    vS = vS.Insert(vSDeb, vSTemp.Substring(vSDebTemp + 6, vSFinTemp - vSDebTemp - 6))
                                End If
                                ' Searching resumes from the insertion point, so the text just
                                ' inserted is not scanned again as a marker.
                                vSDeb = vS.IndexOf(vSTot, vSDeb)
                            End If
                        Loop
                    End If
                Next
                ' The filled RTF goes to the product's own file, so Documents.Add opens the
                ' filled text and the template stays as it is for the next product.
                sw = File.Open("C:\Pelvimex\Authentic\Fichiers\" & aSProd & ".rtf", FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
                vSWriter = New StreamWriter(sw)
                vSWriter.Write(vS)
                vSWriter.Close()
                gRaoTermo.HideMe()
                ' Documents.Add uses the filled file as a template without making it a template
                ' (False) and keeps the new document visible (True).
                CurDoc = gMonWord.Documents.Add("C:\Pelvimex\Authentic\Fichiers\" & aSProd & ".rtf", False, Microsoft.Office.Interop.Word.WdDocumentType.wdTypeDocument, True)
                Try
                    gMonWord.ActiveWindow.View.Type = Microsoft.Office.Interop.Word.WdViewType.wdPrintView
                Catch ex As Exception
                End Try
                ' 07/04/2005 : On insère la balise de produit permettant l'intégration des onglets RaisonSociale et Stock
                Try
                    ' The tag is built only when the first name is XXCODEXX. For value A1, model
                    ' m.rtf and product P it reads "{XXCODEXX:A1}m.rtf|P".
                    If (vTabNomCham IsNot Nothing) AndAlso (vTabNomCham.Length > 0) AndAlso (vTabNomCham(0) = "XXCODEXX") Then
                        gMonWord.Run("BaliseProduit", "{" & vTabNomCham(0) & ":" & vTabVarCham(0) & "}" & aSModel & "|" & aNomProd)
                    End If
                Catch ex As Exception
                End Try
            Else
                ' ouverture du modele de texte libre
                Try
                    ' On ouvre un nouveau drd partant du modèle de texte libre
                    CurDoc = gMonWord.Documents.Add("C:\Pelvimex\Authentic\Fichiers\" & aSModel, False, Microsoft.Office.Interop.Word.WdDocumentType.wdTypeDocument, True)
                Catch
                    ' When the template fails to open, the user is told and a blank document is
                    ' used instead, so the rest of the routine still runs.
                    MsgBox("Ouverture du modèle C:\Pelvimex\Authentic\Fichiers\" & aSModel & " impossible.")
                    CurDoc = gMonWord.Documents.Add()
                End Try
                Try
                    gMonWord.ActiveWindow.View.Type = Microsoft.Office.Interop.Word.WdViewType.wdPrintView
                Catch ex As Exception
                End Try
                ' 07/04/2005 : On insère la balise de produit permettant l'intégration des onglets RaisonSociale et Stock
                Try
                    If (vTabNomCham IsNot Nothing) AndAlso (vTabNomCham.Length > 0) AndAlso (vTabNomCham(0) = "XXCODEXX") Then
                        gMonWord.Run("BaliseProduit", "{" & vTabNomCham(0) & ":" & vTabVarCham(0) & "}" & aSModel & "|" & aNomProd)
                    End If
                Catch ex As Exception
                End Try
                ' 10/12/2010
                If (vTabNomCham IsNot Nothing) AndAlso (vTabNomCham.Length > 0) Then
                    Try
                        ' In this branch the field values are filled by the Word macro rather than
                        ' by text splicing, and any macro error is ignored.
                        gMonWord.Run("SProdFillTheFields", CurDoc, vTabNomCham.Length, vTabNomCham, vTabVarCham)
                    Catch
                    End Try
                End If
            End If
        Else
            ' With no template the document starts blank and only receives the product tag.
            CurDoc = gMonWord.Documents.Add()
            Try
                If (vTabNomCham IsNot Nothing) AndAlso (vTabNomCham.Length > 0) AndAlso (vTabNomCham(0) = "XXCODEXX") Then
                    gMonWord.Run("BaliseProduit", "{" & vTabNomCham(0) & ":" & vTabVarCham(0) & "}" & aSModel & "|" & aNomProd)
                End If
            Catch ex As Exception
            End Try
        End If
        Try
            ' Hides hidden text and field codes so the filled form shows only its results; a view
            ' failure is ignored.
            CurDoc.ActiveWindow.View.ShowHiddenText = False
            CurDoc.ActiveWindow.View.ShowFieldCodes = False
        Catch ex As Exception
        End Try
        If Not gGenerePdf Then
            AfficherGenerationDocSprod(CurDoc, aSProd & ".doc", aNomProd, aNumProd, aNbProd)
            ' Mise à jour des bookmark de date
            AddVarDtRepInDoc()
            ' Mise à jour des bookmark de version de la bible sur les vieilles versions de bible
            AddVarVersionBibleHistoInDoc(1)
            AfficherDocSprod(CurDoc, aNumProd, aNbProd)
        End If
        Try
            ' Saving fixes the .doc name that is later recorded through CurDoc.Name. DoEvents and
            ' the 100 ms sleep follow the save before the routine continues.
            CurDoc.SaveAs("C:\Pelvimex\Authentic\Fichiers\" & aSProd & ".doc")  ' 25/03/2014
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(100)
        Catch vExcept As Exception
            MsgBoxTrace("Erreur lors de l'enregistrement du document """ & aSProd & ".doc"".", MsgBoxStyle.OkOnly, "Authen.Tic")
            WriteTrace(vExcept.Message)
            ' Leaving here means a document that failed to save is never added to the global
            ' tables.
            Exit Sub
        End Try
        gNbDoc += 1
        ' The five arrays are parallel and must all grow together. With gNbDoc going from 2 to 3,
        ' each keeps indices 0 to 1 and gets a new slot 2 for this document.
        ReDim Preserve gTabDoc(gNbDoc - 1)
        ReDim Preserve gTabDocName(gNbDoc - 1)
        ReDim Preserve gTabSSave(gNbDoc - 1)
        ReDim Preserve gTabMajDtVar(gNbDoc - 1)
        ReDim Preserve gTabDocType(gNbDoc - 1)
        gTabMajDtVar(gNbDoc - 1) = 1
        gTabSSave(gNbDoc - 1) = 0
        gTabDoc(gNbDoc - 1) = CurDoc
        gTabDocName(gNbDoc - 1) = CurDoc.Name
        gTabDocType(gNbDoc - 1) = "F"
        ' Passes the document name and this process's id to the Word macro once the document is
        ' registered.
        gMonWord.Run("WordStartCancelSave", CurDoc.Name, Process.GetCurrentProcess.Id)
        If Not gGenerePdf Then
            ' The automatic save happens only in display mode and only when aNoSave is 0.
            If aNoSave = 0 Then
                SaveSProd(gTabDoc(gNbDoc - 1).Name, 1)
            End If
        End If
    End Sub

End Module
