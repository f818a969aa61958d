// STAND-IN for System.Data.OleDb (Jet/ACE) on Mono, where the framework's OleDb is not implemented.
// Compiled into GalmeTor.Core's own build off Windows (CS0436: these classes win over the
// framework's). The .Mdb named in "Data Source" is a SQLite file; the SQL is handed on to SQLite
// through Mono.Data.Sqlite. Only the members that GalmeTor.Core calls are here.
using System.Collections;
using System.Collections.Generic;
using System.Data.Common;
using System.Linq;
using Mono.Data.Sqlite;

namespace System.Runtime.CompilerServices
{
    [AttributeUsage(AttributeTargets.Method)]
    internal sealed class ModuleInitializerAttribute : Attribute { }
}

namespace System.Data.OleDb
{
    internal static class OleDbRegistration
    {
        // Mono's DbProviderFactories always answers "System.Data.OleDb" with the framework's
        // factory, ahead of any <DbProviderFactories> entry of the program's .config; when the
        // assembly that holds this stand-in is loaded, its row of the provider table is pointed at
        // the stand-in's factory.
        [System.Runtime.CompilerServices.ModuleInitializer]
        internal static void Register()
        {
            DbProviderFactories.GetFactoryClasses();
            var table = (DataTable)typeof(DbProviderFactories).GetField("_providerTable", Reflection.BindingFlags.Static | Reflection.BindingFlags.NonPublic)?.GetValue(null);
            DataRow row = table?.Rows.Find("System.Data.OleDb");
            if (row == null) return;
            DataColumn column = row.Table.Columns["AssemblyQualifiedName"];
            column.ReadOnly = false;
            row[column] = typeof(OleDbFactory).AssemblyQualifiedName;
            column.ReadOnly = true;
        }
    }

    /// <summary>
    /// Only connections, commands and parameters are made here. CreateDataAdapter,
    /// CreateCommandBuilder and CreateConnectionStringBuilder keep DbProviderFactory's defaults and
    /// give null, unlike the framework's OleDbFactory, which returns OleDb objects for them.
    /// </summary>
    public sealed class OleDbFactory : DbProviderFactory
    {
        public static readonly OleDbFactory Instance = new OleDbFactory();
        public override DbConnection CreateConnection() => new OleDbConnection();
        public override DbCommand CreateCommand() => new OleDbCommand();
        public override DbParameter CreateParameter() => new OleDbParameter();
    }

    public sealed class OleDbConnection : DbConnection
    {
        internal readonly SqliteConnection Inner = new SqliteConnection();
        private string connectionString = "";

        public OleDbConnection() { }
        public OleDbConnection(string connectionString) { ConnectionString = connectionString; }

