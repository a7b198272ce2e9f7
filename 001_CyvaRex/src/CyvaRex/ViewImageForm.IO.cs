/*
 * Reads and writes eight bits on an I/O card through mb, shows production state on a timer, and
 * sends strings to the machine software. Eight output checkboxes are packed into one number, shown
 * in txtValueOut and parsed back for mb.WriteCoils. A value from mb.ReadInputs is unpacked into
 * eight input checkboxes, on a button press or on each timer tick while polling is checked and
 * mb.Connected is true. Each string for the machine software goes over its own TCP connection to
 * the host and port from app settings, and the reply or the error text is left in
 * Variables.strMachineSoftwareCommStatus.
 */
using System;
using System.Configuration;
using System.IO;
using System.Messaging;
using System.Net.Sockets;
using System.Text;
using System.Windows.Forms;

namespace CyvaRex
{
    public partial class ViewImageForm : Form
    {
        /// <summary>
        /// Read once, when the form is built; a missing key leaves null, and int.Parse in
        /// MachineCommSendData then throws into its catch.
        /// </summary>
        private string strMachineSoftwareHost = ConfigurationManager.AppSettings["MachineSoftwareHost"];
        private string strMachineSoftwarePort = ConfigurationManager.AppSettings["MachineSoftwarePort"];

        private void ConnectIOCard()
        {
            try
            {
                // A baud text that is not a number throws before Connect, so the label reads Not
                // Connected; port and baud are stored only after Connect returns.
                mb.Connect(lstPorts.Text, int.Parse(lstBaudrate.Text));
                config.persistent.IOPort = lstPorts.Text;
                config.persistent.IOBoud = lstBaudrate.Text;
                lblConnStatus.Text = "Connected";
            }
            catch (Exception exc)
            {
                lblConnStatus.Text = "Not Connected";
                lblErrorMessage.Text = exc.Message;
            }
        }

        private void BuildOutputBinary()
        {
            CheckBox[] bits = { chkOut0, chkOut1, chkOut2, chkOut3, chkOut4, chkOut5, chkOut6, chkOut7 };
            // Bit i is set for each checked chkOut i, e.g. chkOut0 and chkOut3 give 1 + 8 = 9; the
            // result is 0 to 255.
            int value = 0;
            for (int i = 0; i < bits.Length; i++)
            {
                if (bits[i].Checked)
                    value += 1 << i;
            }
            // The text box carries the value to btnWrite_Click, which parses it back.
            txtValueOut.Text = value.ToString();
        }

        private void ShowInputs(short value)
        {
            CheckBox[] bits = { chkIn0, chkIn1, chkIn2, chkIn3, chkIn4, chkIn5, chkIn6, chkIn7 };
            txtValueIn.Text = value.ToString();
            // Shift binds tighter than &, so this tests bit i, e.g. 5 checks chkIn0 and chkIn2;
            // bits above 7 show only in txtValueIn.
            for (int i = 0; i < bits.Length; i++)
                bits[i].Checked = (value >> i & 1) == 1;
        }

        private void btnConnect_Click(object sender, EventArgs e)
        {
            ConnectIOCard();
        }

        private void btnWrite_Click(object sender, EventArgs e)
        {
            try
            {
                BuildOutputBinary();
                mb.WriteCoils(short.Parse(txtValueOut.Text));
            }
            catch (Exception exc)
            {
                lblErrorMessage.Text = exc.Message;
            }
        }

        private void btnRead_Click(object sender, EventArgs e)
        {
            try
            {
                ShowInputs(mb.ReadInputs());
            }
            catch (Exception exc)
            {
                lblErrorMessage.Text = exc.Message;
            }
        }

        private void timerModbusIOCard_Tick(object sender, EventArgs e)
        {
            // With polling off or no connection, only the labels below are refreshed.
            if (chkStartPolling.Checked && mb.Connected)
            {
                try
                {
                    ShowInputs(mb.ReadInputs());
                }
                catch (Exception exc)
                {
                    lblErrorMessage.Text = exc.Message;
                }
            }

            lblProdLightState.Text = Variables.strProcessState;
            lblProdCapState.Text = Variables.boolCapState.ToString();
            lblProdClearState.Text = Variables.boolClearState.ToString();
            lblProdIsHeld.Text = Variables.intMachineHeldState.ToString();
            lblProdConn.Text = Variables.intConnStatus.ToString();
            lblProdActData.Text = Variables.strActDat;

            // The label is hidden once lngMillis passes the timeout; nothing here shows it again.
            if (lngMillis > lngProductionMessageTimeout)
                lblProductionMessage.Visible = false;
        }

        private void PushMessage(string strLabel, String strMessage, string strQueuePath)
        {
            MessageQueue MQ = new MessageQueue(strQueuePath);
            System.Messaging.Message M = new System.Messaging.Message(strMessage);
            MQ.Send(M, strLabel);
        }

        private void MachineCommSendData(string strData)
        {
            try
            {
                using (TcpClient client = new TcpClient())
                {
                    // Each write and the reply read have one second; a longer wait throws and the
                    // exception text becomes the status.
                    client.ReceiveTimeout = 1000;
                    client.SendTimeout = 1000;
                    client.Connect(strMachineSoftwareHost, int.Parse(strMachineSoftwarePort));
                    NetworkStream stream = client.GetStream();
                    // Characters outside ASCII are sent as '?'.
                    byte[] data = Encoding.ASCII.GetBytes(strData);
                    stream.Write(data, 0, data.Length);
                    // One code a connection: closing our side ends the code, the software's close ends its answer.
                    client.Client.Shutdown(SocketShutdown.Send);
                    // ReadToEnd returns only when the software closes its side, so the whole reply
                    // is kept.
                    Variables.strMachineSoftwareCommStatus = new StreamReader(stream, Encoding.ASCII).ReadToEnd();
                }
            }
            catch (Exception exc)
            {
                // The status holds either the last reply or the last error, never both.
                Variables.strMachineSoftwareCommStatus = exc.Message;
            }
        }
    }
}
