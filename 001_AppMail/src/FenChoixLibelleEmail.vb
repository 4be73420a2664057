' Dialog for naming an email, pre-filled with a given text and offering suggestions from a text
' file. Validation accepts names of at most 200 characters that contain none of . % & / * \,
' strips line breaks, then closes with gRetour True. Quitting closes with gRetour False.
Imports Asp
Imports System.Data.OleDb

Public Class FenChoixLibelleEmail

    ''' <summary>
    ''' Stays False unless validation succeeds, so closing with the window button also counts as a
    ''' cancel.
    ''' </summary>
    Public gRetour As Boolean = False

    Public Sub New()

        ' Cet appel est requis par le concepteur.
        InitializeComponent()
      
    End Sub


    Private Sub Valider_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Valider.Click
        If TextBox1.Text.Length > 200 Then
            MsgBox("Erreur lors de la saisie du nom" + vbNewLine + "La taille maximale autorisée est de 200 caractères")
            TextBox1.Focus()
        Else
            ' For example, "Devis client" passes, but "devis.pdf" is rejected because of its dot.
            If (TextBox1.Text.IndexOf(".") < 0) And (TextBox1.Text.IndexOf("%") < 0) And (TextBox1.Text.IndexOf("&") < 0) And (TextBox1.Text.IndexOf("/") < 0) And (TextBox1.Text.IndexOf("*") < 0) And (TextBox1.Text.IndexOf("\") < 0) Then
                ' Line breaks are removed after the character check, so the stored name stays on
                ' one line.
                TextBox1.Text = TextBox1.Text.Replace(vbCr, "").Replace(vbCrLf, "").Replace(vbLf, "")
                gRetour = True
                Me.Close()
            Else
                MsgBox("Erreur lors de la saisie du nom" + vbNewLine + "Le nom de l'email ne doit pas contenir les caractères suivants: " + " .%&/\")
                TextBox1.Focus()
            End If
        End If
    End Sub

    Private Sub quit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles quit.Click
        gRetour = False
        Me.Close()

    End Sub
    Private Sub remplissageComboBox()

        If System.IO.File.Exists("C:\Pelvimex\Authentic\exe\listeDeroulanteMail.txt") Then
            Dim lecteurfichier As System.IO.StreamReader
            Dim reader As String
            lecteurfichier = New System.IO.StreamReader("C:\Pelvimex\Authentic\exe\listeDeroulanteMail.txt")
            Try
                reader = lecteurfichier.ReadToEnd
                TextBox1.Items.Clear()
                ' Each piece between carriage returns becomes one list item, empty pieces
                ' included.
                Dim reader2() As String = reader.Split(New Char() {vbCr})
                For Each element As String In reader2
                    TextBox1.Items.Add(element)
                Next
            Catch
            Finally
                ' Runs even when reading fails. Errors are swallowed, so the list keeps whatever
                ' was added before the failure.
                lecteurfichier.Close()
            End Try
        End If

    End Sub    
    ''' <summary>
    ''' Only this constructor loads the suggestion list; the parameterless one leaves it empty.
    ''' </summary>
    Public Sub New(ByVal pObj As String)

        ' Cet appel est requis par le concepteur.
        InitializeComponent()
        TextBox1.Text = pObj
        gRetour = False          
   
        remplissageComboBox()

    End Sub

End Class
