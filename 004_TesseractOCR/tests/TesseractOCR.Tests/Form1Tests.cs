/*
 * Exercises the OCR form end to end, with real files, a real message queue and two MySQL
 * databases. The constructor empties the screenshot folder and drains the queue, so each test sees
 * only what its own Form1 produces, and Dispose undoes both and deletes the rows the tests wrote.
 * A test draws a screenshot with Shot, builds a Form1, then reads one queued label with Label and
 * one value with Sql. The start-up tests need only the constructor to trigger OCR and sending,
 * while Process is driven by reflection on private members.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Messaging;
using System.Reflection;
using System.Windows.Forms;
using MySql.Data.MySqlClient;
using Tesseract_OCR;
using TestKit;
using Xunit;

namespace TesseractOCR.Tests
{
    /// <summary>
    /// Form1's start (OCR of the last screenshot in C:\Infinite\Alarm, which the drive C: stand-in
    /// puts under $CDRIVE_ROOT) and Process, on screenshots drawn here with ImageMagick, against
    /// MariaDB and the queue .\private$\sendalarm (Mono's System.Messaging, RabbitMQ).
    /// Screenshots already in the folder are moved aside for each test and put back after.
    /// </summary>
    public class Form1Tests : IDisposable
    {
        const string Infinite = "server=localhost;database=infinite;password=YOUR_PASSWORD;username=root";
        const string Sensor = "server=sensor-db.example;database=sensor_data;password=YOUR_PASSWORD;username=sensor_user";
        /// <summary>
        /// Path.Combine throws ArgumentNullException when CDRIVE_ROOT is unset, so every test fails
        /// in construction.
        /// </summary>
        readonly string alarm = Path.Combine(Environment.GetEnvironmentVariable("CDRIVE_ROOT"), "Infinite", "Alarm");
        readonly string aside = Path.Combine(Path.GetTempPath(), "t004-aside");
        readonly string chosen = Path.Combine(Path.GetTempPath(), "t004-process.jpg");
        readonly MessageQueue queue = new MessageQueue(@".\private$\sendalarm");

        public Form1Tests()
        {
            Directory.CreateDirectory(aside);
            foreach (var f in Directory.GetFiles(alarm, "*.jpg"))
                File.Move(f, Path.Combine(aside, Path.GetFileName(f)));
            // Each Label call waits up to one second, so draining ends one quiet second after the
            // last leftover message.
            while (Label() != null) { }
        }

        public void Dispose()
        {
            // File.Delete does not throw for a missing file, so this holds for tests that never
            // drew t004.jpg.
            File.Delete(Path.Combine(alarm, "t004.jpg"));
            File.Delete(chosen);
            foreach (var f in Directory.GetFiles(aside))
                File.Move(f, Path.Combine(alarm, Path.GetFileName(f)));
            // The LIKE patterns also catch OCR text that carries trailing whitespace after PROCESS
            // 42.
            Sql(Infinite, "DELETE FROM tbl_alarm WHERE file LIKE '%t004.jpg' OR alarm LIKE 'PROCESS 42%'");
            Sql(Infinite, "DELETE FROM tbl_alarm_list WHERE alarm_code = 'QX904'");
            Sql(Sensor, "DELETE FROM tbl_alarm WHERE alarm LIKE 'PROCESS 42%'");
        }

        [Fact]
        public void Start_TextIsAListedCode_QueuesItsCodeAndLogsTheText()
        {
            Sql(Infinite, "INSERT INTO tbl_alarm_list (alarm_code, alarm_code_to_queue, alarm_string) VALUES (@p0, @p1, @p2)", "QX904", "9904", "t004");
            Shot(Path.Combine(alarm, "t004.jpg"), "QX904");
            // No Show is needed, because constructing the form is enough for the message and row
            // checked below to appear.
            new Form1().Dispose();
            // The label starts with the listed queue code 9904 rather than the on-screen code
            // QX904.
            Assert.Equal("9904,1", Label());
            Assert.Equal("QX904|QX904", Sql(Infinite, "SELECT CONCAT(alarm, '|', data) FROM tbl_alarm WHERE alarm_code = '9904' AND file LIKE '%t004.jpg'"));
        }

        [Theory]
        [InlineData("NO SUCH ALARM")]
        [InlineData("")]
        public void Start_UnknownOrNoText_Queues5801AndLogsUnidentified(string text)
        {
            Shot(Path.Combine(alarm, "t004.jpg"), text);
            new Form1().Dispose();
            Assert.Equal("5801,1", Label());
            // For an empty string, convert draws a blank image, so the form finds no text and
            // falls back to the same row as for unknown text.
            Assert.Equal("5801|Unidentified ERROR", Sql(Infinite, "SELECT CONCAT(alarm_code, '|', alarm) FROM tbl_alarm WHERE file LIKE '%t004.jpg'"));
        }

        [Fact]
        public void Start_NoScreenshot_SendsNothingAndOpensTheWindow()
        {
            using (var form = new Form1())
            {
                form.Show();
                Assert.True(Pump.Until(() => form.Visible));
                // With the folder emptied by the constructor, Label waits its full second and
                // returns null.
                Assert.Null(Label());
            }
        }

        [Fact]
        public void Process_ShowsTheChosenImagesText_AndLogsItInBothDatabases_OrSaysItCouldNot()
        {
            Shot(chosen, "PROCESS 42");
            string text = ProcessChosen();
            Assert.Equal("PROCESS 42", text.Trim());
            // The untrimmed text must come back as alarm_code for the row whose alarm holds the
            // same text, in both databases.
            Assert.Equal(text, Sql(Infinite, "SELECT alarm_code FROM tbl_alarm WHERE alarm = @p0", text));
            Assert.Equal(text, Sql(Sensor, "SELECT alarm_code FROM tbl_alarm WHERE alarm = @p0", text));

            // An insert that fails is told, not dropped.
            Sql(Infinite, "RENAME TABLE sensor_data.tbl_alarm TO sensor_data.tbl_alarm_away");
            // The finally block renames the table back even when ProcessChosen throws, so later
            // tests find it.
            try
            {
                ProcessChosen();
            }
            finally
            {
                Sql(Infinite, "RENAME TABLE sensor_data.tbl_alarm_away TO sensor_data.tbl_alarm");
            }
            // Only the last dialog message is checked, which is the one raised by the failed
            // insert.
            Assert.StartsWith("Alarm not stored: ", Dialogs.Shown.Last());
        }

        /// <summary>Presses Process on a new window and picks the chosen image; returns the text shown.</summary>
        string ProcessChosen()
        {
            // The test output folder becomes the current directory, which the dialog below is
            // given as its starting folder.
            Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory;
            using (var form = new Form1())
            {
                // Mono's file dialog deadlocks when closed while it still makes thumbnails of the
                // images in the folder it opened in (by default the last one used): open it in one with none.
                ((OpenFileDialog)typeof(Form1).GetField("openFileDialog", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form)).InitialDirectory = Environment.CurrentDirectory;
                // The answer is queued before the click, so the dialog opened inside btOCR_Click
                // returns the chosen path at once.
                Dialogs.Expect(Dialogs.File(chosen));
                // The private handler is invoked directly with a null sender, with no visible
                // window.
                typeof(Form1).GetMethod("btOCR_Click", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, new object[] { null, EventArgs.Empty });
                return ((TextBox)typeof(Form1).GetField("txtResult", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form)).Text;
            }
        }

        [Fact]
        public void IsAllLettersOrDigits_RejectsLowercaseAndOtherCharacters()
        {
            Assert.True(Form1.IsAllLettersOrDigits("E101"));
            // The empty string passes because it has no character to reject.
            Assert.True(Form1.IsAllLettersOrDigits(""));
            Assert.False(Form1.IsAllLettersOrDigits("E101a"));
            Assert.False(Form1.IsAllLettersOrDigits("E 101"));
            Assert.False(Form1.IsAllLettersOrDigits("E-101"));
        }

        static void Shot(string path, string text)
        {
            // WaitForExit makes sure the JPEG is fully written before Form1 reads it, and the text
            // is drawn with its baseline 55 pixels down in an 80-pixel-high image.
            var p = Process.Start(new ProcessStartInfo("convert", "-size 600x80 xc:white -font DejaVu-Sans -pointsize 40 -fill black -annotate +10+55 \"" + text + "\" " + path) { UseShellExecute = false });
            p.WaitForExit();
        }

        string Label()
        {
            // Receive with a timeout throws MessageQueueException when nothing arrives, which maps
            // to null.
            try { return queue.Receive(TimeSpan.FromSeconds(1)).Label; }
            catch (MessageQueueException) { return null; }
        }

        static string Sql(string cs, string sql, params object[] values)
        {
            using (var cn = new MySqlConnection(cs))
            using (var cmd = new MySqlCommand(sql, cn))
            {
                // Values bind by position as @p0, @p1 and so on, matching the names used in the
                // SQL strings.
                for (int i = 0; i < values.Length; i++)
                    cmd.Parameters.AddWithValue("@p" + i, values[i]);
                cn.Open();
                // ExecuteScalar returns the first column of the first row, and returns null for no
                // rows or for statements like DELETE and RENAME.
                return cmd.ExecuteScalar()?.ToString();
            }
        }
    }
}
