/*
 * Displays one stored message, loaded by id when the form loads, in a single read-only spreadsheet
 * cell and resizes the form around its text. The full constructor copies its context into both a
 * private DatiGlobali and the shared Utility.G_DatiGlobali before building controls. On OK, a
 * ticked "don't show again" box records a VisMessaggio through MessaggioManager, but only when
 * GB_COM.MDB exists under the APP folder of the path and contains the VisualizzaMessaggi table;
 * otherwise the form just closes.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using GalmeTor.Core.Utils;

using GalmeTor.Core.ObjectModel;
using GalmeTor.Core.Business;

namespace GalmeTor.Core.UI
{
    public partial class frmMessaggi : Form  
    {
        #region Variabili
        MessaggioManager manMes = new MessaggioManager();
        /// <summary>
        /// Local copy of the context that cmdOK_Click uses to build the database path and fill the
        /// VisMessaggio record.
        /// </summary>
        DatiGlobali dg = new DatiGlobali();
        public long idMessaggio = 0;
        #endregion
        #region Costruttori e Main
        public frmMessaggi(string pathGB, string ditta, string utente, long idMess, short idApp, short anno)
        {
            dg.Ditta = ditta;
            dg.PathGb = pathGB;
            dg.Utente = utente;
            dg.Idapp = idApp;
            dg.Anno = anno;

            // The same values also go to the shared static settings, which code outside this form
            // can read.
            Utility.G_DatiGlobali.Ditta = ditta;
            Utility.G_DatiGlobali.PathGb = pathGB;
            Utility.G_DatiGlobali.Utente = utente;
            Utility.G_DatiGlobali.Idapp = idApp;
            Utility.G_DatiGlobali.Anno = anno;


            this.idMessaggio = idMess;
            SettingsHelper.Instance.SetProperties();
            InitializeComponent();
        }

        /// <summary>
        /// Leaves idMessaggio at 0 and dg unfilled, so Load asks for message 0.
        /// </summary>
        public frmMessaggi()
        {
            InitializeComponent();
        }

        #endregion
        #region Eventi

        #region Form
        private void frmMessaggi_Load(object sender, EventArgs e)
        {
            // Runs after InitializeComponent, so the text placed in the cell here replaces the one
            // set at design time before the layout is fitted.
            Messaggio mess = manMes.CaricaMessaggio(this.idMessaggio);
            caricaMessaggioInForm(mess);
        }
        #endregion
        #region Bottoni


        private void cmdOK_Click(object sender, EventArgs e)
        {
            //disabilitaMessaggio
            if (chkNonVisualizzare.Checked)
            {
                if (System.IO.File.Exists(dg.PathGb + "\\APP\\GB_COM.MDB"))
                {
                    if (Funzioni.getIsTabInDB(dg.PathGb + "\\APP\\GB_COM.MDB", "VisualizzaMessaggi"))
                    {
                        bool err = false;

                        VisMessaggio visMess = new VisMessaggio();
                        visMess.Anno = this.dg.Anno;
                        visMess.CodDitta = this.dg.Ditta;
                        visMess.Data = System.DateTime.Now;
                        visMess.Idapp = this.dg.Idapp;
                        // Iddoc is always 0 here; the record carries message id, company, year,
                        // app and user instead.
                        visMess.Iddoc = 0;
                        visMess.IdMess = this.idMessaggio;
                        visMess.Username = this.dg.Utente;
                        
                        try
                        {
                            manMes.disabilitaMessaggio(visMess, ref err);
                        }
                        catch (Exception)
                        {
                            // The DAO has left err false, so the message below reports the failure.
                        }

                        // err true takes the branch telling the user that disabled messages can be
                        // turned back on from the options; false, including after an exception,
                        // shows the retry message.
                        if (err)
                        {
                            MessageBox.Show("E' possibile riabilitare i messaggi disabilitati entrando nella gestione Messaggi Iniziali, dalle Opzioni.", "", MessageBoxButtons.OK, MessageBoxIcon.Information);
                        }
                        else
                        {
                            MessageBox.Show("Si è verificato un errore. Provare in un secondo momento a disabilitare il messaggio.", "", MessageBoxButtons.OK, MessageBoxIcon.Information);

                        }

                        
                    }
                }
            }
            this.Close();
        }

        #endregion
        #endregion

        #region Metodi
        /// <summary>
        /// mess must not be null. Fits the grid to the text, puts the panel 15 px below it and
        /// sizes the form around both. E.g. grid Top 12 with preferred height 100 gives panel Top
        /// 127 and client height 12+100+15+77+15 = 219.
        /// </summary>
        private void caricaMessaggioInForm(Messaggio mess)
        {
            this.grMessaggio.ActiveSheet.SetValue(0,0, mess.Mess);
            System.Drawing.Size s = this.grMessaggio.ActiveSheet.GetPreferredCellSize(0, 0);
            this.grMessaggio.Sheets[0].Cells[0, 0].Row.Height =  s.Height ;
            this.grMessaggio.Height = s.Height;

            this.pnlControlli.Top = this.grMessaggio.Top + this.grMessaggio.Height + 15;
            this.ClientSize = new Size(this.ClientSize.Width, this.grMessaggio.Top + this.grMessaggio.Height + 15 + this.pnlControlli.Height + 15);
            this.grMessaggio.BackColor = this.BackColor;
            this.grMessaggio.Sheets[0].Cells[0, 0].BackColor = this.BackColor;

        }


        
        #endregion





        
    }
}
