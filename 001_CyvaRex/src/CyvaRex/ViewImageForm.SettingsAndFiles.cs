/*
 * Partial of the main image-viewer form that moves settings between a shared config object and
 * modal dialogs, and manages the image list pane and the image files shown in it. Each settings
 * area has a Sync method whose flag sets the direction: true copies config into the dialog's
 * controls, false copies the controls back. Its opener builds a fresh dialog, fills it, wires
 * sub-buttons to this form's handlers, and writes back only on OK. The file pane lists local
 * images in a tree; selecting a node loads its file, or starts a background load for a numeric
 * remote ID. Status messages clear themselves five seconds after each change.
 */
using System;
using System.IO;
using System.IO.Ports;
using System.Drawing;
using System.Drawing.Imaging;
using System.Net.Sockets;
using System.Security;
using System.Messaging;
using System.Windows.Forms;

namespace CyvaRex
{
	public partial class ViewImageForm : System.Windows.Forms.Form
	{
		// ==============

#region Preferences

		private void Preferences()
		{
			try
			{
				// A new dialog is built on every call, so nothing from an earlier cancelled
				// session carries over.
				applicationPreferencesForm = new ApplicationPreferencesForm();
				SyncPreferencesWithConfig(true);

				if (applicationPreferencesForm.ShowDialog() == DialogResult.OK)
				{
					// The list and interface are rebuilt after OK because the accepted preferences
					// may change where images are stored.
					SyncPreferencesWithConfig(false);
					LoadImageList();
					UpdateInterface();
					toolStripStatusLabel1.Text = "Preferences updated";
				}
			}

			catch (Exception exc)
			{
				// Every method in this file has the same catch: the message and stack trace are
				// shown, and the rest of the method is skipped.
				MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		#endregion

		// ==============

#region Configuration

		private void SyncConfigurationWithConfig(bool DialogWithConfig)
		{
			try
			{
				// Setting a NumericUpDown or TrackBar Value outside its Minimum..Maximum throws.
				// The catch then skips every later line in this branch, so the dialog can open
				// partly filled.
				if (DialogWithConfig)
				{
					// config => dialog

					configureVideoForm.comboBox1.SelectedIndex = (int)config.persistent.Resize;

					// The timestamp combo maps Image to 0 and Yes to 1; every other value,
					// including No, maps to 2. The reverse branch below uses the same order.
					if (config.persistent.Timestamping == TimeStamps.Image)
						configureVideoForm.comboBox2.SelectedIndex = 0;
					else if (config.persistent.Timestamping == TimeStamps.Yes)
						configureVideoForm.comboBox2.SelectedIndex = 1;
					else
						configureVideoForm.comboBox2.SelectedIndex = 2;

					configureVideoForm.checkBox1.Checked = (config.persistent.DisableLogging == YesNo.Yes);

					configureVideoForm.trackBar1.Value = config.persistent.Quality;

					configureVideoForm.numericUpDown1.Value = config.persistent.Interval;
					configureVideoForm.checkBox2.Checked = (config.persistent.UsbMode == UsbModes.Flash);

					// The memory-dependent controls are greyed out when the device reports no
					// memory. The flash-mode box also needs checkBox3, as its state stands at this
					// moment.
					configureVideoForm.groupBox1.Enabled = config.DeviceHasMemory;
					configureVideoForm.checkBox3.Enabled = config.DeviceHasMemory;
					configureVideoForm.checkBox4.Enabled = config.DeviceHasMemory;
					configureVideoForm.checkBox2.Enabled = (configureVideoForm.checkBox3.Checked && config.DeviceHasMemory);
					configureVideoForm.UpdateQuality();
				}
				else
				{
					// dialog => config

					config.persistent.Resize = (ImageResize)configureVideoForm.comboBox1.SelectedIndex;

					// The Resize combo index is cast straight to the enum, so the combo's item
					// order must match the ImageResize member order.
					if (configureVideoForm.comboBox2.SelectedIndex == 0)
						config.persistent.Timestamping = TimeStamps.Image;
					else if (configureVideoForm.comboBox2.SelectedIndex == 1)
						config.persistent.Timestamping = TimeStamps.Yes;
					else
						config.persistent.Timestamping = TimeStamps.No;

					config.persistent.DisableLogging = (configureVideoForm.checkBox1.Checked ? YesNo.Yes : YesNo.No);

					config.persistent.Quality = configureVideoForm.trackBar1.Value;

					config.persistent.Interval = (int)configureVideoForm.numericUpDown1.Value;
					config.persistent.UsbMode = (configureVideoForm.checkBox2.Checked ? UsbModes.Flash : UsbModes.Com);
				}
			}

			catch (Exception exc)
			{
				MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		private void DeviceConfiguration()
		{
			// Dialog & Config

			try
			{
				// Handlers for the nested time, advanced, read and write buttons are attached to
				// this one instance, so they act on the dialog that is open.
				configureVideoForm = new ConfigureVideoForm();
				SyncConfigurationWithConfig(true);

				// Handlers

				configureVideoForm.button5.Click += new EventHandler(TimeSettingsButtonHandler);
				configureVideoForm.button4.Click += new EventHandler(AdvancedSettingsButtonHandler);

				configureVideoForm.button2.Click += new EventHandler(WriteToDeviceButtonHandler);
				configureVideoForm.button6.Click += new EventHandler(ReadFromDeviceButtonHandler);

				if (configureVideoForm.ShowDialog() == DialogResult.OK)
				{
					// Runs only on OK. The Write button has already copied the dialog into config
					// by this point, so a write followed by Cancel still leaves config changed.
					SyncConfigurationWithConfig(false);
					toolStripStatusLabel1.Text = "Device configuration updated";
				}
			}

			catch (Exception exc)
			{
				MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		#endregion

		// ==============

#region Time & Configuration

		private void SyncTimeWithConfig(bool DialogWithConfig)
		{
			try
			{
				// Only the format controls are set here. The hour, minute, second and date
				// spinners are filled afterwards through SetTime by the callers.
				if (DialogWithConfig)
				{
					// config => dialog

					configureTimeForm.checkBox1.Checked = config.persistent.ManualTime;

					if (config.persistent.Format == TimeFormat.AM)
					{
						configureTimeForm.radioButton1.Checked = true;
						configureTimeForm.comboBox1.SelectedIndex = 0;
					}
					else if (config.persistent.Format == TimeFormat.PM)
					{
						configureTimeForm.radioButton1.Checked = true;
						configureTimeForm.comboBox1.SelectedIndex = 1;
					}
					else if (config.persistent.Format == TimeFormat.H24)
					{
						configureTimeForm.radioButton2.Checked = true;
					}
				}
				else
				{
					// dialog => config

					config.persistent.ManualTime = configureTimeForm.checkBox1.Checked;

					// Twelve-hour input is turned into a 0..23 hour. AM: 12 becomes 0, and 1..11
					// stay as they are. PM: the value gets 12 added, so 3 becomes 15 and 12
					// becomes 24, which is pulled back to 12.
					if (configureTimeForm.radioButton1.Checked)
					{
						if (configureTimeForm.comboBox1.SelectedIndex == 0)
						{
							config.persistent.Format = TimeFormat.AM;
							config.persistent.Hour = (int)configureTimeForm.numericUpDown1.Value;
							if (config.persistent.Hour >= 12) config.persistent.Hour -= 12;
						}
						else
						{
							config.persistent.Format = TimeFormat.PM;
							config.persistent.Hour = (int)configureTimeForm.numericUpDown1.Value + 12;
							if (config.persistent.Hour >= 24) config.persistent.Hour -= 12;
						}
					}
					else
					{
						// The 24-hour radio takes the spinner value unchanged.
						config.persistent.Format = TimeFormat.H24;
						config.persistent.Hour = (int)configureTimeForm.numericUpDown1.Value;
					}

					// note hour has already been assigned above
					config.persistent.Minute = (int)configureTimeForm.numericUpDown2.Value;
					config.persistent.Second = (int)configureTimeForm.numericUpDown3.Value;
					config.persistent.Year = (int)configureTimeForm.numericUpDown4.Value;
					config.persistent.Month = (int)configureTimeForm.numericUpDown5.Value;
					config.persistent.Day = (int)configureTimeForm.numericUpDown6.Value;
				}
			}

			catch (Exception exc)
			{
				MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		private void TimeSettingsButtonHandler(Object sender, EventArgs e)
		{
			// Dialog & Config

			try
			{
				// The order matters. Syncing sets the radio and combo first, SetTimeFormat reads
				// them to set up the spinners, SetTime fills the values, and the checkbox handler
				// sets which controls are enabled for manual time.
				configureTimeForm = new ConfigureTimeForm();
				SyncTimeWithConfig(true);

				// Handlers

				configureTimeForm.button4.Click += new EventHandler(SetTimeButtonHandler);
				configureTimeForm.button6.Click += new EventHandler(GetTimeButtonHandler);

				// The time is passed from config in 24-hour form; converting it for display is
				// left to the dialog.
				configureTimeForm.SetTimeFormat();
				configureTimeForm.SetTime(config.persistent.Hour, config.persistent.Minute, config.persistent.Second, config.persistent.Year, config.persistent.Month, config.persistent.Day);
				configureTimeForm.checkBox1_CheckedChanged(sender, e);

				if (configureTimeForm.ShowDialog() == DialogResult.OK)
				{
					SyncTimeWithConfig(false);
					toolStripStatusLabel1.Text = "Time and date updated";
				}
			}

			catch (Exception exc)
			{
				MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		#endregion

		// ==============

#region Advanced Configuration

		private void SyncAdvancedWithConfig(bool DialogWithConfig)
		{
			try
			{
				// Every Auto checkbox pairs with the spinner of the same index: checkBox1 with
				// numericUpDown1 for brightness, through checkBox9 with numericUpDown9 for ShiftY.
				if (DialogWithConfig)
				{
					// config => dialog

					configureVideo2Form.checkBox1.Checked = config.persistent.AutoBrightness;
					configureVideo2Form.checkBox2.Checked = config.persistent.AutoForceWidth;
					configureVideo2Form.checkBox3.Checked = config.persistent.AutoForceHeight;
					configureVideo2Form.checkBox4.Checked = config.persistent.AutoTopMargin;
					configureVideo2Form.checkBox5.Checked = config.persistent.AutoLeftMargin;
					configureVideo2Form.checkBox6.Checked = config.persistent.AutoRightFrame;
					configureVideo2Form.checkBox7.Checked = config.persistent.AutoBottomFrame;
					configureVideo2Form.checkBox8.Checked = config.persistent.AutoShiftX;
					configureVideo2Form.checkBox9.Checked = config.persistent.AutoShiftY;
					configureVideo2Form.checkBox10.Checked = (config.persistent.Encryption == YesNo.Yes);
					configureVideo2Form.checkBox11.Checked = (config.persistent.EnableSerial == YesNo.Yes);

					configureVideo2Form.numericUpDown1.Value = config.persistent.Brightness;
					configureVideo2Form.numericUpDown2.Value = config.persistent.ForceWidth;
					configureVideo2Form.numericUpDown3.Value = config.persistent.ForceHeight;
					configureVideo2Form.numericUpDown4.Value = config.persistent.TopMargin;
					configureVideo2Form.numericUpDown5.Value = config.persistent.LeftMargin;
					configureVideo2Form.numericUpDown6.Value = config.persistent.RightFrame;
					configureVideo2Form.numericUpDown7.Value = config.persistent.BottomFrame;
					configureVideo2Form.numericUpDown8.Value = config.persistent.ShiftX;
					configureVideo2Form.numericUpDown9.Value = config.persistent.ShiftY;

					configureVideo2Form.numericUpDown10.Value = config.persistent.BaudRate;

					// The group tied to device memory is disabled when the device reports none.
					configureVideo2Form.groupBox5.Enabled = config.DeviceHasMemory;

					// The baud-rate spinner follows the serial checkbox only at load time. Later
					// toggles are left to the dialog's own handlers.
					configureVideo2Form.numericUpDown10.Enabled = configureVideo2Form.checkBox11.Checked;
				}
				else
				{
					// dialog => config

					config.persistent.Brightness = (int)configureVideo2Form.numericUpDown1.Value;
					config.persistent.ForceWidth = (int)configureVideo2Form.numericUpDown2.Value;
					config.persistent.ForceHeight = (int)configureVideo2Form.numericUpDown3.Value;
					config.persistent.TopMargin = (int)configureVideo2Form.numericUpDown4.Value;
					config.persistent.LeftMargin = (int)configureVideo2Form.numericUpDown5.Value;
					config.persistent.RightFrame = (int)configureVideo2Form.numericUpDown6.Value;
					config.persistent.BottomFrame = (int)configureVideo2Form.numericUpDown7.Value;
					config.persistent.ShiftX = (int)configureVideo2Form.numericUpDown8.Value;
					config.persistent.ShiftY = (int)configureVideo2Form.numericUpDown9.Value;

					// The baud rate is saved even when serial is switched off, so the last value
					// is kept for later.
					config.persistent.BaudRate = (int)configureVideo2Form.numericUpDown10.Value;

					config.persistent.AutoBrightness = configureVideo2Form.checkBox1.Checked;
					config.persistent.AutoForceWidth = configureVideo2Form.checkBox2.Checked;
					config.persistent.AutoForceHeight = configureVideo2Form.checkBox3.Checked;
					config.persistent.AutoTopMargin = configureVideo2Form.checkBox4.Checked;
					config.persistent.AutoLeftMargin = configureVideo2Form.checkBox5.Checked;
					config.persistent.AutoRightFrame = configureVideo2Form.checkBox6.Checked;
					config.persistent.AutoBottomFrame = configureVideo2Form.checkBox7.Checked;
					config.persistent.AutoShiftX = configureVideo2Form.checkBox8.Checked;
					config.persistent.AutoShiftY = configureVideo2Form.checkBox9.Checked;

					config.persistent.Encryption = (configureVideo2Form.checkBox10.Checked ? YesNo.Yes : YesNo.No);
					config.persistent.EnableSerial = (configureVideo2Form.checkBox11.Checked ? YesNo.Yes : YesNo.No);
				}
			}

			catch (Exception exc)
			{
				MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		private void AdvancedSettingsButtonHandler(Object sender, EventArgs e)
		{
			// Dialog & Config

			try
			{
				// Like the other openers, it rebuilds the dialog and writes back only on OK.
				configureVideo2Form = new ConfigureVideo2Form();
				SyncAdvancedWithConfig(true);

				// Force sub-control enable/disable now, it won't work in the constructor

				configureVideo2Form.checkBox1_CheckedChanged(sender, e);
				configureVideo2Form.checkBox2_CheckedChanged(sender, e);
				configureVideo2Form.checkBox3_CheckedChanged(sender, e);
				configureVideo2Form.checkBox4_CheckedChanged(sender, e);
				configureVideo2Form.checkBox5_CheckedChanged(sender, e);
				configureVideo2Form.checkBox6_CheckedChanged(sender, e);
				configureVideo2Form.checkBox7_CheckedChanged(sender, e);
				configureVideo2Form.checkBox8_CheckedChanged(sender, e);
				configureVideo2Form.checkBox9_CheckedChanged(sender, e);

				if (configureVideo2Form.ShowDialog() == DialogResult.OK)
				{
					SyncAdvancedWithConfig(false);
					toolStripStatusLabel1.Text = "Advanced settings updated";
				}
			}

			catch (Exception exc)
			{
				MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		#endregion

		// ==============

#region Read & Write config to device

		private void WriteToDeviceButtonHandler(Object sender, EventArgs e)
		{
			try
			{
				// Confirmation is asked for only when both flash mode (checkBox2) and checkBox3
				// are ticked. Button2 makes No the default, so pressing Enter cancels the write.
				if (configureVideoForm.checkBox2.Checked && configureVideoForm.checkBox3.Checked)
					if (MessageBox.Show("You have selected to switch to Flash-drive mode on the next power-up.\nThis will make the device inaccessible from Infinite Kit Control.\n\nAre you sure you want to continue?", "Please confirm", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) != DialogResult.Yes) return;

				// The dialog is copied into config first, so SetDeviceConfig sends what the user
				// sees, not the values from when the dialog opened.
				SyncConfigurationWithConfig(false);
				SetDeviceConfig(configureVideoForm.checkBox3.Checked);
			}

			catch (Exception exc)
			{
				MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		/// <summary>
		/// The Auto flags are set before the device read, so any the read leaves alone end up as
		/// auto.
		/// </summary>
		private void ReadFromDeviceButtonHandler(Object sender, EventArgs e)
		{
			try
			{
				// Force "auto" default for all the niche cases that are commonplace

				config.persistent.AutoBrightness = true;
				config.persistent.AutoForceWidth = true;
				config.persistent.AutoForceHeight = true;
				config.persistent.AutoTopMargin = true;
				config.persistent.AutoLeftMargin = true;
				config.persistent.AutoRightFrame = true;
				config.persistent.AutoBottomFrame = true;
				config.persistent.AutoShiftX = true;
				config.persistent.AutoShiftY = true;

				// After reading, only the main dialog's controls are refreshed. The advanced
				// dialog gets the new values the next time it is opened.
				GetDeviceConfig(configureVideoForm.checkBox4.Checked);
				SyncConfigurationWithConfig(true);
			}

			catch (Exception exc)
			{
				MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		private void SetTimeButtonHandler(Object sender, EventArgs e)
		{
			try
			{
				// Writes the dialog into config first, so SetDeviceTime sends the hour already
				// converted to 24-hour form.
				SyncTimeWithConfig(false);
				SetDeviceTime();
			}

			catch (Exception exc)
			{
				MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		private void GetTimeButtonHandler(Object sender, EventArgs e)
		{
			try
			{
				// The same refresh sequence as when the time dialog opens, run on the dialog
				// already on screen.
				GetDeviceTime();
				SyncTimeWithConfig(true);
				configureTimeForm.SetTimeFormat();
				configureTimeForm.SetTime(config.persistent.Hour, config.persistent.Minute, config.persistent.Second, config.persistent.Year, config.persistent.Month, config.persistent.Day);
				configureTimeForm.checkBox1_CheckedChanged(sender, e);
			}

			catch (Exception exc)
			{
				MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		#endregion

		// ==============

#region File pane

		private void LoadImageList()
		{
			// Load all images
			try
			{
				// Root 0 holds local files and root 1 holds remote entries; other methods index
				// the roots by these positions. Only root 0 is filled here, and root 1 is left
				// empty.
				treeView1.Nodes.Clear();
				treeView1.Nodes.Add("Local Images");	// [0]
				treeView1.Nodes.Add("Remote Images");	// [1]
				// A missing store folder makes GetFiles throw, so the catch runs and the tree
				// keeps only its two empty roots.
				string target = config.persistent.ImageStore;

				DirectoryInfo di = new DirectoryInfo(target);

				// Find BMP files
				foreach (FileInfo fi in di.GetFiles("*.bmp", SearchOption.AllDirectories))
				{
					TreeNode tn = new TreeNode(fi.Name);
					// The Tag keeps the full path. That is how other methods tell local nodes,
					// which have an existing file, from remote ones, which have a numeric ID.
					tn.Tag = fi.FullName;
					treeView1.Nodes[0].Nodes.Add(tn);
				}


				// Find JPG files
				foreach (FileInfo fi in di.GetFiles("*.jpg", SearchOption.AllDirectories))
				{
					TreeNode tn = new TreeNode(fi.Name);
					tn.Tag = fi.FullName;
					treeView1.Nodes[0].Nodes.Add(tn);
				}

				// Sort orders every level alphabetically. The roots keep positions 0 and 1 because
				// "Local Images" sorts before "Remote Images", and BMP and JPG names end up mixed
				// in one list.
				treeView1.Sort();
				treeView1.Nodes[0].Expand();
				treeView1.Nodes[1].Expand();

				if (treeView1.Nodes[0].Nodes.Count == 0)
				{
					toolStripStatusLabel1.Text = "No images found";
				}
				else
				{
					// Selecting the first image fires AfterSelect, so the image loads through
					// SetSelectedImage.
					treeView1.SelectedNode = treeView1.Nodes[0].Nodes[0];
					toolStripStatusLabel1.Text = "Image list loaded (" + treeView1.Nodes[0].Nodes.Count.ToString() + " images)";
				}

				UpdateInterface();
			}

			catch (Exception exc)
			{
				MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		#endregion

		// ==============

#region File menu actions : Copy

		private void SaveCopy()
		{
			try
			{
				// FilterIndex counts from 1 in the order of this filter string, and the
				// ImageFormat array below follows the same order.
				saveFileDialog1.Filter = "TIF Files (*.tif)|*.tif|BMP Files (*.bmp)|*.bmp|JPEG Files (*.jpg)|*.jpg|PNG Files (*.png)|*.png|GIF Files (*.gif)|*.gif";
				saveFileDialog1.FilterIndex = 1;
				saveFileDialog1.RestoreDirectory = true;
				// The dialog opens on the selected node's Tag, which is a full path for local
				// images and an ID string for remote ones. With no node selected, this line
				// throws.
				saveFileDialog1.FileName = (string)treeView1.SelectedNode.Tag;

				if (saveFileDialog1.ShowDialog() == DialogResult.OK)
				{
					if (saveFileDialog1.FileName.Length > 0)
					{
						ImageFormat[] imageFileFormat = new ImageFormat[5] { ImageFormat.Tiff,
						ImageFormat.Bmp, ImageFormat.Jpeg, ImageFormat.Png, ImageFormat.Gif };

						// The user's filter choice picks the format, not the typed extension. For
						// example, choosing PNG (index 4) saves with ImageFormat.Png at array slot
						// 3. The full-size loaded bitmap is saved, not the zoomed view.
						OriginalImage.Save(saveFileDialog1.FileName, imageFileFormat[saveFileDialog1.FilterIndex - 1]);
						toolStripStatusLabel1.Text = "File " + saveFileDialog1.FileName + " saved";
					}
				}
			}

			catch (Exception exc)
			{
				MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		#endregion

		// ==============

#region File menu actions : Next, Previous

		private void saveAsToolStripMenuItem_Click(object sender, EventArgs e)
		{
			try
			{
				SaveCopy();
			}

			catch (Exception exc)
			{
				MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		private void exitToolStripMenuItem_Click(object sender, EventArgs e)
		{
			try
			{
				this.Close();
			}

			catch (Exception exc)
			{
				MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		private void SelectNext()
		{
			try
			{
				// Wraps around: after the last sibling, selection returns to the first local
				// image. With no node selected, this line throws and the catch reports it.
				if (treeView1.SelectedNode.NextNode == null)
				{
					if (treeView1.Nodes[0].Nodes.Count > 0)
					{
						// Changing SelectedNode fires AfterSelect, which loads the image, so no
						// explicit load is needed here.
						treeView1.SelectedNode = treeView1.Nodes[0].Nodes[0];
					}
				}
				else
				{
					treeView1.SelectedNode = treeView1.SelectedNode.NextNode;
				}

				UpdateInterface();
			}

			catch (Exception exc)
			{
				MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		private void nextToolStripMenuItem_Click(object sender, EventArgs e)
		{
			try
			{
				SelectNext();
			}

			catch (Exception exc)
			{
				MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		private void SelectPrevious()
		{
			try
			{
				// Mirror of SelectNext: before the first sibling, selection wraps to the last
				// local image. For example, with 5 local images, the one at index 4 is chosen.
				if (treeView1.SelectedNode.PrevNode == null)
				{
					if (treeView1.Nodes[0].Nodes.Count > 0)
					{
						treeView1.SelectedNode = treeView1.Nodes[0].Nodes[treeView1.Nodes[0].Nodes.Count - 1];
					}
				}
				else
				{
					treeView1.SelectedNode = treeView1.SelectedNode.PrevNode;
				}

				UpdateInterface();
			}

			catch (Exception exc)
			{
				MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		private void previousToolStripMenuItem_Click(object sender, EventArgs e)
		{
			try
			{
				SelectPrevious();
			}

			catch (Exception exc)
			{
				MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		#endregion

		// ==============

#region Edit Menu: Copy image to clipboard

		private void CopyImage()
		{
			try
			{
				// With nothing loaded, the clipboard is left untouched.
				if (OriginalImage != null)
				{
					Clipboard.SetImage(OriginalImage);
				}
			}

			catch (Exception exc)
			{
				MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		private void copyToolStripMenuItem_Click(object sender, EventArgs e)
		{
			try
			{
				CopyImage();
			}

			catch (Exception exc)
			{
				MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		#endregion

		// ==============

#region Timer: Clear the status message after 5s

		private void timer1_Tick(object sender, EventArgs e)
		{
			try
			{
				// Clearing the text fires TextChanged, which re-enables the timer. Disabling it
				// after that step is what keeps it off, so these two lines must stay in this
				// order.
				toolStripStatusLabel1.Text = "";
				timer1.Enabled = false;
			}

			catch (Exception exc)
			{
				MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		private void toolStripStatusLabel1_TextChanged(object sender, EventArgs e)
		{
			try
			{
				// Turning the timer off and on again restarts the 5000 ms countdown, so every new
				// message gets a full five seconds.
				timer1.Enabled = false;
				timer1.Interval = 5000;
				timer1.Enabled = true;
			}

			catch (Exception exc)
			{
				MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		#endregion

		// ==============

#region File pane: Select a local or remote file to load

		private void SetSelectedImage()
		{
			try
			{
				// Here, we can load from local drive (path in .Tag is the file path) or from remote (path in
				// .Tag is just the remote ID of the file on the remote server).

				TreeNode tn = treeView1.SelectedNode;
				bool ValidLocalFile = false;
				bool ValidRemoteFile = false;
				int remoteID = -1;

				// The previous image is released and the title reset first, so a failed or slower
				// remote load never leaves the old picture on screen.
				UnloadImage();
				this.Text = "BravoNor";
				UpdateInterface();

				// Okay let's check... file or ID.
				if (tn != null)
				{
					// Root nodes have a null Tag. File.Exists(null) and Int32.TryParse(null) both
					// return false, so selecting a root loads nothing.
					if (File.Exists((string)tn.Tag))
					{
						ValidLocalFile = true;
					}
					else if (Int32.TryParse((string)tn.Tag, out remoteID))
					{
						// Only IDs from 1 to 59999 count as remote. For example, "42" starts a
						// remote load, while "0" or "60000" load nothing.
						if ((remoteID > 0) && (remoteID < 60000)) ValidRemoteFile = true;
					}
				}

				// Validate... load!
				if (ValidLocalFile)
				{
					LoadImage((string)tn.Tag);
					this.Text = "BravoNor - " + tn.Text;
					toolStripStatusLabel1.Text = "Image " + (string)tn.Tag + " loaded";
				}

				else if (ValidRemoteFile)
				{
					// This turns off the WinForms cross-thread check for every control in the
					// process, not just this form.
					Control.CheckForIllegalCrossThreadCalls = false;

					// RemoteFile must be set before the worker starts, since that is the ID the
					// background load uses: a load still running is let finish first, and a node
					// selected meanwhile has loaded its own picture.
					while (backgroundWorker2.IsBusy)
					{ Application.DoEvents(); System.Threading.Thread.Sleep(10); }
					// DoEvents in the wait loop can run another AfterSelect. If the selection
					// moved meanwhile, that newer call owns the load, so this one stops.
					if (treeView1.SelectedNode != tn) return;
					RemoteFile = remoteID;
					this.Text = "BravoNor - " + tn.Text;
					// The loaded picture arrives from the background worker's own handlers, not
					// from this method.
					backgroundWorker2.RunWorkerAsync();
				}

				UpdateInterface();
			}

			catch (Exception exc)
			{
				MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		private void treeView1_AfterSelect(object sender, TreeViewEventArgs e)
		{
			try
			{
				SetSelectedImage();
			}

			catch (Exception exc)
			{
				MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		private void treeView1_MouseUp(object sender, MouseEventArgs e)
		{
			try
			{
				// A right-click selects the node under the pointer, which fires AfterSelect and
				// loads it. Nodes outside any item are ignored.
				if (e.Button == MouseButtons.Right)
				{
					// Point where the mouse is clicked.
					Point p = new Point(e.X, e.Y);

					// Get the node that the user has clicked.
					TreeNode node = treeView1.GetNodeAt(p);
					if (node != null)
					{
						// Select the node the user has clicked.
						// The node appears selected until the menu is displayed on the screen.
						treeView1.SelectedNode = node;

						// Show the context menu only for local files.
						if (File.Exists((string)node.Tag))
						{
							contextMenuStrip1.Show(treeView1, p);
						}
					}
				}
			}

			catch (Exception exc)
			{
				MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		private void treeView1_DoubleClick(Object sender, EventArgs e)
		{
			try
			{
				ImageProperties();
			}

			catch (Exception exc)
			{
				MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		private void treeView1_KeyDown(Object sender, KeyEventArgs e)
		{
			try
			{
				if (e.KeyCode == Keys.Delete)
					DeleteImage();
			}

			catch (Exception exc)
			{
				MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		private void DeleteImage()
		{
			try
			{
				TreeNode tn = treeView1.SelectedNode;
				bool ValidLocalFile = false;

				// Okay let's check... just that it is local
				if (tn != null)
				{
					if (File.Exists((string)tn.Tag))
					{
						ValidLocalFile = true;
					}
				}

				// Validate... delete!
				if (ValidLocalFile)
				{
					// Confirmation
					if (MessageBox.Show("Are you sure you want to delete image " + (string)tn.Tag + "?", "Please confirm", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) == DialogResult.Yes)
					{
						// The image is unloaded before deleting, because a Bitmap built from a
						// file keeps that file open and File.Delete would fail.
						UnloadImage();
						// Selection moves away before the node is removed, so the next image loads
						// and the tree keeps a valid selection.
						SelectNext();

						tn.Remove();
						// The removed node still holds its Tag, so the path stays readable for the
						// delete and the status message.
						File.Delete((string)tn.Tag);

						toolStripStatusLabel1.Text = "File " + (string)tn.Tag + " deleted";
					}
				}
				else
				{
					toolStripStatusLabel1.Text = "No valid image file selected";
				}

				UpdateInterface();
			}

			catch (Exception exc)
			{
				MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		private void deleteToolStripMenuItem_Click(Object sender, EventArgs e)
		{
			try
			{
				DeleteImage();
			}

			catch (Exception exc)
			{
				MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		private void ImageProperties()
		{
			try
			{
				// Properties need a loaded image, since width and height come from the bitmap
				// rather than from the file.
				if (OriginalImage != null)
				{
					TreeNode tn = treeView1.SelectedNode;
					bool ValidLocalFile = false;

					// Okay let's check... just that it is local
					if (tn != null)
					{
						if (File.Exists((string)tn.Tag))
						{
							ValidLocalFile = true;
						}
					}

					// Validate... show properties!
					if (ValidLocalFile)
					{
						ImagePropertiesForm frm = new ImagePropertiesForm();

						FileInfo fileInfos = new FileInfo((string)tn.Tag);

						frm.textBox5.Text = (string)tn.Tag;
						frm.textBox1.Text = OriginalImage.Width.ToString();
						frm.textBox2.Text = OriginalImage.Height.ToString();

						// The size is shown in whole KB by integer division. For example, 150,000
						// bytes shows 146.
						frm.textBox3.Text = Convert.ToString(fileInfos.Length / 1024);
						if (fileInfos.Extension.ToLower() == ".jpg")
							frm.textBox4.Text = Convert.ToString((double)(1000 * fileInfos.Length / (OriginalImage.Width * OriginalImage.Height * 3)) / 10);	// In %, not in scale 0..1
						else
							frm.textBox4.Text = "N/A";

						frm.ShowDialog();
						// The properties form is disposed by hand because ShowDialog does not
						// dispose a modal form when it closes.
						frm.Dispose();
					}
				}
				else
				{
					toolStripStatusLabel1.Text = "No valid image file selected";
				}
			}

			catch (Exception exc)
			{
				MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		private void propertiesToolStripMenuItem1_Click(object sender, EventArgs e)
		{
			try
			{
				ImageProperties();
			}

			catch (Exception exc)
			{
				MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
		}

		#endregion

		// ==============

#region Image processing

		private void LoadImage(string file)
		{
			// In case of a problem loading the image, let's keep it unloaded
			try
			{
				// A path that does not exist is ignored, and the current image stays as it is.
				if (File.Exists(file))
				{
					// If we had an image loaded free it's resources first.
					if (OriginalImage != null)
					{
						OriginalImage.Dispose();
						// The selection, pan origin and zoom are reset, so values from the old
						// image do not carry over to the new one.
						Selected_Rectangle = new Rectangle();
						Origin = new System.Drawing.Point(0, 0);
						ZoomFactor = 1;
						GC.Collect();
					}

					// Create a new Bitmap by loading from file.
					OriginalImage = new Bitmap(file);
					// FitToScreen runs after loading because it needs the new image's size.
					FitToScreen();

					// Force the panel to be redrawn.
					panel1.Invalidate();
				}
			}

			catch (Exception exc)
			{
				MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}

		}

		#endregion
	}
}
