' Builds label text from XML publication-mention files, fills it into an RTF label model, and
' opens the result (or a batch of invoices) in Word. GenEtiquette, EditeEtiquette and
' GetEtiquetteSI all get their text from GetStrEtiq. GetStrEtiq reads an XML file, picks one of
' four parsers by the first version marker it finds, and returns one text block per label. The RTF
' routines read Etiquette.rtf-style models after GetModeleEtiquette has run, fill each
' "[ETIQUETTE]" slot in order, clone a slot template when slots run out, write the file back in
' the same code page and show it in Word. The file must be fetched through gAsp.GetFile before
' GetStrEtiq reads it. State is shared through the globals gMonWord, gMonDoc, gCmdArgs, gAsp and
' gIdAsp.
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization
Imports Microsoft.Office.Interop.Word
Imports fv = RaoVB
Imports RaoVB.fv.F_teleenvoi

Imports RaoVB.Mention_Publication_Type
Imports RaoVB.Mention_Publication_Type.Actevente
Imports RaoVB.Mention_Publication_Type.Inscription

Imports RaoVB.Mention_Publication_2008Type
Imports RaoVB.Mention_Publication_2008Type.Inscription2008
Imports RaoVB.Mention_Publication_2008Type.Actevente2008

Imports RaoVB.Mention_Publication_2009Type
Imports RaoVB.Mention_Publication_2009Type.Inscription2009
Imports RaoVB.Mention_Publication_2009Type.Acte_Vente2009

Imports Common.Logging
Imports RaoVB.Publication_2009Type
Imports RaoVB.Reference_Depot_2009Type
Imports RaoVB.Date_Depot_2009Type
Imports RaoVB.Lieu_Depot_2009Type
Imports RaoVB.Publication_TypeReferenceenliassement2009
Imports RaoVB.Mention_Publication_2009Type.Regularisation_Type
Imports RaoVB.Mention_Publication_2009Type.Attestation_Apres_Deces_Type

