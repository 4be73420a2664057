/*
 * A small form that signs one XML file: the button passes the path and node name from the two text
 * boxes to OpenTrustManager.Signer, which opens its own card session.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Authentic.Real.IO.Windows.Forms.Authentification.CarteAPuce;

namespace Authentic.Real.IO.Windows.Forms
{
    public class SignTool : Form
    {
        private System.ComponentModel.IContainer components;
        private TextBox tbFichier;
        private Button btnSigner;
        private TextBox tbNoeud;

        public SignTool()
        {
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components != null) components.Dispose();
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent()
        {
            this.tbFichier = new TextBox();
            this.btnSigner = new Button();
            this.tbNoeud = new TextBox();
            this.SuspendLayout();
            // 
            // tbFichier
            // 
            this.tbFichier.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.tbFichier.Location = new Point(98, 12);
            this.tbFichier.Name = "tbFichier";
            this.tbFichier.Size = new Size(305, 20);
            this.tbFichier.TabIndex = 2;
            this.tbFichier.Text = "C:\\Pelvimex\\DEPOT.xml";
            // 
            // btnSigner
            // 
            this.btnSigner.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.btnSigner.Location = new Point(359, 97);
            this.btnSigner.Name = "btnSigner";
            this.btnSigner.Size = new Size(75, 23);
            this.btnSigner.TabIndex = 3;
            this.btnSigner.Text = "Signer";
            this.btnSigner.UseVisualStyleBackColor = true;
            this.btnSigner.Click += new EventHandler(this.btnSigner_Click);
            // 
            // tbNoeud
            // 
            this.tbNoeud.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.tbNoeud.Location = new Point(98, 38);
            this.tbNoeud.Name = "tbNoeud";
            this.tbNoeud.Size = new Size(305, 20);
            this.tbNoeud.TabIndex = 4;
            this.tbNoeud.Text = "sigActe";
            // 
            // SignTool
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(445, 130);
            this.Controls.Add(this.tbNoeud);
            this.Controls.Add(this.btnSigner);
            this.Controls.Add(this.tbFichier);
            this.Name = "SignTool";
            this.Text = "SignTool";
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private void btnSigner_Click(object sender, EventArgs e)
        {
            // A new manager is created on every click, so no session state is kept between clicks;
            // exceptions from Signer are not caught here.
            OpenTrustManager manager = new OpenTrustManager();
            manager.Signer(tbFichier.Text, tbNoeud.Text);
        }
    }
}
