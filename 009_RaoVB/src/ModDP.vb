' Runs the DP mode of the program. DP launches the external DonatPart.exe with a pipe-separated
' argument string built from configuration paths. GetDpClause turns a clause list file from the
' Fichiers folder into one RTF string and records that file's MD5 as variable M5-<name>.1. CtrlM5
' later compares the current MD5 of DP01.txt to DP10.txt with those stored values and calls
' SupprClauseDoc to remove changed clauses from the Word document. CtrlM5, CtrlBloqueDP and
' ChargerVarCleDP act only when gCmdArgs(0) is "DP", and all methods share globals such as
' cStrPathAFTP, gpxGlo and gMonWord.
Imports System.IO
Imports Authentic.Outils
Imports Authentic.Rao.Aglae.Data.IO
Imports Authentic.Rao.Data.IO
Imports Authentic.Rao.Word
Imports Authentic.Rao.Word.ModDalvanex
Imports Authentic.Utile
Imports Microsoft.Office.Interop
Imports Common.Logging

Module ModDP

    ' Get Logger
    Private log As ILog = LogManager.GetLogger(GetType(ModDP))

    ' Réalisation du donat particulier garant
    '-----
    Public Sub DP()
        ' These strings start unset and receive their values from the VBGetParamsFtp and
        ' VBGetParamsDS calls below, before any of them is read.
        Dim asPathConfDp As String
        Dim asUserDp As String
        Dim asPswDp As String
        Dim asPathDp As String
        Dim asPathConfDs As String
        Dim asPathConfPost As String
        Dim asPostDP As String
        Dim asUserDs As String
        Dim asPswDs As String
        Dim asPathDs As String
        Dim asPathExe As String

        ' Disposing the Process object at End Using releases only the local handle; Start does not
        ' wait, so DP returns while DonatPart.exe may still be running.
        Using oApp As New System.Diagnostics.Process

        ' Recup chemin conf DP
        ' ---------------------

        VBCVarDp(gpxGlo)
        ' The last argument picks the parameter set: 8 here for the DP settings, and 5 for the
        ' POST settings below and in GetDpClause.
        Call VBGetParamsFtp(asPathConfDs, asUserDp, asPswDp, asPathDp, gpxGlo, 8)
        ' Backslashes become forward slashes, and only the directory part up to and including the
        ' last slash is kept. Example: "C:\a\b\conf.ini" becomes "C:/a/b/conf.ini" and then
        ' "C:/a/b/". With no slash at all, LastIndexOf gives -1, so the result is an empty string.
        asPathDp = asPathDp.Replace("\", "/")
        asPathConfDp = asPathDp.Substring(0, asPathDp.LastIndexOf("/") + 1)

        ' Récup chemin conf DS
        ' ---------------------
        Call VBGetParamsDS(asPathConfDs, gpxGlo)
        asPathConfDs = asPathConfDs.Replace("\", "/")

        ' Récup chemin conf POST
        ' ---------------------
        Call VBGetParamsFtp(asPathConfPost, asUserDs, asPswDs, asPathDs, gpxGlo, 5)
        asPathDs = asPathDs.Replace("\", "/")
        ' Drops the final character, which is taken to be a trailing separator. Example: "x/y/"
        ' becomes "x/y". An empty path makes this Substring throw.
        asPathDs = asPathDs.Substring(0, asPathDs.Length - 1)

        ' The argument holds four fields separated by "|": the DS configuration path, then the
        ' POST configuration path joined directly to the trimmed POST path with no separator
        ' added, then the DP directory ending in "/", then the second command-line argument.
        asPostDP = asPathConfDs + "|" + asPathConfPost + asPathDs + "|" + asPathConfDp + "|" + gCmdArgs(1)

        asPathExe = cStrPathAFTP + "\exe"
        oApp.StartInfo.FileName = asPathExe + "\DonatPart.exe"

        oApp.StartInfo.Arguments = asPostDP
        ' Start returns as soon as the process is launched; the exit code and output of
        ' DonatPart.exe are never read here.
        oApp.Start()
        End Using

    End Sub

    ''' <summary>
    ''' Builds one RTF string from every clause named in a list file, whose name comes from the text
    ''' after "INT_". Example: "XINT_DP01" gives "DP01.txt". If "INT_" is absent, IndexOf gives -1
    ''' and the name starts at the fourth character.
    ''' </summary>
    Public Function GetDpClause(ByVal asNomClause As String) As String

        Dim liPos1, liPos2 As Integer
        Dim lsNomFic, lsCont As String
        Dim lsTabLigne() As String
        Dim lsNomSav As String = ""
        Dim lsNomFicTc As String = ""
        Dim asPathFtp, asUser, asPsw, asPath As String
        Dim lsMd5 As String = ""
        Call VBGetParamsFtp(asPathFtp, asUser, asPsw, asPath, gpxGlo, 5)
        asPath = asPath.Replace("\", "/")
        asPath = asPath.Substring(0, asPath.Length - 1)

        liPos1 = asNomClause.IndexOf("INT_")
        lsNomFic = asNomClause.Substring(liPos1 + 4) + ".txt"

        ' When the list file does not exist, nothing is loaded and the result is just
        ' gStrDebClause followed by "}".
        If File.Exists(cStrPathAFTP + "\Fichiers\" + lsNomFic) Then

            ' FileShare.ReadWrite lets the file be read while another process still has it open
            ' for writing. Code page 28591 is ISO-8859-1, so each byte maps to one character.
            Dim stream As Stream = File.Open(cStrPathAFTP + "\Fichiers\" + lsNomFic, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Dim sr As StreamReader = New StreamReader(stream, System.Text.Encoding.GetEncoding(28591))
            lsCont = sr.ReadToEnd()
            sr.Close()

            ' CRLF pairs are folded to CR before the split, so Windows and CR-only line endings
            ' both give one entry per line. Blank entries are skipped just below.
            lsCont = lsCont.Replace(vbCrLf, vbCr)
            lsTabLigne = StringEx.Split(lsCont, vbCr, StringSplitOptions.None)

            Dim i As Integer

            For i = 0 To lsTabLigne.Length - 1
                If lsTabLigne(i) <> "" Then
                    ' Strips the first and last character of the line, then splits at the first
                    ' dot into a path part and a counter. Example: "[AB:CD_3.002]" gives "AB:CD_3"
                    ' and counter "002". A line with no dot makes the next Substring throw.
                    Dim lsVal As String = lsTabLigne(i).Substring(1, lsTabLigne(i).Length - 2)
                    Dim lsVarCpt As String = lsVal.Substring(lsVal.IndexOf(".") + 1)
                    lsVal = lsVal.Substring(0, lsVal.Length - lsVarCpt.Length - 1)
                    ' Builds a slash path from the first character and the colon-separated parts.
                    ' Example: "AB:CD_3" becomes "/A/AB/CD_3".
                    lsVal = "/" + lsVal(0) + "/" + lsVal.Replace(":", "/")
                    Dim lsVarlig As String = ""

                    ' Text after the first underscore becomes the line suffix and is cut from the
                    ' path. Example: "/A/AB/CD_3" gives path "/A/AB/CD" and suffix "3". Lines
                    ' without an underscore keep an empty suffix.
                    liPos1 = lsVal.IndexOf("_")
                    If liPos1 >= 0 Then
                        lsVarlig = lsVal.Substring(liPos1 + 1)
                        lsVal = lsVal.Substring(0, liPos1)
                    End If
                    lsCont = ""

                    ' Loads "<path>.rtf" with the "LAST" argument. On any exception, a message box
                    ' naming the clause is shown and processing continues with empty content
                    ' instead of stopping the loop.
                    Try
                        lsCont = gRaoFileProvider.EtudeProvider.LoadClauseContent(lsVal + ".rtf", "LAST", Nothing)
                    Catch
                        lsCont = ""
                        Dim msg As New MsgRao
                        msg.TextMsg = "Clause non trouvée :" + lsVal
                        msg.AsBtAnnul = 0
                        msg.AsBtNon = 0
                        msg.ShowDialog()
                        msg.Dispose()
                    End Try

                    lsCont = MoulRtf(lsCont)

                    ' With a suffix, each placeholder tag in the clause is renamed to carry it.
                    ' Example with suffix "3": "[DX-10]" becomes "[DX-10-3]". Because every tag
                    ' includes its closing bracket, "[DX-1]" does not match inside "[DX-10]".
                    If lsVarlig <> "" Then
                        RtfFindStr(lsCont, "[DM-7]", "[DM-7-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DM-8]", "[DM-8-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DM-9]", "[DM-9-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DM-0]", "[DM-0-" + lsVarlig + "]")

                        RtfFindStr(lsCont, "[DS-1]", "[DS-1-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DS-2]", "[DS-2-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DS-3]", "[DS-3-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DS-4]", "[DS-4-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DS-5]", "[DS-5-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DS-6]", "[DS-6-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DS-7]", "[DS-7-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DS-9]", "[DS-9-" + lsVarlig + "]")

                        RtfFindStr(lsCont, "[DL-1]", "[DL-1-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DL-2]", "[DL-2-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DL-3]", "[DL-3-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DL-4]", "[DL-4-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DL-6]", "[DL-6-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DL-9]", "[DL-9-" + lsVarlig + "]")

                        RtfFindStr(lsCont, "[DV-0]", "[DV-0-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DV-1]", "[DV-1-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DV-2]", "[DV-2-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DV-3]", "[DV-3-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DV-4]", "[DV-4-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DV-5]", "[DV-5-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DV-6]", "[DV-6-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DV-7]", "[DV-7-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DV-8]", "[DV-8-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DV-9]", "[DV-9-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DV-0]", "[DV-0-" + lsVarlig + "]")

                        RtfFindStr(lsCont, "[DW-0]", "[DW-0-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DW-1]", "[DW-1-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DW-2]", "[DW-2-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DW-3]", "[DW-3-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DW-4]", "[DW-4-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DW-5]", "[DW-5-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DW-6]", "[DW-6-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DW-7]", "[DW-7-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DW-8]", "[DW-8-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DW-9]", "[DW-9-" + lsVarlig + "]")

                        RtfFindStr(lsCont, "[DX-0]", "[DX-0-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DX-1]", "[DX-1-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DX-2]", "[DX-2-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DX-3]", "[DX-3-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DX-4]", "[DX-4-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DX-5]", "[DX-5-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DX-6]", "[DX-6-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DX-7]", "[DX-7-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DX-8]", "[DX-8-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DX-9]", "[DX-9-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DX-10]", "[DX-10-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DX-11]", "[DX-11-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DX-12]", "[DX-12-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DX-13]", "[DX-13-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DX-14]", "[DX-14-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DX-15]", "[DX-15-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DX-16]", "[DX-16-" + lsVarlig + "]")

                        RtfFindStr(lsCont, "[DY-0]", "[DY-0-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DY-1]", "[DY-1-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DY-2]", "[DY-2-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DY-3]", "[DY-3-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DY-4]", "[DY-4-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DY-5]", "[DY-5-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DY-6]", "[DY-6-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DY-7]", "[DY-7-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DY-8]", "[DY-8-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DY-9]", "[DY-9-" + lsVarlig + "]")

                        RtfFindStr(lsCont, "[DZ-0]", "[DZ-0-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DZ-1]", "[DZ-1-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DZ-2]", "[DZ-2-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DZ-3]", "[DZ-3-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DZ-4]", "[DZ-4-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DZ-5]", "[DZ-5-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DZ-6]", "[DZ-6-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DZ-7]", "[DZ-7-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DZ-8]", "[DZ-8-" + lsVarlig + "]")
                        RtfFindStr(lsCont, "[DZ-9]", "[DZ-9-" + lsVarlig + "]")
                        ' The variable path is passed back in backslash form with the suffix
                        ' appended. Example: "/A/AB/CD" and "3" give "\A\AB\CD_3". The counter has
                        ' its leading zeros trimmed before CInt, so "002" becomes 2, while a
                        ' counter of only zeros leaves an empty string that CInt rejects.
                        lsCont = ReplaceVarRtf(lsCont, lsVal.Replace("/", "\") + "_" + lsVarlig, lsNomFic, CInt(lsVarCpt.TrimStart("0"c)), 1, 0, 0, False, False, "")
                    Else
                        ' Same substitution without a suffix; the plain backslash path identifies
                        ' the variables.
                        lsCont = ReplaceVarRtf(lsCont, lsVal.Replace("/", "\"), lsNomFic, CInt(lsVarCpt.TrimStart("0"c)), 1, 0, 0, False, False, "")
                    End If
                    ' An empty result, for example from a clause that could not be loaded, adds
                    ' nothing to the output.
                    If lsCont <> "" Then
                        ' The RTF header is captured only while nothing has been accumulated yet.
                        ' It defaults to gStrDebClause plus a space, and otherwise covers
                        ' everything before the first "{\" that follows the language control
                        ' words, tried first with a space before the brace and then without one. A
                        ' match at position 0, or no match, keeps the default.
                        If lsNomFicTc = "" Then
                            lsNomSav = gStrDebClause + " "
                            liPos1 = lsCont.IndexOf("\langnp1036\langfenp1036 {\")
                            If liPos1 < 0 Then liPos1 = lsCont.IndexOf("\langnp1036\langfenp1036{\")

                            If liPos1 > 0 Then
                                liPos1 = lsCont.IndexOf("{\", liPos1)
                                lsNomSav = lsCont.Substring(0, liPos1)
                            End If
                        End If
                        ' The body starts right after the end of the "{\field" group that precedes
                        ' the first "ADDIN", as found by FinSequenceRtf. Without such a group it
                        ' starts at 0. The last character, the document's closing brace, is always
                        ' dropped. Example: length 500 and a group ending at 120 keep characters
                        ' 121 through 498.
                        Dim liPosDeb As Integer = 0
                        liPos2 = lsCont.IndexOf("ADDIN")
                        liPos1 = lsCont.LastIndexOf("{\field", liPos2)
                        If liPos1 > 0 Then
                            liPosDeb = FinSequenceRtf(lsCont, liPos1) + 1
                        End If
                        lsNomFicTc = lsNomFicTc + lsCont.Substring(liPosDeb, lsCont.Length - liPosDeb - 1)
                    End If
                End If
            Next

            ' The list file's MD5 is stored as a variable named after it. Example: "DP01.txt" is
            ' stored as "M5-DP01.1". CtrlM5 reads these same names back to detect changed files.
            ' An empty hash stores nothing.
            lsMd5 = CrypterEnMD5(cStrPathAFTP + "\Fichiers\" + lsNomFic)
            If lsMd5 <> "" Then
                Dim tabVar(0) As String
                Dim tabRep(0) As String
                tabVar(0) = "M5-" + lsNomFic.Replace(".txt", "") + ".1"
                tabRep(0) = lsMd5
                AjoutVarDtRep(tabVar, tabRep)
            End If
        End If

        ' Wraps the collected bodies in the captured header and a closing brace, giving a single
        ' RTF group even when several clauses were joined.
        If lsNomFicTc <> "" Then
            lsNomFicTc = lsNomSav + lsNomFicTc + "}"
        Else
            lsNomFicTc = gStrDebClause + "}"
        End If
        Return lsNomFicTc
    End Function

    ''' <summary>
    ''' In DP mode, first refreshes variable answers in Word when a watched local file has changed,
    ''' then removes from the document any DP clause whose list file changed since GetDpClause
    ''' stored its hash.
    ''' </summary>
    Public Sub CtrlM5()
        If gCmdArgs(0) <> "DP" Then Exit Sub
        Dim lsLstRecupVarSce(9) As String
        Dim lsLstRecupVarDes(9) As String
        Dim lsLstRecupMd5Sce(9) As String
        Dim lsLstRecupMd5Des(9) As String
        Dim lsMd5 As String
        Dim lsNomFic As String

        Call VBGetNameLocal(lsNomFic, gpxGlo, 24)    'VerifDtRep
        lsMd5 = CrypterEnMD5(lsNomFic)

        ' gMd5DtRep remembers the last hash handled, so the Word macro runs only when the file
        ' content changes. If the Word calls throw, the hash is not updated and the refresh is
        ' tried again on the next call.
        If gMd5DtRep <> lsMd5 Then
            Try
                ActiveUserWindow()
                ' The current selection range is saved before HomeKey moves the cursor to the
                ' start of the document, and it is selected again after the macro has run.
                Dim rg As Word.Range = gMonWord.Selection.Range
                gMonWord.Selection.HomeKey(Word.WdUnits.wdStory, False)
                gMonWord.Run("RéponseAuxVariablesAutomatique", 1)
                rg.Select()
                gMd5DtRep = lsMd5
            Catch
            End Try


        End If

        ' Lists the ten stored hash names. The comparisons below read the stored hash for DPnn
        ' from lsLstRecupMd5Sce at the same index, so entry 0 holds the hash for DP01 and entry 9
        ' the hash for DP10.
        lsLstRecupVarSce(0) = "M5-DP01.1"
        lsLstRecupVarSce(1) = "M5-DP02.1"
        lsLstRecupVarSce(2) = "M5-DP03.1"
        lsLstRecupVarSce(3) = "M5-DP04.1"
        lsLstRecupVarSce(4) = "M5-DP05.1"
        lsLstRecupVarSce(5) = "M5-DP06.1"
        lsLstRecupVarSce(6) = "M5-DP07.1"
        lsLstRecupVarSce(7) = "M5-DP08.1"
        lsLstRecupVarSce(8) = "M5-DP09.1"
        lsLstRecupVarSce(9) = "M5-DP10.1"
        VBGetTabVarFromC(lsLstRecupVarSce, lsLstRecupVarDes, lsLstRecupMd5Sce, lsLstRecupMd5Des, 0, 1)

        Dim lsMd5Fic As String
        ' VB's And evaluates both sides, so the hash is computed even when the file is missing. A
        ' missing file changes nothing. An existing file whose hash differs from the stored value,
        ' including when none is stored, sets gDeclencheRecup to 1 and removes clause "01". The
        ' same test repeats for each number up to 10.
        lsMd5Fic = CrypterEnMD5(cStrPathAFTP + "\Fichiers\DP01.txt")
        If File.Exists(cStrPathAFTP + "\Fichiers\DP01.txt") And lsMd5Fic <> lsLstRecupMd5Sce(0) Then
            gDeclencheRecup = 1
            SupprClauseDoc("01")
        End If

        lsMd5Fic = CrypterEnMD5(cStrPathAFTP + "\Fichiers\DP02.txt")
        If File.Exists(cStrPathAFTP + "\Fichiers\DP02.txt") And lsMd5Fic <> lsLstRecupMd5Sce(1) Then
            gDeclencheRecup = 1
            SupprClauseDoc("02")
        End If

        lsMd5Fic = CrypterEnMD5(cStrPathAFTP + "\Fichiers\DP03.txt")
        If File.Exists(cStrPathAFTP + "\Fichiers\DP03.txt") And lsMd5Fic <> lsLstRecupMd5Sce(2) Then
            gDeclencheRecup = 1
            SupprClauseDoc("03")
        End If

        lsMd5Fic = CrypterEnMD5(cStrPathAFTP + "\Fichiers\DP04.txt")
        If File.Exists(cStrPathAFTP + "\Fichiers\DP04.txt") And lsMd5Fic <> lsLstRecupMd5Sce(3) Then
            gDeclencheRecup = 1
            SupprClauseDoc("04")
        End If

        lsMd5Fic = CrypterEnMD5(cStrPathAFTP + "\Fichiers\DP05.txt")
        If File.Exists(cStrPathAFTP + "\Fichiers\DP05.txt") And lsMd5Fic <> lsLstRecupMd5Sce(4) Then
            gDeclencheRecup = 1
            SupprClauseDoc("05")
        End If

        lsMd5Fic = CrypterEnMD5(cStrPathAFTP + "\Fichiers\DP06.txt")
        If File.Exists(cStrPathAFTP + "\Fichiers\DP06.txt") And lsMd5Fic <> lsLstRecupMd5Sce(5) Then
            gDeclencheRecup = 1
            SupprClauseDoc("06")
        End If

        lsMd5Fic = CrypterEnMD5(cStrPathAFTP + "\Fichiers\DP07.txt")
        If File.Exists(cStrPathAFTP + "\Fichiers\DP07.txt") And lsMd5Fic <> lsLstRecupMd5Sce(6) Then
            gDeclencheRecup = 1
            SupprClauseDoc("07")
        End If

        lsMd5Fic = CrypterEnMD5(cStrPathAFTP + "\Fichiers\DP08.txt")
        If File.Exists(cStrPathAFTP + "\Fichiers\DP08.txt") And lsMd5Fic <> lsLstRecupMd5Sce(7) Then
            gDeclencheRecup = 1
            SupprClauseDoc("08")
        End If

        lsMd5Fic = CrypterEnMD5(cStrPathAFTP + "\Fichiers\DP09.txt")
        If File.Exists(cStrPathAFTP + "\Fichiers\DP09.txt") And lsMd5Fic <> lsLstRecupMd5Sce(8) Then
            gDeclencheRecup = 1
            SupprClauseDoc("09")
        End If

        lsMd5Fic = CrypterEnMD5(cStrPathAFTP + "\Fichiers\DP10.txt")
        ' This is the last of the ten checks. gDeclencheRecup is only ever set to 1 here, never
        ' cleared, so one changed file is enough to leave it set.
        If File.Exists(cStrPathAFTP + "\Fichiers\DP10.txt") And lsMd5Fic <> lsLstRecupMd5Sce(9) Then
            gDeclencheRecup = 1
            SupprClauseDoc("10")
        End If
    End Sub

    ''' <summary>
    ''' Removes from Word only the first inserted clause whose table entry contains "INTDP" plus the
    ''' two-digit number. Example: "01" looks for "INTDP01", which does not match an entry
    ''' containing "INTDP10".
    ''' </summary>
    Public Sub SupprClauseDoc(ByVal aNumDp As String)
        Dim i As Integer
        For i = 0 To gTabInsertNomClause.Length - 1
            If gTabInsertNomClause(i).IndexOf("INTDP" & aNumDp) >= 0 Then
                Try
                    ' The macro receives the matching entry and the one after it, or an empty
                    ' string when there is none. The entry is removed from the table only if the
                    ' macro call does not throw. Errors are swallowed.
                    gMonWord.Run("RaoSupprIntDp", gTabInsertNomClause(i), If(i + 1 < gTabInsertNomClause.Length, gTabInsertNomClause(i + 1), ""))
                    RemoveAddinInTab(gTabInsertNomClause(i))
                Catch ex As Exception

                End Try
                ' The loop stops after the first matching entry even when the macro call failed,
                ' so at most one clause is handled per call.
                Exit For
            End If
        Next
    End Sub

    Public Property EtatDP As String

    ''' <summary>
    ''' In DP mode, the marker file exe\Evt\BloqueDP.txt decides the path. If it already exists,
    ''' gWordEvt is set to 0. Otherwise gBloqueDPCreate is set to 1 and an empty marker is created.
    ''' The flag is set before creation, so it stays 1 even if File.Open throws. Any error is shown
    ''' through MsgBoxTrace with its message, source and stack trace.
    ''' </summary>
    Public Sub CtrlBloqueDP()
        If gCmdArgs(0) <> "DP" Then Exit Sub
        Try
            If File.Exists(cStrPathAFTP & "\exe\Evt\BloqueDP.txt") Then
                gWordEvt = 0
            Else
                gBloqueDPCreate = 1
                Dim lStream As Stream = File.Open(cStrPathAFTP & "\exe\Evt\BloqueDP.txt", FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
                Dim lStreamWriter As New StreamWriter(lStream)
                lStreamWriter.Close()
            End If
        Catch Ex As Exception
            MsgBoxTrace(Ex.Message & vbCrLf & Ex.Source & vbCrLf & Ex.StackTrace, Microsoft.VisualBasic.MsgBoxStyle.OkOnly, "Rédaction interactive")
        End Try
    End Sub

    ''' <summary>
    ''' In DP mode, fetches the DP key variables for the donors and for each beneficiary. It chooses
    ''' the H or F family of variable names depending on whether the matching key variable has a
    ''' value.
    ''' </summary>
    Public Sub ChargerVarCleDP()
        If gCmdArgs(0) <> "DP" Then Exit Sub

        Dim lsFic As String = ""
        Dim lsLstRecupVarSce(2) As String
        Dim lsLstRecupVarDes(2) As String
        Dim lsLstRecupMd5Sce(2) As String
        Dim lsLstRecupMd5Des(2) As String
        Dim liNbDon As Integer
        Dim i As Integer

        lsLstRecupVarSce(0) = ":1H_3.1"
        lsLstRecupVarSce(1) = ":1F_3.1"
        lsLstRecupVarSce(2) = ":V_12.1"
        ' Probes three values: the two family keys and the beneficiary count ":V_12.1". The count
        ' is converted with CInt, so an empty or non-numeric value throws here.
        VBGetTabVarFromC(lsLstRecupVarSce, lsLstRecupVarDes, lsLstRecupMd5Sce, lsLstRecupMd5Des, 0, 0)

        liNbDon = CInt(lsLstRecupMd5Sce(2))
        Dim liNbVarDpNotaire, liNbVarDpBen As Integer
        liNbVarDpNotaire = 12
        liNbVarDpBen = 4
        ' A non-empty ":1H_3.1" value selects the 1H names; otherwise the 1F names are used. Both
        ' branches fill the same layout.
        If lsLstRecupMd5Sce(0) <> "" Then
            ' Donateur
            ReDim lsLstRecupVarSce(liNbVarDpNotaire + liNbVarDpBen * liNbDon)
            ReDim lsLstRecupVarDes(liNbVarDpNotaire + liNbVarDpBen * liNbDon)
            ReDim lsLstRecupMd5Sce(liNbVarDpNotaire + liNbVarDpBen * liNbDon)
            ReDim lsLstRecupMd5Des(liNbVarDpNotaire + liNbVarDpBen * liNbDon)
            lsFic = ":1H_3.1"
            lsLstRecupVarSce(0) = ":1H_901.1"					    	                    '(1-05) Prénoms du(des) futur(s) donateur(s).
            lsLstRecupVarSce(1) = ":1H_902.1"	                                                '(2-05) Nom(s) et prénom(s) des futurs donateurs. 
            lsLstRecupVarSce(2) = ":1H_903.1"										            '(3-05) Veut faire une donation entre époux de la quotité disponible
            lsLstRecupVarSce(3) = ":1H_904.1"					      	                        '(3-05) abat
            lsLstRecupVarSce(4) = ":1H_905.1"					  	                            '(1-06) abat nb enfant
            lsLstRecupVarSce(5) = ":1H_906.1"				  	                                '(1-07) / DP-7 Conjoint.e/Partenaire/Personne / DP-8 va continuer / cessé de vivre dans un pays étranger (si cond 5 conj.e)(DM-5)
            lsLstRecupVarSce(6) = ":1H_907.1"				  	                                '(1-08) / DP-7 Conjoint.e/Partenaire/Personne / DP-8 va continuer / cessé de vivre dans un pays étranger (si cond 5 conj.e)(DM-5)
            lsLstRecupVarSce(7) = ":1H_908.1"  	                                                '(5-01) DS-1 Donateur / DS-3 ou / DS-4 Voulez vous accompagner ou confirmer cette demande de conseil portant sur votre donation (si cond 7 donateur)(DS-1 ou DS-3 ou DS-4)
            lsLstRecupVarSce(8) = ":1H_909.1"                                                   '(5-02) DS-2 L'une d'entre vous / DS-4 Voulez vous accompagner ou confirmer cette demande de conseil portant sur votre donation (si cond 7 donateur)(DS-2 ou DS-4)(si cond 8 donateur correspond monsieur)
            lsLstRecupVarSce(9) = ":1H_910.1"                                                   '  (5-03) Minimisation des droits à prévoir du fait de la donation(si cond 9 donateur correspond madame)
            lsLstRecupVarSce(10) = ":1H_911.1"			    	                                '(5-04) avancer ici votre montant
            lsLstRecupVarSce(11) = ":1H_912.1"                                                  '(1-09) fut 1 particulière clause tirée (si cond 11 donateur)(DP-1)
            lsLstRecupVarSce(12) = ":1H_913.1"                                                  '(1-10) fut 2 particulière clause tirée (si cond 11 donateur)(DP-1)
            For i = 0 To liNbDon - 1
                lsLstRecupVarSce(liNbVarDpNotaire + 1 + i * liNbVarDpBen) = ":2H_970." & (i + 1).ToString
                lsLstRecupVarSce(liNbVarDpNotaire + 2 + i * liNbVarDpBen) = ":2H_971." & (i + 1).ToString
                lsLstRecupVarSce(liNbVarDpNotaire + 3 + i * liNbVarDpBen) = ":2F_970." & (i + 1).ToString
                lsLstRecupVarSce(liNbVarDpNotaire + 4 + i * liNbVarDpBen) = ":2F_971." & (i + 1).ToString
            Next
            ' Fetches every listed variable, then passes the same arrays to VBGetTabVarFromFicheC
            ' together with the key variable name held in lsFic.
            VBGetTabVarFromC(lsLstRecupVarSce, lsLstRecupVarDes, lsLstRecupMd5Sce, lsLstRecupMd5Des, 1, 0)
            VBGetTabVarFromFicheC(lsFic, lsLstRecupVarSce, lsLstRecupVarDes, lsLstRecupMd5Sce, lsLstRecupMd5Des)
        Else
            ' Mirror of the branch above with 1F names. The beneficiary entries are identical in
            ' both branches because they always list both the 2H and 2F names.
            ReDim lsLstRecupVarSce(liNbVarDpNotaire + liNbVarDpBen * liNbDon)
            ReDim lsLstRecupVarDes(liNbVarDpNotaire + liNbVarDpBen * liNbDon)
            ReDim lsLstRecupMd5Sce(liNbVarDpNotaire + liNbVarDpBen * liNbDon)
            ReDim lsLstRecupMd5Des(liNbVarDpNotaire + liNbVarDpBen * liNbDon)
            lsFic = ":1F_3.1"
            lsLstRecupVarSce(0) = ":1F_901.1"															'(1-05) Prénoms du(des) futur(s) donateur(s).
            lsLstRecupVarSce(1) = ":1F_902.1"															'(2-05) Nom(s) et prénom(s) des futurs donateurs. 
            lsLstRecupVarSce(2) = ":1F_903.1"															'(4-05) Veut faire une donation entre époux de la quotité disponible
            lsLstRecupVarSce(3) = ":1F_904.1"															'(3-05) abat
            lsLstRecupVarSce(4) = ":1F_905.1"															'(1-06) abat nb enfant
            lsLstRecupVarSce(5) = ":1F_906.1"															'(1-07) / DP-7 Conjoint.e/Partenaire/Personne / DP-8 va continuer / cessé de vivre dans un pays étranger (si cond 5 conj.e)(DM-5)
            lsLstRecupVarSce(6) = ":1F_907.1"															'(1-08) / DP-7 Conjoint.e/Partenaire/Personne / DP-8 va continuer / cessé de vivre dans un pays étranger (si cond 5 conj.e)(DM-5)
            lsLstRecupVarSce(7) = ":1F_908.1"  															'(5-01) DS-1 Donateur / DS-3 ou / DS-4 Voulez vous accompagner ou confirmer cette demande de conseil portant sur votre donation (si cond 7 donateur)(DS-1 ou DS-3 ou DS-4)
            lsLstRecupVarSce(8) = ":1F_909.1"															'(5-02) DS-2 L'une d'entre vous / DS-4 Voulez vous accompagner ou confirmer cette demande de conseil portant sur votre donation (si cond 7 donateur)(DS-2 ou DS-4)(si cond 8 donateur correspond monsieur)
            lsLstRecupVarSce(9) = ":1F_910.1"															'  (5-03) Minimisation des droits à prévoir du fait de la donation(si cond 9 donateur correspond madame)
            lsLstRecupVarSce(10) = ":1F_911.1"	        	                                                '(6-04) avancer ici votre montant
            lsLstRecupVarSce(11) = ":1F_912.1"															'(1-09) fut 1 particulière clause tirée (si cond 11 donateur)(DP-1)
            lsLstRecupVarSce(12) = ":1F_913.1"															'(1-10) fut 2 particulière clause tirée (si cond 11 donateur)(DP-1)
            For i = 0 To liNbDon - 1
                lsLstRecupVarSce(liNbVarDpNotaire + 1 + i * liNbVarDpBen) = ":2H_970." & (i + 1).ToString
                lsLstRecupVarSce(liNbVarDpNotaire + 2 + i * liNbVarDpBen) = ":2H_971." & (i + 1).ToString
                lsLstRecupVarSce(liNbVarDpNotaire + 3 + i * liNbVarDpBen) = ":2F_970." & (i + 1).ToString
                lsLstRecupVarSce(liNbVarDpNotaire + 4 + i * liNbVarDpBen) = ":2F_971." & (i + 1).ToString
            Next
            VBGetTabVarFromC(lsLstRecupVarSce, lsLstRecupVarDes, lsLstRecupMd5Sce, lsLstRecupMd5Des, 1, 0)
            VBGetTabVarFromFicheC(lsFic, lsLstRecupVarSce, lsLstRecupVarDes, lsLstRecupMd5Sce, lsLstRecupMd5Des)
        End If

        ' For each beneficiary, probes ":2H_3.n" and ":2F_3.n", where n runs from 1. If the 2H
        ' value is non-empty the 2H pair is loaded, otherwise the 2F pair. ReDim without Preserve
        ' empties the arrays at the start of each pass.
        For i = 0 To liNbDon - 1
            ReDim lsLstRecupVarSce(1)
            ReDim lsLstRecupVarDes(1)
            ReDim lsLstRecupMd5Sce(1)
            ReDim lsLstRecupMd5Des(1)
            Dim liIndex As Integer = i + 1
            lsLstRecupVarSce(0) = ":2H_3." & liIndex
            lsLstRecupVarSce(1) = ":2F_3." & liIndex
            VBGetTabVarFromC(lsLstRecupVarSce, lsLstRecupVarDes, lsLstRecupMd5Sce, lsLstRecupMd5Des, 0, 0)
            If lsLstRecupMd5Sce(0) <> "" Then
                ReDim lsLstRecupVarSce(1)
                ReDim lsLstRecupVarDes(1)
                ReDim lsLstRecupMd5Sce(1)
                ReDim lsLstRecupMd5Des(1)
                lsFic = ":2H_3." & liIndex
                lsLstRecupVarSce(0) = ":2H_970." & liIndex
                lsLstRecupVarSce(1) = ":2H_971." & liIndex
                VBGetTabVarFromC(lsLstRecupVarSce, lsLstRecupVarDes, lsLstRecupMd5Sce, lsLstRecupMd5Des, 1, 0)
                VBGetTabVarFromFicheC(lsFic, lsLstRecupVarSce, lsLstRecupVarDes, lsLstRecupMd5Sce, lsLstRecupMd5Des)
            Else
                lsFic = ":2F_3." & liIndex
                lsLstRecupVarSce(0) = ":2F_970." & liIndex
                lsLstRecupVarSce(1) = ":2F_971." & liIndex
                VBGetTabVarFromC(lsLstRecupVarSce, lsLstRecupVarDes, lsLstRecupMd5Sce, lsLstRecupMd5Des, 1, 0)
                VBGetTabVarFromFicheC(lsFic, lsLstRecupVarSce, lsLstRecupVarDes, lsLstRecupMd5Sce, lsLstRecupMd5Des)
            End If
        Next
    End Sub
End Module
