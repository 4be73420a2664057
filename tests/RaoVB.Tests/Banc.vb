Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Le banc des tests de RaoVB : l'arborescence d'exécution (RUN_FOLDER, où C: est RUN_FOLDER/C:),
''' les données du remplaçant du serveur, et RaoVB lancé par son Main comme ./start le lance.
''' </summary>
Friend Module Banc

    Public ReadOnly Run As String = Environment.GetEnvironmentVariable("RUN_FOLDER")
    Public ReadOnly Serveur As String = Path.Combine(Run, "server")
    Public Const Local As String = "C:\Pelvimex\Authentic\"
    Public ReadOnly Latin1 As Text.Encoding = Text.Encoding.GetEncoding(28591)

    ''' <summary>
    ''' Remet sur le serveur les fichiers de l'acte d'exemple (009_RaoVB/server), comme ./start les pose :
    ''' les tests d'AppMail vident le serveur de fichiers.
    ''' </summary>
    Public Sub PoserExemple()
        Dim lSource As String = Path.Combine(Path.GetDirectoryName(Run), "009_RaoVB", "server")
        For Each lFichier In Directory.GetFiles(lSource, "*", SearchOption.AllDirectories)
            Dim lCible As String = Path.Combine(Serveur, lFichier.Substring(lSource.Length + 1))
            Directory.CreateDirectory(Path.GetDirectoryName(lCible))
            File.Copy(lFichier, lCible, True)
        Next
    End Sub

    ''' <summary>Le texte de chaque fenêtre MsgRao (les messages de RaoVB), dans l'ordre.</summary>
    Public Function MsgRao(ByVal pPilote As Pilote, ByVal pTextes As List(Of String)) As Pilote
        Return pPilote.Quand(Of RaoVB.MsgRao)(Sub(f)
                                                  pTextes.Add(f.TextMsg)
                                                  Cliquer(f.BtOui)
                                              End Sub)
    End Function

    ''' <summary>
    ''' Une copie de RaoVB qui tourne (sans argument, elle attend devant « RaoVB Ok ») : un
    ''' processus nommé RaoVB, comme ./start le lance.
    ''' </summary>
    Public Function CopieEnCours() As Process
        Dim lMono As String = Path.Combine(Run, "lib", "RaoVB")
        If Not File.Exists(lMono) Then
            File.Copy("/proc/self/exe", lMono)
        End If
        Return Process.Start(New ProcessStartInfo(lMono, """" & GetType(RaoVB.MsgRao).Assembly.Location & """") With {.UseShellExecute = False, .WorkingDirectory = Run})
    End Function

    ''' <summary>
    ''' Lance RaoVB et joue l'utilisateur dans Word ou Excel, qui n'ont pas de fenêtre : pendant que
    ''' Main tourne, la première étape est essayée toutes les 100 ms sur le fil des fenêtres et passe
    ''' son tour tant qu'elle rend faux ; quand elle rend vrai, la suivante vient. Toutes doivent avoir
    ''' eu lieu ; passé une minute, ou sur une erreur, Word et Excel sont quittés pour que Main finisse.
    ''' </summary>
    Public Function LancerBureautique(ByVal pPilote As Pilote, ByVal pLigne As String, ByVal ParamArray pEtapes() As Func(Of Boolean)) As Integer
        Dim lEtapes As New Queue(Of Func(Of Boolean))(pEtapes)
        Dim lEchec As String = Nothing
        Dim lRetour As Integer
        pPilote.Executer(Sub()
                             ' La file des messages de ce fil d'abord : Mono n'arme pas une minuterie créée sans elle.
                             Application.DoEvents()
                             RaoVB.ModMain.gDocName = ""
                             Dim lLimite As Date = Date.Now.AddSeconds(60)
                             Dim lOccupe As Boolean
                             Using lMinuterie As New System.Windows.Forms.Timer With {.Interval = 100}
                                 AddHandler lMinuterie.Tick, Sub()
                                                                 If lOccupe OrElse lEtapes.Count = 0 Then Return
                                                                 lOccupe = True
                                                                 Try
                                                                     If Date.Now > lLimite Then Throw New TimeoutException(lEtapes.Count & " étape(s) de Word ou d'Excel non atteinte(s)")
                                                                     If lEtapes.Peek()() Then lEtapes.Dequeue()
                                                                 Catch ex As Exception
                                                                     lEchec = ex.ToString()
                                                                     lMinuterie.Stop()
                                                                     RaoVB.ModMain.gMonWord?.Quit(False)
                                                                     RaoVB.ModMain.gMonExcel?.Quit()
                                                                 Finally
                                                                     lOccupe = False
                                                                 End Try
                                                             End Sub
                                 lMinuterie.Start()
                                 lRetour = RaoVB.ModMain.Main({pLigne})
                             End Using
                         End Sub)
        Assert.True(lEchec Is Nothing, lEchec)
        Assert.True(lEtapes.Count = 0, lEtapes.Count & " étape(s) de Word ou d'Excel non atteinte(s)")
        Return lRetour
    End Function

    ''' <summary>
    ''' Le document de ce nom dans le Word de RaoVB, une fois que RaoVB l'a pris pour le sien
    ''' (gDocName) ; Nothing avant.
    ''' </summary>
    Public Function DocWord(ByVal pNom As String, Optional ByVal pDernier As String = Nothing) As Microsoft.Office.Interop.Word.Document
        If RaoVB.ModMain.gMonWord Is Nothing OrElse RaoVB.ModMain.gDocName <> If(pDernier, pNom) Then Return Nothing
        Return RaoVB.ModMain.gMonWord.Documents.Cast(Of Microsoft.Office.Interop.Word.Document)().FirstOrDefault(Function(d) d.Name = pNom)
    End Function

    ''' <summary>
    ''' Joue l'utilisateur dans un programme que RaoVB lance par son nom (winword.exe, excel.exe), du
    ''' dossier d'exécution : le temps de pTravail, ce programme est le script shell pScript, qui
    ''' reçoit les arguments de RaoVB ($1, $2...) ; le programme remplaçant revient ensuite.
    ''' </summary>
    Public Sub AvecProgramme(ByVal pNom As String, ByVal pScript As String, ByVal pTravail As Action)
        Dim lProgramme As String = Path.Combine(Run, pNom)
        Dim lRemplacant As Byte() = File.ReadAllBytes(lProgramme)
        File.WriteAllText(lProgramme, "#!/bin/sh" & vbLf & pScript & vbLf)
        Try
            pTravail()
        Finally
            File.WriteAllBytes(lProgramme, lRemplacant)
        End Try
    End Sub

End Module

''' <summary>Lance RaoVB avec la ligne d'arguments, le pilote en marche ; rend ce que Main rend.</summary>
Friend Module LancerRaoVB

    <System.Runtime.CompilerServices.Extension()>
    Public Function Lancer(ByVal pPilote As Pilote, ByVal pLigne As String) As Integer
        Dim lRetour As Integer
        pPilote.Executer(Sub() lRetour = RaoVB.ModMain.Main(If(pLigne = "", New String() {}, {pLigne})))
        Return lRetour
    End Function

End Module
