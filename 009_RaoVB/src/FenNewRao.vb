Imports Common.Logging
Imports Word = Microsoft.Office.Interop.Word

''' <summary>
''' Drafting window, docked at the left of the screen beside Word. In drafting (gNewInterfaceType
''' "RAO") its tab buttons show the modelling choices, the questions or the answers, the variables
''' and the styles of the deed; for products ("PROD") it shows the generated documents and, from its
''' menu, the document models.
''' </summary>
Public Class FenNewRao

    Private Shared log As ILog = LogManager.GetLogger(GetType(FenNewRao))

    ''' <summary>
    ''' Built only for products, at Load: its constructor reads the working folder of the loaded
    ''' configuration, which does not exist yet when ModMain creates this window.
    ''' </summary>
    Friend WithEvents OngletModeleProd1 As OngletModeleProd

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Opens on the answers of the deed, which switch to the modelling tab when nothing is drafted
    ''' yet, or on the product list, then places the window and Word side by side.
    ''' </summary>
    Private Sub FenNewRao_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If gNewInterfaceType = "PROD" Then
            For Each lControle As Control In pnlEntete.Controls
                If TypeOf lControle Is BoutonOnglet Then lControle.Visible = False
            Next
            OngletModeleProd1 = New OngletModeleProd With {.Name = "OngletModeleProd1", .Dock = DockStyle.Fill, .Visible = False}
            pnlOnglets.Controls.Add(OngletModeleProd1)
            AfficherOnglet(OngletProd1)
            OngletProd1.Charger()
        Else
            btnOngletModification.Selectionner(False)
            AfficherOnglet(OngletRaoVisu1)
            OngletRaoVisu1.Charger()
        End If
        btnVueRao1_Click(Me, EventArgs.Empty)
    End Sub

    Private Sub AfficherOnglet(ByVal pOnglet As Control)
        For Each lOnglet As Control In pnlOnglets.Controls
            lOnglet.Visible = lOnglet Is pOnglet
        Next
    End Sub

#Region "Onglets"
    Private Sub btnOngletModelisation_Click(sender As Object, e As EventArgs) Handles btnOngletModelisation.Click
        AfficherOnglet(OngletModele1)
    End Sub

    ''' <summary>
    ''' While no drafting has run in this session (gNewRaoDejaFaite = 0) the tab starts it; afterwards
    ''' it shows the answers.
    ''' </summary>
    Private Sub btnOngletModification_Click(sender As Object, e As EventArgs) Handles btnOngletModification.Click
        If gNewRaoDejaFaite = 0 Then
            AfficherOnglet(OngletRaoModif1)
            OngletRaoModif1.Charger(True)
        Else
            AfficherOnglet(OngletRaoVisu1)
            OngletRaoVisu1.Charger()
        End If
    End Sub

    Private Sub btnOngletVariables_Click(sender As Object, e As EventArgs) Handles btnOngletVariables.Click
        AfficherOnglet(OngletVar1)
        OngletVar1.Charger()
    End Sub

    Private Sub btnOngletStyles_Click(sender As Object, e As EventArgs) Handles btnOngletStyles.Click
        AfficherOnglet(OngletStyles1)
        OngletStyles1.Charger()
    End Sub

    Private Sub mnuProduits_Click(sender As Object, e As EventArgs) Handles mnuProduits.Click
        AfficherOnglet(OngletProd1)
    End Sub

    Private Sub mnuModelesProd_Click(sender As Object, e As EventArgs) Handles mnuModelesProd.Click
        AfficherOnglet(OngletModeleProd1)
        OngletModeleProd1.ChargerListeModele()
    End Sub
#End Region

#Region "Menus"
    Public Sub AfficherMenuVues(ByVal pBouton As Object)
        Dim lBouton As Control = CType(pBouton, Control)
        cmsVues.Show(lBouton, New Point(0, lBouton.Height))
    End Sub

    Public Sub AfficherMenuRi()
        cmsRi.Show(Cursor.Position)
    End Sub

    Public Sub AfficherMenuStyle()
        cmsRi.Show(Cursor.Position)
    End Sub

    Public Sub AfficherMenuCalcul()
        cmsCalcul.Show(Cursor.Position)
    End Sub

    Public Sub AfficherProdMenuRi()
        cmsProdRi.Show(Cursor.Position)
    End Sub

    ''' <summary>
    ''' RAO view: this window over the working area's height at its left, Word on the rest. Word
    ''' takes points, hence the pixels * 100 \ 133 of AfficherDocSprod.
    ''' </summary>
    Public Sub btnVueRao1_Click(sender As Object, e As EventArgs) Handles btnVueRao1.Click
        Dim lEcran As Rectangle = Screen.FromControl(Me).WorkingArea
        If WindowState <> FormWindowState.Normal Then WindowState = FormWindowState.Normal
        SetBounds(lEcran.Left, lEcran.Top, Width, lEcran.Height)
        If gMonWord Is Nothing Then Exit Sub
        Try
            gMonWord.WindowState = Word.WdWindowState.wdWindowStateNormal
            gMonWord.Move((lEcran.Left + Width) * 100 \ 133, lEcran.Top * 100 \ 133)
            gMonWord.Resize((lEcran.Width - Width) * 100 \ 133, lEcran.Height * 100 \ 133)
        Catch ex As Exception
            log.Warn("Vue RAO : " & ex.Message)
        End Try
    End Sub

    Private Sub mnuRechercheTrame_Click(sender As Object, e As EventArgs) Handles mnuRechercheTrame.Click
        Dim lFen As New FenRechercheTrame("")
        lFen.Show()
    End Sub

    Private Sub mnuEnregistrer_Click(sender As Object, e As EventArgs) Handles mnuEnregistrer.Click
        Sauvegarder()
    End Sub

    ''' <summary>
    ''' Recomputes the amounts of the deed as the end of a drafting does.
    ''' </summary>
    Private Sub mnuRecalculer_Click(sender As Object, e As EventArgs) Handles mnuRecalculer.Click
        Try
            NewActiveHiddenWindow()
            gMonWord.Run("RecalculWithHide", 1)
        Catch ex As Exception
            WriteTrace(" Echec RecalculWithHide")
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Saves the deed as Word's ENREGISTREMENT request does: when SaveDoc returns 1 the drafting is
    ''' ended with KUNLOAD.
    ''' </summary>
    Public Sub Sauvegarder()
        If SaveDoc() <> 0 Then gpxRao.VBCEvent.iSetEvtCode(KConst.KUNLOAD)
    End Sub

    Private Sub BtHistoChange_Click(sender As Object, e As EventArgs) Handles BtHistoChange.Click
        Dim lFen As New FrHisto
        lFen.ShowDialog()
        lFen.Dispose()
    End Sub

End Class
