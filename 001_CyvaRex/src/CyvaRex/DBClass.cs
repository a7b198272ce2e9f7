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
                // An Open failure is ignored, including when the connection is already open, so
                // the statement still runs on whatever state the shared connection is in.
                cn.Open();
            }
            catch
            {
            }

            cmd.Connection = cn;
            cmd.CommandText = sql;
            cmd.ExecuteNonQuery();
            try
            {
                cn.Close();
            }
            catch
            {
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
