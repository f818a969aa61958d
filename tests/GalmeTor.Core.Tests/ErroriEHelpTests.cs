/*
 * Drives the error dialog, the error report and the help launcher through real side effects. Modal
 * windows are answered by WinForms timers, because the timer events run inside the dialog's own
 * message loop. The report test points the default web proxy at a stub web server and reads back
 * its SQLite file. The help test checks the link file and then waits for the separately started
 * GbHelp stub to log its arguments.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Windows.Forms;
using GalmeTor.Core.Business;
using Mono.Data.Sqlite;
using Xunit;

namespace GalmeTor.Core.Tests
{
    public class ErroreTests
    {
        /// <summary>
        /// Opens the error dialog as the GB program does; the click comes from a timer, since the
        /// dialog is modal.
        /// </summary>
        private static void ApriEClicca(string pulsante, Form chiamante, Process processo)
        {
            // This is the WinForms timer, so Tick runs on the UI thread even while
            // ApriGestioneErrori is blocked in the modal dialog.
            var timer = new Timer { Interval = 200 };
            timer.Tick += (s, e) =>
            {
                // Early ticks can come before the dialog exists; those ticks return and the timer
                // tries again 200 ms later.
                Form dialogo = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Name == "frmErrore");
                if (dialogo == null) return;
                // The timer stops before the click so a second tick cannot press a button on a
                // dialog that is already closing.
                timer.Stop();
                ((Button)dialogo.Controls[pulsante]).PerformClick();
            };
            timer.Start();
            // The fifth argument tells the dialog whether a process was passed. With null, the
            // dialog gets false and no process.
            Errore.ApriGestioneErrori("Errore di prova", "  at Prova()", "C01", chiamante, processo != null, processo);
        }

        [Fact]
        public void TerminaChiudeIlChiamanteETerminaIlProcessoContinuaNo()
        {
            using (var chiamante = new Form())
            using (Process processo = Process.Start("sleep", "600"))
            {
                chiamante.Show();
                // Continua must leave both the calling form and the sleep process alive.
                ApriEClicca("cmdContinua", chiamante, processo);
                Assert.False(chiamante.IsDisposed);
                Assert.False(processo.HasExited);

                // Termina must dispose the caller and end the process. WaitForExit(5000) gives the
                // kill up to five seconds.
                ApriEClicca("cmdTermina", chiamante, processo);
                Assert.True(chiamante.IsDisposed);
                Assert.True(processo.WaitForExit(5000));
            }
        }
    }

    public class SegnalazioneTests
    {
        [Fact]
        public void LaSegnalazioneArrivaAlServizioOppureFallisce()
        {
            // A unique folder keeps the stub's files and database apart between runs.
            string cartella = Path.Combine(Path.GetTempPath(), "ws-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(cartella);
            using (var servizio = new StandIn("web-server/server.py", $"--root {cartella} --db {cartella}/ws.db"))
            {
                // Every WebRequest now goes through the stub, whatever host SegnalaErrore targets,
                // so the stub receives the report.
                WebRequest.DefaultWebProxy = new WebProxy("http://127.0.0.1:" + servizio.Port);

                // Apostrophes and an accented letter in the values check that the text reaches the
                // database unchanged.
                Assert.True(new GestioneErroriManager().SegnalaErrore("l'indice è fuori", "all'avvio", "C'01"));

                using (var db = new SqliteConnection($"Data Source={cartella}/ws.db"))
                {
                    db.Open();
                    var riga = new SqliteCommand("SELECT CodCli, Errore, Note FROM SegnalazioniErrori", db).ExecuteReader();
                    Assert.True(riga.Read());
                    // The columns map back to the arguments: CodCli is the third argument, Errore
                    // the first, Note the second.
                    Assert.Equal(new object[] { "C'01", "l'indice è fuori", "all'avvio" }, new[] { riga[0], riga[1], riga[2] });
                }
            }

            // The stub is gone but the proxy still points at its closed port, so the send fails
            // and SegnalaErrore returns false instead of throwing.
            Assert.False(new GestioneErroriManager().SegnalaErrore("errore", "nota", "C01"));
            Directory.Delete(cartella, true);
        }
    }

    public class HelpTests
    {
        [Fact]
        public void HelpScriveIlFileDiLinkEAvviaGbHelpConLUrlDiOgniForma()
        {
            // The trailing slash matters because Help.Apri and the test both join file names
            // directly onto pathGb.
            string pathGb = Path.Combine(Path.GetTempPath(), "help-" + Guid.NewGuid().ToString("N")) + "/";
            Directory.CreateDirectory(pathGb);
            // The link file is named after the user passed to Help.Apri and the machine name.
            string link = $"{pathGb}GbHelp_LinkOpen_rossi_{Environment.MachineName}.txt";
            // Calls Help.Apri with the varying inputs, checks that lines two and three hold the
            // user and the machine, and returns line one, the URL.
            string Apri(long idApp, string codMsk, string bottone, long idDoc, int matrice, bool f1)
            {
                Help.Apri("rossi", pathGb, idApp, 2026, "C01", codMsk, bottone, idDoc, matrice, false, f1, null, false, 2025, 7, "MSKDOC", 4);
                string[] righe = File.ReadAllLines(link);
                Assert.Equal(new[] { "$$2-rossi", "$$3-" + Environment.MachineName }, righe.Skip(1));
                return righe[0];
            }

            // Without GbHelp.exe nothing is written.
            Help.Apri("rossi", pathGb, 5, 2026, "C01", "MSK1", "", 0, 3, false, false, null, false, 0, 0, "", 0);
            // Without GbHelp.exe in the folder, no link file is written.
            Assert.False(File.Exists(link));

            File.Copy(Path.Combine(StandIn.Repo, "stubs", "gbhelp", "GbHelp.exe"), pathGb + "GbHelp.exe");
            Process.Start("chmod", "+x " + pathGb + "GbHelp.exe").WaitForExit();
            const string Base = "$$1-http://www.helpdesk.example/docweb.asp?";
            // A nonzero idDoc (9) gives the document form: iddoc=9 plus AnnoDoc=2025, IdAppDoc=7,
            // CodMskDoc=MSKDOC and MatriceDoc=4, taken from the trailing arguments.
            Assert.Equal(Base + "iddoc=9&IdGruppo=0&CodCli=C01&AnnoDoc=2025&IdAppDoc=7&CodMskDoc=MSKDOC&MatriceDoc=4", Apri(5, "MSK1", "", 9, 3, false));
            Assert.Equal(Base + "idapp=5&Anno=2026&CodMsk=MSK1&IdGruppo=0&Matrice=3&CodCli=C01", Apri(5, "MSK1", "", 0, 3, false));
            // The same call with f1 true renames Matrice to MatriceF1 and changes nothing else.
            Assert.Equal(Base + "idapp=5&Anno=2026&CodMsk=MSK1&IdGruppo=0&MatriceF1=3&CodCli=C01", Apri(5, "MSK1", "", 0, 3, true));
            // A button name replaces CodMsk with NomeBott=btnStampa.
            Assert.Equal(Base + "idapp=5&Anno=2026&NomeBott=btnStampa&IdGruppo=0&CodCli=C01", Apri(5, "MSK1", "btnStampa", 0, 0, false));
            // With a button, the button form wins even though idDoc is 9, and idApp 0 is written
            // as idapp=0.
            Assert.Equal(Base + "idapp=0&Anno=2026&NomeBott=btnStampa&IdGruppo=0&CodCli=C01", Apri(0, "MSK1", "btnStampa", 9, 3, false));

            // GbHelp.exe runs on its own: its record of the last call comes when it does.
            string atteso = "args: http://www.helpdesk.example/docweb.asp?idapp=0&Anno=2026&NomeBott=btnStampa&IdGruppo=0&CodCli=C01,rossi," + Environment.MachineName;
            // Polls at most 50 times, 100 ms apart, so the stub has about five seconds to write
            // its log.
            for (int i = 0; i < 50 && !(File.Exists(pathGb + "GbHelp.log") && File.ReadAllText(pathGb + "GbHelp.log").Contains(atteso)); i++)
                System.Threading.Thread.Sleep(100);
            Assert.Contains(atteso, File.ReadAllText(pathGb + "GbHelp.log"));
            Directory.Delete(pathGb, true);
        }
    }
}
