/*
 * Business layer for messages. It loads a message by id, disables a message's display, and asks
 * whether a message is to be shown. Each operation is delegated to one of two data providers. Each
 * provider is obtained from DataBaseFactory the first time it is needed and is then cached in its
 * field. Exceptions from the providers are rethrown to the caller.
 */
using System;
using GalmeTor.Core.ObjectModel;
using GalmeTor.Core.DAL.DAOInterface;
using System.Windows.Forms;
using GalmeTor.Core.DAL;
using System.Data.Common;
using System.Drawing.Imaging;


namespace GalmeTor.Core.Business
{
    class MessaggioManager
    {
        IMessaggio _dataProviderMessaggio;
        /// <summary>
        /// The first read creates the provider from DataBaseFactory and later reads reuse it. A
        /// setter value replaces the provider, and assigning null makes the next read create a new
        /// one.
        /// </summary>
        internal IMessaggio DataProviderMessaggio
        {
            get
            {
                if (_dataProviderMessaggio == null)
                {
                    _dataProviderMessaggio = DataBaseFactory.GetIstanceMessaggi();                    
                }
                return _dataProviderMessaggio;
            }
            set
            {
                _dataProviderMessaggio = value;
            }
        }
        IVisualizzaMessaggio _dataProviderVisualizzaMessaggio;
        /// <summary>
        /// Same lazy pattern as DataProviderMessaggio, but for the display provider used by
        /// disabilitaMessaggio and DareMessaggio.
        /// </summary>
        internal IVisualizzaMessaggio DataProviderVisualizzaMessaggio
        {
            get
            {
                if (_dataProviderVisualizzaMessaggio == null)
                {
                    _dataProviderVisualizzaMessaggio = DataBaseFactory.GetIstanceVisualizzaMessaggi();

                }
                return _dataProviderVisualizzaMessaggio;
            }
            set
            {
                _dataProviderVisualizzaMessaggio = value;
            }
        }
        /// <summary>
        /// Carica un messaggio.
        /// </summary>
        /// <param name="Id">id messaggio</param>
        /// <returns>messaggio</returns>
        public Messaggio CaricaMessaggio(long Id)
        {

            Messaggio messaggio;
            try
            {
                messaggio = DataProviderMessaggio.CaricaMessaggio(Id);                
                return messaggio;
            }
            catch (Exception ex)
            {
                throw ex;
            }


        }
        /// <summary>
        /// messaggioDisabilitato goes to the provider by reference, so on return it holds whatever
        /// the provider left in it.
        /// </summary>
        public void disabilitaMessaggio(VisMessaggio visMess, ref bool messaggioDisabilitato)
        {
            try
            {
                DataProviderVisualizzaMessaggio.DisabilitaMessaggio(visMess, ref messaggioDisabilitato);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }
        /// <summary>
        /// Packs pathGB, ditta, UtenteUsername, idApp and anno into a new DatiGlobali and returns
        /// the provider's answer for idMess unchanged.
        /// </summary>
        public bool DareMessaggio(string pathGB, string ditta, int idMess, string UtenteUsername, short idApp, short anno)
        {
            bool mess = false;
            DatiGlobali datiGlob = new DatiGlobali();
            try
            {
                datiGlob.PathGb = pathGB;
                datiGlob.Ditta = ditta;
                datiGlob.Utente = UtenteUsername;
                datiGlob.Idapp = idApp;
                datiGlob.Anno = anno;
                mess = DataProviderVisualizzaMessaggio.DareMessaggio(datiGlob, idMess);
            }
            catch (Exception ex)
            {
                throw ex;
            }

            return mess;
        }
    }
}
