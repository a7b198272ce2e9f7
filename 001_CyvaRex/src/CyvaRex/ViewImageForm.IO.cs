using System;
using System.Windows.Forms;

namespace CyvaRex
{
    public partial class ViewImageForm : Form
    {
        private void ConnectIOCard() { throw new NotImplementedException(); }
        private void BuildOutputBinary() { throw new NotImplementedException(); }
        private void btnConnect_Click(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void btnWrite_Click(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void btnRead_Click(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void timerModbusIOCard_Tick(object sender, EventArgs e) { throw new NotImplementedException(); }
        private void PushMessage(string strLabel, String strMessage, string strQueuePath) { throw new NotImplementedException(); }
        private void MachineCommSendData(string strData) { throw new NotImplementedException(); }
    }
}
