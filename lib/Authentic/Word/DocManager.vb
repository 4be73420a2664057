Imports Microsoft.Office.Interop.Word

Namespace Authentic.Word

    ''' <summary>
    ''' Un document Word suivi par le WordManager de son application.
    ''' </summary>
    Public Class DocManager

        Friend Sub New(ByVal pManager As WordManager, ByVal pDocument As Document)
            Me.WordManager = pManager
            Me.Document = pDocument
        End Sub

        Public ReadOnly Property WordManager As WordManager

        Public ReadOnly Property Document As Document

        ''' <summary>La variable de document de ce nom, si le document l'a.</summary>
        Public Function TryGetVariable(ByVal pNom As String, ByRef pVariable As Variable) As Boolean
            For Each lVariable As Variable In Document.Variables
                If String.Equals(lVariable.Name, pNom, StringComparison.OrdinalIgnoreCase) Then
                    pVariable = lVariable
                    Return True
                End If
            Next
            pVariable = Nothing
            Return False
        End Function

    End Class

End Namespace
