/*
 * Holds settings as public fields that carry their default values and no logic. Config keeps
 * device and runtime values and owns one Persistent instance for a second group of options
 * covering serial port, capture, image geometry and queue settings. Persistent is declared
 * partial.
 */
using System;
using System.IO.Ports;

namespace proInfiniteOCR
{
    class Config
    {
        public string Vid = "19AE";
        public bool DeviceHasMemory = false;
        public int PictureCounter = 0;
        public string UserSettingsFolder = String.Empty;

        /// <summary>
        /// Created together with each Config, so persistent is not null unless something assigns
        /// null to it.
        /// </summary>
        public Persistent persistent = new Persistent();
    }

    public partial class Persistent
    {
        public string WindowGeometry = String.Empty;
        public string ComPort = String.Empty;
        public string ImageStore = String.Empty;
        public bool SearchMultiple = false;
        public bool AppendPortName = true;


        public bool WriteConfigOnConnection = true;
        public bool ReadConfigOnConnection = false;
        public bool WriteTimeOnConnection = true;
        public bool SoundOnCapture = true;
        public bool SoundOnFinish = false;
        public bool LargeProgressBar = true;

        /// <summary>
        /// The baud rate here is an int, while IOBoud below keeps its value as a string.
        /// </summary>
        public int BaudRate = 115200;
        public bool ManualTime = false;
        public int Year = 2011;
        public int Month = 1;
        public int Day = 1;
        public int Hour = 12;
        public int Minute = 0;
        public int Second = 0;
        public int Quality = 7;
        public int Interval = 300;
        public int Brightness = 0;
        public int ForceWidth = 1280;
        public int ForceHeight = 1024;
        public int TopMargin = 0;
        public int LeftMargin = 0;
        public int RightFrame = 0;
        public int BottomFrame = 0;
        public int ShiftX = 0;
        public int ShiftY = 0;

        /// <summary>
        /// Each Auto flag matches by name an int field above, such as AutoBrightness with
        /// Brightness.
        /// </summary>
        public bool AutoBrightness = true;
        public bool AutoForceWidth = true;
        public bool AutoForceHeight = true;
        public bool AutoTopMargin = true;
        public bool AutoLeftMargin = true;
        public bool AutoRightFrame = true;
        public bool AutoBottomFrame = true;
        public bool AutoShiftX = true;
        public bool AutoShiftY = true;

        public string IOPort = "COM5";
        public string IOBoud = "9600";
        public bool AutoConnect = false;
        public bool DirectHold = false;
        /// <summary>
        /// A file-system folder, the same one Form1's Files reads, whereas ListenQueuePath uses the
        /// private-queue form that Form1's PushMessage sends to.
        /// </summary>
        public string TalkQueuePath = @"C:\Infinite\Alarm\";
        public string ListenQueuePath = @".\private$\command";
        public string HoldCommandString = "Hold";
        public string UnholdCommandString = "Unhold";

        public bool PushAlarmTextToCloud = true;
    }
}
