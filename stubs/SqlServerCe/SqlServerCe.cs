// Stand-in for SQL Server Compact (System.Data.SqlServerCe), whose engine is Windows DLLs.
// It holds only what IxraVik's DB.vb calls and hands the work on to SQLite through
// Mono.Data.Sqlite. The connection string's Data Source names the database file, with
// |DataDirectory| taken from AppDomain's "DataDirectory" and backslashes as folder separators.
// Like SQL Server Compact, Open refuses a database file that is missing; an Open that fails throws.
// As there, the connection string can be set, and Open called, only while the connection is closed.
namespace System.Data.SqlServerCe
{
    using System.Collections.Generic;
    using System.Data.Common;
    using Mono.Data.Sqlite;

    public sealed class SqlCeConnection : IDisposable
    {
        internal readonly SqliteConnection Sqlite = new SqliteConnection();

        private string connectionString;

        public string ConnectionString
        {
            get { return connectionString; }
            set
            {
                RefuseUnlessClosed();
                connectionString = value;
            }
        }

        public ConnectionState State
        {
            get { return Sqlite.State; }
        }

        public void Open()
        {
            RefuseUnlessClosed();
            var settings = new DbConnectionStringBuilder { ConnectionString = ConnectionString };
            string file = Convert.ToString(settings["Data Source"])
                .Replace("|DataDirectory|", Convert.ToString(AppDomain.CurrentDomain.GetData("DataDirectory")) + "\\")
                .Replace('\\', '/');
            Sqlite.ConnectionString = new SqliteConnectionStringBuilder { DataSource = file, FailIfMissing = true }.ConnectionString;
            Sqlite.Open();
        }

        private void RefuseUnlessClosed()
        {
            if (State != ConnectionState.Closed)
            {
                throw new InvalidOperationException("The connection is " + State.ToString().ToLowerInvariant() + ".");
            }
        }

        public void Close()
        {
            Sqlite.Close();
        }

        public void Dispose()
        {
            Sqlite.Dispose();
        }
    }

    public sealed class SqlCeParameter
    {
        public string ParameterName { get; set; }

        public SqlDbType SqlDbType { get; set; }

        public object Value { get; set; }
    }

    public sealed class SqlCeParameterCollection : List<SqlCeParameter>
    {
        public SqlCeParameter this[string parameterName]
        {
            get { return Find(p => p.ParameterName == parameterName); }
        }

        public SqlCeParameter Add(string parameterName, SqlDbType type)
        {
            var parameter = new SqlCeParameter { ParameterName = parameterName, SqlDbType = type };
            Add(parameter);
            return parameter;
        }
    }

    public sealed class SqlCeCommand : IDisposable
    {
        public SqlCeConnection Connection { get; set; }

        public CommandType CommandType { get; set; }

        public string CommandText { get; set; }

        public SqlCeParameterCollection Parameters { get; } = new SqlCeParameterCollection();

        public int ExecuteNonQuery()
        {
            using (SqliteCommand command = Connection.Sqlite.CreateCommand())
            {
                command.CommandText = CommandText;
                foreach (SqlCeParameter parameter in Parameters)
                {
                    command.Parameters.AddWithValue(parameter.ParameterName, parameter.Value ?? DBNull.Value);
                }
                return command.ExecuteNonQuery();
            }
        }

        public void Dispose()
        {
        }
    }
}
