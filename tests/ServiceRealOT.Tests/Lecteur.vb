Imports System.IO
Imports System.Windows.Forms
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Le lecteur de carte du substitut otspiapi ($RUN_FOLDER/C:/otspiapi) tel qu'un test le change :
''' la carte d'un autre titulaire. Remis en l'état ensuite.
''' </summary>
Friend NotInheritable Class Lecteur
    Implements IDisposable

    Private Shared ReadOnly Carte As String = Path.Combine(Environment.GetEnvironmentVariable("RUN_FOLDER"), "C:", "otspiapi", "carte")
    Private ReadOnly mSauvegarde As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))

    ''' <summary>Insère la carte d'un autre titulaire (Cartes/nom.der et nom.dn.txt).</summary>
    Public Sub New(ByVal nom As String)
        Directory.CreateDirectory(mSauvegarde)
        Dim dossier As String = Path.Combine(Path.GetDirectoryName(GetType(Lecteur).Assembly.Location), "Cartes")
        For Each f As String In {"certificat.der", "dn.txt"}
            File.Copy(Path.Combine(Carte, f), Path.Combine(mSauvegarde, f))
        Next
        File.Copy(Path.Combine(dossier, nom & ".der"), Path.Combine(Carte, "certificat.der"), True)
        File.Copy(Path.Combine(dossier, nom & ".dn.txt"), Path.Combine(Carte, "dn.txt"), True)
        VBDeInitSignActeOT()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        VBDeInitSignActeOT()
        For Each f As String In Directory.GetFiles(mSauvegarde)
            File.Copy(f, Path.Combine(Carte, Path.GetFileName(f)), True)
        Next
        Directory.Delete(mSauvegarde, True)
    End Sub

    ''' <summary>Exécute action en lisant ("message|détails") et fermant chaque fenêtre d'erreur (PopMsg) qu'elle ouvre.</summary>
    Public Shared Function Dialogues(ByVal action As Action) As List(Of String)
        Dim messages As New List(Of String)
        Using minuterie As New Timer With {.Interval = 200}
            AddHandler minuterie.Tick, Sub()
                                           For Each f As PopMsg In Application.OpenForms.OfType(Of PopMsg)().ToList()
                                               messages.Add(f.LbMsg.Text & "|" & f.TbDetails.Text)
                                               f.Close()
                                           Next
                                       End Sub
            minuterie.Start()
            action()
        End Using
        Return messages
    End Function
End Class
