using System;
using System.Data;
using MySql.Data.MySqlClient;

namespace CyvaRex
{
    public partial class ViewImageForm
    {
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }        

        private void timerImageMgr_Tick(object sender, EventArgs e)
        {

            if (intPulseStart == 1)
            {
                chkOut0.Checked = false;
                chkOut1.Checked = false;
                BuildOutputBinary();
                mb.WriteCoils(short.Parse(txtValueOut.Text));

                intPulseStart = 0;
                timerImageMgr.Enabled = false;
                
                Variables.boolEnterKeyHeld = true;
            }
            intPulseStart = 1;            
        }

        private void timerRemoteCommand_Tick(object sender, EventArgs e)
        {
            string strSQL;
            DataTable dtCommand = new DataTable();
            DBClass objDBClass = new DBClass();
            int intID = 0;
            string strSetting = "";

            Variables.strMachineSoftwareCommStatus = "";
            MachineCommSendData("00");
            System.Threading.Thread.Sleep(200);

            if (intPulseStartAllowed == 1)
            {
                strSQL = "select * from tbl_remote_command where status = '1' order by id desc limit 1 ";
                dtCommand = objDBClass.GetRecords(strSQL);

                if (dtCommand.Rows.Count > 0)
                {
                    strSetting = dtCommand.Rows[0]["command"].ToString();
                    intID = int.Parse(dtCommand.Rows[0]["id"].ToString());

                    if (strSetting == "Start")
                    {
                        strSQL = "update tbl_remote_command set status = '0' where id = " + intID;
                        objDBClass.RunInsertDeleteUpdateQry(strSQL);

                        if (Variables.strWhichStartButtonClicked == "101")
                        {
                            MachineCommSendData("10");
                        }
                        else if (Variables.strWhichStartButtonClicked == "202")
                        {
                            // release
                            MachineCommSendData("101");
                        }

                        Variables.boolEnterKeyHeld = false;
                    }
                    else if (strSetting == "Start1")
                    {
                        strSQL = "update tbl_remote_command set status = '0' where id = " + intID;
                        objDBClass.RunInsertDeleteUpdateQry(strSQL);
                        // mold press control...
                        Variables.strControlMoldPress = "Enable Press 1";
                    }
                    else if (strSetting == "Start2")
                    {
                        strSQL = "update tbl_remote_command set status = '0' where id = " + intID;
                        objDBClass.RunInsertDeleteUpdateQry(strSQL);
                        // mold press control...
                        Variables.strControlMoldPress = "Enable Press 2";
                    }
                    else if (strSetting == "Start3")
                    {
                        strSQL = "update tbl_remote_command set status = '0' where id = " + intID;
                        objDBClass.RunInsertDeleteUpdateQry(strSQL);
                        // mold press control...
                        Variables.strControlMoldPress = "Enable Press 3";
                    }
                    else if (strSetting == "Stop")
                    {
                        strSQL = "update tbl_remote_command set status = '0' where id = " + intID;
                        objDBClass.RunInsertDeleteUpdateQry(strSQL);

                        MachineCommSendData("20");

                        intPulseStart = 0;
                        timerImageMgr.Enabled = true;
                    }
                    else if (strSetting == "Stop1")
                    {
                        strSQL = "update tbl_remote_command set status = '0' where id = " + intID;
                        objDBClass.RunInsertDeleteUpdateQry(strSQL);
                        // mold press control...
                        Variables.strControlMoldPress = "Disable Press 1";
                    }
                    else if (strSetting == "Stop2")
                    {
                        strSQL = "update tbl_remote_command set status = '0' where id = " + intID;
                        objDBClass.RunInsertDeleteUpdateQry(strSQL);
                        // mold press control...
                        Variables.strControlMoldPress = "Disable Press 2";
                    }
                    else if (strSetting == "Stop3")
                    {
                        strSQL = "update tbl_remote_command set status = '0' where id = " + intID;
                        objDBClass.RunInsertDeleteUpdateQry(strSQL);
                        // mold press control...
                        Variables.strControlMoldPress = "Disable Press 3";
                    }
                    else if (strSetting == "Open")
                    {
                        strSQL = "update tbl_remote_command set status = '0' where id = " + intID;
                        objDBClass.RunInsertDeleteUpdateQry(strSQL);

                        chkOut0.Checked = true;
                        BuildOutputBinary();
                        mb.WriteCoils(short.Parse(txtValueOut.Text));

                        Variables.intMachineHeldState = 1;
                    }
                    else if (strSetting == "Close")
                    {
                        strSQL = "update tbl_remote_command set status = '0' where id = " + intID;
                        objDBClass.RunInsertDeleteUpdateQry(strSQL);
                        chkOut0.Checked = false;
                        BuildOutputBinary();
                        mb.WriteCoils(short.Parse(txtValueOut.Text));

                        Variables.intMachineHeldState = 0;
                    }

                }
            }
            intPulseStartAllowed = 1;

            if (Variables.boolReconnectGrabber)
            {
                Variables.boolReconnectGrabber = false;
                ConnectDevice();
            }


            if (Variables.boolReconnectIO)
            {
                Variables.boolReconnectIO = false;

                this.lstPorts.Items.Clear();
                this.lstBaudrate.Items.Clear();
                string[] ports = System.IO.Ports.SerialPort.GetPortNames();
                foreach (string port in ports)
                {
                    lstPorts.Items.Add(port);
                }
                string[] baudrate = { "9600", "19200", "38400", "57600", "115200", "230400" };
                foreach (string baud in baudrate)
                {
                    lstBaudrate.Items.Add(baud);
                }

                ConnectIOCard();
            }
        }

