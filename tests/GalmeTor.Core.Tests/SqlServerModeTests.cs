/*
 * Runs the dismissal flow in SQL Server mode against a stub server started with the shipped
 * schema. SqlConnection.gb and an empty Dati.Mdf switch the settings to SqlClient, and the manager
 * is given the SQL DAO directly. After the dismissal, the message must stop being due, the Access
 * GB_Com must stay empty, and the stub's SQLite store must hold the row.
 */
using System.IO;
using GalmeTor.Core.Business;
using GalmeTor.Core.DAL.DAOImplementation;
using GalmeTor.Core.ObjectModel;
using Mono.Data.Sqlite;
using Xunit;

namespace GalmeTor.Core.Tests
{
    [Collection("GB folder")]
    public class SqlServerModeTests
    {
        [Fact]
        public void InModalitaSqlServerIlRifiutoVaNelDatabaseCondiviso()
        {
            using (var gb = new GbFolder())
            {
                string dati = gb.PathGb + "sql";
                // Passing the schema folder makes the stub create the tables the DAO writes to.
                using (var sqlServer = new StandIn("sql-server/server.py", $"--udp-port {StandIn.PortaLibera()} --sa-password <SQL_PASSWORD> --data {dati} --schema {StandIn.Repo}/GalmeTor.Core/src/Schema"))
                {
                    File.WriteAllText(gb.PathGb + "SqlConnection.gb", "127.0.0.1," + sqlServer.Port + "\n");
                    Directory.CreateDirectory(gb.PathGb + "App/Ditte/D01");
                    File.WriteAllText(gb.PathGb + "App/Ditte/D01/Dati.Mdf", "");
                    // As ApriGestioneMessaggio does.
                    VisualizzaMessaggio.dg.PathGb = gb.PathGb;
                    Utility.G_DatiGlobali = new DatiGlobali { PathGb = gb.PathGb, Ditta = "D01" };
                    SettingsHelper.Instance.SetProperties();
                    // The factory keeps the DAO of the first mode it served in this process.
                    var manager = new MessaggioManager { DataProviderVisualizzaMessaggio = new SqlVisualizzaMessaggioDAO() };

                    // Message 3 is due before the dismissal and not due after it, so DareMessaggio
                    // also reads from the server.
                    Assert.True(manager.DareMessaggio(gb.PathGb, "D01", 3, "elena", 5, 2026));
                    bool disabilitato = false;
                    manager.disabilitaMessaggio(new VisMessaggio { IdMess = 3, Username = "elena", CodDitta = "D01", Idapp = 5, Anno = 2026 }, ref disabilitato);
                    Assert.False(manager.DareMessaggio(gb.PathGb, "D01", 3, "elena", 5, 2026));

                    Assert.True(disabilitato);
                    // Nothing goes to the Access GB_Com in this mode.
                    Assert.Equal(0, gb.Conta("GB_Com.Mdb", "SELECT COUNT(*) FROM VisualizzaMessaggi"));
                    using (var db = new SqliteConnection($"Data Source={dati}/GB_Com.sqlite"))
                    {
                        db.Open();
                        // The stub keeps the GB_Com database as GB_Com.sqlite under its data
                        // folder. SQLite COUNT returns a long, hence 1L.
                        Assert.Equal(1L, new SqliteCommand("SELECT COUNT(*) FROM VisualizzaMessaggi WHERE Username = 'elena' AND IdMessaggio = 3", db).ExecuteScalar());
                    }
                }
            }
        }
    }
}
