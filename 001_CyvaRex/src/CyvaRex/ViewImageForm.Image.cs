/*
 * Shows OriginalImage in panel1 with zoom and scrolling, and sets which commands are enabled.
 * Origin is the top-left image pixel shown and ZoomFactor the screen pixels per image pixel; fit,
 * zoom, rectangle zoom and resize all change these, then call UpdateScrollBars to clamp Origin and
 * set the bars, then invalidate panel1 so Paint draws from Origin. Moving a bar writes its value
 * back into Origin. A rectangle zoom takes arming, then mouse down, move and up on panel1.
 * UpdateInterface enables items from three facts: an image is loaded, the selected tree node's Tag
 * is an existing file, and serialPort1 is open.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using System.Windows.Forms;

namespace CyvaRex
{
    public partial class ViewImageForm : Form
    {
        // Zoom in and out multiply or divide ZoomFactor by this step.
        private const double ZoomStep = 1.25;
        // True while ZoomFactor is the fitted one, so a resized panel fits the image again.
        private bool ZoomIsFit = false;
        // Zoom rectangle armed: the next drag on panel1 selects the area to zoom to.
        private bool ZoomRectangleArmed = false;
        /// <summary>
        /// Set from mouse down to mouse up of an armed drag; Paint draws the red rectangle only
        /// while it is true.
        /// </summary>
        private bool ZoomRectangleDragging = false;
        /// <summary>
        /// Pane point where the drag began, the fixed corner of the rectangle.
        /// </summary>
        private Point ZoomRectangleStart;

        // ==============

#region Interface state

        private void UpdateInterface()
        {
            // Workers reach this too: the controls are touched on the UI thread only.
            if (InvokeRequired)
            {
                // BeginInvoke queues the call and returns, so a worker thread does not wait for
                // the update.
                BeginInvoke(new MethodInvoker(UpdateInterface));
                return;
            }

            try
            {
                bool ImageLoaded = (OriginalImage != null);
                // A Tag that is not a string gives null, and File.Exists returns false for null.
                bool LocalFile = (treeView1.SelectedNode != null && File.Exists(treeView1.SelectedNode.Tag as string));
                bool PortOpen = serialPort1.IsOpen;

                menuSave.Enabled = buttonSave.Enabled = saveImageAsToolStripMenuItem.Enabled = ImageLoaded;
                // connectToolStripMenuItem runs the copy handler, so it follows ImageLoaded.
                menuCopy.Enabled = connectToolStripMenuItem.Enabled = ImageLoaded;
                menuDelete.Enabled = removeToolStripMenuItem.Enabled = LocalFile;
                menuImageProperties.Enabled = buttonImageProperties.Enabled = propertiesToolStripMenuItem.Enabled = (ImageLoaded && LocalFile);
                menuNext.Enabled = menuPrevious.Enabled = buttonNext.Enabled = buttonPrevious.Enabled = (treeView1.SelectedNode != null);

                menuZoomFit.Enabled = buttonZoomFit.Enabled = zoomToFitToolStripMenuItem.Enabled = ImageLoaded;
                menuZoomPixels.Enabled = buttonZoomPixels.Enabled = zoomActualPixelsToolStripMenuItem.Enabled = ImageLoaded;
                menuZoomRectangle.Enabled = buttonZoomRectangle.Enabled = zoomRectangleToolStripMenuItem.Enabled = ImageLoaded;
                menuZoomIn.Enabled = buttonZoomIn.Enabled = ImageLoaded;
                menuZoomOut.Enabled = buttonZoomOut.Enabled = ImageLoaded;

                // Connect and disconnect items are always enabled opposite to each other.
                menuConnect.Enabled = buttonConnect.Enabled = !PortOpen;
                menuDisconnect.Enabled = PortOpen;
                menuSnapshot.Enabled = buttonSnapshot.Enabled = PortOpen;
                menuGetCounter.Enabled = PortOpen;
            }

            catch (Exception exc)
            {
                MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        #endregion

        // ==============

#region Image pane: zoom and scroll

        private void UnloadImage()
        {
            if (OriginalImage != null)
            {
                // Disposed before the reference is dropped so the image's resources are freed now.
                OriginalImage.Dispose();
                OriginalImage = null;
            }
            // The next image starts at top-left, zoom 1, not fitted, with no rectangle zoom
            // pending.
            Selected_Rectangle = new Rectangle();
            Origin = new Point(0, 0);
            ZoomFactor = 1;
            ZoomIsFit = false;
            ZoomRectangleArmed = false;
            ZoomRectangleDragging = false;
            panel1.Cursor = Cursors.Default;
            // With no image both bars get length 0 and are disabled.
            UpdateScrollBars();
            panel1.Invalidate();
        }

        private void FitToScreen()
        {
            // A minimized window has no room: the resize on restore fits it.
            if (OriginalImage == null || panel1.ClientSize.Width <= 0 || panel1.ClientSize.Height <= 0)
                return;

            // The smaller ratio makes the whole image fit: a 1600x800 image in an 800x600 pane
            // gets min(0.5, 0.75) = 0.5 and fills 800x400.
            ZoomFactor = Math.Min((double)panel1.ClientSize.Width / OriginalImage.Width, (double)panel1.ClientSize.Height / OriginalImage.Height);
            Origin = new Point(0, 0);
            ZoomIsFit = true;
            UpdateScrollBars();
            panel1.Invalidate();
        }

        /// <summary>
        /// Sets a new zoom that keeps the image pixel at the centre of the pane where it is.
        /// </summary>
        private void SetZoom(double NewZoom)
        {
            if (OriginalImage == null)
                return;

            // CentreX is the image pixel now at the pane centre, e.g. Origin.X 100, width 800,
            // zoom 2 gives 100 + 800 / 4 = 300.
            double CentreX = Origin.X + panel1.ClientSize.Width / (2 * ZoomFactor);
            double CentreY = Origin.Y + panel1.ClientSize.Height / (2 * ZoomFactor);
            ZoomFactor = NewZoom;
            ZoomIsFit = false;
            // Going on from that example, zoom 4 puts Origin.X at 300 - 800 / 8 = 200; the cast
            // truncates and UpdateScrollBars clamps, so near an edge the centre can shift.
            Origin = new Point((int)(CentreX - panel1.ClientSize.Width / (2 * ZoomFactor)), (int)(CentreY - panel1.ClientSize.Height / (2 * ZoomFactor)));
            UpdateScrollBars();
            panel1.Invalidate();
        }

        private void ArmZoomRectangle()
        {
            if (OriginalImage == null)
                return;

            ZoomRectangleArmed = true;
            panel1.Cursor = Cursors.Cross;
            // This status text stays until other code replaces it.
            toolStripStatusLabel1.Text = "Drag a rectangle on the image to zoom to it";
        }

        /// <summary>
        /// Keeps Origin inside the image and sets the scroll bars to the part of it shown.
        /// </summary>
        private void UpdateScrollBars()
        {
            int ImageWidth = 0, ImageHeight = 0, VisibleWidth = 0, VisibleHeight = 0;
            if (OriginalImage != null)
            {
                ImageWidth = OriginalImage.Width;
                ImageHeight = OriginalImage.Height;
                // Pane size in image pixels, kept between 1 and the image size, e.g. an 800 pane
                // at zoom 2 on a 1000 wide image shows 400.
                VisibleWidth = Math.Max(1, Math.Min(ImageWidth, (int)(panel1.ClientSize.Width / ZoomFactor)));
                VisibleHeight = Math.Max(1, Math.Min(ImageHeight, (int)(panel1.ClientSize.Height / ZoomFactor)));
            }
            // Min then Max keeps Origin from 0 to size minus visible, 600 in that example; when
            // the whole image fits, or there is none, it becomes 0.
            Origin = new Point(Math.Max(0, Math.Min(Origin.X, ImageWidth - VisibleWidth)), Math.Max(0, Math.Min(Origin.Y, ImageHeight - VisibleHeight)));

            SetScrollBar(hScrollBar1, ImageWidth, VisibleWidth, Origin.X);
            SetScrollBar(vScrollBar1, ImageHeight, VisibleHeight, Origin.Y);
        }

        private void SetScrollBar(ScrollBar Bar, int Length, int Visible, int Value)
        {
            // Value is an image pixel; the bar's largest reachable value is Length - Visible.
            Bar.Enabled = (Visible < Length);
            Bar.Minimum = 0;
            // Value is set last, once Maximum is set; Origin was clamped to 0 to Length - Visible,
            // within 0 to Maximum, so the value is in range.
            Bar.Maximum = Math.Max(0, Length - 1);
            Bar.LargeChange = Math.Max(1, Visible);
            // Arrow steps move a tenth of the shown part, at least one pixel.
            Bar.SmallChange = Math.Max(1, Visible / 10);
            Bar.Value = Value;
        }

        /// <summary>
        /// Each zoom command catches its own errors and shows them in a message box, so a failure
        /// does not close the form.
        /// </summary>
        private void zoomToFitToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            try
            {
                FitToScreen();
            }

            catch (Exception exc)
            {
                MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        private void zoomActualPixelsToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            try
            {
                SetZoom(1);
            }

            catch (Exception exc)
            {
                MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        private void zoomRectangleToolStripMenuItem1_Click(object sender, EventArgs e)
        {
            try
            {
                ArmZoomRectangle();
            }

            catch (Exception exc)
            {
                MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        private void zoomInToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                // Repeated zoom in gives 1.25, 1.5625 and so on; no upper or lower limit is
                // applied here.
                SetZoom(ZoomFactor * ZoomStep);
            }

            catch (Exception exc)
            {
                MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        private void zoomOutToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                SetZoom(ZoomFactor / ZoomStep);
            }

            catch (Exception exc)
            {
                MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        private void vScrollBar1_ValueChanged(object sender, EventArgs e)
        {
            // Bar values do not pass the clamp here; the bar's reach already matches it. Values
            // set by UpdateScrollBars come back here too, leaving Origin the same.
            Origin.Y = vScrollBar1.Value;
            panel1.Invalidate();
        }

        private void hScrollBar1_ValueChanged(object sender, EventArgs e)
        {
            Origin.X = hScrollBar1.Value;
            panel1.Invalidate();
        }

        private void panel1_SizeChanged(object sender, EventArgs e)
        {
            // Resize (raised first) has set the zoom; the part shown and the bars follow.
            UpdateScrollBars();
            // Repaints at the new size even when the zoom did not change.
            panel1.Invalidate();
        }

        private void panel1_Resize(object sender, EventArgs e)
        {
            // A fitted image stays fitted; any other zoom is kept.
            if (ZoomIsFit)
                FitToScreen();
        }

        private void panel1_Paint(object sender, PaintEventArgs e)
        {
            try
            {
                if (OriginalImage != null)
                {
                    // Only the part of the image from Origin that fits the pane is drawn.
                    float SourceWidth = Math.Min(OriginalImage.Width - Origin.X, (float)(panel1.ClientSize.Width / ZoomFactor) + 1);
                    // The extra pixel, as for width, covers a row only partly in view, e.g. a 600
                    // high pane at zoom 2 draws 301 rows when the image has them.
                    float SourceHeight = Math.Min(OriginalImage.Height - Origin.Y, (float)(panel1.ClientSize.Height / ZoomFactor) + 1);
                    // Above 1 each image pixel shows as a sharp block; at 1 or below the Graphics
                    // default mode is kept.
                    if (ZoomFactor > 1)
                        e.Graphics.InterpolationMode = InterpolationMode.NearestNeighbor;
                    // The source part scaled by ZoomFactor is drawn from the pane's top-left; the
                    // part past the pane edge, e.g. 602 for 301 rows at zoom 2, is clipped.
                    e.Graphics.DrawImage(OriginalImage,
                        new RectangleF(0, 0, (float)(SourceWidth * ZoomFactor), (float)(SourceHeight * ZoomFactor)),
                        new RectangleF(Origin.X, Origin.Y, SourceWidth, SourceHeight), GraphicsUnit.Pixel);
                }

                // Selected_Rectangle is in pane coordinates, not image pixels, while dragging.
                if (ZoomRectangleDragging)
                {
                    using (Pen pen = new Pen(Color.Red) { DashStyle = DashStyle.Dash })
                        e.Graphics.DrawRectangle(pen, Selected_Rectangle);
                }
            }

            catch (Exception exc)
            {
                lblErrorMessage.Text = exc.Message;
            }
        }

        private void panel1_MouseDown(object sender, MouseEventArgs e)
        {
            // Only the left button starts a drag; other buttons leave the zoom armed.
            if (ZoomRectangleArmed && e.Button == MouseButtons.Left)
            {
                ZoomRectangleDragging = true;
                ZoomRectangleStart = e.Location;
                Selected_Rectangle = new Rectangle(e.Location, Size.Empty);
            }
        }

        private void panel1_MouseMove(object sender, MouseEventArgs e)
        {
            if (ZoomRectangleDragging)
            {
                // Min and max normalize the corners, so a drag up or to the left still has a
                // positive width and height.
                Selected_Rectangle = Rectangle.FromLTRB(Math.Min(ZoomRectangleStart.X, e.X), Math.Min(ZoomRectangleStart.Y, e.Y),
                    Math.Max(ZoomRectangleStart.X, e.X), Math.Max(ZoomRectangleStart.Y, e.Y));
                panel1.Invalidate();
            }
        }

        private void panel1_MouseUp(object sender, MouseEventArgs e)
        {
            try
            {
                if (!ZoomRectangleDragging)
                    return;

                // Applies the release point so the rectangle ends where the mouse was let go.
                panel1_MouseMove(sender, e);
                ZoomRectangleDragging = false;
                // One drag uses up the arming; another zoom rectangle must be armed again.
                ZoomRectangleArmed = false;
                panel1.Cursor = Cursors.Default;

                // A click without a drag leaves the zoom as it is.
                if (OriginalImage != null && Selected_Rectangle.Width > 2 && Selected_Rectangle.Height > 2)
                {
                    // The dragged area, in image pixels, becomes the part shown.
                    double Left = Origin.X + Selected_Rectangle.X / ZoomFactor;
                    // Left and Top use the old ZoomFactor, so they come before it changes, e.g.
                    // Origin.X 100, rectangle X 50 at zoom 2 gives 125.
                    double Top = Origin.Y + Selected_Rectangle.Y / ZoomFactor;
                    // The smaller ratio fits the whole rectangle: 200x100 in an 800x600 pane at
                    // zoom 1 gives min(4, 6) = 4, and the longer side shows more around it.
                    ZoomFactor *= Math.Min((double)panel1.ClientSize.Width / Selected_Rectangle.Width, (double)panel1.ClientSize.Height / Selected_Rectangle.Height);
                    ZoomIsFit = false;
                    // Truncated to whole pixels and then clamped by UpdateScrollBars.
                    Origin = new Point((int)Left, (int)Top);
                    UpdateScrollBars();
                }
                // Cleared so the repaint leaves no rectangle and the next drag starts empty.
                Selected_Rectangle = new Rectangle();
                panel1.Invalidate();
            }

            catch (Exception exc)
            {
                MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        #endregion

        // ==============

#region Toolbar, context menu and file menu actions

        private void toolStripButton1_Click(object sender, EventArgs e)
        {
            // Toolbar and context menu handlers only call the matching menu handlers, so a change
            // to an action belongs in those.
            zoomOutToolStripMenuItem_Click(sender, e);
        }

        private void toolStripButton2_Click(object sender, EventArgs e)
        {
            zoomToFitToolStripMenuItem1_Click(sender, e);
        }

        private void toolStripButton3_Click(object sender, EventArgs e)
        {
            saveAsToolStripMenuItem_Click(sender, e);
        }

        private void toolStripButton4_Click(object sender, EventArgs e)
        {
            previousToolStripMenuItem_Click(sender, e);
        }

        private void toolStripButton5_Click(object sender, EventArgs e)
        {
            zoomInToolStripMenuItem_Click(sender, e);
        }

        private void toolStripButton6_Click(object sender, EventArgs e)
        {
            propertiesToolStripMenuItem1_Click(sender, e);
        }

        private void toolStripButton7_Click(object sender, EventArgs e)
        {
            zoomRectangleToolStripMenuItem1_Click(sender, e);
        }

        private void toolStripButton8_Click(object sender, EventArgs e)
        {
            zoomActualPixelsToolStripMenuItem1_Click(sender, e);
        }

        private void toolStripButton10_Click(object sender, EventArgs e)
        {
            nextToolStripMenuItem_Click(sender, e);
        }

        private void saveImageAsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            saveAsToolStripMenuItem_Click(sender, e);
        }

        private void removeToolStripMenuItem_Click(object sender, EventArgs e)
        {
            deleteToolStripMenuItem_Click(sender, e);
        }

        private void propertiesToolStripMenuItem_Click(object sender, EventArgs e)
        {
            propertiesToolStripMenuItem1_Click(sender, e);
        }

        private void zoomToFitToolStripMenuItem_Click(object sender, EventArgs e)
        {
            zoomToFitToolStripMenuItem1_Click(sender, e);
        }

        private void zoomActualPixelsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            zoomActualPixelsToolStripMenuItem1_Click(sender, e);
        }

        private void zoomRectangleToolStripMenuItem_Click(object sender, EventArgs e)
        {
            zoomRectangleToolStripMenuItem1_Click(sender, e);
        }

        private void connectToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Runs the copy handler.
            copyToolStripMenuItem_Click(sender, e);
        }

        private void preferencesToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                Preferences();
            }

            catch (Exception exc)
            {
                MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        private void menuOpenImageStore_Click(object sender, EventArgs e)
        {
            try
            {
                // Process.Start passes the path to the shell, which opens it with its default
                // program; a missing or empty path ends in the message box.
                Process.Start(config.persistent.ImageStore);
            }

            catch (Exception exc)
            {
                MessageBox.Show(exc.Message + "\n" + exc.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        #endregion
    }
}
