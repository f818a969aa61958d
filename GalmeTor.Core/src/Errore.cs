using System;
using GalmeTor.Core.UI;
using System.Windows.Forms;
using System.Diagnostics;
namespace  GalmeTor.Core
{
    public class Errore
    {

        /// <summary>
        /// Shows the error dialog with the message and stack trace on separate lines. If the user
        /// chooses Termina, the caller form is closed. When CloseProject is true, the given
        /// process is also killed, so processo must not be null in that case.
        /// </summary>
        public static void ApriGestioneErrori(String erroreMessage, String erroreStackTrace, String codiceCliente, Form frmChiamante, Boolean CloseProject, Process processo)
        {
            String errore = String.Format("{0}\n{1}", erroreMessage, erroreStackTrace);

            using (frmErrore fErr = new frmErrore(errore,codiceCliente))
            {
                fErr.ShowDialog();
                if (fErr.result == (int)frmErroreResult.Terminate)
                {
                    frmChiamante.Close();
                    if (CloseProject)
                        processo.Kill();
                }
            }
        }
    }
}
