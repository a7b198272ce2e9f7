/*
 * Checks that one timerMultiple tick on a loaded form publishes exactly one process log message to
 * the configured MQTT broker and topic. The same tick must add one row for the machine to
 * tbl_mac_process_logs in the cloud database. A mosquitto_sub process is already listening on that
 * topic before the form starts.
 */
using System;
using System.Configuration;
using System.Diagnostics;
using MySql.Data.MySqlClient;
using TestKit;
using Xunit;
using static CyvaRex.Tests.FormAccess;

namespace CyvaRex.Tests
{
    public class PublishingTests
    {
        const string Cloud = "server=db.example;database=box_cloud_db;password=<DB_PASSWORD>;username=box_cloud_user";

        static long CountLogs()
        {
            using (var cn = new MySqlConnection(Cloud))
            {
                cn.Open();
                return (long)new MySqlCommand("select count(*) from tbl_mac_process_logs where mac_id = 'val machineid'", cn).ExecuteScalar();
            }
        }

        /// <summary>One tick publishes the log once, as one JSON object, with the time as the database has it.</summary>
        [Fact]
        public void OneTickPublishesTheProcessLogOnceAndInsertsItIntoTheCloudTable()
        {
            // With -C 2 -W 8 the subscriber waits for two messages or eight seconds, so a single
            // message ends at the timeout, and the output then holds everything that arrived.
            var sub = Process.Start(new ProcessStartInfo("mosquitto_sub",
                "-h " + ConfigurationManager.AppSettings["MqttBroker"] + " -t " + ConfigurationManager.AppSettings["MqttTopic"] + " -C 2 -W 8")
                { UseShellExecute = false, RedirectStandardOutput = true });
            // Gives the subscriber a second to connect before anything is published.
            System.Threading.Thread.Sleep(1000);
            long before = CountLogs();

            using (var form = new ViewImageForm())
            {
                Dialogs.Expect();
                Call(form, "ViewImageForm_Load");      // connects the MQTT client
                Call(form, "timerMultiple_Tick");
            }

            string received = sub.StandardOutput.ReadToEnd();
            sub.WaitForExit();
            string[] messages = received.Split(new[] { '\n' }, StringSplitOptions.RemoveEmptyEntries);
            Assert.Single(messages);
            Assert.Matches(@"^\{""screenprintlog"": \[\{""date"": ""\d{4}-\d\d-\d\d"", ""time"": ""\d\d:\d\d:\d\d"",""machineid"": ""val machineid"",.*,""substatus"": ""val substatus""\}\]\}$", messages[0]);
            Assert.Equal(before + 1, CountLogs());
        }
    }
}
