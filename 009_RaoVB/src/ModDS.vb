' Moves clause parts between the open Word document, a remote container store and the local files
' folder. DS loads the global parameters, downloads INT_SUC.rtf, builds a pipe-separated argument
' string and starts an external program, then releases the globals. ExportFicIntOriEffRep turns an
' RTF copy of the document into one INT_<n>.rtf per act, cut between the DEB_<n> and FIN_<n>
' fields, and uploads each one. When its flag is set, it also writes ORI/EFF clause files and
' records hashes of their plain text. InsertFicInt and GetIntClause read these files back by
' clause name, either into the Word selection or as returned text, using the same container
' folder.
Imports System.IO
Imports System.Windows.Forms

Imports Microsoft.Office.Interop
Imports Common.Logging

Imports Authentic.Word
Imports Authentic.Rao.Word
Imports Authentic.Rao.Word.ModDalvanex
Imports Authentic.Windows

Module ModDS
    ''' <summary>
    ''' Module-level logger; only ExportFicIntOriEffRep writes to it.
    ''' </summary>
    Dim log As ILog = Common.Logging.LogManager.GetLogger(GetType(ModDS))

    Sub DS()
        Dim strParams, strFtpAdr, strUser, strCheminWin As String
        Dim oProc As New Diagnostics.Process

        ' If the parameter file is missing, this pumps messages and waits 500 ms once, then
        ' carries on whether or not the file has appeared.
        If Not System.IO.File.Exists("C:\Pelvimex\Authentic\Fichiers\Fparam.txt") Then
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(500)
        End If

        ' Loads and prepares gpxGlo, which every parameter read below receives; DeInitGlo at the
        ' end pairs with InitGlo here.
        LitParam(gpxGlo, 0)
        InitGlo(0)
        VBCVarDefunt(gpxGlo)

        VBGetParamsFtp(strParams, strFtpAdr, strUser, strCheminWin, gpxGlo, 8)

        'récup du dossier courant actif:
        Dim strFichierFB2 As String
        Dim strFichierINT_SUC As String

        ' Keeps only the folder part with its trailing slash: "C:/a/b/x.fb2" gives "C:/a/b/", and
        ' a path with no slash gives "" because LastIndexOf returns -1.
        strCheminWin = strCheminWin.Replace("\", "/")
        strFichierFB2 = strCheminWin.Substring(0, strCheminWin.LastIndexOf("/") + 1)

        Dim strNomFicLoc As String

        Dim strCompletNomClause As String

        strCompletNomClause = String.Empty
        'récup du nom de la clause actuelle
        If giTypeProd = 0 Then
            ' strNomFicLoc is only filled when giTypeProd is 0; otherwise it stays Nothing, and VB
            ' treats Nothing = "" as True, so the clause name stays empty.
            VBGetNameLocal(strNomFicLoc, gpxGlo, 25)
        End If
        If Not strNomFicLoc = "" Then
            If Path.GetFileNameWithoutExtension(strNomFicLoc).StartsWith("AC_") Then
                ' A local name "AC_ABC.doc" gives the clause suffix "ABC"; names without the "AC_"
                ' prefix give no suffix.
                strCompletNomClause = (Path.GetFileNameWithoutExtension(strNomFicLoc)).Substring(3)
            Else
                strCompletNomClause = String.Empty
            End If
        End If

        'récup de INT_SUCC.rtf sur le serveur:dc
        VBGetParamsFtp(strParams, strFtpAdr, strUser, strFichierINT_SUC, gpxGlo, 13)
        strFichierINT_SUC = strFichierINT_SUC.Replace("\", "/")

        ' The remote name is always INT_SUC.rtf, but the local copy carries the clause suffix,
        ' e.g. INT_SUCABC.rtf, so copies for different clauses do not overwrite each other.
        Dim fic1 As String = ModAsp.AspFormatCheminContainers("." & strFichierINT_SUC & "INT_SUC.rtf")
        Dim fic2 As String = "C:\Pelvimex\Authentic\Fichiers\INT_SUC" & strCompletNomClause & ".rtf"
        gAsp.GetFile(fic1, fic2, Asp.ModAsp.E_ASP_ZONE.Containers, gIdAsp, False)

        VBGetParamsDS(strParams, gpxGlo)
        ' The separators are switched to "/" so that the whole argument string uses forward
        ' slashes, like the paths appended to it below.
        strParams = strParams.Replace("\", "/")

        'récupération des params ds DCADDRESS,DCUSER...
        Dim strDCADDRESSFtp As String
        Dim strDCUSEFtp As String
        Dim strDCPASSFtp As String
        Dim strDCPATHFtp As String

        VBGetParamsFtp(strDCADDRESSFtp,
                       strDCUSEFtp,
                       strDCPASSFtp,
                       strDCPATHFtp,
                       gpxGlo,
                       5)
        strDCPATHFtp = strDCPATHFtp.Replace("\", "/")
        ' Drops the last character of the path, normally its trailing separator; an empty path
        ' makes Substring throw here.
        strDCPATHFtp = strDCPATHFtp.Substring(0, strDCPATHFtp.Length - 1)

        ' The program receives four "|"-separated fields: the parameter string, the server address
        ' joined to the trimmed path, the FB2 folder, and the second command-line argument.
        strParams = strParams & "|" & strDCADDRESSFtp & strDCPATHFtp & "|" & strFichierFB2 & "|" & gCmdArgs(1)
        oProc.StartInfo.FileName = "C:\Pelvimex\Authentic\exe\DeclaraSuccess.exe"
        oProc.StartInfo.Arguments = strParams
        ' Start does not wait for the process, so the cleanup below runs while the external
        ' program is still working.
        oProc.Start()

        VBGloCleanPoste()

        DeInitGlo()
    End Sub

    ''' <summary>
    ''' Builds an RTF copy of the document, then exports each act found in gTabInsertNomClause as
    ''' INT_&lt;n&gt;.rtf, using either the clipboard or the saved RTF. When gVarOriEffPresent is 1,
    ''' it also writes ORI/EFF files for the document's variables, uploads them and stores an MD5
    ''' value for each one.
    ''' </summary>
    Sub ExportFicIntOriEffRep(aDocWord As Word.Document)
        Dim id As Integer
        Dim id2 As Integer
        Dim id3 As Integer
        Dim strSousMenus As String
        Dim aTabNumActe() As String
        Dim iNbActes As Integer

        Dim strFicInt As String
        Dim strSauvDocWordRtf As String
        Dim copieDeDocWordRtf As String
        Dim strTypePorte, strNomFtp, strFtpChemin, strFichierINT_SUC As String
        Dim id4 As Integer
        Dim strNomFT As String = ""

        Dim Wm = Authentic.Word.WordManager.GetManager(aDocWord.Application)
        Dim Doc = Wm.GetOrAddDocument(aDocWord)
        Dim oActe = New Authentic.Rao.Word.Acte(Doc)

        ' ModBid is only used on the new export path, which copies an act to the clipboard.
        Dim ModBid = New Authentic.Rao.Word.ModDalvanex.ModDalvanex(Doc)

        WordHelper.TryGetFullName(aDocWord, strNomFT, 3)
        ' This keeps the file name after the last "\". For example,
        ' "C:\Pelvimex\Authentic\Fichiers\ACTE.doc" gives "ACTE.doc".
        strNomFT = strNomFT.Substring(strNomFT.LastIndexOf("\") + 1, strNomFT.Length - strNomFT.LastIndexOf("\") - 1)

        iNbActes = 0
        Dim strVarParam As String
        For id = 0 To gTabInsertNomClause.Length - 1

            ' InStrRev gives a 1-based position, so Substring(id2) starts just after the last "-":
            ' "Menu-3-DEB_12" gives "DEB_12", and an entry without a dash is kept whole.
            id2 = InStrRev(gTabInsertNomClause(id), "-")
            id3 = InStr(gTabInsertNomClause(id), "-")
            strSousMenus = gTabInsertNomClause(id).Substring(id2)

            id4 = InStr(strSousMenus, "DEB_")
            If id4 > 0 Then
                iNbActes = iNbActes + 1
                ReDim Preserve aTabNumActe(iNbActes - 1)
                ' Skips the four characters of "DEB_" using InStr's 1-based result: "DEB_12" gives
                ' id4 = 1 and the act number "12".
                strVarParam = strSousMenus.Substring(id4 + 3)
                aTabNumActe(iNbActes - 1) = strVarParam
            End If
        Next

        ' Only the "TPROD" mode skips the ORI/EFF export; every other first argument turns it on.
        If gCmdArgs(0) = "TPROD" Then
            gVarOriEffPresent = 0
        Else
            gVarOriEffPresent = 1
        End If

        If iNbActes > 0 Or gVarOriEffPresent = 1 Then
            ' Word saves a temporary SAV_ copy as RTF, so the export reads the document's RTF
            ' markup and not the live document; both temporary files are deleted once the text is
            ' read.
            CopyFic("C:\Pelvimex\Authentic\Fichiers\" & strNomFT, "C:\Pelvimex\Authentic\Fichiers\SAV_" & strNomFT)
            System.Threading.Thread.Sleep(200)
            System.Windows.Forms.Application.DoEvents()

            Dim docSav As Word.Document = gMonWord.Documents.Open(FileName:="C:\Pelvimex\Authentic\Fichiers\SAV_" & strNomFT, Visible:=False)
            docSav.SaveAs("C:\Pelvimex\Authentic\Fichiers\SAV_" & strNomFT.Replace(".doc", ".rtf"), Word.WdSaveFormat.wdFormatRTF)
            docSav.Close(False)

            System.Threading.Thread.Sleep(200)
            System.Windows.Forms.Application.DoEvents()
            'On ouvre le sauv  rtf: BUG car micropsoft insère la partie de clavier
            strSauvDocWordRtf = GetFic("C:\Pelvimex\Authentic\Fichiers\SAV_" & strNomFT.Replace(".doc", ".rtf"))
            System.IO.File.Delete("C:\Pelvimex\Authentic\Fichiers\SAV_" & strNomFT.Replace(".doc", ".rtf"))

            System.IO.File.Delete("C:\Pelvimex\Authentic\Fichiers\SAV_" & strNomFT)
            ' Line breaks are removed so the marker searches below also match text that Word's RTF
            ' writer split across lines.
            strSauvDocWordRtf = strSauvDocWordRtf.Replace(vbCrLf, "")

            'Version pb des variables garde le dernier caractère
            MajDtRep(strSauvDocWordRtf, "")
        End If

        'fabrication des deb ou fin d'actes:

        Try
            Dim strRtf As String
            Dim strFicTampon As String
            Dim sFic As Stream
            Dim sw As StreamWriter
            Dim aspFic1 As String
            Dim aspFic2 As String

            Dim iPos As Integer
            Dim iPosFin As Integer
            Dim strNewRtf As String
            Dim idx As Integer
            Dim iCptIntDeb As Integer
            Dim iCptIntFin As Integer
            'Si c'est le T Principal:
            If iNbActes > 0 Then
                log.Info("Export INT_xxx, new export=" & My.MySettings.Default.OptionNewExportINTSUC.ToString & " Aglae=" & gRaoAglaeProvider.Activated.ToString & " Arbor=" & gArboFileName)
                ' Each act has its own Try, so one failing act is logged and the loop moves on to
                ' the next act.
                For id = 0 To iNbActes - 1
                  Try
                    log.Info("Export INT_" & aTabNumActe(id))

                    ' The clipboard path needs all three: the setting on, the provider activated
                    ' and the tree file named SUCC_4.txt. Otherwise the act is cut out of
                    ' strSauvDocWordRtf, which is only filled when the block at the top ran.
                    If My.MySettings.Default.OptionNewExportINTSUC AndAlso gRaoAglaeProvider.Activated AndAlso gArboFileName.EndsWith("\SUCC_4.txt") Then
                        log.Debug("new export")
                        ' Only a return of 999 leads to reading the clipboard; any other value is
                        ' logged and the act is skipped.
                        If ModBid.ModNewRao.SauvePartieDocDebFinDansPressePapier(aTabNumActe(id)) = 999 Then
                            strRtf = Authentic.Windows.Forms.ClipboardEx.GetRtf()

                            ' Strips add-in fields, hyperlinks, fields, hidden text, comments,
                            ' shapes and two colour codes, then page, line and section breaks, so
                            ' the part pastes as plain inline content.
                            strRtf = RemoveAddinRtf(strRtf)
                            strRtf = RemoveHyperlinkRtf(strRtf, 0)
                            strRtf = RemoveFieldRtf(strRtf, 0)
                            strRtf = RemoveHiddenRtf(strRtf, 0)
                            strRtf = RemoveCommentRtf(strRtf, 0)
                            strRtf = RemoveSequenceRtf(strRtf, "\shp", 0)
                            strRtf = strRtf.Replace("\cf2", "").Replace("\cf3", "")
                            strRtf = strRtf.Replace("\page ", "").Replace("\line ", "").Replace("\sect ", "")

                            strFicInt = "INT_" & aTabNumActe(id) & ".rtf"
                            ' FileMode.Create truncates any earlier INT_<n>.rtf before writing.
                            sFic = File.Open("C:\Pelvimex\Authentic\Fichiers\" & strFicInt, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
                            sw = New StreamWriter(sFic)
                            sw.Write(strRtf)
                            sw.Close()

                            VBGetParamsFtp(strTypePorte, strNomFtp, strFtpChemin, strFichierINT_SUC, gpxGlo, 13)
                            strFichierINT_SUC = strFichierINT_SUC.Replace("\", "/")

                            aspFic1 = ModAsp.AspFormatCheminContainers("." & strFichierINT_SUC & strFicInt)
                            aspFic2 = "C:\Pelvimex\Authentic\Fichiers\" & strFicInt
                            ' The file is uploaded into the same container folder that
                            ' InsertFicInt and GetIntClause download from.
                            gAsp.PutFile(aspFic1, aspFic2, Asp.ModAsp.E_ASP_ZONE.Containers, gIdAsp, False)

                            Try
                                ' Errors while deleting the local copy are ignored, because the
                                ' upload has already been done.
                                KillSecure("C:\Pelvimex\Authentic\Fichiers\" & strFicInt)
                            Catch
                            End Try
                        Else
                            log.Error("Impossible de selectionner INT_" & aTabNumActe(id))
                        End If
                    Else
                        ' The trailing space keeps "DEB_1 " from matching "DEB_12".
                        iPos = strSauvDocWordRtf.IndexOf("DEB_" & aTabNumActe(id) & " ")
                        If iPos > -1 Then
                            iPos = strSauvDocWordRtf.IndexOf("ADDIN", iPos)
                            If iPos > -1 Then
                                ' Steps back from the ADDIN keyword to the "{\field" that opens
                                ' the marker field, so the whole DEB_ field is part of the cut.
                                iPos = strSauvDocWordRtf.LastIndexOf("{\field", iPos)
                                ' The FIN_ search starts at the DEB_ field, and its "{\field"
                                ' start is the end of the cut, so the FIN_ field itself is left
                                ' out.
                                iPosFin = strSauvDocWordRtf.IndexOf("FIN_" & aTabNumActe(id) & " ", iPos)
                                If iPosFin > -1 Then
                                    iPosFin = strSauvDocWordRtf.LastIndexOf("{\field", iPosFin)
                                    ' The part is wrapped in the gStrDebClause header and closed
                                    ' with one "}" to form a complete RTF document.
                                    strNewRtf = gStrDebClause & " " & strSauvDocWordRtf.Substring(iPos, iPosFin - iPos) & "}"
                                    ' The first font table in the new clause is swapped for the
                                    ' document's own, so the \fN numbers in the copied text point
                                    ' to the same fonts. If the new clause has no "{\fonttbl",
                                    ' Remove throws and the export of this clause stops at the Catch.
                                    iCptIntDeb = strSauvDocWordRtf.IndexOf("{\fonttbl")
                                    ' Takes the document's first font-table group, from
                                    ' "{\fonttbl" to the end index given by FinSequenceRtf, as the
                                    ' replacement text.
                                    iCptIntFin = FinSequenceRtf(strSauvDocWordRtf, iCptIntDeb)
                                    strFicTampon = strSauvDocWordRtf.Substring(iCptIntDeb, iCptIntFin - iCptIntDeb)

                                    iCptIntDeb = strNewRtf.IndexOf("{\fonttbl")
                                    iCptIntFin = FinSequenceRtf(strNewRtf, iCptIntDeb)
                                    strNewRtf = strNewRtf.Remove(iCptIntDeb, iCptIntFin - iCptIntDeb)
                                    strNewRtf = strNewRtf.Insert(iCptIntDeb, strFicTampon)

                                    strNewRtf = RemoveHyperlinkRtf(strNewRtf, 0)
                                    strNewRtf = RemoveFieldRtf(strNewRtf, 0)
                                    strNewRtf = RemoveHiddenRtf(strNewRtf, 0)
                                    strNewRtf = RemoveCommentRtf(strNewRtf, 0)
                                    strNewRtf = RemoveSequenceRtf(strNewRtf, "\shp", 0)
                                    strNewRtf = strNewRtf.Replace("\cf2", "")
                                    ' When the cleaned part ends with either of these two tails,
                                    ' it is replaced by the header followed by a single empty
                                    ' paragraph.
                                    If strNewRtf.EndsWith("\langnp1036\langfenp1036}") Or strNewRtf.EndsWith("\langnp1036\langfenp1036 }") Then
                                        strNewRtf = gStrDebClause & " {\insrsid13110566 \par }}"
                                    End If
                                    strNewRtf = strNewRtf.Replace("\page ", "").Replace("\line ", "").Replace("\sect ", "")

                                    strFicInt = "INT_" & aTabNumActe(id) & ".rtf"
                                    sFic = File.Open("C:\Pelvimex\Authentic\Fichiers\" & strFicInt, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
                                    sw = New StreamWriter(sFic)
                                    sw.Write(strNewRtf)
                                    sw.Close()

                                    'si on est en test en ftp, on rapatrie les fichiers sur le serveur ftp
                                    'si on est en Tu, on rapatrie les fichiers sur le serveur interdesk BDD chemin FSE1_COMPTE
                                    VBGetParamsFtp(strTypePorte, strNomFtp, strFtpChemin, strFichierINT_SUC, gpxGlo, 13)
                                    strFichierINT_SUC = strFichierINT_SUC.Replace("\", "/")

                                    aspFic1 = ModAsp.AspFormatCheminContainers("." & strFichierINT_SUC & strFicInt)
                                    aspFic2 = "C:\Pelvimex\Authentic\Fichiers\" & strFicInt
                                    gAsp.PutFile(aspFic1, aspFic2, Asp.ModAsp.E_ASP_ZONE.Containers, gIdAsp, False)

                                    Try
                                        KillSecure("C:\Pelvimex\Authentic\Fichiers\" & strFicInt)
                                    Catch
                                    End Try
                                End If
                            End If
                        End If
                    End If 'If reponse <> 999 else
                  Catch exInt As Exception
                    log.Error("Export INT_" & aTabNumActe(id) & " : " & exInt.Message)
                    WriteTrace(exInt.Message)
                  End Try
                Next

            End If
        Catch ex As Exception

            WriteTrace(ex.Message)

        End Try

        ' Declared outside the loop, so a variable code containing neither B_800 nor B_900 keeps
        ' the file name from the previous code.
        Dim nomFicMD5 As String

        'strSauvDocWordRtf est le RTF du doc word
        'strNomFT est le nom de l'acte
        'os faut créer  les deux actes (override & effet à part) 
        'respectier les nomFT + DEBx_ ou FINx_
        'envoyer le fichier sur ftp
        'env le Md5 sur ftp
        If gVarOriEffPresent = 1 Then
            Dim TexteCh As String = ""
            Dim CodeVarOri As String
            Dim nPosVar As Integer
            Dim iPosFinCodOri, iPosCodeDeb As Integer
            Dim strClauseINToriOuEFF As String

            Dim aCodeVar(0) As String
            Dim aLibVar(0) As String
            Dim aIdtVar(0) As String
            Dim aTypeVar(0) As String

            ' Used only to turn each clause's RTF into plain text before hashing.
            Dim RtbClauseCritere As New RichTextBox

            ' Md5RecupFtp runs before, and Md5SendFtp after, the SetFicMd5Val calls made in the
            ' loop.
            Md5RecupFtp()

            VarEffOriFromDoc(strSauvDocWordRtf, strNomFT, aCodeVar, aLibVar, aIdtVar, aTypeVar)

            For id = 0 To aCodeVar.Length - 1
                ' Skips empty or Nothing codes and any code containing V_700.
                If Not aCodeVar(id) = "" AndAlso Not aCodeVar(id) Is Nothing AndAlso aCodeVar(id).IndexOf("V_700") < 0 Then
                    ' nPosVar finds the variable's "[code]" marker; the "&code=" and "{\fldrslt "
                    ' searches that follow both start from it.
                    nPosVar = strSauvDocWordRtf.IndexOf("[" & aCodeVar(id) & "]")
                    id3 = strSauvDocWordRtf.IndexOf("]", nPosVar)
                    iPosCodeDeb = strSauvDocWordRtf.IndexOf("&code=", nPosVar)
                    iPosFinCodOri = strSauvDocWordRtf.IndexOf("{\fldrslt ", nPosVar)

                    ' When no "&code=" comes before the field result, the code is looked up with
                    ' VBGetTabVarFromC. Otherwise it is read from the text that follows "&code=".
                    If iPosCodeDeb < 0 Or iPosCodeDeb > iPosFinCodOri Then 'Si pas de champ GotoField avant le champ ADDIN alors pas de Goto false
                        Dim ArrFiltreGlobal(0) As String
                        Dim ArrFiltreGlobalEx(0) As String
                        Dim ArrTypeGlobalEx(0) As String
                        Dim ArrCodeGlobalEx(0) As String

                        ' The filter runs from the character before "[" up to but not including
                        ' "]", with ":" in front.
                        ArrFiltreGlobal(0) = ":" & strSauvDocWordRtf.Substring(nPosVar - 1, id3 - nPosVar + 1)

                        VBGetTabVarFromC(ArrFiltreGlobal, ArrFiltreGlobalEx, _
                                         ArrTypeGlobalEx, ArrCodeGlobalEx, _
                                         1, 0)
                        CodeVarOri = ArrCodeGlobalEx(0)
                    Else
                        id2 = strSauvDocWordRtf.IndexOf("""", iPosCodeDeb)
                        ' Takes the text after the six characters of "&code=" up to the next
                        ' double quote: "&code=ABC"" gives "ABC".
                        CodeVarOri = strSauvDocWordRtf.Substring(iPosCodeDeb + 6, id2 - iPosCodeDeb - 6)
                    End If

                    ' IndexOf must be above 0, so a code that starts with B_800 does not count.
                    ' For code "1B_8002" and CodeVarOri "ABC", the name is "ORI1_ABC2.rtf": the
                    ' first character, then the text from index 6.
                    If aCodeVar(id).IndexOf("B_800") > 0 Then
                        nomFicMD5 = "ORI" & aCodeVar(id)(0) & "_" & CodeVarOri & aCodeVar(id).Substring(6) & ".rtf"
                    End If
                    If aCodeVar(id).IndexOf("B_900") > 0 Then
                        nomFicMD5 = "EFF" & aCodeVar(id)(0) & "_" & CodeVarOri & aCodeVar(id).Substring(6) & ".rtf"
                    End If

                    ' The clause text is the field result group, from "{\fldrslt " to the end
                    ' found by FinSequenceRtf.
                    iPosCodeDeb = strSauvDocWordRtf.IndexOf("{\fldrslt ", nPosVar)
                    id3 = FinSequenceRtf(strSauvDocWordRtf, iPosCodeDeb)
                    nPosVar = strSauvDocWordRtf.IndexOf("[" & aCodeVar(id) & "]", iPosCodeDeb)

                    'On ajoute controle de présence de </vfC42> et de \v sur le \v7\vt15
                    Dim id_FinVarCodeCoeff = strSauvDocWordRtf.LastIndexOf(" }", id3)
                    Dim id_FinVarCodeCoeffV = -1
                    If id_FinVarCodeCoeff > 0 Then
                        id_FinVarCodeCoeffV = strSauvDocWordRtf.LastIndexOf("{\v", id_FinVarCodeCoeff)
                    End If
                    If iPosCodeDeb < id_FinVarCodeCoeffV And id_FinVarCodeCoeffV < id_FinVarCodeCoeff And id_FinVarCodeCoeff <= id3 Then
                        id3 = id_FinVarCodeCoeffV
                    End If

                    ' The +9 skips the "{\fldrslt" keyword; an empty paragraph and the closing
                    ' braces are appended to finish the document.
                    strClauseINToriOuEFF = gStrDebClause & strSauvDocWordRtf.Substring(iPosCodeDeb + 9, id3 - iPosCodeDeb - 9) & _
                                               "{\insrsid10824531\charrsid3177765 \par }}"

                    strClauseINToriOuEFF = CleanRTF.ModGenRTF.NettoyerRtf(strClauseINToriOuEFF)

                    ' StreamWriter with a path overwrites any earlier file of the same name.
                    Dim SW As New StreamWriter("C:\Pelvimex\Authentic\Fichiers\" & nomFicMD5)
                    SW.Write(strClauseINToriOuEFF)
                    SW.Close()

                    SDosFileSendFtp(nomFicMD5)

                    ' The hash is taken from the text the RichTextBox shows, so two clauses that
                    ' differ only in formatting get the same value.
                    RtbClauseCritere.Rtf = strClauseINToriOuEFF

                    TexteCh = CrypterEnMD5String(RtbClauseCritere.Text)

                    ' The key joins the document name and the ORI/EFF name without ".rtf", e.g.
                    ' "ACTE.doc_ORI1_ABC2".
                    SetFicMd5Val(strNomFT & "_" & nomFicMD5.Replace(".rtf", ""), TexteCh)

                    'si on est en test et qu'on ne copie pas, essAyer un Try et l'ignorer si exeption
                    Try
                        If nomFicMD5.StartsWith("EFF") Or nomFicMD5.StartsWith("ORI") Then
                            ' A TMP_ copy is kept before the original is deleted; errors in either
                            ' step are ignored.
                            CopyFic("C:\Pelvimex\Authentic\Fichiers\" & nomFicMD5, "C:\Pelvimex\Authentic\Fichiers\TMP_" & nomFicMD5)
                        End If
                        KillSecure("C:\Pelvimex\Authentic\Fichiers\" & nomFicMD5)
                    Catch

                    End Try
                End If
            Next

            Md5SendFtp()

            RtbClauseCritere.Dispose()
        End If 'gVarOriEffPresent = 1


    End Sub

    ''' <summary>
    ''' Downloads INT_ file named by the clause and inserts it at the Word selection, just after a
    ''' hand-built marker placed through the clipboard.
    ''' </summary>
    Sub InsertFicInt(aNomMenu As String, aiIndexe As Integer, asNomClause As String)

        ' The file name is the clause name from "INT_" onward: "AC_INT_SUC" gives "INT_SUC.rtf". A
        ' name without "INT_" makes Substring(-1) throw.
        Dim idStart As Integer = asNomClause.IndexOf("INT_")
        Dim strFicIntDP As String
        strFicIntDP = asNomClause.Substring(idStart) & ".rtf"


        Dim strTypePorte As String
        Dim strNomFtp As String
        Dim strFtpChemin As String
        Dim tmpFic As String
        'récup de INT_SUCC.rtf sur le serveur:dc
        VBGetParamsFtp(strTypePorte, strNomFtp, strFtpChemin, tmpFic, gpxGlo, 13)
        tmpFic = tmpFic.Replace("\", "/")

        Dim fic1 As String = ModAsp.AspFormatCheminContainers("." & tmpFic & strFicIntDP)
        Dim fic2 As String = "C:\Pelvimex\Authentic\Fichiers\" & strFicIntDP
        gAsp.GetFile(fic1, fic2, Asp.ModAsp.E_ASP_ZONE.Containers, gIdAsp, False)

        Dim strTexteInsert As String
        Dim strNomClause As String

        ' Builds a hidden ADDIN field holding "menu-index-clause", with backslashes doubled for
        ' RTF, then hidden coloured text in escaped braces. For "AC_INT_SUC" that text is
        ' "{INT_SUC}", and any backslash becomes ":".
        strTexteInsert = gStrDebClause & "{\field" & _
                            "{\*\fldinst " & _
                                "{" & _
                                        "\v" & _
                                        "\insrsid8653747 " & _
                                        " ADDIN " & aNomMenu & "-" & aiIndexe & "-" & asNomClause.Replace("\", "\\") & " \\* MERGEFORMAT }" & _
                                "}{\fldrslt }" & _
                            "}{\v" & _
                                "\cf6" & _
                                "\insrsid1780432 " & _
                                "\{" & asNomClause.Substring(3).Replace("\", ":") & "\}" & _
                            "}" & _
                         "}"

        strNomClause = asNomClause

        'On met le rtf fait main dans le presse papier
        PutToClipRtf(gActe0Doc.Name, gActe0Win, strTexteInsert, strNomClause, 0)

        ' Inserts the downloaded file at the current selection of the shared Word instance; the
        ' local copy is left in place.
        gMonWord.Selection.InsertFile("C:\Pelvimex\Authentic\Fichiers\" & strFicIntDP)

    End Sub

    ''' <summary>
    ''' Returns a clause's RTF text, or "" when the download or read fails, after showing a warning.
    ''' </summary>
    Function GetIntClause(ByVal asNomClause As String) As String
        GetIntClause = ""

        ' The three /INT_DP, /INT_DV and /INT_DI prefixes are all passed to ModDP.GetDpClause.
        If asNomClause.IndexOf("/INT_DP") >= 0 Then
            GetIntClause = ModDP.GetDpClause(asNomClause)
        ElseIf asNomClause.IndexOf("/INT_DV") >= 0 Then
            GetIntClause = ModDP.GetDpClause(asNomClause)
        ElseIf asNomClause.IndexOf("/INT_DI") >= 0 Then
            GetIntClause = ModDP.GetDpClause(asNomClause)
        Else
            ' This lookup is outside the Try, so a name without "INT_" throws to the caller and
            ' does not show the warning below.
            Dim idStart As Integer = asNomClause.IndexOf("INT_")
            Dim strFicIntDP As String
            strFicIntDP = asNomClause.Substring(idStart) & ".rtf"
            Try
                Dim strTypePorte As String
                Dim strNomFtp As String
                Dim strFtpChemin As String
                Dim tmpFic As String
                VBGetParamsFtp(strTypePorte, strNomFtp, strFtpChemin, tmpFic, gpxGlo, 13)
                tmpFic = tmpFic.Replace("\", "/")

                Dim fic1 As String = ModAsp.AspFormatCheminContainers("." & tmpFic & strFicIntDP)
                Dim fic2 As String = "C:\Pelvimex\Authentic\Fichiers\" & strFicIntDP
                gAsp.GetFile(fic1, fic2, Asp.ModAsp.E_ASP_ZONE.Containers, gIdAsp, False)

                Dim sFic As Stream
                Dim sr As StreamReader

                ' FileShare.ReadWrite lets the file be opened even while another handle still has
                ' it open.
                sFic = File.Open("C:\Pelvimex\Authentic\Fichiers\" & strFicIntDP, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                sr = New StreamReader(sFic)
                GetIntClause = sr.ReadToEnd
                sr.Close()
                KillSecure("C:\Pelvimex\Authentic\Fichiers\" & strFicIntDP)
            Catch
                ' The warning depends on the file: INT_SUC.rtf gets the act-part message, and
                ' every other file gets the main-act message; either way the function returns "".
                If strFicIntDP.IndexOf("INT_SUC.rtf") >= 0 Then
                    MsgBoxTrace("Attention, partie d'acte ou notoriété inexistante ou inachevée!", MsgBoxStyle.OkOnly, "Authen.Tic")
                Else
                    MsgBoxTrace("Attention, acte principal inexistant ou inachevé!", MsgBoxStyle.OkOnly, "Authen.Tic")
                End If
            End Try
        End If
    End Function

End Module
