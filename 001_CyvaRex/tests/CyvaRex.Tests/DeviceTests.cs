/*
 * Runs xunit tests of ViewImageForm against a separate FrameGrabber process that the class fixture
 * starts once for the whole test class and kills when the class is done. Each test builds a fresh
 * form through NewForm. NewForm stops the form's timers, points its persistent settings at a
 * temporary store folder and the fixture's port, and can run the connect worker method right away.
 * Tests reach private members by name through FormAccess's Get, Set and Call, and they wait on the
 * background worker or the store folder with Pump.Until. Dispose removes the form and the store
 * after every test.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using proInfiniteOCR;
using TestKit;
using Xunit;
using static CyvaRex.Tests.FormAccess;

namespace CyvaRex.Tests
{
    /// <summary>The tests' own frame grabber on /dev/ttyUSB7.</summary>
    public sealed class FrameGrabberStandIn : IDisposable
    {
        /// <summary>
        /// Port is a filesystem path: the constructor treats the path's appearance as the sign that
        /// the grabber is ready, and Dispose deletes it.
        /// </summary>
        public const string Port = "/dev/ttyUSB7";
        readonly Process grabber;

        public FrameGrabberStandIn()
        {
            // The executable path is built relative to the test assembly's base directory, so it
            // depends on where the build places the test output.
            string exe = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/FrameGrabber/bin/Debug/FrameGrabber.exe"));
            // The executable path is quoted so a folder with spaces stays one argument, and the
            // port follows it as the next argument.
            grabber = Process.Start(new ProcessStartInfo("mono", "\"" + exe + "\" " + Port) { UseShellExecute = false, RedirectStandardOutput = true });
            // The constructor waits at most 15000 ms; if the port never appears, the fixture fails
            // and every test in the class fails instead of hanging.
            Assert.True(Pump.Until(() => File.Exists(Port), 15000), "the frame grabber did not start");
        }

        public void Dispose()
        {
            // xunit disposes a class fixture once, after the last test of the class has run.
            grabber.Kill();
            File.Delete(Port);
        }
    }

    /// <summary>
    /// One grabber is shared by all tests, but xunit creates a new DeviceTests instance for each
    /// test, so store and form are per test.
    /// </summary>
    public class DeviceTests : IClassFixture<FrameGrabberStandIn>, IDisposable
    {
        /// <summary>
        /// A GUID makes the folder unique for each test instance, and the trailing "/" stays in the
        /// value that NewForm hands to ImageStore.
        /// </summary>
        readonly string store = Path.Combine(Path.GetTempPath(), "device-test-" + Guid.NewGuid().ToString("N")) + "/";
        ViewImageForm form;

        // The form goes even when a test fails, so its port is closed for the next one.
        public void Dispose()
        {
            if (form != null)
                form.Dispose();
            // The Exists check covers tests that fail before NewForm has created the folder.
            if (Directory.Exists(store))
                Directory.Delete(store, true);
        }

        // A form with its timers stopped, an empty image store of its own and the tests' device port.
        ViewImageForm NewForm(bool connect)
        {
            // Expect is called before the form is built, so tests can later check Dialogs.Shown
            // for message boxes the form raised.
            Dialogs.Expect();
            form = new ViewImageForm();
            // With the timers stopped, only the test's own calls drive the form.
            StopTimers(form);
            IntPtr handle = form.Handle;   // Invoke needs it
            Directory.CreateDirectory(store);
            Persistent p = Config(form).persistent;
            p.ImageStore = store;
            p.ComPort = FrameGrabberStandIn.Port;
            // The test for autonomous capture raises this value later and sets it back to 0
            // afterwards.
            p.Interval = 0;
            // Loading runs after ImageStore is set, so the tree lists the new empty store and no
            // other folder.
            Call(form, "LoadImageList");
            if (connect)
                Call(form, "backgroundWorker1_DoWork", null, null);
            return form;
        }

        static Config Config(object form) { return Get<Config>(form, "config"); }
        static TreeView Tree(object form) { return Get<TreeView>(form, "treeView1"); }
        static string Status(object form) { return Get<ToolStripStatusLabel>(form, "toolStripStatusLabel1").Text; }
        string[] Stored() { return Directory.GetFiles(store, "*.jpg"); }

        [Fact]
        public void ConnectFindsTheDeviceWritesConfigurationAndTimeAndListsItsPictures()
        {
            var f = NewForm(false);
            Persistent p = Config(f).persistent;
            p.WriteConfigOnConnection = true;
            p.WriteTimeOnConnection = true;
            p.Quality = 3;
            p.AutoBrightness = false;
            p.Brightness = 42;
            p.ManualTime = true;
            p.Format = TimeFormat.H24;
            p.Year = 2030; p.Month = 6; p.Day = 15; p.Hour = 21; p.Minute = 5; p.Second = 0;

            Call(f, "backgroundWorker1_DoWork", null, null);

            Assert.True(Get<System.IO.Ports.SerialPort>(f, "serialPort1").IsOpen);
            Assert.StartsWith("Connected to the device on port " + FrameGrabberStandIn.Port, Status(f));
            Assert.True(Config(f).DeviceHasMemory);
            // Nodes[1] holds the device's pictures: one child for each counted picture, tagged
            // "1", "2", … in order.
            Assert.Equal(Config(f).PictureCounter, Tree(f).Nodes[1].Nodes.Count);
            for (int i = 0; i < Tree(f).Nodes[1].Nodes.Count; i++)
                Assert.Equal((i + 1).ToString(), Tree(f).Nodes[1].Nodes[i].Tag);

            // What the connection wrote comes back from the device.
            p.Quality = 9; p.Brightness = 0; p.Year = 2001; p.Hour = 3;
            // The settings were overwritten just before these calls, so the asserts pass only if
            // the values really come back from the device.
            Call(f, "GetDeviceConfig", false);
            Call(f, "GetDeviceTime");
            Assert.Equal(3, p.Quality);
            Assert.Equal(42, p.Brightness);
            Assert.Equal(2030, p.Year);
            Assert.Equal(21, p.Hour);
            Assert.Equal(TimeFormat.H24, p.Format);
            Assert.Empty(Dialogs.Shown);
        }

        [Fact]
        public void WithNoDeviceTheStatusLineSaysSo()
        {
            var f = NewForm(false);
            // No grabber listens on this path, so the connect attempt has to fail.
            Config(f).persistent.ComPort = "/dev/ttyUSB97";
            Call(f, "backgroundWorker1_DoWork", null, null);
            Assert.Equal("No device found on /dev/ttyUSB97", Status(f));
            Assert.False(Get<System.IO.Ports.SerialPort>(f, "serialPort1").IsOpen);
        }

        [Fact]
        public void SnapshotIsSavedAndShownAndARemotePictureIsFetched()
        {
            var f = NewForm(true);
            // The count is taken before the snapshot, because the snapshot should add exactly one
            // remote node.
            int remote = Tree(f).Nodes[1].Nodes.Count;
            var worker = Get<System.ComponentModel.BackgroundWorker>(f, "backgroundWorker2");

            Call(f, "TakeSnapshot");
            // The wait needs both conditions: the file exists and the worker is finished.
            Assert.True(Pump.Until(() => Stored().Length == 1 && !worker.IsBusy, 10000));
            string file = Stored()[0];
            Assert.EndsWith("_ttyUSB7.jpg", file);
            using (var image = Image.FromFile(file))
                Assert.Equal(640, image.Width);
            Assert.Equal(Path.GetFileName(file), Tree(f).SelectedNode.Text);
            Assert.NotNull(Get<Bitmap>(f, "OriginalImage"));
            Assert.Equal(remote + 1, Tree(f).Nodes[1].Nodes.Count);

            // Selecting the new remote picture fetches it from the device; nothing is saved. The
            // worker must be done before the form goes, or its Invoke fails into a message box.
            Tree(f).SelectedNode = Tree(f).Nodes[1].Nodes[remote];
            // Selecting the node clears the image at once and leaves the fetch to the worker, so
            // the picture cannot be present yet.
            Assert.Null(Get<Bitmap>(f, "OriginalImage"));
            Assert.True(Pump.Until(() => Get<Bitmap>(f, "OriginalImage") != null && !worker.IsBusy, 10000));
            Assert.Equal(new Size(640, 480), Get<Bitmap>(f, "OriginalImage").Size);
            // Still one file, which shows that fetching a picture saves nothing.
            Assert.Single(Stored());
            Assert.Empty(Dialogs.Shown);
        }

        /// <summary>
        /// While the worker still fetches a picture, selecting another remote picture fetches that one
        /// once the first is done; a snapshot asked for meanwhile is refused on the error line, also
        /// where the error log's folder C:\Infinite is missing.
        /// </summary>
        [Fact]
        public void ASecondRequestWhileAPictureIsFetchedWaitsOrIsRefused()
        {
            var f = NewForm(true);
            var worker = Get<System.ComponentModel.BackgroundWorker>(f, "backgroundWorker2");
            // Two snapshots give two remote pictures to switch between, and each one is awaited so
            // the worker is idle before the next.
            for (int i = 0; i < 2; i++)
            {
                Call(f, "TakeSnapshot");
                Assert.True(Pump.Until(() => !worker.IsBusy, 10000));
            }
            int n = Tree(f).Nodes[1].Nodes.Count;

            Tree(f).SelectedNode = Tree(f).Nodes[1].Nodes[n - 2];
            // Checking IsBusy makes sure the second selection happens while the first fetch is
            // still running.
            Assert.True(worker.IsBusy);
            Tree(f).SelectedNode = Tree(f).Nodes[1].Nodes[n - 1];
            Assert.True(Pump.Until(() => Get<Bitmap>(f, "OriginalImage") != null && !worker.IsBusy, 10000));
            Assert.Empty(Dialogs.Shown);
            Bitmap shown = Get<Bitmap>(f, "OriginalImage");
            // The last file name in sort order is taken as the second snapshot. Its 640×480 pixels
            // must all match the shown image, so the later selection won.
            using (var last = new Bitmap(Stored().OrderBy(x => x).Last()))
                Assert.True(Enumerable.Range(0, 480).All(y => Enumerable.Range(0, 640).All(x => shown.GetPixel(x, y) == last.GetPixel(x, y))));

            // CDRIVE_ROOT gives the root folder; moving Infinite aside makes the error log's
            // folder missing for the refused snapshot.
            string infinite = Path.Combine(Environment.GetEnvironmentVariable("CDRIVE_ROOT"), "Infinite");
            Directory.Move(infinite, infinite + ".away");
            try
            {
                Tree(f).SelectedNode = Tree(f).Nodes[1].Nodes[n - 2];
                Call(f, "TakeSnapshot");
            }
            finally
            {
                // The finally block waits for the worker and restores the folder even if
                // TakeSnapshot throws, so later tests find it in place; the wait's result is
                // ignored here.
                Pump.Until(() => !worker.IsBusy, 10000);
                Directory.Move(infinite + ".away", infinite);
            }
            Assert.Contains("busy", Get<Label>(f, "lblErrorMessage").Text);
            // Still two files, so the refused snapshot saved nothing.
            Assert.Equal(2, Stored().Length);
        }

        [Fact]
        public void PicturesTheDeviceCapturesByItselfLandInTheStore()
        {
            var f = NewForm(true);
            // Every 2 s: the line is quiet for longer than the data timer waits.
            Config(f).persistent.Interval = 2;
            Call(f, "SetDeviceConfig", false);
            bool landed = Pump.Until(() => Stored().Length > 0, 10000);
            // The interval is reset and sent before the assert, so a failed wait still turns
            // capture off on the shared device.
            Config(f).persistent.Interval = 0;
            Call(f, "SetDeviceConfig", false);
            Assert.True(landed);
            using (var image = Image.FromFile(Stored()[0]))
                Assert.Equal(480, image.Height);
        }

        [Fact]
        public void ConfigurationTextIsWrittenAsKeyLinesAndClampedWhenRead()
        {
            var f = NewForm(true);
            Persistent p = Config(f).persistent;
            p.Resize = ImageResize.P75;
            p.Quality = 15;
            p.Interval = 2000000;
            p.AutoBrightness = false; p.Brightness = -3;
            p.AutoForceHeight = false; p.ForceHeight = 5000;
            p.BaudRate = 0;
            // ConcatenateConfig writes the values exactly as set, without clamping.
            Assert.Equal("DisableLogging=No\r\nTimestamping=Yes\r\nInterval=2000000\r\nResize=75\r\nQuality=15\r\nUsbMode=Com\r\n" +
                "Brightness=-3\r\nForceHeight=5000\r\nEncryption=No\r\nBaudRate=0\r\nEnableSerial=No\r\n", Call(f, "ConcatenateConfig"));

            Call(f, "SetDeviceConfig", false);
            // AutoForceHeight and Resize are changed only locally, so GetDeviceConfig has to
            // restore them from the device.
            p.AutoForceHeight = true; p.Resize = ImageResize.No;
            Call(f, "GetDeviceConfig", false);
            Assert.Equal(ImageResize.P75, p.Resize);
            // The read clamps the values: quality 15 becomes 10, interval 2000000 becomes 1000000,
            // brightness -3 becomes 0, force height 5000 becomes 4096, and baud 0 becomes 1.
            Assert.Equal(10, p.Quality);
            Assert.Equal(1000000, p.Interval);
            Assert.Equal(0, p.Brightness);
            Assert.Equal(4096, p.ForceHeight);
            Assert.False(p.AutoForceHeight);
            Assert.Equal(1, p.BaudRate);
        }

        [Theory]
        [InlineData(TimeFormat.PM, 0, "Format=AM", 12, TimeFormat.AM)]
        [InlineData(TimeFormat.AM, 12, "Format=PM", 12, TimeFormat.PM)]
        [InlineData(TimeFormat.AM, 13, "Format=PM", 1, TimeFormat.PM)]
        [InlineData(TimeFormat.H24, 13, "Format=24", 13, TimeFormat.H24)]
        public void TimeIsSentIn12Or24HourFormAndReadBackAsA24HourClock(TimeFormat format, int hour, string formatLine, int sentHour, TimeFormat readFormat)
        {
            var f = NewForm(true);
            Persistent p = Config(f).persistent;
            p.ManualTime = true;
            p.Format = format;
            p.Year = 2031; p.Month = 2; p.Day = 3; p.Hour = hour; p.Minute = 4; p.Second = 5;
            // Hours are sent in 12-hour form when the format is AM or PM. For example, hour 0 is
            // sent as Format=AM, Hour=12, and hour 13 as Format=PM, Hour=1. The first row shows
            // that a PM setting with hour 0 is still sent as AM.
            Assert.Equal(formatLine + "\r\nYear=2031\r\nMonth=2\r\nDay=3\r\nHour=" + sentHour + "\r\nMinute=4\r\nSecond=5\r\n", Call(f, "ConcatenateTime"));

            Call(f, "SetDeviceTime");
            // Setting the hour to 7 first means the read-back must restore the sent value.
            p.Hour = 7;
            Call(f, "GetDeviceTime");
            Assert.Equal(hour, p.Hour);
            // The read-back format follows the 24-hour hour: hour 12 or 13 under AM comes back as
            // PM.
            Assert.Equal(readFormat, p.Format);
        }

        [Fact]
        public void TheTimeDialogKeepsEveryHourIn12And24HourForm()
        {
            var f = NewForm(false);
            Persistent p = Config(f).persistent;
            foreach (TimeFormat format in new[] { TimeFormat.AM, TimeFormat.H24 })
                for (int hour = 0; hour < 24; hour++)
                {
                    // The 12-hour passes use AM for hours 0 to 11 and PM for hours 12 to 23.
                    p.Format = format == TimeFormat.H24 ? format : (hour >= 12 ? TimeFormat.PM : TimeFormat.AM);
                    p.Hour = hour;
                    var dialog = new ConfigureTimeForm();
                    // The dialog goes into the form's field, so SyncTimeWithConfig works on this
                    // instance.
                    Set(f, "configureTimeForm", dialog);
                    Call(f, "SyncTimeWithConfig", true);
                    dialog.SetTimeFormat();
                    dialog.SetTime(p.Hour, p.Minute, p.Second, p.Year, p.Month, p.Day);
                    if (format != TimeFormat.H24)
                        Assert.Equal(hour % 12 == 0 ? 12 : hour % 12, (int)dialog.numericUpDown1.Value);
                    Call(f, "SyncTimeWithConfig", false);
                    // Syncing back from the dialog must give the original 24-hour hour.
                    Assert.Equal(hour, p.Hour);
                    dialog.Dispose();
                }
        }
    }
}
