/*
 * Single shared entry point that keeps one connection provider per DataBaseConnectionType and
 * forwards each connection request to the provider for the requested type.
 */
using System;
using System.Collections.Generic;
using System.Data.Common;

using GalmeTor.Core.DAL.DBConnectionProviderFactory;

namespace GalmeTor.Core.DAL
{
    class DBConnectionProvider
    {
        public enum DataBaseConnectionType
        {
            DBFIX,
            DBCOM
        }

        /// <summary>
        /// Created once when the type initializes. The private constructor prevents any other
        /// instance.
        /// </summary>
        public static DBConnectionProvider INSTANCE = new DBConnectionProvider();
        private IDictionary<DataBaseConnectionType, IDBConnectionProvider> map = new Dictionary<DataBaseConnectionType, IDBConnectionProvider>();

        private DBConnectionProvider() 
        {
            map.Add(DataBaseConnectionType.DBFIX, new DbFixConnectionProvider());
            map.Add(DataBaseConnectionType.DBCOM, new DbComConnectionProvider());
        }

        public DbConnection getConnection(DataBaseConnectionType type, Dictionary<string, object> paramMap) 
        {
            try
            {
                // paramMap is passed through unchanged, so the keys it needs depend on the chosen
                // provider. A type value with no entry in map throws KeyNotFoundException.
                return map[type].getConnection(paramMap);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }
    }
}
