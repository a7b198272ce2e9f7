''' <summary>
''' Holds the application's settings as public fields with default values. Config keeps runtime
''' values such as the picture counter and the user settings folder. It also owns one Persistent
''' instance that groups the remaining options: connection behaviour, sounds, device options, image
''' geometry and a second serial port.
''' </summary>
Public Class Config
	Public Vid As String = "19AE"
	Public DeviceHasMemory As Boolean = False
	Public PictureCounter As Integer = 0
	Public UserSettingsFolder As String = ""
	''' <summary>
	''' A new Persistent is created with each Config, so its defaults apply until they are
	''' overwritten.
	''' </summary>
	Public persistent = new Persistent
	
End Class
Public Class Persistent
   Public WindowGeometry As String = ""
   Public ComPort As String = ""
   Public ImageStore As String = ""
   Public SearchMultiple As Boolean = false
   Public AppendPortName As Boolean = true
   Public WriteConfigOnConnection As Boolean = true
   Public ReadConfigOnConnection As Boolean = false
   Public WriteTimeOnConnection As Boolean = true
   Public SoundOnCapture As Boolean = true
   Public SoundOnFinish As Boolean = false
   Public LargeProgressBar As Boolean  = true
	''' <summary>
	''' Several options are stored as "Yes"/"No" text rather than Booleans, so readers compare
	''' strings.
	''' </summary>
	Public Encryption As String = "No"
	Public UsbModes As String = "Com"
	Public BaudRate As Integer = 115200
	Public EnableSerial As String = "No"
	Public Timestamping As String = "Yes"
	Public ManualTime As Boolean = false
	Public Format As String = "PM"
	''' <summary>
	''' Year through Second hold the parts of one time value as separate integers.
	''' </summary>
	Public Year As Integer = 2018
	Public Month As Integer = 1
	Public Day As Integer = 1
	Public Hour As Integer = 12
	Public Minute As Integer = 0
	Public Second As Integer = 0
	Public DisableLogging As String = "No"
	Public Quality As Integer = 7
	Public Interval As Integer = 300
	Public Resize As String = "No"
	Public Brightness As Integer = 0
	Public ForceWidth As Integer = 1280
	Public ForceHeight As Integer = 1024
	Public TopMargin As Integer = 0
	Public LeftMargin As Integer = 0
	Public RightFrame As Integer = 0
	Public BottomFrame As Integer = 0
	Public ShiftX As Integer = 0
	Public ShiftY As Integer = 0
	''' <summary>
	''' Each Auto flag matches a numeric field above by name, from Brightness to ShiftY, and all
	''' nine default to true.
	''' </summary>
	Public AutoBrightness As Boolean =  true
	Public AutoForceWidth As Boolean = true
	Public AutoForceHeight As Boolean = true
	Public AutoTopMargin As Boolean = true
	Public AutoLeftMargin As Boolean = true
	Public AutoRightFrame As Boolean = true
	Public AutoBottomFrame As Boolean = true
	Public AutoShiftX As Boolean = true
	Public AutoShiftY As Boolean = true
	
	
	''' <summary>
	''' IOBoud is held as text, unlike the integer BaudRate.
	''' </summary>
	Public IOPort As String = "COM5"
	Public IOBoud As String = "9600"
   Public AutoConnect As Boolean 	=  false
   public DirectHold as Boolean = false
End Class
