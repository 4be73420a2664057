Imports Microsoft.Office.Interop.Word

Namespace Authentic.Word

    ''' <summary>
    ''' Suit une application Word : un gestionnaire par application (GetOrAddManager), un
    ''' DocManager par document (GetOrAddDocument), et relaie la fermeture d'un document
    ''' (BeforeCloseDocument) à qui s'y abonne.
    ''' </summary>
    Public Class WordManager
        Implements IDisposable

        Private Shared ReadOnly cManagers As New List(Of WordManager)

        Private ReadOnly mDocuments As New List(Of DocManager)

        ''' <summary>Levé avant qu'un document de l'application ne se ferme ; cancel à True l'empêche.</summary>
        Public Event BeforeCloseDocument(ByVal manager As WordManager, ByVal doc As Document, ByRef cancel As Boolean)

        Private Sub New(ByVal pApplication As Application)
            Me.Application = pApplication
            AddHandler pApplication.DocumentBeforeClose, AddressOf AvantFermeture
        End Sub

        Public ReadOnly Property Application As Application

        ''' <summary>Le gestionnaire de l'application, ou Nothing si elle n'en a pas encore.</summary>
        Public Shared Function GetManager(ByVal pApplication As Application) As WordManager
            SyncLock cManagers
                Return cManagers.FirstOrDefault(Function(m) m.Application Is pApplication)
            End SyncLock
        End Function

        ''' <summary>Le gestionnaire de l'application, créé au premier appel.</summary>
        Public Shared Function GetOrAddManager(ByVal pApplication As Application) As WordManager
            SyncLock cManagers
                Dim lManager As WordManager = GetManager(pApplication)
                If lManager Is Nothing Then
                    lManager = New WordManager(pApplication)
                    cManagers.Add(lManager)
                End If
                Return lManager
            End SyncLock
        End Function

        ''' <summary>Le DocManager du document, créé au premier appel.</summary>
        Public Function GetOrAddDocument(ByVal pDocument As Document) As DocManager
            Dim lDoc As DocManager = mDocuments.FirstOrDefault(Function(d) d.Document Is pDocument)
            If lDoc Is Nothing Then
                lDoc = New DocManager(Me, pDocument)
                mDocuments.Add(lDoc)
            End If
            Return lDoc
        End Function

        Private Sub AvantFermeture(ByVal pDoc As Document, ByRef pCancel As Boolean)
            RaiseEvent BeforeCloseDocument(Me, pDoc, pCancel)
            If Not pCancel Then mDocuments.RemoveAll(Function(d) d.Document Is pDoc)
        End Sub

        ''' <summary>Ne suit plus l'application.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            RemoveHandler Application.DocumentBeforeClose, AddressOf AvantFermeture
            mDocuments.Clear()
            SyncLock cManagers
                cManagers.Remove(Me)
            End SyncLock
        End Sub

    End Class

End Namespace
