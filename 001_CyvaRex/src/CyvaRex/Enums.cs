/*
 * Option-value enums; the first member of each, such as No or Com, is the zero default.
 */
using System.Resources;

namespace CyvaRex
{
    public enum YesNo { No, Yes }
    public enum TimeStamps { No, Yes, Image }
    public enum UsbModes { Com, Flash }
    public enum TimeFormat {AM, PM, H24}
    public enum ImageResize { No, Auto,P75,P67, P50,P33,P25 }
}
