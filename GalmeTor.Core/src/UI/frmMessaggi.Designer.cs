namespace GalmeTor.Core.UI
{
    partial class frmMessaggi
    {   
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent() {
            this.pnlControlli = new System.Windows.Forms.Panel();
            this.cmdOK = new System.Windows.Forms.Button();
            this.chkNonVisualizzare = new System.Windows.Forms.CheckBox();
            this.grMessaggio = new FarPoint.Win.Spread.FpSpread();
            this.grMessaggio_Sheet1 = new FarPoint.Win.Spread.SheetView();
            this.pnlControlli.SuspendLayout();
            this.grMessaggio.BeginInit();
            this.grMessaggio_Sheet1.BeginInit();
            this.SuspendLayout();
            // 
            // pnlControlli
            // 
            this.pnlControlli.Controls.Add(this.cmdOK);
            this.pnlControlli.Controls.Add(this.chkNonVisualizzare);
            this.pnlControlli.Location = new System.Drawing.Point(12, 144);
            this.pnlControlli.Name = "pnlControlli";
            this.pnlControlli.Size = new System.Drawing.Size(600, 77);
            this.pnlControlli.TabIndex = 3;
            // 
            // cmdOK
            // 
            this.cmdOK.Location = new System.Drawing.Point(265, 3);
            this.cmdOK.Name = "cmdOK";
            this.cmdOK.Size = new System.Drawing.Size(75, 23);
            this.cmdOK.TabIndex = 4;
            this.cmdOK.Text = "OK";
            this.cmdOK.UseVisualStyleBackColor = true;
            this.cmdOK.Click += new System.EventHandler(this.cmdOK_Click);
            // 
            // chkNonVisualizzare
            // 
            this.chkNonVisualizzare.AutoSize = true;
            this.chkNonVisualizzare.Location = new System.Drawing.Point(3, 43);
            this.chkNonVisualizzare.Name = "chkNonVisualizzare";
            this.chkNonVisualizzare.Size = new System.Drawing.Size(272, 18);
            this.chkNonVisualizzare.TabIndex = 3;
            this.chkNonVisualizzare.Text = "Non visualizzare più questo messaggio";
            this.chkNonVisualizzare.UseVisualStyleBackColor = true;
            // 
            // grMessaggio
            // 
            this.grMessaggio.AccessibleDescription = "";
            this.grMessaggio.BackColor = System.Drawing.SystemColors.Control;
            this.grMessaggio.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.grMessaggio.HorizontalScrollBarPolicy = FarPoint.Win.Spread.ScrollBarPolicy.Never;
            this.grMessaggio.Location = new System.Drawing.Point(12, 12);
            this.grMessaggio.MoveActiveOnFocus = false;
            this.grMessaggio.Name = "grMessaggio";
            this.grMessaggio.RetainSelectionBlock = false;
            this.grMessaggio.ScrollBarMaxAlign = false;
            this.grMessaggio.ScrollBarShowMax = false;
            this.grMessaggio.SelectionBlockOptions = FarPoint.Win.Spread.SelectionBlockOptions.None;
            this.grMessaggio.Sheets.AddRange(new FarPoint.Win.Spread.SheetView[] {
            this.grMessaggio_Sheet1});
            this.grMessaggio.Size = new System.Drawing.Size(600, 115);
            this.grMessaggio.TabIndex = 5;
            this.grMessaggio.VerticalScrollBarPolicy = FarPoint.Win.Spread.ScrollBarPolicy.Never;
            // 
            // grMessaggio_Sheet1
            // 
            this.grMessaggio_Sheet1.Reset();
            this.grMessaggio_Sheet1.SheetName = "Sheet1";
            // Formulas and custom names must be loaded with R1C1 reference style
            this.grMessaggio_Sheet1.ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.R1C1;
            this.grMessaggio_Sheet1.ColumnCount = 1;
            this.grMessaggio_Sheet1.RowCount = 1;
            FarPoint.Win.Spread.CellType.TextCellType textCellType1 = new FarPoint.Win.Spread.CellType.TextCellType();
            textCellType1.MaxLength = 999999;
            textCellType1.Multiline = true;
            textCellType1.WordWrap = true;
            this.grMessaggio_Sheet1.Cells.Get(0, 0).CellType = textCellType1;
            this.grMessaggio_Sheet1.Cells.Get(0, 0).Value = "has basdb hbdh avbfyhasf hybsfyh bsfisa fiyusdg fiusagiuf safiu gsiufsfiusau" +
    "f hausdf husfh usdfhuh sfu hsfuafu hsfu hsaf uhsafuh sfuhsa fusahf usa";
            this.grMessaggio_Sheet1.Cells.Get(0, 0).VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Top;
            this.grMessaggio_Sheet1.Cells.Get(0, 0).VisualStyles = FarPoint.Win.VisualStyles.Off;
            this.grMessaggio_Sheet1.ColumnHeader.Visible = false;
            this.grMessaggio_Sheet1.Columns.Get(0).Width = 606F;
            this.grMessaggio_Sheet1.GrayAreaBackColor = System.Drawing.Color.White;
            this.grMessaggio_Sheet1.HorizontalGridLine = new FarPoint.Win.Spread.GridLine(FarPoint.Win.Spread.GridLineType.None);
            this.grMessaggio_Sheet1.OperationMode = FarPoint.Win.Spread.OperationMode.ReadOnly;
            FarPoint.Win.Spread.Column column1 = this.grMessaggio_Sheet1.RowHeader.Columns.Default;
            column1.Resizable = false;
            this.grMessaggio_Sheet1.RowHeader.Visible = false;
            this.grMessaggio_Sheet1.Rows.Get(0).Height = 138F;
            this.grMessaggio_Sheet1.VerticalGridLine = new FarPoint.Win.Spread.GridLine(FarPoint.Win.Spread.GridLineType.None);
            this.grMessaggio_Sheet1.ReferenceStyle = FarPoint.Win.Spread.Model.ReferenceStyle.A1;
            // 
            // frmMessaggi
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 14F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(626, 237);
            this.Controls.Add(this.grMessaggio);
            this.Controls.Add(this.pnlControlli);
            this.Font = new System.Drawing.Font("Verdana", 9F);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Margin = new System.Windows.Forms.Padding(4, 3, 4, 3);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmMessaggi";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Messaggistica GalmeTor";
            this.Load += new System.EventHandler(this.frmMessaggi_Load);
            this.pnlControlli.ResumeLayout(false);
            this.pnlControlli.PerformLayout();
            this.grMessaggio.EndInit();
            this.grMessaggio_Sheet1.EndInit();
            this.ResumeLayout(false);

        }
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Panel pnlControlli;
        private System.Windows.Forms.Button cmdOK;
        private System.Windows.Forms.CheckBox chkNonVisualizzare;
        private FarPoint.Win.Spread.FpSpread grMessaggio;
        private FarPoint.Win.Spread.SheetView grMessaggio_Sheet1;
        
        #endregion
    }
    
}
