// Stand-in for System.Data.SqlServerCe (SqlCeConnection, SqlCeCommand, SqlCeDataReader): only the members SetupHelper
// calls. There is no SQL Server Compact engine on this platform, so an old .sdf database can't be opened or read:
// Open and every Execute call throw NotSupportedException saying so.
using System;
using System.Data;
using System.Data.Common;

namespace System.Data.SqlServerCe
{
    public class SqlCeConnection : IDisposable
    {
        private readonly string _connectionString;

        public SqlCeConnection(string connectionString)
        {
            _connectionString = connectionString;
        }

        public void Open()
        {
            throw NotReadable(_connectionString);
        }

        public void Close()
        {
        }

        public void Dispose()
        {
        }

        internal static NotSupportedException NotReadable(string connectionString)
        {
            return new NotSupportedException(string.Format(
                "The old SQL Server Compact (.sdf) database format can't be read here: no SQL Server Compact engine is available on this platform ({0}).",
                connectionString));
        }
    }

    public class SqlCeCommand
    {
        public SqlCeCommand(string commandText, SqlCeConnection connection)
        {
            CommandText = commandText;
            Connection = connection;
        }

        public string CommandText { get; set; }

        public SqlCeConnection Connection { get; }

        public int ExecuteNonQuery()
        {
            throw SqlCeConnection.NotReadable(CommandText);
        }

        public SqlCeDataReader ExecuteReader(CommandBehavior behavior)
        {
            throw SqlCeConnection.NotReadable(CommandText);
        }
    }

    /// <summary>
    /// Never made: without an engine no query returns rows.
    /// </summary>
    public abstract class SqlCeDataReader : DbDataReader
    {
    }
}
