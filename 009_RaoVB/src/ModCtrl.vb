' Checks a Word act when it is opened and when its editing panel is entered. It sets module flags
' for a signed act, a re-tagged act, or questionnaire and inter-property data that changed since
' the last access, warns the user, and refreshes variables and indexes. NewVBCtrlEntreeActe sets
' gIsMiseEnConformite, giTypeBad and gIsCtrlToDo, and NewVBCtrlEntreeRao later reads them, so the
' first must run before the second. Other routines merge pending dependent-variable tables, find
' or delete inline images, and rewrite RTF whose "monlien.doc" hyperlinks carry a path prefix
' before pasting it back into the act.
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports Authentic.Rao
Imports Common.Logging

Module ModCtrl


    ''' <summary>
    ''' Set to 1 by VBGetActeSigne, returned by VBCtrlRao, and tested by NewVBCtrlEntreeActe to rule
    ''' out conformity mode for a signed act.
    ''' </summary>
    Public gIsActeSigne As Integer
    ''' <summary>
    ''' 1 when the act is in conformity mode, which moves the questionnaire checksum comparison from
    ''' NewVBCtrlEntreeActe into NewVBCtrlEntreeRao, where the user is asked whether to apply it.
    ''' </summary>
    Public gIsMiseEnConformite As Integer
    ''' <summary>
    ''' Raised to 1 whenever a change is detected, and gates the warning dialog and the update path.
    ''' </summary>
    Public gIsCtrlToDo As Integer

#Region "Variables ctrl de version"
    Private log As ILog = LogManager.GetLogger(GetType(ModCtrl))
    ''' <summary>
    ''' 0 means no change, 1 means the questionnaire sum changed, and any other value is the type
    ''' returned by VBCIsSameInterBien; NewVBCtrlEntreeRao resets it to 0 after updating.
    ''' </summary>
    Public giTypeBad As Integer
    Public gMsgTypeBad As String
    ''' <summary>
    ''' Set to 1 only by VBGetActeRebalise when the document property "Rebalise" equals "1".
    ''' </summary>
    Public gIsActeRebalise As Integer = 0
    ''' <summary>
    ''' When 1, the change warning gains an extra sentence about refreshing documents that contain
    ''' extracts of the act.
    ''' </summary>
    Public gWarmIntDebFin As Integer = 0