        public override string ConnectionString
        {
            get => connectionString;
            set
            {
                // Every keyword except Data Source, such as Provider and the Jet database
                // password, is dropped here, whereas the framework's OleDbConnection hands the
                // whole string to the named provider.
                connectionString = value ?? "";
                var builder = new DbConnectionStringBuilder { ConnectionString = connectionString };
                string file = builder.ContainsKey("Data Source") ? builder["Data Source"].ToString() : "";
                // Jet fails on a missing database file; SQLite would create an empty one.
                Inner.ConnectionString = "Data Source=" + file.Replace('\\', '/') + ";FailIfMissing=True";
            }
        }
        public override string Database => "";
        public override string DataSource => Inner.DataSource;
        public override string ServerVersion => Inner.ServerVersion;
        public override ConnectionState State => Inner.State;
        public override void ChangeDatabase(string databaseName) => throw new NotSupportedException();
        public override void Open() => Inner.Open();
        public override void Close() => Inner.Close();
        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel) => Inner.BeginTransaction(isolationLevel);
        protected override DbCommand CreateDbCommand() => new OleDbCommand { Connection = this };
    }

    public sealed class OleDbCommand : DbCommand
    {
        private readonly OleDbParameterCollection parameters = new OleDbParameterCollection();

        public OleDbCommand() { }
        public OleDbCommand(string cmdText, OleDbConnection connection) { CommandText = cmdText; Connection = connection; }

        public new OleDbConnection Connection { get; set; }
        public new OleDbParameterCollection Parameters => parameters;
        public override string CommandText { get; set; }
        public override int CommandTimeout { get; set; }
        public override CommandType CommandType { get; set; }
        public override bool DesignTimeVisible { get; set; }
        public override UpdateRowSource UpdatedRowSource { get; set; }
        protected override DbConnection DbConnection { get => Connection; set => Connection = (OleDbConnection)value; }
        protected override DbParameterCollection DbParameterCollection => parameters;
        protected override DbTransaction DbTransaction { get; set; }

        /// <summary>
        /// CommandType, CommandTimeout and the Transaction property are not carried over, so the
        /// framework's check that a command joins the connection's pending transaction does not
        /// happen here. Parameters are also passed on by name, while the framework's OleDb binds
        /// them by position to ? marks and ignores their names.
        /// </summary>
        private SqliteCommand ToSqlite()
        {
            var cmd = new SqliteCommand(CommandText, Connection.Inner);
            foreach (OleDbParameter p in parameters)
                cmd.Parameters.Add(new SqliteParameter(p.ParameterName, p.DbType) { Value = p.Value });
            return cmd;
        }
        public override int ExecuteNonQuery() => ToSqlite().ExecuteNonQuery();
        public override object ExecuteScalar() => ToSqlite().ExecuteScalar();
        public new OleDbDataReader ExecuteReader() => new OleDbDataReader(ToSqlite().ExecuteReader());
        protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior) => ExecuteReader();
        /// <summary>
        /// Cancel and Prepare do nothing in this stub.
        /// </summary>
        public override void Cancel() { }
        public override void Prepare() { }
        protected override DbParameter CreateDbParameter() => new OleDbParameter();
    }

    public sealed class OleDbParameter : DbParameter
    {
        private DbType dbType = DbType.String;
        private bool dbTypeSet;
        private object value;

        public OleDbParameter() { }
        public OleDbParameter(string name, object value) { ParameterName = name; Value = value; }

        public override DbType DbType { get => dbType; set { dbType = value; dbTypeSet = true; } }
        public override object Value
        {
            get => value;
            set
            {
                this.value = value;
                if (!dbTypeSet && value != null && !(value is DBNull))
                    dbType = new SqliteParameter { Value = value }.DbType;
            }
        }
        public override ParameterDirection Direction { get; set; } = ParameterDirection.Input;
        public override bool IsNullable { get; set; }
        public override string ParameterName { get; set; }
        public override int Size { get; set; }
        public override string SourceColumn { get; set; }
        public override bool SourceColumnNullMapping { get; set; }
        public override DataRowVersion SourceVersion { get; set; }
        public override void ResetDbType() { dbTypeSet = false; }
    }

    public sealed class OleDbParameterCollection : DbParameterCollection
    {
        private readonly List<OleDbParameter> list = new List<OleDbParameter>();

        public OleDbParameter AddWithValue(string parameterName, object value)
        {
            var p = new OleDbParameter(parameterName, value);
            list.Add(p);
            return p;
        }
        public OleDbParameter Add(OleDbParameter value) { list.Add(value); return value; }
        public override int Add(object value) { list.Add((OleDbParameter)value); return list.Count - 1; }
        public override void AddRange(Array values) { foreach (var v in values) Add(v); }
        public override void Clear() => list.Clear();
        public override bool Contains(object value) => list.Contains(value as OleDbParameter);
        public override bool Contains(string value) => IndexOf(value) >= 0;
        public override void CopyTo(Array array, int index) => ((ICollection)list).CopyTo(array, index);
        public override int Count => list.Count;
        public override IEnumerator GetEnumerator() => list.GetEnumerator();
        public override int IndexOf(object value) => list.IndexOf(value as OleDbParameter);
        public override int IndexOf(string parameterName) => list.FindIndex(p => p.ParameterName == parameterName);
        public override void Insert(int index, object value) => list.Insert(index, (OleDbParameter)value);
        public override bool IsFixedSize => false;
        public override bool IsReadOnly => false;
        public override bool IsSynchronized => false;
        public override void Remove(object value) => list.Remove(value as OleDbParameter);
        public override void RemoveAt(int index) => list.RemoveAt(index);
        public override void RemoveAt(string parameterName) => list.RemoveAt(IndexOf(parameterName));
        public override object SyncRoot => list;
        protected override DbParameter GetParameter(int index) => list[index];
        protected override DbParameter GetParameter(string parameterName) => list[IndexOf(parameterName)];
        protected override void SetParameter(int index, DbParameter value) => list[index] = (OleDbParameter)value;
        protected override void SetParameter(string parameterName, DbParameter value) => list[IndexOf(parameterName)] = (OleDbParameter)value;
    }

    public sealed class OleDbDataReader : DbDataReader
    {
        private readonly DbDataReader inner;
        internal OleDbDataReader(DbDataReader inner) { this.inner = inner; }

        public override object this[int ordinal] => inner[ordinal];
        // Jet matches column names without regard to case.
        public override object this[string name] => inner[GetOrdinal(name)];
        /// <summary>
        /// A name that matches no column throws InvalidOperationException from First here, where
        /// the framework's OleDbDataReader throws IndexOutOfRangeException.
        /// </summary>
        public override int GetOrdinal(string name) =>
            Enumerable.Range(0, inner.FieldCount).First(i => string.Equals(inner.GetName(i), name, StringComparison.OrdinalIgnoreCase));
        public override int Depth => inner.Depth;
        public override int FieldCount => inner.FieldCount;
        public override bool HasRows => inner.HasRows;
        public override bool IsClosed => inner.IsClosed;
        public override int RecordsAffected => inner.RecordsAffected;
        public override bool GetBoolean(int ordinal) => inner.GetBoolean(ordinal);
        public override byte GetByte(int ordinal) => inner.GetByte(ordinal);
        public override long GetBytes(int ordinal, long dataOffset, byte[] buffer, int bufferOffset, int length) => inner.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length);
        public override char GetChar(int ordinal) => inner.GetChar(ordinal);
        public override long GetChars(int ordinal, long dataOffset, char[] buffer, int bufferOffset, int length) => inner.GetChars(ordinal, dataOffset, buffer, bufferOffset, length);
        /// <summary>
        /// This gives SQLite's type names, not the OLE DB DBTYPE names that the framework's reader
        /// returns.
        /// </summary>
        public override string GetDataTypeName(int ordinal) => inner.GetDataTypeName(ordinal);
        public override DateTime GetDateTime(int ordinal) => inner.GetDateTime(ordinal);
        public override decimal GetDecimal(int ordinal) => inner.GetDecimal(ordinal);
        public override double GetDouble(int ordinal) => inner.GetDouble(ordinal);
        public override IEnumerator GetEnumerator() => inner.GetEnumerator();
        public override Type GetFieldType(int ordinal) => inner.GetFieldType(ordinal);
        public override float GetFloat(int ordinal) => inner.GetFloat(ordinal);
        public override Guid GetGuid(int ordinal) => inner.GetGuid(ordinal);
        public override short GetInt16(int ordinal) => inner.GetInt16(ordinal);
        public override int GetInt32(int ordinal) => inner.GetInt32(ordinal);
        public override long GetInt64(int ordinal) => inner.GetInt64(ordinal);
        public override string GetName(int ordinal) => inner.GetName(ordinal);
        public override string GetString(int ordinal) => inner.GetString(ordinal);
        public override object GetValue(int ordinal) => inner.GetValue(ordinal);
        public override int GetValues(object[] values) => inner.GetValues(values);
        public override bool IsDBNull(int ordinal) => inner.IsDBNull(ordinal);
        public override bool NextResult() => inner.NextResult();
        public override bool Read() => inner.Read();
        public override void Close() => inner.Close();
    }
}
