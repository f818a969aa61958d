/*
 * The entry point for showing a message. It stores the caller's session values in two DatiGlobali
 * objects, pushes them to the settings, and then opens the message form modally, but only when the
 * manager's check passes.
 */
using GalmeTor.Core.Business;
using GalmeTor.Core.ObjectModel;
using GalmeTor.Core.UI;
using System;
using System.Windows.Forms;

namespace GalmeTor.Core
{
    public class VisualizzaMessaggio
    {
        static MessaggioManager messMan = new MessaggioManager();

        /// <summary>
        /// Static and public, so it is shared by every call and overwritten on each one.
        /// </summary>
        public static DatiGlobali dg = new DatiGlobali();

        public static void ApriGestioneMessaggio(string pathGB, string ditta, Int32 idMess, string UtenteUsername, Int16 idApp, Int16 anno)
        {
            dg.Ditta = ditta;
            dg.PathGb = pathGB;
            dg.Utente = UtenteUsername;
            dg.Idapp = idApp;
            dg.Anno = anno;

            // A fresh object is assigned on every call, before SetProperties runs.
            Utility.G_DatiGlobali = new DatiGlobali();
            Utility.G_DatiGlobali.Ditta = ditta;
            Utility.G_DatiGlobali.PathGb = pathGB;
            Utility.G_DatiGlobali.Utente = UtenteUsername;
            Utility.G_DatiGlobali.Idapp = idApp;
            Utility.G_DatiGlobali.Anno = anno;

            //passo alle settings
            SettingsHelper.Instance.SetProperties();

            // The form opens only when DareMessaggio returns true. ShowDialog blocks until the
            // form closes, and using disposes it afterwards.
            if (messMan.DareMessaggio(pathGB, ditta, idMess, UtenteUsername, idApp, anno))
            {
                using (frmMessaggi frmMess = new frmMessaggi(pathGB, ditta, UtenteUsername, idMess, idApp, anno))
                    frmMess.ShowDialog();
            }
        }
    }
}
