' Builds PDF 1.4 files by hand from text marked up with "<$…$>" tags, writing the catalog,
' outlines, page tree, one page and content object pair per page, a ProcSet array, font objects,
' the xref table and the trailer through a code page 1252 writer. CreerPdfStyle keeps the style
' tags and runs each page through FiltreTxtStyle, InsertCrAt70Car, FiltreTableau and the recursive
' FormatPdfStyle, which emits font changes, justification, underlines and table cells. CreerPdf
' strips all tags and lays lines out with FormatPdf. Pages are split on "<$P$>" markers. A running
' offset is advanced as each object is built, and StrIndex formats it into xref entries, so
' objects must be built and written in matching order. ExportActePdf feeds a deed's text to
' CreerPdf and passes the file name on for sending.
Imports System.IO
Imports Common.Logging
Imports System.Text
Imports Authentic.Utile


''' <summary>
''' Holds module-level procedures only; its one field is the logger below, so the generators keep
''' all state in locals and ByRef arguments.
''' </summary>
Module ModPdf
    Private log As ILog = LogManager.GetLogger(GetType(ModPdf))

    ''' <summary>
    ''' Writes aPdfName from texte, which must hold at least one "&lt;$P$&gt;" page marker. The text
    ''' is split into pages, each page becomes content-stream operators through FormatPdfStyle, and
    ''' objects are written in number order while their xref entries are collected in amask.
    ''' </summary>
    Public Sub CreerPdfStyle(ByVal aPdfName As String, ByVal texte As String)
        Dim aTexteReq As String = texte
        ' FileMode.Create truncates an existing file, and FileShare.ReadWrite lets other handles
        ' open it while it is written. The Finally block closes the writer and the stream even
        ' when malformed text makes a call below throw.
        Dim f As New FileStream(aPdfName, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
        ' Code page 1252 is the encoding behind the /WinAnsiEncoding declared on the font objects,
        ' so accented Latin characters reach the glyphs the fonts expect.
        Dim w As New StreamWriter(f, Encoding.GetEncoding(1252))
        Try
        Dim aTexte As String = aTexteReq

        Dim aNumLin As Integer = 1
        Dim aNumPage As Integer = 1
        Dim nbLigneParPage As Integer = 58

        Dim aPosSeparator As Integer

        Dim aNbPage As Integer
        Dim aObject1 As String
        Dim aObject2 As String
        Dim aObjectPages As String
        Dim aObjectPageI As String
        Dim aObjectContentI As String
        Dim aTailleI As String
        Dim aObjectFont As String
        Dim aXRef As String
        Dim aTrailer As String
        ' Every object string ends its lines with a bare LF; only the WriteLine calls add the
        ' platform newline after each object.
        Dim aDernCR As String = ChrW(&HA)
        aNbPage = 0
        ' The number of "<$P$>" markers is the page count. Example: "<$P$>A<$P$>B" gives 2.
        aPosSeparator = aTexte.IndexOf("<$P$>")
        While aPosSeparator >= 0
            aNbPage += 1
            aPosSeparator = aTexte.IndexOf("<$P$>", aPosSeparator + 1)
        End While

        'object 1 : catalog object
        aObject1 = "%PDF-1.4" & aDernCR &
                        "1 0 obj" & aDernCR &
                        "   << /Type /Catalog" & aDernCR &
                        "      /Outlines 2 0 R" & aDernCR &
                        "      /Pages 3 0 R" & aDernCR &
                        "   >>" & aDernCR &
                        "endobj" & aDernCR & aDernCR
        ' Running offset for the xref table: after each object is built, its length less a fixed
        ' constant for that object kind is added, and StrIndex turns the total into a 10-digit
        ' entry.
        Dim aPosAbsolue As Integer = Len(aObject1) - 8
        Dim amask As String
        ' amask collects the xref entries from object 2 onward; object 1's entry, offset 9 just
        ' past the "%PDF-1.4" line and its LF, is written literally with the xref header.
        amask = StrIndex(aPosAbsolue) & " 00000 n" & aDernCR

        'object 2 : outline object
        aObject2 = "2 0 obj" & aDernCR &
                        "   << /Type Outlines" & aDernCR &
                        "      /count 0" & aDernCR &
                        "   >>" & aDernCR &
                        "endobj" & aDernCR & aDernCR
        aPosAbsolue = aPosAbsolue + Len(aObject2) - 6
        amask = amask & aDernCR & StrIndex(aPosAbsolue) & " 00000 n" & aDernCR

        'object 3 pages : Pages object
        Dim k As Integer = 4
        ' Kids lists page objects 4, 6, 8 and so on, one per page. Since 4 is already in the seed
        ' string, the loop appends only from k = 6. With 3 pages the result is "[4 0 R 6 0 R 8 0 R
        ' ]".
        Dim aListeKid As String = "[4 0 R "
        For k = 4 To aNbPage * 2 + 2 Step 2
            If k > 4 Then aListeKid = aListeKid & CStr(k) & " 0 R "
        Next
        aListeKid = aListeKid & "]"
        aObjectPages = "3 0 obj" & aDernCR &
                        "   << /Type /Pages" & aDernCR &
                                "      /Kids " & aListeKid & aDernCR &
                                "      /Count " & CStr(aNbPage) & aDernCR &
                        "   >>" & aDernCR &
                        "endobj" & aDernCR & aDernCR
        aPosAbsolue = aPosAbsolue + Len(aObjectPages) - 7
        amask = amask & aDernCR & StrIndex(aPosAbsolue) & " 00000 n" & aDernCR

        ' Catalog, outlines and page tree go out first, in the same order their entries were added
        ' to amask.
        w.WriteLine(aObject1)
        w.WriteLine(aObject2)
        w.WriteLine(aObjectPages)

        'object N+1 et N+2 : font and content de la première page
        Dim aTexteI As String

        ' Only the first marker is removed, so the text on both sides of it forms page 1 and the
        ' remaining markers split the rest. Example: "<$P$>A<$P$>B" becomes "A<$P$>B", which gives
        ' pages "A" and "B". Without any marker, IndexOf returns -1 and Remove throws.
        aTexteReq = aTexteReq.Remove(aTexteReq.IndexOf("<$P$>"), 5)
        ' With exactly one page this result is replaced in the loop below, which formats the
        ' whole text as the last page.
        If aNbPage = 1 Then
            aTexteI = FormatPdf(aTexteReq, -20)
        End If

        Dim p As Integer = 4
        Dim p2 As Integer = 5
        Dim nNumProcSeI, nNumFontsI As Integer
        Dim tabFonts() As String = New String() {}
        Dim iDeb, iFin
        Dim aFontI As String
        ' Gathers the distinct font names of "<$K…$>" tags, upper-cased, into tabFonts. Each "<$K"
        ' must be followed by "$>", or the Substring length turns negative and throws. Example:
        ' "<$Karial$>…<$KArial$>" yields one entry, "ARIAL".
        iDeb = aTexteReq.IndexOf("<$K")
        While iDeb >= 0
            iFin = aTexteReq.IndexOf("$>", iDeb)
            aFontI = aTexteReq.Substring(iDeb + 3, iFin - iDeb - 3).ToUpper()
            ' Array.IndexOf keeps duplicates out, and ReDim Preserve grows the array by one slot
            ' for each new name.
            If Array.IndexOf(Of String)(tabFonts, aFontI) < 0 Then
                ReDim Preserve tabFonts(tabFonts.Length)
                tabFonts(tabFonts.Length - 1) = aFontI
            End If
            iDeb = aTexteReq.IndexOf("<$K", iFin)
        End While
        ' Replace works left to right without overlap, so a run of 20 x characters becomes 8 and a
        ' run of 25 becomes 13.
        aTexteReq = aTexteReq.Replace("xxxxxxxxxx", "xxxx")

        Dim nPosIFont As Integer = 0
        Dim itab As Integer

        ' Size in points used for width estimates and line spacing. It is passed ByRef, so a
        ' "<$S…$>" change made on one page carries into the next. nPosIFont, the bold and italic
        ' bit pair that selects /F1 to /F4, carries over the same way.
        Dim aTaillePolicePdf As Integer = 11

        ' One pass per page. VB re-runs a Dim initialiser inside a loop, so bsX, bsY, aStrSoul and
        ' aDecalTxtFond (the justification kind) start fresh on each page.
        For itab = 1 To aNbPage

            Dim bsX As Integer = 0
            Dim bsY As Integer = 0
            Dim aStrSoul As String = ""
            Dim aDecalTxtFond As Integer = 0

            If aNbPage >= 1 Then
                aPosSeparator = aTexteReq.IndexOf("<$P$>")
                If itab <> aNbPage Then
                    ' Pages before the last end at the next marker; the last page takes whatever
                    ' text remains.
                    aTexte = aTexteReq.Substring(0, aPosSeparator)
                    ' Order matters. Tags other than style tags are stripped first, then lines are
                    ' broken near 80 characters. FiltreTableau then rejoins each table row,
                    ' undoing any break the wrapping put inside a row, so FormatPdfStyle sees one
                    ' row per line.
                    aTexte = FiltreTxtStyle(aTexte)
                    aTexte = InsertCrAt70Car(aTexte)
                    aTexte = FiltreTableau(aTexte)
                    ' Text starts at x 50, y 700. The header opens the text object with BT and
                    ' selects /F1 at 10 points; ET is appended when the content object is built.
                    aTexteI = FormatPdfStyle(nPosIFont, 0, aStrSoul, 50, 700, bsX, bsY, aTaillePolicePdf, "   BT" & vbCrLf & "     /F1 10 Tf" & vbCrLf, aTexte, aDecalTxtFond)
                    ' Skipping the 5-character marker lets the next pass find the following one.
                    aTexteReq = aTexteReq.Substring(aPosSeparator + 5)
                Else
                    aTexteReq = FiltreTxtStyle(aTexteReq)
                    aTexteReq = InsertCrAt70Car(aTexteReq)
                    aTexteReq = FiltreTableau(aTexteReq)
                    aTexteI = FormatPdfStyle(nPosIFont, 0, aStrSoul, 50, 700, bsX, bsY, aTaillePolicePdf, "   BT" & vbCrLf & "     /F1 10 Tf" & vbCrLf, aTexteReq, aDecalTxtFond)
                End If
            End If

            ' These are the object numbers after the page pairs. With N pages the pairs take 4 to
            ' 2N+3, the ProcSet is 2N+4 and the four fonts are 2N+5 to 2N+8. For N = 2: pages 4
            ' and 6, contents 5 and 7, ProcSet 8, fonts 9 to 12.
            nNumProcSeI = 4 + aNbPage * 2
            nNumFontsI = 5 + aNbPage * 2

            ' Each page points to its own content object p2 and to the shared ProcSet and fonts.
            ' /F1 to /F4 are regular, bold, italic and bold italic, matching the font number
            ' FormatPdfStyle emits as its bit value plus 1.
            aObjectPageI = CStr(p) & " 0 obj" & aDernCR &
                        "   << /Type /Page" & aDernCR &
                        "      /Parent 3 0 R" & aDernCR &
                        "      /Contents " & CStr(p2) & " 0 R" & aDernCR &
                        "      /Resources << /ProcSet " & CStr(nNumProcSeI) & " 0 R" & aDernCR &
                        "                    /Font << /F1 " & CStr(nNumFontsI) & " 0 R /F2 " & CStr(nNumFontsI + 1) & " 0 R /F3 " & CStr(nNumFontsI + 2) & " 0 R /F4 " & CStr(nNumFontsI + 3) & " 0 R >>" & aDernCR &
                        "                 >>" & aDernCR &
                        "   >>" & aDernCR &
                        "endobj" & aDernCR & aDernCR
            aPosAbsolue = aPosAbsolue + Len(aObjectPageI) - 11
            amask = amask & aDernCR & StrIndex(aPosAbsolue) & " 00000 n" & aDernCR

            'Length = byte count of the stream data
            aObjectContentI = CStr(p2) & " 0 obj" & aDernCR &
                       "   << /Length " & CStr(Len(aStrSoul & "     " & aTexteI & aDernCR & "   ET")) & " >>" & aDernCR &
                       "stream" & aDernCR &
                       aStrSoul &
                       "     " & aTexteI & aDernCR &
                       "   ET" & aDernCR &
                       "endstream" & aDernCR &
                       "endobj" & aDernCR & aDernCR
            aPosAbsolue = aPosAbsolue + Len(aObjectContentI) - 11
            amask = amask & aDernCR & StrIndex(aPosAbsolue) & " 00000 n" & aDernCR

            ' Page then content, in the order their entries were appended to amask.
            w.WriteLine(aObjectPageI)
            w.WriteLine(aObjectContentI)

            ' The next page takes the next pair of object numbers.
            p = p + 2
            p2 = p2 + 2
        Next
        ' nNumProcSeI still holds the value set in the last loop pass.
        aTailleI = CStr(nNumProcSeI) & " 0 obj" & aDernCR &
                    "   [/PDF /Text]" & aDernCR &
                    "endobj" & aDernCR & aDernCR
        aPosAbsolue = aPosAbsolue + Len(aTailleI) - 4
        amask = amask & aDernCR & StrIndex(aPosAbsolue) & " 00000 n" & aDernCR

        Dim aTypeFont As String = "Arial"
        nNumFontsI = nNumFontsI

        ' Four TrueType Arial font objects follow: regular, bold, italic and bold italic. Each is
        ' numbered one above the previous, so they fill 2N+5 to 2N+8 as the page resources expect.
        aObjectFont = CStr(nNumFontsI) & " 0 obj" & aDernCR &
                    "   << /Type /Font" & aDernCR &
                    "      /Subtype /TrueType" & aDernCR &
                    "      /Name /F1" & aDernCR &
                    "      /BaseFont /" & aTypeFont & aDernCR &
                    "      /Encoding /WinAnsiEncoding" & aDernCR &
                    "   >>" & aDernCR &
                    "endobj" & aDernCR & aDernCR
        ' The ProcSet is written before the fonts because its object number is lower.
        w.WriteLine(aTailleI)
        w.WriteLine(aObjectFont)

        aPosAbsolue = aPosAbsolue + Len(aObjectFont) - 9
        amask = amask & aDernCR & StrIndex(aPosAbsolue) & " 00000 n" & aDernCR
        nNumFontsI += 1
        aObjectFont = CStr(nNumFontsI) & " 0 obj" & aDernCR &
                    "   << /Type /Font" & aDernCR &
                    "      /Subtype /TrueType" & aDernCR &
                    "      /Name /F2" & aDernCR &
                    "      /BaseFont /" & aTypeFont & ",Bold" & aDernCR &
                    "      /Encoding /WinAnsiEncoding" & aDernCR &
                    "   >>" & aDernCR &
                    "endobj" & aDernCR & aDernCR
        w.WriteLine(aObjectFont)

        aPosAbsolue = aPosAbsolue + Len(aObjectFont) - 9
        amask = amask & aDernCR & StrIndex(aPosAbsolue) & " 00000 n" & aDernCR
        nNumFontsI += 1
        aObjectFont = CStr(nNumFontsI) & " 0 obj" & aDernCR &
                    "   << /Type /Font" & aDernCR &
                    "      /Subtype /TrueType" & aDernCR &
                    "      /Name /F3" & aDernCR &
                    "      /BaseFont /" & aTypeFont & ",Italic" & aDernCR &
                    "      /Encoding /WinAnsiEncoding" & aDernCR &
                    "   >>" & aDernCR &
                    "endobj" & aDernCR & aDernCR
        w.WriteLine(aObjectFont)

        aPosAbsolue = aPosAbsolue + Len(aObjectFont) - 9
        amask = amask & aDernCR & StrIndex(aPosAbsolue) & " 00000 n" & aDernCR
        nNumFontsI += 1
        aObjectFont = CStr(nNumFontsI) & " 0 obj" & aDernCR &
                    "   << /Type /Font" & aDernCR &
                    "      /Subtype /TrueType" & aDernCR &
                    "      /Name /F4" & aDernCR &
                    "      /BaseFont /" & aTypeFont & ",BoldItalic" & aDernCR &
                    "      /Encoding /WinAnsiEncoding" & aDernCR &
                    "   >>" & aDernCR &
                    "endobj" & aDernCR & aDernCR

        w.WriteLine(aObjectFont)

        '================================= ECRITURE EN FIN DE FICHIER PDF ===================================
        Dim nbXRef As Integer = 9 + aNbPage * 2
        ' The subsection starts at object 0 with nbXRef entries, covering objects 0 to 2N+8, hence
        ' 9 + 2N. The first entry is the head of the free list, with generation 65535.
        aXRef = "xref" & aDernCR &
                    "0 " & CStr(nbXRef) & aDernCR &
                    "0000000000 65535 f" & aDernCR &
                    "0000000009 00000 n" & aDernCR &
                    amask & aDernCR

        ' startxref comes from the running offset after the last font object is added.
        aPosAbsolue = aPosAbsolue + Len(aObjectFont) - 9
        ' /Size equals the xref entry count, and /Root names the catalog, object 1.
        aTrailer = "trailer" & aDernCR &
                    "   << /Size " & CStr(9 + aNbPage * 2) & aDernCR &
                    "      /Root 1 0 R" & aDernCR &
                    "   >>" & aDernCR &
                    "startxref" & aDernCR &
                    CStr(aPosAbsolue) & aDernCR &
                    "%%EOF"
        ' Xref and trailer come last, after every object.
        w.WriteLine(aXRef)
        w.WriteLine(aTrailer)

        Finally
            ' Closing the writer flushes its buffered text before the stream itself is closed.
            w.Close()
            f.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Plain-text variant with the same object layout and xref bookkeeping as CreerPdfStyle. Every
    ''' tag except the page markers is stripped, FormatPdf lays the lines out, and only three fonts
    ''' are declared, so the object count is 8 + 2N.
    ''' </summary>
    Public Sub CreerPdf(ByVal aPdfName As String, ByVal texte As String)
        Dim aTexteReq As String = texte
        Dim f As New FileStream(aPdfName, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
        Dim w As New StreamWriter(f, Encoding.GetEncoding(1252))
        Try
        Dim aTexte As String = aTexteReq

        Dim aNumLin As Integer = 1
        Dim aNumPage As Integer = 1
        Dim nbLigneParPage As Integer = 58

        Dim aPosSeparator As Integer

        Dim aNbPage As Integer
        Dim aObject1 As String
        Dim aObject2 As String
        Dim aObjectPages As String
        Dim aObjectPageI As String
        Dim aObjectContentI As String
        Dim aTailleI As String
        Dim aObjectFont As String
        Dim aXRef As String
        Dim aTrailer As String
        Dim aDernCR As String = ChrW(&HA)
        aNbPage = 0
        aPosSeparator = aTexte.IndexOf("<$P$>")
        While aPosSeparator >= 0
            aNbPage += 1
            aPosSeparator = aTexte.IndexOf("<$P$>", aPosSeparator + 1)
        End While

        'object 1 : catalog object
        aObject1 = "%PDF-1.4" & aDernCR &
                        "1 0 obj" & aDernCR &
                        "   << /Type /Catalog" & aDernCR &
                        "      /Outlines 2 0 R" & aDernCR &
                        "      /Pages 3 0 R" & aDernCR &
                        "   >>" & aDernCR &
                        "endobj" & aDernCR & aDernCR
        Dim aPosAbsolue As Integer = Len(aObject1) - 8
        Dim amask As String
        amask = StrIndex(aPosAbsolue) & " 00000 n" & aDernCR

        'object 2 : outline object
        aObject2 = "2 0 obj" & aDernCR &
                        "   << /Type Outlines" & aDernCR &
                        "      /count 0" & aDernCR &
                        "   >>" & aDernCR &
                        "endobj" & aDernCR & aDernCR
        aPosAbsolue = aPosAbsolue + Len(aObject2) - 6
        amask = amask & aDernCR & StrIndex(aPosAbsolue) & " 00000 n" & aDernCR

        'object 3 pages : Pages object
        Dim k As Integer = 4
        Dim aListeKid As String = "[4 0 R "
        For k = 4 To aNbPage * 2 + 2 Step 2
            If k > 4 Then aListeKid = aListeKid & CStr(k) & " 0 R "
        Next
        aListeKid = aListeKid & "]"
        aObjectPages = "3 0 obj" & aDernCR &
                        "   << /Type /Pages" & aDernCR &
                                "      /Kids " & aListeKid & aDernCR &
                                "      /Count " & CStr(aNbPage) & aDernCR &
                        "   >>" & aDernCR &
                        "endobj" & aDernCR & aDernCR
        aPosAbsolue = aPosAbsolue + Len(aObjectPages) - 7
        amask = amask & aDernCR & StrIndex(aPosAbsolue) & " 00000 n" & aDernCR

        w.WriteLine(aObject1)
        w.WriteLine(aObject2)
        w.WriteLine(aObjectPages)

        'object N+1 et N+2 : font and content de la première page
        Dim aTexteI As String

        ' As in CreerPdfStyle, removing the first marker joins the text around it into page 1.
        ' Text without any "<$P$>" makes Remove throw.
        aTexteReq = aTexteReq.Remove(aTexteReq.IndexOf("<$P$>"), 5)
        ' With a single page, the loop below replaces this value.
        If aNbPage = 1 Then
            aTexteI = FormatPdf(aTexteReq, -20)
        End If

        Dim p As Integer = 4
        Dim p2 As Integer = 5
        Dim nNumProcSeI, nNumFontsI As Integer
        Dim itab As Integer
        For itab = 1 To aNbPage
            If aNbPage >= 1 Then
                aPosSeparator = aTexteReq.IndexOf("<$P$>")
                If itab <> aNbPage Then
                    aTexte = aTexteReq.Substring(0, aPosSeparator)
                    ' Tags are removed before the 80-character breaking. FormatPdf gets a fresh
                    ' -12 counter for each page because a literal is passed to its ByRef
                    ' parameter.
                    aTexte = FiltreTxt(aTexte)
                    aTexte = InsertCrAt70Car(aTexte)
                    aTexteI = FormatPdf(aTexte, -12)
                    aTexteReq = aTexteReq.Substring(aPosSeparator + 5)
                Else
                    aTexteReq = FiltreTxt(aTexteReq)
                    aTexteReq = InsertCrAt70Car(aTexteReq)
                    aTexteI = FormatPdf(aTexteReq, -12)
                End If
            End If

            nNumProcSeI = 4 + aNbPage * 2
            nNumFontsI = 5 + aNbPage * 2

            ' Only /F1 to /F3 are listed, since this variant declares three fonts.
            aObjectPageI = CStr(p) & " 0 obj" & aDernCR &
                        "   << /Type /Page" & aDernCR &
                        "      /Parent 3 0 R" & aDernCR &
                        "      /Contents " & CStr(p2) & " 0 R" & aDernCR &
                        "      /Resources << /ProcSet " & CStr(nNumProcSeI) & " 0 R" & aDernCR &
                        "                    /Font << /F1 " & CStr(nNumFontsI) & " 0 R /F2 " & CStr(nNumFontsI + 1) & " 0 R /F3 " & CStr(nNumFontsI + 2) & " 0 R >>" & aDernCR &
                        "                 >>" & aDernCR &
                        "   >>" & aDernCR &
                        "endobj" & aDernCR & aDernCR
            aPosAbsolue = aPosAbsolue + Len(aObjectPageI) - 11
            amask = amask & aDernCR & StrIndex(aPosAbsolue) & " 00000 n" & aDernCR

            'Length = byte count of the stream data
            Dim aTaille As String = "12"
            ' The stream selects /F1 at 12 points and sets the text origin to 50, 700 before
            ' FormatPdf's operators. /Length counts exactly the text between stream and endstream.
            aObjectContentI = CStr(p2) & " 0 obj" & aDernCR &
                       "   << /Length " & CStr(Len("   BT" & aDernCR & "     /F1 " & aTaille & " Tf" & aDernCR & "     50 700 Td" & aDernCR & "     " & aTexteI & aDernCR & "   ET")) & " >>" & aDernCR &
                       "stream" & aDernCR &
                       "   BT" & aDernCR &
                       "     /F1 " & aTaille & " Tf" & aDernCR &
                       "     50 700 Td" & aDernCR &
                       "     " & aTexteI & aDernCR &
                       "   ET" & aDernCR &
                       "endstream" & aDernCR &
                       "endobj" & aDernCR & aDernCR
            aPosAbsolue = aPosAbsolue + Len(aObjectContentI) - 11
            amask = amask & aDernCR & StrIndex(aPosAbsolue) & " 00000 n" & aDernCR

            w.WriteLine(aObjectPageI)
            w.WriteLine(aObjectContentI)

            p = p + 2
            p2 = p2 + 2
        Next
        aTailleI = CStr(nNumProcSeI) & " 0 obj" & aDernCR &
                    "   [/PDF /Text]" & aDernCR &
                    "endobj" & aDernCR & aDernCR
        aPosAbsolue = aPosAbsolue + Len(aTailleI) - 4
        amask = amask & aDernCR & StrIndex(aPosAbsolue) & " 00000 n" & aDernCR

        ' F1 is a TrueType TimesNewRoman. F2 and F3 use the standard Type1 Times-Bold and
        ' Times-Italic, so no bold-italic font exists here.
        Dim aTypeFont As String = "TimesNewRoman"
        nNumFontsI = nNumFontsI

        aObjectFont = CStr(nNumFontsI) & " 0 obj" & aDernCR &
                    "   << /Type /Font" & aDernCR &
                    "      /Subtype /TrueType" & aDernCR &
                    "      /Name /F1" & aDernCR &
                    "      /BaseFont /" & aTypeFont & aDernCR &
                    "      /Encoding /WinAnsiEncoding" & aDernCR &
                    "   >>" & aDernCR &
                    "endobj" & aDernCR & aDernCR
        w.WriteLine(aTailleI)
        w.WriteLine(aObjectFont)

        aPosAbsolue = aPosAbsolue + Len(aObjectFont) - 9
        amask = amask & aDernCR & StrIndex(aPosAbsolue) & " 00000 n" & aDernCR
        nNumFontsI += 1
        aObjectFont = CStr(nNumFontsI) & " 0 obj" & aDernCR &
                    "   << /Type /Font" & aDernCR &
                    "      /Subtype /Type1" & aDernCR &
                    "      /Name /F2" & aDernCR &
                    "      /BaseFont /Times-Bold" & aDernCR &
                    "      /Encoding /WinAnsiEncoding" & aDernCR &
                    "   >>" & aDernCR &
                    "endobj" & aDernCR & aDernCR
        w.WriteLine(aObjectFont)

        aPosAbsolue = aPosAbsolue + Len(aObjectFont) - 9
        amask = amask & aDernCR & StrIndex(aPosAbsolue) & " 00000 n" & aDernCR
        nNumFontsI += 1
        aObjectFont = CStr(nNumFontsI) & " 0 obj" & aDernCR &
                    "   << /Type /Font" & aDernCR &
                    "      /Subtype /Type1" & aDernCR &
                    "      /Name /F3" & aDernCR &
                    "      /BaseFont /Times-Italic" & aDernCR &
                    "      /Encoding /WinAnsiEncoding" & aDernCR &
                    "   >>" & aDernCR &
                    "endobj" & aDernCR & aDernCR
        w.WriteLine(aObjectFont)

        '================================= ECRITURE EN FIN DE FICHIER PDF ===================================
        Dim nbXRef As Integer = 8 + aNbPage * 2
        ' There are 8 + 2N entries, for objects 0 to 2N+7, with three fonts after the ProcSet.
        aXRef = "xref" & aDernCR &
                    "0 " & CStr(nbXRef) & aDernCR &
                    "0000000000 65535 f" & aDernCR &
                    "0000000009 00000 n" & aDernCR &
                    amask & aDernCR

        aPosAbsolue = aPosAbsolue + Len(aObjectFont) - 9
        aTrailer = "trailer" & aDernCR &
                    "   << /Size " & CStr(8 + aNbPage * 2) & aDernCR &
                    "      /Root 1 0 R" & aDernCR &
                    "   >>" & aDernCR &
                    "startxref" & aDernCR &
                    CStr(aPosAbsolue) & aDernCR &
                    "%%EOF"
        w.WriteLine(aXRef)
        w.WriteLine(aTrailer)

        Finally
            w.Close()
            f.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Breaks lines longer than 80 characters by inserting CR LF before a space. Lines are handled
    ''' from the last LF backward, so text inserted after a position does not move the earlier LFs
    ''' still to be visited. The first line, which has no LF before it, gets its own pass after the
    ''' loop.
    ''' </summary>
    Public Function InsertCrAt70Car(ByVal aBlocTxt As String) As String
        Dim icr, d As Integer
        Dim lngLigne As Integer = 80
        ' icr is the LF just before the current line and d is that line's last index, so d - icr
        ' is the line's length.
        icr = aBlocTxt.LastIndexOf(ChrW(&HA))
        d = aBlocTxt.Length - 1
        While icr > 0
            ' Break points are tried at icr+80, icr+160 and so on. At each one, CR LF goes before
            ' the last space at or before that point, and the space begins the new line. When no
            ' space is found, the probe still moves on.
            If d - icr > lngLigne Then
                Dim ispace As Integer = icr + lngLigne
                While ispace < d
                    Dim iEspace As Integer = aBlocTxt.LastIndexOf(" ", ispace)
                    If iEspace >= 0 Then aBlocTxt = aBlocTxt.Insert(iEspace, ChrW(&HD) & ChrW(&HA))
                    ispace = ispace + lngLigne + 1
                End While
            End If
            d = icr
            ' Moving d back to this LF makes it the end of the next line examined.
            icr = aBlocTxt.LastIndexOf(ChrW(&HA), d - 1)
        End While
        ' The first line is broken the same way, except that a probe finding no space stops the
        ' breaking. Example: a 100-character first line whose last space before index 80 is at 75
        ' gets CR LF at 75. The next probe, 161, is past d, so only one break is made.
        If d > lngLigne Then
            Dim ispace As Integer = lngLigne
            While ispace < d
                Dim iEspace As Integer = aBlocTxt.LastIndexOf(" ", ispace)
                If iEspace >= 0 Then
                    aBlocTxt = aBlocTxt.Insert(iEspace, ChrW(&HD) & ChrW(&HA))
                    ispace = ispace + lngLigne + 1
                Else
                    ispace = d
                End If
            End While
        End If
        Return aBlocTxt
    End Function

    Public Function FiltreTxtStyle(ByVal aBlocTxt As String) As String
        aBlocTxt = aBlocTxt.Replace("<$F", "$<F")
        aBlocTxt = aBlocTxt.Replace("<$S", "$<S")

        aBlocTxt = aBlocTxt.Replace("<$L$>", "$<L>$")
        aBlocTxt = aBlocTxt.Replace("<$R$>", "$<R>$")
        aBlocTxt = aBlocTxt.Replace("<$C$>", "$<C>$")
        aBlocTxt = aBlocTxt.Replace("<$U$>", "$<U>$")
        aBlocTxt = aBlocTxt.Replace("<$T$>", "$<T>$")
        aBlocTxt = aBlocTxt.Replace("<$B$>", "$<B>$")
        aBlocTxt = aBlocTxt.Replace("<$A$>", "$<A>$")
        aBlocTxt = aBlocTxt.Replace("<$H$>", "$<H>$")
        aBlocTxt = aBlocTxt.Replace("<$I$>", "$<I>$")

        ' Scanning from the end cuts each tag from "<$" to the first "$>" after it. Example:
        ' "a<$X$>b<$B$>" becomes "ab<$B$>". An opener with no "$>" after it loses only its two
        ' opening characters, or only "<" at index 0.
        Dim aDeb = aBlocTxt.LastIndexOf("<$")
        While aDeb >= 0
            Dim aFin = aBlocTxt.IndexOf("$>", aDeb)
            If aFin + 2 - aDeb > 0 Then
                aBlocTxt = aBlocTxt.Remove(aDeb, aFin + 2 - aDeb)
            Else
                aBlocTxt = aBlocTxt.Remove(aDeb, 2)
            End If
            aDeb = aBlocTxt.LastIndexOf("<$", aDeb)
        End While

        aBlocTxt = aBlocTxt.Replace("$<F", "<$F")
        aBlocTxt = aBlocTxt.Replace("$<S", "<$S")

        aBlocTxt = aBlocTxt.Replace("$<L>$", "<$L$>")
        aBlocTxt = aBlocTxt.Replace("$<R>$", "<$R$>")
        aBlocTxt = aBlocTxt.Replace("$<C>$", "<$C$>")
        aBlocTxt = aBlocTxt.Replace("$<U>$", "<$U$>")
        aBlocTxt = aBlocTxt.Replace("$<T>$", "<$T$>")
        aBlocTxt = aBlocTxt.Replace("$<B>$", "<$B$>")
        aBlocTxt = aBlocTxt.Replace("$<A>$", "<$A$>")
        aBlocTxt = aBlocTxt.Replace("$<H>$", "<$H$>")
        aBlocTxt = aBlocTxt.Replace("$<I>$", "<$I$>")

        Return aBlocTxt
    End Function

    ''' <summary>
    ''' Strips every "&lt;$…$&gt;" tag, page markers included. Each opener found from the end is
    ''' paired with the last "$&gt;" in the whole text, which is its own closer while tags are
    ''' balanced and not nested. Example: "a&lt;$X$&gt;b&lt;$Y$&gt;c" loses "&lt;$Y$&gt;", then
    ''' "&lt;$X$&gt;", leaving "abc".
    ''' </summary>
    Public Function FiltreTxt(ByVal aBlocTxt As String) As String
        Dim aDeb = aBlocTxt.LastIndexOf("<$")
        While aDeb >= 0
            Dim aFin = aBlocTxt.LastIndexOf("$>")
            If aFin + 2 - aDeb > 0 Then
                aBlocTxt = aBlocTxt.Remove(aDeb, aFin + 2 - aDeb)
            Else
                aBlocTxt = aBlocTxt.Remove(aDeb, 2)
            End If
            aDeb = aBlocTxt.LastIndexOf("<$", aDeb)
        End While
        Return aBlocTxt
    End Function

    ''' <summary>
    ''' Makes each table row a single line. From every "&lt;$FDEBTAB" up to the next "&lt;$FTAB",
    ''' all CR LF pairs are removed and one CR LF is put back just before "&lt;$FTAB". Example:
    ''' "&lt;$FDEBTAB…$&gt;a CR LF b&lt;$FTAB$&gt;" becomes "&lt;$FDEBTAB…$&gt;ab CR LF
    ''' &lt;$FTAB$&gt;". A "&lt;$FDEBTAB" with no "&lt;$FTAB" after it makes Substring throw.
    ''' </summary>
    Public Function FiltreTableau(ByVal aBlocTxt As String) As String
        Dim aP1 As Integer
        aP1 = aBlocTxt.IndexOf("<$FDEBTAB")
        While aP1 >= 0
            Dim aSepCrTab As Integer = aBlocTxt.IndexOf("<$FTAB", aP1)
            Dim atxtI As String = aBlocTxt.Substring(aP1, aSepCrTab - aP1)
            atxtI = atxtI.Replace(ChrW(&HD) & ChrW(&HA), "")
            atxtI = atxtI & ChrW(&HD) & ChrW(&HA)
            aBlocTxt = aBlocTxt.Substring(0, aP1) & atxtI & aBlocTxt.Substring(aSepCrTab)
            ' The rebuilt row still starts at aP1, so the search from aP1 + 1 finds the next row.
            aP1 = aBlocTxt.IndexOf("<$FDEBTAB", aP1 + 1)
        End While
        Return aBlocTxt
    End Function


    ''' <summary>
    ''' Classifies characters by code. Anything above "Z" (90) counts as lowercase, and everything
    ''' else, including digits, spaces and most punctuation, counts as uppercase. Example: "Ab 1"
    ''' gives aNbMin 1 and aNbMaj 3. The counts feed FormatPdfStyle's width estimates.
    ''' </summary>
    Public Sub CompteMinMaj(ByVal aBlocTxt As String, ByRef aNbMin As Integer, ByRef aNbMaj As Integer)
        Dim i As Integer
        aNbMin = 0
        aNbMaj = 0
        For i = 0 To aBlocTxt.Length - 1
            If Asc(aBlocTxt(i)) > Asc("Z") Then
                aNbMin += 1
            Else
                aNbMaj += 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each call renders the first line (up to LF) and appends a recursive call on the rest. ByRef
    ''' state survives from line to line: aNumFont (1 bold, 2 italic, font /F(aNumFont+1)), aTaille,
    ''' aTypeJust, the absolute position aBsX/aBsY, and aStrSoul, which gathers drawing operators.
    ''' Td moves relative to the previous line start, so each call hands the next offsets that undo
    ''' this line's justification and inserted shifts.
    ''' </summary>
    Public Function FormatPdfStyle(ByRef aNumFont As Integer, ByVal aDecalX As Integer, ByRef aStrSoul As String, ByVal aTx As Integer, ByVal aTy As Integer, ByRef aBsX As Integer, ByRef aBsY As Integer, ByRef aTaille As Integer, ByVal aEntete As String, ByVal ligne As String, ByRef aTypeJust As Integer) As String
        If ligne <> "" Then
            Dim pos As Integer = InStr(ligne, vbLf)
            If pos > 0 Then
                Dim aTxtI As String
                ' Lines are expected to end in CR LF, and pos - 2 leaves out both characters.
                ' aTxtIJust keeps the unescaped text for the width estimates.
                aTxtI = Mid(ligne, 1, pos - 2)
                Dim aTxtIJust As String = aTxtI
                ' Backslash is escaped first so the backslashes added before parentheses are not
                ' doubled. PDF literal strings need all three characters escaped.
                aTxtI = aTxtI.Replace("\", "\\").Replace("(", "\(").Replace(")", "\)")

                Dim aDecalJust As Integer = 0
                Dim aLargTot As Integer = 0
                Dim aBegLastEt As Integer = 0
                If aTxtI.IndexOf("<$") >= 0 Then
                    Dim aBegInBal As Integer = aTxtI.IndexOf("<$")
                    ' Walks the line's tags left to right, replacing each handled tag with a
                    ' split. ") Tj" ends the current string, "/Fn size Tf" selects the font, "w 0
                    ' Td" moves right by the estimated width of the text since the last split, and
                    ' "(" reopens the string. aLargTot sums those moves.
                    While aBegInBal >= 0
                        Dim astyleInBal As String = aTxtI.Substring(aBegInBal + 2, 1)
                        Dim aEndInBal As Integer = aTxtI.IndexOf("$>", aBegInBal)
                        Dim aLgBal As Integer = 1
                        If astyleInBal = "S" Then
                            aEndInBal = aTxtI.IndexOf("$>", aBegInBal)
                            ' In a size tag "<$Sn$>", n is parsed with CInt, so a non-numeric
                            ' value throws. The split is made only if the size changes and no
                            ' table start precedes the tag on the line; otherwise the tag is just
                            ' removed.
                            Dim aTaillePolice As Integer = CInt(aTxtI.Substring(aBegInBal + 3, aEndInBal - aBegInBal - 3))
                            aTxtI = aTxtI.Remove(aBegInBal, aEndInBal + 2 - aBegInBal)
                            aLgBal = 0
                            If aTaillePolice <> aTaille And aTxtI.Substring(0, aBegInBal).IndexOf("<$FDEBTAB") < 0 Then

                                Dim aNbMin, aNbMaj, aLargTamp As Integer
                                CompteMinMaj(aTxtI.Substring(aBegLastEt, aBegInBal - aBegLastEt), aNbMin, aNbMaj)
                                ' Every character is estimated at half the font size. Example: 5
                                ' lowercase and 3 uppercase at size 11 give 55\2 + 33\2 = 27 + 16
                                ' = 43.
                                aLargTamp = aNbMin * aTaille \ 2 + aNbMaj * aTaille \ 2
                                aLargTot += aLargTamp

                                Dim aBalI As String = ") Tj " & ChrW(&HD) & ChrW(&HA) & "/F" & CStr(aNumFont + 1) & " " & CStr(aTaillePolice) & " Tf" &
                                                ChrW(&HD) & ChrW(&HA) & CStr(aLargTamp) & " 0 Td ("
                                ' The next width measurement starts just past the inserted split.
                                aBegLastEt = aBegInBal + aBalI.Length
                                aTxtI = aTxtI.Insert(aBegInBal, aBalI)
                                aTaille = aTaillePolice
                            End If
                        ElseIf astyleInBal = "B" Then
                            aTxtI = aTxtI.Remove(aBegInBal, 5)
                            aLgBal = 0
                            Dim aNbMin, aNbMaj, aLargTamp As Integer
                            CompteMinMaj(aTxtI.Substring(aBegLastEt, aBegInBal - aBegLastEt), aNbMin, aNbMaj)
                            aLargTamp = aNbMin * aTaille \ 2 + aNbMaj * aTaille \ 2
                            aLargTot += aLargTamp

                            ' Example: aNumFont 2 (italic) Or 1 gives 3, so /F4, bold italic.
                            aNumFont = aNumFont Or 1
                            Dim aBalI As String = ") Tj " & ChrW(&HD) & ChrW(&HA) & "/F" & CStr(aNumFont + 1) & " " & CStr(aTaille) & " Tf" &
                                            ChrW(&HD) & ChrW(&HA) & CStr(aLargTamp) & " 0 Td ("
                            aBegLastEt = aBegInBal + aBalI.Length
                            aTxtI = aTxtI.Insert(aBegInBal, aBalI)
                        ElseIf astyleInBal = "A" OrElse astyleInBal = "H" Then
                            aTxtI = aTxtI.Remove(aBegInBal, 5)
                            aLgBal = 0
                            Dim aNbMin, aNbMaj, aLargTamp As Integer
                            CompteMinMaj(aTxtI.Substring(aBegLastEt, aBegInBal - aBegLastEt), aNbMin, aNbMaj)
                            aLargTamp = aNbMin * aTaille \ 2 + aNbMaj * aTaille \ 2
                            aLargTot += aLargTamp
                            If astyleInBal = "A" Then
                                aNumFont = aNumFont Xor 1
                            End If
                            If astyleInBal = "H" Then
                                aNumFont = aNumFont Xor 2
                            End If
                            Dim aBalI As String = ") Tj " & ChrW(&HD) & ChrW(&HA) & "/F" & CStr(aNumFont + 1) & " " & CStr(aTaille) & " Tf" &
                                            ChrW(&HD) & ChrW(&HA) & CStr(aLargTamp) & " 0 Td ("
                            aBegLastEt = aBegInBal + aBalI.Length
                            aTxtI = aTxtI.Insert(aBegInBal, aBalI)
                        ElseIf astyleInBal = "I" Then
                            aTxtI = aTxtI.Remove(aBegInBal, 5)
                            aLgBal = 0
                            Dim aNbMin, aNbMaj, aLargTamp As Integer
                            CompteMinMaj(aTxtI.Substring(aBegLastEt, aBegInBal - aBegLastEt), aNbMin, aNbMaj)
                            aLargTamp = aNbMin * aTaille \ 2 + aNbMaj * aTaille \ 2
                            aLargTot += aLargTamp

                            aNumFont = aNumFont Or 2
                            Dim aBalI As String = ") Tj " & ChrW(&HD) & ChrW(&HA) & "/F" & CStr(aNumFont + 1) & " " & CStr(aTaille) & " Tf" &
                                            ChrW(&HD) & ChrW(&HA) & CStr(aLargTamp) & " 0 Td ("
                            aBegLastEt = aBegInBal + aBalI.Length
                            aTxtI = aTxtI.Insert(aBegInBal, aBalI)
                        End If
                        ' aLgBal is 0 after a handled tag, because the tag is gone and the
                        ' inserted split holds no "<$"; an unknown tag is stepped over by one
                        ' character.
                        If aBegInBal + aLgBal < aTxtI.Length Then
                            aBegInBal = aTxtI.IndexOf("<$", aBegInBal + aLgBal)
                        Else
                            aBegInBal = -1
                        End If
                    End While
                End If
                ' When several are present, C wins over R and R over L. On a line with none,
                ' aTypeJust keeps its value, so a setting holds for the following lines.
                If aTxtI.IndexOf("<$L$>") >= 0 Then aTypeJust = 0
                If aTxtI.IndexOf("<$R$>") >= 0 Then aTypeJust = 1
                If aTxtI.IndexOf("<$C$>") >= 0 Then aTypeJust = 2

                aTxtI = aTxtI.Replace("<$L$>", "")
                aTxtI = aTxtI.Replace("<$R$>", "")
                aTxtI = aTxtI.Replace("<$C$>", "")

                Select Case aTypeJust
                    Case 0
                    Case 1
                        ' Offsets are estimated from the tag-free, unescaped length: 560 - 7.2 per
                        ' character for right, 255 - 3.1 per character for centre. Example: 50
                        ' characters give 560 - 360 = 200 for right and 255 - 155 = 100 for
                        ' centre.
                        aDecalJust = 560 - CInt(FiltreTxt(aTxtIJust).Length * 7.2)
                    Case 2
                        aDecalJust = 255 - CInt(FiltreTxt(aTxtIJust).Length * 3.1)
                End Select
                ' Accumulating the Td moves gives the absolute position used to place rectangles
                ' and underlines. Starting at 50, 700 with size 11, the second line is at y 690,
                ' since each following line moves by -aTaille + 1.
                aBsX += aTx + aDecalJust
                aBsY += aTy
                ' In a table row, the start tag holds a number, then ";"-separated column
                ' boundaries up to "$>". Each boundary divided by 24 is a right edge measured from
                ' x 50. Cells are separated by FCELL and FCELLSPAN tags, which are replaced by "¤"
                ' and split on.
                If (aTxtI.IndexOf("<$FDEBTAB") >= 0) Then
                    Dim aindDebTab As Integer = aTxtI.IndexOf("<$FDEBTAB")
                    Dim aindFinCol As Integer = aTxtI.IndexOf(";", aindDebTab)
                    Dim ValueCol As Integer = CInt(aTxtI.Substring(aindDebTab + 9, aindFinCol - aindDebTab - 9))
                    Dim aindFinTab As Integer = aTxtI.IndexOf("$>", aindFinCol)
                    Dim atabColDef() As String = StringEx.Split(aTxtI.Substring(aindFinCol + 1, aindFinTab - aindFinCol - 1), ";", StringSplitOptions.None)
                    aTxtI = aTxtI.Remove(aindDebTab, (aindFinTab + 2 - aindDebTab))
                    aTxtI = aTxtI.Replace("<$FTAB$>", "")
                    aTxtI = aTxtI.Replace("<$FTABLAST$>", "")
                    Dim aTxtCell As String = aTxtI.Replace("<$FCELLSPAN$>", "¤")
                    aTxtCell = aTxtCell.Replace("<$FCELL$>", "¤")
                    Dim atabCell() As String = StringEx.Split(aTxtCell, "¤", StringSplitOptions.None)
                    aTxtCell = ""
                    Dim aDecal As Integer
                    Dim aLargCell As Integer
                    aDecal = 0
                    ' Sets black stroke and white fill, then draws one filled and stroked
                    ' rectangle per column, one size high, offset 1 below and left. Example:
                    ' boundaries 2400;4800 give edges 100 and 200, so rectangles at x 49 width 100
                    ' and x 149 width 100.
                    aStrSoul &= ChrW(&HD) & ChrW(&HA) & "0.0 0.0 0.0 RG" & ChrW(&HD) & ChrW(&HA) & "1.0 1.0 1.0 rg"
                    Dim aColTot As Integer = 0
                    For i As Integer = 0 To atabColDef.Length - 1
                        aStrSoul &= ChrW(&HD) & ChrW(&HA) & CStr(50 + aColTot - 1) & " " & CStr(aBsY - 1) & " " & CStr(CInt(atabColDef(i)) \ 24 - aColTot) & " " & CStr(aTaille) & " re" & ChrW(&HD) & ChrW(&HA) & "B" & ChrW(&HD) & ChrW(&HA)
                        ' Each later cell is shown after a Td by the previous column's width, and
                        ' aDecal sums those moves. Cells beyond the column count are dropped, and
                        ' columns without a cell keep an empty rectangle.
                        If i < atabCell.Length Then
                            If i = 0 Then
                                aTxtCell &= CStr(aTx) & " " & CStr(aTy) & " Td (" & atabCell(i) & ") Tj" & ChrW(&HD) & ChrW(&HA)
                            Else
                                aTxtCell &= CStr(aLargCell) & " 0 Td (" & atabCell(i) & ") Tj" & ChrW(&HD) & ChrW(&HA)
                                aDecal += aLargCell
                            End If
                        End If
                        aLargCell = CInt(atabColDef(i)) \ 24 - aColTot
                        aColTot = CInt(atabColDef(i)) \ 24
                    Next
                    ' Stroke and fill are set back to white and black so later text is drawn
                    ' black.
                    aStrSoul &= ChrW(&HD) & ChrW(&HA) & "1.0 1.0 1.0 RG" & ChrW(&HD) & ChrW(&HA) & "0.0 0.0 0.0 rg"
                    ' The next line is moved back by the cell and split moves and down by aTaille
                    ' - 1.
                    Return aEntete & aTxtCell & FormatPdfStyle(aNumFont, 0, aStrSoul, -aDecal - aLargTot, -aTaille + 1, aBsX, aBsY, aTaille, "", Mid(ligne, pos + 1), aTypeJust)
                Else
                    ' Table tags on lines without a row start are simply removed.
                    aTxtI = aTxtI.Replace("<$FCELL$>", "")
                    aTxtI = aTxtI.Replace("<$FCELLSPAN$>", "")
                    aTxtI = aTxtI.Replace("<$FTAB$>", "")
                    aTxtI = aTxtI.Replace("<$FTABLAST$>", "")
                    ' Adjacent "<$T$><$U$>" pairs are dropped so an underline continues. The span
                    ' runs from the U tag to two characters before the T tag, or covers the whole
                    ' line when T is missing or the range fails. The line goes 2 below the
                    ' baseline, from aBsX + 3 + 5 per preceding character to aBsX plus 4 per
                    ' lowercase and 6 per uppercase span character.
                    If aTxtIJust.IndexOf("<$U$>") >= 0 Then
                        aTxtIJust = aTxtIJust.Replace("<$T$><$U$>", "")
                        Dim posDebSoul As Integer = aTxtIJust.IndexOf("<$U$>")
                        Dim posFinSoul As Integer = aTxtIJust.IndexOf("<$T$>") - 2
                        aTxtIJust = aTxtIJust.Replace("<$U$>", "")
                        aTxtIJust = aTxtIJust.Replace("<$T$>", "")
                        aTxtI = aTxtI.Replace("<$U$>", "")
                        aTxtI = aTxtI.Replace("<$T$>", "")
                        ' Nothing is drawn when the line has no visible text.
                        If FiltreTxt(aTxtIJust) <> "" Then
                            Dim aTxtSoul As String
                            Dim aNbMin, aNbMaj As Integer
                            Try
                                If posFinSoul > posDebSoul Then
                                    aTxtSoul = aTxtIJust.Substring(posDebSoul, posFinSoul - posDebSoul)
                                Else
                                    aTxtSoul = aTxtIJust
                                End If
                            Catch ex As Exception
                                aTxtSoul = aTxtIJust
                            End Try

                            CompteMinMaj(aTxtSoul, aNbMin, aNbMaj)
                            aStrSoul &= ChrW(&HD) & ChrW(&HA) & CStr(aBsX + 3 + posDebSoul * 5) & " " & CStr(aBsY - 2) & " m" & ChrW(&HD) & ChrW(&HA) & CStr(aBsX + aNbMin * 4 + aNbMaj * 6) & " " & CStr(aBsY - 2) & " l" & ChrW(&HD) & ChrW(&HA) & "s" & ChrW(&HD) & ChrW(&HA)
                        End If
                    End If
                    ' Removes T tags on lines that have no U tag.
                    If aTxtI.IndexOf("<$T$>") >= 0 Then aTxtI = aTxtI.Replace("<$T$>", "")
                    ' A positive aDecalX shifts this line and is passed on negated, so the next
                    ' line undoes it. Any other value is applied here and 0 is passed on.
                    If aDecalX > 0 Then
                        Return aEntete & CStr(aTx + aDecalJust + aDecalX) & " " & CStr(aTy) & " Td (" & aTxtI & ") Tj " & ChrW(&HD) & ChrW(&HA) & FormatPdfStyle(aNumFont, -aDecalX, aStrSoul, -aDecalJust - aLargTot, -aTaille + 1, aBsX, aBsY, aTaille, "", Mid(ligne, pos + 1), aTypeJust)
                    Else
                        Return aEntete & CStr(aTx + aDecalJust + aDecalX) & " " & CStr(aTy) & " Td (" & aTxtI & ") Tj " & ChrW(&HD) & ChrW(&HA) & FormatPdfStyle(aNumFont, 0, aStrSoul, -aDecalJust - aLargTot, -aTaille + 1, aBsX, aBsY, aTaille, "", Mid(ligne, pos + 1), aTypeJust)
                    End If
                End If
            Else
                ' On the last line (no LF), only the A and H toggles are applied, FiltreTxt strips
                ' all tags, and the line ends the chain. ET is added by the caller.
                If ligne.IndexOf("<$A$>") >= 0 Then aNumFont = aNumFont Xor 1
                If ligne.IndexOf("<$H$>") >= 0 Then aNumFont = aNumFont Xor 2
                ligne = FiltreTxt(ligne)
                Return aEntete & CStr(aTx) & " " & CStr(aTy) & " Td (" & ligne & ") Tj"
            End If
        Else
            ' Empty input ends the recursion with nothing.
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Recursively emits each line as "( text ) '" followed by a text rise (Ts) that drops by 12
    ''' per line, moving later lines down. cpt is ByRef, so the decrements carry through the
    ''' recursion. Example from -12: the first line gets -13 Ts, the second -25 Ts, and a third line
    ''' without LF gets -36.
    ''' </summary>
    Public Function FormatPdf(ByVal ligne As String, ByRef cpt As Integer) As String
        Dim pos As Integer
        If ligne <> "" Then
            pos = InStr(ligne, vbLf)
            If pos > 0 Then
                cpt = cpt - 12
                ' Backslash is escaped first so the backslashes added for parentheses stay single.
                Return " ( " & Mid(ligne, 1, pos - 1).Replace("\", "\\").Replace("(", "\(").Replace(")", "\)") & " ) ' " & CStr(cpt + 11) & " Ts " & FormatPdf(Mid(ligne, pos + 1), cpt)
            Else
                Return " ( " & ligne.Replace("\", "\\").Replace("(", "\(").Replace(")", "\)") & " ) ' " & CStr(cpt) & " Ts "
            End If
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Left-pads with zeros to 10 characters for xref entries: 1234 gives "0000001234". Values with
    ''' ten or more digits pass unchanged, and a negative number is padded in front of its sign.
    ''' </summary>
    Public Function StrIndex(ByVal nombre As Integer) As String
        Dim str As String
        str = CStr(nombre)
        While Len(str) < 10
            str = "0" & str
        End While
        StrIndex = str
    End Function

    ''' <summary>
    ''' ENVOITELEPDF: the deed (Fparam.txt type 25) as a PDF through CreerPdf. Of its tagged text
    ''' (ModXml.GetBlocActe) only the page marks stay (a table's cells are separated by a tab),
    ''' lines are cut at 80 characters, and AC_n.pdf is written beside the deed and sent to its
    ''' sub-folder.
    ''' </summary>
    Public Sub ExportActePdf()
        Dim lActe As String = GetFichierActe()
        ' An empty name from GetFichierActe means there is nothing to export.
        If lActe = "" Then Exit Sub

        Dim lMarge As String = ""
        ' FCELL separators become tabs. The regex then deletes every "<$…$>" tag except "<$P$>":
        ' the lookahead skips page markers, and the lazy ".*?" stops at the first "$>". Since "."
        ' does not match a line break, a tag spanning lines stays. Example: "<$B$>x<$P$>y" becomes
        ' "x<$P$>y".
        Dim lTexte As String = System.Text.RegularExpressions.Regex.Replace(ModXml.GetBlocActe(lActe, lMarge, lMarge, lMarge, lMarge).Replace("<$FCELL$>", vbTab), "<\$(?!P\$>).*?\$>", "")
        Dim lNom As String = Path.GetFileNameWithoutExtension(lActe) & ".pdf"
        ' At least one "<$P$>" must survive the filtering, or CreerPdf throws. The file is named
        ' after the deed's base name.
        CreerPdf("C:\Pelvimex\Authentic\Fichiers\" & lNom, InsertCrAt70Car(lTexte))
        ' Only the file name is passed on, and this runs after CreerPdf has closed the file.
        SDosFileSendFtp(lNom)
    End Sub
End Module
