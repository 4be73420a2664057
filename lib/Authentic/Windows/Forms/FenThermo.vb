Imports System.Drawing

Namespace Authentic.Windows.Forms

    ''' <summary>
    ''' Le thermomètre : une petite fenêtre au premier plan qui montre un texte et l'avancement d'un
    ''' travail en MaxProgress étapes.
    ''' </summary>
    Public Class FenThermo
        Inherits System.Windows.Forms.Form

        Private ReadOnly lblTexte As New System.Windows.Forms.Label()
        Private ReadOnly pbAvancement As New System.Windows.Forms.ProgressBar()
        Private mMaxProgress As Integer = 100
        Private mEtape As Integer

        Public Sub New()
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
            StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            ControlBox = False
            ShowInTaskbar = False
            TopMost = True
            ClientSize = New Size(360, 64)
            lblTexte.SetBounds(10, 8, 340, 18)
            pbAvancement.SetBounds(10, 32, 340, 20)
            Controls.Add(lblTexte)
            Controls.Add(pbAvancement)
        End Sub

        ''' <summary>Le nombre d'étapes que Avancer fait parcourir à la barre entière.</summary>
        Public Property MaxProgress As Integer
            Get
                Return mMaxProgress
            End Get
            Set(value As Integer)
                mMaxProgress = value
                If Visible Then Afficher()
            End Set
        End Property

        ''' <summary>Montre la fenêtre avec pTexte et une barre vide graduée de 0 à pMaximum.</summary>
        Public Sub ShowMe(ByVal pTexte As String, Optional ByVal pMaximum As Integer = 100)
            lblTexte.Text = pTexte
            Text = pTexte
            pbAvancement.Maximum = pMaximum
            mMaxProgress = pMaximum
            mEtape = 0
            Afficher()
        End Sub

        ''' <summary>Avance de pEtapes étapes (sans dépasser la fin) ; remontre la fenêtre si elle était cachée.</summary>
        Public Sub Avancer(ByVal pEtapes As Integer)
            mEtape += pEtapes
            Afficher()
        End Sub

        Public Sub HideMe()
            Hide()
        End Sub

        Private Sub Afficher()
            Dim lValeur As Integer = If(mMaxProgress > 0, CInt(CLng(mEtape) * pbAvancement.Maximum \ mMaxProgress), pbAvancement.Maximum)
            pbAvancement.Value = Math.Max(pbAvancement.Minimum, Math.Min(pbAvancement.Maximum, lValeur))
            If Not Visible Then Show()
            Refresh()
        End Sub

    End Class

End Namespace
