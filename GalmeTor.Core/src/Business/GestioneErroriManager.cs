/*
 * Records an error report as a row in SegnalazioniErrori through the remote service's non-query
 * call, and returns true only when that call completes without an exception.
 */
using System;

using GalmeTor.Core.WebServiceHelper;

namespace GalmeTor.Core.Business
{
    class GestioneErroriManager
    {
        private const string PSW_GBSQL = "YOUR_SERVICE_PASSWORD";

        public bool SegnalaErrore(string errore, string messaggio, string codiceCliente)
        {
            bool blnInserito = false;
            // Single quotes are doubled so each value stays inside its SQL literal, so O'K becomes
            // 'O''K'. A null codiceCliente becomes empty, but a null errore or messaggio throws
            // here, before the try, instead of returning false.
            string query = string.Format("Insert Into SegnalazioniErrori (CodCli,Errore,Note) VALUES ('{0}','{1}','{2}')", (codiceCliente ?? string.Empty).Replace("'", "''"), errore.Replace("'", "''"), messaggio.Replace("'", "''"));
            try
            {
                it.galmetor.www.Service1SoapClient gbSql = WebServiceGb.CreateWebServiceInstance();
                // The affected-row count is ignored. A failure in creating the client or in the
                // call itself returns false.
                gbSql.GB_Execute_NoQuery(query, PSW_GBSQL);
                blnInserito = true;
            }
            catch (Exception )
            {
                blnInserito = false;
            }
            return blnInserito;
        }
    }
}
