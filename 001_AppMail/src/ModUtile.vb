' Offers helpers that convert a document through a hidden Word instance and save or load objects
' as XML files. Serialization failures are traced through WriteTraceException instead of being
' raised to the caller.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Module ModUtile
    Public WithEvents gMonWord As Word.Application
    Public gMonDoc As Word.Document

    'conversion en pdf
    ''' <summary>
    ''' Conversion Rtf ou Doc en PDF en utilisant Word (nécessite Word installé sur le poste)
    ''' </summary>
    ''' <param name="pRepOri">Chemin du fichier à convertir</param>
    ''' <param name="pFicDest">nom du fichier PDF en sortie</param>
    ''' <remarks></remarks>
    Public Sub FORMAT2PDF(ByVal pRepOri As String, ByVal pFicDest As String, ByVal pFmt As Integer)
        ' Late binding starts a new hidden Word instance on every call, and it is quit again at
        ' the end.
        gMonWord = CreateObject("Word.Application")
        gMonWord.Visible = False
        gMonDoc = gMonWord.Documents.Open(pRepOri)

        ' The output is written into a fixed folder under the name pFicDest; CObj makes this call
        ' late-bound.
        CObj(gMonDoc).ExportAsFixedFormat("C:\Pelvimex\Authentic\Fichiers\" & pFicDest, 17)

        ' The document is closed before Quit, so Word ends without an open document.
        gMonDoc.Close()
        gMonWord.Quit()

    End Sub


    'fonction Serialiser
    Public Sub Serialiser(ByVal pFichier As String, ByVal pType As System.Type, ByVal pObjet As Object)
        WriteTrace("Serialiser")
        Dim vSerialiseur As New XmlSerializer(pType)
        ' FileMode.Create truncates an existing file before anything is written.
        Dim vFluxXML As FileStream = System.IO.File.Open(pFichier, FileMode.Create)
        Dim vStreamW As StreamWriter = New StreamWriter(vFluxXML)
        Dim vParamSerialisation As New XmlTextWriter(vStreamW)
        vParamSerialisation.Formatting = Formatting.Indented

        Try
            vSerialiseur.Serialize(vParamSerialisation, pObjet)
            vStreamW.Flush()
            vStreamW.Close()
        Catch ex As Exception
            ' Errors are only traced, so the caller cannot detect failure and the file may be left
            ' empty or partly written.
            WriteTraceException(ex)
        Finally
            vStreamW.Close()
        End Try
    End Sub


    'fonction Deserialiser
    Public Function Deserialiser(ByVal pFichier As String, ByVal pType As System.Type) As Object
        WriteTrace("Deserialiser")
        Dim vDeserialiseur As New XmlSerializer(pType)
        Dim vFluxXML As FileStream
        Dim vStreamR As StreamReader = Nothing

        Try
            vFluxXML = System.IO.File.Open(pFichier, FileMode.Open)
            vStreamR = New StreamReader(vFluxXML)
            ' The caller must cast the result to pType; Finally still closes the reader after this
            ' Return.
            Return vDeserialiseur.Deserialize(vStreamR)
        Catch ex As Exception
            WriteTraceException(ex)
            ' A missing file or invalid XML gives Nothing instead of an exception.
            Return Nothing
        Finally
            If vStreamR IsNot Nothing Then
                vStreamR.Close()
            End If
        End Try
    End Function

End Module
