/*
 * Loads one notice row from the messaggi table of the DBFIX database by its id and maps its
 * columns onto a Messaggio, turning null columns into 0 or empty strings. The connection comes
 * lazily from the shared provider, using the path held in VisualizzaMessaggio.dg, and it is opened
 * and closed around each read.
 */
using System;
using System.Collections.Generic;
using System.Data.OleDb;
using GalmeTor.Core.DAL.DAOInterface;
using GalmeTor.Core.ObjectModel;
using GalmeTor.Core.DAL.DBConnectionProviderFactory;

namespace GalmeTor.Core.DAL.DAOImplementation
{
    class AccessMessaggioDAO : IMessaggio
    {

        #region Metodi
        private OleDbConnection connFix;
        /// <summary>
        /// Built on first access and reused after that. VisualizzaMessaggio.dg must already hold
        /// PathGb by then, because the path is read only once.
        /// </summary>
        protected OleDbConnection ConnFix
        {
            get
            {
                if (this.connFix == null)
                {
                    Dictionary<String, Object> param = new Dictionary<String, Object>();
                    param.Add(DbFixConnectionProvider.Parameter.PathGB.ToString(), VisualizzaMessaggio.dg.PathGb);
                    connFix = (OleDbConnection)DBConnectionProvider.INSTANCE.getConnection(DBConnectionProvider.DataBaseConnectionType.DBFIX, param);
                }

                return this.connFix;
            }
        }
        #endregion


        #region IMessaggioDAO


        /// <summary>
        /// Returns null when no notice has that id.
        /// </summary>
        public Messaggio CaricaMessaggio(Int64 idMess)
        {

            Messaggio mess = null;
            try
            {

                // Open here and Close in finally bracket each call, so calls on the same instance
                // must not overlap.
                ConnFix.Open();
                // The id is a number, so it goes straight into the query text.
                String query = String.Format("Select * from messaggi where IdMess ={0}", idMess);
                OleDbCommand cmdSelect = new OleDbCommand(query, ConnFix);
                OleDbDataReader rdr = cmdSelect.ExecuteReader();
                // Only the first matching row is read. If no row matches, mess stays null.
                if (rdr.Read())
                {
                    mess = new Messaggio();
                    mess.IdMess = idMess;
                    // Anno and Idapp go through Int16, so a stored value above 32767, for example
                    // 40000, throws an OverflowException.
                    mess.Anno = rdr["Anno"] == DBNull.Value ? 0 : Convert.ToInt16(rdr["Anno"]);
                    mess.Titolo = rdr["Titolo"] == DBNull.Value ? "" : (String)rdr["Titolo"];
                    mess.Descrizione = rdr["Descrizione"] == DBNull.Value ? "" : (String)rdr["Descrizione"];
                    mess.Mess = rdr["Messaggio"] == DBNull.Value ? "" : (String)rdr["Messaggio"];
                    mess.Idapp = rdr["Idapp"] == DBNull.Value ? 0 : Convert.ToInt16(rdr["IdApp"]);
                    mess.Evento = rdr["Evento"] == DBNull.Value ? "" : (String)rdr["Evento"];

                }
            }
            catch (Exception err)
            {
                throw err;
            }
            finally 
            {
                // Runs after both success and failure, so the connection is closed even when the
                // read throws.
                ConnFix.Close();
            }
            return mess;
        }



        #endregion
    }
}
