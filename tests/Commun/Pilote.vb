Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Threading

''' <summary>Le fil des fenêtres des tests (un seul, STA, d'un test à l'autre) et le clic sur un contrôle.</summary>
Friend Module FilUI

    Public Sub Cliquer(ByVal pControle As Control)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(pControle, {EventArgs.Empty})
    End Sub

    ' Toutes les fenêtres s'ouvrent sur un seul fil, celui-ci, d'un test à l'autre.
    Private ReadOnly mTravaux As New BlockingCollection(Of Action)
    Private ReadOnly mFilUI As Thread = DemarrerFil()

    Private Function DemarrerFil() As Thread
        Dim lFil As New Thread(Sub()
                                   ' La file des messages du fil d'abord : Mono n'arme pas une minuterie créée sans elle.
                                   Application.DoEvents()
                                   For Each lTravail As Action In mTravaux.GetConsumingEnumerable()
                                       lTravail()
                                   Next
                               End Sub) With {.IsBackground = True}
        lFil.SetApartmentState(ApartmentState.STA)
        lFil.Start()
        Return lFil
    End Function

    Public Sub SurLeFilUI(ByVal pTravail As Action)
        Dim lErreur As Exception = Nothing
        Using lFini As New ManualResetEventSlim
            mTravaux.Add(Sub()
                             Try
                                 pTravail()
                             Catch ex As Exception
                                 lErreur = ex
                             Finally
                                 lFini.Set()
                             End Try
                         End Sub)
            If Not lFini.Wait(TimeSpan.FromMinutes(3)) Then Throw New TimeoutException("le programme ne rend pas la main")
        End Using
        If lErreur IsNot Nothing Then Throw New Exception(lErreur.Message, lErreur)
    End Sub

End Module

''' <summary>
''' Joue l'utilisateur : chaque étape attend sa fenêtre (un formulaire, une boîte de message), puis
''' agit dessus. Au-delà d'une minute et demie, tout est fermé et le test échoue.
''' </summary>
Friend Class Pilote

    Private ReadOnly mEtapes As New Queue(Of KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form)))
    Private ReadOnly mVues As New HashSet(Of Form)
    Private WithEvents mMinuterie As System.Windows.Forms.Timer
    Private mLimite As Date
    Private mEchec As String
    ''' <summary>Le texte de chaque boîte de message, dans l'ordre.</summary>
    Public ReadOnly Messages As New List(Of String)

    Public Function Quand(Of T As Form)(ByVal pAction As Action(Of T)) As Pilote
        mEtapes.Enqueue(New KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form))(Function(f) TypeOf f Is T, Sub(f) pAction(DirectCast(f, T))))
        Return Me
    End Function

    ''' <summary>Attend une boîte de message, garde son texte et y répond.</summary>
    Public Function Message(Optional ByVal pReponse As DialogResult = DialogResult.OK) As Pilote
        mEtapes.Enqueue(New KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form))(
            Function(f) f.GetType().Name = "MessageBoxForm", Sub(f)
                                                                 Messages.Add(Texte(f))
                                                                 f.DialogResult = pReponse
                                                             End Sub))
        Return Me
    End Function

    ''' <summary>Attend une boîte de dialogue commune (le choix d'un fichier) et agit dessus.</summary>
    Public Function Dialogue(ByVal pAction As Action(Of Form)) As Pilote
        mEtapes.Enqueue(New KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form))(Function(f) f.GetType().Name = "DialogForm", pAction))
        Return Me
    End Function

    Private Shared Function Texte(ByVal pBoite As Form) As String
        Return CStr(pBoite.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(pBoite))
    End Function

    ''' <summary>Fait le travail sur le fil des fenêtres, le pilote en marche ; vérifie que chaque étape a eu lieu.</summary>
    Public Sub Executer(ByVal pTravail As Action)
        SurLeFilUI(Sub()
                       mLimite = Date.Now.AddSeconds(90)
                       mMinuterie = New System.Windows.Forms.Timer With {.Interval = 100}
                       mMinuterie.Start()
                       Try
                           pTravail()
                       Finally
                           mMinuterie.Stop()
                           mMinuterie.Dispose()
                       End Try
                   End Sub)
        Assert.True(mEchec Is Nothing, mEchec)
        Assert.True(mEtapes.Count = 0, mEtapes.Count & " étape(s) non atteinte(s) ; messages : " & String.Join(" / ", Messages))
    End Sub

    Private Sub mMinuterie_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mMinuterie.Tick
        Dim lOuvertes As List(Of Form) = Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso Not mVues.Contains(f)).ToList()
        If Date.Now > mLimite Then
            Abandonner("Délai dépassé ; fenêtres : " & String.Join(", ", lOuvertes.Select(Function(f) If(f.GetType().Name = "MessageBoxForm", Texte(f), f.Name))))
            Return
        End If
        If mEtapes.Count = 0 Then Return
        Dim lForme As Form = lOuvertes.LastOrDefault(mEtapes.Peek().Key)
        If lForme Is Nothing Then Return
        Dim lAction As Action(Of Form) = mEtapes.Dequeue().Value
        mVues.Add(lForme)
        ' Une fenêtre fermée puis rouverte (une boîte de dialogue resservie) est une fenêtre nouvelle.
        AddHandler lForme.VisibleChanged, Sub() If Not lForme.Visible Then mVues.Remove(lForme)
        lForme.BeginInvoke(Sub()
                               Try
                                   lAction(lForme)
                               Catch ex As Exception
                                   Abandonner(ex.ToString())
                               End Try
                           End Sub)
    End Sub

    ''' <summary>Garde la cause et ferme toutes les fenêtres, pour que le programme rende la main.</summary>
    Private Sub Abandonner(ByVal pCause As String)
        mMinuterie.Stop()
        If mEchec Is Nothing Then mEchec = pCause
        For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(o) o.Visible).Reverse().ToList()
            f.DialogResult = DialogResult.Cancel
            f.Close()
        Next
    End Sub

End Class
