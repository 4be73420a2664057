Imports Common.Logging
Module ModClausesSuppr

#Region "Déclarations"
    Private log As ILog = LogManager.GetLogger(GetType(ModClausesSuppr)) 'Definition du Logger
    ''' <summary>
    ''' Parallel arrays: entry i of gTabXorClausesSuppr is the checksum for key i of
    ''' gTabClausesSuppr. Both start empty and grow by one per new key.
    ''' </summary>
    Public gTabClausesSuppr(-1) As String       ' La référence pour savoir si c'est la première fois qu'on la vire
    Public gTabXorClausesSuppr(-1) As String
#End Region

    Public Sub GetMd5ClauseSuppr(aNomClause As String, aBlocRtf As String, asNomMenu As String, aiIndexe As Integer)
        Dim i As Integer
        ' Key example: menu "M", index 3, clause "C" gives "M-3-C".
        i = Array.IndexOf(gTabClausesSuppr, asNomMenu & "-" & aiIndexe & "-" & aNomClause)
        ' Only the first deletion of a key is recorded; later calls keep the first checksum.
        If i = -1 Then
            ReDim Preserve gTabClausesSuppr(gTabClausesSuppr.Length)
            ReDim Preserve gTabXorClausesSuppr(gTabXorClausesSuppr.Length)
            gTabClausesSuppr(gTabClausesSuppr.Length - 1) = (asNomMenu & "-" & aiIndexe & "-" & aNomClause)
            gTabXorClausesSuppr(gTabXorClausesSuppr.Length - 1) = GetMdXorRtf(aBlocRtf)
        End If
    End Sub

#Region "GetMdXorRtf"
    '---------------------------------------------------------------
    'Procédure GetMdXorRtf
    '---------------------------------------------------------------
    '11/06/2012
    'Mars 2016 - Non pas le MD5 mais juste XOR en distinguant les propriétaires
    Public Function GetMdXorRtf(aBlocRtf As String) As String
        Dim aChaine As String
        Dim llChaineXor As Integer
        ' Created once and reused for every conversion.
        If gRtfBox Is Nothing Then
            gRtfBox = New Windows.Forms.RichTextBox
        End If
        gRtfBox.Rtf = aBlocRtf
        aChaine = gRtfBox.Text    '  De sorte que aChaine ne contient pas la mise en forme ... ("a")
        ' Formatting and whitespace are dropped so only text edits change the checksum. A lone
        ' vbCr is not removed.
        aChaine = aChaine.Replace(" ", "").Replace(vbTab, "").Replace(vbCrLf, "").Replace(vbLf, "")
        Dim lMd5 As New System.Text.StringBuilder(aChaine)
        llChaineXor = VBCStrSum(lMd5)
        ' The Integer sum is returned as its decimal string, so checksums compare as strings.
        GetMdXorRtf = llChaineXor
    End Function
#End Region


    Public Function CtrlMd5ClauseSuppr(aNomClause As String, aBlocRtf As String, asNomMenu As String, aiIndexe As Integer) As Integer
        Dim lMdXor As String
        Dim i As Integer
        i = Array.IndexOf(gTabClausesSuppr, aNomClause)
        If i >= 0 Then      'C'est une clause supprimée qu'on va potentiellement remettre d'origine
            lMdXor = GetMdXorRtf(aBlocRtf)
            ' Returns 0 only when the text is unchanged. On a change the new checksum replaces the
            ' stored one, so a second call with the same text returns 0.
            If gTabXorClausesSuppr(i) = lMdXor Then
                CtrlMd5ClauseSuppr = 0
            Else
                gTabXorClausesSuppr(i) = lMdXor
                CtrlMd5ClauseSuppr = 1  '  On peut remettre la clause mais avec modification ajustée
            End If
        Else    'C'est une clause pas encore supprimée et qu'on pourrait donc supprimer donc pas de retouche
            CtrlMd5ClauseSuppr = 1  '  On peut enlever la clause
        End If
    End Function


End Module
