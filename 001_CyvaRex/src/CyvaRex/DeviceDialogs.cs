/*
 * Builds three device dialogs in code: each constructor creates, positions and adds its controls,
 * wires the handlers that enable or disable dependent controls, and calls the shared SetUpDialog
 * last, so the OK and Cancel buttons are added after everything else. The controls are public
 * fields, so the owning form can fill them before showing a dialog, read them afterwards and hook
 * the device buttons itself. Only the time dialog keeps state of its own, Shows12. It decides
 * whether the hour box holds 1 to 12 with AM/PM or 0 to 23, and the hour is converted between the
 * two whenever the format changes.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace CyvaRex
{
    /// <summary>
    /// Device Configuration: picture size, time stamp, quality, logging, capture interval and the
    /// power-up defaults. ViewImageForm fills and reads the controls and wires button2 (Write to
    /// device), button4 (Advanced), button5 (Time) and button6 (Read from device).
    /// </summary>
    public class ConfigureVideoForm : DialogForm
    {
        public Button button2 = new Button(), button4 = new Button(), button5 = new Button(), button6 = new Button();
        public CheckBox checkBox1 = new CheckBox(), checkBox2 = new CheckBox(), checkBox3 = new CheckBox(), checkBox4 = new CheckBox();
        public ComboBox comboBox1 = new ComboBox(), comboBox2 = new ComboBox();
        public GroupBox groupBox1 = new GroupBox();
        public NumericUpDown numericUpDown1 = new NumericUpDown();
        public TrackBar trackBar1 = new TrackBar();
        private Label labelQuality = new Label();

        public ConfigureVideoForm()
        {
            // The item order is the order of ImageResize and of the Timestamping indexes that
            // ViewImageForm uses.
            Controls.Add(new Label { Text = "Picture size:", Location = new Point(12, 15), AutoSize = true });
            // DropDownList lets the user pick only listed items, so SelectedIndex is one of the
            // seven indexes, or -1 while nothing has been chosen.
            comboBox1.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBox1.Items.AddRange(new object[] { "No resize", "Auto", "75 %", "67 %", "50 %", "33 %", "25 %" });
            comboBox1.SetBounds(150, 12, 150, 21);
            Controls.Add(comboBox1);

            Controls.Add(new Label { Text = "Time stamp:", Location = new Point(12, 45), AutoSize = true });
            comboBox2.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBox2.Items.AddRange(new object[] { "In the picture", "Yes", "No" });
            comboBox2.SetBounds(150, 42, 150, 21);
            Controls.Add(comboBox2);

            Controls.Add(new Label { Text = "JPEG quality (1-10):", Location = new Point(12, 80), AutoSize = true });
            trackBar1.Minimum = 1;
            trackBar1.Maximum = 10;
            // Starting position 7. The label beside the bar shows it once the constructor calls
            // UpdateQuality at its end.
            trackBar1.Value = 7;
            trackBar1.SetBounds(150, 72, 230, 45);
            // Any change of Value, by the user or by code, refreshes the number shown beside the
            // slider.
            trackBar1.ValueChanged += (s, e) => UpdateQuality();
            Controls.Add(trackBar1);
            labelQuality.SetBounds(390, 80, 40, 20);
            Controls.Add(labelQuality);

            checkBox1.Text = "Disable logging";
            checkBox1.SetBounds(12, 120, 416, 22);
            Controls.Add(checkBox1);

            groupBox1.Text = "Automatic capture";
            groupBox1.SetBounds(12, 148, 416, 55);
            groupBox1.Controls.Add(new Label { Text = "Interval (s, 0 = off):", Location = new Point(10, 24), AutoSize = true });
            numericUpDown1.Minimum = 0;
            // Seconds between automatic captures, from 0 (off) up to one million. DecimalPlaces
            // stays at its default of 0, so only whole seconds can be entered.
            numericUpDown1.Maximum = 1000000;
            numericUpDown1.SetBounds(150, 21, 100, 20);
            groupBox1.Controls.Add(numericUpDown1);
            Controls.Add(groupBox1);

            // The Flash-drive mode can be chosen only together with the defaults.
            checkBox3.Text = "Write as the power-up defaults";
            checkBox3.SetBounds(12, 212, 416, 22);
            // checkBox2 is enabled only while checkBox3 is both ticked and enabled. The rule is
            // evaluated only in checkBox3's CheckedChanged, that is, when it is ticked or cleared.
            checkBox3.CheckedChanged += (s, e) => checkBox2.Enabled = checkBox3.Checked && checkBox3.Enabled;
            Controls.Add(checkBox3);
            checkBox2.Text = "Flash-drive mode on the next power-up";
            checkBox2.SetBounds(30, 236, 398, 22);
            Controls.Add(checkBox2);
            checkBox4.Text = "Read the power-up defaults";
            checkBox4.SetBounds(12, 260, 416, 22);
            Controls.Add(checkBox4);

            button2.Text = "Write to device";
            button2.SetBounds(12, 300, 130, 23);
            button6.Text = "Read from device";
            button6.SetBounds(150, 300, 130, 23);
            button4.Text = "Advanced...";
            button4.SetBounds(12, 330, 130, 23);
            button5.Text = "Time...";
            button5.SetBounds(150, 330, 130, 23);
            Controls.AddRange(new Control[] { button2, button6, button4, button5 });

            // Called after all controls exist. It sets a 440 by 400 client area and puts OK and
            // Cancel at the bottom right, at y 366.
            SetUpDialog("Device Configuration", 440, 400, true);
            // Sets the label for the starting value 7. Assigning Value above raised no handler,
            // because ValueChanged was hooked only afterwards.
            UpdateQuality();
        }

        /// <summary>
        /// Copies the slider's current value, 1 to 10, into the label beside it, e.g. 7 shows as 7.
        /// It also runs on every ValueChanged of trackBar1.
        /// </summary>
        public void UpdateQuality()
        {
            labelQuality.Text = trackBar1.Value.ToString();
        }
    }

    /// <summary>
    /// Time Settings: the device clock's format (12 or 24 hours) and, when set by hand, its date and
    /// time; otherwise the computer's clock is sent. The hour that SetTime takes is a 24-hour one.
    /// ViewImageForm wires button4 (Set time on device) and button6 (Get time from device).
    /// </summary>
    public class ConfigureTimeForm : DialogForm
    {
        public Button button4 = new Button(), button6 = new Button();
        public CheckBox checkBox1 = new CheckBox();
        public ComboBox comboBox1 = new ComboBox();
        public NumericUpDown numericUpDown1 = new NumericUpDown(), numericUpDown2 = new NumericUpDown(), numericUpDown3 = new NumericUpDown(), numericUpDown4 = new NumericUpDown(), numericUpDown5 = new NumericUpDown(), numericUpDown6 = new NumericUpDown();
        public RadioButton radioButton1 = new RadioButton(), radioButton2 = new RadioButton();
        // True while numericUpDown1 shows a 12-hour hour.
        private bool Shows12 = false;

        public ConfigureTimeForm()
        {
            GroupBox groupFormat = new GroupBox { Text = "Format", Bounds = new Rectangle(12, 10, 376, 50) };
            radioButton1.Text = "12 hours";
            radioButton1.SetBounds(10, 20, 120, 22);
            radioButton2.Text = "24 hours";
            radioButton2.SetBounds(150, 20, 120, 22);
            // Checked before radioButton1's handler is attached, so construction does not run
            // SetTimeFormat; Shows12 already agrees with the 24-hour choice.
            radioButton2.Checked = true;
            // radioButton1 raises CheckedChanged both when it becomes checked and when
            // radioButton2 takes over, so SetTimeFormat runs on every switch in either direction.
            radioButton1.CheckedChanged += (s, e) => SetTimeFormat();
            groupFormat.Controls.AddRange(new Control[] { radioButton1, radioButton2 });
            Controls.Add(groupFormat);

            checkBox1.Text = "Set the date and time by hand (otherwise the computer's clock)";
            checkBox1.SetBounds(12, 68, 376, 22);
            checkBox1.CheckedChanged += new EventHandler(checkBox1_CheckedChanged);
            Controls.Add(checkBox1);

            Controls.Add(new Label { Text = "Date (Y-M-D):", Location = new Point(12, 103), AutoSize = true });
            // Each Spin call sets range, size and position, then adds the box. E.g. the year box
            // takes 2000 to 2099, and the hour box starts at 0 to 23 for the 24-hour format.
            Spin(numericUpDown4, 2000, 2099, 110, 100, 60);
            Spin(numericUpDown5, 1, 12, 180, 100, 45);
            Spin(numericUpDown6, 1, 31, 235, 100, 45);
            Controls.Add(new Label { Text = "Time (h:m:s):", Location = new Point(12, 133), AutoSize = true });
            Spin(numericUpDown1, 0, 23, 110, 130, 45);
            Spin(numericUpDown2, 0, 59, 165, 130, 45);
            Spin(numericUpDown3, 0, 59, 220, 130, 45);
            comboBox1.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBox1.Items.AddRange(new object[] { "AM", "PM" });
            // AM is preselected, so ShownHour reads a valid index from the start.
            comboBox1.SelectedIndex = 0;
            comboBox1.SetBounds(275, 130, 55, 21);
            Controls.Add(comboBox1);

            button4.Text = "Set time on device";
            button4.SetBounds(12, 172, 140, 23);
            button6.Text = "Get time from device";
            button6.SetBounds(160, 172, 140, 23);
            Controls.AddRange(new Control[] { button4, button6 });

            SetUpDialog("Time Settings", 400, 250, true);
            // Runs the enable rule once for the unticked box, so the six date and time boxes and
            // the AM/PM list start disabled.
            checkBox1_CheckedChanged(this, EventArgs.Empty);
        }

        /// <summary>
        /// Every spin box is 20 pixels high and is added straight to the form, not to a group.
        /// </summary>
        private void Spin(NumericUpDown n, int min, int max, int x, int y, int width)
        {
            n.Minimum = min;
            n.Maximum = max;
            n.SetBounds(x, y, width, 20);
            Controls.Add(n);
        }

        private static void SetValue(NumericUpDown n, int value)
        {
            // Clamps into the box's own range before assigning, because NumericUpDown throws
            // ArgumentOutOfRangeException outside Minimum..Maximum. E.g. year 1999 becomes 2000
            // and month 13 becomes 12.
            n.Value = Math.Max(Math.Min(value, n.Maximum), n.Minimum);
        }

        /// <summary>The hour shown, as a 24-hour one.</summary>
        private int ShownHour()
        {
            // In the 24-hour format the box already holds the 0 to 23 hour.
            if (!Shows12)
                return (int)numericUpDown1.Value;
            // 12-hour to 24-hour: 12 wraps to 0 before PM adds 12. So 12 AM gives 0, 12 PM gives
            // 12, and 3 PM gives 15.
            return (int)numericUpDown1.Value % 12 + (comboBox1.SelectedIndex == 1 ? 12 : 0);
        }

        private void ShowHour(int hour)
        {
            if (Shows12)
            {
                // 24-hour to 12-hour: 0 and 12 show as 12, and other hours as hour mod 12. E.g. 0
                // gives 12 AM, 13 gives 1 PM and 23 gives 11 PM.
                SetValue(numericUpDown1, hour % 12 == 0 ? 12 : hour % 12);
                comboBox1.SelectedIndex = (hour >= 12 ? 1 : 0);
            }
            else
                SetValue(numericUpDown1, hour);
        }

        /// <summary>Shows the hour in the chosen format: 1 to 12 with AM/PM, or 0 to 23.</summary>
        public void SetTimeFormat()
        {
            // The hour must be read in the old format, before Shows12 and the range change.
            // Raising Minimum to 1 would otherwise turn a shown 0 into 1 before it is converted.
            int Hour = ShownHour();
            Shows12 = radioButton1.Checked;
            numericUpDown1.Minimum = (Shows12 ? 1 : 0);
            numericUpDown1.Maximum = (Shows12 ? 12 : 23);
            ShowHour(Hour);
            // AM/PM is editable only in the 12-hour format and only when the time is set by hand,
            // the same rule checkBox1_CheckedChanged applies.
            comboBox1.Enabled = Shows12 && checkBox1.Checked;
        }

        public void SetTime(int hour, int minute, int second, int year, int month, int day)
        {
            // The hour is clamped to 0..23 first, e.g. 25 becomes 23 and shows as 23 or 11 PM.
            // Minute, second and date values are clamped by SetValue to their boxes' ranges.
            ShowHour(Math.Max(Math.Min(hour, 23), 0));
            SetValue(numericUpDown2, minute);
            SetValue(numericUpDown3, second);
            SetValue(numericUpDown4, year);
            SetValue(numericUpDown5, month);
            SetValue(numericUpDown6, day);
        }

        /// <summary>The date and time fields are editable only when the time is set by hand.</summary>
        public void checkBox1_CheckedChanged(object sender, EventArgs e)
        {
            // The six spin boxes are enabled exactly when checkBox1 is ticked. The AM/PM list
            // additionally needs the 12-hour format.
            bool Manual = checkBox1.Checked;
            foreach (NumericUpDown n in new NumericUpDown[] { numericUpDown1, numericUpDown2, numericUpDown3, numericUpDown4, numericUpDown5, numericUpDown6 })
                n.Enabled = Manual;
            comboBox1.Enabled = Manual && Shows12;
        }
    }

    /// <summary>
    /// Advanced Settings: each value with its Auto box (a ticked box leaves the value to the device
    /// and disables it), encryption, and the serial output with its baud rate.
    /// </summary>
    public class ConfigureVideo2Form : DialogForm
    {
        public CheckBox checkBox1 = new CheckBox(), checkBox2 = new CheckBox(), checkBox3 = new CheckBox(), checkBox4 = new CheckBox(), checkBox5 = new CheckBox(), checkBox6 = new CheckBox(), checkBox7 = new CheckBox(), checkBox8 = new CheckBox(), checkBox9 = new CheckBox(), checkBox10 = new CheckBox(), checkBox11 = new CheckBox();
        public NumericUpDown numericUpDown1 = new NumericUpDown(), numericUpDown2 = new NumericUpDown(), numericUpDown3 = new NumericUpDown(), numericUpDown4 = new NumericUpDown(), numericUpDown5 = new NumericUpDown(), numericUpDown6 = new NumericUpDown(), numericUpDown7 = new NumericUpDown(), numericUpDown8 = new NumericUpDown(), numericUpDown9 = new NumericUpDown(), numericUpDown10 = new NumericUpDown();
        public GroupBox groupBox5 = new GroupBox();

        public ConfigureVideo2Form()
        {
            // The maxima are the limits to which ViewImageForm clamps what the device sends.
            int y = 12;
            // Each anonymous-typed row pairs a value box with its Auto box, label text and
            // maximum. Rows are 27 pixels apart, so after nine rows y is 12 + 9 × 27 = 255, and
            // the controls below are placed from there.
            foreach (var item in new[] { new { Box = checkBox1, Value = numericUpDown1, Text = "Brightness", Max = 255 },
                new { Box = checkBox2, Value = numericUpDown2, Text = "Force width", Max = 1920 },
                new { Box = checkBox3, Value = numericUpDown3, Text = "Force height", Max = 4096 },
                new { Box = checkBox4, Value = numericUpDown4, Text = "Top margin", Max = 1920 },
                new { Box = checkBox5, Value = numericUpDown5, Text = "Left margin", Max = 1920 },
                new { Box = checkBox6, Value = numericUpDown6, Text = "Right frame", Max = 1920 },
                new { Box = checkBox7, Value = numericUpDown7, Text = "Bottom frame", Max = 1920 },
                new { Box = checkBox8, Value = numericUpDown8, Text = "Shift X", Max = 1920 },
                new { Box = checkBox9, Value = numericUpDown9, Text = "Shift Y", Max = 1920 } })
            {
                Controls.Add(new Label { Text = item.Text + ":", Location = new Point(12, y + 3), AutoSize = true });
                // Minimum 0 for every value, so the default Value of 0 is within range whatever
                // the maximum.
                item.Value.Minimum = 0;
                item.Value.Maximum = item.Max;
                item.Value.SetBounds(130, y, 90, 20);
                item.Box.Text = "Auto";
                item.Box.SetBounds(235, y, 100, 22);
                Controls.Add(item.Value);
                Controls.Add(item.Box);
                y += 27;
            }
            // Handlers are attached after the loop, one per pair. The value boxes start enabled
            // because no Auto box is ticked yet.
            checkBox1.CheckedChanged += new EventHandler(checkBox1_CheckedChanged);
            checkBox2.CheckedChanged += new EventHandler(checkBox2_CheckedChanged);
            checkBox3.CheckedChanged += new EventHandler(checkBox3_CheckedChanged);
            checkBox4.CheckedChanged += new EventHandler(checkBox4_CheckedChanged);
            checkBox5.CheckedChanged += new EventHandler(checkBox5_CheckedChanged);
            checkBox6.CheckedChanged += new EventHandler(checkBox6_CheckedChanged);
            checkBox7.CheckedChanged += new EventHandler(checkBox7_CheckedChanged);
            checkBox8.CheckedChanged += new EventHandler(checkBox8_CheckedChanged);
            checkBox9.CheckedChanged += new EventHandler(checkBox9_CheckedChanged);

            groupBox5.Text = "Picture memory";
            // Placed 4 pixels under the last row, at y 259; the serial row follows 60 pixels
            // lower, at 319.
            groupBox5.SetBounds(12, y + 4, 336, 50);
            checkBox10.Text = "Encrypt the stored pictures";
            checkBox10.SetBounds(10, 20, 310, 22);
            groupBox5.Controls.Add(checkBox10);
            Controls.Add(groupBox5);

            checkBox11.Text = "Serial output, baud rate:";
            checkBox11.SetBounds(12, y + 64, 180, 22);
            // The baud box's Enabled follows checkBox11 each time it is ticked or cleared.
            checkBox11.CheckedChanged += (s, e) => numericUpDown10.Enabled = checkBox11.Checked;
            numericUpDown10.Minimum = 1;
            // The baud rate ranges from 1 to 1073741824 (2^30) and starts at 115200.
            numericUpDown10.Maximum = 1073741824;
            numericUpDown10.Value = 115200;
            numericUpDown10.SetBounds(200, y + 64, 110, 20);
            Controls.Add(checkBox11);
            Controls.Add(numericUpDown10);

            // 360 by 400 client area. OK and Cancel land at y 366, below the serial row, which
            // ends at 341.
            SetUpDialog("Advanced Settings", 360, 400, true);
        }

        /// <summary>
        /// A ticked Auto box disables its value box, leaving that value to the device. Each of the
        /// nine handlers does this for its own pair only.
        /// </summary>
        public void checkBox1_CheckedChanged(object sender, EventArgs e) { numericUpDown1.Enabled = !checkBox1.Checked; }
        public void checkBox2_CheckedChanged(object sender, EventArgs e) { numericUpDown2.Enabled = !checkBox2.Checked; }
        public void checkBox3_CheckedChanged(object sender, EventArgs e) { numericUpDown3.Enabled = !checkBox3.Checked; }
        public void checkBox4_CheckedChanged(object sender, EventArgs e) { numericUpDown4.Enabled = !checkBox4.Checked; }
        public void checkBox5_CheckedChanged(object sender, EventArgs e) { numericUpDown5.Enabled = !checkBox5.Checked; }
        public void checkBox6_CheckedChanged(object sender, EventArgs e) { numericUpDown6.Enabled = !checkBox6.Checked; }
        public void checkBox7_CheckedChanged(object sender, EventArgs e) { numericUpDown7.Enabled = !checkBox7.Checked; }
        public void checkBox8_CheckedChanged(object sender, EventArgs e) { numericUpDown8.Enabled = !checkBox8.Checked; }
        public void checkBox9_CheckedChanged(object sender, EventArgs e) { numericUpDown9.Enabled = !checkBox9.Checked; }
    }
}
