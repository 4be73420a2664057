Imports System.Threading

''' <summary>Le démarrage commun à tous les verbes : sans argument, la limite des copies, RaoVbArg.txt, l'erreur d'un verbe.</summary>
Public Class DemarrageTests

    ''' <summary>
    ''' RaoVbArg.txt is read back line by line. Each line is tab-separated, and its first field
    ''' names the event (Entrer or Sortir).
    ''' </summary>
    Private Const Journal As String = Local & "exe\Evt\RaoVbArg.txt"
    Private Const NbMax As String = Local & "exe\NbMaxRao.txt"

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts with the Evt folder present
    ''' and with no log and no copy-limit file. File.Delete does nothing when a file is absent.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(Local & "exe\Evt")
        File.Delete(Journal)
        File.Delete(NbMax)
    End Sub

    <Fact>
    Public Sub SansArgumentAfficheRaoVBOkEtRendZero()
        Dim lPilote = New Pilote().Message()
        Assert.Equal(0, lPilote.Lancer(""))
        Assert.Equal({"RaoVB Ok"}, lPilote.Messages)
    End Sub

    <Fact>
    Public Sub AuDelaDeNbMaxRaoLeVerbeEstRefuse()
        ' A limit of 1, with two copies already running, makes the launch below exceed it.
        File.WriteAllText(NbMax, "1")
        Dim lCopies = {CopieEnCours(), CopieEnCours()}
        Try
            ' The loop polls up to 300 times at 100 ms, about 30 seconds, until both copies appear
            ' as RaoVB processes. After that it goes on anyway.
            For i As Integer = 1 To 300
                If Process.GetProcessesByName("RaoVB").Length >= 2 Then Exit For
                Thread.Sleep(100)
            Next
            Dim lMessages As New List(Of String)
            Assert.Equal(0, MsgRao(New Pilote(), lMessages).Lancer("TOCLIPBOARD|refusé"))
            Assert.Equal({"Trop de documents Authen.tic ouverts." & vbCrLf & "Veuillez refermer des actes / Produits / Correspondances avant d'ouvrir de nouveaux documents."}, lMessages)
            ' A refused verb must stop before it writes anything to the log.
            Assert.False(File.Exists(Journal))
        Finally
            ' This runs even when an assertion fails, so stray copies are not counted against the
            ' limit in later tests.
            For Each lCopie In lCopies
                lCopie.Kill()
                lCopie.WaitForExit()
            Next
        End Try
    End Sub

    <Fact>
    Public Sub UnVerbeEcritSonEntreeEtSaSortieDansRaoVbArg()
        Assert.Equal(0, New Pilote().Lancer("TOCLIPBOARD|texte copié"))

        Dim lLignes = File.ReadAllLines(Journal)
        ' The lines come Sortir first, then Entrer, and each one ends with the full raw argument
        ' line.
        Assert.Equal({"Sortir", "Entrer"}, lLignes.Select(Function(l) l.Split(ControlChars.Tab)(0)))
        Assert.All(lLignes, Sub(l) Assert.EndsWith(vbTab & "TOCLIPBOARD|texte copié", l))
        Dim lPressePapier As String = Nothing
        ' Windows Forms clipboard calls need a single-threaded apartment thread, so the read goes
        ' through SurLeFilUI.
        SurLeFilUI(Sub() lPressePapier = Clipboard.GetText())
        Assert.Equal("texte copié", lPressePapier)
    End Sub

    <Fact>
    Public Sub UnChampManquantFinitDansLeMessageDErreur()
        Dim lMessages As New List(Of String)
        MsgRao(New Pilote(), lMessages).Lancer("TOCLIPBOARD")

        ' Without its text field, TOCLIPBOARD fails. The single message starts with the default
        ' IndexOutOfRangeException message, and the log holds Entrer but no Sortir.
        Assert.StartsWith(New IndexOutOfRangeException().Message, Assert.Single(lMessages))
        Assert.Equal({"Entrer"}, File.ReadAllLines(Journal).Select(Function(l) l.Split(ControlChars.Tab)(0)))
    End Sub

End Class
