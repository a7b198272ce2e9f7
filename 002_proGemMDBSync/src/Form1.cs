/*
 * Copies the MySQL alarm list into the secs_alarm table of a local Access database when the button
 * is clicked. The click handler reads tbl_alarm_list through DBClass, clears secs_alarm once if
 * rows came back, then inserts each row through InsertGemMdb. Each InsertGemMdb call opens and
 * closes its own OLE DB connection.
 */
using System;



using System.Data;


using System.Linq;



using System.Windows.Forms;

using System.Data.OleDb;

using MySql.Data.MySqlClient;



namespace proGemMDBSync
{
    public partial class Form1 : Form
    {
        public Form1()
        {

            InitializeComponent();

        }
        private void btnSyncNow_Click(object sender, EventArgs e)
        {
            // Any exception shows only "Problem", and deletes or inserts already done are kept.
            try
            {

                progressBar1.Value = 0;

                String sql;

                DataTable dt = new DataTable();



                DBClass dbClass = new DBClass();

                int i = 0;

                sql = "SELECT * from tbl_alarm_list ";

                dt = dbClass.GetRecords(sql);

                // The empty-string call makes InsertGemMdb delete all of secs_alarm. It runs only
                // when the source has rows, so an empty result leaves the Access table unchanged.
                if (dt.Rows.Count > 0)
                {

                    InsertGemMdb("", "", "");

                    progressBar1.Maximum = dt.Rows.Count;

                }

                while (i < dt.Rows.Count)
                {

                    InsertGemMdb(dt.Rows[i]["alarm_code_to_queue"].ToString(), dt.Rows[i]["alarm_code"].ToString(), dt.Rows[i]["alarm_string"].ToString());

                    i++;

                    progressBar1.Value = progressBar1.Value + 1;

                }
                // Reached only when every insert succeeded, so the value equals the row count; 40
                // rows show "40Records Synchronized" with no space.
                MessageBox.Show(progressBar1.Value.ToString() + "Records Synchronized");

            }
            catch { MessageBox.Show("Problem"); }

        }
        private void InsertGemMdb(string strAlarmCodeToQueue, string strAlarmCode, string strAlarmText)

        {
            OleDbConnection con = new OleDbConnection("Provider=Microsoft.JET.OLEDB.4.0;data source=C:\\QGEMService\\GEM.mdb");

            string sql = "";
            OleDbCommand cmd = new OleDbCommand();

            // An empty first argument selects the delete-all statement instead of an insert.
            if (strAlarmCodeToQueue == "")
            {
                sql = "delete from secs_alarm ";
            }
            else
            {
                sql = "INSERT INTO secs_alarm (";
                sql = sql + "alm_id, ";

                sql = sql + "alm_name, ";

                sql = sql + "alm_group, ";

                sql = sql + "alm_text, ";

                sql = sql + "alm_enable, ";

                sql = sql + "alm_set_ceid, ";

                sql = sql + "alm_clr_ceid, ";

                sql = sql + "alm_set) ";

                sql = sql + "values (";

                // OLE DB binds ? placeholders by position, so the parameters below must be added
                // in the order alm_id, alm_name, alm_text; the remaining columns get fixed values.
                sql = sql + "?,";

                sql = sql + "?,";
                sql = sql + "'STM',";

                sql = sql + "?,";
                sql = sql + "true,";
                sql = sql + "0,";
                sql = sql + "0,";
                sql = sql + "false)";
            }

            con.Open();

            cmd = new OleDbCommand(sql, con);
            if (strAlarmCodeToQueue != "")
            {
                cmd.Parameters.AddWithValue("@alm_id", strAlarmCodeToQueue);
                cmd.Parameters.AddWithValue("@alm_name", strAlarmCode);
                cmd.Parameters.AddWithValue("@alm_text", strAlarmText);
            }
            try
            {
                cmd.ExecuteNonQuery();
            }
            finally
            {
                con.Close();
            }
        }
    }

}
