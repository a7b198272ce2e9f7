/*
 * Reads alarm text from screenshot images with Tesseract OCR, stores it in MySQL tables and posts
 * alarm codes to a local message queue. At construction the form lists every .jpg in the alarm
 * folder and runs OCR on only the last listed file. Empty text, or text with no exact match in
 * tbl_alarm_list, sends code 5801 to the queue and inserts an 'Unidentified ERROR' row locally; a
 * match sends and stores that row's alarm_code_to_queue. The Process button instead runs OCR on a
 * user-chosen file and inserts the raw text into both the remote and the local tbl_alarm.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Messaging;
using System.Windows.Forms;
using Tesseract;

using MySql.Data.MySqlClient;

using System.Diagnostics;
using System.Windows;

using proInfiniteOCR;
using proInfiniteOCR.Properties;

namespace Tesseract_OCR
{
    /// <summary>
    /// Each instance keeps one connection and one command that every call reuses, so parameters
    /// left on the command carry into the next query.
    /// </summary>
    internal class DBClass
    {
        private MySqlConnection cn = new MySqlConnection("server=sensor-db.example;database=sensor_data;password=YOUR_PASSWORD;username=sensor_user");
        private MySqlCommand cmd = new MySqlCommand();

        MySqlDataAdapter da;

        /// <summary>
        /// Runs sql on the shared command and discards the affected-row count; whatever parameters
        /// are already on cmd are used, which is how the params overload passes its values in.
        /// </summary>
        public void RunInsertDeleteUpdateQry(string sql)
        {
            // Only an already open connection is let pass; any other Open failure goes to the
            // caller.
            try
            {
                cn.Open();
            }
            catch (InvalidOperationException)
            {

            }

            cmd.Connection = cn;
            cmd.CommandText = sql;
            // The connection is closed even when the statement fails.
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

        /// <summary>
        /// Clears first so no parameter from an earlier call leaks in, then clears again
        /// afterwards; if the statement throws, the second Clear is skipped and the next call's
        /// first Clear removes them.
        /// </summary>
        public void RunInsertDeleteUpdateQry(string sql, params MySqlParameter[] parameters)
        {
            cmd.Parameters.Clear();
            cmd.Parameters.AddRange(parameters);
            RunInsertDeleteUpdateQry(sql);
            cmd.Parameters.Clear();
        }

        /// <summary>
        /// Fill opens the connection itself when it is closed and closes it again afterwards, so no
        /// explicit Open is needed; da is replaced on every call.
        /// </summary>
        public DataTable GetRecords(string sql)
        {
            DataTable dt = new DataTable();

            da = new MySqlDataAdapter(sql, cn);

            da.Fill(dt);

            return dt;
        }

        public DataTable GetRecords(string sql, params MySqlParameter[] parameters)
        {
            DataTable dt = new DataTable();

            da = new MySqlDataAdapter(sql, cn);
            // Parameters go on the adapter's own SelectCommand, not the shared cmd, so they never
            // mix with insert parameters.
            da.SelectCommand.Parameters.AddRange(parameters);

            da.Fill(dt);

            return dt;
        }
    }
}
namespace Tesseract_OCR
{
    /// <summary>
    /// Same members and behaviour as DBClass, pointed at a database on the local machine;
    /// ProcessScreenshot writes only here.
    /// </summary>
    internal class DBClassLocal
    {
        private MySqlConnection cn = new MySqlConnection("server=localhost;database=infinite;password=YOUR_PASSWORD;username=root");
        private MySqlCommand cmd = new MySqlCommand();

        MySqlDataAdapter da;

        /// <summary>
        /// Only an already open connection is let pass; any other Open failure goes to the caller.
        /// </summary>
        public void RunInsertDeleteUpdateQry(string sql)
        {
            try
            {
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

        public void RunInsertDeleteUpdateQry(string sql, params MySqlParameter[] parameters)
        {
            cmd.Parameters.Clear();
            cmd.Parameters.AddRange(parameters);
            RunInsertDeleteUpdateQry(sql);
            cmd.Parameters.Clear();
        }

        public DataTable GetRecords(string sql)
        {
            DataTable dt = new DataTable();

            da = new MySqlDataAdapter(sql, cn);

            da.Fill(dt);

            return dt;
        }

        public DataTable GetRecords(string sql, params MySqlParameter[] parameters)
        {
            DataTable dt = new DataTable();

            da = new MySqlDataAdapter(sql, cn);
            da.SelectCommand.Parameters.AddRange(parameters);

            da.Fill(dt);

            return dt;
        }
    }
}
namespace Tesseract_OCR
{
public partial class Form1 : Form
    {
        public Form1()
        {
            InitializeComponent();
            // Files must run before ProcessScreenshot, which reads the last entry of the list this
            // fills.
            Files();

            // OCR, queue and database work all run inside the constructor, so any exception from
            // them escapes before the window is shown.
            ProcessScreenshot();
            
        }

        /// <summary>
        /// Each click creates a new engine and both database objects, and disposes the bitmap,
        /// engine and page after reading the text.
        /// </summary>
        private void btOCR_Click(object sender, EventArgs e)
        {
            txtResult.Clear();
            if (openFileDialog.ShowDialog() == DialogResult.OK)
            {
                Bitmap bmp = new Bitmap(openFileDialog.FileName);
                // Relative tessdata path resolves against the working directory, unlike the
                // absolute path used in ProcessScreenshot.
                TesseractEngine engine = new TesseractEngine(@"./tessdata", "eng", EngineMode.TesseractOnly);
                Page page = engine.Process(bmp);
                txtResult.Text = page.GetText();
                page.Dispose();
                engine.Dispose();
                bmp.Dispose();

                string text = txtResult.Text;
                
                    try
                    {
                        // Empty OCR output stores nothing, and whitespace-only output is stored as
                        // is, since this text is never trimmed.
                        if (text == "")
                        {

                        }
                        else
                        {
                            string sql;

                            DBClass remoteDB = new DBClass();
                            DBClassLocal localDB = new DBClassLocal();

                            // Date and time come from DateTime.Now as literal text, while the OCR
                            // text goes in as a parameter for both alarm_code and alarm.
                            sql = "insert into tbl_alarm (alarm_code, alarm, date, time) values (";
                            sql += "@code, ";
                            sql += "@alarm, ";
                            sql += "'" + DateTime.Now.ToString("yyyy-MM-dd") + "', ";
                            sql += "'" + DateTime.Now.ToString("HH:mm:ss") + "') ";
                            // The remote insert runs first; if it throws, the catch shows the
                            // message and the local insert never runs.
                            remoteDB.RunInsertDeleteUpdateQry(sql, new MySqlParameter("@code", txtResult.Text), new MySqlParameter("@alarm", txtResult.Text));
                            localDB.RunInsertDeleteUpdateQry(sql, new MySqlParameter("@code", txtResult.Text), new MySqlParameter("@alarm", txtResult.Text));

                        }
                    }
                    catch (Exception ex)
                    {
                        MessageBox.Show("Alarm not stored: " + ex.Message);
                    }

                
            }
        }

        /// <summary>
        /// Adds the full path of every .jpg directly inside the folder, not its subfolders;
        /// GetFiles throws if the folder does not exist.
        /// </summary>
        private void Files()
        {
            string[] fileArray = Directory.GetFiles(@"C:\Infinite\Alarm", "*.jpg");

            foreach (string file in fileArray)
            {
                lstFile.Items.Add(file);
            }
        }

       

        /// <summary>
        /// Lowercase letters are rejected first, then any character that is not a letter or digit:
        /// "AB12" gives true, "Ab12" and "AB 12" give false, and an empty string gives true.
        /// </summary>
        public static bool IsAllLettersOrDigits(string s)
        {
            if (s.Any(char.IsLower))
                return false;

            foreach (char c in s)
            {
                if (!char.IsLetterOrDigit(c))
                   return false;
            }
            return true;
        }

        private void ProcessScreenshot()
        {
            // An empty folder leaves the list empty, and then nothing is read, queued or stored.
            if (lstFile.Items.Count == 0)
                return;

            string value;
            // The last entry is taken in the order Directory.GetFiles returned in Files.
            string fileName = lstFile.Items[lstFile.Items.Count - 1].ToString();
            Bitmap bmp = new Bitmap(fileName);
            TesseractEngine engine = new TesseractEngine(@"C:/ProgramData/MyInf/tessdata", "eng", EngineMode.TesseractOnly);
            Page page = engine.Process(bmp);
            txtResult.Text = page.GetText();
            // value keeps the raw text for the cleanup below, while text tests it untrimmed.
            value = page.GetText();
            page.Dispose();
            engine.Dispose();
            bmp.Dispose();
            string text = txtResult.Text;

            // Only a strictly empty result comes here; whitespace-only output goes to the else
            // branch, where trimming empties it and the second check catches it.
            if (text == "")
            {
                PushMessage("5801,1", "", ".\\private$\\sendalarm");

                string sql;

                DBClassLocal localDB = new DBClassLocal();

                sql = "insert into tbl_alarm (alarm_code, alarm, file, date, time) values (";
                sql += "'5801', ";
                sql += "'Unidentified ERROR', ";
                sql += "@file, ";
                sql += "'" + DateTime.Now.ToString("yyyy-MM-dd") + "', ";
                sql += "'" + DateTime.Now.ToString("HH:mm:ss") + "') ";
                localDB.RunInsertDeleteUpdateQry(sql, new MySqlParameter("@file", fileName));
            }
            else
            {
                string sql;
                DataTable dt = new DataTable();

                DBClassLocal localDB = new DBClassLocal();
                sql = "SELECT * FROM tbl_alarm_list";
                dt = localDB.GetRecords(sql);
               
                string replacement = " ";


                // Line breaks of every style become single spaces, so "E12\r\nDoor" becomes "E12
                // Door".
                string alarmText = value.Trim().Replace("\r\n", replacement).Replace("\n", replacement).Replace("\r", replacement);

                // Tabs also become spaces here.
                alarmText = System.Text.RegularExpressions.Regex.Replace(alarmText.Trim(), @"\t|\n|\r", " ");
                alarmText = alarmText.Replace('\r', '\n');
                alarmText = alarmText.Replace(Environment.NewLine, " ");
                // Cut only with both leading spaces: text ending "\r\n L Load/Unload Wafer"
                // becomes "  L Load/Unload Wafer" above and is removed here.
                alarmText = alarmText.Replace("  L Load/Unload Wafer", "");

                txtResult.Text = alarmText;
                


                if (alarmText == "")
                {
                    PushMessage("5801,1", "", ".\\private$\\sendalarm");

                    
                    sql = "insert into tbl_alarm (alarm_code, alarm, file, date, time) values (";
                    sql += "'5801', ";
                    sql += "'Unidentified ERROR', ";
                    sql += "@file, ";
                    sql += "'" + DateTime.Now.ToString("yyyy-MM-dd") + "', ";
                    sql += "'" + DateTime.Now.ToString("HH:mm:ss") + "') ";
                    localDB.RunInsertDeleteUpdateQry(sql, new MySqlParameter("@file", fileName));

                }
                else
                {
                    // The whole cleaned text must equal alarm_code exactly; when several rows
                    // match, only the first is used.
                    sql = "select * from tbl_alarm_list where alarm_code = @code";
                    dt = localDB.GetRecords(sql, new MySqlParameter("@code", alarmText));
                    if (dt.Rows.Count > 0)
                    {
                        // The queue label is the row's alarm_code_to_queue followed by ",1", the
                        // same form as the fixed "5801,1".
                        PushMessage(dt.Rows[0]["alarm_code_to_queue"].ToString() + ",1", "", ".\\private$\\sendalarm");


                        // The queue code is written into the statement text, while the cleaned OCR
                        // text is passed twice, as alarm and as data.
                        sql = "insert into tbl_alarm (alarm_code, alarm, file, date, time, data) values (";

                        sql += "'" + dt.Rows[0]["alarm_code_to_queue"].ToString() + "', ";
                        sql += "@alarm, ";
                        sql += "@file, ";
                        sql += "'" + DateTime.Now.ToString("yyyy-MM-dd") + "', ";
                        sql += "'" + DateTime.Now.ToString("HH:mm:ss") + "', ";
                        sql += "@data) ";
                        localDB.RunInsertDeleteUpdateQry(sql, new MySqlParameter("@alarm", alarmText), new MySqlParameter("@file", fileName), new MySqlParameter("@data", alarmText));
                    }
                    else
                    {
                        PushMessage("5801,1", "", ".\\private$\\sendalarm");


                        sql = "insert into tbl_alarm (alarm_code, alarm, file, date, time) values (";
                        sql += "'5801', ";
                        sql += "'Unidentified ERROR', ";
                        sql += "@file, ";
                        sql += "'" + DateTime.Now.ToString("yyyy-MM-dd") + "', ";
                        sql += "'" + DateTime.Now.ToString("HH:mm:ss") + "') ";
                        localDB.RunInsertDeleteUpdateQry(sql, new MySqlParameter("@file", fileName));

                      

                    }
                }
            }
        }

        /// <summary>
        /// Sends one message to the queue at strQueuePath, with strLabel as its label and
        /// strMessage as its body; every call here passes an empty body, so the alarm travels in
        /// the label as "code,1". The queue and message are disposed after each send.
        /// </summary>
        private void PushMessage(string strLabel, String strMessage, string strQueuePath)
        {
            using (MessageQueue MQ = new MessageQueue(strQueuePath))
            using (System.Messaging.Message M = new System.Messaging.Message(strMessage))
                MQ.Send(M, strLabel);
        }


    }
}
