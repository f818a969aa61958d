/*
 * Shows an error text to the user and records how they chose to go on. The constructor stores the
 * error text and a customer code, and the Load handler puts the error text into lblDescErrore.
 * Termina and Continua each store a frmErroreResult value in result and close the form, so a
 * caller reads result after the form closes. Segnala errore opens frmErroreInvio and closes this
 * form only when that form reports segnalato as true.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace GalmeTor.Core.UI
{
	internal class frmErrore : System.Windows.Forms.Form
	{

		private System.ComponentModel.Container components = null;
		private System.Windows.Forms.GroupBox fraNB;
		private System.Windows.Forms.Label lblNB;
		private System.Windows.Forms.Button cmdTermina;
		private Microsoft.VisualBasic.PowerPacks.ShapeContainer shapeContainer1;
		private Microsoft.VisualBasic.PowerPacks.LineShape ln1;
		private System.Windows.Forms.Button cmdContinua;
		private System.Windows.Forms.Button cmdSegnala;
		private System.Windows.Forms.Label lblTermina;
		private System.Windows.Forms.Label lblContinua;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label lblDescErrore;
		/// <summary>
		/// Holds a frmErroreResult value cast to int, and is 0 until a button is clicked.
		/// </summary>
		public int result;

		/// <summary>
		/// Error text from the constructor, shown on Load and also passed to the report form.
		/// </summary>
		string erroreDaComunicare;
		/// <summary>
		/// Used only as an argument to frmErroreInvio.
		/// </summary>
		string codiceCliente;

		protected override void Dispose(bool disposing)
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.fraNB = new System.Windows.Forms.GroupBox();
			this.lblNB = new System.Windows.Forms.Label();
			this.cmdTermina = new System.Windows.Forms.Button();
			this.shapeContainer1 = new Microsoft.VisualBasic.PowerPacks.ShapeContainer();
			this.ln1 = new Microsoft.VisualBasic.PowerPacks.LineShape();
			this.cmdContinua = new System.Windows.Forms.Button();
			this.cmdSegnala = new System.Windows.Forms.Button();
			this.lblTermina = new System.Windows.Forms.Label();
			this.lblContinua = new System.Windows.Forms.Label();
			this.label1 = new System.Windows.Forms.Label();
			this.lblDescErrore = new System.Windows.Forms.Label();
			this.fraNB.SuspendLayout();
			this.SuspendLayout();
			// 
			// fraNB
			// 
			this.fraNB.Controls.Add(this.lblNB);
			this.fraNB.Location = new System.Drawing.Point(4, 1);
			this.fraNB.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
			this.fraNB.Name = "fraNB";
			this.fraNB.Padding = new System.Windows.Forms.Padding(4, 3, 4, 3);
			this.fraNB.Size = new System.Drawing.Size(419, 70);
			this.fraNB.TabIndex = 0;
			this.fraNB.TabStop = false;
			this.fraNB.Text = "N.B.";
			// 
			// lblNB
			// 
			this.lblNB.Location = new System.Drawing.Point(8, 18);
			this.lblNB.Name = "lblNB";
			this.lblNB.Size = new System.Drawing.Size(403, 44);
			this.lblNB.TabIndex = 0;
			this.lblNB.Text = "E\' possibile che questo problema sia già stato risolto. Prima di segnalare l\'erro" +
    "re si consiglia di effettuare la procedura di LiveUpdate (aggiornamento della pr" +
    "ocedura via Internet).";
			// 
			// cmdTermina
			// 
			this.cmdTermina.Location = new System.Drawing.Point(4, 285);
			this.cmdTermina.Name = "cmdTermina";
			this.cmdTermina.Size = new System.Drawing.Size(120, 34);
			this.cmdTermina.TabIndex = 1;
			this.cmdTermina.Text = "Termina";
			this.cmdTermina.UseVisualStyleBackColor = true;
			this.cmdTermina.Click += new System.EventHandler(this.cmdTermina_Click);
			// 
			// shapeContainer1
			// 
			this.shapeContainer1.Location = new System.Drawing.Point(0, 0);
			this.shapeContainer1.Margin = new System.Windows.Forms.Padding(0);
			this.shapeContainer1.Name = "shapeContainer1";
			this.shapeContainer1.Shapes.AddRange(new Microsoft.VisualBasic.PowerPacks.Shape[] {
            this.ln1});
			this.shapeContainer1.Size = new System.Drawing.Size(431, 410);
			this.shapeContainer1.TabIndex = 2;
			this.shapeContainer1.TabStop = false;
			// 
			// ln1
			// 
			this.ln1.BorderColor = System.Drawing.Color.Silver;
			this.ln1.Name = "ln1";
			this.ln1.X1 = 1;
			this.ln1.X2 = 425;
			this.ln1.Y1 = 278;
			this.ln1.Y2 = 278;
			// 
			// cmdContinua
			// 
			this.cmdContinua.Location = new System.Drawing.Point(4, 325);
			this.cmdContinua.Name = "cmdContinua";
			this.cmdContinua.Size = new System.Drawing.Size(120, 34);
			this.cmdContinua.TabIndex = 3;
			this.cmdContinua.Text = "Continua";
			this.cmdContinua.UseVisualStyleBackColor = true;
			this.cmdContinua.Click += new System.EventHandler(this.cmdContinua_Click);
			// 
			// cmdSegnala
			// 
			this.cmdSegnala.Font = new System.Drawing.Font("Verdana", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.cmdSegnala.Location = new System.Drawing.Point(4, 369);
			this.cmdSegnala.Name = "cmdSegnala";
			this.cmdSegnala.Size = new System.Drawing.Size(120, 34);
			this.cmdSegnala.TabIndex = 4;
			this.cmdSegnala.Text = "Segnala errore";
			this.cmdSegnala.UseVisualStyleBackColor = true;
			this.cmdSegnala.Click += new System.EventHandler(this.cmdSegnala_Click);
			// 
			// lblTermina
			// 
			this.lblTermina.Location = new System.Drawing.Point(128, 287);
			this.lblTermina.Name = "lblTermina";
			this.lblTermina.Size = new System.Drawing.Size(292, 32);
			this.lblTermina.TabIndex = 5;
			this.lblTermina.Text = "La procedura ignora l\'istruzione corrente non esegue le istruzioni successive.";
			// 
			// lblContinua
			// 
			this.lblContinua.Location = new System.Drawing.Point(128, 327);
			this.lblContinua.Name = "lblContinua";
			this.lblContinua.Size = new System.Drawing.Size(294, 32);
			this.lblContinua.TabIndex = 6;
			this.lblContinua.Text = "La procedura ignora l\'istruzione corrente e passa all\'istruzione successiva.";
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(130, 371);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(292, 30);
			this.label1.TabIndex = 7;
			this.label1.Text = "Aiutaci a migliorare e rendere più affidabile il prodotto segnalandoci l\'anomalia" +
    " riscontrata.";
			// 
			// lblDescErrore
			// 
			this.lblDescErrore.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblDescErrore.ForeColor = System.Drawing.Color.Gray;
			this.lblDescErrore.Location = new System.Drawing.Point(5, 75);
			this.lblDescErrore.Name = "lblDescErrore";
			this.lblDescErrore.Size = new System.Drawing.Size(419, 196);
			this.lblDescErrore.TabIndex = 8;
			this.lblDescErrore.Click += new System.EventHandler(this.lblDescErrore_Click);
			// 
			// frmErrore
			// 
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
			this.ClientSize = new System.Drawing.Size(431, 410);
			this.ControlBox = false;
			this.Controls.Add(this.lblDescErrore);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.lblContinua);
			this.Controls.Add(this.lblTermina);
			this.Controls.Add(this.cmdSegnala);
			this.Controls.Add(this.cmdContinua);
			this.Controls.Add(this.cmdTermina);
			this.Controls.Add(this.fraNB);
			this.Controls.Add(this.shapeContainer1);
			this.Font = new System.Drawing.Font("Verdana", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
			this.MaximizeBox = false;
			this.MaximumSize = new System.Drawing.Size(437, 438);
			this.MinimizeBox = false;
			this.MinimumSize = new System.Drawing.Size(437, 438);
			this.Name = "frmErrore";
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Errore della procedura";
			this.TopMost = true;
			this.Load += new System.EventHandler(this.frmErrore_Load);
			this.fraNB.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion
		/// <summary>
		/// Only stores the strings; the label gets its text later, on Load.
		/// </summary>
		public frmErrore(string errore, string codiceCliente)
		{
			erroreDaComunicare = errore;
			this.codiceCliente = codiceCliente;
			InitializeComponent();
		}

		#region Events


		private void cmdTermina_Click(object sender, System.EventArgs e)
		{
			// Result is set before Close, so it is already in place when the caller reads it after
			// the form closes.
			result = (int) frmErroreResult.Terminate;
			this.Close();
		}

		private void cmdContinua_Click(object sender, System.EventArgs e)
		{
			result = (int) frmErroreResult.Continue;
			this.Close();

		}

		private void cmdSegnala_Click(object sender, System.EventArgs e)
		{
			// Set before the report form opens. If nothing is reported, this dialog stays open and
			// keeps Report until Termina or Continua overwrites it.
			result = (int) frmErroreResult.Report;
			// Takes the customer code first, the reverse of this form's constructor order.
			using (frmErroreInvio frmerroreinvio = new frmErroreInvio(codiceCliente, erroreDaComunicare))
			{
				frmerroreinvio.ShowDialog();
				// Only a completed report closes this dialog, and then result stays Report.
				if (frmerroreinvio.segnalato)
				{
					this.Close();
				}
			}
		}

		private void frmErrore_Load(object sender, EventArgs e)
		{
			// Runs on Load, after InitializeComponent has created the label.
			this.lblDescErrore.Text = erroreDaComunicare;
		}
		#endregion

		private void lblDescErrore_Click(object sender, EventArgs e)
		{

		}



	}
}