        private void timerMillis_Tick(object sender, EventArgs e)
        {
            lngMillis++;
            if (lngMillis > 9200000000000000000)
            {
                lngMillis = 1;
            }

            Variables.lngMillis = lngMillis;
        }

        private void btnProdSendRelease_Click(object sender, EventArgs e)
        {
            PushMessage(config.persistent.UnholdCommandString, "", config.persistent.ListenQueuePath);
            lblProductionMessage.Text = "RELEASE Has Been Sent Successfully.";
            lblProductionMessage.Visible = true;
            lngProductionMessageTimeout = lngMillis + 300;
        }

        private void btnProdSendStart_Click(object sender, EventArgs e)
        {
            PushMessage("START", "", config.persistent.ListenQueuePath);
            lblProductionMessage.Text = "START Has Been Sent Successfully.";
            lblProductionMessage.Visible = true;
            lngProductionMessageTimeout = lngMillis + 300;
        }

        private void btnProdSendStop_Click(object sender, EventArgs e)
        {
            PushMessage("STOP", "", config.persistent.ListenQueuePath);
            lblProductionMessage.Text = "STOP Has Been Sent Successfully.";
            lblProductionMessage.Visible = true;
            lngProductionMessageTimeout = lngMillis + 300;
        }

        private void timerMultiple_Tick(object sender, EventArgs e)
        {
            string machineid = "val machineid";
            string recipefilename = "val recipefilename";
            string qty = "20";
            string qtyreject = "3";
            string cycletime = "6000";
            string substatus = "val substatus";
            
            PublishMQTT(machineid, recipefilename, qty, qtyreject, cycletime, substatus);
            PublishCloudData(machineid, recipefilename, qty, qtyreject, cycletime, substatus);
        }

        private void PublishMQTT(string machineid, string recipefilename, string qty, string qtyreject, string cycletime, string substatus)
        {
            string strContent1;

            strContent1 = "{\"screenprintlog\": [{\"date\": \"" + DateTime.Now.ToString("yyyy-MM-dd");
            strContent1 = strContent1 + "\", \"time\": \"" + DateTime.Now.ToString("HH:mm:ss");
            strContent1 = strContent1 + "\",\"machineid\": \"" + machineid + "";
            strContent1 = strContent1 + "\",\"recipe\": \"" + recipefilename + "";
            strContent1 = strContent1 + "\",\"qty\": \"" + qty + "";
            strContent1 = strContent1 + "\",\"rejects\": \"" + qtyreject + "";
            strContent1 = strContent1 + "\",\"cycletime\": \"" + cycletime + "";
            strContent1 = strContent1 + "\",\"substatus\": \"" + substatus + "\"}]}";
            clientSub.Publish(strMQTTtopic, System.Text.Encoding.UTF8.GetBytes(strContent1),
                        2,
                        false);
        }

        private static string EscapeSqlValue(string value)
        {
            return value == null ? null : MySqlHelper.EscapeString(value);
        }

        private void PublishCloudData(string machineid, string recipefilename, string qty, string qtyreject, string cycletime, string substatus)
        {
            string strSQL;
            BravoNor.DBClassCloud objDBClassCloud = new BravoNor.DBClassCloud();

            strSQL = "insert into tbl_mac_process_logs (mac_id, recipe_file_name, qty_unit, qty_reject, cycle_time, sub_status, date, time) values (";
            strSQL = strSQL + "'" + EscapeSqlValue(machineid) + "', ";
            strSQL = strSQL + "'" + EscapeSqlValue(recipefilename) + "', ";
            strSQL = strSQL + "'" + EscapeSqlValue(qty) + "', ";
            strSQL = strSQL + "'" + EscapeSqlValue(qtyreject) + "', ";
            strSQL = strSQL + "'" + EscapeSqlValue(cycletime) + "', ";
            strSQL = strSQL + "'" + EscapeSqlValue(substatus) + "', ";
            strSQL = strSQL + "'" + DateTime.Now.ToString("yyyy-MM-dd") + "', ";
            strSQL = strSQL + "'" + DateTime.Now.ToString("HH:mm:ss") + "') ";
            objDBClassCloud.RunInsertDeleteUpdateQry(strSQL);
        }
    }
}
