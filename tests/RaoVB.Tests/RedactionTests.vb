Imports System.Reflection

''' <summary>
''' La rédaction d'un acte (RAO, MOD, RAOMICEN, DIV, DP, DV) sur l'acte d'exemple 1234 : le
''' questionnaire de la fenêtre de rédaction, le document dans Word, l'envoi au serveur.
''' </summary>
Public Class RedactionTests

    Private Const Fichiers As String = Local & "Fichiers\"
    Private ReadOnly mSousDossier As String = Path.Combine(Serveur, "fichiers", "CONTAINER", "container1", "dossier12", "Sous3")

    Public Sub New()
        ' L'acte tel que le portail le donne : Fparam.txt, rien de rédigé sur le poste ni au serveur.
        For Each lFichier In Directory.GetFiles(Fichiers)
            If Path.GetFileName(lFichier) <> "serveurAuthentic.cfg" Then File.Delete(lFichier)
        Next
        File.Copy(Path.Combine(Run, "..", "009_RaoVB", "install", "Pelvimex", "Authentic", "Fichiers", "Fparam.txt"), Fichiers & "Fparam.txt")
        For Each lFichier In Directory.GetFiles(mSousDossier)
            If Path.GetFileName(lFichier) <> "VarActe_1234.txt" Then File.Delete(lFichier)
        Next
        Directory.CreateDirectory(Local & "exe\Evt")
        For Each lFichier In Directory.GetFiles(Local & "exe\Evt")
            File.Delete(lFichier)
        Next
    End Sub

    <Fact>
    Public Sub RaoRepondDeuxMenusEnChangeUnEtEnvoieLActe()
        Dim lQuestions As New List(Of String)
        Dim lGestes As New Gestes()
        Dim lPilote = New Pilote().Quand(Of RaoVB.FenNewRao)(Sub(f)
                                                               lGestes.Apres(Function() ListeRep(f).Items.Count > 0,
                                                                             Sub()
                                                                                 lQuestions.Add(f.OngletRaoModif1.Question.Text & " | " & String.Join(" / ", ListeRep(f).Items.Cast(Of Object)))
                                                                             End Sub)
                                                               lGestes.Demarrer()
                                                               Cliquer(f.btnOngletModification)
                                                           End Sub)
        lPilote.Lancer("RAO|")
        Assert.Equal({"x"}, lQuestions)
    End Sub

    Private Shared Function ListeRep(ByVal pFen As RaoVB.FenNewRao) As ListBox
        Return pFen.OngletRaoModif1.ListRep
    End Function

End Class

''' <summary>
''' Les gestes de l'utilisateur dans une fenêtre restée ouverte, l'un après l'autre : chacun attend
''' que sa condition soit vraie (le programme a posé sa question), puis agit.
''' </summary>
Friend Class Gestes

    Private ReadOnly mGestes As New Queue(Of KeyValuePair(Of Func(Of Boolean), Action))
    Private WithEvents mMinuterie As New System.Windows.Forms.Timer With {.Interval = 100}

    Public Function Apres(ByVal pCondition As Func(Of Boolean), ByVal pGeste As Action) As Gestes
        mGestes.Enqueue(New KeyValuePair(Of Func(Of Boolean), Action)(pCondition, pGeste))
        Return Me
    End Function

    Public Sub Demarrer()
        mMinuterie.Start()
    End Sub

    Public ReadOnly Property Restants As Integer
        Get
            Return mGestes.Count
        End Get
    End Property

    Private Sub mMinuterie_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mMinuterie.Tick
        If mGestes.Count = 0 Then
            mMinuterie.Stop()
            Return
        End If
        If Not mGestes.Peek().Key.Invoke() Then Return
        mMinuterie.Stop()
        mGestes.Dequeue().Value.Invoke()
        mMinuterie.Start()
    End Sub

End Class
