using System;
using System.ComponentModel;
using System.IO.Ports;
using System.Windows.Forms;

namespace CyvaRex
{
    public partial class ViewImageForm : Form
    {
        private void serialPort1_DataReceived(object sender, SerialDataReceivedEventArgs e) { throw new NotImplementedException(); }
        private void EnableDataTimer(Object state) { throw new NotImplementedException(); }
        private void CreateNodeStructure(Object state) { throw new NotImplementedException(); }
        private void ConnectDevice() { throw new NotImplementedException(); }
        private void backgroundWorker1_DoWork(object sender, DoWorkEventArgs e) { throw new NotImplementedException(); }
        private void backgroundWorker2_DoWork(object sender, DoWorkEventArgs e) { throw new NotImplementedException(); }

        private void menuConnect_Click(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void menuDisconnect_Click(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void menuSnapshot_Click(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void counterToolStripMenuItem_Click(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void deviceConfigurationToolStripMenuItem_Click(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void toolStripButton9_Click(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void toolStripButton11_Click(object sender, EventArgs e) { throw new NotImplementedException(); }
    }
}
