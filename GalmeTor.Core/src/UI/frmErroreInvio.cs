/*
 * Shows a topmost dialog where the user adds a note to an error text and a customer code passed in
 * by the caller, then sends all three through GestioneErroriManager.SegnalaErrore. The caller
 * reads segnalato after the dialog closes to learn whether sending worked.
 */
using System;
using System.Windows.Forms;
using GalmeTor.Core.ObjectModel;
using GalmeTor.Core.Business;
using GalmeTor.Core.Utils;


namespace GalmeTor.Core.UI
{
    internal partial class frmErroreInvio : Form
    {
        #region Variabili
        private string erroreDaComunicare;
        private string codiceCliente;
        /// <summary>
        /// Stays false unless SegnalaErrore returns true; closing with Chiudi or after a failed
        /// send leaves it false.
        /// </summary>
        public bool segnalato;
        #endregion

        #region Costruttori e Main
        public frmErroreInvio(string codiceCliente, string errore)
        {
            this.codiceCliente = codiceCliente;

            this.erroreDaComunicare = errore;

            InitializeComponent();
        }
        #endregion

        #region Eventi

        #region Controlli

        #region Bottoni
        private void cmdChiudi_Click(object sender, EventArgs e)
        {
            this.Close();
        }
        private void cmdSegnala_Click(object sender, EventArgs e)
        {
            GestioneErroriManager gestErroriMan = new GestioneErroriManager();
            
            if (gestErroriMan.SegnalaErrore(this.erroreDaComunicare, this.txtMessaggio.Text, this.codiceCliente))
            {
                MessageBox.Show("Segnalazione inviata con successo.", "Segnalazione errore", MessageBoxButtons.OK, MessageBoxIcon.Information);
                segnalato = true;
            }
            else
            {
                MessageBox.Show("Errore nella segnalazione, riprovare più tardi.", "Segnalazione errore", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

            // Closes after either outcome, so a failed send cannot be retried from the same
            // dialog.
            this.Close();
        }
        #endregion

        #endregion
       
        #endregion
    
        
    }
}
