' A search window over the loaded menu tree (gArbor). It loads that tree on demand in the
' constructor, then lists every menu whose label or response text contains the search string.
' Results are grouped under their part. Clicking a result jumps to that menu through
' ModEvt.AllerAuMenu and closes the window on success. The search text passed to the constructor
' is kept in a field and only applied in Load, after the form's controls exist.
Option Explicit On

Imports Authentic.Rao
Imports Authentic.Rao.Arbor
Imports Authentic.Rao.Data
Imports Authentic.Rao.Data.Arbor

Public Class FenRechercheTrame

#Region "Attributes"

    Private Shared log As Common.Logging.ILog = Common.Logging.LogManager.GetLogger(GetType(FenMaxiTextBox))
    Private txtrecherche As String = ""

#End Region

#Region "Constructors"

    Public Sub New()

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().

    End Sub
    ''' <summary>
    ''' Fills the shared gArbor only when it is still empty, so later windows reuse the same tree.
    ''' If loading fails, the user sees a message, the error is logged and gArbor stays Nothing. In
    ''' that case Rechercher then shows an empty result panel.
    ''' </summary>
    Public Sub New(pRecherche As String)

        ' Cet appel est requis par le concepteur.
        InitializeComponent()
        txtrecherche = pRecherche

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        Try
            If gArbor Is Nothing Then
                Dim fi As System.IO.FileInfo = gRaoFileProvider.EtudeProvider.GetArbor(gActe.Nature.Code.NatureSousNature, True, gVersionBibleHisto).FileInfo
                Dim fa As New FichierArbor(fi, New Authentic.Rao.Bible.Bible())
                gArbor = fa.Load
            End If

        Catch ex As Exception
            MsgBox("Erreur lors du chargement de la trame.")
            log.Error(ex.Message)
        End Try
    End Sub

#End Region

#Region "Methods"

    Private Sub FenRechercheTrame_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'chargement de la recherche
        tbRecherche.Text = txtrecherche
        Rechercher(tbRecherche.Text)
    End Sub
    ''' <summary>
    ''' Runs the search again with whatever is currently typed in the search box.
    ''' </summary>
    Private Sub btnDerniereRecherche_Click(sender As System.Object, e As System.EventArgs) Handles btnDerniereRecherche.Click
        Rechercher(tbRecherche.Text)
    End Sub

    ''' <summary>
    ''' Rebuilds the result panel from scratch on each call. Rafficher is always called at the end,
    ''' even when there is no tree or nothing matches. Matching is case-insensitive because both
    ''' sides go through ToLower. An empty search text matches every menu, since Contains("") is
    ''' True.
    ''' </summary>
    Private Sub Rechercher(texte As String)
        pnlResultats.ClearListe()
        If gArbor Is Nothing Then
            pnlResultats.Rafficher()
            Return
        End If
        Dim partieafficher As Boolean = False

        Dim menu As Menu
        Dim index As Index
        Dim menuapresfiltre As Boolean = False

        ' partieafficher makes sure each part header is added at most once, just before its first
        ' matching menu. Parts without any match get no header.
        For Each pp As Partie In gArbor.Parties
            partieafficher = False

            ' Menus appear either directly in a part or grouped inside an Index. Both cases apply
            ' the same filter. Elements of any other type are ignored.
            For Each pa As PartieElement In pp.PartieElements

                If TypeOf pa Is Menu Then ' indexé ou non ?
                    menu = pa
                    menuapresfiltre = False

                    If menu.Libelle.ToLower().Contains(texte.ToLower()) Then 'menu contenant le filtre
                        menuapresfiltre = True
                    End If
                    For Each ReponseMenu As ReponseMenu In menu.Reponses
                        If ReponseMenu.Libelle.ToLower().Contains(texte.ToLower()) Then
                            menuapresfiltre = True
                        End If
                    Next


                    If menuapresfiltre = True Then 'ajout du menu apres filtre
                        If partieafficher = False Then
                            pnlResultats.AjouterPartie(pp.Libelle, pp.Numero)
                            partieafficher = True
                        End If

                        ' The answers are shown as one block, with each response label followed by
                        ' a line break.
                        Dim reponses As String = ""
                        For Each ReponseMenu As ReponseMenu In menu.Reponses
                            reponses &= ReponseMenu.Libelle & vbNewLine
                        Next

                        ' The displayed label is cut at the first "~". For example, "Sexe~M"
                        ' becomes "Sexe". A "~" at position 0 gives IndexOf = 0, so the label is
                        ' kept whole rather than becoming empty.
                        If menu.Libelle.IndexOf("~") > 0 Then
                            pnlResultats.AjouterMenuPartie(menu.Libelle.Substring(0, menu.Libelle.IndexOf("~")), reponses, False, False, 0, 0, menu.Nom)
                        Else
                            pnlResultats.AjouterMenuPartie(menu.Libelle, reponses, False, False, 0, 0, menu.Nom)
                        End If
                    End If ' fin du filtre
                ElseIf TypeOf pa Is Index Then 'si indexé
                    index = pa
                    ' Each menu inside an Index is filtered and added exactly like a direct menu,
                    ' under the same part header.
                    For Each tmpmenu As Menu In index.Menus
                        menu = tmpmenu
                        menuapresfiltre = False
                        If menu.Libelle.ToLower().Contains(texte.ToLower()) Then  'menu contenant le filtre réponse
                            menuapresfiltre = True
                        End If
                        For Each ReponseMenu As ReponseMenu In menu.Reponses
                            If ReponseMenu.Libelle.ToLower().Contains(texte.ToLower()) Then
                                menuapresfiltre = True
                            End If
                        Next


                        If menuapresfiltre = True Then 'ajout du menu apres filtre
                            If partieafficher = False Then
                                pnlResultats.AjouterPartie(pp.Libelle, pp.Numero)
                                partieafficher = True
                            End If
                            Dim reponses As String = ""
                            For Each ReponseMenu As ReponseMenu In menu.Reponses
                                reponses &= ReponseMenu.Libelle & vbNewLine
                            Next
                            If menu.Libelle.IndexOf("~") > 0 Then
                                pnlResultats.AjouterMenuPartie(menu.Libelle.Substring(0, menu.Libelle.IndexOf("~")), reponses, False, False, 0, 0, menu.Nom)
                            Else
                                pnlResultats.AjouterMenuPartie(menu.Libelle, reponses, False, False, 0, 0, menu.Nom)
                            End If
                        End If 'fin du filtre

                    Next
                End If
            Next
        Next
        pnlResultats.Rafficher()
    End Sub

    ''' <summary>
    ''' The clicked result line is the sender. Its NomMenu identifies the target menu, and the
    ''' window only closes if the navigation reports success.
    ''' </summary>
    Private Sub pnlResultats_onLigneRaoClick(sender As Object, e As System.EventArgs) Handles pnlResultats.onLigneRaoClick
        Dim ligneRAO As LigneRao = CType(sender, LigneRao)
        If ModEvt.AllerAuMenu(ligneRAO.NomMenu, 0) Then Close()
    End Sub

    Private Sub BtFermer_Click(sender As System.Object, e As System.EventArgs) Handles BtFermer.Click
        Me.Close()
    End Sub

#End Region

End Class
