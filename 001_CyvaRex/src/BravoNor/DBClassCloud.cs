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
            // Opening an already open connection throws, so the error is swallowed and the command
            // runs on whichever connection state exists.
            try { cn.Open(); } catch { }
            cmd.Connection = cn;
            cmd.CommandText = sql;
            cmd.ExecuteNonQuery();
            try { cn.Close(); } catch { }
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
