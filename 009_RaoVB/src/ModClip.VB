Imports Authentic.Windows.Forms '// 03/11/2021
Imports System.Xml.Serialization
Imports System.Threading
Imports System.Windows.Forms
Imports Common.Logging

Module ModClip
    Dim log As ILog = LogManager.GetLogger(GetType(ModClip))

    Public gRaoPasteTab As Boolean = False '// Ajout 09/02/2018

Public Function EcritClip(ByVal BlocRtf As String) As Integer
    '// Ecrit BlocRTF dans le presse papier.

        Dim aDataObject As DataObject

    aDataObject = New DataObject
        Try
            aDataObject.SetData(DataFormats.Rtf, False, BlocRtf)

            ClipboardSetDataObjectSecure(aDataObject, False)

            Dim dataObj As IDataObject = ClipboardGetDataObjectSecure()

            If dataObj.GetDataPresent(DataFormats.Rtf) Then
                Return 0

            End If
            Return 1
        Catch ex As Exception
            WriteTraceException(ex)

            MsgBoxTrace("Impossible d'écrire dans le presse papier")
            GoTo FinErr

        End Try


FinErr:
    Return 1

End Function

Public Function LitClip() As String
    '// Lecture du clipboard
    Dim ptr As IntPtr
    Dim Texte As String = ""
    Dim ret As Integer

        Dim datob As DataObject
        datob = New DataObject

        Try
            datob = ClipboardGetDataObjectSecure()
            Texte = datob.GetData(DataFormats.Rtf, True)
        Catch ex As Exception
            WriteTraceException(ex)

            MsgBoxTrace("Impossible de lire le presse papier")
        End Try

    Return texte
End Function


Function RaoPaste(ByVal aDocName As String, ByVal aUndo As Integer, Optional ByVal aForceOri As Integer = 0) As Integer

    ' // Appel de la macro RaoPaste défini dans RaoBase.

    If gNewUserWindowActive Then
        Return RaoPasteUserWindow(aDocName, aUndo)
    End If

    If gRaoPasteTab Then '// Ajout 09/02/2018
        If gMonWord.Application.Version = "15.0" Or gMonWord.Application.Version = "16.0" Then
            Return RaoPasteTab(aDocName, aUndo)
        End If

    End If

    If gPolice = 0 Or aForceOri = 1 Then
        Return gMonWord.Run("RaoPaste", aDocName, aUndo)
    Else
        Dim VerifRaoPaste As Integer
        Dim Essais As Integer = 0

        Do
            VerifRaoPaste = gMonWord.Run("RaoPasteOri", aDocName, aUndo)
            Essais += 1
        Loop While VerifRaoPaste <> 0 And Essais < 5

        Return VerifRaoPaste
    End If

End Function

Function RaoPasteUserWindow(ByVal aDocName As String, ByVal aUndo As Integer, Optional ByVal aForceOri As Integer = 0) As Integer

    ' // Appel de la macro RaoPaste défini dans RaoBase.


    If gPolice = 0 Or aForceOri = 1 Then
        WriteTrace("RaoPasteUserWindow")
        Return gMonWord.Run("RaoPasteUserWindow", aDocName, aUndo)
    Else
        Dim VerifRaoPaste As Integer
        Dim Essais As Integer = 0

        Do
            VerifRaoPaste = gMonWord.Run("RaoPasteOri", aDocName, aUndo)
            Essais += 1
        Loop While VerifRaoPaste <> 0 And Essais < 5

        Return VerifRaoPaste
    End If

End Function

Function RaoPasteTab(ByVal aDocName As String, ByVal aUndo As Integer) As Integer
    WriteTrace("RaoPasteTab")

    Dim VerifRaoPaste As Integer

    VerifRaoPaste = gMonWord.Run("RaoPaste2013Tab", aDocName, aUndo)
    gRaoPasteTab = False
    Return VerifRaoPaste

End Function

<System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions>
Public Function ClipboardGetDataObjectSecure() As DataObject
    Dim ptrData As DataObject = Nothing
    Dim intCount As Integer = 5

    Do While intCount > 0
        Try
            ptrData = Clipboard.GetDataObject()
            intCount = 0
        Catch ex As Exception
            intCount -= 1
            WriteTrace("ClipboardGetDataObjectSecure echec " & (5 - intCount) & " : " & ex.Message)
            Application.DoEvents()
            Thread.Sleep(100)
        End Try
    Loop

    If ptrData Is Nothing AndAlso intCount = 0 Then WriteTrace(" Echec ClipboardGetDataObjectSecure()")

    Return ptrData
End Function

<System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions>
Public Sub ClipboardSetDataObjectSecure(ByVal data As Object, ByVal copy As Boolean)

    Dim intCount As Integer = 5

    ' Mono's clipboard carries RTF as ASCII text: the other characters go as the RTF escapes that
    ' Windows' ANSI copy stands for ("\'e0" for "à").
    Dim lData As DataObject = TryCast(data, DataObject)
    If lData IsNot Nothing AndAlso lData.GetDataPresent(DataFormats.Rtf) Then
        Dim lRtf As New System.Text.StringBuilder
        For Each c As Char In CStr(lData.GetData(DataFormats.Rtf))
            Dim lOctets() As Byte = System.Text.Encoding.GetEncoding(1252).GetBytes(c)
            If AscW(c) < 128 Then
                lRtf.Append(c)
            ElseIf System.Text.Encoding.GetEncoding(1252).GetString(lOctets) = c Then
                lRtf.Append("\'" & lOctets(0).ToString("x2"))
            Else
                lRtf.Append("\u" & (AscW(c) - If(AscW(c) > 32767, 65536, 0)) & "?")
            End If
        Next
        lData.SetData(DataFormats.Rtf, lRtf.ToString())
    End If

    Do While intCount > 0

        Try

            Clipboard.SetDataObject(data, copy)

            intCount = 0

        Catch ex As Exception

            intCount -= 1

            WriteTrace("ClipboardSetDataObjectSecure echec " & (5 - intCount) & " : " & ex.Message)

            Application.DoEvents()

            Thread.Sleep(50)

        End Try

    Loop

End Sub


End Module
