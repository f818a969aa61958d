using System;
using System.Diagnostics;
using System.Windows.Forms;
using GalmeTor.Core;

namespace GalmeTor.Core.Example
{
    /// <summary>
    /// Example of GalmeTor.Core:
    ///   pathGB\ ditta idMess utente idApp anno     the start-up message (until it is dismissed)
    ///   errore codiceCliente [--termina-processo]  the error dialog of a failed operation, for a
    ///                                              caller window (and a process it may end)
    ///   help pathGB\ utente idApp anno codiceCliente codMsk nomeBottone idDoc matrice fromF1
    ///                                              the help page, through GbHelp.exe in pathGB
    /// </summary>
    static class Program
    {
        [STAThread]
        static int Main(string[] args)
        {
            if (args.Length >= 2 && args[0] == "errore")
            {
                var chiamante = new Form { Text = "Chiamante" };
                Process processo = args.Length > 2 ? Process.Start("sleep", "600") : null;
                chiamante.Shown += (s, e) =>
                {
                    try
                    {
                        int.Parse("non è un numero");
                    }
                    catch (FormatException ex)
                    {
                        Errore.ApriGestioneErrori(ex.Message, ex.StackTrace, args[1], chiamante, processo != null, processo);
                    }
                    Console.WriteLine("caller " + (chiamante.IsDisposed ? "closed" : "open") + (processo == null ? "" : ", process " + (processo.WaitForExit(1000) ? "ended" : "running")));
                    if (processo != null && !processo.HasExited) processo.Kill();
                    if (!chiamante.IsDisposed) chiamante.Close();
                };
                Application.Run(chiamante);
                return 0;
            }
            if (args.Length == 11 && args[0] == "help")
            {
                Help.Apri(args[2], args[1], long.Parse(args[3]), int.Parse(args[4]), args[5], args[6], args[7], long.Parse(args[8]), int.Parse(args[9]),
                    false, bool.Parse(args[10]), null, false, int.Parse(args[4]), int.Parse(args[3]), args[6], int.Parse(args[9]));
                return 0;
            }
            if (args.Length != 6)
            {
                Console.Error.WriteLine("GalmeTor.Core.Example <pathGB\\> <ditta> <idMess> <utente> <idApp> <anno> | errore <codiceCliente> [--termina-processo] | help <pathGB\\> <utente> <idApp> <anno> <codiceCliente> <codMsk> <nomeBottone> <idDoc> <matrice> <fromF1>");
                return 2;
            }
            VisualizzaMessaggio.ApriGestioneMessaggio(args[0], args[1], int.Parse(args[2]), args[3], short.Parse(args[4]), short.Parse(args[5]));
            return 0;
        }
    }
}
