Imports Common.Logging
Imports Word = Microsoft.Office.Interop.Word

''' <summary>
''' One row of the product list: a generated document with its designation and its tick box. A
''' click selects the row; the selected row is ticked until it is deselected, unless the user ticked
''' it himself (cCocheManuelle).
''' </summary>
Public Class LigneProduit

    Private Shared log As ILog = LogManager.GetLogger(GetType(LigneProduit))

#Region "Attributs"
    Private cListeRao As ListeRao
    Private cMonDoc As Word.Document
    Private cNomDoc As String
    Private cDesignation As String
    Private cAfficherDoc As Boolean = True
    Private cGeneration As Boolean = False
    Private cChangementAuto As Boolean = False
    ''' <summary>
    ''' True once the box was ticked by the user or by "tout sélectionner".
    ''' </summary>
    Public cCocheManuelle As Boolean = False
#End Region

#Region "Proprietes"
    Public Property MonDoc() As Word.Document
        Get
            Return cMonDoc
        End Get
        Set(ByVal value As Word.Document)
            cMonDoc = value
        End Set
    End Property

    Public ReadOnly Property NomDoc() As String
        Get
            Return cNomDoc
        End Get
    End Property

    Public ReadOnly Property IsCoche() As Boolean
        Get
            Return cbCoche.Checked
        End Get
    End Property

    ''' <summary>
    ''' Shows or hides the document's Word window.
    ''' </summary>
    Public Property AfficherDoc() As Boolean
        Get
            Return cAfficherDoc
        End Get
        Set(ByVal value As Boolean)
            cAfficherDoc = value
            Try
                cMonDoc.ActiveWindow.Visible = value
            Catch ex As Exception
                log.Warn("AfficherDoc " & cNomDoc & " : " & ex.Message)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' True while the document is being generated: the row says so and cannot be ticked.
    ''' </summary>
    Public Property Generation() As Boolean
        Get
            Return cGeneration
        End Get
        Set(ByVal value As Boolean)
            cGeneration = value
            cbCoche.Enabled = Not value
            lblEtat.Text = If(value, "Génération en cours...", cNomDoc)
            lblEtat.Refresh()
        End Set
    End Property
#End Region

#Region "Constructeur"
    Public Sub New(ByVal pListeRao As ListeRao, ByVal pDoc As Word.Document, ByVal pNomDoc As String, ByVal pDesignation As String)

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        cListeRao = pListeRao
        cMonDoc = pDoc
        cNomDoc = pNomDoc
        cDesignation = pDesignation
        lblDesignation.Text = pDesignation
        lblEtat.Text = pNomDoc
    End Sub
#End Region

#Region "Methodes privees"
    Private Sub LigneProduit_Click(sender As Object, e As EventArgs) Handles lblDesignation.Click, lblEtat.Click, pnlDegrade.Click
        cListeRao.SelectionnerProduit(Me)
    End Sub

    Private Sub cbCoche_CheckedChanged(sender As Object, e As EventArgs) Handles cbCoche.CheckedChanged
        If Not cChangementAuto Then cCocheManuelle = cbCoche.Checked
    End Sub

    Private Sub CocherAuto(ByVal pCoche As Boolean)
        cChangementAuto = True
        cbCoche.Checked = pCoche
        cChangementAuto = False
    End Sub
#End Region

#Region "Methodes publiques"
    ''' <summary>
    ''' Same look as a selected LigneRao: green gradient and white text.
    ''' </summary>
    Public Sub Selectionner()
        Me.pnlDegrade.BackColor = Color.Transparent
        Me.pnlDegrade.BackgroundImage = My.Resources.DegradeVert
        Me.lblDesignation.ForeColor = Color.White
        Me.lblEtat.ForeColor = Color.White
        If Not cCocheManuelle Then CocherAuto(True)
    End Sub

    Public Sub Deselectionner()
        Me.pnlDegrade.BackColor = Color.White
        Me.pnlDegrade.BackgroundImage = Nothing
        Me.lblDesignation.ForeColor = ModNewRao.KCouleurQuestion
        Me.lblEtat.ForeColor = ModNewRao.KCouleurReponse
        If Not cCocheManuelle Then CocherAuto(False)
    End Sub
#End Region

End Class
