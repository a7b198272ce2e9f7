using System;
using System.Data;
using MySql.Data.MySqlClient;

namespace BravoNor
{
    class DBClassCloud
    {
        MySqlConnection cn = new MySqlConnection("server=db.example;database=box_cloud_db;password=<DB_PASSWORD>;username=box_cloud_user");
        MySqlCommand cmd = new MySqlCommand();
        string sql;
        MySqlDataAdapter da;

        public void RunInsertDeleteUpdateQry(string sql)
        {
            // Opening an already open connection throws, so that error is swallowed and the command
            // runs on the open connection; any other Open failure goes to the caller.
            try { cn.Open(); } catch (InvalidOperationException) { }
            cmd.Connection = cn;
            cmd.CommandText = sql;
            try { cmd.ExecuteNonQuery(); }
            finally { try { cn.Close(); } catch { } }
        }

        public DataTable GetRecords(string sql)
        {
            DataTable data = new DataTable();
            // Fill opens the connection itself when closed and restores its prior state
            // afterwards.
            da = new MySqlDataAdapter(sql, cn);
            da.Fill(data);
            return data;
        }
    }
}
