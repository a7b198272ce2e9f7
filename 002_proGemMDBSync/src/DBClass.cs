/*
 * Runs SQL text against one MySQL connection held per instance. RunInsertDeleteUpdateQry opens the
 * connection, executes the statement and closes it again. GetRecords fills a new DataTable through
 * an adapter, which opens and closes the connection itself.
 */
using System;




using System.Data.OleDb;
using System.Data;

using MySql.Data.MySqlClient;

using System.Windows.Forms;

namespace proGemMDBSync
{
    class DBClass
    {
        MySqlConnection cn = new MySqlConnection("server=localhost;database=infinite;password=YOUR_PASSWORD;username=root");

        MySqlCommand cmd = new MySqlCommand();

        MySqlDataAdapter da;



        public void RunInsertDeleteUpdateQry(string sql)

        {
            // Any exception from Open is discarded, so the command still runs with the connection
            // in whatever state it is in.
            try { cn.Open(); }
            catch { }
            cmd.Connection = cn;

            cmd.CommandText = sql;

            try
            {
                cmd.ExecuteNonQuery();
            }
            finally
            {
                try
                {
                    cn.Close();
                }
                catch
                {

                }
            }

        }

        public DataTable GetRecords(string sql)
        {

            DataTable dt = new DataTable();

            da = new MySqlDataAdapter(sql, cn);

            da.Fill(dt);

            return dt;

        }

    }

}
