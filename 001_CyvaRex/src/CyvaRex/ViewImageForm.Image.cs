using System;
using System.Drawing;
using System.Windows.Forms;

namespace CyvaRex
{
    public partial class ViewImageForm : Form
    {
        private void UpdateInterface() { throw new NotImplementedException(); }
        private void UnloadImage() { throw new NotImplementedException(); }
        private void FitToScreen() { throw new NotImplementedException(); }

        private void zoomToFitToolStripMenuItem_Click(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void zoomToFitToolStripMenuItem1_Click(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void zoomActualPixelsToolStripMenuItem_Click(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void zoomActualPixelsToolStripMenuItem1_Click(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void zoomRectangleToolStripMenuItem_Click(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void zoomRectangleToolStripMenuItem1_Click(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void zoomInToolStripMenuItem_Click(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void zoomOutToolStripMenuItem_Click(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void vScrollBar1_ValueChanged(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void hScrollBar1_ValueChanged(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void panel1_SizeChanged(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void panel1_Resize(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void panel1_Paint(object sender, PaintEventArgs e) { throw new NotImplementedException(); }
        private void panel1_MouseDown(object sender, MouseEventArgs e) { throw new NotImplementedException(); }
        private void panel1_MouseMove(object sender, MouseEventArgs e) { throw new NotImplementedException(); }
        private void panel1_MouseUp(object sender, MouseEventArgs e) { throw new NotImplementedException(); }

        private void toolStripButton1_Click(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void toolStripButton2_Click(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void toolStripButton3_Click(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void toolStripButton4_Click(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void toolStripButton5_Click(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void toolStripButton6_Click(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void toolStripButton7_Click(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void toolStripButton8_Click(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void toolStripButton10_Click(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void saveImageAsToolStripMenuItem_Click(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void removeToolStripMenuItem_Click(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void propertiesToolStripMenuItem_Click(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void connectToolStripMenuItem_Click(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void preferencesToolStripMenuItem_Click(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void menuOpenImageStore_Click(object sender, EventArgs e) { throw new NotImplementedException(); }
    }
}
