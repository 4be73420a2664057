Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Common.Logging

''' <summary>
''' The mention dialog in use, and the loaders of its seller and property lists, read from the deed
''' engine (class 1: the parties and properties sold).
''' </summary>
Module ModMention

    Private log As ILog = LogManager.GetLogger(GetType(ModMention))

    Public gDialMention As ModMentionDial

    Public Sub ChargerIntervenants()
        Dim lTabVar As New XVBCTABVARIABLE
        GetTabIntervenantOfClasse(lTabVar, gpxGlo, 1)
        AjouterLibelles(lTabVar, gDialMention.CbVendeur)
    End Sub

    Public Sub ChargerImmeubles()
        Dim lTabVar As New XVBCTABVARIABLE
        GetTabBienOfClasse(lTabVar, gpxGlo, 1)
        AjouterLibelles(lTabVar, gDialMention.CbImm)
    End Sub

    ''' <summary>
    ''' The engine fills a table of variables (four pointers each), whose names are "NNN label"; the label from
    ''' character 4 goes into the list and every string and the table are freed.
    ''' </summary>
    Private Sub AjouterLibelles(ByVal pTabVar As XVBCTABVARIABLE, ByVal pListe As ComboBox)
        For i As Integer = 0 To pTabVar.VbNbVar - 1
            Dim lPtr As IntPtr = Marshal.ReadIntPtr(pTabVar.VbTabVar, i * 4 * IntPtr.Size)
            Dim lLib As String = Marshal.PtrToStringAnsi(lPtr)
            pListe.Items.Add(If(lLib.Length > 4, lLib.Substring(4), lLib))
            If Not lPtr.Equals(IntPtr.Zero) Then Marshal.FreeCoTaskMem(lPtr)
        Next
        If Not pTabVar.VbTabVar.Equals(IntPtr.Zero) Then Marshal.FreeCoTaskMem(pTabVar.VbTabVar)
    End Sub

    ''' <summary>
    ''' EDITMENTION: the deed (Fparam.txt type 25) shown in ModMentionDial, with the parties and
    ''' properties of class 1 in its lists and the mentions already written for it
    ''' (AC_n_Mentions.txt) in gTabPVI; on OK the exemption mentions chosen are written with the
    ''' deed's other mentions (ModXml.WriteMention). 0 on OK, 1 when cancelled or without a deed.
    ''' </summary>
    Public Function EditMention() As Integer
        Dim lActe As String = GetFichierActe()
        If lActe = "" Then Return 1
        InitGlo(1)

        Dim lMentions As String = Path.GetFileNameWithoutExtension(lActe) & "_Mentions.txt"
        SDosFileRecupFtp(lMentions)
        For Each m As Match In Regex.Matches(ModFile.GetFic("C:\Pelvimex\Authentic\Fichiers\" & lMentions), "<(PVI|TFCTC|TCTNRC)\.(\d+)>(.*?)</\1\.\2>", RegexOptions.Singleline)
            Dim i As Integer = CInt(m.Groups(2).Value) - 1
            Select Case m.Groups(1).Value
                Case "PVI"
                    gTabPVI = PlacerMention(gTabPVI, i, m.Groups(3).Value)
                Case "TFCTC"
                    gTabTFCTC = PlacerMention(gTabTFCTC, i, m.Groups(3).Value)
                Case "TCTNRC"
                    gTabTCTNRC = PlacerMention(gTabTCTNRC, i, m.Groups(3).Value)
            End Select
        Next

        gDialMention = New ModMentionDial
        gDialMention.DialMentionRtf = ModFile.GetFic(lActe)
        ' Once the lists are loaded, each seller has a place for his mention.
        AddHandler gDialMention.Load, Sub()
                                          If gTabPVI.Length < gDialMention.gNbVendeur Then ReDim Preserve gTabPVI(gDialMention.gNbVendeur - 1)
                                      End Sub
        Dim lReponse As DialogResult = gDialMention.ShowDialog()
        gDialMention.Dispose()
        If lReponse <> DialogResult.OK Then Return 1
        WriteMention()
        Return 0
    End Function

    ''' <summary>The mentions with pTexte at pIndex, the array grown as needed.</summary>
    Private Function PlacerMention(ByVal pMentions() As String, ByVal pIndex As Integer, ByVal pTexte As String) As String()
        If pMentions Is Nothing Then pMentions = New String() {}
        If pMentions.Length <= pIndex Then ReDim Preserve pMentions(pIndex)
        pMentions(pIndex) = pTexte
        Return pMentions
    End Function
End Module
