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

        [Fact]
        public void OneTickPublishesTheProcessLogAndInsertsItIntoTheCloudTable()
        {
            var sub = Process.Start(new ProcessStartInfo("mosquitto_sub",
                "-h " + ConfigurationManager.AppSettings["MqttBroker"] + " -t " + ConfigurationManager.AppSettings["MqttTopic"] + " -C 2 -W 20")
                { UseShellExecute = false, RedirectStandardOutput = true });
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
            Assert.Equal(2, received.Split(new[] { "\"screenprintlog\"" }, StringSplitOptions.None).Length - 1);
            Assert.Contains("\"machineid\": \"val machineid\"", received);
            Assert.Equal(before + 1, CountLogs());
        }
    }
}