Module ModEtiq
    Private log As Common.Logging.ILog = LogManager.GetLogger(GetType(ModEtiq))

    ''' <summary>
    ''' Makes one label sheet from every *.xml file in each subfolder of the aspiration folder.
    ''' Every non-empty label line goes into the next free placeholder of the model. The filled
    ''' model is saved over Etiquette.rtf and opened read-only in Word.
    ''' </summary>
    Sub GenEtiquette()

        Dim V_File As String = "C:\Pelvimex\Authentic\Fichiers\Etiquette.rtf"
        ' Runs before the model is read from V_File, the same order every routine here uses before
        ' opening Etiquette.rtf.
        gRaoFileProvider.EtudeProvider.GetModeleEtiquette(True)

        Dim vStr As String
        Dim sr As StreamReader
        Dim fs As FileStream
        fs = File.Open(V_File, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)

        ' The model is read with code page 28591 and written back with the same code page below,
        ' so bytes outside the edited spots come out as they went in.
        sr = New StreamReader(fs, Encoding.GetEncoding(28591))
        vStr = sr.ReadToEnd()
        sr.Close()

        Dim I_pos1, I_pos2, I_pos3, i_pos4 As Integer
        Dim S_etiq As String
        ' S_etiq is the RTF text from just after the first "}" following the first placeholder up
        ' to and including the "}" after the second placeholder, so it holds exactly one
        ' placeholder and can be re-inserted as a new slot. For "a[ETIQUETTE]}b[ETIQUETTE]}c",
        ' I_pos2 is 13, I_pos3 ends at 25, and S_etiq is "b[ETIQUETTE]}". The model needs at least
        ' two placeholders, or these searches fail.
        I_pos1 = vStr.IndexOf("[ETIQUETTE]")
        I_pos2 = vStr.IndexOf("}", I_pos1) + 1
        I_pos3 = vStr.IndexOf("[ETIQUETTE]", I_pos2)
        I_pos3 = vStr.IndexOf("}", I_pos3)
        S_etiq = vStr.Substring(I_pos2, I_pos3 - I_pos2 + 1)


        Dim V_StrEtiq() As String

        ' The Try sits inside the folder loop, so an error on any file drops the remaining files
        ' of that folder and moves on to the next folder.
        For Each Folder As String In IO.Directory.GetDirectories("C:\Pelvimex\Authentic\aspiration")
            Try
                For Each file As String In IO.Directory.GetFiles(Folder, "*.xml")
                    Dim vStrfluxmine, vDate As String
                    Dim i_pos5 As Integer
                    vStrfluxmine = ModFile.GetFicUtf8(file)
                    ' "<date-acte>" is 11 characters, so the next 10 are taken as yyyy-mm-dd and
                    ' rearranged by the substrings at 8, 5 and 0 into dd/mm/yyyy. Without the tag,
                    ' the date stays empty.
                    i_pos5 = vStrfluxmine.IndexOf("<date-acte>")
                    vDate = ""
                    If i_pos5 >= 0 Then
                        vDate = vStrfluxmine.Substring(i_pos5 + 11, 10)
                        vDate = vDate.Substring(8, 2) + "/" + vDate.Substring(5, 2) + "/" + vDate.Substring(0, 4)
                    End If
                    Dim vLigne As String
                    ' The dossier number and title are passed empty; only the 2005 parser uses
                    ' them, so 2005-format files get a header with no dossier data.
                    V_StrEtiq = GetStrEtiq(file, vDate, "", "")

                    For i As Integer = 0 To V_StrEtiq.Length - 1
                        vLigne = V_StrEtiq(i)
                        ' Nothing entries come from skipped non-mention elements in the 2009
                        ' parser. Line breaks become "\par " so each label line is its own RTF
                        ' paragraph.
                        If vLigne IsNot Nothing Then
                            vLigne = vLigne.Replace(vbNewLine, "\par ")
                        Else
                            vLigne = ""
                        End If

                        ' Empty label lines are skipped here and use no slot, unlike
                        ' EditeEtiquette.
                        If vLigne <> "" Then
                            If I_pos1 >= 0 Then
                                ' Removing 11 characters drops exactly "[ETIQUETTE]". The next
                                ' search starts from the beginning again, so slots fill in
                                ' document order.
                                vStr = vStr.Remove(I_pos1, 11)
                                vStr = vStr.Insert(I_pos1, vLigne)
                                I_pos1 = vStr.IndexOf("[ETIQUETTE]")
                            Else
                                ' With no free slot left, a copy of the slot template goes in at
                                ' the last "\pard" before the last "\lastrow", adding one slot
                                ' inside the final table area. The new placeholder is then found
                                ' and filled at once.
                                i_pos4 = vStr.LastIndexOf("\lastrow")
                                i_pos4 = vStr.LastIndexOf("\pard", i_pos4)
                                vStr = vStr.Insert(i_pos4, S_etiq)
                                I_pos1 = vStr.IndexOf("[ETIQUETTE]")
                                vStr = vStr.Remove(I_pos1, 11)
                                vStr = vStr.Insert(I_pos1, vLigne)
                                I_pos1 = vStr.IndexOf("[ETIQUETTE]")
                            End If
                        End If
                    Next

                    ' vLigne still holds the last label of this file. When that label is non-empty
                    ' the source is renamed with an "_etiq" suffix. If GetStrEtiq returned no
                    ' entries, vLigne is Nothing, which VB compares as equal to "", so no rename
                    ' happens.
                    If vLigne <> "" Then
                        IO.File.Move(file, file + "_etiq")
                    End If
                Next

            Catch ex As Exception
            End Try
        Next


        ' Only called while a placeholder is still left in the text, with an empty string as the
        ' replacement argument.
        If I_pos1 >= 0 Then
            Call RtfFindStr(vStr, "[ETIQUETTE]", "")
        End If

        ' FileMode.Create truncates the model, so the file holds only the filled text.
        fs = File.Open(V_File, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
        Dim writer As New StreamWriter(fs, Encoding.GetEncoding(28591))
        writer.Write(vStr)
        writer.Close()

        CreateApplicationWord()
        gMonWord.Visible = True
        gMonWord.WindowState = WdWindowState.wdWindowStateNormal

        Dim lHwnd As Long

        ' The "GetHwnd" macro from the Word template returns the window handle used to bring Word
        ' to the front.
        lHwnd = gMonWord.Run("GetHwnd")

        ClassWin32Api.SetForegroundWindow(lHwnd)
        ClassWin32Api.BringWindowToTop(lHwnd)

        Try
            ' The arguments are the file, ConfirmConversions False and ReadOnly True. The fallback
            ' adds AddToRecentFiles False, empty passwords, Revert False, automatic format
            ' detection, Visible True and OpenAndRepair True.
            gMonDoc = gMonWord.Documents.Open(V_File, False, True)
        Catch ex As Exception
            gMonDoc = gMonWord.Documents.Open(V_File, False, True, False, "", "", False, "", "", WdOpenFormat.wdOpenFormatAuto, , True, True)
        End Try

    End Sub
    ''' <summary>
    ''' Fills the label model for one dossier whose paths and dates come from the command line, or,
    ''' with at most one argument, for every label listed in F_envoi.xml. It then opens the saved
    ''' model in Word.
    ''' </summary>
    Sub EditeEtiquette()
        Dim vfile As String
        Dim Fs As Stream
        Dim vStrteletransmis As String
        Dim lHwnd As Long
        Dim st As String


        ' This branch reads gCmdArgs(4) through gCmdArgs(8), so the caller has to pass at least
        ' nine arguments.
        If gCmdArgs.Length > 1 Then
            ' Backslashes become "/" and only the last segment is kept, so "a\b\model.rtf" turns
            ' into model.rtf inside the local Fichiers folder.
            vfile = gCmdArgs(4).Replace("\", "/")
            vfile = "C:\Pelvimex\Authentic\Fichiers\" + vfile.Substring(vfile.LastIndexOf("/") + 1)
            Dim vSi As String = gCmdArgs(5).Replace("\", "/")
            vSi = "C:\Pelvimex\Authentic\Fichiers\" + vSi.Substring(vSi.LastIndexOf("/") + 1)

            Dim RepSi As String


            ' RepSi and Fichier are overwritten from argument 5 below before they are used. Only
            ' the SI file is fetched here, while the model comes from GetModeleEtiquette.
            RepSi = "." + gCmdArgs(4).Replace("\", "/")

            Dim Fichier As String
            Fichier = vfile

            gRaoFileProvider.EtudeProvider.GetModeleEtiquette(True)

            RepSi = "." + gCmdArgs(5).Replace("\", "/")
            Fichier = vSi


            ' The remote path is "." followed by the forward-slash form of argument 5. The file
            ' lands at vSi, which GetStrEtiq reads next.
            gAsp.GetFile(RepSi, Fichier, Asp.ModAsp.E_ASP_ZONE.INIT, gIdAsp, False)

            'Stream utilise pour le rapatriement du fichier texte.
            Fs = File.Open(vfile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Dim sr As New StreamReader(Fs, Encoding.GetEncoding(28591))

            vStrteletransmis = sr.ReadToEnd()
            'Close the file .
            sr.Close()

            Dim I_pos1, I_pos2, I_pos3, i_pos4 As Integer
            Dim S_etiq As String
            ' This is the same two-placeholder template extraction as in GenEtiquette, and it
            ' needs the same two slots in the model.
            I_pos1 = vStrteletransmis.IndexOf("[ETIQUETTE]")
            I_pos2 = vStrteletransmis.IndexOf("}", I_pos1) + 1
            I_pos3 = vStrteletransmis.IndexOf("[ETIQUETTE]", I_pos2)
            I_pos3 = vStrteletransmis.IndexOf("}", I_pos3)
            S_etiq = vStrteletransmis.Substring(I_pos2, I_pos3 - I_pos2 + 1)



            Dim V_StrEtiq() As String


            ' Arguments 6, 7 and 8 are the signing date, dossier number and dossier title, used as
            ' header data when the parser needs them.
            V_StrEtiq = GetStrEtiq(vSi, gCmdArgs(6), gCmdArgs(7), gCmdArgs(8))



            For i As Integer = 0 To V_StrEtiq.Length - 1
                st = V_StrEtiq(i)


                If st IsNot Nothing Then
                    st = st.Replace(vbNewLine, "\par ")
                Else
                    st = ""
                End If


                ' Empty lines are not skipped in this branch, so an empty or Nothing entry still
                ' uses up a slot and leaves it blank.
                If I_pos1 >= 0 Then
                    vStrteletransmis = vStrteletransmis.Remove(I_pos1, 11)
                    vStrteletransmis = vStrteletransmis.Insert(I_pos1, st)
                    I_pos1 = vStrteletransmis.IndexOf("[ETIQUETTE]")
                Else
                    i_pos4 = vStrteletransmis.LastIndexOf("\lastrow")
                    i_pos4 = vStrteletransmis.LastIndexOf("\pard", i_pos4)
                    vStrteletransmis = vStrteletransmis.Insert(i_pos4, S_etiq)
                    I_pos1 = vStrteletransmis.IndexOf("[ETIQUETTE]")
                    vStrteletransmis = vStrteletransmis.Remove(I_pos1, 11)
                    vStrteletransmis = vStrteletransmis.Insert(I_pos1, st)
                    I_pos1 = vStrteletransmis.IndexOf("[ETIQUETTE]")
                End If


            Next

            ' Called even when no placeholder remains, unlike the other two call sites.
            Call RtfFindStr(vStrteletransmis, "[ETIQUETTE]", "")

            Fs = File.Open(vfile, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
            Dim writer As New StreamWriter(Fs, Encoding.GetEncoding(28591))
            writer.Write(vStrteletransmis)
            writer.Close()
        Else
            ' Without command-line data, every label listed in F_envoi.xml is processed into the
            ' single Etiquette.rtf model. All entries share one slot cursor, so labels from
            ' successive SI files follow each other.
            Dim V_envoi As fv.F_teleenvoi
            V_envoi = ModXml.DeSerializeObject("C:\Pelvimex\Authentic\Fichiers\F_envoi.xml", GetType(fv.F_teleenvoi))
            vfile = "C:\Pelvimex\Authentic\Fichiers\Etiquette.rtf"
            gRaoFileProvider.EtudeProvider.GetModeleEtiquette(True)
            Fs = File.Open(vfile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Dim sr As New StreamReader(Fs, Encoding.GetEncoding(28591))
            vStrteletransmis = sr.ReadToEnd()
            sr.Close()

            Dim I_pos1, I_pos2, I_pos3, I_pos4 As Integer
            Dim S_etiq As String
            I_pos1 = vStrteletransmis.IndexOf("[ETIQUETTE]")
            I_pos2 = vStrteletransmis.IndexOf("}", I_pos1) + 1
            I_pos3 = vStrteletransmis.IndexOf("[ETIQUETTE]", I_pos2)
            I_pos3 = vStrteletransmis.IndexOf("}", I_pos3)
            S_etiq = vStrteletransmis.Substring(I_pos2, I_pos3 - I_pos2 + 1)


            Dim V_StrEtiq() As String
            For x As Integer = 0 To V_envoi.F_etiquette.Length - 1
                Dim vSi As String
                ' Each entry's SI path is reduced to its file name in the local Fichiers folder,
                ' the same reduction as the command-line branch.
                vSi = V_envoi.F_etiquette(x).f_etiquette_si.Replace("\", "/")
                vSi = vSi.Substring(vSi.LastIndexOf("/") + 1)
                vSi = "C:\Pelvimex\Authentic\Fichiers\" + vSi

                Dim vChemin As String
                vChemin = "." + V_envoi.F_etiquette(x).f_etiquette_si.Replace("\", "/")
                gAsp.GetFile(vChemin, vSi, Asp.ModAsp.E_ASP_ZONE.INIT, gIdAsp, False)
                ' The signing date, dossier number and title come from the same F_etiquette entry
                ' as the SI file.
                V_StrEtiq = GetStrEtiq(vSi, V_envoi.F_etiquette(x).f_etiquette_datesigne, V_envoi.F_etiquette(x).f_etiquette_numdos, V_envoi.F_etiquette(x).f_etiquette_libdos)


                For i As Integer = 0 To V_StrEtiq.Length - 1
                    st = V_StrEtiq(i)


                    If st IsNot Nothing Then
                        st = st.Replace(vbNewLine, "\par ")
                    Else
                        st = ""
                    End If
                    If I_pos1 >= 0 Then
                        vStrteletransmis = vStrteletransmis.Remove(I_pos1, 11)
                        vStrteletransmis = vStrteletransmis.Insert(I_pos1, st)
                        I_pos1 = vStrteletransmis.IndexOf("[ETIQUETTE]")
                    Else
                        I_pos4 = vStrteletransmis.LastIndexOf("\lastrow")
                        I_pos4 = vStrteletransmis.LastIndexOf("\pard", I_pos4)
                        vStrteletransmis = vStrteletransmis.Insert(I_pos4, S_etiq)
                        I_pos1 = vStrteletransmis.IndexOf("[ETIQUETTE]")
                        vStrteletransmis = vStrteletransmis.Remove(I_pos1, 11)
                        vStrteletransmis = vStrteletransmis.Insert(I_pos1, st)
                        I_pos1 = vStrteletransmis.IndexOf("[ETIQUETTE]")
                    End If

                Next

            Next


            ' The leftover-placeholder call is skipped when every slot was used.
            If I_pos1 >= 0 Then
                Call RtfFindStr(vStrteletransmis, "[ETIQUETTE]", "")
            End If

            Fs = File.Open(vfile, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
            Dim writer As New StreamWriter(Fs, Encoding.GetEncoding(28591))
            writer.Write(vStrteletransmis)
            writer.Close()
        End If

        CreateApplicationWord()
        gMonWord.Visible = True
        gMonWord.WindowState = WdWindowState.wdWindowStateNormal

        ' Récupération du Handle de fenêtre attaché à Word.
        ' La macro Getwnd est une macro du fichier template Word
        ' ----------------------------------------------------------------------

        lHwnd = gMonWord.Run("GetHwnd")

        ' Ramener Word à l'écran
        ' ----------------------------------------------------------------------

        ClassWin32Api.SetForegroundWindow(lHwnd)
        ClassWin32Api.BringWindowToTop(lHwnd)

        Try
            ' The document is opened read-only, with the same repair-enabled fallback as
            ' GenEtiquette.
            gMonDoc = gMonWord.Documents.Open(vfile, False, True)
        Catch ex As Exception
            gMonDoc = gMonWord.Documents.Open(vfile, False, True, False, "", "", False, "", "", WdOpenFormat.wdOpenFormatAuto, , True, True)
        End Try

    End Sub


    ''' <summary>
    ''' Writes the labels of the first F_etiquette entry to etiq.txt as UTF-8 text, with a "*****"
    ''' line between labels, for use outside Word.
    ''' </summary>
    Sub GetEtiquetteSI()
        Dim fs As FileStream
        Dim writer As StreamWriter
        Dim vStrSI As String

        Dim V_envoi As fv.F_teleenvoi
        Dim V_StrEtiq() As String

        Dim bfirst As Boolean = True
        Try

            V_envoi = ModXml.DeSerializeObject("C:\Pelvimex\Authentic\Fichiers\F_envoi.xml", GetType(fv.F_teleenvoi))
            ' Only the first entry is used. Its SI path is cut at the last backslash, not at "/"
            ' as elsewhere, before being rooted in Fichiers.
            vStrSI = V_envoi.F_etiquette(0).f_etiquette_si
            vStrSI = "C:\Pelvimex\Authentic\Fichiers\" + vStrSI.Substring(vStrSI.LastIndexOf("\") + 1)
            ' FileMode.Create replaces any earlier etiq.txt.
            fs = New FileStream("C:\Pelvimex\Authentic\Fichiers\etiq.txt", FileMode.Create)

            writer = New StreamWriter(fs, Encoding.UTF8)
            If (V_envoi.F_etiquette.Length < 1) Then Exit Sub

            V_StrEtiq = GetStrEtiq(vStrSI, V_envoi.F_etiquette(0).f_etiquette_datesigne, V_envoi.F_etiquette(0).f_etiquette_numdos, V_envoi.F_etiquette(0).f_etiquette_libdos)

            For Each st As String In V_StrEtiq

                ' bfirst keeps the separator from being written before the first label.
                If bfirst = False Then writer.Write("*****" + vbNewLine)
                ' The bold RTF group opener and the "}" that closes it before a line break are
                ' stripped, which turns the RTF-marked label into plain text.
                st = st.Replace("{\b\insrsid1663662\charrsid1663662 ", "")
                st = st.Replace("}" + vbNewLine, vbNewLine)
                writer.Write(st + vbNewLine)
                bfirst = False
            Next
        Catch ex As Exception
            WriteTrace("Erreur GetEtiquetteSI : " + ex.Message + vbNewLine + ex.StackTrace)
        Finally
            ' The Finally block closes the writer on every exit path where it was created,
            ' including the early Exit Sub and a caught error.
            If writer IsNot Nothing Then writer.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Reads an SI file as UTF-8 and sends its text to the parser matching its format, returning
    ''' one string per label. Only the 2005 parser uses aNumDos and aLibDos.
    ''' </summary>
    Function GetStrEtiq(ByVal aSiName As String, ByVal aDateSigne As String, ByVal aNumDos As String, ByVal aLibDos As String) As String()
        Dim s As String = ""

        Try
            WriteTrace("Lecture : " + aSiName)
            Dim fs As Stream = File.Open(aSiName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)

            Dim sr As New StreamReader(fs, Encoding.UTF8)
            Dim vStr As String
            vStr = sr.ReadToEnd()
            sr.Close()

            ' Markers are tested from newest to oldest, so a file containing several markers goes
            ' to the newest parser. A file with none is treated as the 2005 format.
            If vStr.IndexOf("/v2009") >= 0 Then
                Return GetStrEtiq2009(vStr, aDateSigne)
            End If

            If vStr.IndexOf("/v2008") >= 0 Then
                Return GetStrEtiq2008(vStr, aDateSigne)
            End If

            If vStr.IndexOf("/v2007") >= 0 Then
                Return GetStrEtiq2007(vStr, aDateSigne)
            End If

            Return GetStrEtiq2005(vStr, aDateSigne, aNumDos, aLibDos)

        Catch ex As Exception
            ' After logging, the function ends without a Return, so it yields Nothing and the
            ' caller's array is Nothing.
            WriteTrace(" Echec GetStrEtiq : " + aSiName)
            WriteTraceException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Turns a 2009 flux into one label per mention-publication element among all but the last
    ''' element of any. Each label is a header built from the dossier reference and the kind of act,
    ''' followed by deposit references, bold deposit date and volume, office, fees, signatories and
    ''' any regularisation or rejection.
    ''' </summary>
    Function GetStrEtiq2009(ByVal SiStr As String, ByVal aDateSigne As String) As String()

        Dim S As String
        Dim j As Integer = 0
        ' VB names are case-insensitive, so V_strEtiq and V_StrEtiq are the same array, and S and
        ' s are the same string. If deserialization fails, this one-slot array goes back holding
        ' Nothing.
        Dim V_strEtiq(0) As String
        Dim i As Integer

        Dim SerSi As New XmlSerializer(GetType(flux2009))
        Dim ReaderSi As New StringReader(SiStr)
        Dim FluxSi As flux2009
        Try
            FluxSi = SerSi.Deserialize(ReaderSi)
        Catch ex As Exception
            WriteTrace("Erreur de deserialisation : " + ex.Message + vbNewLine + ex.StackTrace)
            Return V_StrEtiq
        End Try

        ' The upper bound Length - 2 gives Length - 1 slots and leaves out the last element of
        ' any. For example, 3 elements give slots 0 and 1. A single element gives an empty array.
        ReDim V_StrEtiq(FluxSi.any.Length - 2)
        For i = 0 To FluxSi.any.Length - 2
            s = ""
            Try

                ' Continue For skips the store at the end of the loop, so slots of non-mention
                ' elements stay Nothing; callers turn them into "".
                If FluxSi.any(i).OuterXml.Contains("mention-publication") = False Then Continue For

                Dim MentionSi As Mention_Publication_2009Type
                ' The "v201:" prefix is removed and its declaration becomes the default namespace,
                ' so unprefixed element names can deserialize into Mention_Publication_2009Type.
                MentionSi = ModXml.DeSerializeStrUtf8(FluxSi.any(i).OuterXml.Replace("v201:", "").Replace("xmlns:v201=", "xmlns="), GetType(Mention_Publication_2009Type))
                s = ""
                ' The dossier header is only built when the flux has more than one element.
                If (FluxSi.any.Length > 1) Then
                    ' A reference of nine or more characters is cut to its first nine, so
                    ' "ABC123456789" shows as "ABC123456". Shorter references are shown whole.
                    If FluxSi.label.referenceexternedossier.Length >= 9 Then
                        s = "Dossier " + FluxSi.label.referenceexternedossier.Substring(0, 9) + " " + FluxSi.label.intituledossier + vbNewLine + "En date du " + aDateSigne + " "
                    Else
                        s = "Dossier " + FluxSi.label.referenceexternedossier + " " + FluxSi.label.intituledossier + vbNewLine + "En date du " + aDateSigne + " "
                    End If

                    ' The kind of act is read from the last element of any, and each later
                    ' matching test overwrites the header. Inscription, attestation and BORR
                    ' headers take their date and nature from the deposit data instead of
                    ' aDateSigne.
                    If FluxSi.any(FluxSi.any.Length - 1).OuterXml.IndexOf("<Acte-vente") >= 0 Then
                        If FluxSi.label.referenceexternedossier.Length >= 9 Then
                            s = "Dossier " + FluxSi.label.referenceexternedossier.Substring(0, 9) + " " + FluxSi.label.intituledossier + vbNewLine + "En date du " + aDateSigne + " "
                        Else
                            s = "Dossier " + FluxSi.label.referenceexternedossier + " " + FluxSi.label.intituledossier + vbNewLine + "En date du " + aDateSigne + " "
                        End If
                    End If

                    If FluxSi.any(FluxSi.any.Length - 1).OuterXml.IndexOf("<Inscription") >= 0 Then
                        Dim vinsc As Inscription2009
                        ' The type is tested on the last element, but the deposit data is read
                        ' from element 1.
                        vinsc = ModXml.DeSerializeStrUtf8(FluxSi.any(1).OuterXml, GetType(Inscription2009))

                        If FluxSi.label.referenceexternedossier.Length >= 9 Then
                            s = "Dossier " + FluxSi.label.referenceexternedossier.Substring(0, 9) + " " + FluxSi.label.intituledossier + vbNewLine + "En date du " & vinsc.depot.dateacte & " (" + vinsc.depot.natureformalite.ToString() + ") "
                        Else
                            s = "Dossier " + FluxSi.label.referenceexternedossier + " " + FluxSi.label.intituledossier + vbNewLine + "En date du " & vinsc.depot.dateacte & " (" + vinsc.depot.natureformalite.ToString() + ") "
                        End If
                    End If

                    If FluxSi.any(FluxSi.any.Length - 1).OuterXml.IndexOf("<Radiation") >= 0 Then
                        ' j is set for a radiation and is never reset in the loop, so it changes
                        ' the TOTAL line of this label and of every later one.
                        j = 1
                        If FluxSi.label.referenceexternedossier.Length >= 9 Then
                            s = "Dossier " + FluxSi.label.referenceexternedossier.Substring(0, 9) + " " + FluxSi.label.intituledossier + vbNewLine + "En date du " + aDateSigne + " "
                        Else
                            s = "Dossier " + FluxSi.label.referenceexternedossier + " " + FluxSi.label.intituledossier + vbNewLine + "En date du " + aDateSigne + " "
                        End If
                    End If

                    If FluxSi.any(FluxSi.any.Length - 1).OuterXml.IndexOf("<Attestation-apres-deces") >= 0 Then
                        Dim vinsc As Attestation_Apres_Deces_Type
                        vinsc = ModXml.DeSerializeStrUtf8(FluxSi.any(1).OuterXml, GetType(Attestation_Apres_Deces_Type))

                        If FluxSi.label.referenceexternedossier.Length >= 9 Then
                            s = "Dossier " + FluxSi.label.referenceexternedossier.Substring(0, 9) + " " + FluxSi.label.intituledossier + vbNewLine + "En date du " & vinsc.depot.dateacte & " (" + vinsc.depot.natureformalite.ToString() + ") "
                        Else
                            s = "Dossier " + FluxSi.label.referenceexternedossier + " " + FluxSi.label.intituledossier + vbNewLine + "En date du " & vinsc.depot.dateacte & " (" + vinsc.depot.natureformalite.ToString() + ") "
                        End If
                    End If

                    If FluxSi.any(FluxSi.any.Length - 1).OuterXml.IndexOf("<texte-BORR") >= 0 Then
                        Dim vReg As Regularisation_Type
                        vReg = ModXml.DeSerializeStrUtf8(FluxSi.any(1).OuterXml, GetType(Regularisation_Type))
                        If FluxSi.label.referenceexternedossier.Length >= 9 Then
                            s = "Dossier " + FluxSi.label.referenceexternedossier.Substring(0, 9) + " " + FluxSi.label.intituledossier + vbNewLine + "En date du " & vReg.depot.dateacte & " (" + vReg.depot.natureformalite.ToString() + ") "
                        Else
                            s = "Dossier " + FluxSi.label.referenceexternedossier + " " + FluxSi.label.intituledossier + vbNewLine + "En date du " & vReg.depot.dateacte & " (" + vReg.depot.natureformalite.ToString() + ") "
                        End If
                    End If
                End If


                Dim refdepot2009 As Reference_Depot_2009Type
                refdepot2009 = MentionSi.publication.referencedepot
                s = s + "Références dépôt : " + refdepot2009.annee + " " + refdepot2009.code.ToString() + " " + refdepot2009.sequence + vbNewLine
                refdepot2009 = Nothing

                Dim datedepot2009 As Date_Depot_2009Type
                datedepot2009 = MentionSi.publication.datedepot
                ' The RTF bold group opened here is closed by the "}" below whether or not a
                ' volume follows, so the deposit date and volume appear bold. Day, month and year
                ' are printed unpadded, so the 5th of March shows as 5/3/ followed by the year.
                s = s + "{\b\insrsid1663662\charrsid1663662 " + datedepot2009.libdatedepot + " : " & datedepot2009.datedudepot.Day & "/" & datedepot2009.datedudepot.Month & "/" & datedepot2009.datedudepot.Year
                datedepot2009 = Nothing

                Dim refenlias2009 As Publication_TypeReferenceenliassement2009
                ' The volume reference is optional.
                If MentionSi.publication.referenceenliassement IsNot Nothing Then
                    refenlias2009 = MentionSi.publication.referenceenliassement
                    s = s + " Volume : " + refenlias2009.annee + " " + refenlias2009.code.ToString() + " " + refenlias2009.sequence + "}" + vbNewLine
                    refenlias2009 = Nothing
                Else
                    s += "}" + vbNewLine
                End If

                Dim lieudepot2009 As Lieu_Depot_2009Type
                lieudepot2009 = MentionSi.publication.lieudepot
                s = s + "Au SPF de  : " + lieudepot2009.nomconservation + vbNewLine
                lieudepot2009 = Nothing

                s = s + "Droits : " & MentionSi.publication.droits.montanttotaldroits & " EUR "

                s = s + "CSI : " & MentionSi.publication.droits.montantsalaires & " EUR "

                ' For radiations no line break follows TOTAL, so "Reçu" continues on the same
                ' line.
                If j = 1 Then
                    s = s + "TOTAL : " & MentionSi.publication.droits.montanttotalliquidation & " EUR "
                Else
                    s = s + "TOTAL : " & MentionSi.publication.droits.montanttotalliquidation & " EUR" + vbNewLine
                End If

                s = s + "Reçu : " + MentionSi.publication.droits.montantdurecu + vbNewLine
                s = s + MentionSi.conservateur.libconservateur & " : " & MentionSi.conservateur.prenomconservateur & " " & MentionSi.conservateur.nomconservateur

                ' The cosignatory line is only added when one is present.
                If MentionSi.cosignataire IsNot Nothing Then s = s + vbNewLine & MentionSi.cosignataire.prenomcosignataire & " " & MentionSi.cosignataire.nomcosignataire & " " & MentionSi.cosignataire.libgradecosignataire

                ' The regularisation or rejection line is only added when its label is non-empty.
                If MentionSi.publication.libregulrejet IsNot Nothing Then
                    If MentionSi.publication.libregulrejet <> "" Then
                        With MentionSi.publication
                            s = s + vbNewLine + .libregulrejet + " " & .dateregulrejet & " Réf : " + .referencedecision.annee + " " + .referencedecision.code.ToString() + " " + .referencedecision.sequence
                        End With

                    End If
                End If
            Catch ex As Exception
                WriteTrace(" Echec GetStrEtiq2009")
                WriteTraceException(ex)
            End Try
            ' The store is outside the Try, so a label that failed halfway keeps whatever text was
            ' built before the error.
            V_strEtiq(i) = s
        Next

        Return V_StrEtiq
    End Function


    ''' <summary>
    ''' Builds the single label of a 2008 flux from its first element, using the second element only
    ''' to choose the header. It returns a one-slot array.
    ''' </summary>
    Function GetStrEtiq2008(ByVal SiStr As String, ByVal aDateSigne As String) As String()
        Dim j As Integer = 0
        Dim V_strEtiq(0) As String


        Dim s As String
        s = ""
        Try
            Dim SerSi As New XmlSerializer(GetType(flux2008))
            Dim ReaderSi As New StringReader(SiStr)
            Dim FluxSi As flux2008
            FluxSi = SerSi.Deserialize(ReaderSi)

            Dim mensi As Mention_Publication_2008Type
            ' The mention is expected in element 0 and gets the same prefix-to-default namespace
            ' rewrite as the 2009 parser.
            mensi = ModXml.DeSerializeStrUtf8(FluxSi.any(0).OuterXml.Replace("v201:", "").Replace("xmlns:v201=", "xmlns="), GetType(Mention_Publication_2008Type))
            s = ""
            If FluxSi.any.Length > 1 Then
                If FluxSi.any(1).OuterXml.IndexOf("<Acte-vente") >= 0 Then
                    ' A reference under nine characters is left out of the header, which then
                    ' shows "Dossier" and the title separated by two spaces.
                    If FluxSi.label.referenceexternedossier.Length < 9 Then
                        s = "Dossier  " + FluxSi.label.intituledossier + vbNewLine + "En date du " & aDateSigne & " "
                    Else
                        s = "Dossier " + FluxSi.label.referenceexternedossier.Substring(0, 9) + " " + FluxSi.label.intituledossier + vbNewLine + "En date du " & aDateSigne & " "
                    End If
                End If
                If FluxSi.any(1).OuterXml.IndexOf("<Inscription") >= 0 Then
                    Dim vinsc As Inscription2008
                    vinsc = ModXml.DeSerializeStrUtf8(FluxSi.any(1).OuterXml, GetType(Inscription2008))
                    If FluxSi.label.referenceexternedossier.Length < 9 Then
                        s = "Dossier  " + FluxSi.label.intituledossier + vbNewLine + "En date du " & vinsc.depot.dateacte & " (" + vinsc.depot.natureformalite.ToString() + ") "
                    Else
                        s = "Dossier " + FluxSi.label.referenceexternedossier.Substring(0, 9) + " " + FluxSi.label.intituledossier + vbNewLine + "En date du " & vinsc.depot.dateacte & " (" + vinsc.depot.natureformalite.ToString() + ") "
                    End If
                End If

                If FluxSi.any(1).OuterXml.IndexOf("<Radiation") >= 0 Then
                    j = 1
                    If FluxSi.label.referenceexternedossier.Length < 9 Then
                        s = "Dossier  " + FluxSi.label.intituledossier + vbNewLine + "En date du " & aDateSigne & " "
                    Else

                        s = "Dossier " + FluxSi.label.referenceexternedossier.Substring(0, 9) + " " + FluxSi.label.intituledossier + vbNewLine + "En date du " & aDateSigne & " "
                    End If
                End If
            End If
            Dim refdepot2008 As Reference_Depot_2008Type = mensi.publication.referencedepot
            s = s + "Références dépôt : " + refdepot2008.annee + " " + refdepot2008.code.ToString() + " " + refdepot2008.sequence + vbNewLine
            refdepot2008 = Nothing

            Dim datedepot2008 As Date_Depot_2008Type = mensi.publication.datedepot
            s = s + "{\b\insrsid1663662\charrsid1663662 " + datedepot2008.libdatedepot + " : " & datedepot2008.datedudepot.Day & "/" & datedepot2008.datedudepot.Month & "/" & datedepot2008.datedudepot.Year
            datedepot2008 = Nothing
            Dim refenlias2008 As Publication_2008TypeReferenceenliassement
            If mensi.publication.referenceenliassement IsNot Nothing Then
                refenlias2008 = mensi.publication.referenceenliassement
                s = s + " Volume : " + refenlias2008.annee + " " + refenlias2008.code.ToString() + " " + refenlias2008.sequence + "}" + vbNewLine
                refenlias2008 = Nothing
            Else
                s = s + "}" + vbNewLine
            End If

            Dim lieudepot2008 As Lieu_Depot_2008Type = mensi.publication.lieudepot
            s = s + "Aux hypothèques de  : " + lieudepot2008.nomconservation + vbNewLine
            lieudepot2008 = Nothing
            s = s + "Droits : " & mensi.publication.droits.montanttotaldroits & " EUR "

            s = s + "Salaires : " & mensi.publication.droits.montantsalaires & " EUR "

            ' The radiation flag drops the line break after TOTAL, as in the 2009 parser.
            If j = 1 Then
                s = s + "TOTAL : " & mensi.publication.droits.montanttotalliquidation & " EUR "
            Else
                s = s + "TOTAL : " & mensi.publication.droits.montanttotalliquidation & " EUR" + vbNewLine
            End If

            s = s + "Reçu : " + mensi.publication.droits.montantdurecu + vbNewLine
            s = s + mensi.conservateur.libconservateur & " : " & mensi.conservateur.prenomconservateur & " " & mensi.conservateur.nomconservateur
            If mensi.cosignataire IsNot Nothing Then s = s + vbNewLine & mensi.cosignataire.prenomcosignataire & " " & mensi.cosignataire.nomcosignataire & " " & mensi.cosignataire.libgradecosignataire
            If mensi.publication.libregulrejet IsNot Nothing Then
                If mensi.publication.libregulrejet <> "" Then

                    With mensi.publication
                        s = s + vbNewLine + .libregulrejet + " " & .dateregulrejet & " Réf : " + .referencedecision.annee + " " + .referencedecision.code.ToString() + " " + .referencedecision.sequence
                    End With

                End If
            End If

        Catch ex As Exception
            WriteTrace(" Echec GetStrEtiq2008")
            WriteTraceException(ex)
        End Try
        ' Stored outside the Try, so a failure keeps the partial text, or "" if it failed before
        ' any text was built.
        V_strEtiq(0) = s

        Return V_StrEtiq
    End Function

    ''' <summary>
    ''' Builds the single label of a 2007 flux. The header comes from the act or inscription in
    ''' element 1, and the rest comes from the mention in element 0.
    ''' </summary>
    Function GetStrEtiq2007(ByVal SiStr As String, ByVal aDateSigne As String) As String()


        Dim V_strEtiq(0) As String


        Dim s As String
        s = ""
        Try
            Dim SerSi As New XmlSerializer(GetType(flux2007))
            Dim ReaderSi As New StringReader(SiStr)
            Dim FluxSi As flux2007
            FluxSi = SerSi.Deserialize(ReaderSi)

            Dim mensi As Mention_Publication_Type
            Dim st As String

            st = FluxSi.any(0).OuterXml

            st = st.Replace("v201:", "")
            ' The prefix is stripped, and both the prefixed and the default source namespace
            ' declarations are mapped to the namespace Mention_Publication_Type is bound to.
            ' Otherwise deserialization would not match its elements.
            st = st.Replace("xmlns:v201=""http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2007""", "xmlns=""http://teleactes.real.not/v2007""")
            st = st.Replace("xmlns=""http://mention_publication.flux.teleactes.copernic.finances.gouv.fr/v2007""", "xmlns=""http://teleactes.real.not/v2007""")

            mensi = ModXml.DeSerializeStrUtf8(st, GetType(Mention_Publication_Type))
            s = ""
            If FluxSi.any.Length > 1 Then
                If FluxSi.any(1).OuterXml.IndexOf("<Acte-vente") >= 0 Then
                    Dim vActevente As Actevente
                    vActevente = ModXml.DeSerializeStrUtf8(FluxSi.any(1).OuterXml, GetType(Actevente))
                    ' No length check is made here, so a dossier reference under nine characters
                    ' throws into the Catch and the stored label is "".
                    s = "Dossier " + FluxSi.label.referenceexternedossier.Substring(0, 9) + " " + FluxSi.label.intituledossier + vbNewLine + "En date du " + aDateSigne + vbNewLine
                End If
                If FluxSi.any(1).OuterXml.IndexOf("<Inscription") >= 0 Then
                    Dim vinsc As Inscription
                    vinsc = ModXml.DeSerializeStrUtf8(FluxSi.any(1).OuterXml, GetType(Inscription))
                    s = "Dossier " + FluxSi.label.referenceexternedossier.Substring(0, 9) + " " + FluxSi.label.intituledossier + vbNewLine + "En date du " & vinsc.depot.dateacte & " (" + vinsc.depot.natureformalite.ToString() + ")" + vbNewLine

                End If
            End If
            Dim ref_depot_xxxx As Publication_TypeReferencedepot = mensi.publication.referencedepot
            s = s + "Références de dépôt : " + ref_depot_xxxx.annee + " " + ref_depot_xxxx.code + " " + ref_depot_xxxx.sequence + vbNewLine
            ref_depot_xxxx = Nothing

            Dim date_depot_xxxx As Date_Depot_Type = mensi.publication.datedepot
            ' The deposit date and volume are bolded by the same RTF group as the newer formats,
            ' with no space after the colons.
            s = s + "{\b\insrsid1663662\charrsid1663662 " + date_depot_xxxx.libdatedepot + ":" & date_depot_xxxx.datedudepot.Day & "/" & date_depot_xxxx.datedudepot.Month & "/" & date_depot_xxxx.datedudepot.Year
            date_depot_xxxx = Nothing

            Dim ref_enlias_xxxx As Publication_TypeReferenceenliassement = mensi.publication.referenceenliassement
            s = s + " Volume: " + ref_enlias_xxxx.annee + " " + ref_enlias_xxxx.code + " " + ref_enlias_xxxx.sequence + "}" + vbNewLine
            ref_enlias_xxxx = Nothing

            Dim lieu_depot_xxxx As Lieu_Depot_Type = mensi.publication.lieudepot
            s = s + lieu_depot_xxxx.liblieudepot + ": " + lieu_depot_xxxx.nomconservation + vbNewLine
            lieu_depot_xxxx = Nothing

            s = s + "Droits: " & mensi.publication.droits.montanttotaldroits & " EUR "

            s = s + "Salaires: " & mensi.publication.droits.montantsalaires & " EUR" + vbNewLine

            s = s + "TOTAL: " & mensi.publication.droits.montanttotalliquidation & " EUR" + vbNewLine

            s = s + "Reçu:" + mensi.publication.droits.montantdurecu + vbNewLine

            s = s + mensi.conservateur.libconservateur + ": " + mensi.conservateur.prenomconservateur + " " + mensi.conservateur.nomconservateur

            If mensi.cosignataire IsNot Nothing Then s = s + vbNewLine + mensi.cosignataire.prenomcosignataire + " " + mensi.cosignataire.nomcosignataire + " " + mensi.cosignataire.libgradecosignataire

        Catch ex As Exception
            WriteTrace(" Echec GetStrEtiq2007")
            WriteTraceException(ex)
        End Try
        V_strEtiq(0) = s


        Return V_StrEtiq
    End Function

    ''' <summary>
    ''' Builds the single label of the oldest flux format. Unlike the newer parsers, the header uses
    ''' the dossier number and title supplied by the caller.
    ''' </summary>
    Function GetStrEtiq2005(ByVal SiStr As String, ByVal aDateSigne As String, ByVal aNumDos As String, ByVal aLibDos As String) As String()

        Dim V_strEtiq(0) As String


        Dim s As String
        s = ""
        Try
            Dim SerSi As New XmlSerializer(GetType(flux))
            Dim ReaderSi As New StringReader(SiStr)
            Dim FluxSi As flux
            FluxSi = SerSi.Deserialize(ReaderSi)

            Dim mensi As Mention_PublicationType
            ' No namespace rewriting is done for this format; the element XML is deserialized as
            ' is.
            mensi = ModXml.DeSerializeStrUtf8(FluxSi.any(0).OuterXml, GetType(Mention_PublicationType))
            s = ""
            If FluxSi.any.Length > 1 Then
                If FluxSi.any(1).OuterXml.IndexOf("<Acte-vente") >= 0 Then
                    ' A header is only produced when element 1 is an act of sale.
                    s = "Dossier " + aNumDos + " " + aLibDos + vbNewLine + "En date du " + aDateSigne + vbNewLine
                End If
            End If
            Dim ref_depot_xxxx As PublicationTypeReference_depot = mensi.publication.reference_depot
            s = s + "Références de dépôt : " + ref_depot_xxxx.annee + " " + ref_depot_xxxx.code + " " + ref_depot_xxxx.sequence + vbNewLine
            ref_depot_xxxx = Nothing

            Dim date_depot_xxxx As Date_DepotType = mensi.publication.date_depot
            s = s + "{\b\insrsid1663662\charrsid1663662 " + date_depot_xxxx.lib_date_depot + ":" & date_depot_xxxx.date_du_depot.Day & "/" & date_depot_xxxx.date_du_depot.Month & "/" & date_depot_xxxx.date_du_depot.Year
            date_depot_xxxx = Nothing

            Dim ref_enlias_xxxx As PublicationTypeReference_enliassement = mensi.publication.reference_enliassement
            s = s + " Volume: " + ref_enlias_xxxx.annee + " " + ref_enlias_xxxx.code + " " + ref_enlias_xxxx.sequence + "}" + vbNewLine
            ref_enlias_xxxx = Nothing

            Dim lieu_depot_xxxx As Lieu_DepotType = mensi.publication.lieu_depot
            s = s + lieu_depot_xxxx.lib_lieu_depot + ": " + lieu_depot_xxxx.nom_conservation + vbNewLine
            lieu_depot_xxxx = Nothing

            s = s + "Droits: " & mensi.publication.droits.montant_total_droits & " EUR "

            s = s + "Salaires: " & mensi.publication.droits.montant_salaires & " EUR" + vbNewLine

            s = s + "TOTAL: " & mensi.publication.droits.montant_total_liquidation & " EUR" + vbNewLine

            s = s + "Reçu:" + mensi.publication.droits.montant_du_recu + vbNewLine

            s = s + mensi.conservateur.lib_conservateur + ": " + mensi.conservateur.prenom_conservateur + " " + mensi.conservateur.nom_conservateur

            If mensi.cosignataire IsNot Nothing Then s = s + vbNewLine + mensi.cosignataire.prenom_cosignataire + " " + mensi.cosignataire.nom_cosignataire + " " + mensi.cosignataire.lib_grade_cosignataire
        Catch ex As Exception

        End Try

        ' Errors are swallowed without logging, and the partial or empty text is still stored.
        V_strEtiq(0) = s


        Return V_StrEtiq
    End Function

    ''' <summary>
    ''' Fetches every invoice file listed in F_envoi.xml, opens each one read-only in Word, then
    ''' offers to print them all after one print dialog.
    ''' </summary>
    Sub EditeFactures()
        Dim V_envoi As fv.F_teleenvoi
        Dim V_File As String
        Dim i As Integer

        V_envoi = ModXml.DeSerializeObject("C:\Pelvimex\Authentic\Fichiers\F_envoi.xml", GetType(fv.F_teleenvoi))

        CreateApplicationWord()
        gMonWord.Visible = True
        gMonWord.WindowState = WdWindowState.wdWindowStateNormal

        Dim lHwnd As Long
        lHwnd = gMonWord.Run("GetHwnd")

        ClassWin32Api.SetForegroundWindow(lHwnd)
        ClassWin32Api.BringWindowToTop(lHwnd)
        Dim j As Integer = V_envoi.F_etiquette.Length
        ' The upper bound j gives j + 1 slots. Only 0 to j - 1 are filled and printed.
        Dim w(j) As Document
        For i = 0 To j - 1
            V_File = V_envoi.F_etiquette(i).f_etiquette_si.Replace("\", "/")
            V_File = V_File.Substring(V_File.LastIndexOf("/") + 1)
            V_File = "C:\Pelvimex\Authentic\Fichiers\" + V_File

            ' Unlike the label routines, the remote path goes through AspFormatCheminContainers
            ' and is fetched from the DOSSIER_ENVOI zone.
            gAsp.GetFile(AspFormatCheminContainers("." + V_envoi.F_etiquette(i).f_etiquette_si.Replace("\", "/")), V_File, Asp.ModAsp.E_ASP_ZONE.DOSSIER_ENVOI, gIdAsp, False)
            Try
                w(i) = gMonWord.Documents.Open(V_File, False, True)
            Catch ex As Exception
                w(i) = gMonWord.Documents.Open(V_File, False, True, False, "", "", False, "", "", WdOpenFormat.wdOpenFormatAuto, , True, True)
            End Try
        Next


        ' With no entries, no question is asked and nothing is printed.
        If j > 0 Then
            Dim m As New MsgRao
            m.TextMsg = "Désirez-vous imprimer les factures ?"
            m.ShowDialog()
            m.Dispose()

            ' The answer is read from gRetBeforeClose after the MsgRao dialog has closed.
            If gRetBeforeClose = DialogResult.Yes Then

                Dim dg As Dialog
                dg = gMonWord.Dialogs(WdWordDialog.wdDialogFilePrint)
                Dim bol As Integer
                ' Display only shows Word's print dialog and returns -1 when it is confirmed. Each
                ' document is then printed with its own PrintOut call.
                bol = dg.Display()
                If bol = -1 Then
                    For i = 0 To j - 1
                        w(i).PrintOut()
                    Next i
                End If
            End If
        End If

    End Sub



End Module
