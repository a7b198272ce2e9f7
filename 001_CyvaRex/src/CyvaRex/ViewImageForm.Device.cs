/*
 * Handles the serial link to the device for the main form. Bytes from the port land in the shared
 * ReadBuffer through serialPort1_DataReceived, which a polling thread raises under Mono. The data
 * timer takes a burst that then stays quiet as a picture the device sent unasked, and stores it.
 * backgroundWorker2 switches that timer off, sends GET PICTURE and collects the reply itself.
 * backgroundWorker1 searches the ports for the device and runs the on-connection steps the
 * preferences select. Worker threads reach the UI through Invoke with GeneralDelegate, whose
 * single object argument is why the UI helpers take an Object state.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.IO.Ports;
using System.Media;
using System.Reflection;
using System.Windows.Forms;

namespace CyvaRex
{
    public partial class ViewImageForm : Form
    {
        // The data timer takes what the device sends unasked (the pictures it captures by itself):
        // once the line has been quiet for QuietTicks ticks, the bytes in ReadBuffer are one picture.
        private System.Windows.Forms.Timer timerData;
        /// <summary>
        /// At the timer's 100 ms interval, 10 quiet ticks mean about one second without new bytes.
        /// </summary>
        private const int QuietTicks = 10;

        // Mono never raises SerialPort.DataReceived: there a thread raises it while the port is open
        // and bytes are waiting.
        private System.Threading.Thread DataPump;

        // ==============

#region Serial data

        private void serialPort1_DataReceived(object sender, SerialDataReceivedEventArgs e)
        {
            try
            {
                // Reads no more than is waiting and no more than fits. When ReadBuffer is full,
                // Count is 0 and the bytes stay in the port.
                int Count = Math.Min(serialPort1.BytesToRead, ReadBuffer.Length - ReadBufferPos);
                // Read may return fewer bytes than requested, so the position moves by the count
                // it returns.
                if (Count > 0)
                    ReadBufferPos += serialPort1.Read(ReadBuffer, ReadBufferPos, Count);
            }
            catch (Exception)
            {
                // The port was closed while the bytes were read: nothing is left to take.
            }
        }

        private void StartDataPump()
        {
            // Type.GetType("Mono.Runtime") is null outside Mono, so there the port's own event is
            // used. A non-null DataPump means the thread already runs, so it is started at most
            // once per form.
            if (Type.GetType("Mono.Runtime") == null || DataPump != null)
                return;

            // Reflection finds SerialPort's non-public
            // OnDataReceived(SerialDataReceivedEventArgs), whose invocation raises DataReceived
            // for the handlers. It also builds one args object for SerialData.Chars through its
            // non-public constructor. Both are reused on every turn.
            MethodInfo Raise = typeof(SerialPort).GetMethod("OnDataReceived", BindingFlags.NonPublic | BindingFlags.Instance, null, new Type[] { typeof(SerialDataReceivedEventArgs) }, null);
            object Args = Activator.CreateInstance(typeof(SerialDataReceivedEventArgs), BindingFlags.NonPublic | BindingFlags.Instance, null, new object[] { SerialData.Chars }, null);

            // serialPort1 is read on every turn, since CloseSerial may replace the object.
            DataPump = new System.Threading.Thread(() =>
            {
                // The loop ends once the form is disposed.
                while (!IsDisposed)
                {
                    try
                    {
                        SerialPort Port = serialPort1;
                        // Polls every 10 ms while nothing is waiting. Any exception, such as the
                        // port closing between the two checks, also waits 10 ms and tries again.
                        if (Port.IsOpen && Port.BytesToRead > 0)
                            Raise.Invoke(Port, new object[] { Args });
                        else
                            System.Threading.Thread.Sleep(10);
                    }
                    catch (Exception)
                    {
                        System.Threading.Thread.Sleep(10);
                    }
                }
            });
            // A background thread, so it does not keep the process alive on its own.
            DataPump.IsBackground = true;
            DataPump.Start();
        }

        private void EnableDataTimer(Object state)
        {
            if (timerData == null)
            {
                // Created on first use and added to components, so it is disposed with the form.
                timerData = new System.Windows.Forms.Timer(components);
                timerData.Interval = 100;
                timerData.Tick += new EventHandler(timerData_Tick);
            }
            // state is a boxed bool because GeneralDelegate passes one object. backgroundWorker2
            // turns the timer off for a requested picture and back on after it.
            timerData.Enabled = (bool)state;
        }

        private void timerData_Tick(object sender, EventArgs e)
        {
            try
            {
                // Nothing has been received, so there is nothing to time and no quiet tick is
                // counted.
                if (ReadBufferPos == 0)
                    return;

                // ReadBufferPosPrev holds the position seen on the previous tick; a difference
                // means bytes came in since then.
                if (ReadBufferPos != ReadBufferPosPrev)
                {
                    // Still arriving: the quiet count starts again.
                    ReadBufferPosPrev = ReadBufferPos;
                    SerialTimeout = 0;
                    // The bar advances one step per busy tick, capped at Maximum so this call
                    // stays within the bar's range.
                    SetProgress(Math.Min(toolStripProgressBar1.Value + 1, toolStripProgressBar1.Maximum));
                    return;
                }

                // Counts consecutive quiet ticks. E.g. once bytes stop, ticks 1 to 9 return here,
                // and the 10th, about a second after the last byte, copies the ReadBufferPos bytes
                // out as one picture.
                if (++SerialTimeout < QuietTicks)
                    return;

                byte[] Picture = new byte[ReadBufferPos];
                Array.Copy(ReadBuffer, Picture, ReadBufferPos);
                // The shared counters are reset before the picture is handled, so the buffer
                // starts empty for the next burst even if storing fails.
                SerialTimeout = 0;
                ReadBufferPos = 0;
                ReadBufferPosPrev = 0;
                SetProgress(0);

                // Only a JPEG file is a captured picture; stray bytes (a late reply) are dropped.
                if (Picture.Length >= 2 && Picture[0] == 0xFF && Picture[1] == 0xD8)
                    StorePicture(Picture);
                else
                    toolStripStatusLabel1.Text = "Unexpected data from " + serialPort1.PortName + " dropped";
            }
            catch (Exception oEx)
            {
                // Errors are shown in the form's error label and appended, with a timestamp, to a
                // log file. A failed append is ignored.
                lblErrorMessage.Text = oEx.Message + " " + oEx.StackTrace;
                try { File.AppendAllText(@"C:\Infinite\err.txt", DateTime.Now.ToString("yyyy-MM-dd_HH:mm:ss:ff") + oEx.Message + " " + oEx.StackTrace + "\n"); } catch { }
            }
        }

        private void SetProgress(Object state)
        {
            // state must be a boxed int within the bar's Minimum..Maximum, since the Value setter
            // throws otherwise. The callers here cap it at Maximum.
            toolStripProgressBar1.Value = (int)state;
        }

        #endregion

        // ==============

#region Pictures

        private void CreateNodeStructure(Object state)
        {
            try
            {
                // Count is the number of pictures on the device. 0 only empties the remote list,
                // which is how the disconnect handler uses it.
                int Count = (int)state;

                // Tag holds the picture's number on the device, which SetSelectedImage fetches. The
                // text is zero-padded because the tree is sorted by text.
                treeView1.BeginUpdate();
                // Nodes[1] is the remote-picture root, and its children are rebuilt from scratch.
                // E.g. Count 3 gives "Picture 00001" to "Picture 00003" with Tags "1" to "3".
                treeView1.Nodes[1].Nodes.Clear();
                for (int i = 1; i <= Count; i++)
                {
                    TreeNode tn = new TreeNode("Picture " + i.ToString("00000"));
                    tn.Tag = i.ToString();
                    treeView1.Nodes[1].Nodes.Add(tn);
                }
                // Pairs with BeginUpdate above, so the tree repaints once after all nodes are
                // added.
                treeView1.EndUpdate();
                treeView1.Nodes[1].Expand();

                toolStripStatusLabel1.Text = Count.ToString() + " pictures on the device";
                UpdateInterface();
            }

            catch (Exception exc)
            {
                // Errors are reported in a message box instead of reaching the caller.
                MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        /// <summary>
        /// Saves a snapshot or a captured picture into the image store, named by date and time (and
        /// port), reloads the lists and shows it. Runs on the UI thread.
        /// </summary>
        private void StorePicture(Object state)
        {
            // Names have one-second resolution. E.g. with AppendPortName, port /dev/ttyUSB0 adds
            // _ttyUSB0, as Path.GetFileName keeps only the last path part.
            string Name = DateTime.Now.ToString("yyyy-MM-dd_HH-mm-ss");
            if (config.persistent.AppendPortName)
                Name += "_" + Path.GetFileName(serialPort1.PortName);
            string Unique = Name;
            // Clashes get _2, _3 and so on until a free name is found, so two pictures taken in
            // the same second do not overwrite each other. ImageStore is joined by plain
            // concatenation, so it must end with a path separator.
            for (int i = 2; File.Exists(config.persistent.ImageStore + Unique + ".jpg"); i++)
                Unique = Name + "_" + i.ToString();
            string FileName = config.persistent.ImageStore + Unique + ".jpg";

            // state holds the JPEG bytes as received, and they are written unchanged.
            File.WriteAllBytes(FileName, (byte[])state);
            if (config.persistent.SoundOnCapture)
                SystemSounds.Asterisk.Play();

            // The reload empties Remote Images: the counter fills it again, with the new picture.
            LoadImageList();
            // Selects the node of the new file in the local list, Nodes[0], matched by its file
            // name.
            foreach (TreeNode tn in treeView1.Nodes[0].Nodes)
                if (tn.Text == Unique + ".jpg")
                    treeView1.SelectedNode = tn;
            // The remote list can be refilled only while the port is open; otherwise it stays
            // empty after the reload.
            if (serialPort1.IsOpen)
                GetPictureCounter();
            toolStripStatusLabel1.Text = "Picture saved as " + FileName;
        }

        /// <summary>Shows a remote picture, which is not saved. Runs on the UI thread.</summary>
        private void ShowPicture(Object state)
        {
            // The previous image is released before the new one is decoded.
            UnloadImage();
            using (MemoryStream ms = new MemoryStream((byte[])state))
            using (Image Picture = Image.FromStream(ms))
                OriginalImage = new Bitmap(Picture);
            // Sizing, repainting and UpdateInterface run only after OriginalImage holds the new
            // picture.
            FitToScreen();
            panel1.Invalidate();
            UpdateInterface();
        }

        #endregion

        // ==============

#region Connection and transfers

        private void ConnectDevice()
        {
            try
            {
                // A search starts only while the port is closed and backgroundWorker1 is idle, so
                // Connect during a search or while connected does nothing.
                if (!serialPort1.IsOpen && !backgroundWorker1.IsBusy)
                    SearchDevice();
            }

            catch (Exception exc)
            {
                MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        private void backgroundWorker1_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                // The port of the last connection first, then, when the preferences ask for it, the
                // others.
                List<string> Ports = new List<string>();
                // E.g. saved port COM3 with ports COM1 and COM3 present gives the order COM3,
                // COM1. Without SearchMultiple only the saved port is tried, and an empty setting
                // leaves nothing to try.
                if (config.persistent.ComPort != string.Empty)
                    Ports.Add(config.persistent.ComPort);
                if (config.persistent.SearchMultiple)
                    foreach (string Port in SerialPort.GetPortNames())
                        if (!Ports.Contains(Port))
                            Ports.Add(Port);

                bool Found = false;
                foreach (string Port in Ports)
                {
                    toolStripStatusLabel1.Text = "Searching for the device on port " + Port;
                    try
                    {
                        // A port that cannot be opened is skipped, with the reason shown in the
                        // status bar.
                        serialPort1.PortName = Port;
                        serialPort1.Open();
                    }
                    catch (Exception oEx)
                    {
                        toolStripStatusLabel1.Text = "Cannot open port " + Port + ".  " + oEx.Message;
                        continue;
                    }
                    // Started once a port is open, so under Mono incoming bytes reach
                    // serialPort1_DataReceived during the probe. Later calls return at once.
                    StartDataPump();

                    // A port counts as the device only if GetDeviceVid returns true; otherwise it
                    // is closed before the next one is tried.
                    if (GetDeviceVid())
                    {
                        Found = true;
                        break;
                    }
                    CloseSerial();
                }

                if (Found)
                {
                    // The found port is saved, so the next search tries it first.
                    config.persistent.ComPort = serialPort1.PortName;
                    GetDevicePid();
                    // Writing the configuration takes precedence; it is read only when writing is
                    // not chosen. The clock is written regardless of that choice.
                    if (config.persistent.WriteConfigOnConnection)
                        SetDeviceConfig(false);
                    else if (config.persistent.ReadConfigOnConnection)
                        GetDeviceConfig(false);
                    if (config.persistent.WriteTimeOnConnection)
                        SetDeviceTime();
                    // The picture counter is read last so the status line can include it.
                    GetPictureCounter();
                    toolStripStatusLabel1.Text = "Connected to the device on port " + serialPort1.PortName + " (" + config.PictureCounter.ToString() + " pictures)";
                }
                else
                {
                    // E.g. no saved port with SearchMultiple off gives "No device found: no port
                    // to search".
                    toolStripStatusLabel1.Text = "No device found" + (Ports.Count > 0 ? " on " + string.Join(", ", Ports.ToArray()) : ": no port to search");
                }

                UpdateInterface();
            }

            catch (Exception oEx)
            {
                // A failure anywhere in the search or the on-connection steps closes the port, so
                // the form returns to the unconnected state.
                MessageBox.Show(oEx.Message + "\n" + oEx.StackTrace, "Error",
                    MessageBoxButtons.OK, MessageBoxIcon.Warning);
                CloseSerial();
                UpdateInterface();
            }
        }

        private void backgroundWorker2_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                // RemoteFile 0 takes a snapshot, which is saved; another number fetches that stored
                // picture, which is shown.
                if (serialPort1.IsOpen == true)
                {
                    if (RemoteFile == 0)
                        toolStripStatusLabel1.Text = "Taking a snapshot on " + serialPort1.PortName;
                    else
                        toolStripStatusLabel1.Text = "Getting picture " + RemoteFile.ToString() + " from " + serialPort1.PortName;
                    // Invoke waits until the data timer is stopped, so the reply is not taken for
                    // a picture the device sent unasked.
                    invoker = new GeneralDelegate(EnableDataTimer);
                    this.Invoke(invoker, new object[] { false });
                    this.Invoke(new GeneralDelegate(SetProgress), new object[] { 0 });

                    // The shared buffer is emptied before the command, so only the reply is
                    // collected.
                    ReadBufferPos = 0;

                    // Stale bytes in both directions are dropped before the command is written.
                    serialPort1.DiscardInBuffer();
                    serialPort1.DiscardOutBuffer();
                    serialPort1.Write("GET PICTURE " + RemoteFile.ToString());

                    // Reads until the device goes quiet, as for GET CONFIG; the progress bar moves on
                    // every poll.
                    int i = 0;
                    int Progress = 0;
                    ReadBufferPosPrev = 0;
                    // Every 100 ms, new bytes reset the quiet count i, and 11 unchanged polls in a
                    // row (about 1.1 s) end the loop. This also ends it when the device never
                    // answers, leaving ReadBufferPos at 0.
                    while (true)
                    {
                        System.Threading.Thread.Sleep(100);
                        Progress = Math.Min(Progress + 1, toolStripProgressBar1.Maximum);
                        // BeginInvoke does not wait for the UI thread, so polling keeps its pace
                        // of about 100 ms.
                        this.BeginInvoke(new GeneralDelegate(SetProgress), new object[] { Progress });
                        if (ReadBufferPos != ReadBufferPosPrev)
                        {
                            i = 0;
                            ReadBufferPosPrev = ReadBufferPos;
                        }
                        else
                        {
                            i++;
                            if (i > 10)
                                break;
                        }
                    }

                    if (ReadBufferPos > 0)
                    {
                        // A copy is taken because ReadBuffer is reused; the bar is set full before
                        // the result is handled.
                        byte[] Picture = new byte[ReadBufferPos];
                        Array.Copy(ReadBuffer, Picture, ReadBufferPos);
                        this.Invoke(new GeneralDelegate(SetProgress), new object[] { toolStripProgressBar1.Maximum });

                        if (RemoteFile == 0)
                        {
                            // Invoke waits until the UI thread has stored or shown the picture, so
                            // the counters are reset and the timer restarted only afterwards.
                            this.Invoke(new GeneralDelegate(StorePicture), new object[] { Picture });
                        }
                        else
                        {
                            this.Invoke(new GeneralDelegate(ShowPicture), new object[] { Picture });
                            toolStripStatusLabel1.Text = "Picture " + RemoteFile.ToString() + " read from " + serialPort1.PortName;
                        }
                        if (config.persistent.SoundOnFinish)
                            SystemSounds.Beep.Play();
                    }
                    else
                    {
                        this.Invoke(new GeneralDelegate(SetProgress), new object[] { 0 });
                        toolStripStatusLabel1.Text = "No data received!";
                        MessageBox.Show("No data received!", "Error",
                            MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }

                    // The counters are reset before the timer is switched back on, so the timer
                    // does not treat this reply as a new burst.
                    SerialTimeout = 0;
                    ReadBufferPos = 0;
                    ReadBufferPosPrev = 0;
                    invoker = new GeneralDelegate(EnableDataTimer);
                    this.Invoke(invoker, new object[] { true });
                }
                else
                {
                    toolStripStatusLabel1.Text = "Port " + serialPort1.PortName + " is not open!";
                    MessageBox.Show("Port " + serialPort1.PortName + " is not open!", "Error",
                        MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }

            catch (Exception oEx)
            {
                MessageBox.Show(oEx.Message + "\n" + oEx.StackTrace, "Error",
                    MessageBoxButtons.OK, MessageBoxIcon.Warning);
                // On error the port is closed and the interface updated, as in the search worker.
                CloseSerial();
                UpdateInterface();
            }
        }

        #endregion

        // ==============

#region Device menu and toolbar

        private void menuConnect_Click(object sender, EventArgs e)
        {
            // Each menu handler wraps its action in a try, so an error becomes a message box
            // instead of an unhandled exception.
            try
            {
                ConnectDevice();
            }

            catch (Exception exc)
            {
                MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        private void menuDisconnect_Click(object sender, EventArgs e)
        {
            try
            {
                // The remote pictures go with the connection.
                CreateNodeStructure(0);
                // The port is closed after the remote list is cleared; UpdateInterface then
                // reflects the closed port.
                CloseSerial();
                UpdateInterface();
            }

            catch (Exception exc)
            {
                MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        private void menuSnapshot_Click(object sender, EventArgs e)
        {
            try
            {
                TakeSnapshot();
            }

            catch (Exception exc)
            {
                MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        private void counterToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                GetPictureCounter();
            }

            catch (Exception exc)
            {
                MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        private void deviceConfigurationToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                DeviceConfiguration();
            }

            catch (Exception exc)
            {
                MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        private void toolStripButton9_Click(object sender, EventArgs e)
        {
            // The toolbar buttons reuse the menu handlers, so both paths share the same checks and
            // error reporting.
            menuConnect_Click(sender, e);
        }

        private void toolStripButton11_Click(object sender, EventArgs e)
        {
            menuSnapshot_Click(sender, e);
        }

        #endregion
    }
}
