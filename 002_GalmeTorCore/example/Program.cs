using System;
using GalmeTor.Core;

namespace GalmeTor.Core.Example
{
    /// <summary>
    /// Example of GalmeTor.Core: shows the start-up message for the GB folder, company, message id,
    /// user, application and year given on the command line.
    /// </summary>
    static class Program
    {
        [STAThread]
        static int Main(string[] args)
        {
            if (args.Length != 6)
            {
                Console.Error.WriteLine("GalmeTor.Core.Example <pathGB\\> <ditta> <idMess> <utente> <idApp> <anno>");
                return 2;
            }
            VisualizzaMessaggio.ApriGestioneMessaggio(args[0], args[1], int.Parse(args[2]), args[3], short.Parse(args[4]), short.Parse(args[5]));
            return 0;
        }
    }
}
