/*
 * Records in an Access database, through OLE DB, which messages a user has already been shown, and
 * checks that record. DareMessaggio looks for a matching row in VisualizzaMessaggi and reports
 * whether the message should still appear. DisabilitaMessaggio inserts such a row. Both use one
 * connection that is built lazily and opened and closed within each call. VisualizzaMessaggio.dg
 * must hold the install path before the first call, because the connection is built from it.
 */
using System;
using System.Collections.Generic;
using System.Data.OleDb;
using GalmeTor.Core.DAL.DAOInterface;
using GalmeTor.Core.ObjectModel;
using GalmeTor.Core.DAL.DBConnectionProviderFactory;
using System.Data;

namespace GalmeTor.Core.DAL.DAOImplementation
{
    class AccessVisualizzaMessaggioDAO : IVisualizzaMessaggio
    {

        private OleDbConnection connCom;
        protected OleDbConnection ConnCom
        {
            get
            {
                // The connection is built only on first access. Later calls reuse the same object,
                // and each method opens and closes it itself.
                if (this.connCom == null)
                {

                    Dictionary<String, Object> param = new Dictionary<String, Object>();
                    param.Add(DbComConnectionProvider.Parameter.PathGB.ToString(),VisualizzaMessaggio.dg.PathGb);
                    connCom = (OleDbConnection)DBConnectionProvider.INSTANCE.getConnection(DBConnectionProvider.DataBaseConnectionType.DBCOM, param);
                }

                return this.connCom;
            }
        }

        /// <summary>
        /// OLE DB binds these parameters by position, not by name, so they are added in the exact
        /// column order of the INSERT in DisabilitaMessaggio. Reordering either side would swap the
        /// values.
        /// </summary>
        private OleDbCommand ParametrizzaDati(OleDbCommand cmdSelect, VisMessaggio visMess)
        {
            try
            {

                cmdSelect.Parameters.AddWithValue("@IdMessaggio", visMess.IdMess);
                cmdSelect.Parameters.AddWithValue("@Username", visMess.Username);

                OleDbParameter param = new OleDbParameter();
                param.ParameterName = "@DataTest";
                param.DbType = DbType.DateTime;
                // The timestamp is the current local time as text (short date, a space, then long
                // time), passed with a DateTime type.
                param.Value = DateTime.Now.ToShortDateString() + " " + DateTime.Now.ToLongTimeString();
                cmdSelect.Parameters.Add(param);

                cmdSelect.Parameters.AddWithValue("@IdDoc", visMess.Iddoc);
                cmdSelect.Parameters.AddWithValue("@CodDitta", visMess.CodDitta);
                cmdSelect.Parameters.AddWithValue("@idApp", visMess.Idapp);
                cmdSelect.Parameters.AddWithValue("@Anno", visMess.Anno);

            }
            catch (Exception err)
            {
                throw err;
            }

            return cmdSelect;
        }



        public void DisabilitaMessaggio(VisMessaggio visMess, ref Boolean messaggioDisabilitato)
        {
            // Open comes before the try, so a failed open throws without setting the flag and
            // without running Close.
            ConnCom.Open();
            try
            {

                String query = "Insert into VisualizzaMessaggi (IdMessaggio,Username,Data,IdDoc,CodDitta,idApp,Anno)Values(@IdMessaggio,@Username,@DataTest,@IdDoc,@CodDitta,@idApp,@Anno)";
                OleDbCommand cmdSelect = new OleDbCommand(query, ConnCom);
                cmdSelect = ParametrizzaDati(cmdSelect, visMess);
                cmdSelect.ExecuteNonQuery();
                // The ref flag becomes true only after the insert succeeds. On any exception it is
                // set to false and the exception is rethrown.
                messaggioDisabilitato = true;

            }
            catch (Exception err)
            {
                messaggioDisabilitato = false;
                throw err;
            }
            finally
            {
                ConnCom.Close();
            }
        }

        public Boolean DareMessaggio(DatiGlobali datiglob, Int32 idmess)
        {


            ConnCom.Open();
            Boolean farevedere = true;
            try
            {

                String query = "select * from VisualizzaMessaggi where username=@Username and IdMessaggio=@IdMessaggio and idapp=@idApp and anno=@Anno";

                // An empty Ditta drops the company filter. A null Ditta is not equal to "", so the
                // filter is added and bound to an empty string.
                if (datiglob.Ditta != "")
                    query += " and codDitta=@CodDitta";


                OleDbCommand cmd = new OleDbCommand(query, ConnCom);
                cmd.Parameters.AddWithValue("@Username", datiglob.Utente ?? "");
                cmd.Parameters.AddWithValue("@IdMessaggio", idmess);
                cmd.Parameters.AddWithValue("@idApp", datiglob.Idapp);
                cmd.Parameters.AddWithValue("@Anno", datiglob.Anno);
                if (datiglob.Ditta != "")
                    cmd.Parameters.AddWithValue("@CodDitta", datiglob.Ditta ?? "");
                OleDbDataReader rdr = cmd.ExecuteReader();
                // One matching row is enough to return false (do not show). When no row matches,
                // the default of true is kept.
                if (rdr.Read())
                    farevedere = false;
            }
            catch (Exception err)
            {
                throw err;
            }
            finally
            {
                ConnCom.Close();
            }
            return farevedere;
        }



    }
}
