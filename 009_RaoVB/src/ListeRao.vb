' Shows a stacked, scrollable list in pnlRao of either parts (LignePartieRao) holding menu rows
' (LigneRao) and index rows (LigneIndexRao) with their own menu rows, or product rows
' (LigneProduit). InitialiserVisuRao reads entries from the native gpxRao structures and feeds
' AjouterPartie, AjouterIndex and the AjouterMenu methods. Those methods attach to the shared
' cursors PartieEnCours and IndexEnCours, so a part must come before its rows and an index before
' its menus. AjouterControle places each control under cLastPosControl, and Rafficher rebuilds the
' panel applying collapse state and the auto/flag filter. Deletion methods, driven by the
' context-menu handlers, trim the tree from a given row onward.
Imports Authentic.Rao
Imports Authentic.Outils
Imports Authentic.Utile
Imports Authentic.Windows
Imports Authentic.Windows.Forms
Imports Microsoft.Office
Imports Word = Microsoft.Office.Interop.Word
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Runtime.ExceptionServices
Imports System.Text
Imports Common.Logging


Public Class ListeRao : Inherits UserControl

    Private Shared log As ILog = LogManager.GetLogger(GetType(ListeRao))
    ''' <summary>
    ''' Last control placed in pnlRao; AjouterControle puts the next control right under it. Every
    ''' path that clears pnlRao sets it back to Nothing so the first new control lands at Y = 0, and
    ''' the deletion methods reset it to the panel's last remaining control.
    ''' </summary>
    Dim cLastPosControl As Control
    Dim cListeProduits As ArrayList ' contient la liste des Produit
    Dim cListeParties As ArrayList ' contient la liste des Partie
    ''' <summary>
    ''' Display filter read by Rafficher and the incremental Ajouter methods: cMasquerAuto hides
    ''' automatic rows and cAfficherFlag restricts the list to flagged rows; the combined rule is
    ''' traced in Rafficher.
    ''' </summary>
    Dim cMasquerAuto As Boolean = True
    Dim cAfficherFlag As Boolean = True
    Public PartieEnCours As LignePartieRao
    Public IndexEnCours As LigneIndexRao
    Public MenuEnCours As LigneRao
    Public MenuSelection As LigneRao
    Public ProduitSelection As LigneProduit
    ''' <summary>
    ''' When True, rows are laid out as soon as they are added instead of waiting for Rafficher, and
    ''' each new part starts collapsed. Exposed both as this public field and through ListeEnModif.
    ''' </summary>
    Public cListeEnModif As Boolean = False

    Public ReadOnly Property ListeParties() As ArrayList
        Get
            Return cListeParties
        End Get
    End Property

    Public ReadOnly Property ListeProduits() As ArrayList
        Get
            Return cListeProduits
        End Get
    End Property

    Public Property MasquerMenusAuto() As Boolean
        Get
            Return cMasquerAuto
        End Get
        Set(ByVal value As Boolean)
            cMasquerAuto = value
        End Set
    End Property

    Public Property AfficherQueFlag() As Boolean
        Get
            Return cAfficherFlag
        End Get
        Set(ByVal value As Boolean)
            cAfficherFlag = value
        End Set
    End Property

    Public Property ListeEnModif() As Boolean
        Get
            Return cListeEnModif
        End Get
        Set(ByVal value As Boolean)
            cListeEnModif = value
        End Set
    End Property

    ''' <summary>
    ''' Double buffering limits flicker while many rows are added and moved; both lists start empty
    ''' so Rafficher and RafficherProduits can run before any data is loaded.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        Me.DoubleBuffered = True

        cListeParties = New ArrayList()
        cListeProduits = New ArrayList()

    End Sub

    ''' <summary>
    ''' Appends one control to pnlRao below the previous one and records it as cLastPosControl. Rows
    ''' of an index get a 15-pixel left indent and show their pnlTraitIdx marker; rows whose
    ''' name-index key appears in gTabTagMenuIdxImport are marked Import. Example: a previous
    ''' control at Y = 40 with height 25 puts this one at Y = 65.
    ''' </summary>
    Private Sub AjouterControle(ByVal pControle As Control)
        Dim lIndent As Integer = 0
        If TypeOf (pControle) Is LigneRao Then
            Dim lLigne As LigneRao = pControle
            If lLigne.IndexParent IsNot Nothing Then
                lIndent = 15
            End If
            If gTabTagMenuIdxImport.Length > 0 Then
                ' The key is NomMenu, a dash and NumIdx, so menu MENU2 with index 3 is looked up
                ' as "MENU2-3".
                If Array.IndexOf(gTabTagMenuIdxImport, lLigne.NomMenu & "-" & lLigne.NumIdx) >= 0 Then
                    lLigne.Import = True
                End If
            End If
        End If
        pControle.Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top

        ' Width is set to the control's width minus 5 before insertion; the left and right anchors
        ' then make it follow later resizes while the top anchor keeps its computed Y.
        pControle.Size = New Size(Me.Width - 5, pControle.Height)
        pnlRao.Controls.Add(pControle)
        If cLastPosControl IsNot Nothing Then
            pControle.Location = New Point(lIndent, cLastPosControl.Location.Y + cLastPosControl.Height)
        Else
            pControle.Location = New Point(lIndent, 0)
        End If
        ' Only the index-row indent of 15 passes this test, so rows placed at indent 0 never show
        ' the marker.
        If lIndent > 3 Then
            If TypeOf (pControle) Is LigneRao Then
                Dim ligneR As LigneRao = pControle
                ligneR.pnlTraitIdx.Visible = True
            End If
        End If
        cLastPosControl = pControle

    End Sub


#Region "Gestion des Liste"
    ''' <summary>
    ''' The attribute lets the Catch below also receive corrupted-state exceptions such as access
    ''' violations raised during the native calls, so they are logged instead of ending the process.
    ''' Returns 1 once any part yields at least one entry, else 0; after an exception the value
    ''' reached so far is returned.
    ''' </summary>
    <HandleProcessCorruptedStateExceptions> _
    Public Function InitialiserVisuRao() As Integer
        Dim lReturn As Integer = 0

        Try
            WriteTrace("InitialiserVisuRao")
            Dim lNumPartie As Integer = 0
            Dim lNbPartie, lCpt, lPos As Integer

            ' Only the part list is cleared here; the panel is cleared later by Rafficher.
            ' PartieEnCours is not reset, but AjouterPartie replaces it before any row of a part
            ' is attached, since both depend on VbMenuRepNb being above zero.
            cListeParties.Clear()

            SansTesterUntilNextIdx(gpxRao)
            GetPartie(gpxRao)
            ' lNbPartie is the last zero-based part position, so the loop below visits VbPartieNb
            ' entries.
            lNbPartie = gpxRao.VBCPartie.VbPartieNb - 1
            Dim lIPointer As IntPtr

            For lCpt = 0 To lNbPartie
                ' Element n is read at offset n times the pointer size.
                lPos = lCpt * IntPtr.Size
                ' Each entry of VbPartieTab is a pointer to a block freed with FreeCoTaskMem, and
                ' the array itself is freed after the loop; the rest of this method reads
                ' VbPartieNb but never VbPartieTab.
                lIPointer = Marshal.ReadIntPtr(gpxRao.VBCPartie.VbPartieTab, lPos)
                Marshal.FreeCoTaskMem(lIPointer)
            Next

            Marshal.FreeCoTaskMem(gpxRao.VBCPartie.VbPartieTab)

            Dim lNumIdx As Integer
            Dim lNumIdxHistMenu As Integer
            Dim lStrQuestion As String
            Dim lStrReponse As String
            Dim lStrMenuCode As String
            Dim lIsMenuFlag As Boolean
            Dim lLastMenuOK As Integer
            Dim lMenuList As Boolean
            Dim lNumOrdre As Integer
            Dim lNumIdxImport As Integer
            Dim lNumOrdreImport As Integer

            ' Parts are selected by 1-based number through VbPartieSelectBon before
            ' GetPartieMenuRepDtChoix fills VBCMenuRep for that part. A part with no entries gets
            ' no row, so numbers can skip: with three parts and the second empty, rows 1 and 3 are
            ' created.
            For lNumPartie = 0 To gpxRao.VBCPartie.VbPartieNb - 1
                gpxRao.VBCPartie.VbPartieSelectBon = lNumPartie + 1
                GetPartieMenuRepDtChoix(gpxGlo, gpxRao)
                If gpxRao.VBCMenuRep.VbMenuRepNb > 0 Then
                    AjouterPartie(GetNomPartieRao(), lNumPartie + 1)
                End If
                For lCpt = 0 To gpxRao.VBCMenuRep.VbMenuRepNb - 1
                    lReturn = 1
                    ' GetVBCReponseRao reads entry lCpt at byte offset lCpt * 4 (entry 3 at offset
                    ' 12) and fills the remaining arguments with that entry's fields.
                    lPos = lCpt * 4
                    GetVBCReponseRao(lPos, lLastMenuOK, lNumIdxHistMenu, lStrQuestion, lStrReponse, lMenuList, lNumOrdre, lStrMenuCode, lNumIdx, lNumIdxImport, lNumOrdreImport)
                    ' Keeps only the text before the first tilde, so "Question~extra" becomes
                    ' "Question"; a tilde at position 0 fails the > 0 test and the text is kept
                    ' whole.
                    If lStrQuestion.IndexOf("~") > 0 Then
                        lStrQuestion = lStrQuestion.Substring(0, lStrQuestion.IndexOf("~"))
                    End If
                    ' A zero lLastMenuOK makes a menu row, anything else an index row. List menus
                    ' are never flagged, and lMenuList is passed in the pAuto position, so the
                    ' display filter treats list menus as automatic. A zero lNumIdxHistMenu
                    ' attaches the menu directly to the part, otherwise to IndexEnCours, the index
                    ' added most recently.
                    If lLastMenuOK = 0 Then
                        If Not lMenuList Then
                            lIsMenuFlag = IsMenuFlag(lStrMenuCode, lNumIdxHistMenu)
                        Else
                            lIsMenuFlag = False
                        End If
                        If lNumIdxHistMenu = 0 Then
                            AjouterMenuPartie(lStrQuestion, lStrReponse, lIsMenuFlag, lMenuList, lNumIdxHistMenu, lNumOrdre, lStrMenuCode)
                        Else
                            AjouterMenuIndex(lStrQuestion, lStrReponse, lIsMenuFlag, lMenuList, lNumIdxHistMenu, lNumOrdre, lStrMenuCode)
                        End If
                    Else
                        AjouterIndex(lStrQuestion, lNumIdxHistMenu, lNumOrdre, lStrMenuCode, lNumIdx, lNumIdxImport, lNumOrdreImport)
                    End If
                Next
                ' Releases this part's VBCMenuRep entries before the next part is selected and
                ' read.
                FreeVBCMenuRep()
            Next

            ' Lays out the rebuilt tree; the Ajouter calls above place nothing unless
            ' cListeEnModif is True.
            Rafficher()
            WriteTrace("Fin InitialiserVisuRao")

        Catch ex As Exception
            WriteTraceException(ex)
        End Try
        Return lReturn
    End Function

    Public Delegate Sub LigneRaoClickEventHandler(sender As Object, e As EventArgs)
    Public Event onLigneRaoClick As LigneRaoClickEventHandler

    ''' <summary>
    ''' Raises onLigneRaoClick with the given row as sender and empty event data.
    ''' </summary>
    Friend Sub RaiseLigneRaoClick(ligneRao As LigneRao)
        RaiseEvent onLigneRaoClick(ligneRao, New EventArgs())
    End Sub

    ''' <summary>
    ''' Marks every part collapsed; Rafficher lays out a collapsed part's header but none of its
    ''' rows.
    ''' </summary>
    Public Sub ReduireParties()
        For Each lPartie As LignePartieRao In cListeParties
            lPartie.IsMasquee = True
        Next
    End Sub

    Public Sub ReduirePartie(ByVal pPartie As LignePartieRao)
        If pPartie IsNot Nothing Then
            pPartie.IsMasquee = True
        End If
    End Sub

    Public Function IsPartieDeveloppee(ByVal aNumPartie As Integer) As Boolean
        For Each lPartie As LignePartieRao In cListeParties
            If lPartie.NumPartie = aNumPartie Then
                Return Not lPartie.IsMasquee
            End If
        Next
        ' Normalement, on a trouvé la partie, cette ligne de code ne sera pas appelée sauf erreur
        Return True
    End Function

    Public Sub DevelopperParties()
        For Each lPartie As LignePartieRao In cListeParties
            lPartie.IsMasquee = False
        Next
    End Sub

    ''' <summary>
    ''' Expands only the first part whose NumPartie matches; an unknown number changes nothing.
    ''' </summary>
    Public Sub DevelopperParties(ByVal aNumPartie As Integer)
        For Each lPartie As LignePartieRao In cListeParties
            If lPartie.NumPartie = aNumPartie Then
                lPartie.IsMasquee = False
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds pnlRao from cListeParties: every part header is placed, and an expanded part's rows
    ''' are placed in order, each through the same auto/flag filter. An index row's own menus are
    ''' visited even when the index row itself is filtered out. The scroll offset is restored
    ''' afterwards and the rest window, if one exists, is asked to update.
    ''' </summary>
    Public Sub Rafficher()

        ' AutoScrollPosition reads back negative offsets while its setter takes positive ones;
        ' Math.Abs below converts them, so a panel scrolled down 120 pixels reads (0, -120) and is
        ' set back to (0, 120).
        Dim lScrollPosition As Point = pnlRao.AutoScrollPosition


        cLastPosControl = Nothing
        pnlRao.Controls.Clear()

        pnlRao.SuspendDrawing()
        For Each lPartie As LignePartieRao In cListeParties
            AjouterControle(lPartie)
            If Not lPartie.IsMasquee Then
                For Each lMenu As ILigneRao In lPartie.ListeMenus
                    ' A row is hidden only when at least one option is on and the row passes both
                    ' the auto test (auto rows are not masked, or the row is auto) and the flag
                    ' test (flag-only is off, or the row is unflagged). Worked cases: both options
                    ' off shows everything; masking auto alone shows non-auto rows; flag-only
                    ' alone shows flagged rows; both on shows a row that is non-auto or flagged.
                    If Not ((Not cMasquerAuto OrElse lMenu.IsAuto) AndAlso
                        (Not cAfficherFlag OrElse Not lMenu.IsFlag)) OrElse
                        (Not cAfficherFlag AndAlso Not cMasquerAuto) Then
                        AjouterControle(lMenu)
                    End If
                    If TypeOf (lMenu) Is LigneIndexRao Then
                        Dim lIndex As LigneIndexRao = lMenu
                        For Each lMenuIdx As ILigneRao In lIndex.ListeMenus
                            If Not ((Not cMasquerAuto OrElse lMenuIdx.IsAuto) AndAlso
                                (Not cAfficherFlag OrElse Not lMenuIdx.IsFlag)) OrElse
                                (Not cAfficherFlag AndAlso Not cMasquerAuto) Then
                                AjouterControle(lMenuIdx)
                            End If
                        Next
                    End If
                Next
            End If
        Next
        pnlRao.ResumeDrawing()

        pnlRao.AutoScrollPosition = New Point(Math.Abs(lScrollPosition.X), Math.Abs(lScrollPosition.Y))
        ' The null-conditional call skips the update when gFenRestRao is Nothing.
        gFenRestRao?.UpdateRestRao()
    End Sub
    ''' <summary>
    ''' Shows product rows in place of parts, using the same stacking. When nothing is selected yet
    ''' the first product is selected, which needs at least one product: cListeProduits(0) on an
    ''' empty list throws ArgumentOutOfRangeException.
    ''' </summary>
    Public Sub RafficherProduits()
        cLastPosControl = Nothing
        pnlRao.Controls.Clear()
        pnlRao.SuspendDrawing()
        For Each lLigne As LigneProduit In cListeProduits
            AjouterControle(lLigne)
        Next
        If ProduitSelection Is Nothing Then
            SelectionnerProduit(cListeProduits(0))
        End If
        pnlRao.ResumeDrawing()
    End Sub

    ''' <summary>
    ''' Unlike parts and menus, a product row is always placed in the panel at once, below the last
    ''' placed control.
    ''' </summary>
    Public Function AjouterProduit(pDoc As Word.Document, pNomDoc As String, pDesignation As String) As LigneProduit
        Dim lLigneProduit As New LigneProduit(Me, pDoc, pNomDoc, pDesignation)
        cListeProduits.Add(lLigneProduit)
        AjouterControle(lLigneProduit)
        Return lLigneProduit
    End Function

    ''' <summary>
    ''' Makes the new part the current part, so every following AjouterIndex and AjouterMenu call
    ''' attaches to it. In modification mode the part is placed collapsed, which keeps
    ''' AjouterMenuPartie, AjouterMenuIndex and AjouterIndex from placing its rows.
    ''' </summary>
    Public Sub AjouterPartie(pNomPartie As String, pNumPartie As Integer)
        Dim lLastPartie As LignePartieRao = PartieEnCours
        PartieEnCours = New LignePartieRao(Me, pNomPartie, pNumPartie)
        cListeParties.Add(PartieEnCours)

        If cListeEnModif Then
            PartieEnCours.IsMasquee = True
            AjouterControle(PartieEnCours)
        End If
    End Sub
    ''' <summary>
    ''' Creates a menu row with no parent index, so AjouterControle gives it no indent;
    ''' PartieEnCours must already be set by AjouterPartie. In modification mode the row is placed
    ''' at once if it passes the filter traced in Rafficher and its part is expanded.
    ''' </summary>
    Public Sub AjouterMenuPartie(pQuestion As String, _
                           pReponse As String, _
                           pFlag As Boolean, _
                           pAuto As Boolean, _
                           pNumIndex As Integer, _
                           pPosMenu As Integer, _
                           pMenuNom As String)
        MenuEnCours = New LigneRao(Me, PartieEnCours, Nothing, pQuestion, pReponse, pFlag, pAuto, pNumIndex, pPosMenu, pMenuNom)
        PartieEnCours.AjouterMenu(MenuEnCours)


        If cListeEnModif Then
            If Not ((Not cMasquerAuto OrElse pAuto) AndAlso
                (Not cAfficherFlag OrElse Not pFlag)) OrElse
                (Not cAfficherFlag AndAlso Not cMasquerAuto) Then
                If Not PartieEnCours.IsMasquee Then
                    AjouterControle(MenuEnCours)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same as AjouterMenuPartie, but the row belongs to IndexEnCours, which must have been set by
    ''' AjouterIndex and not cleared by ClearIndex; its IndexParent gives it the 15-pixel indent.
    ''' </summary>
    Public Sub AjouterMenuIndex(pQuestion As String, _
                    pReponse As String, _
                    pFlag As Boolean, _
                    pAuto As Boolean, _
                    pNumIndex As Integer, _
                    pPosMenu As Integer, _
                    pMenuNom As String)
        MenuEnCours = New LigneRao(Me, PartieEnCours, IndexEnCours, pQuestion, pReponse, pFlag, pAuto, pNumIndex, pPosMenu, pMenuNom)
        IndexEnCours.AjouterMenu(MenuEnCours)
        If cListeEnModif Then
            If Not ((Not cMasquerAuto OrElse pAuto) AndAlso
                 (Not cAfficherFlag OrElse Not pFlag)) OrElse
                 (Not cAfficherFlag AndAlso Not cMasquerAuto) Then
                If Not PartieEnCours.IsMasquee Then
                    AjouterControle(MenuEnCours)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Makes the new index the current index for following AjouterMenuIndex calls. In modification
    ''' mode it is placed whenever its part is expanded, without the auto/flag filter that Rafficher
    ''' applies to index rows.
    ''' </summary>
    Public Sub AjouterIndex(pMenu As String, pNumIndex As Integer, pPosMenu As Integer, pNomMenu As String, pPosHitMenu As Integer, pMenuTypeIdx As Integer, pMenuSTypeIdx As Integer)
        IndexEnCours = New LigneIndexRao(Me, PartieEnCours, pMenu, pNumIndex, pPosMenu, pNomMenu, pPosHitMenu, pMenuTypeIdx, pMenuSTypeIdx)
        PartieEnCours.AjouterIndex(IndexEnCours)
        If cListeEnModif Then
            If Not PartieEnCours.IsMasquee Then
                AjouterControle(IndexEnCours)
            End If
        End If
    End Sub
    ''' <summary>
    ''' After this, AjouterMenuIndex needs a new AjouterIndex call before it has an index to attach
    ''' to.
    ''' </summary>
    Public Sub ClearIndex()
        IndexEnCours = Nothing
    End Sub
    ''' <summary>
    ''' Empties both lists and the panel and resets the cursors and layout anchor. The removed
    ''' controls are not disposed (ClearAllChildControls does that), and MenuSelection and
    ''' ProduitSelection keep their values.
    ''' </summary>
    Public Sub ClearListe()
        cLastPosControl = Nothing
        cListeParties.Clear()
        cListeProduits.Clear()
        PartieEnCours = Nothing
        IndexEnCours = Nothing
        MenuEnCours = Nothing
        pnlRao.Controls.Clear()
    End Sub
