/*
 * Runs a command-and-reply exchange with a device over serialPort1 and keeps config in step with
 * it. Each exchange method checks that the port is open and pauses the data timer through Invoke.
 * It then writes an ASCII command such as GET VID or SET CONFIG and polls ReadBuffer and
 * ReadBufferPos, which are filled outside these methods, with 100 ms sleeps until a reply arrives
 * or the wait ends. Replies are parsed into config, and the shared counters SerialTimeout,
 * ReadBufferPos and ReadBufferPosPrev are zeroed before the timer resumes. ConcatenateConfig and
 * ConcatenateTime build the key=value payloads for the SET commands in the formats the GET parsers
 * accept. Exceptions in the exchange methods close the port through CloseSerial, which replaces
 * the port object when closing fails.
 */
using System;
using System.Configuration;
using System.Data;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace CyvaRex
{
    public partial class ViewImageForm : Form
    {
        /// <summary>
        /// This function discovers if the device on the first port that is got a response is the LanleVan device or not.
        /// </summary>
        /// <returns>True if the LanleVan device is found.</returns>
        private bool GetDeviceVid()
        {
            try
            {
                // Starts false, so every path without a matching identity returns false, including
                // no reply and a reply that is too short.
                bool IsDeviceFound = false;

                if (serialPort1.IsOpen == true)
                {
                    // The data timer is paused on the form's thread while the reply is awaited. It
                    // is resumed at the end of this branch, after the shared counters are zeroed.
                    invoker = new GeneralDelegate(EnableDataTimer);
                    this.Invoke(invoker, new object[] { false });

                    // ReadBufferPos is advanced outside this method as bytes arrive. Zeroing it
                    // first means any nonzero value seen in the wait loop comes from this
                    // command's reply.
                    ReadBufferPos = 0;

                    // Both driver buffers are emptied so that stale bytes from an earlier exchange
                    // are not read as this reply.
                    serialPort1.DiscardInBuffer();
                    serialPort1.DiscardOutBuffer();
                    serialPort1.Write("GET VID");

                    // Polls every 100 ms for up to 30 rounds, about 3 seconds, and stops as soon
                    // as the first byte is counted. It does not wait for the rest of the reply.
                    int i = 0;
                    while (i++ < 30 && ReadBufferPos == 0)
                        System.Threading.Thread.Sleep(100);

                    // Only the first four received bytes are compared with config.Vid and anything
                    // after them is ignored. Fewer than four bytes is reported as no response.
                    if (ReadBufferPos >= 4)
                    {
                        if (ReadBuffer[0] == config.Vid[0] &&
                            ReadBuffer[1] == config.Vid[1] &&
                            ReadBuffer[2] == config.Vid[2] &&
                            ReadBuffer[3] == config.Vid[3])
                        {
                            IsDeviceFound = true;
                        }
                        else
                        {
                            toolStripStatusLabel1.Text = "Wrong response on port " + serialPort1.PortName;
                        }
                    }
                    else
                    {
                        toolStripStatusLabel1.Text = "No response on port " + serialPort1.PortName;
                    }

                    // Zeroing the counters before the timer resumes gives the timer an empty
                    // buffer instead of the reply this method has already consumed.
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

                return IsDeviceFound;
            }
            catch (Exception oEx)
            {
                // Any exception, such as an I/O error on write, closes the port, refreshes the
                // interface and reports the device as not found.
                MessageBox.Show(oEx.Message + "\n" + oEx.StackTrace, "Error",
                    MessageBoxButtons.OK, MessageBoxIcon.Warning);
                CloseSerial();
                UpdateInterface();
                return false;
            }
        }

private void GetDevicePid()
{
	try
	{
		if (serialPort1.IsOpen == true)
		{
			toolStripStatusLabel1.Text = "Getting PID from " + serialPort1.PortName;
			invoker = new GeneralDelegate(EnableDataTimer);
			this.Invoke(invoker, new object[] { false });

			ReadBufferPos = 0;

			serialPort1.DiscardInBuffer();
			serialPort1.DiscardOutBuffer();
			serialPort1.Write("GET PID");

			int i = 0;
			while (i++ < 30 && ReadBufferPos == 0)
				System.Threading.Thread.Sleep(100);
			
			// Only the fourth byte is examined: '0' marks the device as having no memory, and any
			// other character marks it as having memory. A reply shorter than four bytes leaves
			// DeviceHasMemory unchanged, yet the status below still reports that the PID was read.
			if (ReadBufferPos >= 4)
			{
				if (ReadBuffer[3] == '0')
					config.DeviceHasMemory = false;
				else
					config.DeviceHasMemory = true;
			}
			
			toolStripStatusLabel1.Text = "PID read from " + serialPort1.PortName;	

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
		// There is no return value here, so a failure shows only as a closed port and the message
		// box.
		MessageBox.Show(oEx.Message + "\n" + oEx.StackTrace, "Error",
			MessageBoxButtons.OK, MessageBoxIcon.Warning);
		CloseSerial();
		UpdateInterface();
	}
}

private void SetDeviceConfig(bool StoreDefaults)
{
	try
	{
		// Update the device configuration from a config variable
		if (serialPort1.IsOpen == true)
		{
			toolStripStatusLabel1.Text = "Sending configuration to " + serialPort1.PortName;
			invoker = new GeneralDelegate(EnableDataTimer);
			this.Invoke(invoker, new object[] { false });

			// The payload length in characters precedes the payload. For example, a 120-character
			// payload is sent as "SET CONFIG 120 " followed by the 120 characters. StoreDefaults
			// changes only the verb to SET DEFAULT. If ConcatenateConfig fails, it returns an
			// empty string and "SET CONFIG 0 " is sent.
			string Str = ConcatenateConfig();
			if (StoreDefaults)
			{
				serialPort1.Write("SET DEFAULT " + Str.Length.ToString() + " " + Str);
			}
			else
			{
				serialPort1.Write("SET CONFIG " + Str.Length.ToString() + " " + Str);
			}
			// No reply is read; the method simply pauses 500 ms. Anything the device sent back in
			// that time is then discarded when the counters are zeroed.
			System.Threading.Thread.Sleep(500);

			toolStripStatusLabel1.Text = "Configuration sent to " + serialPort1.PortName;	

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
		CloseSerial();
		UpdateInterface();
	}
}

private void GetDeviceConfig(bool LoadDefaults)
{
	try
	{
		// Update the device configuration to a config variable
		if (serialPort1.IsOpen == true)
		{
			toolStripStatusLabel1.Text = "Getting configuration from " + serialPort1.PortName;
			invoker = new GeneralDelegate(EnableDataTimer);
			this.Invoke(invoker, new object[] { false });

			ReadBufferPos = 0;

			serialPort1.DiscardInBuffer();
			serialPort1.DiscardOutBuffer();
			if (LoadDefaults)
			{
				serialPort1.Write("GET DEFAULT");
			}
			else
			{
				serialPort1.Write("GET CONFIG");
			}

			// Unlike the first-byte wait in GetDeviceVid, this loop waits for the reply to finish.
			// Every 100 ms it compares ReadBufferPos with the last seen value, resets the idle
			// count if the value changed, and stops after 11 idle polls in a row. A reply that
			// streams for 2 s ends the loop about 1.1 s after its last byte, and no reply ends it
			// after about 1.1 s. There is no overall limit while bytes keep arriving.
			int i = 0;
			ReadBufferPosPrev = 0;
			while (true)
			{
				System.Threading.Thread.Sleep(100);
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

			// A final byte of value 26 is dropped before the text is decoded, so it does not end
			// up in the last value.
			if (ReadBufferPos > 0)
				if ((ReadBuffer[ReadBufferPos - 1]) == 26)
					ReadBufferPos--;

			
			if (ReadBufferPos > 0)
			{
				string line = System.Text.Encoding.ASCII.GetString(ReadBuffer, 0, ReadBufferPos);
				// Lines are split on '\n' only; the '\r' of a CRLF ending is removed by the Trim
				// calls below.
				string[] lines = line.Split('\n');

				foreach (string lineElement in lines)
				{
					// Only the text before the first '=' and between the first and second '=' is
					// used. Lines without '=', such as blank lines, are skipped.
					string[] elements = lineElement.Split('=');

					if (elements.Length < 2)
						continue;

					string Element = elements[0].Trim();
					string Value = elements[1].Trim();
				
					// Keys and enumerated values match regardless of case. An unknown key is
					// ignored, and an unrecognised value leaves that setting unchanged.
					if (Element.ToLower() == "DisableLogging".ToLower())
					{
						if (Value.ToLower() == "No".ToLower())
							config.persistent.DisableLogging = YesNo.No;
						else if (Value.ToLower() == "Yes".ToLower())
							config.persistent.DisableLogging = YesNo.Yes;
					}
					else if (Element.ToLower() == "Timestamping".ToLower())
					{
						if (Value.ToLower() == "No".ToLower())
							config.persistent.Timestamping = TimeStamps.No;
						else if (Value.ToLower() == "Yes".ToLower())
							config.persistent.Timestamping = TimeStamps.Yes;
						else if (Value.ToLower() == "Image".ToLower())
							config.persistent.Timestamping = TimeStamps.Image;
					}
					else if (Element.ToLower() == "Interval".ToLower())
					{
						int Temp;
						// A value that fails to parse is ignored, and a parsed value is clamped.
						// For example, Interval=-5 becomes 0 and Interval=2000000 becomes 1000000.
						if (Int32.TryParse(Value, out Temp))
							config.persistent.Interval = Math.Max(Math.Min(Temp, 1000000), 0);
					}
					else if (Element.ToLower() == "Resize".ToLower())
					{
						// The bare numbers map to the P-prefixed enum members, the inverse of
						// TrimStart('P') in ConcatenateConfig, so "Resize=75" becomes P75 and is
						// sent back as "75".
						if (Value.ToLower() == "No".ToLower())
							config.persistent.Resize = ImageResize.No;
						else if (Value.ToLower() == "Auto".ToLower())
							config.persistent.Resize = ImageResize.Auto;
						else if (Value.ToLower() == "75".ToLower())
							config.persistent.Resize = ImageResize.P75;
						else if (Value.ToLower() == "67".ToLower())
							config.persistent.Resize = ImageResize.P67;
						else if (Value.ToLower() == "50".ToLower())
							config.persistent.Resize = ImageResize.P50;
						else if (Value.ToLower() == "33".ToLower())
							config.persistent.Resize = ImageResize.P33;
						else if (Value.ToLower() == "25".ToLower())
							config.persistent.Resize = ImageResize.P25;
					}
					else if (Element.ToLower() == "Quality".ToLower())
					{
						int Temp;
						// Quality is kept within 1..10, so Quality=0 becomes 1 and Quality=15
						// becomes 10.
						if (Int32.TryParse(Value, out Temp))
							config.persistent.Quality = Math.Max(Math.Min(Temp, 10), 1);
					}
					else if (Element.ToLower() == "UsbMode".ToLower())
					{
						if (Value.ToLower() == "Com".ToLower())
							config.persistent.UsbMode = UsbModes.Com;
						else if (Value.ToLower() == "Flash".ToLower())
							config.persistent.UsbMode = UsbModes.Flash;
					}
					else if (Element.ToLower() == "Brightness".ToLower())
					{
						int Temp;
						if (Int32.TryParse(Value, out Temp))
							config.persistent.Brightness = Math.Max(Math.Min(Temp, 255), 0);
					}
					else if (Element.ToLower() == "ForceWidth".ToLower())
					{
						// An explicit value clears its Auto flag, so ConcatenateConfig sends this
						// value back on the next SET. The same holds for the height, margin, frame
						// and shift keys below. ForceHeight may go up to 4096 and the others up to
						// 1920.
						int Temp;
						if (Int32.TryParse(Value, out Temp))
						{
							config.persistent.ForceWidth = Math.Max(Math.Min(Temp, 1920), 0);
							config.persistent.AutoForceWidth = false;
						}
					}
					else if (Element.ToLower() == "ForceHeight".ToLower())
					{
						int Temp;
						if (Int32.TryParse(Value, out Temp))
						{
							config.persistent.ForceHeight = Math.Max(Math.Min(Temp, 4096), 0);
							config.persistent.AutoForceHeight = false;
						}
					}
					else if (Element.ToLower() == "TopMargin".ToLower())
					{
						int Temp;
						if (Int32.TryParse(Value, out Temp))
						{
							config.persistent.TopMargin = Math.Max(Math.Min(Temp, 1920), 0);
							config.persistent.AutoTopMargin = false;
						}
					}
					else if (Element.ToLower() == "LeftMargin".ToLower())
					{
						int Temp;
						if (Int32.TryParse(Value, out Temp))
						{
							config.persistent.LeftMargin = Math.Max(Math.Min(Temp, 1920), 0);
							config.persistent.AutoLeftMargin = false;
						}
					}
					else if (Element.ToLower() == "RightFrame".ToLower())
					{
						int Temp;
						if (Int32.TryParse(Value, out Temp))
						{
							config.persistent.RightFrame = Math.Max(Math.Min(Temp, 1920), 0);
							config.persistent.AutoRightFrame = false;
						}
					}
					else if (Element.ToLower() == "BottomFrame".ToLower())
					{
						int Temp;
						if (Int32.TryParse(Value, out Temp))
						{
							config.persistent.BottomFrame = Math.Max(Math.Min(Temp, 1920), 0);
							config.persistent.AutoBottomFrame = false;
						}
					}
					else if (Element.ToLower() == "ShiftX".ToLower())
					{
						int Temp;
						if (Int32.TryParse(Value, out Temp))
						{
							config.persistent.ShiftX = Math.Max(Math.Min(Temp, 1920), 0);
							config.persistent.AutoShiftX = false;
						}
					}
					else if (Element.ToLower() == "ShiftY".ToLower())
					{
						int Temp;
						if (Int32.TryParse(Value, out Temp))
						{
							config.persistent.ShiftY = Math.Max(Math.Min(Temp, 1920), 0);
							config.persistent.AutoShiftY = false;
						}
					}
					else if (Element.ToLower() == "Encryption".ToLower())
					{
						if (Value.ToLower() == "No".ToLower())
							config.persistent.Encryption = YesNo.No;
						else if (Value.ToLower() == "Yes".ToLower())
							config.persistent.Encryption = YesNo.Yes;
					}
					else if (Element.ToLower() == "BaudRate".ToLower())
					{
						int Temp;
						// Zero or negative baud rates become 1.
						if (Int32.TryParse(Value, out Temp))
							config.persistent.BaudRate = Math.Max(Math.Min(Temp, 1073741824), 1);
					}
					else if (Element.ToLower() == "EnableSerial".ToLower())
					{
						if (Value.ToLower() == "No".ToLower())
							config.persistent.EnableSerial = YesNo.No;
						else if (Value.ToLower() == "Yes".ToLower())
							config.persistent.EnableSerial = YesNo.Yes;
					}
				}


				toolStripStatusLabel1.Text = "Configuration read from " + serialPort1.PortName;	
			}
			else
			{
				// An empty reply, counted after the trailing byte is removed, leaves config
				// untouched and is reported to the user.
				toolStripStatusLabel1.Text = "No data received!";	
				MessageBox.Show("No data received!", "Error",
					MessageBoxButtons.OK, MessageBoxIcon.Error);
			}

       
			// The counters are zeroed whether or not data arrived, and then the data timer
			// resumes.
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
		CloseSerial();
		UpdateInterface();
	}
}

private void SetDeviceTime()
{
	try
	{
		// Update the device time
		if (serialPort1.IsOpen == true)
		{
			toolStripStatusLabel1.Text = "Sending time and date to " + serialPort1.PortName;
			invoker = new GeneralDelegate(EnableDataTimer);
			this.Invoke(invoker, new object[] { false });

			string Str = ConcatenateTime();
			serialPort1.Write("SET TIME " + Str.Length.ToString() + " " + Str);
			System.Threading.Thread.Sleep(500);

			toolStripStatusLabel1.Text = "Time and date sent to " + serialPort1.PortName;	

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
		CloseSerial();
		UpdateInterface();
	}
}

private void GetDeviceTime()
{
	try
	{
		if (serialPort1.IsOpen == true)
		{
			toolStripStatusLabel1.Text = "Getting time and date from " + serialPort1.PortName;
			invoker = new GeneralDelegate(EnableDataTimer);
			this.Invoke(invoker, new object[] { false });

			ReadBufferPos = 0;

			serialPort1.DiscardInBuffer();
			serialPort1.DiscardOutBuffer();
			serialPort1.Write("GET TIME");

			// Uses the same idle-based wait as GetDeviceConfig and ends after about 1.1 s with no
			// new bytes.
			int i = 0;
			ReadBufferPosPrev = 0;
			while (true)
			{
				System.Threading.Thread.Sleep(100);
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
				if ((ReadBuffer[ReadBufferPos - 1]) == 26)
					ReadBufferPos--;

			
			if (ReadBufferPos > 0)
			{
				string line = System.Text.Encoding.ASCII.GetString(ReadBuffer, 0, ReadBufferPos);
				string[] lines = line.Split('\n');

				foreach (string lineElement in lines)
				{
					string[] elements = lineElement.Split('=');

					if (elements.Length < 2)
						continue;

					string Element = elements[0].Trim();
					string Value = elements[1].Trim();
				
					// Each field is clamped on its own, without regard to the others. For example,
					// Month=2 with Day=31 stores both values as given, and Year is kept within
					// 2000..2099.
					if (Element.ToLower() == "Year".ToLower())
					{
						int Temp;
						if (Int32.TryParse(Value, out Temp))
							config.persistent.Year = Math.Max(Math.Min(Temp, 2099), 2000);
					}
					else if (Element.ToLower() == "Month".ToLower())
					{
						int Temp;
						if (Int32.TryParse(Value, out Temp))
							config.persistent.Month = Math.Max(Math.Min(Temp, 12), 1);
					}
					else if (Element.ToLower() == "Day".ToLower())
					{
						int Temp;
						if (Int32.TryParse(Value, out Temp))
							config.persistent.Day = Math.Max(Math.Min(Temp, 31), 1);
					}
					else if (Element.ToLower() == "Hour".ToLower())
					{
						int Temp;
						if (Int32.TryParse(Value, out Temp))
							config.persistent.Hour = Math.Max(Math.Min(Temp, 23), 0);
					}
					else if (Element.ToLower() == "Minute".ToLower())
					{
						int Temp;
						if (Int32.TryParse(Value, out Temp))
							config.persistent.Minute = Math.Max(Math.Min(Temp, 59), 0);
					}
					else if (Element.ToLower() == "Second".ToLower())
					{
						int Temp;
						if (Int32.TryParse(Value, out Temp))
							config.persistent.Second = Math.Max(Math.Min(Temp, 59), 0);
					}
					else if (Element.ToLower() == "Format".ToLower())
					{
						// Unlike the other enumerated keys, any value other than AM or PM,
						// including "24", selects H24 instead of being ignored. ConcatenateTime
						// writes "Format=24" for H24.
						if (Value.ToLower() == "AM".ToLower())
							config.persistent.Format = TimeFormat.AM;
						else if (Value.ToLower() == "PM".ToLower())
							config.persistent.Format = TimeFormat.PM;
						else
							config.persistent.Format = TimeFormat.H24;
					}
				}

				// Converts a 12-hour reading to 24-hour form: 3 PM becomes 15, 12 PM stays 12, 12
				// AM becomes 0, and other AM hours are unchanged. It works on the stored Hour and
				// Format, so if the reply lacked one of those lines, the earlier value is used.
				if (config.persistent.Format == TimeFormat.PM)
				{
					if (config.persistent.Hour < 12)
						config.persistent.Hour += 12;
				}
				else if (config.persistent.Format == TimeFormat.AM)
				{
					if (config.persistent.Hour == 12)
						config.persistent.Hour = 0;
				}

				toolStripStatusLabel1.Text = "Time and date read from " + serialPort1.PortName;	
			}
			else
			{
				toolStripStatusLabel1.Text = "No data received!";	
				MessageBox.Show("No data received!", "Error",
					MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
       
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
		CloseSerial();
		UpdateInterface();
	}
}

private void GetPictureCounter()
{
	try
	{
		// Update the picture count in the configuration
		if (serialPort1.IsOpen == true)
		{
			toolStripStatusLabel1.Text = "Synchronizing with " + serialPort1.PortName;
			invoker = new GeneralDelegate(EnableDataTimer);
			this.Invoke(invoker, new object[] { false });

			ReadBufferPos = 0;

			serialPort1.DiscardInBuffer();
			serialPort1.DiscardOutBuffer();
			serialPort1.Write("GET COUNT");

			int i = 0;
			// Uses the same 3-second first-byte wait as GetDeviceVid.
			while (i++ < 30 && ReadBufferPos == 0)
				System.Threading.Thread.Sleep(100);
			
			// The counter is reset first, so no reply, or a reply longer than five bytes, yields
			// 0.
			config.PictureCounter = 0;
			if (ReadBufferPos > 0 && ReadBufferPos <= 5)
			{
				// Leading ASCII digits are accumulated, and parsing stops at the first other byte.
				// For example, "123\r" gives 123 and "0042" gives 42. With at most five bytes the
				// value cannot exceed 99999, so the int cannot overflow.
				for (i = 0; i < ReadBufferPos; i++)
					if ((ReadBuffer[i] >= '0') && (ReadBuffer[i] <= '9'))
						config.PictureCounter = config.PictureCounter * 10 + (ReadBuffer[i] - '0');
					else
						break;

				// Values of 60000 or more, such as "99999", are treated as invalid and become 0.
				if (config.PictureCounter < 0 || config.PictureCounter >= 60000)
					config.PictureCounter = 0;
			}
			
			// The tree is rebuilt on treeView1's thread with the count, even when the count is 0.
			invoker = new GeneralDelegate(CreateNodeStructure);
			treeView1.Invoke(invoker, new object[] { config.PictureCounter } );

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
		CloseSerial();
		UpdateInterface();
	}
}

private void SearchDevice()
{
	try
	{
		// Turning off the cross-thread check lets code running on the worker thread touch controls
		// directly. RunWorkerAsync throws if the worker is still busy, and that exception is shown
		// by the catch below.
		Control.CheckForIllegalCrossThreadCalls = false;
		backgroundWorker1.RunWorkerAsync();
	}
	catch (Exception oEx)
	{
		MessageBox.Show(oEx.Message + "\n" + oEx.StackTrace, "Error",
			MessageBoxButtons.OK, MessageBoxIcon.Warning);
	}
}

private void TakeSnapshot()
{
	try
	{
		Control.CheckForIllegalCrossThreadCalls = false;
		// RemoteFile is reset before the worker starts so that the snapshot starts from 0. A busy
		// worker keeps the RemoteFile it fetches, and RunWorkerAsync refuses the snapshot.
		if (!backgroundWorker2.IsBusy)
			RemoteFile = 0;
		backgroundWorker2.RunWorkerAsync();
	}
	catch (Exception oEx)
	{
		// Errors here go to lblErrorMessage and are appended, with a timestamp, to a log file
		// instead of a message box. The empty inner catch stops a failed log write from throwing
		// again.
		lblErrorMessage.Text = oEx.Message + " " + oEx.StackTrace;
		try { File.AppendAllText(@"C:\Infinite\err.txt", DateTime.Now.ToString("yyyy-MM-dd_HH:mm:ss:ff") + oEx.Message + " " + oEx.StackTrace + "\n"); } catch { }
	}
}

private void CloseSerial()
{
	try
	{
		// CloseFailed decides both whether the port object is replaced
		// and which status message is kept.
		bool CloseFailed = false;
			
		// The timer is stopped and the counters zeroed before closing, so nothing left from the
		// closed session is processed later.
		invoker = new GeneralDelegate(EnableDataTimer);
		this.Invoke(invoker, new object[] { false });

		SerialTimeout = 0;
		ReadBufferPos = 0;
		ReadBufferPosPrev = 0;

		try
		{
			// A Close failure is caught locally so that the replacement steps below still run.
			serialPort1.Close();
		}
		catch (Exception oEx)
		{
			toolStripStatusLabel1.Text = "Error closing port " + serialPort1.PortName + ".  " + oEx.Message;
			CloseFailed = true;
		}

		if (CloseFailed)
		{
			try
			{
				// The handler is detached from the old object. After a 200 ms pause, a new
				// SerialPort is created in the form's component container and the handler is
				// attached to it. Each step swallows its own exceptions. The new object starts
				// with the library defaults, not the old port's name and speed.
				serialPort1.DataReceived -= new System.IO.Ports.SerialDataReceivedEventHandler(this.serialPort1_DataReceived);
			}
			catch (Exception)
			{ }

			System.Threading.Thread.Sleep(200);

			try
			{
				serialPort1 = new System.IO.Ports.SerialPort(this.components);
			}
			catch (Exception)
			{ }

			try
			{
				serialPort1.DataReceived += new System.IO.Ports.SerialDataReceivedEventHandler(this.serialPort1_DataReceived);
			}
			catch (Exception)
			{ }
		}

		// On failure, the status keeps the error text set above instead of reporting a closed
		// port.
		if (!CloseFailed)
			toolStripStatusLabel1.Text = "Serial port closed";
	}
	catch (Exception oEx)
	{
		lblErrorMessage.Text = oEx.Message + " " + oEx.StackTrace;
		try { File.AppendAllText(@"C:\Infinite\err.txt", DateTime.Now.ToString("yyyy-MM-dd_HH:mm:ss:ff") + oEx.Message + " " + oEx.StackTrace + "\n"); } catch { }
	}
}
		
private string ConcatenateConfig()
{
	try
	{
		// Builds CRLF-terminated key=value lines in a fixed order. Enum values are written by
		// name, for example "UsbMode=Com" or "Timestamping=Image".
		string Result = string.Empty;

		Result += "DisableLogging=" + config.persistent.DisableLogging.ToString() + "\r\n";
		Result += "Timestamping=" + config.persistent.Timestamping.ToString() + "\r\n";
		Result += "Interval=" + config.persistent.Interval.ToString() + "\r\n";
		// The Resize members carry a P prefix, so P75 is written as "75". TrimStart leaves "No"
		// and "Auto" unchanged, which matches what GetDeviceConfig parses.
		Result += "Resize=" + config.persistent.Resize.ToString().TrimStart('P') + "\r\n";
		Result += "Quality=" + config.persistent.Quality.ToString() + "\r\n";
		Result += "UsbMode=" + config.persistent.UsbMode.ToString() + "\r\n";
		// Brightness and each geometry value are sent only when their Auto flag is false, so a
		// setting left on automatic is absent from the payload.
		if (!config.persistent.AutoBrightness)
			Result += "Brightness=" + config.persistent.Brightness.ToString() + "\r\n";
		if (!config.persistent.AutoForceWidth)
			Result += "ForceWidth=" + config.persistent.ForceWidth.ToString() + "\r\n";
		if (!config.persistent.AutoForceHeight)
			Result += "ForceHeight=" + config.persistent.ForceHeight.ToString() + "\r\n";
		if (!config.persistent.AutoTopMargin)
			Result += "TopMargin=" + config.persistent.TopMargin.ToString() + "\r\n";
		if (!config.persistent.AutoLeftMargin)
			Result += "LeftMargin=" + config.persistent.LeftMargin.ToString() + "\r\n";
		if (!config.persistent.AutoRightFrame)
			Result += "RightFrame=" + config.persistent.RightFrame.ToString() + "\r\n";
		if (!config.persistent.AutoBottomFrame)
			Result += "BottomFrame=" + config.persistent.BottomFrame.ToString() + "\r\n";
		if (!config.persistent.AutoShiftX)
			Result += "ShiftX=" + config.persistent.ShiftX.ToString() + "\r\n";
		if (!config.persistent.AutoShiftY)
			Result += "ShiftY=" + config.persistent.ShiftY.ToString() + "\r\n";
		Result += "Encryption=" + config.persistent.Encryption.ToString() + "\r\n";
		Result += "BaudRate=" + config.persistent.BaudRate.ToString() + "\r\n";
		Result += "EnableSerial=" + config.persistent.EnableSerial.ToString() + "\r\n";

		return Result;
	}
	catch (Exception oEx)
	{
		lblErrorMessage.Text = oEx.Message + " " + oEx.StackTrace;
		try { File.AppendAllText(@"C:\Infinite\err.txt", DateTime.Now.ToString("yyyy-MM-dd_HH:mm:ss:ff") + oEx.Message + " " + oEx.StackTrace + "\n"); } catch { }
		// The empty string returned on error is sent by SetDeviceConfig as a zero-length payload.
		return string.Empty;
	}
}

private string ConcatenateTime()
{
	try
	{
		string Result = string.Empty;
		// The clock is read once, so the fields sent all belong to the same moment.
		DateTime Now = DateTime.Now;

		int Hr;
		if (config.persistent.ManualTime)
			Hr = config.persistent.Hour;
		else
			Hr = Now.Hour;

		// In 12-hour mode the hour is folded: 0 gives 12 AM, 11 gives 11 AM, 12 gives 12 PM, 13
		// gives 1 PM and 23 gives 11 PM. This is the inverse of the conversion at the end of
		// GetDeviceTime.
		if (config.persistent.Format == TimeFormat.H24)
			Result += "Format=24\r\n";
		else
		{
			if (Hr >= 12)
			{
				Result += "Format=PM\r\n";
				if (Hr >= 13)
					Hr -= 12;
			}
			else
			{
				Result += "Format=AM\r\n";
				if (Hr == 0)
					Hr = 12;
			}
		}

		// Hr is the only value shared by both branches. Every other field comes either wholly from
		// config or wholly from Now.
		if (config.persistent.ManualTime)
		{
			Result += "Year=" + config.persistent.Year.ToString() + "\r\n";
			Result += "Month=" + config.persistent.Month.ToString() + "\r\n";
			Result += "Day=" + config.persistent.Day.ToString() + "\r\n";
			Result += "Hour=" + Hr.ToString() + "\r\n";
			Result += "Minute=" + config.persistent.Minute.ToString() + "\r\n";
			Result += "Second=" + config.persistent.Second.ToString() + "\r\n";
		}
		else
		{
			Result += "Year=" + Now.Year.ToString() + "\r\n";
			Result += "Month=" + Now.Month.ToString() + "\r\n";
			Result += "Day=" + Now.Day.ToString() + "\r\n";
			Result += "Hour=" + Hr.ToString() + "\r\n";
			Result += "Minute=" + Now.Minute.ToString() + "\r\n";
			Result += "Second=" + Now.Second.ToString() + "\r\n";
		}

		return Result;
	}
	catch (Exception oEx)
	{
		MessageBox.Show(oEx.Message + "\n" + oEx.StackTrace, "Error",
			MessageBoxButtons.OK, MessageBoxIcon.Warning);
		// An empty result is sent by SetDeviceTime as "SET TIME 0 ".
		return string.Empty;
	}
}

private void SyncPreferencesWithConfig(bool DialogWithConfig)
{
	try
	{
		// True copies config into the dialog's controls; false reads the controls back into
		// config.
		if (DialogWithConfig)
		{
			applicationPreferencesForm.textBox1.Text = config.persistent.ImageStore;
			applicationPreferencesForm.checkBox1.Checked = config.persistent.SearchMultiple;
			applicationPreferencesForm.checkBox2.Checked = config.persistent.AppendPortName;
			applicationPreferencesForm.checkBox3.Checked = config.persistent.SoundOnCapture;
			applicationPreferencesForm.checkBox4.Checked = config.persistent.SoundOnFinish;
			applicationPreferencesForm.checkBox5.Checked = config.persistent.LargeProgressBar;
			// If both connection flags are set, write-on-connect takes precedence, and
			// radioButton1 is checked when neither flag is set.
			if (config.persistent.WriteConfigOnConnection == true)
				applicationPreferencesForm.radioButton2.Checked = true;
			else if (config.persistent.ReadConfigOnConnection == true)
				applicationPreferencesForm.radioButton3.Checked = true;
			else
				applicationPreferencesForm.radioButton1.Checked = true;
			if (config.persistent.WriteTimeOnConnection == true)
				applicationPreferencesForm.radioButton5.Checked = true;
			else
				applicationPreferencesForm.radioButton4.Checked = true;
		}
		else
		{
			// Directory.Exists is false for empty text too, so in that case the previous
			// ImageStore is kept. An accepted path gains a trailing backslash if it lacks one; for
			// example, a path ending in Images becomes one ending in Images\.
			if (Directory.Exists(applicationPreferencesForm.textBox1.Text))
			{
				config.persistent.ImageStore = applicationPreferencesForm.textBox1.Text;
				if ((config.persistent.ImageStore[config.persistent.ImageStore.Length-1] != '\\'))
					config.persistent.ImageStore += "\\";
			}
			else
				MessageBox.Show("Directory doesn't exist:\n" + applicationPreferencesForm.textBox1.Text + "\n\nThe previous directory will be used instead:\n" + config.persistent.ImageStore, "Error",
					MessageBoxButtons.OK, MessageBoxIcon.Error);
			config.persistent.SearchMultiple = applicationPreferencesForm.checkBox1.Checked;
			config.persistent.AppendPortName = applicationPreferencesForm.checkBox2.Checked;
			config.persistent.SoundOnCapture = applicationPreferencesForm.checkBox3.Checked;
			config.persistent.SoundOnFinish = applicationPreferencesForm.checkBox4.Checked;
			config.persistent.LargeProgressBar = applicationPreferencesForm.checkBox5.Checked;
			// Each radio button is read on its own; with radioButton1 checked, both config flags
			// become false.
			config.persistent.WriteConfigOnConnection = applicationPreferencesForm.radioButton2.Checked;
			config.persistent.ReadConfigOnConnection = applicationPreferencesForm.radioButton3.Checked;
			config.persistent.WriteTimeOnConnection = applicationPreferencesForm.radioButton5.Checked;
		}
	}
	catch (Exception oEx)
	{
		lblErrorMessage.Text = oEx.Message + " " + oEx.StackTrace;
		try { File.AppendAllText(@"C:\Infinite\err.txt", DateTime.Now.ToString("yyyy-MM-dd_HH:mm:ss:ff") + oEx.Message + " " + oEx.StackTrace + "\n"); } catch { }
	}
}
    }
}
