<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MsgClause
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents LbMsg As System.Windows.Forms.Label
    Friend WithEvents BtNon As System.Windows.Forms.Button
    Friend WithEvents BtOui As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LbMsg = New System.Windows.Forms.Label()
        Me.BtNon = New System.Windows.Forms.Button()
        Me.BtOui = New System.Windows.Forms.Button()
        Me.BtDetail = New System.Windows.Forms.Button()
        Me.TextOriClause = New System.Windows.Forms.RichTextBox()
        Me.TextNewClause = New System.Windows.Forms.RichTextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'LbMsg
        '
        Me.LbMsg.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LbMsg.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LbMsg.Location = New System.Drawing.Point(8, 6)
        Me.LbMsg.Name = "LbMsg"
        Me.LbMsg.Size = New System.Drawing.Size(712, 48)
        Me.LbMsg.TabIndex = 10
        Me.LbMsg.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'BtNon
        '
        Me.BtNon.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtNon.BackColor = System.Drawing.Color.FromArgb(CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer))
        Me.BtNon.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtNon.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtNon.ForeColor = System.Drawing.Color.White
        Me.BtNon.Location = New System.Drawing.Point(639, 483)
        Me.BtNon.Name = "BtNon"
        Me.BtNon.Size = New System.Drawing.Size(80, 30)
        Me.BtNon.TabIndex = 9
        Me.BtNon.Text = "Non"
        Me.BtNon.UseVisualStyleBackColor = False
        '
        'BtOui
        '
        Me.BtOui.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtOui.BackColor = System.Drawing.Color.FromArgb(CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer))
        Me.BtOui.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtOui.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtOui.ForeColor = System.Drawing.Color.White
        Me.BtOui.Location = New System.Drawing.Point(551, 483)
        Me.BtOui.Name = "BtOui"
        Me.BtOui.Size = New System.Drawing.Size(80, 30)
        Me.BtOui.TabIndex = 8
        Me.BtOui.Text = "Oui"
        Me.BtOui.UseVisualStyleBackColor = False
        '
        'BtDetail
        '
        Me.BtDetail.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtDetail.BackColor = System.Drawing.Color.FromArgb(CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(102, Byte), Integer))
        Me.BtDetail.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtDetail.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtDetail.ForeColor = System.Drawing.Color.White
        Me.BtDetail.Location = New System.Drawing.Point(463, 483)
        Me.BtDetail.Name = "BtDetail"
        Me.BtDetail.Size = New System.Drawing.Size(80, 30)
        Me.BtDetail.TabIndex = 11
        Me.BtDetail.Text = "Détails"
        Me.BtDetail.UseVisualStyleBackColor = False
        '
        'TextOriClause
        '
        Me.TextOriClause.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextOriClause.Location = New System.Drawing.Point(8, 122)
        Me.TextOriClause.Name = "TextOriClause"
        Me.TextOriClause.Size = New System.Drawing.Size(712, 163)
        Me.TextOriClause.TabIndex = 21
        Me.TextOriClause.Text = ""
        '
        'TextNewClause
        '
        Me.TextNewClause.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextNewClause.Location = New System.Drawing.Point(8, 309)
        Me.TextNewClause.Name = "TextNewClause"
        Me.TextNewClause.Size = New System.Drawing.Size(712, 163)
        Me.TextNewClause.TabIndex = 22
        Me.TextNewClause.Text = ""
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 106)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(112, 16)
        Me.Label1.TabIndex = 23
        Me.Label1.Text = "Clause d'origine"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(8, 293)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(152, 16)
        Me.Label2.TabIndex = 24
        Me.Label2.Text = "Clause personnalisée"
        '
        'MsgClause
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(223, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(728, 521)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TextNewClause)
        Me.Controls.Add(Me.TextOriClause)
        Me.Controls.Add(Me.BtDetail)
        Me.Controls.Add(Me.LbMsg)
        Me.Controls.Add(Me.BtNon)
        Me.Controls.Add(Me.BtOui)
        Me.Name = "MsgClause"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Authen.Tic"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents BtDetail As System.Windows.Forms.Button
    Friend WithEvents TextOriClause As System.Windows.Forms.RichTextBox
    Friend WithEvents TextNewClause As System.Windows.Forms.RichTextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