#End Region

    Public Sub VBGetActeSigne()

        ' The act counts as signed only when a second command argument exists and is non-empty and
        ' giTypeProd is 0; nothing here clears a flag that is already set.
        If (gCmdNbArgs > 1) Then
            If (gCmdArgs(1) <> "") Then
                If (giTypeProd = 0) Then        'à supprimer pour les actes signés
                    gIsActeSigne = 1
                    Exit Sub
                End If
            End If
        End If
    End Sub

    '03/12/2013 rebalise pour compatibilité T@
    Public Sub VBGetActeRebalise()
        Dim lpCustPropVal As String


        ' When FindCustomPropertyInDoc returns 0 the sub ends before Item("Rebalise") is read,
        ' leaving gIsActeRebalise unchanged.
        If (FindCustomPropertyInDoc("Rebalise") = 0) Then
            Exit Sub
        End If

        lpCustPropVal = gActe0Doc.CustomDocumentProperties.Item("Rebalise").Value

        ' Only the exact string "1" marks the act as re-tagged; any other value is ignored.
        If (lpCustPropVal = "1") Then
            WriteTrace("Acte rebalisé pour compatibilité T@.")
            gIsActeRebalise = 1
        End If

    End Sub

    Public Function VBCtrlRao() As Integer

        WriteTrace("  VBCtrlRao")

        If (gIsActeSigne = 1) Then
            Dim FenMsg As New MsgRao
            ' The argument "BLOCAGE" means read-only; any other value is shown to the user as the
            ' signing date.
            If (gCmdArgs(1) = "BLOCAGE") Then
                FenMsg.TextMsg = "Acte en lecture seule," & vbCrLf & "pas de modification possible."
            Else
                FenMsg.TextMsg = "L'acte est signé en date du " & gCmdArgs(1) & "," & vbCrLf & "pas de rédaction interactive possible."
            End If
            ' Both cancel and no buttons are hidden, so the dialog only acknowledges.
            FenMsg.AsBtAnnul = 0
            FenMsg.AsBtNon = 0
            FenMsg.ShowDialog()
            FenMsg.Dispose()
        End If

        Return gIsActeSigne
    End Function


    Public Sub NewVBCtrlEntreeActe(aiNewSumRao As Integer)

        Dim itypeEvt As Integer
        Dim LpsNomVar As New StringBuilder(255)
        Dim liVbaRet As Integer
        Dim lpsMsgTypeBad As String
        Dim lNumFieldBad As Integer

        WriteTrace("  NewVBCtrlEntreeActe")

        ' Conformity mode needs ":V_10.1" to have a value and the act not to be signed; a signed
        ' act always ends with gIsMiseEnConformite at 0.
        If (GetVariable(":V_10.1") <> "") And (gIsActeSigne = 0) Then
            gIsMiseEnConformite = 1
        Else
            gIsMiseEnConformite = 0

        End If

        ' Both flags are cleared before detection so that stale results from an earlier entry
        ' cannot trigger the warning.
        giTypeBad = 0
        gIsCtrlToDo = 0

        If (gIsMiseEnConformite = 0) Then

            ' liVbaRet is then compared as the stored sum: for example, stored 123 against a new
            ' 456 flags the questionnaire, while a stored 0 is never treated as a change.
            VBCGetSumRaoOld(liVbaRet, gpxGlo)
            If (liVbaRet > 0 And liVbaRet <> aiNewSumRao) Then
                WriteTrace("****** HistoBible ****** ARBOR - ANCIEN MD5 """ & liVbaRet & """ - NOUVEAU MD5 """ & aiNewSumRao & """ ************")

                gNewReconstrMajJuridique = True
                gIsCtrlToDo = 1
                giTypeBad = 1
                lpsMsgTypeBad = "le questionnaire juridique"

            End If
        End If

        ' A non-zero inter-property type replaces the 1 set for a questionnaire change. A zero
        ' result leaves giTypeBad as it is.
        Dim liTypeInter As Integer = VBCIsSameInterBien(gpxGlo)
        If (liTypeInter > 0) Then giTypeBad = liTypeInter


        If (liTypeInter > 0) Then
            gIsCtrlToDo = 1

            'type 1= personne physique 
            'type 2= personne morale
            '3 = familles pers physique
            'type 4 = familles pers morale
            ' AJOUT 13/01/2011 TESR PB PERS ADRESSE PHYSIQUE
            '**************************************************************************************************************************************************************************************************
            'type 5 = les adresses personnes physiques
            'type 6 = les adresses personnes morales
            'type 7 = les personnes physiques et les adresses
            '*************************************************************************************************************************************************************************************************


            Select Case liTypeInter
                ' Types map to message wording; for example, a questionnaire change plus type 5
                ' gives "le questionnaire juridique et les clients". Types outside 1 to 7 add no
                ' wording.
                Case 1, 3, 5, 7
                    If (lpsMsgTypeBad = "") Then
                        lpsMsgTypeBad = "les clients"
                    Else
                        lpsMsgTypeBad = lpsMsgTypeBad & " et les clients"
                    End If
                Case 2, 6
                    If (lpsMsgTypeBad = "") Then
                        lpsMsgTypeBad = "les immeubles"
                    Else
                        lpsMsgTypeBad = lpsMsgTypeBad & " et les immeubles"
                    End If
                Case 4

                    If (lpsMsgTypeBad = "") Then
                        lpsMsgTypeBad = "les choix juridiques provenants des fiches"
                    Else
                        lpsMsgTypeBad = lpsMsgTypeBad & " et les choix juridiques provenants des fiches"
                    End If

            End Select
        End If

        ' The informational dialog appears only when either check found a change.
        If (gIsCtrlToDo = 1) Then

            gMsgTypeBad = "Des modifications affectant " & vbCrLf & lpsMsgTypeBad & vbCrLf & "sont intervenues depuis le dernier accès."

            If gWarmIntDebFin = 1 Then
                gMsgTypeBad += vbCrLf & vbCrLf & "Pensez aussi à actualiser vos documents comportant des extraits de cet acte."
            End If

            Dim FenMsg As New FenMajRao()
            FenMsg.TextMsg = gMsgTypeBad
            WriteTrace(FenMsg.TextMsg)
            FenMsg.ShowDialog()
            FenMsg.Dispose()
        End If

    End Sub

    Public Sub NewVBCtrlEntreeRao(aiNewSumRao As Integer)

        Dim liRepIdx As Integer
        Dim liIdx As Integer
        Dim liVbaRet As Integer
        Dim LpsNomVar As New StringBuilder(255)
        Dim lpsMsgTypeBad As String


        WriteTrace("  NewVBCtrlEntreeRao")

        ' With gWordEvt at 0 nothing is checked or updated.
        If (gWordEvt = 0) Then
            Exit Sub
        End If

        ' Single-element arrays are filled and resized by the VBGetTabVar routines further down.
        Dim VBATabNomVar(0) As String
        Dim VBATabEtatVar(0) As String
        Dim VBATabValVar(0) As String
        Dim VBATabIdVar(0) As String

        gIsCtrlToDo = 0
        ' In conformity mode the checksum check happens here. Answering No in the dialog (read
        ' back through gRetBeforeClose) shows the view tab, hides the edit tab and clears
        ' gWordEvt, so the test below exits before any update.
        If (gIsMiseEnConformite = 1) Then
            VBCGetSumRaoOld(liVbaRet, gpxGlo)

            If (liVbaRet > 0 And liVbaRet <> aiNewSumRao) Then

                gNewReconstrMajJuridique = True
                gIsCtrlToDo = 1
                giTypeBad = 1

                Dim FenMsg As New MsgRao
                FenMsg.TextMsg = "Des modifications affectant le questionnaire juridique" & vbCrLf & "sont intervenues depuis le dernier accès." & vbCrLf & "Voulez-vous intégrer ces modifications?"
                FenMsg.AsBtAnnul = 0
                FenMsg.ShowDialog()
                FenMsg.Dispose()
                If (gRetBeforeClose = MsgBoxResult.No) Then
                    gwNewRao.OngletRaoVisu1.Visible = True
                    gwNewRao.OngletRaoModif1.Visible = False
                    gIsCtrlToDo = 0
                    gWordEvt = 0
                End If
            End If
        End If

        If (gWordEvt = 0) Then
            Exit Sub
        End If

        ' giTypeBad may come from this method or from NewVBCtrlEntreeActe. Types 1 to 7 all make
        ' the same deletion call; any other positive value skips it but still runs the index loop
        ' below.
        If (giTypeBad > 0) Then

            'type 1= personne physique 
            'type 2= personne morale
            '3 = familles pers physique
            'type 4 = familles pers morale
            ' AJOUT 13/01/2011 TESR PB PERS ADRESSE PHYSIQUE
            '**************************************************************************************************************************************************************************************************
            'type 5 = les adresses personnes physiques
            'type 6 = les adresses personnes morales
            'type 7 = les personnes physiques et les adresses
            '*************************************************************************************************************************************************************************************************


            Select Case giTypeBad
                Case 1, 3, 5, 7
                    NewDeleteDtIndexaIntervBien(gpxGlo, gpxRao)            'supprime index inter-bien
                Case 2, 6
                    NewDeleteDtIndexaIntervBien(gpxGlo, gpxRao)            'supprime index inter-bien
                Case 4 ''cas des choix juridiques provenants de fiches "équitée" 
                    NewDeleteDtIndexaIntervBien(gpxGlo, gpxRao)             'supprime index inter-bien
            End Select

            '02/09/2013    fAISONS une petite vérification avant de remettre à jour le flag pour le rajout 
            '                de la prise en compte du nouveau item ajouté pour le champ situé  
            '                antérieurement.

            Dim numid As Integer
            Dim imdIdxBible As Integer
            Dim imdIdxNumRao As Integer

            ' VbMenuRep holds two unmanaged Int32 arrays read in parallel, with element i at byte
            ' offset i*4 (entry 2 is read at offset 8). Each id has its "INDEXE" index removed and
            ' its flag reset.
            For liRepIdx = 0 To gpxRao.VBCMenuRep.VbMenuRepNb - 1
                liIdx = liRepIdx * 4
                numid = Marshal.ReadInt32(gpxRao.VBCMenuRep.VbMenuRepTabIdx, liIdx)
                imdIdxNumRao = Marshal.ReadInt32(gpxRao.VBCMenuRep.VbMenuRepTabNumIdx, liIdx)
                NewSupprimeIndexNumRao("INDEXE" & numid, CInt(imdIdxNumRao))
                ResetFlgLastDtIndexaNumICode(gpxRao, numid)

            Next

            ' Both unmanaged arrays are freed only when entries exist; with a count of 0 nothing
            ' is released.
            If (gpxRao.VBCMenuRep.VbMenuRepNb > 0) Then
                Marshal.FreeCoTaskMem(gpxRao.VBCMenuRep.VbMenuRepTabIdx)
                Marshal.FreeCoTaskMem(gpxRao.VBCMenuRep.VbMenuRepTabNumIdx)
            End If
        End If

        ' The new sum is stored here, so the next entry compares against it rather than the older
        ' one.
        VBCSetSumRaoNew(gpxGlo, aiNewSumRao)

        ' Variable tables are gathered from the start state, then from the C side, and are then
        ' applied to the act document in that order.
        VBGetTabVarFromStartRao(VBATabNomVar, VBATabEtatVar, VBATabValVar, VBATabIdVar)
        VBGetTabVarFromC(VBATabNomVar, VBATabEtatVar, VBATabValVar, VBATabIdVar, 1, 1)
        MajDocAfterMonteFic(gActe0Doc.Name, "", VBATabNomVar, VBATabEtatVar, VBATabValVar, VBATabIdVar, 1, 1)

        ' Old act data is released before relations are rebuilt; only types 2, 3, 6 and 7 update
        ' relations, so type 5, for example, skips MajOriEff.
        VBCFreeActe0Old(gpxGlo)
        If (giTypeBad = 2 Or giTypeBad = 3 Or giTypeBad = 6 Or giTypeBad = 7) Then            '02/01/2006
            MajOriEff(gActe0Doc, 1)                         'MAJ des relations              '02/01/2006
        End If
        ' Reset so the next entry starts with no pending type; gMajDtVar marks that variables were
        ' updated.
        giTypeBad = 0
        gMajDtVar = 1

    End Sub

    ''' <summary>
    ''' Asks whether variable changes should be applied. Only an explicit No returns No; any other
    ''' dialog result returns Yes.
    ''' </summary>
    Public Function VBAffCtrlPrg() As MsgBoxResult


        WriteTrace("  VBAffCtrlPrg")


        Dim FenMsg As New MsgRao
        FenMsg.TextMsg = "Des modifications affectant les variables" & vbCrLf & "sont intervenues depuis le dernier accès." & vbCrLf & "Voulez-vous intégrer ces modifications?"
        FenMsg.AsBtAnnul = 0
        FenMsg.ShowDialog()
        FenMsg.Dispose()

        If (gRetBeforeClose = MsgBoxResult.No) Then
            Return MsgBoxResult.No
        Else
            Return MsgBoxResult.Yes

        End If

    End Function

    ''' <summary>
    ''' Merges the global dependent-variable tables into the caller's four arrays, skipping names
    ''' the caller already has. For example, a caller with A,B and a global list B,C,B ends with
    ''' A,B,C. The global tables are then emptied.
    ''' </summary>
    Public Sub VBConcatTabCtrlPrg(ByRef aVBATabNomVar As String(), ByRef aVBATabEtatVar As String(), ByRef aVBATabValVar As String(), ByRef aVBATabIdVar As String(), ByRef aVBATabDepNomVar As String(), ByRef aVBATabDepEtatVar As String(), ByRef aVBATabDepValVar As String(), ByRef aVBATabDepIdVar As String())

        Dim liTabIdx As Integer
        Dim liIdx As Integer
        Dim liDepIdx As Integer

        WriteTrace("  VBConcatTabCtrlPrg")

        liTabIdx = aVBATabNomVar.Length + aVBATabDepNomVar.Length - 1


        For liIdx = 0 To aVBATabNomVar.Length - 1      '21/01/2004
            ' IndexOf is repeated from the last hit plus one, so every duplicate of the name in
            ' the global list is blanked, not only the first.
            liDepIdx = Array.IndexOf(gVBATabDepNomVar, aVBATabNomVar(liIdx))
            Do While Not (liDepIdx < 0)
                gVBATabDepNomVar(liDepIdx) = ""
                liDepIdx = Array.IndexOf(gVBATabDepNomVar, aVBATabNomVar(liIdx), liDepIdx + 1)
            Loop
        Next

        For liIdx = 0 To gVBATabDepNomVar.Length - 1
            ' Blanked entries (already present, or originally empty) are not appended.
            If (gVBATabDepNomVar(liIdx) <> "") Then        'sauf si ecrasé

                ' Each array grows by one element while keeping its contents, and the new last
                ' slot receives the global entry.
                ReDim Preserve aVBATabNomVar(aVBATabNomVar.Length)
                ReDim Preserve aVBATabEtatVar(aVBATabEtatVar.Length)
                ReDim Preserve aVBATabValVar(aVBATabValVar.Length)
                ReDim Preserve aVBATabIdVar(aVBATabIdVar.Length)
                aVBATabNomVar(aVBATabNomVar.Length - 1) = gVBATabDepNomVar(liIdx)
                aVBATabEtatVar(aVBATabEtatVar.Length - 1) = gVBATabDepEtatVar(liIdx)
                aVBATabValVar(aVBATabValVar.Length - 1) = gVBATabDepValVar(liIdx)
                aVBATabIdVar(aVBATabIdVar.Length - 1) = gVBATabDepIdVar(liIdx)
            End If
        Next

        ' The global tables shrink to one empty element, ready for the next collection.
        ReDim gVBATabDepNomVar(0)
        ReDim gVBATabDepEtatVar(0)
        ReDim gVBATabDepValVar(0)
        ReDim gVBATabDepIdVar(0)

        VBCFreeActe0Old(gpxGlo)

    End Sub

    ''' <summary>
    ''' Returns True at the first inline shape of picture type; other inline shape types are
    ''' ignored. An error is logged and the result is False.
    ''' </summary>
    Public Function ControlerImages(pDoc As Word.Document) As Boolean

        Dim img As Word.InlineShape

        Try
            If (pDoc.InlineShapes.Count > 0) Then

                For Each img In pDoc.InlineShapes
                    If (img.Type = Microsoft.Office.Interop.Word.WdInlineShapeType.wdInlineShapePicture) Then
                        WriteTrace("Image détectée")
                        Return True
                    End If

                Next
            End If
        Catch ex As Exception
            WriteTrace("Erreur lors du contrôle de présenece d'image : " + ex.Message)
        End Try

        Return False
    End Function

    Public Function SupprimerImages(pDoc As Word.Document) As Boolean
        Try
            Dim n As Integer = pDoc.InlineShapes.Count
            Dim i As Integer
            Dim img As Word.InlineShape

            ' Deletion runs from the last index down to 1, because Word collections are 1-based
            ' and deleting lowers the index of later shapes. Every inline shape is removed,
            ' whatever its type.
            For i = n To 1 Step -1
                img = pDoc.InlineShapes(i)
                img.Delete()
            Next


        Catch ex As Exception
            WriteTrace("Erreur lors de la suppression d'image : " + ex.Message)
        End Try

        ' The function returns False whether or not the deletion succeeded.
        Return False
    End Function

#Region "Contrôle Hyperlink"
    Public Function IsPath(texte As String) As Boolean

        Dim res As Boolean = False
        Dim reg As Regex
        Dim cheminAdef As String = ""
        Dim texteRef As String = texte

        ' The pattern matches runs of quotes, colons, slashes, backslashes, dots, hyphens, ASCII
        ' letters and digits. It can also match empty strings, and those are skipped below.
        Dim regexStr As String = "["":/\\.\-a-zA-Z0-9]*"

        reg = New Regex(regexStr, RegexOptions.Singleline)

        Dim m As Match

        m = reg.Match(texte)
        While (m.Success)
            If (m.Value <> "") Then
                ' Replace removes every occurrence of the matched run. If nothing is left, the
                ' text consisted only of path characters: "\"C:\x\monlien.doc\"" returns True,
                ' while any space or accented letter returns False.
                texte = texte.Replace(m.Value, "")
            End If
            m = m.NextMatch()
        End While

        If texte = "" Then
            cheminAdef = texteRef.Replace("monlien.doc", "")
            cheminAdef = cheminAdef.Replace("""", "")
            WriteTrace("chemin à défaut = [" & cheminAdef & "]")
            res = True
        End If

        Return res
    End Function

    Public Function CtrlMonlien(ByVal aBlocRtf As String) As String

        Dim lBlocRtf As String = aBlocRtf
        Dim cheminHyperLinkDefectueux As String

        Try

            ' Correction runs only when this option file exists; otherwise the input is returned
            ' unchanged.
            If (System.IO.File.Exists("C:\Pelvimex\Authentic\Options\CtrlMonlien.txt")) Then

                Dim liIdxDeb As Integer
                Dim liIdxFin As Integer
                Dim liCorrige As Integer
                Dim estHyperLinkDefectueux As Boolean = False

                liCorrige = 0
                liIdxDeb = aBlocRtf.IndexOf("monlien.doc")

                ' For each "monlien.doc", the text from the previous quote to the next quote is
                ' taken. A bare "\"monlien.doc\"" is skipped, and the first prefixed one made only
                ' of path characters is kept.
                Do While (liIdxDeb >= 0)
                    liIdxFin = aBlocRtf.IndexOf("""", liIdxDeb)
                    liIdxDeb = aBlocRtf.LastIndexOf("""", liIdxDeb)
                    cheminHyperLinkDefectueux = aBlocRtf.Substring(liIdxDeb, liIdxFin - liIdxDeb + 1)
                    Try
                        If cheminHyperLinkDefectueux <> """monlien.doc""" Then
                            estHyperLinkDefectueux = IsPath(cheminHyperLinkDefectueux)
                        End If
                    Catch
                    End Try

                    If cheminHyperLinkDefectueux <> """monlien.doc""" And estHyperLinkDefectueux Then
                        liCorrige = 1
                        If (cheminHyperLinkDefectueux.EndsWith("monlien.doc""")) Then
                            ' Removes the leading quote and the trailing "monlien.doc" plus its
                            ' quote (13 characters in all); "\"C:\x\monlien.doc\"", 18 characters,
                            ' becomes "C:\x\".
                            cheminHyperLinkDefectueux = cheminHyperLinkDefectueux.Substring(1, cheminHyperLinkDefectueux.Length - 13)
                        End If
                        Exit Do
                    End If

                    liIdxDeb = aBlocRtf.IndexOf("monlien.doc", liIdxFin)

                Loop

                If (liCorrige = 1) Then
                    WriteTrace("************ Correction des adresses des HYPERLINK : """ & cheminHyperLinkDefectueux & """")

                    ' The prefix becomes ":", a doubled colon collapses, and the colon is then
                    ' dropped before known targets, so "C:\x\monlien.doc" ends as "monlien.doc".
                    ' The path-plus-colon form is replaced first.
                    aBlocRtf = aBlocRtf.Replace(cheminHyperLinkDefectueux & ":", ":")
                    aBlocRtf = aBlocRtf.Replace(cheminHyperLinkDefectueux, ":")
                    aBlocRtf = aBlocRtf.Replace("::", ":")

                    aBlocRtf = aBlocRtf.Replace(":monlien.doc", "monlien.doc")
                    aBlocRtf = aBlocRtf.Replace(":calcul.doc", "calcul.doc")
                    aBlocRtf = aBlocRtf.Replace(":&code=", "&code=")
                    aBlocRtf = aBlocRtf.Replace(":&type=M&code=DateDeSignature", "&type=M&code=DateDeSignature")

                    aBlocRtf = RemoveAllDataFieldRtf(aBlocRtf)

                    ' The act's content is deleted and the corrected RTF is pasted with screen
                    ' updating off. A return of 1 means the paste failed: Undo restores the
                    ' deleted content and the original RTF is returned.
                    gMonWord.Application.ScreenUpdating = False
                    gActe0Doc.Content.Delete()

                    Dim liVbaRet As Integer = 0
                    liVbaRet = PutToClipRtf(gActe0Doc.Name, gActe0Win, aBlocRtf, "", 0)


                    If (liVbaRet = 1) Then
                        gActe0Doc.Undo()
                        gMonWord.Application.ScreenUpdating = True
                        MsgBox("Correction des variables impossible.", MsgBoxStyle.OkOnly, "Authen.Tic")
                        Return lBlocRtf

                    End If

                    ' After a successful paste the undo history is cleared, so the deletion cannot
                    ' be undone separately.
                    gActe0Doc.UndoClear()
                    gMonWord.Application.ScreenUpdating = True
                End If

            End If


        Catch ex As Exception
            ' Any exception returns the original input untouched.
            Return lBlocRtf

        End Try
        Return aBlocRtf
    End Function

    ''' <summary>
    ''' Removes datafield groups inside HYPERLINK fields, working from the end of the RTF back to
    ''' the start. Earlier offsets therefore stay valid after each Remove. Any exception returns the
    ''' original text.
    ''' </summary>
    Public Function RemoveAllDataFieldRtf(ByVal aBlocRtf As String) As String

        Dim lBlocRtf As String = aBlocRtf

        Try

            Dim liIdxHyperLink As Integer
            Dim liIdxSeq As Integer
            Dim liIdxDataField As Integer
            Dim liIdxFinSeq As Integer


            liIdxHyperLink = aBlocRtf.LastIndexOf("HYPERLINK")

            Do While Not (liIdxHyperLink < 0)
                liIdxSeq = aBlocRtf.LastIndexOf("{\field", liIdxHyperLink)
                liIdxFinSeq = FinSequenceRtf(aBlocRtf, liIdxSeq)
                liIdxDataField = aBlocRtf.IndexOf("{\*\datafield", liIdxHyperLink)

                ' Removal happens only when a datafield starts inside the enclosing field group
                ' that FinSequenceRtf bounds.
                If ((liIdxDataField > liIdxSeq) And (liIdxDataField < liIdxFinSeq)) Then

                    ' The start moves back to the "{" that opens the group containing the
                    ' "\insrsid" before the datafield, and that whole group up to its closing
                    ' position is removed.
                    liIdxDataField = aBlocRtf.LastIndexOf("\insrsid", liIdxDataField)
                    liIdxDataField = aBlocRtf.LastIndexOf("{", liIdxDataField)
                    Dim liIdxFinDataField = FinSequenceRtf(aBlocRtf, liIdxDataField)

                    aBlocRtf = aBlocRtf.Remove(liIdxDataField, liIdxFinDataField - liIdxDataField + 1)

                End If

                ' The next search starts before the current field's opening, so each hyperlink is
                ' visited once.
                liIdxHyperLink = aBlocRtf.LastIndexOf("HYPERLINK", liIdxSeq)

            Loop

        Catch e As Exception
            Return lBlocRtf

        End Try

        Return aBlocRtf
    End Function
#End Region

End Module
