using CyvaRex;

namespace proInfiniteOCR
{
    /// <summary>
    /// The saved settings that 001 reads beyond 004's Persistent, typed by the enums of Enums.cs, with
    /// the defaults that 003's Config.vb gives the same names.
    /// </summary>
    public partial class Persistent
    {
        public YesNo DisableLogging = YesNo.No;
        public TimeStamps Timestamping = TimeStamps.Yes;
        public ImageResize Resize = ImageResize.No;
        public UsbModes UsbMode = UsbModes.Com;
        public YesNo Encryption = YesNo.No;
        public YesNo EnableSerial = YesNo.No;
        public TimeFormat Format = TimeFormat.PM;
    }
}
