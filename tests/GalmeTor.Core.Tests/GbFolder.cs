/*
 * Builds a throwaway GB folder under the temp directory. It runs the shipped schema scripts into
 * SQLite files named like the Access databases under App, then adds symbolic links for the
 * upper-case names GB_COM.MDB and APP. Conta and Esegui each open a fresh connection to App/<db>
 * and bind named parameters, so the tests can seed rows and check results. Dispose removes the
 * whole folder.
 */
using System;
using System.Diagnostics;
using System.IO;
using Mono.Data.Sqlite;

namespace GalmeTor.Core.Tests
{
    /// <summary>
    /// A GB folder with the databases made from the schema that ships with GalmeTor.Core (SQLite
    /// files for the OleDb stand-in), and the upper-case names the code also uses, as links.
    /// </summary>
    public sealed class GbFolder : IDisposable
    {
        /// <summary>
        /// The trailing slash lets callers append "App/..." or other file names directly.
        /// </summary>
        public readonly string PathGb = Path.Combine(Path.GetTempPath(), "gb-" + Guid.NewGuid().ToString("N")) + "/";

        public GbFolder()
        {
            Directory.CreateDirectory(PathGb + "App");
            // Opening a SqliteConnection on a path that does not exist creates the file, so each
            // schema script builds its database from scratch.
            Esegui("GB_Fix.Mdb", File.ReadAllText(Schema("GB_Fix.sql")));
            Esegui("GB_Com.Mdb", File.ReadAllText(Schema("GB_Com.sql")));
            // The link target is relative, so App/GB_COM.MDB points to GB_Com.Mdb in the same App
            // folder.
            Process.Start("ln", "-s GB_Com.Mdb " + PathGb + "App/GB_COM.MDB").WaitForExit();
            // The relative link APP -> App lets paths written with the upper-case folder name
            // reach the same files.
            Process.Start("ln", "-s App " + PathGb + "APP").WaitForExit();
        }

        /// <summary>
        /// The schema scripts are read from a Schema folder next to the test binaries.
        /// </summary>
        private static string Schema(string file) => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Schema", file);

        public long Conta(string db, string query, params (string, object)[] parametri)
        {
            using (var conn = new SqliteConnection("Data Source=" + PathGb + "App/" + db))
            {
                conn.Open();
                var cmd = new SqliteCommand(query, conn);
                foreach (var (nome, valore) in parametri) cmd.Parameters.AddWithValue(nome, valore);
                // Convert.ToInt64 turns the scalar result into a long for the callers'
                // comparisons.
                return Convert.ToInt64(cmd.ExecuteScalar());
            }
        }

        public void Esegui(string db, string sql, params (string, object)[] parametri)
        {
            using (var conn = new SqliteConnection("Data Source=" + PathGb + "App/" + db))
            {
                conn.Open();
                var cmd = new SqliteCommand(sql, conn);
                foreach (var (nome, valore) in parametri) cmd.Parameters.AddWithValue(nome, valore);
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Deletes the folder recursively, taking the databases, links and any files a test added.
        /// </summary>
        public void Dispose() => Directory.Delete(PathGb, true);
    }
}
