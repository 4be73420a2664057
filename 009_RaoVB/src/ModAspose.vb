' Loads the Aspose.Words license from a fixed local file, tracing any failure instead of throwing
' it. Test writes a one-line document to a fixed path, and TestOuverture reopens that same file.
Imports System.Reflection
Imports Common.Logging

Module ModAspose

    Private log As Common.Logging.ILog = Common.Logging.LogManager.GetLogger(GetType(ModAspose))

    Public Sub InitAspose()
        ModTrace.WriteTrace("InitAspose")
        Try
            Dim lLic As New Aspose.Words.License
            lLic.SetLicense("C:\Pelvimex\Authentic\exe\Aspose.Words.Product.Family.lic")
            ' Building an empty document inside the Try means any error it raises is traced, not
            ' passed to the caller.
            Dim doc As New Aspose.Words.Document
        Catch ex As Exception
            ModTrace.WriteTrace("ERREUR lors de l'initialisation Aspose")
            ModTrace.WriteTraceException(ex)
        End Try

    End Sub

    Public Sub Test()
        Dim doc As New Aspose.Words.Document()
        Dim builder As New Aspose.Words.DocumentBuilder(doc)
        builder.Writeln("Hello World!")
        doc.Save("C:\Pelvimex\Authentic\Fichiers\TestAspose.doc")
    End Sub


    ''' <summary>
    ''' Test must run first to create the file this opens.
    ''' </summary>
    Public Sub TestOuverture()
        Dim doc As New Aspose.Words.Document("C:\Pelvimex\Authentic\Fichiers\TestAspose.doc")

    End Sub

End Module
