/*
 * Probes an Access database over OLE DB to check whether a named table exists.
 */
using System;
using System.Data.OleDb;
using System.Data.SqlClient;

namespace GalmeTor.Core.Utils
{
    class Funzioni
    {

        /// <summary>
        /// Se ok Il metodo restituisce True se la tabella è presente
        /// in ogni caso non viene scritto il messaggio di errore
        /// </summary>
        public static bool getIsTabInDB(string pathGB, string tabella)
        {
            bool result = false;
            OleDbConnection cnn = new OleDbConnection();
            cnn.ConnectionString = getConnectionString(pathGB);

            try
            {
                cnn.Open();

                // The name is bracket-quoted, with each "]" doubled, so "a]b" becomes "[a]]b]". A
                // null name becomes "[]".
                string Query = "select 1 from [" + (tabella ?? string.Empty).Replace("]", "]]") + "]";
                OleDbCommand scmd = new OleDbCommand(Query, cnn);
                scmd.ExecuteReader();
                result = true;
            }
            catch (Exception)
            {
                // Any failure gives false, including a bad path or a failed open, not only a
                // missing table.
                result = false;
            }
            finally
            {
                cnn.Close();
            }

            return result;

        }

        /// <summary>
        /// Builds an ACE OLE DB connection string. PathGB is inserted unquoted as the Data Source.
        /// </summary>
        private static string getConnectionString(string PathGB)
        {

            return "Provider=Microsoft.ACE.OLEDB.12.0;" +
                "Data Source=" + PathGB + ";" +
                "Jet OLEDB:Database Password=DB_PASSWORD_PLACEHOLDER;";
        }
    }
}
