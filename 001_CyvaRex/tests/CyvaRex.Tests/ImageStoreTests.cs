/*
 * Runs the image viewer side of ViewImageForm against a newly made store of three images, calling
 * its private click and mouse handlers and reading its private fields. xUnit makes a new instance
 * for each test. So the constructor rebuilds the store folder and writes Settings.xml with
 * ImageStore set to that folder's C: path. It then shows a new form, which lists the store and
 * opens its first image. The properties read the tree, zoom, origin, pane and loaded bitmap
 * straight from the form, and Dialogs answers the dialogs that each handler opens.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Serialization;
using proInfiniteOCR;
using TestKit;
using Xunit;
using static CyvaRex.Tests.FormAccess;

namespace CyvaRex.Tests
{
    /// <summary>The image store jobs, through the form's own handlers, on a store of three images.</summary>
    public class ImageStoreTests : IDisposable
    {
        /// <summary>
        /// Store and the ImageStore path in Settings.xml must name the same folder, reached as C:\
        /// under this root.
        /// </summary>
        static readonly string Root = Environment.GetEnvironmentVariable("CDRIVE_ROOT") ?? "/tmp/kit-test-C";
        static readonly string Store = Root + "/Infinite/RawAlarm/store6";
        readonly ViewImageForm form;

        public ImageStoreTests()
        {
            // Deleting the folder first keeps files from an earlier test, such as the sub folder
            // from the preferences test, out of the listing.
            if (Directory.Exists(Store)) Directory.Delete(Store, true);
            Directory.CreateDirectory(Store);
            // Three sizes and two formats, in name order, so the tree order and each fitted zoom
            // are known in advance.
            MakeImage("a.bmp", 400, 300, ImageFormat.Bmp);
            MakeImage("b.jpg", 200, 100, ImageFormat.Jpeg);
            MakeImage("c.jpg", 50, 40, ImageFormat.Jpeg);
            Directory.CreateDirectory(Root + "/ProgramData/Infinite");
            // The form reads its settings from this file when it starts; only ImageStore is set,
            // and every other field keeps Persistent's default.
            using (var w = new StreamWriter(Root + "/ProgramData/Infinite/Settings.xml"))
                new XmlSerializer(typeof(Persistent)).Serialize(w, new Persistent { ImageStore = @"C:\Infinite\RawAlarm\store6\" });

            form = new ViewImageForm();
            StopTimers(form);
            form.WindowState = FormWindowState.Normal;
            Dialogs.Expect();
            form.Show();
            // The condition never holds, so this only lets 300 ms of the form's messages run,
            // which gives the load and first fit time to finish.
            Pump.Until(() => false, 300);
        }

        public void Dispose()
        {
            // The exit test closes the form itself, so Close is skipped when the form is already
            // disposed.
            if (!form.IsDisposed) form.Close();
        }

        static void MakeImage(string name, int w, int h, ImageFormat format)
        {
            using (var b = new Bitmap(w, h))
            {
                using (var g = Graphics.FromImage(b))
                    g.FillEllipse(Brushes.Blue, 0, 0, w, h);
                b.Save(Path.Combine(Store, name), format);
            }
        }

        TreeView Tree { get { return Get<TreeView>(form, "treeView1"); } }
        string Selected { get { return Tree.SelectedNode.Text; } }
        double Zoom { get { return Get<double>(form, "ZoomFactor"); } }
        Point Origin { get { return Get<Point>(form, "Origin"); } }
        Size Pane { get { return Get<Panel>(form, "panel1").ClientSize; } }
        Bitmap Image { get { return Get<Bitmap>(form, "OriginalImage"); } }

        [Fact]
        public void StartListsTheStoreAndShowsTheFirstImageFitted()
        {
            Assert.Equal(new[] { "a.bmp", "b.jpg", "c.jpg" }, Tree.Nodes[0].Nodes.Cast<TreeNode>().Select(n => n.Text));
            Assert.Equal("a.bmp", Selected);
            Assert.Equal(new Size(400, 300), Image.Size);
            // Fitting takes the smaller of the two scale factors, so the whole 400x300 image
            // shows.
            Assert.Equal(Math.Min(Pane.Width / 400.0, Pane.Height / 300.0), Zoom, 6);
            Assert.True(Get<ToolStripMenuItem>(form, "menuSave").Enabled);
            Assert.True(Get<ToolStripMenuItem>(form, "menuDelete").Enabled);
            Assert.False(Get<ToolStripMenuItem>(form, "menuSnapshot").Enabled);   // no device port open

            // The second root node has no image behind it, so the image is dropped and the image
            // commands turn off.
            Tree.SelectedNode = Tree.Nodes[1];                              // "Remote Images": nothing to show
            Assert.Null(Image);
            Assert.False(Get<ToolStripMenuItem>(form, "menuSave").Enabled);
            Assert.False(Get<ToolStripButton>(form, "buttonZoomIn").Enabled);
            Assert.False(Get<ToolStripMenuItem>(form, "menuDelete").Enabled);
        }

        [Fact]
        public void NextAndPreviousWrapAtTheEnds()
        {
            // Previous from the first image wraps to the last, and Next from the last wraps back
            // to the first.
            Call(form, "toolStripButton4_Click");                 // Previous from the first
            Assert.Equal("c.jpg", Selected);
            Call(form, "toolStripButton10_Click");                // Next from the last
            Assert.Equal("a.bmp", Selected);
            Call(form, "nextToolStripMenuItem_Click");
            Assert.Equal("b.jpg", Selected);
            Assert.Equal(new Size(200, 100), Image.Size);
        }

        [Fact]
        public void ZoomFitActualInOutAndRectangle()
        {
            // Actual pixels sets the zoom to 1; zooming in takes it to 1.25, and zooming out
            // brings it back to 1.
            Call(form, "toolStripButton8_Click");                 // actual pixels, centre kept
            Assert.Equal(1, Zoom);
            Call(form, "toolStripButton5_Click");                 // in
            Assert.Equal(1.25, Zoom, 6);
            Call(form, "toolStripButton1_Click");                 // out
            Assert.Equal(1, Zoom, 6);

            // The zoom stays 1 through the resize, and Origin stays within 0..200 by 0..150, which
            // is the 400x300 image less the 200x150 pane.
            Get<Panel>(form, "panel1").Size = new Size(200, 150);     // a kept zoom survives a resize; the view stays in the image
            Assert.Equal(1, Zoom, 6);
            Assert.True(Origin.X >= 0 && Origin.X <= 200 && Origin.Y >= 0 && Origin.Y <= 150);
            // At zoom 1 the scroll bars set Origin directly: values 150 and 100 give (150, 100).
            Get<HScrollBar>(form, "hScrollBar1").Value = 150;          // the scroll bars move Origin
            Get<VScrollBar>(form, "vScrollBar1").Value = 100;
            Assert.Equal(new Point(150, 100), Origin);

            Call(form, "toolStripButton7_Click");                 // rectangle: drag (10,10)-(60,35) on the pane
            // Pressing at (10,10) and moving to (40,30) gives a 30x20 rectangle; releasing at
            // (60,35) makes it 50x25.
            Call(form, "panel1_MouseDown", form, new MouseEventArgs(MouseButtons.Left, 1, 10, 10, 0));
            Call(form, "panel1_MouseMove", form, new MouseEventArgs(MouseButtons.Left, 0, 40, 30, 0));
            Assert.Equal(new Rectangle(10, 10, 30, 20), Get<Rectangle>(form, "Selected_Rectangle"));
            Call(form, "panel1_MouseUp", form, new MouseEventArgs(MouseButtons.Left, 1, 60, 35, 0));
            // A 50x25 rectangle in a 200x150 pane zooms to min(4, 6) = 4; its corner, (10,10) on
            // the pane at zoom 1, is image pixel (150+10, 100+10) = (160,110), which becomes
            // Origin and the scroll value.
            Assert.Equal(Math.Min(200 / 50.0, 150 / 25.0), Zoom, 6);
            Assert.Equal(new Point(160, 110), Origin);
            Assert.Equal(160, Get<HScrollBar>(form, "hScrollBar1").Value);

            Call(form, "zoomToFitToolStripMenuItem_Click");       // context menu fit, refitted on resize
            // A 400x300 image fitted to 200x150 gives min(0.5, 0.5) = 0.5 with the image at the
            // corner; in a 100x150 pane the fit becomes min(0.25, 0.5) = 0.25, so the fit is
            // redone on resize.
            Assert.Equal(0.5, Zoom, 6);
            Assert.Equal(Point.Empty, Origin);
            Get<Panel>(form, "panel1").Size = new Size(100, 150);
            Assert.Equal(0.25, Zoom, 6);
        }

        [Fact]
        public void SaveCopyWritesTheFormatOfTheChosenFilter()
        {
            string path = Root + "/copy.img";
            File.Delete(path);
            // The fourth filter is chosen; the saved format follows the filter, not the .img
            // extension.
            Dialogs.Expect(Dialogs.File(path, 4));          // "PNG Files", whatever the name says
            Call(form, "toolStripButton3_Click");
            using (var saved = new Bitmap(path))
                Assert.Equal(ImageFormat.Png.Guid, saved.RawFormat.Guid);
        }

        [Fact]
        public void CopyPutsTheImageOnTheClipboard()
        {
            Clipboard.Clear();
            // The context menu's Copy item runs this handler.
            Call(form, "connectToolStripMenuItem_Click");         // context menu "Copy"
            // Only the presence of an image is checked, not its pixels.
            Assert.True(Clipboard.ContainsImage());         // Mono hands no image back to its own process
        }

        [Fact]
        public void DeleteAsksAndOnlyYesDeletes()
        {
            // Answering "No" to the confirm must leave a.bmp in place.
            Dialogs.Expect(Dialogs.Click("No"));
            Call(form, "removeToolStripMenuItem_Click");
            Assert.StartsWith("Are you sure you want to delete image", Dialogs.Shown.Single());
            Assert.True(File.Exists(Store + "/a.bmp"));

            Dialogs.Expect(Dialogs.Click("Yes"));
            // Both delete menu items ask the same question; this one is answered Yes, so the tree
            // drops a.bmp and selects the image after it.
            Call(form, "deleteToolStripMenuItem_Click");
            Assert.False(File.Exists(Store + "/a.bmp"));
            Assert.Equal(new[] { "b.jpg", "c.jpg" }, Tree.Nodes[0].Nodes.Cast<TreeNode>().Select(n => n.Text));
            Assert.Equal("b.jpg", Selected);
        }

        [Fact]
        public void PropertiesShowPathSizeAndJpegRatio()
        {
            Call(form, "nextToolStripMenuItem_Click");
            string[] shown = null;
            Dialogs.Expect(Dialogs.Fill<ImagePropertiesForm>(f => shown = new[] { f.textBox5.Text, f.textBox1.Text, f.textBox2.Text, f.textBox3.Text, f.textBox4.Text }));
            Call(form, "toolStripButton6_Click");
            long length = new FileInfo(Store + "/b.jpg").Length;
            // The expected fields are the node's Tag as the path, 200 and 100, the size in whole
            // KiB, and 1000*length/60000 in integer division, divided by 10; for example, a
            // 3000-byte file gives 50 and shows 5.
            Assert.Equal(new[] { (string)Tree.SelectedNode.Tag, "200", "100", (length / 1024).ToString(), ((1000 * length / 60000) / 10.0).ToString() }, shown);
        }

        [Fact]
        public void PreferencesRefuseAMissingFolderAndReloadTheList()
        {
            // A folder that does not exist under the C: root, together with a ticked checkBox1.
            Dialogs.Expect(Dialogs.Fill<ApplicationPreferencesForm>(f => { f.textBox1.Text = @"C:\Infinite\nowhere"; f.checkBox1.Checked = true; }));
            Call(form, "preferencesToolStripMenuItem_Click");
            // Shown[1] is the second dialog; the refusal leaves ImageStore unchanged, while the
            // checkbox still sets SearchMultiple.
            Assert.StartsWith("Directory doesn't exist:\nC:\\Infinite\\nowhere", Dialogs.Shown[1]);
            var persistent = Get<Config>(form, "config").persistent;
            Assert.Equal(@"C:\Infinite\RawAlarm\store6\", persistent.ImageStore);
            Assert.True(persistent.SearchMultiple);

            Directory.CreateDirectory(Store + "/sub");
            // Moving c.jpg into sub means the reloaded list shows only the new folder's contents.
            File.Move(Store + "/c.jpg", Store + "/sub/c.jpg");
            Dialogs.Expect(Dialogs.Fill<ApplicationPreferencesForm>(f => { f.textBox1.Text = @"C:\Infinite\RawAlarm\store6\sub"; f.radioButton3.Checked = true; }));
            Call(form, "preferencesToolStripMenuItem_Click");
            // A trailing backslash is added to the chosen folder.
            Assert.Equal(@"C:\Infinite\RawAlarm\store6\sub\", persistent.ImageStore);
            Assert.True(persistent.ReadConfigOnConnection && !persistent.WriteConfigOnConnection);
            Assert.Equal("c.jpg", Tree.Nodes[0].Nodes.Cast<TreeNode>().Single().Text);

            // Exit saves the settings, so the reread file holds the new ImageStore.
            Call(form, "exitToolStripMenuItem_Click");            // the settings go back to Settings.xml
            using (var r = new StreamReader(Root + "/ProgramData/Infinite/Settings.xml"))
                Assert.Equal(@"C:\Infinite\RawAlarm\store6\sub\", ((Persistent)new XmlSerializer(typeof(Persistent)).Deserialize(r)).ImageStore);
        }

        [Fact]
        public void StatusLineClearsAfterFiveSeconds()
        {
            var status = Get<ToolStripStatusLabel>(form, "toolStripStatusLabel1");
            status.Text = "Zoomed";
            // The text must survive four seconds and clear within the next three, so it clears
            // between four and seven seconds after it is set.
            Assert.False(Pump.Until(() => status.Text == "", 4000));
            Assert.True(Pump.Until(() => status.Text == "", 3000));
        }
    }
}
