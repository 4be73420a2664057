Imports System.Threading
Imports Outlook = Microsoft.Office.Interop.Outlook

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Le banc des tests : l'arborescence d'exécution (RUN_FOLDER), la boîte aux lettres du
''' remplaçant d'Outlook, les données du remplaçant du serveur, et AppMail lancé par son Main.
''' </summary>
Friend Module Banc

    Public ReadOnly Run As String = Environment.GetEnvironmentVariable("RUN_FOLDER")
    Public ReadOnly BoiteOutlook As String = Path.Combine(Run, "outlook")
    Public ReadOnly Fichiers As String = Path.Combine(Run, "server", "fichiers")
    Public ReadOnly Servlets As String = Path.Combine(Run, "server", "servlet")
    Public ReadOnly Journal As String = Path.Combine(Run, "programmes.log")
    Public Const Local As String = "C:\Pelvimex\Authentic\"
    Public ReadOnly Latin1 As Text.Encoding = Text.Encoding.GetEncoding(28591)

    ''' <summary>Repart d'une boîte vide, d'un serveur sans fichiers ni enregistrements, avec son annuaire.</summary>
    Public Sub Vider()
        For Each lDossier In {BoiteOutlook, Fichiers, Servlets}
            If Directory.Exists(lDossier) Then Directory.Delete(lDossier, True)
            Directory.CreateDirectory(lDossier)
        Next
        File.Delete(Journal)
        File.Delete(Local & "Fichiers\PreferenceMail.xml")
        File.WriteAllText(Path.Combine(Servlets, "clients.txt"), "11|persPhysique|DUPONT|Jean" & vbLf & "12|persPhysique|DUPUIS|Anne" & vbLf & "40|persMorale|SCI DES DUNES|")
        File.WriteAllText(Path.Combine(Servlets, "dossiers.txt"), "501|2024-001|Vente Dupont|11" & vbLf & "502|2024-002|Succession Dupont|11,12" & vbLf & "503|2023-117|Bail SCI|40")
        File.WriteAllText(Path.Combine(Servlets, "actes.txt"), "7001|502|ACT1|Notoriété" & vbLf & "7002|502|ACT2|Partage" & vbLf & "7003|501|ACT3|Compromis")
    End Sub

    ''' <summary>Un mail dans la boîte de réception, ses pièces jointes (nom, contenu) dans son dossier.</summary>
    Public Sub Mail(ByVal pId As String, ByVal pObjet As String, ByVal pRecu As String, ByVal ParamArray pPj() As String)
        Dim lDossier As String = Path.Combine(BoiteOutlook, "Inbox", pId)
        Directory.CreateDirectory(Path.Combine(lDossier, "pj"))
        File.WriteAllText(Path.Combine(lDossier, "mail.txt"), "Subject: " & pObjet & vbLf & "From: Étude Martin <martin@notaires.fr>" & vbLf & "To: office@etude.fr" & vbLf & "Received: " & pRecu & vbLf & vbLf & "Bonjour")
        For i As Integer = 0 To pPj.Length - 1 Step 2
            File.WriteAllText(Path.Combine(lDossier, "pj", pPj(i)), pPj(i + 1))
        Next
    End Sub

    ''' <summary>
    ''' Ce que fait le complément d'Outlook avant d'appeler AppMail : la sélection, chaque mail
    ''' enregistré en tmp\mailTmp_&lt;rang&gt;.msg et la liste dans outlookTransfertFichier.xml.
    ''' </summary>
    Public Sub Selectionner(ByVal ParamArray pIds() As String)
        File.WriteAllLines(Path.Combine(BoiteOutlook, "selection.txt"), pIds)
        Dim lTransfert As New AppMail.infoTransfert
        For i As Integer = 0 To pIds.Length - 1
            Dim lMail As Outlook.MailItem = Lire(pIds(i))
            Dim lEmail As New AppMail.Email With {.Objet = lMail.Subject, .time = lMail.ReceivedTime.ToString("dd/MM/yyyy HH:mm:ss"),
                .sender = lMail.SenderName, .EntryId = pIds(i), .vers = lMail.To, .nbPiece = lMail.Attachments.Count}
            For Each lPj As Outlook.Attachment In lMail.Attachments
                lEmail.PiecesJointes.Add(New AppMail.PieceJointe With {.Id = lEmail.PiecesJointes.Count + 1, .Contenu = lPj.FileName})
            Next
            lTransfert.Emails.Add(lEmail)
            File.WriteAllText(Local & "tmp\mailTmp_" & (i + 1) & ".msg", "message " & pIds(i))
        Next
        AppMail.ModUtile.Serialiser(Local & "Fichiers\outlookTransfertFichier.xml", GetType(AppMail.infoTransfert), lTransfert)
    End Sub

    Public Function Lire(ByVal pId As String) As Outlook.MailItem
        Return New Outlook.Application().Session.GetItemFromID(pId)
    End Function

    Public Function Supprime(ByVal pId As String) As Boolean
        Return Directory.Exists(Path.Combine(BoiteOutlook, "Deleted", pId))
    End Function

    ''' <summary>Les mails envoyés : pour chacun, les destinataires et les pièces jointes (nom, contenu).</summary>
    Public Function Envoyes() As List(Of KeyValuePair(Of String, Dictionary(Of String, String)))
        Dim lListe As New List(Of KeyValuePair(Of String, Dictionary(Of String, String)))
        Dim lBoite As String = Path.Combine(BoiteOutlook, "Sent")
        If Directory.Exists(lBoite) Then
            For Each lDossier As String In Directory.GetDirectories(lBoite)
                Dim lPj As New Dictionary(Of String, String)
                If Directory.Exists(Path.Combine(lDossier, "pj")) Then
                    For Each f As String In Directory.GetFiles(Path.Combine(lDossier, "pj"))
                        lPj(Path.GetFileName(f)) = File.ReadAllText(f, Latin1)
                    Next
                End If
                lListe.Add(New KeyValuePair(Of String, Dictionary(Of String, String))(Lire(Path.GetFileName(lDossier)).To, lPj))
            Next
        End If
        Return lListe
    End Function

    ''' <summary>Les enregistrements d'un registre du serveur (mails.txt, piecesjointes.txt).</summary>
    Public Function Enregistrements(ByVal pRegistre As String) As List(Of Dictionary(Of String, String))
        Dim lFichier As String = Path.Combine(Servlets, pRegistre)
        If Not File.Exists(lFichier) Then Return New List(Of Dictionary(Of String, String))
        Return File.ReadAllLines(lFichier).Select(Function(l) l.Split(ControlChars.Tab).ToDictionary(
            Function(c) c.Substring(0, c.IndexOf("=")), Function(c) c.Substring(c.IndexOf("=") + 1))).ToList()
    End Function

    ''' <summary>Les lignes du journal des programmes lancés, attendues jusqu'à en avoir pNombre.</summary>
    Public Function Lances(ByVal pNombre As Integer) As String()
        For i As Integer = 1 To 100
            If File.Exists(Journal) AndAlso File.ReadAllLines(Journal).Length >= pNombre Then Exit For
            Thread.Sleep(100)
        Next
        Return If(File.Exists(Journal), File.ReadAllLines(Journal), New String() {})
    End Function

End Module

''' <summary>Lance AppMail avec la ligne d'arguments, le pilote en marche.</summary>
Friend Module LancerAppMail

    <System.Runtime.CompilerServices.Extension()>
    Public Sub Lancer(ByVal pPilote As Pilote, ByVal pLigne As String)
        pPilote.Executer(Sub() AppMail.ModMain.Main({pLigne}))
    End Sub

End Module
