using System;
using MySql.Data.MySqlClient;
using System.Data;

namespace CyvaRex
{
    class DBClass
    {
        //Normal username and password is other than local has to be specified itself and normal other SQL server has to be specified.

        MySqlConnection cn = new MySqlConnection("server=localhost;database=infinite;password=YOUR_PASSWORD;username=root");
        MySqlCommand cmd = new MySqlCommand();
        string sql;
        MySqlDataAdapter da;
        /// <summary>
        /// The statement text is run exactly as given, with no parameters.
        /// </summary>
        public void RunInsertDeleteUpdateQry(string sql)
        {
            try
            {
                // Only an already open connection is let pass; any other Open failure goes to the
                // caller.
                cn.Open();
            }
            catch (InvalidOperationException)
            {
            }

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
            // Fill opens the connection itself when it is closed and closes it again afterwards.
            da.Fill(dt);
            return dt; 
        }
    }
}
