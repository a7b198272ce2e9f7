/*
 * Tests Form1's Sync Now button by invoking its private handler and collecting what its dialogs
 * said. Each test starts from a new GEM.mdb built from secs_alarm.sql and a saved copy of
 * tbl_alarm_list; Dispose disposes the form and puts the saved rows back. AlarmList and Gem set up
 * the two sides, and SecsAlarm reads secs_alarm back as pipe-joined rows in alm_id order for exact
 * comparison.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Mono.Data.Sqlite;
using MySql.Data.MySqlClient;
using TestKit;
using Xunit;

namespace proGemMDBSync.Tests
{
    /// <summary>
    /// Sync Now through Form1's own handler, against MariaDB's infinite.tbl_alarm_list (filled here,
    /// restored afterwards) and the OleDb stand-in's SQLite file C:\QGEMService\GEM.mdb, which the
    /// drive C: stand-in puts under $CDRIVE_ROOT.
    /// </summary>
    public class SyncNowTests : IDisposable
    {
        const string Infinite = "server=localhost;database=infinite;password=YOUR_PASSWORD;username=root";
        /// <summary>
        /// Path.Combine throws when CDRIVE_ROOT is unset, so these tests need that variable set.
        /// </summary>
        readonly string gemMdb = Path.Combine(Environment.GetEnvironmentVariable("CDRIVE_ROOT"), "QGEMService", "GEM.mdb");
        readonly DataTable saved = new DataTable();
        readonly Form1 form = new Form1();

        public SyncNowTests()
        {
            Directory.CreateDirectory(Path.GetDirectoryName(gemMdb));
            // Removing the file first means the script always runs into an empty database.
            File.Delete(gemMdb);
            Gem(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "secs_alarm.sql")));
            // The rows are kept with their ids, so Dispose can reinsert them exactly.
            using (var da = new MySqlDataAdapter("SELECT id, alarm_code, alarm_code_to_queue, alarm_string FROM tbl_alarm_list", Infinite))
                da.Fill(saved);
        }

        public void Dispose()
        {
            form.Dispose();
            // Called with no rows, AlarmList only empties the table before the saved rows go back.
            AlarmList();
            foreach (DataRow r in saved.Rows)
                MySql("INSERT INTO tbl_alarm_list (id, alarm_code, alarm_code_to_queue, alarm_string) VALUES (@p0, @p1, @p2, @p3)", r[0], r[1], r[2], r[3]);
        }

        [Fact]
        public void SyncNow_CopiesTheAlarmList_AndASecondSyncReplacesIt()
        {
            AlarmList(new[] { "E101", "1001", "Door open" }, new[] { "E102", "1002", "Vacuum 'low'" });
            // The count leads the message with no space before it; the progress bar ends at the
            // row count.
            Assert.Equal("2Records Synchronized", SyncNow());
            Assert.Equal(2, ((ProgressBar)Field("progressBar1")).Value);
            // Each row becomes alm_id from alarm_code_to_queue and alm_name from alarm_code, with
            // group STM, the alarm text, enabled, zero event ids and alm_set False; the quotes in
            // "Vacuum 'low'" must come through unchanged.
            Assert.Equal(new[] { "1001|E101|STM|Door open|True|0|0|False", "1002|E102|STM|Vacuum 'low'|True|0|0|False" }, SecsAlarm());

            AlarmList(new[] { "E201", "2001", "Pressure high" });
            // The second sync leaves only the new row, so earlier rows are replaced, not added to.
            Assert.Equal("1Records Synchronized", SyncNow());
            Assert.Equal(new[] { "2001|E201|STM|Pressure high|True|0|0|False" }, SecsAlarm());
        }

        [Fact]
        public void SyncNow_EmptyAlarmList_LeavesSecsAlarm()
        {
            Gem("INSERT INTO secs_alarm VALUES (@p0, @p1, 'GRP', @p2, 0, 5, 6, 1)", 7, "OLD", "kept");
            // With an empty source, the old row, with its own group and flags, must survive
            // untouched.
            AlarmList();
            Assert.Equal("0Records Synchronized", SyncNow());
            Assert.Equal(new[] { "7|OLD|GRP|kept|False|5|6|True" }, SecsAlarm());
        }

        /// <summary>
        /// MariaDB is shared and stays up: the alarm list is renamed away for the moment, so the
        /// handler's SELECT fails as it does when the server is unreachable.
        /// </summary>
        [Fact]
        public void SyncNow_AlarmListUnreadable_ShowsProblem_AndLeavesSecsAlarm()
        {
            Gem("INSERT INTO secs_alarm VALUES (@p0, @p1, 'GRP', @p2, 1, 0, 0, 0)", 7, "OLD", "kept");
            // The rename makes the SELECT fail while the server stays reachable for the other
            // steps.
            MySql("RENAME TABLE tbl_alarm_list TO tbl_alarm_list_away");
            try
            {
                Assert.Equal("Problem", SyncNow());
            }
            finally
            {
                // The name is restored in finally, so a failed assertion does not leave the table
                // missing for Dispose and later tests.
                MySql("RENAME TABLE tbl_alarm_list_away TO tbl_alarm_list");
            }
            Assert.Equal(new[] { "7|OLD|GRP|kept|True|0|0|False" }, SecsAlarm());
        }

        string SyncNow()
        {
            Dialogs.Expect();
            // A null sender is passed, and the handler runs as if the button had been clicked.
            typeof(Form1).GetMethod("btnSyncNow_Click", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, new object[] { null, EventArgs.Empty });
            // Every message shown during the call, in order, joined with " / ".
            return string.Join(" / ", Dialogs.Shown);
        }

        object Field(string name)
        {
            return typeof(Form1).GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
        }

        /// <summary>Makes tbl_alarm_list hold exactly these rows of (alarm_code, alarm_code_to_queue, alarm_string).</summary>
        static void AlarmList(params string[][] rows)
        {
            MySql("DELETE FROM tbl_alarm_list");
            foreach (var r in rows)
                MySql("INSERT INTO tbl_alarm_list (alarm_code, alarm_code_to_queue, alarm_string) VALUES (@p0, @p1, @p2)", r[0], r[1], r[2]);
        }

        static void MySql(string sql, params object[] values)
        {
            using (var cn = new MySqlConnection(Infinite))
            using (var cmd = new MySqlCommand(sql, cn))
            {
                // The values bind to @p0, @p1 and onward, in order.
                for (int i = 0; i < values.Length; i++)
                    cmd.Parameters.AddWithValue("@p" + i, values[i]);
                cn.Open();
                cmd.ExecuteNonQuery();
            }
        }

        void Gem(string sql, params object[] values)
        {
            using (var cn = new SqliteConnection("Data Source=" + gemMdb))
            using (var cmd = new SqliteCommand(sql, cn))
            {
                for (int i = 0; i < values.Length; i++)
                    cmd.Parameters.AddWithValue("@p" + i, values[i]);
                cn.Open();
                cmd.ExecuteNonQuery();
            }
        }

        List<string> SecsAlarm()
        {
            var rows = new List<string>();
            using (var cn = new SqliteConnection("Data Source=" + gemMdb))
            using (var cmd = new SqliteCommand("SELECT alm_id, alm_name, alm_group, alm_text, alm_enable, alm_set_ceid, alm_clr_ceid, alm_set FROM secs_alarm ORDER BY alm_id", cn))
            {
                cn.Open();
                using (var r = cmd.ExecuteReader())
                    while (r.Read())
                    {
                        var v = new object[8];
                        r.GetValues(v);
                        // Values print as they are read, so the boolean columns show True or
                        // False.
                        rows.Add(string.Join("|", v));
                    }
            }
            return rows;
        }
    }
}
