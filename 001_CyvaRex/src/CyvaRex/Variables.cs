/*
 * Holds process-wide shared state for a machine interface as public static fields: light states,
 * mold and zone process states, indexer input, alarm details and incoming communication strings.
 * Any part of the program can read and write these without locking. The instance methods log an
 * event to a database table, list running processes, and stop or start one external executable, so
 * callers need a `new Variables()` to use them. LogSystemEvent also updates the static
 * strEventLog, which ties the two halves together.
 */
using System;
using System.Windows.Forms;
using System.Diagnostics;
using MySql.Data.MySqlClient;

namespace CyvaRex
{
    class Variables
    {
        public static string strAlarmStateLight = "";
        public static string strIdleStateLight = "";
        public static string strRunningStateLight = "";
        public static string strBravonorAlarm = "";
        public static bool boolReconnectGrabber = false;
        public static bool boolReconnectIO = false;

        public static string strIndexerRaw = "";
        public static string strIndexerBin = "";
        public static string strIndexerBinBuilt = "";

        public static string strMold1ProcessState = "";
        public static string strMold2ProcessState = "";
        public static string strMold3ProcessState = "";
        public static string strMold4ProcessState = "";
        public static string strMold5ProcessState = "";

        public static string strZone1ProcessState = "";
        public static string strZone2ProcessState = "";
        public static string strZone3ProcessState = "";
        public static string strZone4ProcessState = "";
        public static string strZone5ProcessState = "";

        public static string strRedLightStatus;
        public static string strYellowLightStatus;
        public static string strGreenLightStatus;

        public static long lngMillis;

        public static long lngRemoteStartTimeout;
        public static long lngRemoteStartOn;

        /// <summary>
        /// Records the description twice: as a timestamped line in the shared strEventLog, and as a
        /// row in tbl_system_event_log with event, date and time in separate columns, written
        /// through DBClass.
        /// </summary>
        public void LogSystemEvent(string strDescription)
        {
            string strSql = "";

            
            // The result has the form "yyyy-MM-dd HH:mm:ss>>description", and each call overwrites
            // the previous value.
            strEventLog = DateTime.Now.ToString("yyyy-MM-dd") + " " + DateTime.Now.ToString("HH:mm:ss") + ">>" + strDescription;

            DBClass db = new DBClass();

            // Save log to database.
            strSql = "insert into tbl_system_event_log (event, date, time) values (";
            // A null description is stored as an empty event. EscapeString keeps quotes inside the
            // text from ending the SQL string literal.
            strSql = strSql + "'" + MySqlHelper.EscapeString(strDescription ?? "") + "', ";
            strSql = strSql + "'" + DateTime.Now.ToString("yyyy-MM-dd") + "', ";
            strSql = strSql + "'" + DateTime.Now.ToString("HH:mm:ss") + "') ";

            db.RunInsertDeleteUpdateQry(strSql);
        }

        public static int intStartButtonPressed;

        public static string strProcessState;
        public static string strLightStatus;
        public static bool boolCapState;
        public static bool boolClearState;

        public static string strActDat; //actual data being received

        public static int intConnStatus; //connection status

        public static bool boolEnterKeyHeld;

        public static long lngIndexerInputStateDec;
        public static string strIndexerInputStateHex;

        public static int intMachineHeldState;
        public static string strMachineAlarm;
        public static string strMachineAlarmDateTime;

        public static int intSoftstartSent;

        /// <summary>
        /// Written by LogSystemEvent and holds only the most recently logged line.
        /// </summary>
        public static string strEventLog;

        public static int intStartButtonPressedState;

        public static long lngRefreshQgemClock;
        public static string strIncomingStringBuilder;
        public static string strMachineSoftwareCommStatus;


        public static string strPrevIncomingState;
        public static string strReceiveProcessState;
        public static string strControlMoldPress;
        public static string strExecuteCommand;
        public static string strFrame2ShowHide;
        public static string strIncoming;
        public static string strPushQueueLabel;
        public static string strPushQueueMsg;
        public static string strPushQueueQueue;
        public static bool boolQueuePushed;

        public static string strWhichStartButtonClicked;

        /// <summary>
        /// Joins the name of every running process with a non-empty name, putting four spaces
        /// before each one, so the result starts with spaces unless it is empty.
        /// </summary>
        public string ReturnProcesses()
        {
            string strProcessNames = "";
            Process[] processlist = Process.GetProcesses();

            foreach (Process process in processlist)
            {
                if (process.ProcessName != "")
                {
                    strProcessNames = strProcessNames + "    " + process.ProcessName;
                }
            }

            return strProcessNames;
        }

        /// <summary>
        /// GetProcessesByName matches the name without its .exe extension. When no process matches,
        /// the loop does nothing.
        /// </summary>
        public void KillQGem()
        {
            foreach (Process process in Process.GetProcessesByName("Qgem3.0.1"))
            {
                process.Kill();
            }
        }

        /// <summary>
        /// Starts the executable from a fixed absolute path. Process.Start throws if the file
        /// cannot be started.
        /// </summary>
        public void RunQGem()
        {
            System.Diagnostics.Process.Start("C:\\QGEMService\\Qgem3.0.1.exe");
        }
    }
}
