// Stand-in for the System.Data.OleDb types that 002_proGemMDBSync calls (the Jet OLE DB provider
// is not to be had here, and Mono's own OleDb throws). It is compiled into the program, where it
// takes the place of the framework's types of the same name (warning CS0436), and hands each
// command on to SQLite through Mono's Mono.Data.Sqlite, on the file that the connection string's
// "data source" names (C:\ paths reach $CDRIVE_ROOT through the drive C: stand-in, stubs/cdrive).
// The schema of that file is secs_alarm.sql beside this file.
using System.Collections.Generic;
using System.Data.Common;
using Mono.Data.Sqlite;

namespace System.Data.OleDb
{
    public class OleDbConnection
    {
        readonly string dataSource;
        internal SqliteConnection Sqlite;

        public OleDbConnection(string connectionString)
        {
            var builder = new DbConnectionStringBuilder { ConnectionString = connectionString };
            dataSource = (string)builder["data source"];
        }

        /// <summary>Like Jet, a missing database file fails here rather than being created.</summary>
        public void Open()
        {
            var builder = new SqliteConnectionStringBuilder { DataSource = dataSource, FailIfMissing = true };
            Sqlite = new SqliteConnection(builder.ConnectionString);
            Sqlite.Open();
        }

        public void Close()
        {
            if (Sqlite != null)
                Sqlite.Close();
            Sqlite = null;
        }
    }

    public class OleDbCommand
    {
        readonly string commandText;
        readonly OleDbConnection connection;

        public OleDbCommand()
        {
            Parameters = new OleDbParameterCollection();
        }

        public OleDbCommand(string cmdText, OleDbConnection connection) : this()
        {
            commandText = cmdText;
            this.connection = connection;
        }

        public OleDbParameterCollection Parameters { get; private set; }

        public int ExecuteNonQuery()
        {
            using (var cmd = new SqliteCommand(commandText, connection.Sqlite))
            {
                // OLE DB binds '?' by position and ignores the names: pass the values unnamed, in order.
                foreach (object value in Parameters.Values)
                    cmd.Parameters.Add(new SqliteParameter { Value = value });
                return cmd.ExecuteNonQuery();
            }
        }
    }

    public class OleDbParameterCollection
    {
        internal readonly List<object> Values = new List<object>();

        public void AddWithValue(string parameterName, object value)
        {
            Values.Add(value);
        }
    }
}
