/*
 * Tests the startup-message flow against a shared GbFolder fixture. The constructor seeds message
 * 7 in GB_Fix and points the global data and settings at the fixture before any DAO runs.
 * Dismissals are stored per user, company, app and year in GB_Com's VisualizzaMessaggi, so each
 * test uses its own user name. Modal message boxes are read and closed by a timer, and private
 * form fields are reached by reflection. The settings tests show how SqlConnection.gb and Dati.Mdf
 * switch the provider.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using GalmeTor.Core.Business;
using GalmeTor.Core.DAL;
using GalmeTor.Core.DAL.DAOImplementation;
using GalmeTor.Core.ObjectModel;
using GalmeTor.Core.Properties;
using GalmeTor.Core.UI;
using GalmeTor.Core.Utils;
using Xunit;

namespace GalmeTor.Core.Tests
{
    /// <summary>
    /// The DAOs keep the connection of the first GB folder they see, as the program itself does:
    /// every test of this class uses the one folder of the fixture.
    /// </summary>
    [Collection("GB folder")]
    public class MessaggiTests : IClassFixture<GbFolder>
    {
        /// <summary>
        /// The text is long enough to wrap, so the sizing test sees a grid taller than one line.
        /// </summary>
        private const string Testo = "Dal prossimo aggiornamento la gestione dei messaggi iniziali cambia: leggere con attenzione le novità della versione e, una volta lette, spuntare la casella qui sotto.";
        private readonly GbFolder gb;

        public MessaggiTests(GbFolder gb)
        {
            this.gb = gb;
            // xUnit builds a new class instance for each test but shares the fixture, so INSERT OR
            // REPLACE keeps this seed from failing on later runs.
            gb.Esegui("GB_Fix.Mdb", "INSERT OR REPLACE INTO messaggi (IdMess, Messaggio) VALUES (7, @testo)", ("@testo", Testo));
            // As ApriGestioneMessaggio does before the DAOs are first used.
            VisualizzaMessaggio.dg.PathGb = gb.PathGb;
            // SetProperties builds its connection strings from G_DatiGlobali, so this assignment
            // has to come first.
            Utility.G_DatiGlobali = new DatiGlobali { PathGb = gb.PathGb, Ditta = "D01" };
            SettingsHelper.Instance.SetProperties();
        }

        /// <summary>
        /// Reads a private instance field of the form by name and casts it to T.
        /// </summary>
        private static T Campo<T>(object form, string nome) =>
            (T)form.GetType().GetField(nome, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(form);

        [Fact]
        public void IlMessaggioNonAncoraRifiutatoSiApreConIlSuoTestoEDimensionato()
        {
            // No dismissal row exists for anna, so the message is due.
            Assert.True(new MessaggioManager().DareMessaggio(gb.PathGb, "D01", 7, "anna", 5, 2026));

            using (var form = new frmMessaggi(gb.PathGb, "D01", "anna", 7, 5, 2026))
            {
                form.Show();
                var griglia = Campo<FarPoint.Win.Spread.FpSpread>(form, "grMessaggio");
                var pannello = Campo<Panel>(form, "pnlControlli");

                Assert.Equal(Testo, griglia.ActiveSheet.Cells[0, 0].Value);
                // The grid's height is set to the preferred height of its single cell.
                Assert.Equal(griglia.ActiveSheet.GetPreferredCellSize(0, 0).Height, griglia.Height);
                Assert.True(griglia.Height > 14, "the text wraps on more than one line");
                // The form stacks the grid, a 15 px gap, the control panel and another 15 px gap;
                // the client height is the sum of all four.
                Assert.Equal(griglia.Top + griglia.Height + 15, pannello.Top);
                Assert.Equal(griglia.Top + griglia.Height + 15 + pannello.Height + 15, form.ClientSize.Height);
            }
        }

        [Fact]
        public void IlMessaggioRifiutatoNonSiRiapre()
        {
            bool disabilitato = false;
            // Writes bruno's dismissal row. The ref flag is set to true when the row is stored.
            new MessaggioManager().disabilitaMessaggio(new VisMessaggio { IdMess = 7, Username = "bruno", CodDitta = "D01", Idapp = 5, Anno = 2026 }, ref disabilitato);

            // With its dismissal row the message is not due, so no window opens here.
            VisualizzaMessaggio.ApriGestioneMessaggio(gb.PathGb, "D01", 7, "bruno", 5, 2026);

            Assert.True(disabilitato);
            // Exactly one row must exist, matching all five key fields.
            Assert.Equal(1, gb.Conta("GB_Com.Mdb", "SELECT COUNT(*) FROM VisualizzaMessaggi WHERE IdMessaggio = 7 AND Username = 'bruno' AND CodDitta = 'D01' AND idApp = 5 AND Anno = 2026"));
            Assert.False(new MessaggioManager().DareMessaggio(gb.PathGb, "D01", 7, "bruno", 5, 2026));
        }

        /// <summary>
        /// Ticks the box and presses OK; returns the text of the message box that follows, which a
        /// timer reads and closes (again, until it is gone), since it is modal.
        /// </summary>
        private static string OkConSpunta(frmMessaggi form)
        {
            string testo = null;
            var timer = new Timer { Interval = 100 };
            timer.Tick += (s, e) =>
            {
                // Mono's message box is a form of type MessageBoxForm. Only a visible one is
                // picked.
                Form avviso = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name == "MessageBoxForm" && f.Visible);
                if (avviso == null) return;
                // The text is read from Mono's private msgbox_text field before the box closes.
                testo = (string)avviso.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(avviso);
                // The timer keeps running, so a later box is also read and closed; testo then
                // holds the last text.
                avviso.Close();
            };
            form.Show();
            Campo<CheckBox>(form, "chkNonVisualizzare").Checked = true;
            timer.Start();
            // PerformClick stays blocked while the message box's modal loop runs; the timer ticks
            // inside that loop.
            Campo<Button>(form, "cmdOK").PerformClick();
            timer.Dispose();
            Assert.False(form.Visible);
            return testo;
        }

        [Fact]
        public void LOkConLaSpuntaAvvisaDelRifiutoOppureDellErrore()
        {
            // In Access mode the row for franco is stored and the box explains how to re-enable
            // dismissed messages.
            using (var form = new frmMessaggi(gb.PathGb, "D01", "franco", 7, 5, 2026))
                Assert.StartsWith("E' possibile riabilitare i messaggi disabilitati", OkConSpunta(form));

            // SQL Server mode, with a server that refuses the Core's sa login.
            using (var sqlServer = new StandIn("sql-server/server.py", $"--udp-port {StandIn.PortaLibera()} --sa-password altra --data {gb.PathGb}sql"))
            {
                File.WriteAllText(gb.PathGb + "SqlConnection.gb", "127.0.0.1," + sqlServer.Port + "\n");
                Directory.CreateDirectory(gb.PathGb + "App/Ditte/D01");
                // As the settings test shows, SQL Server mode needs both SqlConnection.gb and a
                // Dati.Mdf for the company; an empty file is enough.
                File.WriteAllText(gb.PathGb + "App/Ditte/D01/Dati.Mdf", "");
                using (var form = new frmMessaggi(gb.PathGb, "D01", "gino", 7, 5, 2026))
                {
                    // Sets the form's private manager to the SQL Server DAO directly.
                    Campo<MessaggioManager>(form, "manMes").DataProviderVisualizzaMessaggio = new SqlVisualizzaMessaggioDAO();
                    Assert.StartsWith("Si è verificato un errore", OkConSpunta(form));
                }
                // Removing the file returns later tests in this collection to Access mode.
                File.Delete(gb.PathGb + "SqlConnection.gb");
            }
            // Only franco's row reaches the Access GB_Com; gino's insert failed on the server.
            Assert.Equal(1, gb.Conta("GB_Com.Mdb", "SELECT COUNT(*) FROM VisualizzaMessaggi WHERE Username IN ('franco', 'gino')"));
        }

        [Fact]
        public void IlFiltroDittaValeSoloQuandoLaDittaEIndicata()
        {
            bool disabilitato = false;
            new MessaggioManager().disabilitaMessaggio(new VisMessaggio { IdMess = 7, Username = "carla", CodDitta = "D01", Idapp = 5, Anno = 2026 }, ref disabilitato);
            var manager = new MessaggioManager();

            // An empty company skips the company filter, so carla's D01 dismissal still matches
            // and the message is not due.
            Assert.False(manager.DareMessaggio(gb.PathGb, "", 7, "carla", 5, 2026));
            // A different company, year or app each fails the match, so the message is due again.
            Assert.True(manager.DareMessaggio(gb.PathGb, "D02", 7, "carla", 5, 2026));
            Assert.True(manager.DareMessaggio(gb.PathGb, "D01", 7, "carla", 5, 2025));
            Assert.True(manager.DareMessaggio(gb.PathGb, "D01", 7, "carla", 6, 2026));
        }

        [Fact]
        public void SenzaGbComIlFormSiChiudeSenzaInserire()
        {
            // A second, separate folder; only its GB_Com is removed, and the fixture's database is
            // left as it was.
            using (var senzaGbCom = new GbFolder())
            {
                File.Delete(senzaGbCom.PathGb + "App/GB_COM.MDB");
                // Both the upper-case link and its target are deleted, so neither spelling finds
                // the database.
                File.Delete(senzaGbCom.PathGb + "App/GB_Com.Mdb");
                using (var form = new frmMessaggi(senzaGbCom.PathGb, "D01", "dario", 7, 5, 2026))
                {
                    form.Show();
                    Campo<CheckBox>(form, "chkNonVisualizzare").Checked = true;

                    Campo<Button>(form, "cmdOK").PerformClick();

                    // The form closes anyway instead of staying open with an error.
                    Assert.False(form.Visible);
                }
            }
            // No row for dario may reach the fixture's shared database.
            Assert.Equal(0, gb.Conta("GB_Com.Mdb", "SELECT COUNT(*) FROM VisualizzaMessaggi WHERE Username = 'dario'"));
        }

        [Fact]
        public void GetIsTabInDBDistingueTabellaPresenteMancanteEFileMancante()
        {
            // The backslash, upper-case path reaches the file through the APP and GB_COM.MDB
            // links.
            Assert.True(Funzioni.getIsTabInDB(gb.PathGb + "\\APP\\GB_COM.MDB", "VisualizzaMessaggi"));
            // A name carrying SQL text only gives false.
            Assert.False(Funzioni.getIsTabInDB(gb.PathGb + "\\APP\\GB_COM.MDB", "Messaggi]; DROP TABLE VisualizzaMessaggi; --"));
            Assert.False(Funzioni.getIsTabInDB(gb.PathGb + "\\APP\\NESSUNO.MDB", "VisualizzaMessaggi"));
            // The repeated check proves the table survived the previous call, so the name was not
            // run as SQL.
            Assert.True(Funzioni.getIsTabInDB(gb.PathGb + "\\APP\\GB_COM.MDB", "VisualizzaMessaggi"));
        }
    }

    [Collection("GB folder")]
    public class SettingsTests
    {
        [Fact]
        public void SettingsHelperSceglieSqlServerSoloConSqlConnectionEDatiMdf()
        {
            using (var gb = new GbFolder())
            {
                Utility.G_DatiGlobali = new DatiGlobali { PathGb = gb.PathGb, Ditta = "D01" };

                SettingsHelper.Instance.SetProperties();
                // Without SqlConnection.gb, the provider stays OleDb and GB_Com is the Access file
                // under App.
                Assert.Equal("System.Data.OleDb", Settings.Default.ProviderType);
                Assert.Contains("Data Source=" + gb.PathGb + "App\\GB_Com.Mdb", Settings.Default.DbCom_ConnString);

                File.WriteAllText(gb.PathGb + "SqlConnection.gb", "VECCHIO\\SERVER\n127.0.0.1,14330\n");
                SettingsHelper.Instance.SetProperties();
                // SqlConnection.gb alone is not enough while the company has no Dati.Mdf.
                Assert.Equal("System.Data.OleDb", Settings.Default.ProviderType);

                Directory.CreateDirectory(gb.PathGb + "App/Ditte/D01");
                File.WriteAllText(gb.PathGb + "App/Ditte/D01/Dati.Mdf", "");
                SettingsHelper.Instance.SetProperties();
                Assert.Equal("System.Data.SqlClient", Settings.Default.ProviderType);
                // With both files present, GB_Com becomes a database on that server, while GB_Fix
                // stays on its Access file.
                Assert.StartsWith("Data Source=127.0.0.1,14330;Database=GB_Com;", Settings.Default.DbCom_ConnString);
                Assert.Contains("Data Source=" + gb.PathGb + "App\\GB_Fix.Mdb", Settings.Default.DbFix_ConnString);
            }
        }

        [Fact]
        public void DataBaseFactoryRifiutaUnProviderSconosciuto()
        {
            // Settings.Default is shared by the whole process, so the provider is restored in
            // finally even if an assertion fails.
            string provider = Settings.Default.ProviderType;
            try
            {
                Settings.Default.ProviderType = "System.Data.Odbc";
                // Both factory methods reject an unknown provider with the same message.
                Assert.Equal("Provider non supportato!", Assert.Throws<Exception>(() => DataBaseFactory.GetIstanceMessaggi()).Message);
                Assert.Equal("Provider non supportato!", Assert.Throws<Exception>(() => DataBaseFactory.GetIstanceVisualizzaMessaggi()).Message);

                Settings.Default.ProviderType = "System.Data.SqlClient";
                // Even with SqlClient, the messages DAO is still the Access one.
                Assert.IsType<AccessMessaggioDAO>(DataBaseFactory.GetIstanceMessaggi());
            }
            finally
            {
                Settings.Default.ProviderType = provider;
            }
        }
    }
}
