' Sets up a shared Aglae provider and routes creation of a product sub-document by a one-letter
' type code. The provider is created once and stored in gRaoAglaeProvider, so later calls reuse
' it.
#Region "Imports"

Imports Aspose.Words
Imports Aspose.Words.Tables
Imports Authentic.Rao
Imports Authentic.Rao.Aglae
Imports Authentic.Rao.Word.ModDalvanex
Imports Authentic.Utile
Imports Authentic.Word

Imports Excel = Microsoft.Office.Interop.Excel
Imports Word = Microsoft.Office.Interop.Word

#End Region 'Imports

Partial Module ModSProd
    Public Sub SProdInitAglae(ByVal SProdDocMan As DocManager, ByVal isAglaeActe As Boolean)
        ' Only the first call builds the provider, so later calls keep the first call's document
        ' manager and isAglaeActe value.
        If gRaoAglaeProvider Is Nothing Then
            Dim aDocDalvanex = New ModDalvanex(SProdDocMan)
            gRaoAglaeProvider = New RaoAglaeProvider(isAglaeActe, SProdDocMan.WordManager, SProdDocMan, aDocDalvanex)
        End If
        If gRaoAglaeProvider IsNot Nothing Then
            ' Styles are inserted into the given document on every call with isAglaeActe True,
            ' even when the provider already existed.
            If isAglaeActe Then
                gRaoAglaeProvider.AglaeInsertStyles(SProdDocMan.Document)
            End If

        End If
    End Sub
    Public Sub CreateSProd(ByVal aSType As String, ByVal aSProd As String, ByVal aSModel As String,
                           ByVal aSActe As String, ByVal aNomProd As String, ByVal aIdContact As String,
                           ByVal aNumProd As Integer, ByVal aNbProd As Integer)

        ' Any code other than D, F or R creates nothing; the F branch gets no acte argument and
        ' passes 0 as its last argument.
        Select Case aSType
            Case "D"
                CreateClauseSProd(aSProd, aSModel, aSActe, aNomProd, aIdContact, aNumProd, aNbProd)
            Case "F"
                CreateFormSProd(aSProd, aSModel, aNomProd, aNumProd, aNbProd, 0)
            Case "R"
                CreateActeSProd(aSProd, aSModel, aSActe, aNomProd, aNumProd, aNbProd)
        End Select

    End Sub
End Module
