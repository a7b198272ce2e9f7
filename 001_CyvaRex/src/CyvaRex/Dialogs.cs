/*
 * DialogForm gives every dialog of the program the same frame. Each subclass builds its public
 * controls in its constructor and then calls SetUpDialog last. That call turns the form into a
 * fixed, centred dialog of the given client size and adds OK and, on request, Cancel. The
 * preferences and image-properties dialogs here only hold controls, whose values the owning form
 * sets before showing and reads after. Only the image-properties dialog has no Cancel.
 */
using System.Drawing;
using System.Windows.Forms;

namespace CyvaRex
{
    /// <summary>
    /// What the program's dialogs share: a fixed dialog centred on its owner, with OK (and
    /// Cancel, which gives DialogResult.Cancel) at the bottom right.
    /// </summary>
    public class DialogForm : Form
    {
        protected void SetUpDialog(string text, int width, int height, bool withCancel)
        {
            Text = text;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            // CenterParent places the dialog over its owner when it is shown modally.
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(width, height);

            // OK sits 168 pixels from the right edge when Cancel follows it, else 87. E.g. width
            // 440 puts OK at x 272 and Cancel at 353, both 75 wide, 12 from the right edge and 34
            // from the bottom.
            Button buttonOK = new Button { Text = "OK", DialogResult = DialogResult.OK, Bounds = new Rectangle(width - (withCancel ? 168 : 87), height - 34, 75, 23) };
            Controls.Add(buttonOK);
            AcceptButton = buttonOK;
            // Escape presses OK until a Cancel button exists, so a dialog without Cancel also
            // closes with DialogResult.OK on Escape.
            CancelButton = buttonOK;
            if (withCancel)
            {
                Button buttonCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Bounds = new Rectangle(width - 87, height - 34, 75, 23) };
                Controls.Add(buttonCancel);
                // With a Cancel button, Escape gives DialogResult.Cancel instead.
                CancelButton = buttonCancel;
            }
        }
    }

    /// <summary>
    /// Application Preferences: the image store folder, the five options and what to do with the
    /// device's configuration and clock on connection. ViewImageForm reads and fills the controls.
    /// </summary>
    public class ApplicationPreferencesForm : DialogForm
    {
        public TextBox textBox1 = new TextBox();
        public CheckBox checkBox1 = new CheckBox(), checkBox2 = new CheckBox(), checkBox3 = new CheckBox(), checkBox4 = new CheckBox(), checkBox5 = new CheckBox();
        public RadioButton radioButton1 = new RadioButton(), radioButton2 = new RadioButton(), radioButton3 = new RadioButton(), radioButton4 = new RadioButton(), radioButton5 = new RadioButton();

        public ApplicationPreferencesForm()
        {
            Controls.Add(new Label { Text = "Image store folder:", Location = new Point(12, 15), AutoSize = true });
            textBox1.SetBounds(12, 35, 416, 20);
            Controls.Add(textBox1);

            // Five option boxes, 24 pixels apart from y 65, end at 183, just above the first group
            // box at 190.
            int y = 65;
            foreach (var item in new[] { new { Box = checkBox1, Text = "Search the device on all serial ports" },
                new { Box = checkBox2, Text = "Append the port name to captured file names" },
                new { Box = checkBox3, Text = "Play a sound on capture" },
                new { Box = checkBox4, Text = "Play a sound when a transfer finishes" },
                new { Box = checkBox5, Text = "Large progress bar" } })
            {
                item.Box.Text = item.Text;
                item.Box.SetBounds(12, y, 416, 22);
                Controls.Add(item.Box);
                y += 24;
            }

            // Each group box keeps its own radio buttons exclusive.
            GroupBox groupBox1 = new GroupBox { Text = "Device configuration on connection", Bounds = new Rectangle(12, 190, 416, 100) };
            // The constructor checks no radio button, so each group starts with no choice shown
            // until the controls are filled.
            radioButton1.Text = "Leave it as it is";
            radioButton2.Text = "Write the configuration to the device";
            radioButton3.Text = "Read the configuration from the device";
            radioButton1.SetBounds(10, 20, 390, 22);
            radioButton2.SetBounds(10, 44, 390, 22);
            radioButton3.SetBounds(10, 68, 390, 22);
            groupBox1.Controls.AddRange(new Control[] { radioButton1, radioButton2, radioButton3 });
            Controls.Add(groupBox1);

            GroupBox groupBox2 = new GroupBox { Text = "Device clock on connection", Bounds = new Rectangle(12, 298, 416, 76) };
            radioButton4.Text = "Leave it as it is";
            radioButton5.Text = "Write the time and date to the device";
            radioButton4.SetBounds(10, 20, 390, 22);
            radioButton5.SetBounds(10, 44, 390, 22);
            groupBox2.Controls.AddRange(new Control[] { radioButton4, radioButton5 });
            Controls.Add(groupBox2);

            // Called last, so OK and Cancel are added after all other controls.
            SetUpDialog("Application Preferences", 440, 420, true);
        }
    }

    /// <summary>
    /// Image Properties: path, width, height, size in KB and JPEG ratio, as ViewImageForm fills them.
    /// </summary>
    public class ImagePropertiesForm : DialogForm
    {
        public TextBox textBox1 = new TextBox(), textBox2 = new TextBox(), textBox3 = new TextBox(), textBox4 = new TextBox(), textBox5 = new TextBox();

        public ImagePropertiesForm()
        {
            // Rows are 28 pixels apart. textBox5, the file path, comes first, above the four
            // numeric fields.
            int y = 12;
            foreach (var item in new[] { new { Box = textBox5, Text = "File:" },
                new { Box = textBox1, Text = "Width (pixels):" },
                new { Box = textBox2, Text = "Height (pixels):" },
                new { Box = textBox3, Text = "Size (KB):" },
                new { Box = textBox4, Text = "JPEG ratio (%):" } })
            {
                Controls.Add(new Label { Text = item.Text, Location = new Point(12, y + 3), AutoSize = true });
                // Read-only: the dialog only displays values, so the boxes can be selected and
                // copied but not edited.
                item.Box.ReadOnly = true;
                item.Box.SetBounds(110, y, 318, 20);
                Controls.Add(item.Box);
                y += 28;
            }

            // No Cancel: with withCancel false, OK takes the right-hand slot at x 353, and Escape
            // also closes the dialog with DialogResult.OK.
            SetUpDialog("Image Properties", 440, 190, false);
        }
    }
}
