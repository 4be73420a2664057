Imports System.IO
Imports System.Net


''' <summary>
''' Downloads the body of an HTTP response either as bytes or as 16-bit values widened to Int32, and
''' can save the bytes to a local file. importHTTP calls GetHttpFicByte, which opens the response
''' and passes its stream and declared Content-Length to ReadIntByte. GetHttpFicInt32 follows the
''' same path through ReadInt32S. Backslashes in the address become forward slashes first, and the
''' callers swallow errors, so a failed download yields Nothing or an empty file rather than an
''' exception.
''' </summary>
Module ModHTTP
    Sub importHTTP(ByVal aHttpFile As String, ByVal ficdest As String)
        aHttpFile = aHttpFile.Replace("\", "/")
        Try
            ' The destination is created or truncated before the download starts, so a failure,
            ' which is swallowed below, leaves an empty file behind.
            Using stream As System.IO.Stream = File.Open(ficdest, FileMode.Create)
            Dim binWriter As New BinaryWriter(stream)
            Dim st() As Byte
            st = GetHttpFicByte(aHttpFile)
            For Each aL0 As Byte In st
                binWriter.Write(aL0)
            Next
            End Using
        Catch ex As Exception
        End Try
    End Sub

    Function GetHttpFicInt32(ByVal aRefAddr As String) As Int32()
        'cette fonction me permet de récupérer un fichier qui en réalité est le résultat d'un appel HTTP à partir d'un serveur
        Try
            aRefAddr = aRefAddr.Replace("\", "/")
            Dim objRequest As HttpWebRequest = DirectCast(
                WebRequest.Create(aRefAddr), HttpWebRequest)
            ' Requests go through a proxy on port 80 of the local host; the True argument bypasses
            ' it for local addresses.
            objRequest.Proxy = New System.Net.WebProxy("http://127.0.0.1:80", True)
            Dim objResponse As HttpWebResponse = DirectCast(
                objRequest.GetResponse(), HttpWebResponse)
            Dim binReader As New BinaryReader(objResponse.GetResponseStream())
            GetHttpFicInt32 = ReadInt32S(binReader, objResponse.ContentLength)
            binReader.Close()
        Catch ex As Exception
        End Try
    End Function

    Function ReadInt32S(ByVal aBinFic As BinaryReader, ByVal aLength As Int64) As Int32()
        Dim lByte() = New Byte(aLength - 1) {}
        ' Each value takes two bytes, so a 6-byte body gives 3 entries.
        Dim lInt32() As Int32 = New Int32(aLength \ 2 - 1) {}
        Dim i As Integer = 0
        Dim c As Integer
        ' Read may return fewer bytes than requested, so i advances by the count actually read
        ' until it reaches aLength - 1.
        While i < aLength - 1
            c = aBinFic.Read(lByte, i, aLength - i)
            i = i + c
        End While
        Try
            i = -2
            ' The loop has no exit condition of its own: it runs until an index passes the end of
            ' either array and the Catch stops it. Each pair is read in the machine's byte order,
            ' so on a little-endian machine the bytes 0x01, 0x02 give 513.
            Do
                i = i + 2
                lInt32(i \ 2) = Convert.ToInt32(BitConverter.ToUInt16(lByte, i))
            Loop
        Catch ex As Exception
        End Try
        Return lInt32
    End Function

    Function GetHttpFicByte(ByVal aRefAddr As String) As Byte()
        'cette fonction me permet de récupérer un fichier qui en réalité est le résultat d'un appel HTTP à partir d'un serveur
        Try
            aRefAddr = aRefAddr.Replace("\", "/")
            Dim objRequest As HttpWebRequest = DirectCast(
                WebRequest.Create(aRefAddr), HttpWebRequest)
            objRequest.Proxy = New System.Net.WebProxy("http://127.0.0.1:80", True)
            Using objResponse As HttpWebResponse = DirectCast(
                objRequest.GetResponse(), HttpWebResponse)
            Dim binReader As New BinaryReader(objResponse.GetResponseStream())
            ' If any step fails, the Catch leaves the result unassigned and the function returns
            ' Nothing.
            GetHttpFicByte = ReadIntByte(binReader, objResponse.ContentLength)
            binReader.Close()
            End Using
        Catch
        End Try
    End Function

    Function ReadIntByte(ByVal aBinFic As BinaryReader, ByVal aLength As Int64) As Byte()
        Dim lByte() = New Byte(aLength - 1) {}

        Dim i As Integer = 0
        Dim c As Integer
        ' Keeps reading until all aLength bytes have arrived, because one Read can deliver only
        ' part of the body.
        While i <= aLength - 1
            c = aBinFic.Read(lByte, i, aLength - i)
            ' A zero count means the stream ended before Content-Length bytes arrived, so the
            ' partial buffer is discarded by throwing.
            If c = 0 Then Throw New EndOfStreamException()
            i = i + c
        End While
        Return lByte
    End Function
End Module
