/*
 * Picks the data-access objects for messages from the "ProviderType" application setting and keeps
 * each one in a static field, so later calls return the same cached instance. Any provider value
 * other than the two handled names ends in an exception.
 */
using GalmeTor.Core.DAL.DAOImplementation;
using GalmeTor.Core.DAL.DAOInterface;
using GalmeTor.Core.Properties;
using System;

namespace GalmeTor.Core.DAL
{
    class DataBaseFactory
    {
        /// <summary>
        /// Created on the first call to GetIstanceMessaggi, then reused for the life of the
        /// process.
        /// </summary>
        private static IMessaggio currentProvider_Messaggi;
        private static IVisualizzaMessaggio currentProvider_VisualizzaMessaggi;
        
        public static IMessaggio GetIstanceMessaggi()
        {
            switch (Settings.Default["ProviderType"].ToString())
            {
                case "System.Data.OleDb":
                // Both provider names fall through to the same branch and share one cached
                // AccessMessaggioDAO.
                case "System.Data.SqlClient":

                    if (currentProvider_Messaggi == null)
                    {
                        currentProvider_Messaggi = new AccessMessaggioDAO();
                    }
                    return currentProvider_Messaggi;
            }

            throw new Exception("Provider non supportato!");

        }

        public static IVisualizzaMessaggio GetIstanceVisualizzaMessaggi()
        {
            // Unlike GetIstanceMessaggi, this chooses an OleDb (Access) or SqlClient
            // implementation. Once the field is set, it is returned from either branch.
            switch (Settings.Default["ProviderType"].ToString())
            {
                case "System.Data.OleDb":
                    if (currentProvider_VisualizzaMessaggi == null)
                    {
                        currentProvider_VisualizzaMessaggi = new AccessVisualizzaMessaggioDAO();
                    }
                    return currentProvider_VisualizzaMessaggi;

                case "System.Data.SqlClient":
                    if (currentProvider_VisualizzaMessaggi == null)
                    {
                        currentProvider_VisualizzaMessaggi = new SqlVisualizzaMessaggioDAO();
                    }
                    return currentProvider_VisualizzaMessaggi;

            }

            throw new Exception("Provider non supportato!");
        }


    }
}