#End Region

#Region "Gestion des Selection"
    ''' <summary>
    ''' Removes the row named lMenuNom with index lMenuIndex and every row after it, across all
    ''' parts. lMenuSelCtrl marks that the match has been seen: from then on each row reached is
    ''' removed, and an index row met after the match goes with its menus. Parts entered after the
    ''' match are removed whole. The last part and index entered before the match become
    ''' PartieEnCours and IndexEnCours, so later Ajouter calls append at the cut.
    ''' </summary>
    Public Sub SupprimerMenuAPartirDe(lMenuNom As String, lMenuIndex As String)
        Dim lMenuSelCtrl As Control
        Dim lPartieSup As Boolean
        Dim lDelete As Boolean

        For lPartieIdx As Integer = 0 To cListeParties.Count - 1
            ' VB evaluates the For bound once, so after removals the counter can pass the shrunken
            ' Count; this guard ends the loop then. The inner loops use the same guard.
            If lPartieIdx >= cListeParties.Count Then Exit For
            Dim lPartieRao As LignePartieRao = cListeParties(lPartieIdx)
            lPartieSup = False
            If lMenuSelCtrl IsNot Nothing Then
                lPartieSup = True
            Else
                PartieEnCours = lPartieRao
            End If

            For lMenuIdx As Integer = 0 To lPartieRao.ListeMenus.Count - 1
                If lMenuIdx >= lPartieRao.ListeMenus.Count Then Exit For
                Dim lMenuRao As ILigneRao = lPartieRao.ListeMenus(lMenuIdx)
                If TypeOf (lMenuRao) Is LigneRao Then
                    Dim lLigneRao As LigneRao = lMenuRao
                    If lLigneRao.NomMenu = lMenuNom AndAlso lLigneRao.NumIdx = lMenuIndex Then
                        lMenuSelCtrl = lLigneRao
                    End If

                    If lMenuSelCtrl IsNot Nothing Then
                        lPartieRao.SupprimerMenu(lLigneRao)
                        ' Steps back so the next pass reads this position again, where the row
                        ' that followed the removed one now sits. The matched row itself is
                        ' removed, since lMenuSelCtrl was set just above.
                        lMenuIdx -= 1
                    End If
                ElseIf TypeOf (lMenuRao) Is LigneIndexRao Then
                    Dim lLigneIndex As LigneIndexRao = lMenuRao
                    lDelete = False
                    If lLigneIndex.NomMenu = lMenuNom AndAlso lLigneIndex.NumIdx = lMenuIndex Then
                        lMenuSelCtrl = lLigneIndex
                    End If

                    ' lDelete is decided before the index's menus are walked: an index met at or
                    ' after the match is removed with all its menus, while an index whose menu is
                    ' the match keeps its row and loses only that menu and the ones after it.
                    If lMenuSelCtrl IsNot Nothing Then
                        lDelete = True
                    Else
                        IndexEnCours = lLigneIndex
                    End If

                    For lMenuIdxIdx As Integer = 0 To lLigneIndex.ListeMenus.Count - 1
                        If lMenuIdxIdx >= lLigneIndex.ListeMenus.Count Then Exit For

                        ' Rows inside an index are cast directly to LigneRao.
                        Dim lLigneRao As LigneRao = lLigneIndex.ListeMenus(lMenuIdxIdx)

                        If lLigneRao.NomMenu = lMenuNom AndAlso lLigneRao.NumIdx = lMenuIndex Then
                            lMenuSelCtrl = lLigneRao
                        End If

                        If lMenuSelCtrl IsNot Nothing Then
                            lLigneIndex.SupprimerMenu(lLigneRao)
                            lMenuIdxIdx -= 1
                        End If


                    Next

                    If lDelete Then
                        lPartieRao.SupprimerIndex(lLigneIndex)
                        lMenuIdx -= 1
                    End If
                End If


            Next
            ' Only parts entered after the match are dropped; the part holding the match keeps the
            ' rows before it.
            If lPartieSup Then
                cListeParties.Remove(lPartieRao)
                pnlRao.Controls.Remove(lPartieRao)
                lPartieIdx -= 1
            End If
        Next

        ' Re-anchors layout on the last control left in the panel so new rows append below it, and
        ' when the scrollbar shows, trims the scroll range to that control's bottom edge: Y = 300
        ' with height 25 gives 324.
        If pnlRao.Controls.Count > 0 Then
            cLastPosControl = pnlRao.Controls(pnlRao.Controls.Count - 1)
            If pnlRao.VerticalScroll.Visible Then
                SetMaximumAndScroll(cLastPosControl.Location.Y + cLastPosControl.Size.Height - 1)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes the row or index named lMenuNom with index lMenuIndex and everything after it, then
    ''' drops every part numbered above lNumPartie whether or not it held the match. lSupPartie is
    ''' never reset, so once set it keeps deleting through later parts. Returns 1 when the match was
    ''' found, else 0. PartieEnCours ends on the last kept part and IndexEnCours on the last index
    ''' row visited.
    ''' </summary>
    Public Function SupprimerMenuIndexAPartirDe(lNumPartie As Integer, lMenuNom As String, lMenuIndex As Integer) As Integer
        Dim lMenuSelCtrl As Control
        Dim lSupPartie As Boolean = False
        Dim lDeletePartie As Boolean

        For lPartieIdx As Integer = 0 To cListeParties.Count - 1
            If lPartieIdx >= cListeParties.Count Then Exit For

            Dim lPartieRao As LignePartieRao = cListeParties(lPartieIdx)
            lDeletePartie = False
            For lMenuIdx As Integer = 0 To lPartieRao.ListeMenus.Count - 1
                If lMenuIdx >= lPartieRao.ListeMenus.Count Then Exit For

                Dim lMenuRao As ILigneRao = lPartieRao.ListeMenus(lMenuIdx)
                If TypeOf (lMenuRao) Is LigneRao Then
                    Dim lLigneRao As LigneRao = lMenuRao
                    If lLigneRao.NomMenu = lMenuNom AndAlso lLigneRao.NumIdx = lMenuIndex Then
                        lSupPartie = True
                    End If


                    If lSupPartie Then
                        lPartieRao.SupprimerMenu(lLigneRao)
                        lMenuIdx -= 1
                    End If


                ElseIf TypeOf (lMenuRao) Is LigneIndexRao Then
                    Dim lLigneIndex As LigneIndexRao = lMenuRao
                    If lLigneIndex.NomMenu = lMenuNom AndAlso lLigneIndex.NumIdx = lMenuIndex Then
                        lSupPartie = True
                    End If
                    If lMenuSelCtrl IsNot Nothing Then
                        lSupPartie = True
                    Else
                        IndexEnCours = lLigneIndex
                    End If
                    ' A matched or later index is emptied menu by menu, then removed from its
                    ' part; the counters step back as in the menu branch.
                    If lSupPartie Then
                        For lMenuIdxIdx As Integer = 0 To lLigneIndex.ListeMenus.Count - 1
                            If lMenuIdxIdx >= lLigneIndex.ListeMenus.Count Then Exit For
                            Dim lLigneRao As LigneRao = lLigneIndex.ListeMenus(lMenuIdxIdx)
                            lLigneIndex.SupprimerMenu(lLigneRao)
                            lMenuIdxIdx -= 1
                        Next
                        lPartieRao.SupprimerIndex(lLigneIndex)
                        lMenuIdx -= 1
                    End If
                End If
            Next

            If lPartieRao.NumPartie > lNumPartie Then
                cListeParties.Remove(lPartieRao)
                pnlRao.Controls.Remove(lPartieRao)
                lPartieIdx -= 1
            Else
                PartieEnCours = lPartieRao
            End If
        Next

        ' Copies the resulting current part to ListeRaoModif so its later Ajouter calls attach
        ' there.
        ListeRaoModif.PartieEnCours = PartieEnCours
        If pnlRao.Controls.Count > 0 Then
            cLastPosControl = pnlRao.Controls(pnlRao.Controls.Count - 1)
            If pnlRao.VerticalScroll.Visible Then
                SetMaximumAndScroll(cLastPosControl.Location.Y + cLastPosControl.Size.Height - 1)
            End If
        End If

        If lSupPartie Then
            Return 1
        Else
            Return 0
        End If
    End Function
    Public Sub SupprimerMenuIndexApresDe(lNumPartie As Integer, lMenuNom As String, lMenuIndex As Integer)
        Dim lMenuSelCtrl As Control
        Dim lSupPartie As Boolean, lSupMenu As Integer

        lSupMenu = 0
        For lPartieidx As Integer = 0 To cListeParties.Count - 1
            If lPartieidx >= cListeParties.Count Then Exit For

            Dim lPartieRao As LignePartieRao = cListeParties(lPartieidx)
            lSupPartie = False
            For lMenuIdx As Integer = 0 To lPartieRao.ListeMenus.Count - 1
                If lMenuIdx >= lPartieRao.ListeMenus.Count Then Exit For

                Dim lMenuRao As ILigneRao = lPartieRao.ListeMenus(lMenuIdx)
                If TypeOf (lMenuRao) Is LigneRao Then
                    Dim lLigneRao As LigneRao = lMenuRao
                    If lSupMenu = 0 Then
                        If lLigneRao.NomMenu = lMenuNom AndAlso lLigneRao.NumIdx = lMenuIndex Then
                            lSupMenu = 1
                        End If
                    Else
                        lSupMenu = 2
                    End If

                    If lSupMenu = 2 Then
                        lPartieRao.SupprimerMenu(lLigneRao)
                        lMenuIdx -= 1
                    End If


                ElseIf TypeOf (lMenuRao) Is LigneIndexRao Then
                    Dim lLigneIndex As LigneIndexRao = lMenuRao
                    If lSupMenu = 0 Then
                        If lLigneIndex.NomMenu = lMenuNom AndAlso lLigneIndex.NumIdx = lMenuIndex Then
                            lSupMenu = 1
                        End If
                    Else
                        lSupMenu = 2
                    End If
                    If lMenuSelCtrl IsNot Nothing Then
                        lSupMenu = 1
                    Else
                        IndexEnCours = lLigneIndex
                    End If

                    If lSupMenu = 2 Then
                        For lMenuIdxIdx As Integer = 0 To lLigneIndex.ListeMenus.Count - 1
                            If lMenuIdxIdx >= lLigneIndex.ListeMenus.Count Then Exit For
                            Dim lLigneRao As LigneRao = lLigneIndex.ListeMenus(lMenuIdxIdx)
                            lLigneIndex.SupprimerMenu(lLigneRao)
                            lMenuIdxIdx -= 1
                        Next
                        lPartieRao.SupprimerIndex(lLigneIndex)
                        lMenuIdx -= 1
                    End If
                End If
            Next

            If lPartieRao.NumPartie > lNumPartie Then
                cListeParties.Remove(lPartieRao)
                pnlRao.Controls.Remove(lPartieRao)
                lPartieidx -= 1
            Else
                PartieEnCours = lPartieRao
            End If
        Next

        ListeRaoModif.PartieEnCours = PartieEnCours
        If pnlRao.Controls.Count > 0 Then
            cLastPosControl = pnlRao.Controls(pnlRao.Controls.Count - 1)
            If pnlRao.VerticalScroll.Visible Then
                SetMaximumAndScroll(cLastPosControl.Location.Y + cLastPosControl.Size.Height - 1)
            End If
        End If
    End Sub
    Public Sub DeselectionnerProduit()
        If ProduitSelection IsNot Nothing Then
            ProduitSelection.Deselectionner()
            ProduitSelection = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Switches the selection only when a different product is passed; OngletProd1.GererAffichage
    ''' runs in both cases, so the product tab refreshes even on a repeated selection.
    ''' </summary>
    Public Sub SelectionnerProduit(pLigneProduit As LigneProduit)

        If pLigneProduit IsNot ProduitSelection Then
            DeselectionnerProduit()
            pLigneProduit.Selectionner()
            ProduitSelection = pLigneProduit
        End If

        gwNewRao.OngletProd1.GererAffichage()


    End Sub
    Public Sub DeselectionnerMenu()
        If MenuSelection IsNot Nothing Then
            MenuSelection.Deselectionner()
            MenuSelection = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Always scrolls to the row, unlike the name-based overload, which scrolls only when the
    ''' vertical scrollbar is visible.
    ''' </summary>
    Public Sub SelectionnerMenu(pLigneRao As LigneRao)
        DeselectionnerMenu()

        pLigneRao.Selectionner()
        MenuSelection = pLigneRao
        ScrollToMenu(pLigneRao)
    End Sub

    ''' <summary>
    ''' Looks only at controls now in pnlRao, so a row in a collapsed part or hidden by the filter
    ''' is not found; in that case the previous selection is still cleared and nothing is selected.
    ''' The first match wins.
    ''' </summary>
    Public Sub SelectionnerMenu(pNomMenu As String, pIndex As Integer)
        DeselectionnerMenu()
        For lCpt As Integer = 0 To pnlRao.Controls.Count - 1
            Dim lControle As Control = pnlRao.Controls(lCpt)
            If TypeOf (lControle) Is LigneRao Then
                Dim lLigneRao As LigneRao = lControle
                If lLigneRao.NomMenu = pNomMenu And lLigneRao.NumIdx = pIndex Then
                    lLigneRao.Selectionner()
                    MenuSelection = lLigneRao
                    If pnlRao.VerticalScroll.Visible Then
                        ScrollToMenu(lLigneRao)
                    End If
                    Exit For
                End If
            ElseIf TypeOf (lControle) Is LigneIndexRao Then
                Dim lLigneIndex As LigneIndexRao = lControle
            ElseIf TypeOf (lControle) Is LignePartieRao Then
                Dim lLignePartie As LignePartieRao = lControle
            End If
        Next

    End Sub

    ''' <summary>
    ''' Location.Y is relative to the scrolled view and AutoScrollPosition.Y reads back as a
    ''' negative offset, so subtracting gives the row's position in the whole content. Scrolled 100
    ''' pixels (reads -100) with the row shown at Y = 50, the position is set to 150 and the row
    ''' moves to the top.
    ''' </summary>
    Public Sub ScrollToMenu(pLigneRao As LigneRao)
        pnlRao.AutoScrollPosition = New Point(0, pLigneRao.Location.Y - pnlRao.AutoScrollPosition.Y)
        pnlRao.PerformLayout()

    End Sub

    Public Sub ScrollToBottom()
        pnlRao.VerticalScroll.Value = pnlRao.VerticalScroll.Maximum
        pnlRao.PerformLayout()
    End Sub

    ''' <summary>
    ''' Value is assigned first and must lie within the current Minimum and Maximum, or the scroll
    ''' setter throws ArgumentOutOfRangeException; Maximum is then pulled to that value, so the
    ''' range ends at the given position.
    ''' </summary>
    Public Sub SetMaximumAndScroll(pMaximum As Integer)
        pnlRao.VerticalScroll.Value = pMaximum
        pnlRao.VerticalScroll.Maximum = pnlRao.VerticalScroll.Value
        pnlRao.PerformLayout()
    End Sub


    ''' <summary>
    ''' Text of the previous search; Rechercher uses it with cDerniereOccurenceRecherche so that
    ''' calling again with the same text moves to the next match.
    ''' </summary>
    Private cDerniereRecherche As String = ""

    Private cDerniereOccurenceRecherche As Control

    ''' <summary>
    ''' Acts only while a search is active: it resets the background of the controls now in pnlRao
    ''' to white and forgets the current occurrence, so the next search starts from the first match.
    ''' </summary>
    Public Sub EffacerRecherche()

        If cDerniereRecherche <> "" Then
            cDerniereOccurenceRecherche = Nothing
            cDerniereRecherche = ""
            For Each lIndex As Control In pnlRao.Controls
                lIndex.BackColor = Color.White
            Next
        End If
    End Sub
    ''' <summary>
    ''' Comparisons ignore case and accents, so "Été" matches "ete".
    ''' </summary>
    Private Function NormaliseString(pStr As String) As String
        Return RemoveDiacritics(pStr.ToLower())
    End Function

    ''' <summary>
    ''' FormD splits an accented letter into its base letter plus a combining mark (é becomes e
    ''' followed by a combining acute accent), the NonSpacingMark characters are dropped, and FormC
    ''' recombines what is left.
    ''' </summary>
    Private Function RemoveDiacritics(pStr As String) As String
        Dim lTmpStr As String = pStr.Normalize(System.Text.NormalizationForm.FormD)
        Dim sb As StringBuilder = New StringBuilder()
        For lCpt As Integer = 0 To lTmpStr.Length - 1
            Dim uc As Globalization.UnicodeCategory = Globalization.CharUnicodeInfo.GetUnicodeCategory(lTmpStr.Chars(lCpt))
            If uc <> Globalization.UnicodeCategory.NonSpacingMark Then
                sb.Append(lTmpStr.Chars(lCpt))
            End If
        Next

        Return sb.ToString().Normalize(System.Text.NormalizationForm.FormC)
    End Function

    ''' <summary>
    ''' Highlights every matching row with KCouleurSelection, expands any collapsed part holding a
    ''' match, and scrolls to one match: the first for a new text, otherwise the first match after
    ''' the previous occurrence. If the previous occurrence was the last match, the occurrence stays
    ''' on it. Rows in collapsed parts are searched too, since the walk goes through the parts'
    ''' ListeMenus rather than the panel.
    ''' </summary>
    Public Sub Rechercher(pTexte As String)
        If cDerniereRecherche <> pTexte Then
            EffacerRecherche()
            cDerniereRecherche = pTexte
        End If
        Dim lFound, lNextFound, lChanged As Boolean
        lFound = False
        lNextFound = False
        lChanged = False

        For Each lPartie As LignePartieRao In cListeParties
            For Each lControl As Control In lPartie.ListeMenus
                If TypeOf (lControl) Is LigneRao Then
                    Dim lLigneRao As LigneRao = lControl

                    ' Part-level menu rows are tested on Question and Reponse, index rows on their
                    ' lblIndex text, and menus inside an index on their lblQuestion and lblReponse
                    ' text.
                    If NormaliseString(lLigneRao.Question).IndexOf(NormaliseString(pTexte)) >= 0 OrElse _
                        NormaliseString(lLigneRao.Reponse).IndexOf(NormaliseString(pTexte)) >= 0 Then
                        lLigneRao.BackColor = KCouleurSelection
                        If lPartie.IsMasquee Then
                            lPartie.IsMasquee = False
                            lChanged = True
                        End If
                        If Not lFound AndAlso lControl Is cDerniereOccurenceRecherche Then
                            lFound = True
                        Else
                            If cDerniereOccurenceRecherche Is Nothing OrElse (lFound AndAlso Not lNextFound) Then
                                lNextFound = True
                                cDerniereOccurenceRecherche = lControl
                                ' Scrolls to the chosen match at its current position; expanding a
                                ' part moves rows, which is why the scroll is redone after
                                ' Rafficher below.
                                pnlRao.AutoScrollPosition = New Point(0, lLigneRao.Location.Y - pnlRao.AutoScrollPosition.Y)
                            End If
                        End If
                    End If
                ElseIf TypeOf (lControl) Is LigneIndexRao Then
                    Dim lLigneIndex As LigneIndexRao = lControl
                    If NormaliseString(lLigneIndex.lblIndex.Text).IndexOf(NormaliseString(pTexte)) >= 0 Then
                        lLigneIndex.BackColor = KCouleurSelection
                        If lPartie.IsMasquee Then
                            lPartie.IsMasquee = False
                            lChanged = True
                        End If
                        If Not lFound AndAlso lControl Is cDerniereOccurenceRecherche Then
                            lFound = True
                        Else
                            If cDerniereOccurenceRecherche Is Nothing OrElse (lFound AndAlso Not lNextFound) Then
                                lNextFound = True
                                cDerniereOccurenceRecherche = lControl
                                pnlRao.AutoScrollPosition = New Point(0, lLigneIndex.Location.Y - pnlRao.AutoScrollPosition.Y)
                            End If
                        End If
                    End If
                    For Each lSousControl As Control In lLigneIndex.ListeMenus
                        Dim lLigneRao As LigneRao = lSousControl
                        If NormaliseString(lLigneRao.lblQuestion.Text).IndexOf(NormaliseString(pTexte)) >= 0 OrElse _
                            NormaliseString(lLigneRao.lblReponse.Text).IndexOf(NormaliseString(pTexte)) >= 0 Then
                            lLigneRao.BackColor = KCouleurSelection
                            If lPartie.IsMasquee Then
                                lPartie.IsMasquee = False
                                lChanged = True
                            End If
                            If Not lFound AndAlso lSousControl Is cDerniereOccurenceRecherche Then
                                lFound = True
                            Else
                                If cDerniereOccurenceRecherche Is Nothing OrElse (lFound AndAlso Not lNextFound) Then
                                    lNextFound = True
                                    cDerniereOccurenceRecherche = lSousControl
                                    pnlRao.AutoScrollPosition = New Point(0, lLigneRao.Location.Y - pnlRao.AutoScrollPosition.Y)
                                End If
                            End If
                        End If
                    Next
                End If
            Next
        Next

        ' When a part was expanded, the panel is rebuilt and the scroll is recomputed from the
        ' occurrence's position after the rebuild.
        If lChanged Then
            Rafficher()
            If cDerniereOccurenceRecherche IsNot Nothing Then
                pnlRao.AutoScrollPosition = New Point(0, cDerniereOccurenceRecherche.Location.Y - pnlRao.AutoScrollPosition.Y)
            End If
        End If
    End Sub
#End Region

#Region "Evenement Menu"
    Private Sub AtteindreDansLacteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AtteindreDansLacteToolStripMenuItem.Click
        ' The context menu's Tag is read as the row it was opened on; the document jump uses that
        ' row's menu name and index.
        Dim lLigneRao As LigneRao = ContextMenuMenu.Tag
        GotoInDoc(lLigneRao.NomMenu, lLigneRao.NumIdx)
    End Sub

    ''' <summary>
    ''' In the visualisation tab, the request is refused with the gMsgTypeBad dialog when
    ''' gIsCtrlToDo is 1. Otherwise it is stored in the gNewForceModifierMenu globals (part, name,
    ''' position, index) before the modification tab is shown and loaded. In the modification tab,
    ''' the menu is edited directly, except for automatic rows, where nothing happens.
    ''' </summary>
    Private Sub ModifierToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ModifierToolStripMenuItem.Click
        If TypeOf (ContextMenuMenu.Tag) Is LigneRao Then
            Dim lLigneRao As LigneRao = ContextMenuMenu.Tag
            If gwNewRao.OngletRaoVisu1.Visible = True Then
                If gIsCtrlToDo = 1 Then
                    Dim lMsg As New FenMajRao
                    lMsg.TextMsg = gMsgTypeBad
                    WriteTrace(lMsg.TextMsg)
                    lMsg.ShowDialog()
                    lMsg.Dispose()
                Else
                    gNewForceModifierMenu = 1
                    gNewForceModifierMenuNumPartie = lLigneRao.PartieParent.NumPartie
                    gNewForceModifierMenuNomMenu = lLigneRao.NomMenu
                    gNewForceModifierMenuPosMenu = lLigneRao.PosMenu
                    gNewForceModifierMenuNumIdx = lLigneRao.NumIdx


                    gwNewRao.OngletRaoVisu1.Visible = False
                    gwNewRao.OngletRaoModif1.Visible = True
                    gwNewRao.OngletRaoModif1.Charger(True)

                End If
            Else
                If Not lLigneRao.IsAuto Then
                    gwNewRao.OngletRaoModif1.ModifierMenu(lLigneRao.PartieParent.NumPartie, lLigneRao.IndexParent, lLigneRao.NomMenu, lLigneRao.PosMenu, lLigneRao.NumIdx)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Toggles the flag: the stored flag is added or removed through AjouterFlagRao or
    ''' SupprimerFlagRao with the row's name and index, and the row's Flag is set to match.
    ''' Rafficher reads IsFlag when flag-only display is on.
    ''' </summary>
    Private Sub MarquerFlagToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MarquerFlagToolStripMenuItem.Click
        If TypeOf (ContextMenuMenu.Tag) Is LigneRao Then
            Dim lLigneRao As LigneRao = ContextMenuMenu.Tag
            If Not lLigneRao.IsFlag Then
                AjouterFlagRao(lLigneRao.NomMenu, lLigneRao.NumIdx)
                lLigneRao.Flag = True
            Else
                SupprimerFlagRao(lLigneRao.NomMenu, lLigneRao.NumIdx)
                lLigneRao.Flag = False
            End If
        End If
    End Sub

    Private Sub SupprimerJusquaLaFinToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SupprimerJusquaLaFinToolStripMenuItem.Click
        If TypeOf (ContextMenuMenu.Tag) Is LigneRao Then
            Dim lLigneRao As LigneRao = ContextMenuMenu.Tag
            SupprimerJusquaLaFin(lLigneRao.PartieParent.NumPartie, lLigneRao.NomMenu, lLigneRao.PosMenu, lLigneRao.NumIdx)
        End If
    End Sub

    ''' <summary>
    ''' Asks for confirmation and continues only when gRetBeforeClose is 6 after the dialog closes.
    ''' Both paths first set gPosMenuName and gPosNumIdx and call VBRecupClauseName. In the
    ''' modification tab it records the clause before the deleted menu as the last menu, removes the
    ''' rows from ListeRaoModif and the menu from gpxRao, resets gTabNumIdx and gTabLibIdx and
    ''' raises pcModifChemin. In the visualisation tab it resets gNewRaoDejaFaite and trims the
    ''' visualisation list and data.
    ''' </summary>
    Public Sub SupprimerJusquaLaFin(aNumPartie As Integer, aNomMenu As String, aPosMenu As Integer, aNumIdx As Integer)
        Dim lMsg As New MsgRao
        lMsg.TextMsg = "Voulez vous réellement supprimer la rédaction à partir de ce menu?"
        lMsg.AsBtAnnul = 0
        lMsg.ShowDialog()
        lMsg.Dispose()
        Dim lIdx As Integer
        If gRetBeforeClose = 6 Then
            If Not gwNewRao.OngletRaoVisu1.Visible Then
                ' The entry just before this menu in gTabInsertNomClause is split at the dash, so
                ' "MENU4-2" gives "MENU4" and "2"; an entry without a dash makes the (1) access
                ' throw IndexOutOfRangeException. When the menu is first (lIdx = 0), nothing is
                ' set.
                If IsMenuInTab(aNomMenu, aNumIdx, lIdx) AndAlso lIdx > 0 Then
                    Dim lNomIdx As String = gTabInsertNomClause(lIdx - 1)
                    Dim lNomMenu As String = lNomIdx.Split(New String() {"-"}, StringSplitOptions.None)(0)
                    Dim lNumIdx As String = lNomIdx.Split(New String() {"-"}, StringSplitOptions.None)(1)
                    SetLastMenuIndex(lNomMenu, lNumIdx)
                End If
                gNewRecupHasBeenMade = True
                ' INDEXA0 is replaced before INDEXA so that "INDEXA0" becomes "INDEXE" rather than
                ' "INDEXE0"; the clause name is stored in this mapped form.
                gPosMenuName = aNomMenu.Replace("INDEXA0", "INDEXE").Replace("INDEXA", "INDEXE")
                gPosNumIdx = aNumIdx
                VBRecupClauseName(gPosMenuName, gPosNumIdx)
                ActiverBuffer()
                OuvrirBuffer(0)
                ListeRaoModif.SupprimerMenuAPartirDe(aNomMenu, aNumIdx)
                SupprRaoMenu(gpxRao, aNumPartie, aPosMenu, aNumIdx)
                SetMenuCourToLastMenu(gpxRao)
                gTabNumIdx = Nothing
                gTabLibIdx = Nothing
                gpxRao.VBCEvent.iSetEvtCode(TypeEvtRao.pcModifChemin)
            Else
                gNewRaoDejaFaite = 0

                gNewRecupHasBeenMade = True
                gPosMenuName = aNomMenu.Replace("INDEXA0", "INDEXE").Replace("INDEXA", "INDEXE")
                gPosNumIdx = aNumIdx
                VBRecupClauseName(gPosMenuName, gPosNumIdx)

                gwNewRao.OngletRaoVisu1.larao.SupprimerMenuAPartirDe(aNomMenu, aNumIdx)
                SupprRaoMenuVisu(gpxRao, aNumPartie, aPosMenu, aNumIdx)
            End If
        End If
    End Sub


    Private Sub ToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem1.Click
        Dim lLigneIndexe As LigneIndexRao = ContextMenuIndexe.Tag
        ' Jumps to the index in the document under its mapped INDEXE name, with the same
        ' replacement order as in SupprimerJusquaLaFin.
        GotoInDoc(lLigneIndexe.NomMenu.Replace("INDEXA0", "INDEXE").Replace("INDEXA", "INDEXE"), lLigneIndexe.NumIdx)
    End Sub

    Private Sub ToolStripMenuItem3_Click(sender As Object, e As EventArgs)
        If TypeOf (ContextMenuIndexe.Tag) Is LigneIndexRao Then
        End If
    End Sub
    Private Sub ToolStripMenuItem4_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem4.Click
        If TypeOf (ContextMenuIndexe.Tag) Is LigneIndexRao Then
            Dim lLigneIndexOpt As LigneIndexRao = ContextMenuIndexe.Tag
            ' Deletes from this index row onward through the same confirmation and the same two
            ' paths as for menus.
            SupprimerJusquaLaFin(lLigneIndexOpt.PartieParent.NumPartie, lLigneIndexOpt.NomMenu, lLigneIndexOpt.PosMenu, lLigneIndexOpt.NumIdx)
        End If
    End Sub

    Private Sub SupprimerLindexToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SupprimerLindexeToolStripMenuItem.Click
        ' Index deletion needs the modification tab, an index sub-type other than 1, 2 or 3, and
        ' more than one index at this row's history position as reported by GetNbIdx. The entry
        ' before the index in gTabInsertNomClause becomes gNewLastMenuRao and gNewLastIndexRao.
        ' The index and its following rows leave ListeRaoModif, then the index data is removed
        ' through NewSupprimeIndexNumRao and NewSupprDtIdx and pcModifChemin is raised.
        If Not gwNewRao.OngletRaoModif1.Visible Then
            MsgBox("Veuillez lancer la rédaction avant de supprimer un index.", , "Rédaction interactive")
            Exit Sub
        End If
        If TypeOf (ContextMenuIndexe.Tag) Is LigneIndexRao Then
            Dim lLigneIndexOpt As LigneIndexRao = ContextMenuIndexe.Tag
            If lLigneIndexOpt.MenuSTypeIdx = 1 Or lLigneIndexOpt.MenuSTypeIdx = 2 Or lLigneIndexOpt.MenuSTypeIdx = 3 Then
                MsgBox("Le type de l'indexation ne permet pas la suppression !", , "Rédaction interactive")
                Exit Sub
            End If

            gpxRao.VBCIndex.VbPosHistMenu = lLigneIndexOpt.PosHistMenu
            GetNbIdx(gpxRao)

            If gpxRao.VBCIndex.VbNbIdx > 1 Then
                Dim lIdx As Integer
                If IsMenuInTab(lLigneIndexOpt.NomMenu.Replace("INDEXA0", "INDEXE").Replace("INDEXA", "INDEXE"), lLigneIndexOpt.NumIdx, lIdx) AndAlso lIdx > 0 Then
                    Dim lNomIdx As String = gTabInsertNomClause(lIdx - 1)
                    Dim lNomMenu As String = lNomIdx.Split(New String() {"-"}, StringSplitOptions.None)(0)
                    Dim lNumIdx As String = lNomIdx.Split(New String() {"-"}, StringSplitOptions.None)(1)
                    gNewLastMenuRao = lNomMenu
                    gNewLastIndexRao = lNumIdx
                End If
                ListeRaoModif.SupprimerMenuIndexAPartirDe(lLigneIndexOpt.cPartieParent.NumPartie, lLigneIndexOpt.NomMenu, lLigneIndexOpt.NumIdx)
                NewSupprimeIndexNumRao(lLigneIndexOpt.NomMenu.Replace("INDEXA0", "INDEXE").Replace("INDEXA", "INDEXE"), lLigneIndexOpt.NumIdx)

                ' VBCIndex gets this index's history position, menu position and number right
                ' before NewSupprDtIdx; VbIdxNum is then set to gNewLastIndexRao before
                ' NewSetPosMenuINDEXFOfHistMenu runs.
                gpxRao.VBCIndex.VbPosHistMenu = lLigneIndexOpt.PosHistMenu
                gpxRao.VBCIndex.VbPosMenu = lLigneIndexOpt.PosMenu
                gpxRao.VBCIndex.VbIdxNum = lLigneIndexOpt.NumIdx
                NewSupprDtIdx(gpxRao)
                gpxRao.VBCIndex.VbIdxNum = gNewLastIndexRao

                NewSetPosMenuINDEXFOfHistMenu(gpxRao)
                gpxRao.VBCEvent.iSetEvtCode(TypeEvtRao.pcModifChemin)
            Else
                MsgBox("Le nombre d'index doit être superieur à un !", , "Rédaction interactive")
                Exit Sub
            End If
        End If
    End Sub

    Private Sub AjouterUnIndexToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AjouterUnIndexToolStripMenuItem.Click
        ' Index addition needs the modification tab and a sub-type other than 1, 2 or 3. VbIdxNum,
        ' as left by GetNextNumIdx for this history position, is lowered by one before
        ' NewSetPosMenuINDEXFOfHistMenu. GetINDEXAFCode is read before any rows change and is
        ' handed to ResetFlgLastDtIndexaNumICode at the end. Rows after the index with that number
        ' leave ListeRaoModif, and the entry before the one found for index 0 becomes the last
        ' menu.
        If Not gwNewRao.OngletRaoModif1.Visible Then
            MsgBox("Veuillez lancer la rédaction avant d'ajouter un index.", , "Rédaction interactive")
            Exit Sub
        End If
        If TypeOf (ContextMenuIndexe.Tag) Is LigneIndexRao Then
            Dim lLigneIndexOpt As LigneIndexRao = ContextMenuIndexe.Tag
            If lLigneIndexOpt.MenuSTypeIdx = 1 Or lLigneIndexOpt.MenuSTypeIdx = 2 Or lLigneIndexOpt.MenuSTypeIdx = 3 Then
                MsgBox("Le type de l'indexation ne permet pas l'ajout !", , "Rédaction interactive")
                Exit Sub
            End If

            gpxRao.VBCIndex.VbPosHistMenu = lLigneIndexOpt.PosHistMenu
            GetNextNumIdx(gpxRao)
            gpxRao.VBCIndex.VbIdxNum -= 1
            NewSetPosMenuINDEXFOfHistMenu(gpxRao)

            Dim lIndexACode As Integer = GetINDEXAFCode(gpxRao)
            Dim lIdx As Integer
            If IsMenuInTab(lLigneIndexOpt.NomMenu.Replace("INDEXA0", "INDEXE").Replace("INDEXA", "INDEXE"), 0, lIdx) Then
                Dim lNomIdx As String = ""
                Dim lNomMenu As String
                Dim lNumIdx As String
                If lIdx + 1 < gTabInsertNomClause.Length Then
                    lNomIdx = gTabInsertNomClause(lIdx + 1)
                    lNomMenu = lNomIdx.Split(New String() {"-"}, StringSplitOptions.None)(0)
                    lNumIdx = lNomIdx.Split(New String() {"-"}, StringSplitOptions.None)(1)
                End If
                ListeRaoModif.SupprimerMenuIndexApresDe(lLigneIndexOpt.cPartieParent.NumPartie, lLigneIndexOpt.NomMenu, gpxRao.VBCIndex.VbIdxNum)
                If lIdx > 0 Then
                    lNomIdx = gTabInsertNomClause(lIdx - 1)
                    lNomMenu = lNomIdx.Split(New String() {"-"}, StringSplitOptions.None)(0)
                    lNumIdx = lNomIdx.Split(New String() {"-"}, StringSplitOptions.None)(1)
                    gNewLastMenuRao = lNomMenu
                    gNewLastIndexRao = lNumIdx
                End If
            End If

            ResetFlgLastDtIndexaNumICode(gpxRao, lIndexACode)

            gpxRao.VBCEvent.iSetEvtCode(TypeEvtRao.pcModifChemin)
        End If
    End Sub

#End Region

#Region "Gestion des controles"

    ''' <summary>
    ''' Clears the whole control tree of this control, then forces a garbage collection with
    ''' GC.Collect.
    ''' </summary>
    Public Sub ClearAllChildControls()
        ClearAllChildControls(Me)
        GC.Collect()
    End Sub

    Public Sub ClearAllChildControls(pParent As Control)
        ' The children are copied to an array first because disposing a control removes it from
        ' its parent's collection, which would disturb a loop over that collection. Row controls
        ' get ClearControl instead of Dispose; with no children the array is empty (upper bound
        ' -1) and only the final Clear runs.
        Dim lControles(pParent.Controls.Count - 1) As Control
        pParent.Controls.CopyTo(lControles, 0)
        For Each lControle As Control In lControles
            If TypeOf (lControle) Is ILigneRao Then
                Dim lLigneRao As ILigneRao = lControle
                lLigneRao.ClearControl()
            Else
                lControle.Dispose()
            End If
        Next
        pParent.Controls.Clear()
    End Sub
#End Region

End Class
