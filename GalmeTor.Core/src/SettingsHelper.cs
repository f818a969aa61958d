/*
 * Sets the connection strings and provider type in the application settings before any database
 * access. Utility.G_DatiGlobali must already hold PathGb and Ditta. The fixed database always uses
 * Jet through OLE DB. The shared database switches to SQL Server only when both the server file
 * and the company's Dati.Mdf exist; otherwise it stays on Jet. The values are assigned to
 * Settings.Default in memory, and no Save is called here.
 */
using System;
using GalmeTor.Core.ObjectModel;
using System.IO;

namespace GalmeTor.Core
{
    /// <summary>
    /// Questa classe incapsula le logiche per il caricamento delle stringhe di connessione relative alle 
    /// basi dati di installazione.
    /// </summary>
    public class SettingsHelper
    {

        /// <summary>
        /// Istanza unica del tipo.
        /// </summary>
        public readonly static SettingsHelper Instance = new SettingsHelper();

        /// <summary>
        /// Costruttore privato di istanza (Pattern singleton).
        /// </summary>
        private SettingsHelper()
        {
        }
        /// <summary>
        /// Metodo di accesso alle stringhe di connessione.
        /// </summary>
        public void SetProperties()
        {
            string pathGb = Utility.G_DatiGlobali.PathGb;
            // Both files must exist. If either is missing, the method falls back to Access mode.
            if (File.Exists(pathGb + "SqlConnection.gb") == true)
            {
                if (File.Exists(pathGb + @"\App\Ditte\" + Utility.G_DatiGlobali.Ditta + @"\Dati.Mdf") == true)
                {
                    string s = string.Empty;
                    string riga;
                    StreamReader Lettore = new StreamReader(pathGb + "SqlConnection.gb");
                    // Only the last line read is kept, so a multi-line file uses its final line as
                    // the server name. An empty file yields an empty Data Source.
                    while ((riga = Lettore.ReadLine()) != null)
                    {
                        s = riga;
                    }
                    Lettore.Close();
                    doSqlServerMode(s);
                }
                else
                {
                    doAccessMode();
                }
            }
            else
            {
                doAccessMode();
            }
        }

        private void doAccessMode()
        {
            Properties.Settings.Default.DbFix_ConnString = string.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0}App\\GB_Fix.Mdb; Jet OLEDB:Database Password=<DB_PASSWORD>", Utility.G_DatiGlobali.PathGb);
            Properties.Settings.Default.DbCom_ConnString = string.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0}App\\GB_Com.Mdb; Jet OLEDB:Database Password=<DB_PASSWORD>",Utility.G_DatiGlobali.PathGb);
            Properties.Settings.Default.ProviderType = "System.Data.OleDb";
        }

        /// <summary>
        /// Only DbCom_ConnString and ProviderType differ from Access mode. DbFix_ConnString still
        /// points to the Jet file.
        /// </summary>
        private void doSqlServerMode(string sqlServer)
        {
            Properties.Settings.Default.DbFix_ConnString = string.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0}App\\GB_Fix.Mdb; Jet OLEDB:Database Password=<DB_PASSWORD>", Utility.G_DatiGlobali.PathGb);

            Properties.Settings.Default.DbCom_ConnString = string.Format("Data Source={0};Database=GB_Com;User Id=sa;Password=<SQL_PASSWORD>;Connect Timeout=520;", sqlServer);

            Properties.Settings.Default.ProviderType = "System.Data.SqlClient";
        }




    }
}
