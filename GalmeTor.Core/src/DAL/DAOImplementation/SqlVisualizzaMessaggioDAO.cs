/*
 * Keeps, in a SQL Server database through SqlClient, the rows that mark a message as already seen
 * by a user. DareMessaggio returns true while no such row exists for the user, message, app, year
 * and, when set, company. DisabilitaMessaggio inserts the row, which makes DareMessaggio return
 * false from then on. The connection is built once from the install path in
 * VisualizzaMessaggio.dg, then opened and closed within each call.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using GalmeTor.Core.DAL.DAOInterface;
using GalmeTor.Core.ObjectModel;
using System.Data;
using GalmeTor.Core.DAL.DBConnectionProviderFactory;
namespace GalmeTor.Core.DAL.DAOImplementation
{
    class SqlVisualizzaMessaggioDAO : IVisualizzaMessaggio
    {

        private SqlConnection connCom;
        protected SqlConnection ConnCom
        {
            get
            {
                if (this.connCom == null)
                {
                    Dictionary<String, Object> param = new Dictionary<String, Object>();
                    param.Add(DbComConnectionProvider.Parameter.PathGB.ToString(), VisualizzaMessaggio.dg.PathGb);
                    // The cast throws InvalidCastException if the provider returns a connection
                    // that is not a SqlConnection.
                    connCom = (SqlConnection)DBConnectionProvider.INSTANCE.getConnection(DBConnectionProvider.DataBaseConnectionType.DBCOM, param);
                }

                return this.connCom;
            }
        }

        /// <summary>
        /// SqlClient binds parameters by name, so the order in which they are added does not need
        /// to match the INSERT placeholders.
        /// </summary>
        private SqlCommand ParametrizzaDati(SqlCommand cmdSelect, VisMessaggio visMess)
        {
            try
            {

                cmdSelect.Parameters.AddWithValue("@IdMessaggio", visMess.IdMess);
                cmdSelect.Parameters.AddWithValue("@Username", visMess.Username);

                SqlParameter param = new SqlParameter();
                param.ParameterName = "@DataTest";
                param.DbType = DbType.DateTime;
                // The current local time is sent as text (short date plus long time), with the
                // parameter typed as DateTime.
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
            // Open is outside the try, so if it fails neither the flag assignment nor Close runs.
            ConnCom.Open();
            try
            {

                String query = "Insert into VisualizzaMessaggi (IdMessaggio,Username,Data,IdDoc,CodDitta,idApp,Anno)Values(@IdMessaggio,@Username,@DataTest,@IdDoc,@CodDitta,@idApp,@Anno)";
                SqlCommand cmdSelect = new SqlCommand(query, ConnCom);
                cmdSelect = ParametrizzaDati(cmdSelect, visMess);
                cmdSelect.ExecuteNonQuery();
                // The flag is true only after the insert completes. Any failure sets it to false
                // and rethrows the exception.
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

                // An empty Ditta omits the company condition. A null Ditta still adds it, bound to
                // "".
                if (datiglob.Ditta != "")
                    query += " and codDitta=@CodDitta";


                SqlCommand cmd = new SqlCommand(query, ConnCom);
                cmd.Parameters.AddWithValue("@Username", datiglob.Utente ?? "");
                cmd.Parameters.AddWithValue("@IdMessaggio", idmess);
                cmd.Parameters.AddWithValue("@idApp", datiglob.Idapp);
                cmd.Parameters.AddWithValue("@Anno", datiglob.Anno);
                if (datiglob.Ditta != "")
                    cmd.Parameters.AddWithValue("@CodDitta", datiglob.Ditta ?? "");
                SqlDataReader rdr = cmd.ExecuteReader();
                // Any row found means the message was already recorded, so it is not shown again
                // (false). With no row, the result stays true.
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
