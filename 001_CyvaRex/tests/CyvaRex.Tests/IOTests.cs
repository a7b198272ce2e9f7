/*
 * Drives ViewImageForm's IO card and remote-command code through its private handlers, against an
 * IO card program and a machine software program that IOStandIns starts once for the whole class.
 * Each test builds a form with its timers stopped and can connect it to the card's port. The test
 * then calls the tick handlers itself, so each step happens exactly when the test says. Outputs
 * ticks the chkOut boxes from a byte, and Inputs reads the card back as "decimal bits" text.
 * Remote puts a row in tbl_remote_command, runs one remote command tick, and returns the row's
 * status before deleting the row.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Messaging;
using System.Net.Sockets;
using System.Windows.Forms;
using MySql.Data.MySqlClient;
using TestKit;
using Xunit;
using static CyvaRex.Tests.FormAccess;

namespace CyvaRex.Tests
{
    /// <summary>The tests' own IO card on /dev/ttyUSB8 and machine software on port 9108.</summary>
    public sealed class IOStandIns : IDisposable
    {
        /// <summary>
        /// The card program gets this path as its argument, and the constructor waits for a file to
        /// appear here, so the file marks a running card; Dispose deletes it.
        /// </summary>
        public const string Port = "/dev/ttyUSB8";
        /// <summary>
        /// Kept as a string because the form's strMachineSoftwarePort field is set from it;
        /// Listening parses it to connect.
        /// </summary>
        public const string MachinePort = "9108";
        readonly Process card, machine;

        public IOStandIns()
        {
            // Five levels up from the test binaries' folder, where the stub programs' Debug builds
            // are expected.
            string stubs = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/");
            card = Start(stubs + "IOCard/bin/Debug/IOCard.exe", Port);
            machine = Start(stubs + "MachineSoftware/bin/Debug/MachineSoftware.exe", MachinePort);
            // Both programs must be up within 15000 ms: the card's port file exists and the
            // machine port accepts a connection; otherwise every test in the class fails here.
            Assert.True(Pump.Until(() => File.Exists(Port) && Listening(), 15000), "stand-ins did not start");
        }

        static Process Start(string exe, string arg)
        {
            // The exe path is quoted so that a folder name with spaces stays one argument to mono.
            return Process.Start(new ProcessStartInfo("mono", "\"" + Path.GetFullPath(exe) + "\" " + arg)
                { UseShellExecute = false, RedirectStandardOutput = true });
        }

        static bool Listening()
        {
            // The connection is closed at once, because it only proves that the port listens; a
            // refusal throws SocketException and means the program is not ready yet.
            try { new TcpClient("localhost", int.Parse(MachinePort)).Close(); return true; }
            catch (SocketException) { return false; }
        }

        public void Dispose()
        {
            // Both programs are killed rather than asked to stop, so the port file is deleted
            // here; otherwise the next run's wait could pass before its own card had started.
            card.Kill();
            machine.Kill();
            File.Delete(Port);
        }
    }

    /// <summary>
    /// xUnit builds one IOStandIns for all tests here and disposes it after the last one; the tests
    /// run one at a time under the assembly's CollectionBehavior.
    /// </summary>
    public class IOTests : IClassFixture<IOStandIns>
    {
        const string Local = "server=localhost;database=infinite;password=YOUR_PASSWORD;username=root";
        static CheckBox Box(object form, string name) { return Get<CheckBox>(form, name); }

        // A form with its timers stopped (the tests drive them) and the tests' stand-ins configured.
        static ViewImageForm NewForm(bool connect)
        {
            var form = new ViewImageForm();
            // With the timers stopped, ticks happen only where a test calls a _Tick handler
            // itself.
            StopTimers(form);
            Set(form, "strMachineSoftwarePort", IOStandIns.MachinePort);
            if (connect)
            {
                // The port and baud lists are filled and Connect is clicked only when connect is
                // true; otherwise the form has no card.
                Get<ComboBox>(form, "lstPorts").Text = IOStandIns.Port;
                Get<ComboBox>(form, "lstBaudrate").Text = "9600";
                Call(form, "btnConnect_Click");
            }
            return form;
        }

        static void Outputs(object form, int value)
        {
            // Bit i of value ticks chkOut i; for example, 0x85 ticks chkOut0, chkOut2 and chkOut7.
            for (int i = 0; i < 8; i++)
                Box(form, "chkOut" + i).Checked = (value >> i & 1) == 1;
        }

        static string Inputs(object form)
        {
            // Read runs first, so the boxes and txtValueIn show the card's present state.
            Call(form, "btnRead_Click");
            string bits = "";
            // Highest bit first, so 133 reads "10000101", the usual way a binary number is
            // written.
            for (int i = 7; i >= 0; i--)
                bits += Box(form, "chkIn" + i).Checked ? "1" : "0";
            return Get<TextBox>(form, "txtValueIn").Text + " " + bits;
        }

        [Fact]
        public void ConnectWriteAndReadBackThroughTheLoopBack()
        {
            using (var form = NewForm(true))
            {
                Assert.Equal("Connected", Get<Label>(form, "lblConnStatus").Text);
                Assert.Equal(IOStandIns.Port, Get<proInfiniteOCR.Config>(form, "config").persistent.IOPort);

                // 0x85 is 128+4+1 = 133; the card echoes the written outputs onto its inputs, so
                // the read gives the same value and the same bits.
                Outputs(form, 0x85);
                Call(form, "btnWrite_Click");
                Assert.Equal("133", Get<TextBox>(form, "txtValueOut").Text);
                Assert.Equal("133 10000101", Inputs(form));

                // Polling reads the inputs on each tick, only while Start Polling is ticked.
                Outputs(form, 0x02);
                Call(form, "btnWrite_Click");
                Box(form, "chkStartPolling").Checked = false;
                // With polling unticked, the tick must not read, so txtValueIn still holds 133
                // although the card now holds 2.
                Call(form, "timerModbusIOCard_Tick");
                Assert.Equal("133", Get<TextBox>(form, "txtValueIn").Text);
                Box(form, "chkStartPolling").Checked = true;
                Call(form, "timerModbusIOCard_Tick");
                Assert.Equal("2", Get<TextBox>(form, "txtValueIn").Text);
            }
        }

        [Fact]
        public void ConnectToAMissingPortSaysNotConnected()
        {
            using (var form = NewForm(false))
            {
                // No such device exists, so Connect fails and the saved IOPort must keep its
                // earlier value.
                Get<ComboBox>(form, "lstPorts").Text = "/dev/ttyUSB99";
                Get<ComboBox>(form, "lstBaudrate").Text = "9600";
                Call(form, "btnConnect_Click");
                Assert.Equal("Not Connected", Get<Label>(form, "lblConnStatus").Text);
                Assert.NotEqual("/dev/ttyUSB99", Get<proInfiniteOCR.Config>(form, "config").persistent.IOPort);
            }
        }

        [Fact]
        public void OutputValueIsTheSumOfTheTickedBits()
        {
            using (var form = NewForm(false))
            {
                // Each single bit is tried alone, so a wrong weight for any one bit shows; 255
                // then checks all eight summed.
                foreach (int value in new[] { 0, 1, 2, 4, 8, 16, 32, 64, 128, 255 })
                {
                    Outputs(form, value);
                    Call(form, "BuildOutputBinary");
                    Assert.Equal(value.ToString(), Get<TextBox>(form, "txtValueOut").Text);
                }
            }
        }

        [Fact]
        public void ProductionButtonsQueueTheirCommandsAndTheLineHidesAfterThreeSeconds()
        {
            using (var form = NewForm(false))
            {
                Dialogs.Expect();
                // The form is shown because a control's Visible reads false while its form is
                // hidden.
                form.Show();
                var line = Get<Label>(form, "lblProductionMessage");
                foreach (var b in new[] { "btnProdSendStart", "btnProdSendStop", "btnProdSendRelease" })
                {
                    Call(form, b + "_Click");
                    Assert.True(line.Visible);
                }
                Assert.Equal("RELEASE Has Been Sent Successfully.", line.Text);

                // 300 millisecond ticks leave the line up; the 301st tick, seen on the next IO
                // card tick, hides it, so the limit is passed only after 300 counts.
                for (int i = 0; i < 300; i++)
                    Call(form, "timerMillis_Tick");
                Call(form, "timerModbusIOCard_Tick");
                Assert.True(line.Visible);
                Call(form, "timerMillis_Tick");
                Call(form, "timerModbusIOCard_Tick");
                Assert.False(line.Visible);
            }
            // The queue may hold earlier messages: ours are the last three.
            var queue = new MessageQueue(@".\private$\command");
            // Receive throws MessageQueueException when nothing arrives within two seconds, which
            // ends the loop once the queue is drained.
            var labels = new List<string>();
            try { while (true) labels.Add(queue.Receive(TimeSpan.FromSeconds(2)).Label); }
            catch (MessageQueueException) { }
            // Release is sent under the label "Unhold", not "RELEASE".
            Assert.Equal(new[] { "START", "STOP", "Unhold" }, labels.Skip(labels.Count - 3));
        }

        // Inserts a remote command row, runs one tick of the remote command timer, and returns the
        // row's status afterwards. A running CyvaRex on the same database would race for the row.
        static string Remote(object form, string command)
        {
            using (var cn = new MySqlConnection(Local))
            {
                cn.Open();
                // Status '1' marks the row as waiting; the tests expect the form to set it to "0"
                // once the command is handled.
                var insert = new MySqlCommand("insert into tbl_remote_command (command, status) values (@command, '1')", cn);
                insert.Parameters.AddWithValue("@command", command);
                insert.ExecuteNonQuery();
                // The new row's key, used to read back its status and to delete only this row.
                long id = insert.LastInsertedId;
                try
                {
                    // Set to 1 before each tick, whatever an earlier command left in it.
                    Set(form, "intPulseStartAllowed", 1);
                    Call(form, "timerRemoteCommand_Tick");
                    var status = new MySqlCommand("select status from tbl_remote_command where id = @id", cn);
                    status.Parameters.AddWithValue("@id", id);
                    return (string)status.ExecuteScalar();
                }
                finally
                {
                    // The finally removes the row even when the tick throws, so a failed test
                    // leaves no pending command for the next test.
                    var delete = new MySqlCommand("delete from tbl_remote_command where id = @id", cn);
                    delete.Parameters.AddWithValue("@id", id);
                    delete.ExecuteNonQuery();
                }
            }
        }

        [Fact]
        public void StartStopAndReleaseRowsSendTheirCodesToTheMachine()
        {
            using (var form = NewForm(true))
            {
                // 0x0B is 8+2+1: bits 0, 1 and 3 are on before Stop.
                Outputs(form, 0x0B);
                Call(form, "btnWrite_Click");

                Assert.Equal("0", Remote(form, "Stop"));
                Assert.Equal("STOPPED", Variables.strMachineSoftwareCommStatus);
                // Stop's pulse: two ticks of the image timer later bits 0 and 1 drop.
                Assert.True(Pump.Until(() => !Get<Timer>(form, "timerImageMgr").Enabled, 5000));
                Assert.True(Variables.boolEnterKeyHeld);
                // Stop's pulse has cleared bits 0 and 1 of 0x0B, leaving only bit 3: 8, or
                // 00001000.
                Assert.Equal("8 00001000", Inputs(form));

                // The clicked-button code decides what Start sends: "101" leads to RUNNING and
                // "202" to RELEASED in the machine status.
                Variables.strWhichStartButtonClicked = "101";
                Assert.Equal("0", Remote(form, "Start"));
                Assert.Equal("RUNNING", Variables.strMachineSoftwareCommStatus);
                Assert.False(Variables.boolEnterKeyHeld);

                Variables.strWhichStartButtonClicked = "202";
                Assert.Equal("0", Remote(form, "Start"));
                Assert.Equal("RELEASED", Variables.strMachineSoftwareCommStatus);
            }
        }

        [Fact]
        public void OpenAndCloseRowsSetOutputZeroAndIsHeld()
        {
            using (var form = NewForm(true))
            {
                // Bit 6 is only ticked, not written; Open writes the boxes with bit 0 set, so the
                // card reads 64+1 = 65.
                Outputs(form, 0x40);
                Assert.Equal("0", Remote(form, "Open"));
                Assert.Equal("65 01000001", Inputs(form));
                // The held label is expected to change only after an IO card tick.
                Call(form, "timerModbusIOCard_Tick");
                Assert.Equal("1", Get<Label>(form, "lblProdIsHeld").Text);

                // Close clears bit 0 again, which leaves 64.
                Assert.Equal("0", Remote(form, "Close"));
                Assert.Equal("64 01000000", Inputs(form));
                Call(form, "timerModbusIOCard_Tick");
                Assert.Equal("0", Get<Label>(form, "lblProdIsHeld").Text);
            }
        }

        [Fact]
        public void MoldPressRowsSetThePressControl()
        {
            using (var form = NewForm(false))
            {
                foreach (var n in new[] { "1", "2", "3" })
                {
                    // Start1 to Start3 and Stop1 to Stop3 enable or disable that press number in
                    // strControlMoldPress.
                    Assert.Equal("0", Remote(form, "Start" + n));
                    Assert.Equal("Enable Press " + n, Variables.strControlMoldPress);
                    Assert.Equal("0", Remote(form, "Stop" + n));
                    Assert.Equal("Disable Press " + n, Variables.strControlMoldPress);
                }
            }
        }

        [Fact]
        public void WithNoCardAndNoMachineOpenStillSetsIsHeldAndTheErrorIsKept()
        {
            using (var form = NewForm(false))
            {
                // Nothing listens on 9107, so the machine connection is refused; with no card
                // connected either, Open must still set the held state.
                Set(form, "strMachineSoftwarePort", "9107");
                Variables.intMachineHeldState = 0;
                Assert.Equal("0", Remote(form, "Open"));
                Assert.Equal(1, Variables.intMachineHeldState);
                // The refusal text is kept in the comm status, not cleared.
                Assert.Contains("refused", Variables.strMachineSoftwareCommStatus, StringComparison.OrdinalIgnoreCase);
            }
        }
    }
}
