/*
 * Starts a Python stub from the repository's stubs folder on a free local port and kills it on
 * Dispose. The constructor returns only after the stub prints its first line of output.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;

namespace GalmeTor.Core.Tests
{
    /// <summary>A stand-in server of stubs/, started for a test and stopped after it.</summary>
    internal sealed class StandIn : IDisposable
    {
        /// <summary>
        /// Found once per process by walking up from the test binaries to the first folder that
        /// contains stubs.
        /// </summary>
        public static readonly string Repo = TrovaRepo();
        /// <summary>
        /// The port is chosen before the process starts and is passed to it as --port.
        /// </summary>
        public readonly int Port = PortaLibera();
        private readonly Process processo;

        /// <summary>Starts stubs/SCRIPT with --port and the arguments, and waits until it listens.</summary>
        public StandIn(string script, string argomenti)
        {
            // Standard output is redirected so the constructor can wait for the stub's first line.
            processo = Process.Start(new ProcessStartInfo("python3", $"{Repo}/stubs/{script} --port {Port} {argomenti}") { UseShellExecute = false, RedirectStandardOutput = true });
            // Reading one line blocks until the stub writes it, which marks that the stub is
            // listening.
            processo.StandardOutput.ReadLine();
        }

        private static string TrovaRepo()
        {
            string cartella = AppDomain.CurrentDomain.BaseDirectory;
            while (!Directory.Exists(Path.Combine(cartella, "stubs"))) cartella = Path.GetDirectoryName(cartella.TrimEnd('/'));
            return cartella;
        }

        public static int PortaLibera()
        {
            // Port 0 lets the system pick a free port. The listener is stopped at once so the stub
            // can bind that port.
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            return port;
        }

        public void Dispose()
        {
            // The process is killed, and the test waits for it to exit before Dispose returns.
            processo.Kill();
            processo.WaitForExit();
            processo.Dispose();
        }
    }
}
