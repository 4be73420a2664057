Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word

Imports System.IO
Imports Authentic.Rao.Aglae

Module ModFacture
    Private log As Common.Logging.ILog = Common.Logging.LogManager.GetLogger(GetType(ModFacture))
    ''' <summary>
    ''' Each send-list entry that yields text takes one [ETIQUETTE] tag of Etiquette.rtf, and the
    ''' sheet grows when its tags run out. The file is rewritten in place before Word opens it.
    ''' </summary>
    Public Sub EditeFacture()

        Dim lStream As Stream
        Dim lFoName As String
        Dim lSiName As String
        Dim lDocModele As Microsoft.Office.Interop.Word.Document
        Dim lJobId As Long

        '
        'ajout gestion du multi modeles
        'extraction formule 2007 ou 2009 et/ou multi modele de l'étiquette
        Dim lEtiquetteContent As F_teleenvoi = ModXml.DeSerializeObject("C:\Pelvimex\Authentic\Fichiers\F_envoi.xml", GetType(F_teleenvoi))
        '
        lSiName = "C:\Pelvimex\Authentic\Fichiers\Etiquette.rtf"

        gRaoFileProvider.EtudeProvider.GetModeleEtiquette(True)

        lStream = System.IO.File.Open(lSiName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)



        Dim lStrSi As String
        ' Code page 28591 (Latin-1) maps each byte to one char, so the RTF bytes read here come
        ' back unchanged when written with the same encoding below.
        Dim lStreamReader As New System.IO.StreamReader(lStream, System.Text.Encoding.GetEncoding(28591))
        lStrSi = lStreamReader.ReadToEnd
        lStreamReader.Close()

        Dim lPosIniTag As Integer
        Dim lPosIniChamp As Integer
        Dim lPosFinChamp As Integer

        ' lStrOld spans from just after the "}" that follows the first tag through the "}" that
        ' follows the second tag. Each inserted copy therefore brings exactly one fresh
        ' [ETIQUETTE]. The file must hold at least two tags, or these IndexOf calls return -1 and
        ' the Substring fails.
        lPosIniTag = lStrSi.IndexOf("[ETIQUETTE]")
        lPosIniChamp = lStrSi.IndexOf("}", lPosIniTag) + 1

        lPosFinChamp = lStrSi.IndexOf("[ETIQUETTE]", lPosIniChamp)
        lPosFinChamp = lStrSi.IndexOf("}", lPosFinChamp)

        Dim lStrOld As String = lStrSi.Substring(lPosIniChamp, lPosFinChamp - lPosIniChamp + 1)
        Dim i As Integer
        Dim j As Integer
        '
        'ajout gestion du multi modeles

        Dim lFoNew As String

        For i = 0 To lEtiquetteContent.F_etiquette.Length - 1
            lFoName = lEtiquetteContent.F_etiquette(i).f_etiquette_si.Replace("\", "/")

            ' Only the last path segment is kept, so "a\b\x.xml" is saved locally as
            ' C:\Pelvimex\Authentic\Fichiers\x.xml. Two entries with the same file name overwrite
            ' each other.
            lFoName = lFoName.Substring(lFoName.LastIndexOf("/") + 1)
            lFoName = "C:\Pelvimex\Authentic\Fichiers\" & lFoName
            Dim lSiNameAsp As String = ModAsp.AspFormatCheminContainers("." & lEtiquetteContent.F_etiquette(i).f_etiquette_si.Replace("\", "/"))
            ModAsp.gAsp.GetFile(lSiNameAsp, lFoName, Asp.ModAsp.E_ASP_ZONE.RAO_XML, gIdAsp, False)
            lFoNew = GetStrFacture(lFoName, lEtiquetteContent.F_etiquette(i).f_etiquette_datesigne, lEtiquetteContent.F_etiquette(i).f_etiquette_numdos, lEtiquetteContent.F_etiquette(i).f_etiquette_libdos)

            ' The invoice's text takes the first free [ETIQUETTE] of the sheet; when none is left, a
            ' copy of the field goes in before the last row's closing \pard, as the labels do.
            If lFoNew <> "" Then
                lPosIniTag = lStrSi.IndexOf("[ETIQUETTE]")
                If lPosIniTag < 0 Then
                    j = lStrSi.LastIndexOf("\pard", lStrSi.LastIndexOf("\lastrow"))
                    lStrSi = lStrSi.Insert(j, lStrOld)
                    lPosIniTag = lStrSi.IndexOf("[ETIQUETTE]")
                End If
                ' 11 is the length of "[ETIQUETTE]". Line breaks in the label become RTF "\par "
                ' so each line stays a paragraph in the cell.
                lStrSi = lStrSi.Remove(lPosIniTag, 11).Insert(lPosIniTag, lFoNew.Replace(vbCrLf, "\par "))
            End If
        Next
        RtfFindStr(lStrSi, "[ETIQUETTE]", "")

        ' FileMode.Create truncates the file, so no bytes from a longer earlier version remain
        ' after the new text.
        lStream = System.IO.File.Open(lSiName, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.ReadWrite)
        Dim lStreamWriter As New System.IO.StreamWriter(lStream, System.Text.Encoding.GetEncoding(28591))
        lStreamWriter.Write(lStrSi)
        lStreamWriter.Close()

        CreateApplicationWord()
        gMonWord.Visible = True
        gMonWord.WindowState = Microsoft.Office.Interop.Word.WdWindowState.wdWindowStateNormal
        ' Runs the Word macro GetHwnd and uses its return value as the window handle to bring Word
        ' to the front.
        lJobId = gMonWord.Run("GetHwnd")
        '
        ClassWin32Api.SetForegroundWindow(lJobId)
        ClassWin32Api.BringWindowToTop(lJobId)
        '

        Try
            ' If the plain read-only open throws, the sheet is opened again with OpenAndRepair and
            ' explicit empty passwords.
            lDocModele = gMonWord.Documents.Open(lSiName, False, True)
            gMonDoc = lDocModele
        Catch e As Exception
            lDocModele = gMonWord.Documents.Open(FileName:=lSiName,
                                                 ConfirmConversions:=False,
                                                 ReadOnly:=True,
                                                 AddToRecentFiles:=False,
                                                 PasswordDocument:="",
                                                 PasswordTemplate:="",
                                                 Revert:=False,
                                                 WritePasswordDocument:="",
                                                 WritePasswordTemplate:="",
                                                 Format:=Microsoft.Office.Interop.Word.WdOpenFormat.wdOpenFormatAuto,
                                                 Visible:=True,
                                                 OpenAndRepair:=True)
            gMonDoc = lDocModele

        End Try

    End Sub
    ''' <summary>
    ''' Returns label text only for files containing "/v2009". For any other file, or a read failure
    ''' (which is logged), the function ends without a value and returns Nothing. VB's &lt;&gt;
    ''' treats Nothing as "", so EditeFacture skips that entry.
    ''' </summary>
    Public Function GetStrFacture(ByVal aSiName As String, ByVal aDateSigne As String, ByVal aNumDos As String, ByVal aLibDos As String) As String
        Dim lStrSi As String
        Dim lStrFo As String = ""

        Dim lFoStream As Stream

        Dim lStreamReader As System.IO.StreamReader
        Try
            lFoStream = System.IO.File.Open(aSiName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
            lStreamReader = New System.IO.StreamReader(lFoStream, System.Text.Encoding.UTF8)
            lStrSi = lStreamReader.ReadToEnd
            lStreamReader.Close()

            If lStrSi.IndexOf("/v2009") >= 0 Then
                GetStrFacture = GetStrFacture2009(lStrSi, aDateSigne)
                Exit Function
            End If
        Catch ex As Exception
            WriteTrace(" Echec GetStrFacture")
            WriteTraceException(ex)
        End Try

    End Function
    ''' <summary>
    ''' The first Any element is the invoice and the second is the attached act. The act's kind sets
    ''' the label: Acte-vente and Radiation use aDateSigne, while Inscription uses the deposit's act
    ''' date and the formality nature.
    ''' </summary>
    Public Function GetStrFacture2009(ByVal SiStr As String, ByVal aDateSigne As String) As String
        Dim lXmlSerializer As Xml.Serialization.XmlSerializer
        Dim lStream As IO.Stream
        Dim lStringReader As IO.StringReader
        Dim vFlux2009 As flux2009

        Dim lStrFa As String
        Dim lPubliee As Integer = 0
        lStrFa = ""
        Try
            lXmlSerializer = New Xml.Serialization.XmlSerializer(GetType(flux2009))
            lStringReader = New IO.StringReader(SiStr)
            vFlux2009 = lXmlSerializer.Deserialize(lStringReader)

            Dim lPublication_Logique As Facture_Dematerialisee_2009Type
            ' Dropping the "v201:" prefix and turning its declaration into the default namespace
            ' lets the invoice type deserialize without a prefixed schema.
            lPublication_Logique = ModXml.DeSerializeStrUtf8(vFlux2009.Any(0).OuterXml.Replace("v201:", "").Replace("xmlns:v201=", "xmlns="), GetType(Facture_Dematerialisee_2009Type))
            '

            lStrFa = ""
            If vFlux2009.Any.Length > 1 Then
                'on alimente les variables concernant le rattachement
                If vFlux2009.Any(1).OuterXml.IndexOf("<Acte-vente") >= 0 Then
                    ' With reference "123456789AB" and title "T", this gives "Dossier 123456789
                    ' T", a line break, then "En date du " and the signing date with another line
                    ' break. A reference shorter than 9 chars throws here.
                    lStrFa = "Dossier " & vFlux2009.label.referenceexternedossier.Substring(0, 9) & " " & vFlux2009.label.intituledossier & vbCrLf & "En date du " & aDateSigne & vbCrLf
                End If

                If vFlux2009.Any(1).OuterXml.IndexOf("<Inscription") >= 0 Then
                    Dim Inscription As Inscription2009

                    Inscription = ModXml.DeSerializeStrUtf8(vFlux2009.Any(1).OuterXml, GetType(Inscription2009))
                    lStrFa = "Dossier " & vFlux2009.label.referenceexternedossier.Substring(0, 9) & " " & vFlux2009.label.intituledossier & vbCrLf & "En date du " & Inscription.depot.dateacte & " (" & Inscription.depot.natureformalite.ToString & ")" & vbCrLf
                End If

                ' The checks run in order, so a later match overwrites an earlier one. The
                ' Radiation text ends with a space and no line break.
                If vFlux2009.Any(1).OuterXml.IndexOf("<Radiation") >= 0 Then
                    lPubliee = 1
                    lStrFa = "Dossier " & vFlux2009.label.referenceexternedossier.Substring(0, 9) & " " & vFlux2009.label.intituledossier & vbCrLf & "En date du " & aDateSigne & " "
                End If
            End If

        Catch ex As Exception
            WriteTrace(" Echec GetStrFacture2009")
            WriteTraceException(ex)
        End Try
        ' After a logged exception, this returns whatever lStrFa last held, which is "" if no
        ' branch had assigned it.
        Return lStrFa
    End Function

End Module
