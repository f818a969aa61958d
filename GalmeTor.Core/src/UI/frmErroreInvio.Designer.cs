namespace GalmeTor.Core.UI
{
    partial class frmErroreInvio
    {
        /// <summary>
        /// Variabile di progettazione necessaria.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Pulire le risorse in uso.
        /// </summary>
        /// <param name="disposing">ovvero true se le risorse gestite devono essere eliminate, false in caso contrario.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Codice generato da Progettazione Windows Form

        /// <summary>
        /// Metodo necessario per il supporto della finestra di progettazione. Non modificare
        /// il contenuto del metodo con l'editor di codice.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmErroreInvio));
            this.txtMessaggio = new System.Windows.Forms.TextBox();
            this.cmdSegnala = new System.Windows.Forms.Button();
            this.cmdChiudi = new System.Windows.Forms.Button();
            this.fraNB = new System.Windows.Forms.GroupBox();
            this.lblNB = new System.Windows.Forms.Label();
            this.lblMessRed = new System.Windows.Forms.Label();
            this.fraNB.SuspendLayout();
            this.SuspendLayout();
            // 
            // txtMessaggio
            // 
            this.txtMessaggio.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(192)))));
            this.txtMessaggio.Location = new System.Drawing.Point(3, 64);
            this.txtMessaggio.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.txtMessaggio.Multiline = true;
            this.txtMessaggio.Name = "txtMessaggio";
            this.txtMessaggio.Size = new System.Drawing.Size(461, 198);
            this.txtMessaggio.TabIndex = 0;
            // 
            // cmdSegnala
            // 
            this.cmdSegnala.Font = new System.Drawing.Font("Verdana", 9F, System.Drawing.FontStyle.Bold);
            this.cmdSegnala.Location = new System.Drawing.Point(344, 324);
            this.cmdSegnala.Name = "cmdSegnala";
            this.cmdSegnala.Size = new System.Drawing.Size(120, 34);
            this.cmdSegnala.TabIndex = 5;
            this.cmdSegnala.Text = "Segnala errore";
            this.cmdSegnala.UseVisualStyleBackColor = true;
            this.cmdSegnala.Click += new System.EventHandler(this.cmdSegnala_Click);
            // 
            // cmdChiudi
            // 
            this.cmdChiudi.Font = new System.Drawing.Font("Verdana", 9F);
            this.cmdChiudi.Location = new System.Drawing.Point(3, 324);
            this.cmdChiudi.Name = "cmdChiudi";
            this.cmdChiudi.Size = new System.Drawing.Size(120, 34);
            this.cmdChiudi.TabIndex = 6;
            this.cmdChiudi.Text = "Chiudi";
            this.cmdChiudi.UseVisualStyleBackColor = true;
            this.cmdChiudi.Click += new System.EventHandler(this.cmdChiudi_Click);
            // 
            // fraNB
            // 
            this.fraNB.Controls.Add(this.lblNB);
            this.fraNB.Location = new System.Drawing.Point(3, 3);
            this.fraNB.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.fraNB.Name = "fraNB";
            this.fraNB.Padding = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.fraNB.Size = new System.Drawing.Size(461, 55);
            this.fraNB.TabIndex = 7;
            this.fraNB.TabStop = false;
            this.fraNB.Text = "N.B.";
            // 
            // lblNB
            // 
            this.lblNB.Location = new System.Drawing.Point(8, 18);
            this.lblNB.Name = "lblNB";
            this.lblNB.Size = new System.Drawing.Size(446, 30);
            this.lblNB.TabIndex = 0;
            this.lblNB.Text = "Inserire una breve descrizione per aiutare lo staff di GalmeTor a risolvere il p" +
                "roblema.";
            // 
            // lblMessRed
            // 
            this.lblMessRed.BackColor = System.Drawing.SystemColors.Control;
            this.lblMessRed.Cursor = System.Windows.Forms.Cursors.Default;
            this.lblMessRed.Font = new System.Drawing.Font("Verdana", 9F, System.Drawing.FontStyle.Bold);
            this.lblMessRed.ForeColor = System.Drawing.Color.Red;
            this.lblMessRed.Location = new System.Drawing.Point(0, 265);
            this.lblMessRed.Name = "lblMessRed";
            this.lblMessRed.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.lblMessRed.Size = new System.Drawing.Size(464, 56);
            this.lblMessRed.TabIndex = 8;
            this.lblMessRed.Text = resources.GetString("lblMessRed.Text");
            this.lblMessRed.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // frmErroreInvio
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 14F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(467, 361);
            this.ControlBox = false;
            this.Controls.Add(this.lblMessRed);
            this.Controls.Add(this.fraNB);
            this.Controls.Add(this.cmdChiudi);
            this.Controls.Add(this.cmdSegnala);
            this.Controls.Add(this.txtMessaggio);
            this.Font = new System.Drawing.Font("Verdana", 9F);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.Name = "frmErroreInvio";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Invia segnalazione";
            this.TopMost = true;
            this.fraNB.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.TextBox txtMessaggio;
        private System.Windows.Forms.Button cmdSegnala;
        private System.Windows.Forms.Button cmdChiudi;
        private System.Windows.Forms.GroupBox fraNB;
        private System.Windows.Forms.Label lblNB;
        public  System.Windows.Forms.Label lblMessRed;
    }
}
