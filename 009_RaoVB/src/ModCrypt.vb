' Computes MD5 digests as Base64 text, either of a file's bytes or of a string encoded one byte
' per character. It also keeps a list of digests per document in a text file. The list file's path
' comes from VBGetNameLocal index 24, with "DtRep" replaced by "Md5". Each line holds a document
' reference, a tab and its digest, and lines are separated by CRLF. SetFicMd5Val updates or
' appends a line, and GetFicMd5Val reads one back.
Imports System
Imports System.IO
Imports System.Security.Cryptography

Imports Authentic.Rao.Data.IO
Imports Authentic.Rao.Aglae
Imports Authentic.Rao.Aglae.Word
Imports Authentic.Rao.Aglae.Data.IO

Imports System.Text

Module ModCrypt
    Dim log As Common.Logging.ILog = Common.Logging.LogManager.GetLogger(GetType(ModCrypt))

    ''' <summary>
    ''' Any failure, such as a missing or locked file, returns an empty string instead of throwing.
    ''' A 16-byte digest becomes 24 Base64 characters.
    ''' </summary>
    Public Function CrypterEnMD5(aFileName As String) As String

        Dim oMD5 As New MD5CryptoServiceProvider
        Dim vbTabByte(), vbTabCrypte() As Byte

        Try

            ' FileShare.ReadWrite lets the file be hashed while another process has it open for
            ' writing.
            Using vbfs As New FileStream(aFileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Using vbBin As New BinaryReader(vbfs)
                    ' CInt overflows for files above Int32.MaxValue bytes, which ends in the
                    ' empty-string result.
                    vbTabByte = vbBin.ReadBytes(CInt(vbfs.Length))
                    vbBin.Close() : vbfs.Close()
                End Using
            End Using

            vbTabCrypte = oMD5.ComputeHash(vbTabByte)
            oMD5.Clear()

            CrypterEnMD5 = System.Convert.ToBase64String(vbTabCrypte)


        Catch ex As Exception
            CrypterEnMD5 = ""
        End Try


    End Function

    Public Function CrypterEnMD5String(aBlocTxt As String) As String


        Dim oMD5 As New MD5CryptoServiceProvider
        Dim vbTabByte(), vbTabCrypte() As Byte


        Try

            'Cree un encodage iso8859-1 : chaque octet va donner un caractere
            Dim encodage As System.Text.Encoding = System.Text.Encoding.GetEncoding(28591)

            vbTabByte = encodage.GetBytes(aBlocTxt)

            vbTabCrypte = oMD5.ComputeHash(vbTabByte)
            oMD5.Clear()

            CrypterEnMD5String = System.Convert.ToBase64String(vbTabCrypte)


        Catch ex As Exception
            CrypterEnMD5String = ""
        End Try


    End Function

    Public Sub SetFicMd5Val(aDocRef As String, aMd5Str As String)

        Dim sMd5Dalvanex As String
        Dim vsTab(-1) As String
        Dim sFileClientMod As String
        Dim sMd5Path As String
        Dim viIndex, viTrouve As Integer

        Call VBGetNameLocal(sFileClientMod, gpxGlo, 24)
        sMd5Path = sFileClientMod.Replace("DtRep", "Md5")


        'lecture fichier
        sMd5Dalvanex = GetFic(sMd5Path)
        viTrouve = 0

        If sMd5Dalvanex <> "" Then

            ' CRLF is collapsed to CR so the split needs a single separator.
            sMd5Dalvanex = sMd5Dalvanex.Replace(vbCrLf, vbCr)
            vsTab = StringEx.Split(sMd5Dalvanex, vbCr, System.StringSplitOptions.None)
            For viIndex = 0 To vsTab.Length - 1
                ' Matching on the reference plus a tab keeps "12" from matching a line for "123".
                ' Every matching line is updated, not just the first.
                If vsTab(viIndex).StartsWith(aDocRef & vbTab) Then
                    Dim vsTmp As String() = StringEx.Split(vsTab(viIndex), vbTab, System.StringSplitOptions.None)
                    ' Only the second field is replaced, so any further tab-separated fields on
                    ' the line are kept.
                    vsTmp(1) = aMd5Str
                    vsTab(viIndex) = String.Join(vbTab, vsTmp)
                    viTrouve = 1
                End If
            Next
        End If

        If viTrouve = 0 Then
            ' This grows the array by one. For an empty or missing file vsTab has zero length, so
            ' it ends up with exactly one entry.
            ReDim Preserve vsTab(vsTab.Length)
            vsTab(vsTab.Length - 1) = aDocRef & vbTab & aMd5Str
        End If

        ' For example, entries "A<tab>x" and "B<tab>y" are written as "A<tab>x", CRLF, "B<tab>y",
        ' with no trailing line break.
        sMd5Dalvanex = String.Join(vbCr, vsTab)
        sMd5Dalvanex = sMd5Dalvanex.Replace(vbCr, vbCrLf)
        Call SetFic(sMd5Path, sMd5Dalvanex)
    End Sub

    Public Function GetFicMd5Val(aDocRef As String) As String

        Dim sMd5Dalvanex As String
        Dim vsTab(-1) As String
        Dim sFileClientMod As String
        Dim viIndex, viTrouve As Integer

        Call VBGetNameLocal(sFileClientMod, gpxGlo, 24)
        sMd5Dalvanex = sFileClientMod.Replace("DtRep", "Md5")


        'lecture fichier
        sMd5Dalvanex = GetFic(sMd5Dalvanex)
        If sMd5Dalvanex <> "" Then
            sMd5Dalvanex = sMd5Dalvanex.Replace(vbCrLf, vbCr)
            vsTab = StringEx.Split(sMd5Dalvanex, vbCr, System.StringSplitOptions.None)
            viTrouve = 0
            For viIndex = 0 To vsTab.Length - 1
                ' The first matching line wins. The result is the second tab-separated field.
                If vsTab(viIndex).StartsWith(aDocRef & vbTab) Then
                    Dim vsTmp As String() = StringEx.Split(vsTab(viIndex), vbTab, System.StringSplitOptions.None)
                    GetFicMd5Val = vsTmp(1)
                    Exit Function
                End If
            Next
        End If

        ' An empty string means either the list file is empty or missing, or no line matches the
        ' reference.
        GetFicMd5Val = ""
    End Function

End Module
