Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Asp
Imports Word = Microsoft.Office.Interop.Word

Partial Module ModWord

    ''' <summary>
    ''' ETATS and ETATSCLOSE: the report document (3 server folder, 4 file, as for WORD) comes from
    ''' the ETATS zone and opens in Word. ETATS sends it back each time it is saved; ETATSCLOSE
    ''' (gNotSaveChange = 1) opens it read-only and sends nothing.
    ''' </summary>
    Public Sub DoEtats()
        Dim lFichier As String = "C:\Pelvimex\Authentic\Fichiers\" & gCmdArgs(4)
        Dim lDistant As String = AspFormatCheminContainers("." & gCmdArgs(3) & gCmdArgs(4))

        KillSecure(lFichier)
        If Not gAsp.GetFile(lDistant, lFichier, E_ASP_ZONE.E_ASP_ZONE_ETATS, gIdAsp, False) Then
            MsgBoxTrace("Le document " & gCmdArgs(4) & " est introuvable sur le serveur.")
            Exit Sub
        End If
        OuvrirDocuments(New List(Of String) From {lFichier}, gNotSaveChange = 1,
                        Sub(f) gAsp.PutFile(lDistant, f, E_ASP_ZONE.E_ASP_ZONE_ETATS, gIdAsp, False))
    End Sub

    ''' <summary>
    ''' CORRES and EDIRELANCE: the letter that Fparam.txt names as its document (type 25) opens in
    ''' Word and goes back to the server each time it is saved. A letter the server does not hold
    ''' yet is built from the model Fparam.txt names (type 11), with the dossier's values.
    ''' </summary>
    Public Sub Corres()
        Dim lCourrier As String = ""

        LitParam(gpxGlo, 1)
        InitGlo(1)
        VBGetNameLocal(lCourrier, gpxGlo, A0PT_DTACTE)
        KillSecure(lCourrier)
        FileRecupFtp("C:\Pelvimex\Authentic\Fichiers", A0PT_DTACTE)

        Dim lNouveaux As New List(Of String)
        If Not File.Exists(lCourrier) Then
            If Not CopierModeleCourrier(lCourrier) Then Exit Sub
            lNouveaux.Add(lCourrier)
        End If
        OuvrirDocuments(New List(Of String) From {lCourrier}, False,
                        Sub(f) FileSendFtp("C:\Pelvimex\Authentic\Fichiers", A0PT_DTACTE), lNouveaux)
    End Sub

    ''' <summary>
    ''' MULTICORRES: the letters named in fields 8 and after, in the deed's sub-folder, open together
    ''' as CORRES opens one (those the server does not hold are built from the model); each goes back
    ''' when it is saved, and the run ends when the last one is closed.
    ''' </summary>
    Public Sub MultiCorres()
        Dim lCourriers As New List(Of String)
        Dim lNouveaux As New List(Of String)

        LitParam(gpxGlo, 1)
        InitGlo(1)
        For i As Integer = 8 To gCmdArgs.Length - 1
            If gCmdArgs(i) <> "" Then
                Dim lCourrier As String = "C:\Pelvimex\Authentic\Fichiers\" & gCmdArgs(i)
                KillSecure(lCourrier)
                SDosFileRecupFtp(gCmdArgs(i))
                If Not File.Exists(lCourrier) Then
                    If Not CopierModeleCourrier(lCourrier) Then Exit Sub
                    lNouveaux.Add(lCourrier)
                End If
                lCourriers.Add(lCourrier)
            End If
        Next
        If lCourriers.Count = 0 Then Exit Sub
        OuvrirDocuments(lCourriers, False, Sub(f) SDosFileSendFtp(Path.GetFileName(f)), lNouveaux)
    End Sub

    ''' <summary>
    ''' OUVRE_CORRES: the existing letter pNom of the server folder pDossier opens in Word and goes
    ''' back each time it is saved. pType names the server zone when it is one (as ASPGETFILE's
    ''' zone), the dossiers' zone otherwise.
    ''' </summary>
    Public Sub OuvreCorresUi(ByVal pNom As String, ByVal pDossier As String, ByVal pType As String)
        Dim lZone As E_ASP_ZONE = E_ASP_ZONE.CONTAINER
        Try
            lZone = StringToZone(pType)
        Catch ex As Exception
        End Try
        Dim lDistant As String = AspFormatCheminContainers("." & pDossier & pNom)
        Dim lFichier As String = "C:\Pelvimex\Authentic\Fichiers\" & pNom

        KillSecure(lFichier)
        If Not gAsp.GetFile(lDistant, lFichier, lZone, gIdAsp, False) Then
            MsgBoxTrace("Le courrier " & pNom & " est introuvable sur le serveur.")
            Exit Sub
        End If
        OuvrirDocuments(New List(Of String) From {lFichier}, False, Sub(f) gAsp.PutFile(lDistant, f, lZone, gIdAsp, False))
    End Sub

    ''' <summary>The letter model (Fparam.txt type 11) copied under the letter's name; False, after a message, without it.</summary>
    Private Function CopierModeleCourrier(ByVal pCourrier As String) As Boolean
        Dim lModele As String = ""
        FileRecupFtp("C:\Pelvimex\Authentic\Fichiers", A0PT_MODEL)
        VBGetNameLocal(lModele, gpxGlo, A0PT_MODEL)
        If lModele = "" OrElse Not File.Exists(lModele) Then
            MsgBoxTrace("Le modèle du courrier est introuvable sur le serveur.")
            Return False
        End If
        File.Copy(lModele, pCourrier, True)
        Return True
    End Function

    ''' <summary>
    ''' Opens the documents in Word (read-only if asked), fills the variables of those in
    ''' pNouveaux, and stays with them until the last is closed (BoucleDocuments); the local copies
    ''' are then deleted, and Word quits when nothing else is open in it.
    ''' </summary>
    Public Sub OuvrirDocuments(ByVal pFichiers As List(Of String), ByVal pLectureSeule As Boolean, ByVal pEnvoyer As Action(Of String),
                               Optional ByVal pNouveaux As List(Of String) = Nothing)
        CreateApplicationWord()
        For Each lFichier As String In pFichiers
            gMonDoc = OpenDocSecure(gMonWord, lFichier, pLectureSeule)
            If pNouveaux IsNot Nothing AndAlso pNouveaux.Contains(lFichier) Then RemplirVariables(gMonDoc)
        Next
        gDocName = GetDocNameSecure(gMonDoc)
        gMonWord.Visible = True
        SetWordForegroundWindow(gMonWord)
        gMonDoc.Activate()

        BoucleDocuments(pFichiers, If(pLectureSeule, Nothing, pEnvoyer))

        For Each lFichier As String In pFichiers
            KillSecure(lFichier)
        Next
        If gMonWord.Documents.Count = 0 Then gMonWord.Quit(False)
    End Sub

    ''' <summary>
    ''' Each "[NAME]" marker of the document whose NAME is a variable (":1H_4.1" for "[1H_4.1]")
    ''' takes the value the engine gives it (RaoVB's SProdFillTheFields macro); markers the engine
    ''' does not know stay.
    ''' </summary>
    Public Sub RemplirVariables(ByVal pDoc As Word.Document)
        Dim lNoms As New List(Of String)
        For Each m As Match In Regex.Matches(pDoc.Content.Text, "\[(\d*[A-Z]+_[\d_]+\.\d+)\]")
            If Not lNoms.Contains(":" & m.Groups(1).Value) Then lNoms.Add(":" & m.Groups(1).Value)
        Next
        If lNoms.Count = 0 Then Exit Sub

        Dim lVars() As String = lNoms.ToArray()
        Dim lEtats(0), lValeurs(0), lIds(0) As String
        VBGetTabVarFromC(lVars, lEtats, lValeurs, lIds, 1, 1)

        Dim lConnus As New List(Of String)
        Dim lConnuesValeurs As New List(Of String)
        For i As Integer = 0 To lVars.Length - 1
            If lEtats(i) <> "0" AndAlso lVars(i).StartsWith(":") Then
                lConnus.Add(lVars(i).Substring(1))
                lConnuesValeurs.Add(lValeurs(i))
            End If
        Next
        gMonWord.Run("SProdFillTheFields", pDoc, lConnus.Count, lConnus.ToArray(), lConnuesValeurs.ToArray())
    End Sub

    ''' <summary>
    ''' Stays with Word while any of the documents (local files) is open in it. Each time Word has
    ''' written one (the user saved it, or closed it saving), pEnvoyer sends it back; Nothing sends
    ''' nothing. The open test comes before the file test in each turn, so the save made by a close
    ''' is still sent.
    ''' </summary>
    Public Sub BoucleDocuments(ByVal pFichiers As List(Of String), ByVal pEnvoyer As Action(Of String))
        Dim lEmpreintes As New Dictionary(Of String, String)
        For Each lFichier As String In pFichiers
            lEmpreintes(lFichier) = CrypterEnMD5(lFichier)
        Next
        gWordEvt = 0

        Dim lOuvert As Boolean = True
        While lOuvert
            System.Windows.Forms.Application.DoEvents()
            Thread.Sleep(200)
            lOuvert = False
            For Each lFichier As String In pFichiers
                lOuvert = lOuvert OrElse DocumentOuvert(lFichier)
                Dim lEmpreinte As String = CrypterEnMD5(lFichier)
                If pEnvoyer IsNot Nothing AndAlso lEmpreinte <> "" AndAlso lEmpreinte <> lEmpreintes(lFichier) Then
                    WriteTrace("  Enregistrement de " & lFichier)
                    pEnvoyer(lFichier)
                    lEmpreintes(lFichier) = CrypterEnMD5(lFichier)
                End If
            Next
        End While
        gWordEvt = 0
    End Sub

    ''' <summary>Whether Word still holds the document of that file; False once Word no longer answers.</summary>
    Private Function DocumentOuvert(ByVal pFichier As String) As Boolean
        Try
            For Each lDoc As Word.Document In gMonWord.Documents
                If String.Equals(lDoc.Name, Path.GetFileName(pFichier), StringComparison.OrdinalIgnoreCase) Then Return True
            Next
        Catch ex As Exception
            WriteTrace("DocumentOuvert : " & ex.Message)
        End Try
        Return False
    End Function

End Module
