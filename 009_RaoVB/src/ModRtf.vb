' Cleans and rewrites RTF held as plain strings. It escapes accented letters, finds the brace that
' matches a given RTF group brace, and cuts whole groups out of a block: fields, hyperlinks,
' hidden text, "\*\" destinations, pictures, deleted revisions and bracketed variables. Most
' removers find a keyword, step back to the nearest "{" with LastIndexOf, and ask FinSequenceRtf
' for the matching "}". Forward scans from PosDep that edit a StringBuilder copy keep a running
' offset (decal), because positions come from the unchanged original. Backward scans need no
' offset, since removals never move text that lies before them. Plain text is read by loading RTF
' into a RichTextBox and taking its Text.
Imports Common.Logging

Module ModRtf
    '===============================================================================================
    'Fonction qui remplace les caractères qui seraient mal interprétés
    'par leur équivalent RTF
    'peu utilisée car trop restrictive .
    'Utiliser ModMain.gRtfBox.Rtf.ReplaceRtf sauf si vous êtes sur que les caractères spéciaux
    'accentués , «», etc....
    '===============================================================================================
    Private log As ILog = LogManager.GetLogger(GetType(ModRtf))

    ''' <summary>
    ''' Only é and è are turned into RTF \'hh hex escapes here, so any other accented character
    ''' passes through unchanged.
    ''' </summary>
    Public Function ReplaceRtfString(ByVal aBlocTxt As String) As String

        '    Oui,différent de Replacertf
        aBlocTxt = aBlocTxt.Replace("é", "\'e9")

        aBlocTxt = aBlocTxt.Replace("è", "\'e8")

        Return aBlocTxt
    End Function

    ''' <summary>
    ''' Each Replace returns a new string, so the calls chain; for example "père" becomes "p\'e8re".
    ''' Only the lowercase vowels listed are mapped, so capitals and other letters are left as they
    ''' are.
    ''' </summary>
    Public Function ReplaceRtf(ByVal aStr As String) As String
        Dim aStrRet As String
        aStrRet = aStr.Replace("é", "\'e9").Replace("è", "\'e8").Replace("ê", "\'ea").Replace("ë", "\'eb")
        aStrRet = aStrRet.Replace("à", "\'e0").Replace("â", "\'e2").Replace("ä", "\'e4")
        aStrRet = aStrRet.Replace("ì", "\'ec").Replace("î", "\'ee").Replace("ï", "\'ef")
        aStrRet = aStrRet.Replace("ò", "\'f2").Replace("ô", "\'f4").Replace("ö", "\'f6")
        aStrRet = aStrRet.Replace("ù", "\'f9").Replace("û", "\'fb").Replace("ü", "\'fc")
        Return aStrRet
    End Function

    ''' <summary>
    ''' Reads a whole RTF file into memory, runs FiltreCroCroRtf on it and writes the result to a
    ''' second file named with a "_1" suffix. FileMode.Create overwrites that output file if it
    ''' already exists.
    ''' </summary>
    Public Sub MoulineClause()
        'charger une fiche, lire le blocrtf ,filtrer, réafficher

        Const aCode_Client As String = "ADOS102"
        ' FileShare.ReadWrite lets the file be opened even while another process has it open for
        ' writing.
        Dim aFluxRtf As IO.Stream = IO.File.Open("D:\Bible\" & aCode_Client & ".rtf", IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
        Dim aReader As IO.StreamReader = New IO.StreamReader(aFluxRtf)
        Dim aBlocRtf As String

        aBlocRtf = aReader.ReadToEnd
        ' Closing the reader also closes the underlying stream, so the file handle is released
        ' before the output is written.
        aReader.Close()

        aBlocRtf = FiltreCroCroRtf(aBlocRtf)

        Dim aFluxRtfOut As IO.Stream = IO.File.Open("D:\Bible\" & aCode_Client & "_1.rtf", IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.ReadWrite)
        Dim aWriter As IO.StreamWriter = New IO.StreamWriter(aFluxRtfOut)
        aWriter.Write(aBlocRtf)
        ' Closing the writer flushes its buffer; without it the output file could be left empty or
        ' truncated.
        aWriter.Close()
    End Sub

    ''' <summary>
    ''' For each "[" it finds the RTF group that closes first after the bracket and extends the span
    ''' to the first "}" after the matching "]". It renders that span to plain text and puts the
    ''' text back as a hidden "{\v ...}" group. A DebSequenceRtf result of -1 (no balanced group)
    ''' makes Substring throw, so each "[" must sit inside a closed group.
    ''' </summary>
    Public Function FiltreCroCroRtf(ByVal BlocRtf As String) As String
        Dim aTxt As String
        Dim aTxtFiltre As String
        Dim aRTB As New RichTextBox
        Dim jstart As Integer
        Dim j As Integer
        Dim ideb As Integer
        Dim jdebsaut As Integer
        Dim jfinsaut As Integer

        ' jstart drives the loop; ideb is the first "}" after the bracket, and DebSequenceRtf
        ' walks back from it to that group's opening "{" (j).
        jstart = BlocRtf.IndexOf("[")
        While jstart >= 0
            ideb = BlocRtf.IndexOf("}", jstart)
            j = DebSequenceRtf(BlocRtf, ideb)
            jdebsaut = BlocRtf.IndexOf("]", jstart)
            jfinsaut = BlocRtf.IndexOf("}", jdebsaut)

            ' A minimal document header with code page 1252 and a single font is wrapped around
            ' the fragment so the RichTextBox accepts it. The closing "\par}" ends the outer
            ' group.
            aTxt = "{\rtf1\ansi\ansicpg1252\deff0\deflang1036{\fonttbl{\f0\fswiss\fcharset0 Arial;}}\viewkind4\uc1\pard\f0\fs20 "
            aTxt = aTxt & BlocRtf.Substring(j, jfinsaut - j + 1)
            aTxt = aTxt & "\par}"
            ' A single RichTextBox is reused on every pass, and each assignment replaces its whole
            ' content.
            aRTB.Rtf = aTxt

            aTxtFiltre = aRTB.Text
            ' The span j..jfinsaut is replaced in place, so every later position is searched again
            ' in the rewritten string rather than reused.
            BlocRtf = BlocRtf.Remove(j, jfinsaut - j + 1)
            BlocRtf = BlocRtf.Insert(j, "{\v\insrsid14317745 " & aTxtFiltre & "}")
            ' Two searches are chained: the first lands on the "[" expected inside the hidden text
            ' just inserted at j, and the second moves past it to the next variable.
            jstart = BlocRtf.IndexOf("[", j)
            jstart = BlocRtf.IndexOf("[", jstart + 1)

        End While


        ' The shared control is disposed only once, after the loop, since every iteration used the
        ' same instance.
        aRTB.Dispose()
        Return BlocRtf
    End Function

    ''' <summary>
    ''' Finds the character-style number whose stylesheet entry ends in " Hyperlink;}". For
    ''' "{\*\cs15 \additive ... Hyperlink;}", iStart is that "{", iStart + 6 skips "{\*\cs", and
    ''' ideb is the first space, giving "15". Any failure, or a matching entry that is not a "\cs"
    ''' style, returns an empty string.
    ''' </summary>
    Public Function GetNumStyleLien(ByVal BlocRtf As String) As String
        Dim ideb As Integer
        Dim ifin As Integer
        Dim iStart As Integer
        Dim aStyleLienRevPrec As String
        Dim aStyleLienRev As String

        aStyleLienRev = ""

        Try
            ideb = BlocRtf.IndexOf("{\stylesheet")
            ' ifin bounds the search, so LastIndexOf below looks backward from the stylesheet's
            ' closing brace and picks the last Hyperlink entry inside it.
            ifin = FinSequenceRtf(BlocRtf, ideb)
            ideb = BlocRtf.LastIndexOf(" Hyperlink;}", ifin)
            ' Backing up to the last "{\*\" before the style name gives the start of that one
            ' stylesheet entry.
            iStart = BlocRtf.LastIndexOf("{\*\", ideb)
            aStyleLienRevPrec = BlocRtf.Substring(iStart, ideb - iStart + 1)
            ideb = BlocRtf.IndexOf(" ", iStart)
            If aStyleLienRevPrec.StartsWith("{\*\cs") Then
                aStyleLienRev = BlocRtf.Substring(iStart + 6, ideb - 1 - iStart - 6 + 1)
            End If

        Catch ex As Exception

        End Try

        Return aStyleLienRev

    End Function

    ''' <summary>
    ''' Deletes every brace, which flattens all groups and any header in the input into one level,
    ''' then wraps the result in a fresh header. The result is loaded into the shared
    ''' ModMain.gRtfBox, so that control's content is replaced as a side effect.
    ''' </summary>
    Public Function FiltreRtfRichTextBoxSansEntete(ByVal pRtf As String) As String

        pRtf = pRtf.Replace("}", "")
        pRtf = pRtf.Replace("{", "")

        ModMain.gRtfBox.Rtf = "{\rtf1\ansi\ansicpg1252\deff0\deflang1036{\fonttbl{\f0\fnil\fcharset0 Microsoft Sans Serif;}}  \viewkind4\uc1\pard\f0\fs17\par " & pRtf & "}"

        ' Trim removes the blank first paragraph that the leading "\par" in the header creates.
        Dim aTxt As String = ModMain.gRtfBox.Text.Trim

        Return aTxt
    End Function

    ''' <summary>
    ''' Expects a complete RTF document; invalid RTF makes the Rtf setter throw, and the exception
    ''' reaches the caller before Dispose runs.
    ''' </summary>
    Public Function FiltreRtfRichTextBox(ByVal pRtf As String) As String
        Dim aRtfBox As New RichTextBox
        Dim aTxt As String

        aRtfBox.Rtf = pRtf
        aTxt = aRtfBox.Text
        aRtfBox.Dispose()

        Return aTxt

    End Function

    ''' <summary>
    ''' For each bracketed variable it deletes the enclosing span and does not put the label back.
    ''' The span runs from the "{\" before the "[" through the second "]}" after it. Errors are
    ''' traced through ModTrace, and the string edited so far is returned.
    ''' </summary>
    Public Function RemoveEtRemetPasVarRtf(ByVal BlocRtf As String, Optional ByVal pNumStyleLien As String = "") As String
        Dim j As Integer
        Dim iace As Integer
        Dim FinVar As Integer
        Dim ifin As Integer
        Dim aLib As String

        Try
            j = BlocRtf.IndexOf("[")
            ' The loop runs while j > 0, so a "[" at index 0 is not processed.
            While j > 0
                'Traiter la date de dernière modif de la variable
                j = BlocRtf.LastIndexOf("{\", j)
                FinVar = BlocRtf.IndexOf("]}", j)
                ' The span must hold two bracketed parts that each close with "]}"; the + 2 makes
                ' FinVar point just past the second one.
                FinVar = BlocRtf.IndexOf("]}", FinVar + 2) + 2
                If pNumStyleLien <> "" Then
                    ' With no style number given, the hyperlink character style is taken as 15;
                    ' the + 1 skips the "{" so iace points at "\cs".
                    iace = BlocRtf.IndexOf("{\cs" & pNumStyleLien & "\", j) + 1
                Else
                    iace = BlocRtf.IndexOf("{\cs15\", j) + 1
                End If
                ' The label starts after the first space that ends the style control words and
                ' stops just before the next "}".
                iace = BlocRtf.IndexOf(" ", iace) + 1
                ifin = BlocRtf.IndexOf("}", iace) - 1
                aLib = BlocRtf.Substring(iace, ifin - iace + 1)
                BlocRtf = BlocRtf.Remove(j, FinVar - j)
                'avril 2015 écriture qui n'enregistre pas dans le fichier final

                j = BlocRtf.IndexOf("[", j)
            End While
        Catch ex As Exception
            ModTrace.WriteTrace(" Echec RemoveEtRemetPasVarRtf")
            ModTrace.WriteTraceException(ex)

        End Try

        Return BlocRtf
    End Function


    ''' <summary>
    ''' Replaces each bracketed variable span with a visible group coloured with \cf2 that holds
    ''' only the variable's label. The span is found exactly as in RemoveEtRemetPasVarRtf. Errors
    ''' are traced, and the partial result is returned.
    ''' </summary>
    Public Function RemoveVarRtf(ByVal BlocRtf As String, Optional ByVal pNumStyleLien As String = "") As String


        Try
            ' Directly adjacent "][" pairs are split into separate hidden groups so each variable
            ' has its own "]}" terminators for the searches below.
            BlocRtf = BlocRtf.Replace("][", "]}{\v\insrsid2779606 [")
            Dim ideb As Integer
            Dim iextra As Integer
            Dim iace As Integer
            Dim ifin As Integer
            Dim ifinLib As Integer

            Dim aLib As String

            ideb = BlocRtf.IndexOf("[")

            While ideb > 0
                ideb = BlocRtf.LastIndexOf("{\", ideb)
                ifin = BlocRtf.IndexOf("]}", ideb)
                ifin = BlocRtf.IndexOf("]}", ifin + 2) + 2

                If pNumStyleLien <> "" Then
                    iace = BlocRtf.IndexOf("{\cs" & pNumStyleLien & "\", ideb) + 1
                Else
                    iace = BlocRtf.IndexOf("{\cs15\", ideb) + 1
                End If

                ' If the link style is missing (IndexOf gives -1, plus 1 is 0) or lies past this
                ' span, the label is taken after the earlier of "\cf2\" or "\cf2 ". For example,
                ' "\cf2\" at 120 and "\cf2 " at 90 gives 90.
                If iace = 0 Or iace > ifin Then
                    iace = BlocRtf.IndexOf("\cf2\", ideb)
                    iextra = BlocRtf.IndexOf("\cf2 ", ideb)
                    If iextra > -1 And (iextra < iace Or iace = -1) Then iace = iextra
                End If
                iace = BlocRtf.IndexOf(" ", iace) + 1
                ifinLib = BlocRtf.IndexOf("}", iace) - 1

                aLib = BlocRtf.Substring(iace, ifinLib - iace + 1)
                ' Removal and insertion use the same start, so the label takes the exact place of
                ' the old span.
                BlocRtf = BlocRtf.Remove(ideb, ifin - ideb)
                BlocRtf = BlocRtf.Insert(ideb, "{\cf2\insrsid2970198\charrsid2970198 " & aLib & "}")

                ' The search restarts at ideb. Because the inserted group holds only the label,
                ' the next "[" found is the following variable unless the label itself contains
                ' one.
                ideb = BlocRtf.IndexOf("[", ideb)
            End While
        Catch ex As Exception
            ModTrace.WriteTrace(" Echec RemoveVarRtf")
            ModTrace.WriteTraceException(ex)
        End Try

        Return BlocRtf
    End Function

    ''' <summary>
    ''' Replaces aStrToFind in RTF even when its characters are split across group boundaries. After
    ''' a character followed by "}", matching jumps to the text of the next group. On a full match,
    ''' everything from the first character to the last one, including the RTF codes in between, is
    ''' replaced by aStrToReplace.
    ''' </summary>
    Public Sub RtfFindStr(ByRef aBlocRtf As String, ByVal aStrToFind As String, ByVal aStrToReplace As String)
        Dim j As Integer
        Dim iretour As Integer
        Dim ivar As Integer
        Dim aLib As String
        Dim iStart As Integer = -1 '=-1 si jamais trouvé ou < -1 si enlevé de la liste
        Dim i2 As Integer
        ' Candidates are located by the first character only; the rest is checked character by
        ' character below.
        Dim aStr As String = aStrToFind(0)
        iStart = aBlocRtf.IndexOf(aStr)

        If iStart > -1 Then
            Do ' recherche des demandes d'entrée déja saisie
                ivar = 0
                i2 = iStart
                ' The first mismatching character ends this candidate without any change, and the
                ' outer loop moves on.
                While aBlocRtf(i2) = aStrToFind(ivar)
                    If ivar = aStrToFind.Length - 1 Then
                        aBlocRtf = aBlocRtf.Remove(iStart, i2 - iStart + 1)
                        aBlocRtf = aBlocRtf.Insert(iStart, aStrToReplace)
                        ' iStart is left on the last character of the replacement, so the next
                        ' search at iStart + 1 starts right after it and cannot match inside the
                        ' inserted text.
                        iStart = iStart + aStrToReplace.Length - 1
                        Exit While
                    End If
                    ivar += 1
                    ' When the next character is "}", the match resumes after the last space
                    ' before the following "}", which skips that group's control words. If that
                    ' space is the one ending "\par ", the space before the "\par" is used
                    ' instead.
                    If aBlocRtf(i2 + 1) = "}" Then
                        j = aBlocRtf.IndexOf("}", i2 + 2)
                        iretour = aBlocRtf.LastIndexOf(" ", j)
                        j = aBlocRtf.LastIndexOf("\par ", j) ' utilisation de j , un peu détourné
                        If iretour = j + 4 Then
                            iretour = aBlocRtf.LastIndexOf(" ", j)
                        End If
                        i2 = iretour + 1
                    Else
                        i2 = i2 + 1
                    End If
                End While
                iStart = aBlocRtf.IndexOf(aStr, iStart + 1)
            Loop While iStart > -1
        End If

    End Sub


#Region "RemoveHead"

    ''' <summary>
    ''' Keeps only the document body. It skips past "{\info" and any left, right and plain header
    ''' groups, then starts after the "\langnp1036\langfenp1036" pair if present, and ends before
    ''' the last "}". Surplus closing braces are cut from the end.
    ''' </summary>
    Public Function RemoveHeadRtf(ByVal BlocRtf As String) As String
        Dim ideb As Integer
        Dim ifin As Integer
        Dim iExtra As Integer
        Dim iExtraFin As Integer

        ideb = BlocRtf.IndexOf("{\info")
        iExtra = ideb
        If ideb < 0 Then ideb = 0

        ' The three header searches run in this order, and each starts after the end of the
        ' previous group found, so ideb only ever moves forward.
        ifin = BlocRtf.IndexOf("{\headerl", ideb)
        If ifin >= 0 Then
            iExtraFin = FinSequenceRtf(BlocRtf, ifin)
            If iExtraFin > 0 Then
                ideb = iExtraFin + 1
            End If
        End If
        ifin = BlocRtf.IndexOf("{\headerr", ideb)
        If ifin >= 0 Then
            iExtraFin = FinSequenceRtf(BlocRtf, ifin)
            If iExtraFin > 0 Then
                ideb = iExtraFin + 1
            End If
        End If
        ifin = BlocRtf.IndexOf("{\header", ideb)
        If ifin >= 0 Then
            iExtraFin = FinSequenceRtf(BlocRtf, ifin)
            If iExtraFin > 0 Then
                ideb = iExtraFin + 1
            End If
        End If

        ' The pair is normalised to one form without a space so that a single search and a fixed
        ' length of 24 find where the body starts.
        BlocRtf = BlocRtf.Replace("\langnp1036 \langfenp1036", "\langnp1036\langfenp1036")

        ideb = BlocRtf.IndexOf("\langnp1036\langfenp1036", ideb)

        If ideb >= 0 Then
            ' 24 is the length of "\langnp1036\langfenp1036"; a single space right after it is
            ' also skipped.
            ideb = ideb + 24
            If BlocRtf(ideb) = " " Then
                ideb = ideb + 1
            End If
            ifin = BlocRtf.LastIndexOf("}")
            If ifin > 0 And ifin >= ideb Then
                BlocRtf = BlocRtf.Substring(ideb, ifin - ideb)
            End If
        Else
            ' With no "{\info" group, iExtra is -1 and FinSequenceRtf returns -1. Math.Max then
            ' starts the search at 0, so the body begins at the first space in the document.
            iExtra = FinSequenceRtf(BlocRtf, iExtra)
            ideb = BlocRtf.IndexOf(" ", Math.Max(iExtra, 0))
            ifin = BlocRtf.LastIndexOf("}")
            If ifin > 0 And ifin >= ideb Then
                BlocRtf = BlocRtf.Substring(ideb, ifin - ideb)
            End If
        End If

        ' Nettoyage complémentaire (15/7/2013)
        Dim aOpen As Integer = StringCount(BlocRtf, "{")
        Dim aClose As Integer = StringCount(BlocRtf, "}")
        ' For example, 3 "{" and 5 "}" trims the last 2 characters.
        If aClose > aOpen Then BlocRtf = BlocRtf.Substring(0, BlocRtf.Length - (aClose - aOpen))
        Return BlocRtf
    End Function

    ''' <summary>
    ''' Counts occurrences of aChar, advancing one character at a time, so overlapping matches are
    ''' counted: "aa" occurs twice in "aaa".
    ''' </summary>
    Public Function StringCount(ByVal BlocRtf As String, ByVal aChar As String) As Integer
        Dim iStart As Integer = 0
        Dim ideb As Integer

        ideb = BlocRtf.IndexOf(aChar)
        While ideb >= 0
            iStart = iStart + 1
            ideb = BlocRtf.IndexOf(aChar, ideb + 1)
        End While

        Return iStart
    End Function
#End Region

#Region "DebFinSequence"
    ' Fonction de recherche du début d'une séquence
    ' la fonction recherche la première accolade fermante
    ' dans le texte vers le haut pour avoir le début de
    ' sa sequence
    Public Function DebSequenceRtf(ByVal BlocRtf As String, ByVal PosDep As Integer) As Integer
        ' Walks left from the "}" at PosDep with a depth counter and returns the index of its
        ' matching "{". A brace preceded by a backslash is ignored as escaped. For "x{a{b}c}" with
        ' PosDep 7 the counter goes 1, 2, 1, 0 and the result is 1. It returns -1 when PosDep is
        ' not "}", when no match exists, or when the lookbehind reads before index 0.
        Dim i As Integer
        Dim Compteur As Integer
        Dim aaccolade() As Char = {"{", "}"}

        If BlocRtf(PosDep) = "}" And PosDep >= 0 Then

            i = PosDep - 1
            Compteur = 1
            Try
                While Compteur > 0 And i >= 0
                    'recherche accolade ouvrante ou fermante
                    If BlocRtf(i) = "{" Then
                        If BlocRtf(i - 1) <> "\" Then
                            Compteur = Compteur - 1
                        End If
                    End If

                    If BlocRtf(i) = "}" Then
                        If BlocRtf(i - 1) <> "\" Then
                            Compteur = Compteur + 1
                        End If

                    End If
                    i = i - 1
                End While
                ' The last decrement happened after the counter reached zero; adding 1 points back
                ' at the matching "{".
                i = i + 1
            Catch
                Return -1
            End Try
            If Compteur = 0 Then
                Return i
            Else
                Return -1
            End If
        Else
            Return -1
        End If
    End Function

    ' Fonction de recherche de la fin d'une séquence
    Public Function FinSequenceRtf(ByVal BlocRtf As String, ByVal PosDep As Integer) As Integer
        ' Walks right from the "{" at PosDep with a depth counter and returns the index of its
        ' matching "}". It returns -1 when PosDep is negative or not "{", or when the text ends
        ' first. For "{a{b}c}x" with PosDep 0 the result is 6.
        Dim i As Integer
        Dim Compteur As Integer

        If PosDep >= 0 AndAlso BlocRtf(PosDep) = "{" Then
            i = PosDep + 1
            Compteur = 1
            Try
                ' An escaped backslash followed by a real "}" is replaced with two placeholder
                ' characters. The brace then counts as closing, and the string length stays the
                ' same, so returned indices still fit the caller's string.
                BlocRtf = BlocRtf.Replace("\\}", "¤¤}")
                While Compteur > 0 And i < BlocRtf.Length
                    'recherche accolade ouvrante ou fermante
                    If BlocRtf(i) = "{" Then
                        If BlocRtf(i - 1) <> "\" Then
                            Compteur = Compteur + 1
                        End If

                    End If

                    If BlocRtf(i) = "}" Then
                        If BlocRtf(i - 1) <> "\" Then
                            Compteur = Compteur - 1
                        End If

                    End If
                    i = i + 1

                End While
                ' Undoes the increment made after the closing brace was counted, so i points at
                ' the "}".
                i = i - 1
            Catch
                Return -1
            End Try

            If Compteur = 0 Then
                Return i
            Else
                Return -1
            End If
        Else
            Return -1
        End If
    End Function
#End Region

#Region "hyperlinkRemove"

    ''' <summary>
    ''' Replaces every HYPERLINK field with the content of its "\fldrslt" group, working from the
    ''' end of the text. Positions come from the unchanged BlocRtf, but edits go to sb; this works
    ''' because each removal lies after every position still to be used.
    ''' </summary>
    Public Function RemoveAllHyperlink9Rtf(ByVal BlocRtf As String) As String
        '09/09/09 App bloc rtf qui a été coupé avec '\fldrslt{}'
        '11/09/2009 supprimer tous les liens hyperlink
        Dim ideb As Integer
        Dim ifin As Integer

        Dim ideb9 As Integer
        Dim ifin9 As Integer
        Dim ifin90 As Integer

        Dim aLib As String

        Dim sb As New System.Text.StringBuilder(BlocRtf)

        ideb9 = BlocRtf.LastIndexOf("HYPERLINK")
        While ideb9 > 0
            ideb = BlocRtf.LastIndexOf("{\field", ideb9)
            ifin = FinSequenceRtf(BlocRtf, ideb)

            'prise en compte d'une séquence \fldrslt coupée pour insérer HYPERLINK
            ifin9 = BlocRtf.IndexOf("{\fldrslt", ideb9)
            ifin90 = FinSequenceRtf(BlocRtf, ifin9)

            aLib = BlocRtf.Substring(ifin9 + 9, ifin90 - ifin9 - 9)

            sb = sb.Remove(ideb, ifin - ideb + 1)
            sb = sb.Insert(ideb, aLib)

            ' The next search starts before the field just removed, so it always moves toward the
            ' beginning.
            ideb9 = BlocRtf.LastIndexOf("HYPERLINK", ideb - 1)
        End While

        BlocRtf = sb.ToString

        Return BlocRtf

    End Function

    ''' <summary>
    ''' Forward version working on the string directly. After each replacement it searches again
    ''' from PosDep, which finds the next field because the removed one is gone, unless the kept
    ''' text itself contains "HYPERLINK".
    ''' </summary>
    Public Function RemoveHyperlink9Rtf(ByVal BlocRtf As String, ByVal PosDep As Integer) As String
        '09/09/09 App bloc rtf qui a été coupé avec '\fldrslt{}'
        Dim ideb As Integer
        Dim ifin As Integer

        Dim iDeb9 As Integer
        Dim iFin9 As Integer
        Dim iFin90 As Integer

        Dim aLib As String

        iDeb9 = BlocRtf.IndexOf("HYPERLINK", PosDep)
        While iDeb9 > 0
            ideb = BlocRtf.LastIndexOf("{\field", iDeb9)
            ifin = FinSequenceRtf(BlocRtf, ideb)

            'prise en compte d'une séquence \fldrslt coupée pour insérer HYPERLINK
            iFin9 = BlocRtf.IndexOf("{\fldrslt", iDeb9)
            iFin90 = FinSequenceRtf(BlocRtf, iFin9)

            aLib = BlocRtf.Substring(iFin9 + 9, iFin90 - iFin9 - 9)

            BlocRtf = BlocRtf.Remove(ideb, ifin - ideb + 1)
            BlocRtf = BlocRtf.Insert(ideb, aLib)

            iDeb9 = BlocRtf.IndexOf("HYPERLINK", PosDep)
        End While

        Return BlocRtf

    End Function

    Public Function RemoveAllHyperlinkRtf(ByVal BlocRtf As String) As String
        '11/09/2009 supprimer tous les liens hyperlink
        Dim ideb As Integer
        Dim ifin As Integer

        Dim ideb9 As Integer
        Dim ifin9 As Integer
        Dim ifin90 As Integer

        Dim aLib As String

        Dim sb As System.Text.StringBuilder
        ' - regarde s'il existe un lien
        ' - ensuite regarde la positiion DEP de champ
        ' - regarde la FIN du champ (on prend en compte les incrustations donc la FIN n'est pas seulement le premier "}")
        ideb9 = BlocRtf.LastIndexOf("HYPERLINK")
        While ideb9 > 0
            ideb = BlocRtf.LastIndexOf("{\field", ideb9)
            ifin = FinSequenceRtf(BlocRtf, ideb)

            'prise en compte d'une séquence \fldrslt coupée pour insérer HYPERLINK
            ifin9 = BlocRtf.IndexOf("{\fldrslt", ideb9)
            ifin90 = FinSequenceRtf(BlocRtf, ifin9)

            aLib = BlocRtf.Substring(ifin9 + 10, ifin90 - ifin9 - 10)

            sb = New System.Text.StringBuilder(BlocRtf)
            sb = sb.Remove(ideb, ifin - ideb + 1)  ' si -1000+1 plante, alors c'est qu'il y a un champ HYPERLINK mais pas de caractère après
            sb = sb.Insert(ideb, aLib)
            BlocRtf = sb.ToString

            ideb9 = BlocRtf.LastIndexOf("HYPERLINK", ideb - 1)
        End While

        Return BlocRtf
    End Function

    ''' <summary>
    ''' Forward replacement of hyperlink fields from PosDep, using positions found in the unchanged
    ''' BlocRtf. Decal is the total shrink so far. For example, a 60-character field replaced by 10
    ''' characters of text gives Decal 50, so a field at 300 in BlocRtf is edited at 250 in
    ''' StrBuild.
    ''' </summary>
    Public Function RemoveHyperlinkRtf(ByVal BlocRtf As String, ByVal PosDep As Integer) As String
        Dim ideb As Integer
        Dim ifin As Integer

        Dim ideb9 As Integer
        Dim ifin9 As Integer
        Dim ifin90 As Integer

        Dim aLib As String

        Dim StrBuild As New System.Text.StringBuilder(BlocRtf)

        ideb9 = BlocRtf.IndexOf("HYPERLINK", PosDep)
        Dim Decal As Integer = 0
        While ideb9 > 0
            ideb = BlocRtf.LastIndexOf("{\field", ideb9)
            ifin = FinSequenceRtf(BlocRtf, ideb)

            ifin9 = BlocRtf.IndexOf("{\fldrslt", ideb9)
            ifin90 = FinSequenceRtf(BlocRtf, ifin9)

            aLib = BlocRtf.Substring(ifin9 + 10, ifin90 - ifin9 - 10)

            StrBuild = StrBuild.Remove(ideb - Decal, ifin - ideb + 1)
            StrBuild = StrBuild.Insert(ideb - Decal, aLib)

            Decal = Decal + (ifin - ideb + 1) - aLib.Length
            ' Searching from ifin in the original string skips anything nested inside the field
            ' just handled.
            ideb9 = BlocRtf.IndexOf("HYPERLINK", ifin)
        End While

        Return StrBuild.ToString

    End Function
#End Region

#Region "field"

    ''' <summary>
    ''' Replaces each field at or after PosDep with its result content, dropping the character right
    ''' after "{\fldrslt" (+ 10). Both ends are computed before the string changes, and the search
    ''' restarts at PosDep on the edited text.
    ''' </summary>
    Public Function RemoveFieldRtfLeaveTextSansUrtlch(ByVal BlocRtf As String, ByVal PosDep As Integer) As String
        Dim ideb9 As Integer
        Dim ifin9 As Integer

        Dim aLib As String

        ideb9 = BlocRtf.IndexOf("{\field", PosDep)
        While ideb9 > 0
            ifin9 = BlocRtf.IndexOf("{\fldrslt", ideb9)
            Dim ifin90 As Integer = FinSequenceRtf(BlocRtf, ifin9)
            aLib = BlocRtf.Substring(ifin9 + 10, ifin90 - ifin9 - 10)

            Dim ifin As Integer = FinSequenceRtf(BlocRtf, ideb9)

            BlocRtf = BlocRtf.Remove(ideb9, ifin - ideb9 + 1)
            BlocRtf = BlocRtf.Insert(ideb9, aLib)

            ideb9 = BlocRtf.IndexOf("{\field", PosDep)
        End While

        Return BlocRtf

    End Function

    Public Function RemoveFieldRtfLeaveText(ByVal BlocRtf As String, ByVal PosDep As Integer) As String
        Dim ideb9 As Integer
        Dim ifin9 As Integer

        Dim aLib As String

        ideb9 = BlocRtf.IndexOf("{\field", PosDep)
        While ideb9 > 0
            ifin9 = BlocRtf.IndexOf("{\fldrslt", ideb9)
            Dim ifin90 As Integer = FinSequenceRtf(BlocRtf, ifin9)
            aLib = BlocRtf.Substring(ifin9 + 9, ifin90 - ifin9 - 9)

            Dim ifin As Integer = FinSequenceRtf(BlocRtf, ideb9)

            BlocRtf = BlocRtf.Remove(ideb9, ifin - ideb9 + 1)
            If aLib.StartsWith("{\rtlch") And aLib.IndexOf("\u") = -1 Then

                BlocRtf = BlocRtf.Insert(ideb9, aLib)
            End If

            ideb9 = BlocRtf.IndexOf("{\field", PosDep)
        End While

        Return BlocRtf

    End Function

    ''' <summary>
    ''' Deletes every field group, including its result, working backward. aLastFin holds the end of
    ''' the field removed just before.
    ''' </summary>
    Public Function RemoveAllFieldRtf(ByVal BlocRtf As String) As String
        Dim ifin As Integer
        Dim ideb As Integer
        Dim aLastFin As Integer

        aLastFin = BlocRtf.Length + 1
        Dim aStrBuild As New System.Text.StringBuilder(BlocRtf)

        Try
            ideb = BlocRtf.LastIndexOf("{\field")
            While ideb > 0
                ifin = FinSequenceRtf(BlocRtf, ideb)

                If ifin > -1 Then
                    ' A field ending after aLastFin encloses the field just removed, so its end in
                    ' BlocRtf is stale. The text is refreshed from the builder and the end found
                    ' again. For example, an outer field 10..200 around an inner field 50..120 (71
                    ' chars) gets its end recomputed as 129.
                    If aLastFin < ifin Then
                        BlocRtf = aStrBuild.ToString
                        ifin = FinSequenceRtf(BlocRtf, ideb)
                        ModTrace.WriteTrace("detection field imbriqué")
                    End If

                    aStrBuild = aStrBuild.Remove(ideb, ifin - ideb + 1)
                    aLastFin = ifin
                End If
                ' Only positions before ideb are searched next, and removals never shift those,
                ' even when BlocRtf is not refreshed.
                ideb = BlocRtf.LastIndexOf("{\field", ideb - 1)
            End While

        Catch ex As Exception

        End Try

        Return aStrBuild.ToString

    End Function

    ''' <summary>
    ''' Replaces each field that contains "LISTNUM" with its result group minus the "\fldrslt "
    ''' word, so "{\fldrslt 1.}" becomes "{1.}" and the braces stay balanced. Works backward on the
    ''' string itself.
    ''' </summary>
    Public Function RemoveAllFieldLISTNUMRtf(ByVal BlocRtf As String) As String
        Dim ifin As Integer
        Dim ideb As Integer
        Dim aLastFin As Integer


        aLastFin = BlocRtf.Length + 1
        ideb = BlocRtf.LastIndexOf("LISTNUM")
        While ideb > 0
            ' The field start is the last "{\field" before the keyword, and the result is the
            ' first "{\fldrslt" after that start.
            ideb = BlocRtf.LastIndexOf("{\field", ideb)
            ifin = FinSequenceRtf(BlocRtf, ideb)
            Dim ifin9 As Integer = BlocRtf.IndexOf("{\fldrslt", ideb)
            Dim ifin90 As Integer = FinSequenceRtf(BlocRtf, ifin9)
            Dim aNumListBrut As String = BlocRtf.Substring(ifin9, ifin90 - ifin9 + 1)
            Dim aNumList As String = aNumListBrut.Replace("\fldrslt ", "")
            BlocRtf = BlocRtf.Remove(ideb, ifin - ideb + 1)
            BlocRtf = BlocRtf.Insert(ideb, aNumList)
            aLastFin = ifin
            ideb = BlocRtf.LastIndexOf("LISTNUM", ideb - 1)
        End While

        Return BlocRtf

    End Function


    ''' <summary>
    ''' Same replacement as RemoveAllFieldLISTNUMRtf, applied to fields located through the text
    ''' "AUTONUM".
    ''' </summary>
    Public Function RemoveAllFieldAUTONUMRtf(ByVal BlocRtf As String) As String
        Dim ifin As Integer
        Dim ideb As Integer
        Dim aLastFin As Integer


        aLastFin = BlocRtf.Length + 1
        ideb = BlocRtf.LastIndexOf("AUTONUM")
        While ideb > 0
            ideb = BlocRtf.LastIndexOf("{\field", ideb)
            ifin = FinSequenceRtf(BlocRtf, ideb)
            Dim ifin9 As Integer = BlocRtf.IndexOf("{\fldrslt", ideb)
            Dim ifin90 As Integer = FinSequenceRtf(BlocRtf, ifin9)
            Dim aNumListBrut As String = BlocRtf.Substring(ifin9, ifin90 - ifin9 + 1)
            Dim aNumList As String = aNumListBrut.Replace("\fldrslt ", "")

            BlocRtf = BlocRtf.Remove(ideb, ifin - ideb + 1)
            BlocRtf = BlocRtf.Insert(ideb, aNumList)

            aLastFin = ifin
            ideb = BlocRtf.LastIndexOf("AUTONUM", ideb - 1)
        End While

        Return BlocRtf

    End Function

    ''' <summary>
    ''' Same replacement as RemoveAllFieldLISTNUMRtf for any keyword passed in NomField. Any
    ''' occurrence of that text marks a field, including one that is part of a longer word.
    ''' </summary>
    Public Function RemoveAllFieldTexteRtf(ByVal BlocRtf As String, ByVal NomField As String) As String
        Dim ifin As Integer
        Dim ideb As Integer
        Dim aLastFin As Integer


        aLastFin = BlocRtf.Length + 1
        ideb = BlocRtf.LastIndexOf(NomField)
        While ideb > 0
            ideb = BlocRtf.LastIndexOf("{\field", ideb)
            ifin = FinSequenceRtf(BlocRtf, ideb)
            Dim ifin9 As Integer = BlocRtf.IndexOf("{\fldrslt", ideb)
            Dim ifin90 As Integer = FinSequenceRtf(BlocRtf, ifin9)
            Dim aNumListBrut As String = BlocRtf.Substring(ifin9, ifin90 - ifin9 + 1)
            Dim aNumList As String = aNumListBrut.Replace("\fldrslt ", "")

            BlocRtf = BlocRtf.Remove(ideb, ifin - ideb + 1)
            BlocRtf = BlocRtf.Insert(ideb, aNumList)

            aLastFin = ifin
            ideb = BlocRtf.LastIndexOf(NomField, ideb - 1)
        End While

        Return BlocRtf

    End Function
    ''' <summary>
    ''' Deletes every whole field group at or after PosDep, keeping none of its text. decal
    ''' accumulates the removed lengths so positions from BlocRtf can be mapped onto StrBuild.
    ''' </summary>
    Public Function RemoveFieldRtf(ByVal BlocRtf As String, ByVal PosDep As Integer) As String
        'blocrtf as rtf string
        Dim ideb As Integer
        Dim ifin As Integer
        Dim decal As Integer

        Dim StrBuild As New System.Text.StringBuilder(BlocRtf)

        ideb = BlocRtf.IndexOf("{\field", PosDep)
        While ideb > 0
            ifin = FinSequenceRtf(BlocRtf, ideb)
            StrBuild = StrBuild.Remove(ideb - decal, ifin - ideb + 1)
            decal = decal + (ifin - ideb + 1)
            ' Continuing from ifin in the original means a field nested inside a removed one is
            ' never visited twice.
            ideb = BlocRtf.IndexOf("{\field", ifin)
        End While
        Return StrBuild.ToString
    End Function

#End Region

#Region "Hidden"
    ''' <summary>
    ''' Removes the group around each hidden-text switch written as "\v\" (another control word
    ''' follows), working backward. The forms "\v " and "\v}" are not matched. Enclosing groups are
    ''' detected with aLastFin as in RemoveAllFieldRtf.
    ''' </summary>
    Public Function RemoveAllHiddenRtf(ByVal BlocRtf As String) As String
        'remove tous les champs cachés après \v\
        Dim ideb As Integer
        Dim ifin As Integer
        Dim aLastFin As Integer

        aLastFin = BlocRtf.Length + 1
        Dim aStrBuild As New System.Text.StringBuilder(BlocRtf)

        ideb = BlocRtf.LastIndexOf("\v\")
        While (ideb > 0)
            ' The innermost "{" before the marker is taken as the hidden group's start.
            ideb = BlocRtf.LastIndexOf("{", ideb)
            ifin = FinSequenceRtf(BlocRtf, ideb)

            If aLastFin < ifin Then
                BlocRtf = aStrBuild.ToString
                ifin = FinSequenceRtf(BlocRtf, ideb)
                ModTrace.WriteTrace("detection code caché imbriqué")
            End If

            aStrBuild = aStrBuild.Remove(ideb, ifin - ideb + 1)
            aLastFin = ifin
            ideb = BlocRtf.LastIndexOf("\v\", ideb - 1)
        End While

        Return aStrBuild.ToString
    End Function

    ''' <summary>
    ''' Forward counterpart of RemoveAllHiddenRtf starting at PosDep, mapping original positions
    ''' onto StrBuild through decal.
    ''' </summary>
    Public Function RemoveHiddenRtf(ByVal BlocRtf As String, ByVal PosDep As Integer) As String
        'enleve le code caché dans le bloc BlocRtf PosDep = début de la recherche


        Dim ideb As Integer
        Dim ifin As Integer
        Dim decal As Integer = 0
        ' Optimisé (mars 2008) pour prendre en compte tout code caché ('\v')
        ' précédé par un crochet fermant  ("}\v")
        ' réduit le tps de traitement de 3mn40 à 1mn20 sur portfolio

        Dim StrBuild As New System.Text.StringBuilder(BlocRtf)

        ideb = BlocRtf.IndexOf("\v\", PosDep)
        While (ideb > 0)
            ideb = BlocRtf.LastIndexOf("{", ideb)
            ifin = FinSequenceRtf(BlocRtf, ideb)

            StrBuild = StrBuild.Remove(ideb - decal, ifin - ideb + 1)
            decal = decal + (ifin - ideb + 1)
            ideb = BlocRtf.IndexOf("\v\", ifin)
        End While

        Return StrBuild.ToString

    End Function
#End Region

#Region "RemoveTout et commentaires"

    ''' <summary>
    ''' Generic form of the forward removers: each occurrence of aSeq at or after PosDep removes the
    ''' innermost group opening before it. For example, aSeq "\pict" drops picture groups.
    ''' </summary>
    Function RemoveSequenceRtf(ByVal BlocRtf As String, ByVal aSeq As String, ByVal PosDep As Integer) As String
        'enleve les séquences aSeq dans le bloc BlocRtf PosDep = début de la recherche

        Dim ideb As Integer
        Dim ifin As Integer
        Dim decal As Integer = 0

        Dim StrBuild As New System.Text.StringBuilder(BlocRtf)

        ideb = BlocRtf.IndexOf(aSeq, PosDep)
        While (ideb > 0)
            ideb = BlocRtf.LastIndexOf("{", ideb)
            ifin = FinSequenceRtf(BlocRtf, ideb)
            StrBuild = StrBuild.Remove(ideb - decal, ifin - ideb + 1)
            decal = decal + (ifin - ideb + 1)
            ideb = BlocRtf.IndexOf(aSeq, ifin)
        End While

        Return StrBuild.ToString


    End Function

    ''' <summary>
    ''' Removes the innermost group around each "\deleted" marker, so text marked as deleted is
    ''' dropped and the remaining text stays. The search restarts at PosDep on the edited string
    ''' after each removal.
    ''' </summary>
    Public Function RemoveRevisionsRtf(ByVal BlocRtf As String, ByVal PosDep As Integer) As String
        ' ''CHECKEE
        'enleve les révisions dans le bloc BlocRtf 
        Dim ideb As Integer
        Dim ifin As Integer

        ideb = BlocRtf.IndexOf("\deleted", PosDep)

        While ideb > 0
            ideb = BlocRtf.LastIndexOf("{", ideb)
            ifin = FinSequenceRtf(BlocRtf, ideb)
            BlocRtf = BlocRtf.Remove(ideb, ifin - ideb + 1)
            ideb = BlocRtf.IndexOf("\deleted", PosDep)
        End While
        Return BlocRtf
    End Function

    ''' <summary>
    ''' Removes the innermost group opening before each "\pict". For "{\pict ...}" that is the
    ''' picture group itself; any wrapper group around it is left.
    ''' </summary>
    Public Function RemoveImagesRtf(ByVal BlocRtf As String, ByVal PosDep As Integer) As String
        ' ''CHECKEE
        'enleve les images dans le bloc BlocRtf 
        Dim ideb As Integer
        Dim ifin As Integer

        ideb = BlocRtf.IndexOf("\pict", PosDep)

        While ideb > 0
            ideb = BlocRtf.LastIndexOf("{", ideb)
            ifin = FinSequenceRtf(BlocRtf, ideb)
            BlocRtf = BlocRtf.Remove(ideb, ifin - ideb + 1)
            ideb = BlocRtf.IndexOf("\pict", PosDep)
        End While

        Return BlocRtf
    End Function

    ''' <summary>
    ''' Removes every group containing "\shpgrp", working backward. The searches are given the
    ''' builder itself, so they see earlier removals and no offset is needed.
    ''' </summary>
    Public Function RemoveAllShpgrpRtf(ByVal BlocRtf As String) As String
        Dim ideb As Integer
        Dim ifin As Integer
        Dim StrBuild As System.Text.StringBuilder

        StrBuild = New System.Text.StringBuilder(BlocRtf)

        ideb = ModStringBuilder.StrBuildLastIndexOf(StrBuild, "\shpgrp")

        While ideb > 0
            ideb = ModStringBuilder.StrBuildLastIndexOfDep(StrBuild, "{", ideb)
            ifin = ModStringBuilder.StrBuildFinSequenceRtf(StrBuild, ideb)
            StrBuild = StrBuild.Remove(ideb, ifin - ideb + 1)
            ideb = ModStringBuilder.StrBuildLastIndexOfDep(StrBuild, "\shpgrp", ideb - 1)
        End While

        BlocRtf = StrBuild.ToString

        Return BlocRtf
    End Function

    ''' <summary>
    ''' Removes every group that contains a "\*\" destination marker, backward on the builder.
    ''' Math.Max keeps the start index from going below 0 when a removed group began at index 0.
    ''' </summary>
    Public Function RemoveAllCommentRtf(ByVal BlocRtf As String) As String
        Dim ideb As Integer
        Dim ifin As Integer
        Dim StrBuild As System.Text.StringBuilder

        StrBuild = New System.Text.StringBuilder(BlocRtf)

        ideb = ModStringBuilder.StrBuildLastIndexOf(StrBuild, "\*\")

        While ideb > 0
            ideb = ModStringBuilder.StrBuildLastIndexOfDep(StrBuild, "{", ideb)
            ifin = ModStringBuilder.StrBuildFinSequenceRtf(StrBuild, ideb)
            StrBuild = StrBuild.Remove(ideb, ifin - ideb + 1)
            ideb = ModStringBuilder.StrBuildLastIndexOfDep(StrBuild, "\*\", Math.Max(ideb - 1, 0))
        End While

        BlocRtf = StrBuild.ToString

        Return BlocRtf

    End Function

    ''' <summary>
    ''' Forward counterpart of RemoveAllCommentRtf from PosDep, using the original string for
    ''' searches and decal for positions in StrBuild.
    ''' </summary>
    Public Function RemoveCommentRtf(ByVal BlocRtf As String, ByVal PosDep As Integer) As String
        ' ''CHECKEE
        'enleve les commentaires dans le bloc BlocRtf 

        Dim ideb As Integer
        Dim ifin As Integer
        Dim decal As Integer = 0
        Dim StrBuild As New System.Text.StringBuilder(BlocRtf)

        ideb = BlocRtf.IndexOf("\*\", PosDep)

        While (ideb > 0)
            ideb = BlocRtf.LastIndexOf("{", ideb)
            ifin = FinSequenceRtf(BlocRtf, ideb)
            StrBuild = StrBuild.Remove(ideb - decal, ifin - ideb + 1)
            decal = decal + (ifin - ideb + 1)

            ideb = BlocRtf.IndexOf("\*\", ifin)
        End While

        Return StrBuild.ToString
    End Function

    ''' <summary>
    ''' Removes the innermost group around each occurrence of the literal text "Grille du tableau",
    ''' searching again from PosDep after every removal.
    ''' </summary>
    Public Function RemoveGrilleTableauRtf(ByVal BlocRtf As String, ByVal PosDep As Integer) As String
        ' ''CHECKEE
        'enleve les grilles de tableau dans le bloc BlocRtf 
        Dim ideb As Integer
        Dim ifin As Integer

        ideb = BlocRtf.IndexOf("Grille du tableau", PosDep)

        While ideb > 0
            ideb = BlocRtf.LastIndexOf("{", ideb)
            ifin = FinSequenceRtf(BlocRtf, ideb)
            BlocRtf = BlocRtf.Remove(ideb, ifin - ideb + 1)
            ideb = BlocRtf.IndexOf("Grille du tableau", PosDep)
        End While

        Return BlocRtf
    End Function

#End Region


    ''' <summary>
    ''' Cuts each run from "\rtlch\fcs1 " through the end of the next "\ltrch\fcs0 " (12
    ''' characters), working backward. For example, "\rtlch\fcs1 \af0 \ltrch\fcs0 text" becomes
    ''' "text".
    ''' </summary>
    Public Function RemoveRtlchRtf(ByVal BlocRtf As String) As String
        'Motif nettement plus rapide et efficace que {\field{\*\fldinst(.*?)}
        '4/11/2011
        Dim ideb As Integer
        Dim ifin As Integer
        Dim StrBuild As System.Text.StringBuilder

        StrBuild = New System.Text.StringBuilder(BlocRtf)

        ideb = BlocRtf.LastIndexOf("\rtlch\fcs1 ")

        While ideb > 0
            ifin = BlocRtf.IndexOf("\ltrch\fcs0 ", ideb)
            StrBuild = StrBuild.Remove(ideb, ifin - ideb + 12)
            ideb = BlocRtf.LastIndexOf("\rtlch\fcs1 ", Math.Max(ideb - 1, 0))
        End While

        BlocRtf = StrBuild.ToString

        Return BlocRtf
    End Function

    ''' <summary>
    ''' Replaces each HYPERLINK field with its result content (+ 10), like RemoveAllHyperlinkRtf.
    ''' When the field's "}" is followed directly, or after a line break, by "\sectd", the removal
    ''' is extended through the character after "\sftnbj" if no "{" lies in that stretch.
    ''' </summary>
    Public Function RemoveAllHyperlinkRtfAvecSectd(ByVal BlocRtf As String) As String
        'Cette fonction supprime les hyperlinks mais conserve le }\sectd\  
        '11/09/2009 supprimer tous les liens hyperlink
        Dim ifin As Integer
        Dim ideb9 As Integer
        Dim ifin9 As Integer


        Dim aLib As String

        ideb9 = BlocRtf.LastIndexOf("HYPERLINK")

        While ideb9 > 0
            Dim ideb90 As Integer = BlocRtf.LastIndexOf("{\field", ideb9)
            ifin = FinSequenceRtf(BlocRtf, ideb90)

            ifin9 = BlocRtf.IndexOf("{\fldrslt", ideb9)

            Dim ifin90 As Integer = FinSequenceRtf(BlocRtf, ifin9)
            aLib = BlocRtf.Substring(ifin9 + 10, ifin90 - ifin9 - 10)

            'recherche de la séquence initiale 
            If BlocRtf.Substring(ifin, 7) = "}\sectd" OrElse BlocRtf.Substring(ifin, 9) = "}" & vbCrLf & "\sectd" Then
                ' + 7 is the length of "\sftnbj". The new end is the character right after it,
                ' such as the space in "\sftnbj ", and that character is removed too.
                Dim ipRoviseur As Integer = BlocRtf.IndexOf("\sftnbj", ifin) + 7
                If BlocRtf.Substring(ifin, ipRoviseur - ifin + 1).IndexOf("{") < 0 Then ifin = ipRoviseur
            End If

            Dim aStr As New System.Text.StringBuilder(BlocRtf)


            aStr = aStr.Remove(ideb90, ifin - ideb90 + 1)

            aStr = aStr.Insert(ideb90, aLib)

            BlocRtf = aStr.ToString


            ideb9 = BlocRtf.LastIndexOf("HYPERLINK", ideb90 - 1)
        End While

        Return BlocRtf

    End Function

    ''' <summary>
    ''' True when the text contains "ADDIN name-index-"; for example, name "M" and index "3" look
    ''' for "ADDIN M-3-". A match at index 0 counts as absent.
    ''' </summary>
    Public Function CheckClauseInRtf(ByVal BlocRtf As String, ByVal pNomMenu As String, ByVal pNumIdx As String) As Boolean

        If BlocRtf.IndexOf(String.Format("ADDIN {0}-{1}-", pNomMenu, pNumIdx)) > 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Removes each "[" through the first "]" after it, working backward, so inner pairs go first.
    ''' "[a[b]c]" becomes "[ac]" and then "". An unmatched "[" gives a negative length and Remove
    ''' throws.
    ''' </summary>
    Public Function RemoveAllCrochets(ByVal BlocRtf As String) As String
        Dim i1 As Integer

        i1 = BlocRtf.LastIndexOf("[")

        While i1 >= 0
            Dim i2 = BlocRtf.IndexOf("]", i1)
            BlocRtf = BlocRtf.Remove(i1, i2 - i1 + 1)
            i1 = BlocRtf.LastIndexOf("[", i1)
        End While

        Return BlocRtf

    End Function

    ''' <summary>
    ''' Removes every brace group with its content, innermost first: "a{b{c}d}e" becomes "a{bd}e"
    ''' and then "ae". An unmatched "{" makes Remove throw.
    ''' </summary>
    Public Function RemoveAllAccolades(ByVal BlocRtf As String) As String
        Dim i1 As Integer

        i1 = BlocRtf.LastIndexOf("{")

        While i1 >= 0
            Dim i2 = BlocRtf.IndexOf("}", i1)
            BlocRtf = BlocRtf.Remove(i1, i2 - i1 + 1)
            i1 = BlocRtf.LastIndexOf("{", i1)
        End While

        Return BlocRtf

    End Function

    ''' <summary>
    ''' Checks that the group opened at index 0 closes on the last character. Anything after the
    ''' final "}", or a first character that is not "{", shows the message.
    ''' </summary>
    Public Sub CtrlIntegreRtf(ByVal BlocRtf As String)
        Dim i As Integer
        Dim i2 As Integer

        i = FinSequenceRtf(BlocRtf, 0)
        If i <> BlocRtf.Length - 1 Then
            MsgBox("Problème intégrité.")
        End If
    End Sub


End Module
