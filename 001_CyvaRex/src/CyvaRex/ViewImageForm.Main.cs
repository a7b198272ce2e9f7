/*
 * Reads the saved Persistent settings from XML, connects an MQTT client, fills the image tree and
 * the serial port and baud lists, and may connect the IO card when the form loads. On closing it
 * writes the settings back to the same file. Load, Shown and FormClosing share config, so values
 * the dialogs copy into it are saved when the form closes.
 */
using System;
using System.Configuration;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using System.Xml.Serialization;
using M2Mqtt;
using proInfiniteOCR;

namespace CyvaRex
{
    public partial class ViewImageForm : Form
    {
        private Config config = new Config();

        /// <summary>
        /// Each dialog is created anew whenever it opens, and its Sync method reads its controls,
        /// so that method works only after the dialog exists.
        /// </summary>
        private ApplicationPreferencesForm applicationPreferencesForm;
        private ConfigureVideoForm configureVideoForm;
        private ConfigureTimeForm configureTimeForm;
        private ConfigureVideo2Form configureVideo2Form;

        private GeneralDelegate invoker;

        // Device replies land here (serialPort1_DataReceived); SerialTimeout counts the quiet ticks
        // of the data timer.
        private byte[] ReadBuffer = new byte[8 * 1024 * 1024];
        private int ReadBufferPos = 0;
        private int ReadBufferPosPrev = 0;
        private int SerialTimeout = 0;
        /// <summary>
        /// Holds the remote ID, from 1 to 59999, that SetSelectedImage sets just before it starts
        /// backgroundWorker2.
        /// </summary>
        private int RemoteFile = 0;

        // Image pane state.
        private Bitmap OriginalImage;
        /// <summary>
        /// LoadImage puts the zoom, Origin and Selected_Rectangle back to these starting values
        /// before it fits a new bitmap.
        /// </summary>
        private double ZoomFactor = 1;
        private Point Origin = new Point(0, 0);
        private Rectangle Selected_Rectangle = new Rectangle();

        private long lngMillis = 0;
        private long lngProductionMessageTimeout = 0;
        private int intPulseStart = 0;
        private int intPulseStartAllowed = 0;

        private IOCard mb = new IOCard();

        private MqttClient clientSub;
        private string strMQTTtopic = ConfigurationManager.AppSettings["MqttTopic"];

        public ViewImageForm()
        {
            InitializeComponent();
        }

        private void ViewImageForm_Load(object sender, EventArgs e)
        {
            // The saved settings are shared with proHighlightAlarm, which reads the same file.
            config.UserSettingsFolder = @"C:\ProgramData\Infinite\";
            try
            {
                using (StreamReader reader = new StreamReader(config.UserSettingsFolder + "Settings.xml"))
                    config.persistent = (Persistent)new XmlSerializer(typeof(Persistent)).Deserialize(reader);
            }
            catch (Exception exc)
            {
                lblErrorMessage.Text = exc.Message;
            }

            // Connected before anything can show a message box, inside which timerMultiple may
            // already tick and publish.
            try
            {
                clientSub = new MqttClient(ConfigurationManager.AppSettings["MqttBroker"]);
                // A new GUID is the client ID on each start, so two running copies never give the
                // broker the same ID.
                clientSub.Connect(Guid.NewGuid().ToString());
            }
            catch (Exception exc)
            {
                // If both the settings read and the connect fail, this message replaces the
                // earlier one.
                lblErrorMessage.Text = exc.Message;
            }

            // Must follow the settings read, because the image folder comes from
            // config.persistent.ImageStore.
            LoadImageList();

            lstPorts.Items.AddRange(System.IO.Ports.SerialPort.GetPortNames());
            lstBaudrate.Items.AddRange(new object[] { "9600", "19200", "38400", "57600", "115200", "230400" });
            lstPorts.Text = config.persistent.IOPort;
            lstBaudrate.Text = config.persistent.IOBoud;
            // The connect runs only after the port and baud fields hold the saved values.
            if (config.persistent.AutoConnect)
                ConnectIOCard();
        }

        private void ViewImageForm_Shown(object sender, EventArgs e)
        {
            // The first image was fitted when Load selected it, and a resized pane fits it again.
            UpdateInterface();
        }

        private void ViewImageForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            try
            {
                // The file is overwritten. A failed save only shows a warning and does not cancel
                // the close.
                using (StreamWriter writer = new StreamWriter(config.UserSettingsFolder + "Settings.xml"))
                    new XmlSerializer(typeof(Persistent)).Serialize(writer, config.persistent);
            }
            catch (Exception exc)
            {
                MessageBox.Show(exc.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }
    }
}
