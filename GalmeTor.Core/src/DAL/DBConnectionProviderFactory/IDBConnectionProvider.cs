/*
 * Contract for building a DbConnection from named parameters.
 */
using System.Collections.Generic;
using System.Data.Common;

namespace GalmeTor.Core.DAL.DBConnectionProviderFactory
{
    interface IDBConnectionProvider
    {
        DbConnection getConnection(Dictionary<string, object> paramMap);
    }
}
