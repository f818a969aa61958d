/*
 * Builds an unopened DbConnection for the DBCOM database. It takes the DbCom_ConnString setting,
 * replaces {PathGB} with the caller's path, and creates the connection through the provider
 * factory named by the ProviderType setting.
 */
using System;
using System.Collections.Generic;

using GalmeTor.Core.DAL.DBConnectionProviderFactory;
using GalmeTor.Core.DAL;
using System.Data.Common;

namespace GalmeTor.Core.DAL.DBConnectionProviderFactory
{
    class DbComConnectionProvider : IDBConnectionProvider
    {
        public enum Parameter
        {
            PathGB,
        }
        
        #region IDBConnectionProvider Members

        public System.Data.Common.DbConnection getConnection(Dictionary<string, object> paramMap)
        {
            try
            {
                string connectionString = Properties.Settings.Default["DbCom_ConnString"].ToString();

                // The key looked up is the enum name, "PathGB". A missing key throws
                // KeyNotFoundException. Every {PathGB} in the template is replaced, so for a value
                // of C:\GB each occurrence becomes C:\GB.
                connectionString = connectionString.Replace("{PathGB}", paramMap[Parameter.PathGB.ToString()].ToString());

                // GetFactory throws if the ProviderType name is not a registered provider.
                DbProviderFactory factory = DbProviderFactories.GetFactory(Properties.Settings.Default["ProviderType"].ToString());

                DbConnection connection = factory.CreateConnection();

                connection.ConnectionString = connectionString;

                // The connection is returned closed, so the caller must open and dispose it.
                return connection;
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        #endregion
    }
}
