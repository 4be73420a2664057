' User control that fills an attachment combo box from a text file when it is built, and lets the
' user replace the mail label through a dialog.
Imports Microsoft
Imports Microsoft.Office
Imports System.IO

Public Class ucMailEtFichierJoint

    Public [type] As Char

    Public Sub New()
        ' Cet appel est requis par le concepteur.
        InitializeComponent()
        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        'Alim automatique combo box lecture du fichier txt
        remplissageComboBox()
    End Sub
    Private Sub remplissageComboBox()
        Dim Texte As String

        ' When the file is missing, the combo box keeps its designer items.
        If File.Exists("C:\Pelvimex\Authentic\exe\listeDeroulanteMail.txt") Then
            Dim vStreamReader As StreamReader = New StreamReader("C:\Pelvimex\Authentic\exe\listeDeroulanteMail.txt")

            Try
                Texte = vStreamReader.ReadToEnd()
                cobFichierJoint.Items.Clear()
                ' Splitting only on CRLF with None keeps empty parts, so a trailing newline adds
                ' an empty last item and an LF-only file gives one item.
                Dim tabTexte() = Texte.Split(New String() {vbCrLf}, StringSplitOptions.None)
                For Each valMac In tabTexte
                    cobFichierJoint.Items.Add(valMac)
                Next
            Catch
            Finally
                vStreamReader.Close()
            End Try

        End If

    End Sub

    Private Sub btnChgtObjet_Click(sender As System.Object, e As System.EventArgs) Handles btnChgtObjet.Click
        Dim frmChgtLibelleMail As FenChoixLibelleEmail
        frmChgtLibelleMail = New FenChoixLibelleEmail(Me.lblMail.Text)

        frmChgtLibelleMail.ShowDialog()
        ' The label changes only when the dialog sets gRetour and the entered text is non-empty.
        If frmChgtLibelleMail.gRetour Then
            If Not frmChgtLibelleMail.TextBox1.Text.Equals("") Then
                Me.lblMail.Text = frmChgtLibelleMail.TextBox1.Text
            End If
        End If

        ' A form shown with ShowDialog is not disposed when closed, hence the explicit Dispose.
        frmChgtLibelleMail.Dispose()

    End Sub

End Class
