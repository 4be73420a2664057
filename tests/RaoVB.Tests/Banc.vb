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
    ''' Lance RaoVB en jouant l'utilisateur dans Word, qui n'a pas de fenêtre : dès que le Word de
    ''' RaoVB montre son document (gActe0Doc), pAction y agit, sur le fil des fenêtres.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function LancerDansWord(ByVal pPilote As Pilote, ByVal pLigne As String, ByVal pAction As Action(Of Microsoft.Office.Interop.Word.Document)) As Integer
        Dim lRetour As Integer
        pPilote.Executer(Sub()
                             RaoVB.ModMain.gActe0Doc = Nothing
                             Using lMinuterie As New System.Windows.Forms.Timer With {.Interval = 200}
                                 AddHandler lMinuterie.Tick, Sub()
                                                                 Dim lDoc = RaoVB.ModMain.gActe0Doc
                                                                 If lDoc Is Nothing OrElse Not lDoc.Application.Visible Then Return
                                                                 lMinuterie.Stop()
                                                                 pAction(lDoc)
                                                             End Sub
                                 lMinuterie.Start()
                                 lRetour = RaoVB.ModMain.Main({pLigne})
                             End Using
                         End Sub)
        Return lRetour
    End Function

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
