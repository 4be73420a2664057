Imports System.Drawing
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Namespace Authentic.Rao.Bible

    ''' <summary>
    ''' L'éditeur de clauses d'une bible consolidée .frt : le dossier de la bible (que l'on peut changer), la liste des clauses
    ''' trouvées par BeginSearch, le texte de la clause choisie, et son enregistrement dans le dossier.
    ''' </summary>
    Public Class BibleConsolideeFrtControl
        Inherits UserControl

        Private ReadOnly tbRepertoire As New TextBox With {.ReadOnly = True, .Dock = DockStyle.Fill}
        Private ReadOnly btRepertoire As New Button With {.Text = "...", .Dock = DockStyle.Right, .Width = 30}
        Private ReadOnly lbClauses As New ListBox With {.Dock = DockStyle.Left, .Width = 220, .IntegralHeight = False}
        Private ReadOnly rtbClause As New RichTextBox With {.Dock = DockStyle.Fill}
        Private ReadOnly btEnregistrer As New Button With {.Text = "Enregistrer", .Dock = DockStyle.Bottom, .Height = 28}
        Private mBible As RepertoireBibleFrtConsolidee
        ''' <summary>
        ''' Set by AfficherClause when the loaded text starts with "{\rtf"; Enregistrer reads it to
        ''' save the clause in the same form, RTF or plain text.
        ''' </summary>
        Private mRtf As Boolean

        Public Sub New()
            ' Sized to the text box's preferred height, so the top strip holds exactly one line.
            Dim lHaut As New Panel With {.Dock = DockStyle.Top, .Height = tbRepertoire.PreferredHeight}
            lHaut.Controls.Add(tbRepertoire)
            lHaut.Controls.Add(btRepertoire)
            ' Docking is laid out from the last-added control backwards, so the top strip and the
            ' save button are placed first, then the list on the left, and the Fill editor, added
            ' first, gets the rest.
            Controls.Add(rtbClause)
            Controls.Add(lbClauses)
            Controls.Add(btEnregistrer)
            Controls.Add(lHaut)
            Size = New Size(760, 480)
            Text = "Éditeur de clauses"
            AddHandler btRepertoire.Click, AddressOf ChoisirRepertoire
            AddHandler lbClauses.SelectedIndexChanged, Sub() AfficherClause()
            AddHandler btEnregistrer.Click, AddressOf Enregistrer
        End Sub

        ''' <summary>La bible éditée ; la changer vide la liste des clauses.</summary>
        Public Property BibleConsolidee As RepertoireBibleFrtConsolidee
            Get
                Return mBible
            End Get
            Set(value As RepertoireBibleFrtConsolidee)
                mBible = value
                tbRepertoire.Text = If(value?.Repertoire.FullName, "")
                ' Disabled with no bible or a read-only one, because EnregistrerClause throws
                ' InvalidOperationException on a read-only folder.
                btEnregistrer.Enabled = value IsNot Nothing AndAlso Not value.LectureSeule
                lbClauses.Items.Clear()
                ' The list was just cleared, so nothing is selected and the editor is emptied.
                AfficherClause()
            End Set
        End Property

        Public ReadOnly Property BibleConsolideeDirectory As DirectoryInfo
            Get
                Return mBible?.Repertoire
            End Get
        End Property

        ''' <summary>La clause affichée ; une clause absente de la liste y est ajoutée (une clause nouvelle s'écrit ainsi).</summary>
        Public Property SelectedClause As Clause
            Get
                Return TryCast(lbClauses.SelectedItem, Clause)
            End Get
            Set(value As Clause)
                ' Adding a clause that is not in the list lets a new clause be shown and then
                ' saved; Nothing just clears the selection.
                If value IsNot Nothing AndAlso Not lbClauses.Items.Contains(value) Then lbClauses.Items.Add(value)
                lbClauses.SelectedItem = value
                AfficherClause()
            End Set
        End Property

        ''' <summary>Liste les clauses du dossier CLE dont le répertoire et le nom vérifient les expressions.</summary>
        Public Function BeginSearch(ByVal pCle As String, ByVal pRepertoire As Regex, ByVal pNom As Regex) As RechercheClauses
            ' The search runs synchronously: without a bible the list stays empty and the result
            ' has no clauses.
            Dim lRecherche As New RechercheClauses
            lbClauses.Items.Clear()
            If mBible IsNot Nothing Then
                lRecherche.Clauses = mBible.Rechercher(pCle, pRepertoire, pNom)
                lbClauses.Items.AddRange(lRecherche.Clauses.ToArray())
            End If
            AfficherClause()
            ' Finished as not cancelled before it is returned, so any OnCompleted callback
            ' registered later runs at once with false.
            lRecherche.Terminer(False)
            Return lRecherche
        End Function

        Private Sub AfficherClause()
            Dim lClause As Clause = SelectedClause
            ' LireClause falls back to the base bible and returns "" when neither has the file, so
            ' a new clause opens empty.
            Dim lTexte As String = If(lClause Is Nothing OrElse mBible Is Nothing, "", mBible.LireClause(lClause))
            mRtf = lTexte.StartsWith("{\rtf")
            If mRtf Then rtbClause.Rtf = lTexte Else rtbClause.Text = lTexte
        End Sub

        Private Sub Enregistrer(ByVal sender As Object, ByVal e As EventArgs)
            If mBible Is Nothing OrElse SelectedClause Is Nothing Then Return
            ' Always writes into this folder, even when the text came from the base bible, so the
            ' saved copy then overrides the base one.
            mBible.EnregistrerClause(SelectedClause, If(mRtf, rtbClause.Rtf, rtbClause.Text))
        End Sub

        Private Sub ChoisirRepertoire(ByVal sender As Object, ByVal e As EventArgs)
            Using lDialogue As New FolderBrowserDialog With {.SelectedPath = tbRepertoire.Text}
                If lDialogue.ShowDialog(Me) <> DialogResult.OK Then Return
                Dim lAncienne As RepertoireBibleFrtConsolidee = mBible
                ' The new folder keeps the old Bible, base and read-only flag, so clause objects
                ' stay shared; the folder is not created, and the setter clears the list.
                BibleConsolidee = New RepertoireBibleFrtConsolidee(New DirectoryInfo(lDialogue.SelectedPath),
                                                                  If(lAncienne?.Bible, New Bible), lAncienne?.BibleBase,
                                                                  lAncienne IsNot Nothing AndAlso lAncienne.LectureSeule, False)
            End Using
        End Sub

    End Class

End Namespace
