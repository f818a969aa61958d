using System.Collections.Generic;
using System.Data.Common;


using GalmeTor.Core.Properties;
namespace GalmeTor.Core.DAL.DBConnectionProviderFactory
{
    /// <summary>
    /// Implementazione del <code>IDBConnectionProvider</code> per il database ACCESS
    /// di installazione.
    /// Provvede a ritornare una connessione come oggetto <code> OleDbConnection </code>
    /// al database di installazione.
    /// </summary>
    class DbFixConnectionProvider : IDBConnectionProvider
    {
        private const string OLEDB_NAMESPACE = "System.Data.OleDb";

        /// <summary>
        /// The key PathGB must be present in paramMap, or the dictionary lookup throws.
        /// </summary>
        public enum Parameter
        {
            PathGB
        }

        /// <summary>
        /// Ritorna una connessione come oggetto <code> OleDbConnection </code>
        /// al database di installazione.
        /// </summary>
        /// <returns>Una connessione come oggetto <code> OleDbConnection </code>
        /// al database di installazione</returns>
        public DbConnection getConnection(Dictionary<string, object> paramMap)
        {
            string connectionString = Properties.Settings.Default["DbFix_ConnString"].ToString();
            // A "{PathGB}" placeholder in the setting is replaced with the given path. A string
            // that already holds the full path passes through unchanged.
            connectionString = connectionString.Replace("{PathGB}", paramMap[DbFixConnectionProvider.Parameter.PathGB.ToString()].ToString());


            // Always returns an unopened OLE DB connection. The caller opens and closes it.
            DbProviderFactory dbFactory = DbProviderFactories.GetFactory(OLEDB_NAMESPACE);
            DbConnection dbConnection = dbFactory.CreateConnection();
            dbConnection.ConnectionString = connectionString;
            return dbConnection;
        }

    }
}
