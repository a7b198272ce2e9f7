/*
 * Creates and lays out the window's menus, toolbars, panels, serial port and timers, and attaches
 * each one to this class's event handlers.
 */
using System;
using System.IO;
using System.Net.Sockets;
using System.Threading;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using MySql.Data.MySqlClient;
using System.Collections.Concurrent;
using System.Drawing;
using System.ComponentModel;
using System.Configuration;
using Microsoft.Win32;
using M2Mqtt;
using M2Mqtt.Messages;

namespace CyvaRex {
  public partial class ViewImageForm : Form {

    /// <summary>
    /// Layout stays suspended until every property is set. Four of the six timers start enabled at
    /// once.
    /// </summary>
    private void InitializeComponent() {
      components = new Container();
      ComponentResourceManager resources = new ComponentResourceManager(typeof(ViewImageForm));
      statusStrip1 = new StatusStrip();
      toolStripStatusLabel1 = new ToolStripStatusLabel();
      toolStripProgressBar1 = new ToolStripProgressBar();
      menuStrip1 = new MenuStrip();
      fileToolStripMenuItem = new ToolStripMenuItem();
      menuSave = new ToolStripMenuItem();
      menuOpenImageStore = new ToolStripMenuItem();
      toolStripSeparator1 = new ToolStripSeparator();
      menuPreferences = new ToolStripMenuItem();
      toolStripSeparator10 = new ToolStripSeparator();
      menuExit = new ToolStripMenuItem();
      editToolStripMenuItem = new ToolStripMenuItem();
      menuNext = new ToolStripMenuItem();
      menuPrevious = new ToolStripMenuItem();
      toolStripSeparator4 = new ToolStripSeparator();
      menuCopy = new ToolStripMenuItem();
      toolStripSeparator5 = new ToolStripSeparator();
      menuDelete = new ToolStripMenuItem();
      toolStripSeparator6 = new ToolStripSeparator();
      menuImageProperties = new ToolStripMenuItem();
      zoomToolStripMenuItem = new ToolStripMenuItem();
      menuZoomFit = new ToolStripMenuItem();
      menuZoomPixels = new ToolStripMenuItem();
      menuZoomRectangle = new ToolStripMenuItem();
      toolStripSeparator8 = new ToolStripSeparator();
      menuZoomIn = new ToolStripMenuItem();
      menuZoomOut = new ToolStripMenuItem();
      deviceToolStripMenuItem = new ToolStripMenuItem();
      menuConnect = new ToolStripMenuItem();
      menuDisconnect = new ToolStripMenuItem();
      menuSnapshot = new ToolStripMenuItem();
      menuGetCounter = new ToolStripMenuItem();
      toolStripSeparator9 = new ToolStripSeparator();
      menuConfiguration = new ToolStripMenuItem();
      toolStripContainer1 = new ToolStripContainer();
      splitContainer1 = new SplitContainer();
      gbProduction = new GroupBox();
      label11 = new Label();
      label9 = new Label();
      label8 = new Label();
      label7 = new Label();
      label6 = new Label();
      label5 = new Label();
      treeView1 = new TreeView();
      gbProductionRight = new GroupBox();
      lblProdIsHeld = new Label();
      lblProductionMessage = new Label();
      btnProdEnd = new Button();
      btnProdSendStop = new Button();
      btnProdSendStart = new Button();
      btnProdSendRelease = new Button();
      lblProdActData = new Label();
      lblProdClearState = new Label();
      lblProdCapState = new Label();
      lblProdConn = new Label();
      lblProdLightState = new Label();
      lblDebugText = new Label();
      lblErrorMessage = new Label();
      lblConnStatus = new Label();
      chkStartPolling = new CheckBox();
      groupBox2 = new GroupBox();
      chkIn7 = new CheckBox();
      chkIn6 = new CheckBox();
      chkIn4 = new CheckBox();
      chkIn2 = new CheckBox();
      chkIn0 = new CheckBox();
      chkIn5 = new CheckBox();
      chkIn3 = new CheckBox();
      chkIn1 = new CheckBox();
      btnRead = new Button();
      txtValueIn = new TextBox();
      label2 = new Label();
      groupBox1 = new GroupBox();
      chkOut7 = new CheckBox();
      chkOut6 = new CheckBox();
      chkOut3 = new CheckBox();
      chkOut2 = new CheckBox();
      chkOut1 = new CheckBox();
      chkOut5 = new CheckBox();
      chkOut4 = new CheckBox();
      chkOut0 = new CheckBox();
      btnWrite = new Button();
      txtValueOut = new TextBox();
      label1 = new Label();
      groupBox3 = new GroupBox();
      btnConnect = new Button();
      lstBaudrate = new ComboBox();
      lstPorts = new ComboBox();
      label3 = new Label();
      label4 = new Label();
      panel2 = new Panel();
      panel1 = new DoubleBufferPanel();
      contextMenuStrip1 = new ContextMenuStrip(components);
      zoomToFitToolStripMenuItem = new ToolStripMenuItem();
      zoomActualPixelsToolStripMenuItem = new ToolStripMenuItem();
      zoomRectangleToolStripMenuItem = new ToolStripMenuItem();
      toolStripSeparator7 = new ToolStripSeparator();
      connectToolStripMenuItem = new ToolStripMenuItem();
      toolStripSeparator3 = new ToolStripSeparator();
      saveImageAsToolStripMenuItem = new ToolStripMenuItem();
      removeToolStripMenuItem = new ToolStripMenuItem();
      toolStripSeparator2 = new ToolStripSeparator();
      propertiesToolStripMenuItem = new ToolStripMenuItem();
      vScrollBar1 = new VScrollBar();
      hScrollBar1 = new HScrollBar();
      toolStrip2 = new ToolStripEx();
      buttonConnect = new ToolStripButton();
      buttonSnapshot = new ToolStripButton();
      buttonSave = new ToolStripButton();
      buttonPrevious = new ToolStripButton();
      buttonNext = new ToolStripButton();
      buttonImageProperties = new ToolStripButton();
      toolStrip1 = new ToolStripEx();
      buttonZoomIn = new ToolStripButton();
      buttonZoomOut = new ToolStripButton();
      buttonZoomFit = new ToolStripButton();
      buttonZoomPixels = new ToolStripButton();
      buttonZoomRectangle = new ToolStripButton();
      saveFileDialog1 = new SaveFileDialog();
      timer1 = new System.Windows.Forms.Timer(components);
      serialPort1 = new System.IO.Ports.SerialPort(components);
      backgroundWorker1 = new BackgroundWorker();
      backgroundWorker2 = new BackgroundWorker();
      timerModbusIOCard = new System.Windows.Forms.Timer(components);
      timerImageMgr = new System.Windows.Forms.Timer(components);
      timerRemoteCommand = new System.Windows.Forms.Timer(components);
      timerMillis = new System.Windows.Forms.Timer(components);
      timerMultiple = new System.Windows.Forms.Timer(components);
      statusStrip1.SuspendLayout();
      menuStrip1.SuspendLayout();
      toolStripContainer1.ContentPanel.SuspendLayout();
      toolStripContainer1.TopToolStripPanel.SuspendLayout();
      toolStripContainer1.SuspendLayout();
      ((ISupportInitialize)splitContainer1).BeginInit();
      splitContainer1.Panel1.SuspendLayout();
      splitContainer1.Panel2.SuspendLayout();
      splitContainer1.SuspendLayout();
      gbProduction.SuspendLayout();
      gbProductionRight.SuspendLayout();
      groupBox2.SuspendLayout();
      groupBox1.SuspendLayout();
      groupBox3.SuspendLayout();
      contextMenuStrip1.SuspendLayout();
      toolStrip2.SuspendLayout();
      toolStrip1.SuspendLayout();
      SuspendLayout();
      //
      // statusStrip1
      //
      statusStrip1.Items.AddRange(new ToolStripItem[] { toolStripStatusLabel1, toolStripProgressBar1 });
      statusStrip1.LayoutStyle = ToolStripLayoutStyle.HorizontalStackWithOverflow;
      statusStrip1.Location = new Point(0, 711);
      statusStrip1.Name = "statusStrip1";
      statusStrip1.Size = new Size(1254, 22);
      statusStrip1.TabIndex = 0;
      statusStrip1.Text = "statusStrip1";
      //
      // toolStripStatusLabel1
      //
      toolStripStatusLabel1.Name = "toolStripStatusLabel1";
      toolStripStatusLabel1.Size = new Size(87, 17);
      toolStripStatusLabel1.Text = "Infinite Control";
      toolStripStatusLabel1.TextChanged += new EventHandler(toolStripStatusLabel1_TextChanged);
      //
      // toolStripProgressBar1
      //
      toolStripProgressBar1.Alignment = ToolStripItemAlignment.Right;
      toolStripProgressBar1.AutoSize = false;
      toolStripProgressBar1.Maximum = 25;
      toolStripProgressBar1.Name = "toolStripProgressBar1";
      toolStripProgressBar1.Size = new Size(200, 16);
      //
      // menuStrip1
      //
      menuStrip1.Items.AddRange(new ToolStripItem[] { fileToolStripMenuItem, editToolStripMenuItem, zoomToolStripMenuItem, deviceToolStripMenuItem });
      menuStrip1.Location = new Point(0, 0);
      menuStrip1.Name = "menuStrip1";
      menuStrip1.Size = new Size(1254, 24);
      menuStrip1.TabIndex = 1;
      menuStrip1.Text = "menuStrip1";
      //
      // fileToolStripMenuItem
      //
      fileToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[] { menuSave, menuOpenImageStore, toolStripSeparator1, menuPreferences, toolStripSeparator10, menuExit });
      fileToolStripMenuItem.Name = "fileToolStripMenuItem";
      fileToolStripMenuItem.Size = new Size(37, 20);
      fileToolStripMenuItem.Text = "File";
      //
      // menuSave
      //
      menuSave.Name = "menuSave";
      menuSave.ShortcutKeys = Keys.Control | Keys.S;
      menuSave.Size = new Size(221, 22);
      menuSave.Text = "Save Image Copy...";
      menuSave.Click += new EventHandler(saveAsToolStripMenuItem_Click);
      //
      // menuOpenImageStore
      //
      menuOpenImageStore.Name = "menuOpenImageStore";
      menuOpenImageStore.ShortcutKeys = Keys.Control | Keys.O;
      menuOpenImageStore.Size = new Size(221, 22);
      menuOpenImageStore.Text = "Open Image Store...";
      menuOpenImageStore.Click += new EventHandler(menuOpenImageStore_Click);
      //
      // toolStripSeparator1
      //
      toolStripSeparator1.Name = "toolStripSeparator1";
      toolStripSeparator1.Size = new Size(218, 6);
      //
      // menuPreferences
      //
      menuPreferences.Name = "menuPreferences";
      menuPreferences.Size = new Size(221, 22);
      menuPreferences.Text = "Application Preferences...";
      menuPreferences.Click += new EventHandler(preferencesToolStripMenuItem_Click);
      //
      // toolStripSeparator10
      //
      toolStripSeparator10.Name = "toolStripSeparator10";
      toolStripSeparator10.Size = new Size(218, 6);
      //
      // menuExit
      //
      menuExit.Name = "menuExit";
      menuExit.Size = new Size(221, 22);
      menuExit.Text = "Exit";
      menuExit.Click += new EventHandler(exitToolStripMenuItem_Click);
      //
      // editToolStripMenuItem
      //
      editToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[] { menuNext, menuPrevious, toolStripSeparator4, menuCopy, toolStripSeparator5, menuDelete, toolStripSeparator6, menuImageProperties });
      editToolStripMenuItem.Name = "editToolStripMenuItem";
      editToolStripMenuItem.Size = new Size(52, 20);
      editToolStripMenuItem.Text = "Image";
      //
      // menuNext
      //
      menuNext.Name = "menuNext";
      menuNext.Size = new Size(180, 22);
      menuNext.Text = "Next";
      menuNext.Click += new EventHandler(nextToolStripMenuItem_Click);
      //
      // menuPrevious
      //
      menuPrevious.Name = "menuPrevious";
      menuPrevious.Size = new Size(180, 22);
      menuPrevious.Text = "Previous";
      menuPrevious.Click += new EventHandler(previousToolStripMenuItem_Click);
      //
      // toolStripSeparator4
      //
      toolStripSeparator4.Name = "toolStripSeparator4";
      toolStripSeparator4.Size = new Size(177, 6);
      //
      // menuCopy
      //
      menuCopy.Name = "menuCopy";
      menuCopy.ShortcutKeys = Keys.Control | Keys.C;
      menuCopy.Size = new Size(180, 22);
      menuCopy.Text = "Copy Image";
      menuCopy.Click += new EventHandler(copyToolStripMenuItem_Click);
      //
      // toolStripSeparator5
      //
      toolStripSeparator5.Name = "toolStripSeparator5";
      toolStripSeparator5.Size = new Size(177, 6);
      //
      // menuDelete
      //
      menuDelete.Name = "menuDelete";
      menuDelete.Size = new Size(180, 22);
      menuDelete.Text = "Delete";
      menuDelete.Click += new EventHandler(deleteToolStripMenuItem_Click);
      //
      // toolStripSeparator6
      //
      toolStripSeparator6.Name = "toolStripSeparator6";
      toolStripSeparator6.Size = new Size(177, 6);
      //
      // menuImageProperties
      //
      menuImageProperties.Name = "menuImageProperties";
      menuImageProperties.Size = new Size(180, 22);
      menuImageProperties.Text = "Properties...";
      menuImageProperties.Click += new EventHandler(propertiesToolStripMenuItem1_Click);
      //
      // zoomToolStripMenuItem
      //
      zoomToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[] { menuZoomFit, menuZoomPixels, menuZoomRectangle, toolStripSeparator8, menuZoomIn, menuZoomOut });
      zoomToolStripMenuItem.Name = "zoomToolStripMenuItem";
      zoomToolStripMenuItem.Size = new Size(51, 20);
      zoomToolStripMenuItem.Text = "Zoom";
      //
      // menuZoomFit
      //
      menuZoomFit.Name = "menuZoomFit";
      menuZoomFit.ShortcutKeys = Keys.Control | Keys.F;
      menuZoomFit.Size = new Size(222, 22);
      menuZoomFit.Text = "Zoom To Fit";
      menuZoomFit.Click += new EventHandler(zoomToFitToolStripMenuItem1_Click);
      //
      // menuZoomPixels
      //
      menuZoomPixels.Name = "menuZoomPixels";
      menuZoomPixels.ShortcutKeys = Keys.Control | Keys.A;
      menuZoomPixels.Size = new Size(222, 22);
      menuZoomPixels.Text = "Zoom Actual Pixels";
      menuZoomPixels.Click += new EventHandler(zoomActualPixelsToolStripMenuItem1_Click);
      //
      // menuZoomRectangle
      //
      menuZoomRectangle.Name = "menuZoomRectangle";
      menuZoomRectangle.Size = new Size(222, 22);
      menuZoomRectangle.Text = "Zoom Rectangle";
      menuZoomRectangle.Click += new EventHandler(zoomRectangleToolStripMenuItem1_Click);
      //
      // toolStripSeparator8
      //
      toolStripSeparator8.Name = "toolStripSeparator8";
      toolStripSeparator8.Size = new Size(219, 6);
      //
      // menuZoomIn
      //
      menuZoomIn.Name = "menuZoomIn";
      menuZoomIn.ShortcutKeys = Keys.Control | Keys.Oemplus;
      menuZoomIn.Size = new Size(222, 22);
      menuZoomIn.Text = "Zoom In";
      menuZoomIn.Click += new EventHandler(zoomInToolStripMenuItem_Click);
      //
      // menuZoomOut
      //
      menuZoomOut.Name = "menuZoomOut";
      menuZoomOut.ShortcutKeys = Keys.Control | Keys.OemMinus;
      menuZoomOut.Size = new Size(222, 22);
      menuZoomOut.Text = "Zoom Out";
      menuZoomOut.Click += new EventHandler(zoomOutToolStripMenuItem_Click);
      //
      // deviceToolStripMenuItem
      //
      deviceToolStripMenuItem.DropDownItems.AddRange(new ToolStripItem[] { menuConnect, menuDisconnect, menuSnapshot, menuGetCounter, toolStripSeparator9, menuConfiguration });
      deviceToolStripMenuItem.Name = "deviceToolStripMenuItem";
      deviceToolStripMenuItem.Size = new Size(54, 20);
      deviceToolStripMenuItem.Text = "Device";
      //
      // menuConnect
      //
      menuConnect.Name = "menuConnect";
      menuConnect.ShortcutKeys = Keys.Control | Keys.D;
      menuConnect.Size = new Size(220, 22);
      menuConnect.Text = "Connect to Device";
      menuConnect.Click += new EventHandler(menuConnect_Click);
      //
      // menuDisconnect
      //
      menuDisconnect.Name = "menuDisconnect";
      menuDisconnect.Size = new Size(220, 22);
      menuDisconnect.Text = "Disconnect from Device";
      menuDisconnect.Click += new EventHandler(menuDisconnect_Click);
      //
      // menuSnapshot
      //
      menuSnapshot.Name = "menuSnapshot";
      menuSnapshot.ShortcutKeys = Keys.Control | Keys.T;
      menuSnapshot.Size = new Size(220, 22);
      menuSnapshot.Text = "Take a Snapshot";
      menuSnapshot.Click += new EventHandler(menuSnapshot_Click);
      //
      // menuGetCounter
      //
      menuGetCounter.Name = "menuGetCounter";
      menuGetCounter.ShortcutKeys = Keys.Control | Keys.G;
      menuGetCounter.Size = new Size(220, 22);
      menuGetCounter.Text = "Get Picture Counter";
      menuGetCounter.Click += new EventHandler(counterToolStripMenuItem_Click);
      //
      // toolStripSeparator9
      //
      toolStripSeparator9.Name = "toolStripSeparator9";
      toolStripSeparator9.Size = new Size(217, 6);
      //
      // menuConfiguration
      //
      menuConfiguration.Name = "menuConfiguration";
      menuConfiguration.Size = new Size(220, 22);
      menuConfiguration.Text = "Device Configuration...";
      menuConfiguration.Click += new EventHandler(deviceConfigurationToolStripMenuItem_Click);
      //
      // toolStripContainer1
      //
      toolStripContainer1.BottomToolStripPanelVisible = false;
      toolStripContainer1.ContentPanel.Controls.Add(splitContainer1);
      toolStripContainer1.ContentPanel.Size = new Size(1254, 577);
      toolStripContainer1.Dock = DockStyle.Fill;
      toolStripContainer1.LeftToolStripPanelVisible = false;
      toolStripContainer1.Location = new Point(0, 24);
      toolStripContainer1.Name = "toolStripContainer1";
      toolStripContainer1.RightToolStripPanelVisible = false;
      toolStripContainer1.Size = new Size(1254, 687);
      toolStripContainer1.TabIndex = 2;
      toolStripContainer1.Text = "toolStripContainer1";
      toolStripContainer1.TopToolStripPanel.Controls.Add(toolStrip2);
      toolStripContainer1.TopToolStripPanel.Controls.Add(toolStrip1);
      //
      // splitContainer1
      //
      splitContainer1.Dock = DockStyle.Fill;
      splitContainer1.Location = new Point(0, 0);
      splitContainer1.Margin = new Padding(0);
      splitContainer1.Name = "splitContainer1";
      splitContainer1.Panel1.Controls.Add(gbProduction);
      splitContainer1.Panel1.Controls.Add(treeView1);
      splitContainer1.Panel2.Controls.Add(gbProductionRight);
      splitContainer1.Panel2.Controls.Add(lblDebugText);
      splitContainer1.Panel2.Controls.Add(lblErrorMessage);
      splitContainer1.Panel2.Controls.Add(lblConnStatus);
      splitContainer1.Panel2.Controls.Add(chkStartPolling);
      splitContainer1.Panel2.Controls.Add(groupBox2);
      splitContainer1.Panel2.Controls.Add(groupBox1);
      splitContainer1.Panel2.Controls.Add(groupBox3);
      splitContainer1.Panel2.Controls.Add(panel2);
      splitContainer1.Panel2.Controls.Add(panel1);
      splitContainer1.Panel2.Controls.Add(vScrollBar1);
      splitContainer1.Panel2.Controls.Add(hScrollBar1);
      splitContainer1.Size = new Size(1254, 577);
      splitContainer1.SplitterDistance = 266;
      splitContainer1.TabIndex = 0;
      //
      // gbProduction
      //
      gbProduction.Controls.Add(label11);
      gbProduction.Controls.Add(label9);
      gbProduction.Controls.Add(label8);
      gbProduction.Controls.Add(label7);
      gbProduction.Controls.Add(label6);
      gbProduction.Controls.Add(label5);
      gbProduction.Location = new Point(3, 420);
      gbProduction.Name = "gbProduction";
      gbProduction.Size = new Size(221, 168);
      gbProduction.TabIndex = 22;
      gbProduction.TabStop = false;
      //
      // label11
      //
      label11.AutoSize = true;
      label11.Location = new Point(23, 89);
      label11.Name = "label11";
      label11.Size = new Size(40, 13);
      label11.TabIndex = 5;
      label11.Text = "Is Held";
      //
      // label9
      //
      label9.AutoSize = true;
      label9.Location = new Point(20, 130);
      label9.Name = "label9";
      label9.Size = new Size(43, 13);
      label9.TabIndex = 4;
      label9.Text = "Act Dat";
      //
      // label8
      //
      label8.AutoSize = true;
      label8.Location = new Point(4, 66);
      label8.Name = "label8";
      label8.Size = new Size(59, 13);
      label8.TabIndex = 3;
      label8.Text = "Clear State";
      //
      // label7
      //
      label7.AutoSize = true;
      label7.Location = new Point(9, 41);
      label7.Name = "label7";
      label7.Size = new Size(54, 13);
      label7.TabIndex = 2;
      label7.Text = "Cap State";
      //
      // label6
      //
      label6.AutoSize = true;
      label6.Location = new Point(31, 111);
      label6.Name = "label6";
      label6.Size = new Size(32, 13);
      label6.TabIndex = 1;
      label6.Text = "Conn";
      //
      // label5
      //
      label5.AutoSize = true;
      label5.Location = new Point(6, 16);
      label5.Name = "label5";
      label5.Size = new Size(57, 13);
      label5.TabIndex = 0;
      label5.Text = "Proc State";
      //
      // treeView1
      //
      treeView1.Dock = DockStyle.Fill;
      treeView1.Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 0);
      treeView1.Location = new Point(0, 0);
      treeView1.Name = "treeView1";
      treeView1.Size = new Size(266, 577);
      treeView1.TabIndex = 0;
      treeView1.AfterSelect += new TreeViewEventHandler(treeView1_AfterSelect);
      treeView1.DoubleClick += new EventHandler(treeView1_DoubleClick);
      treeView1.KeyDown += new KeyEventHandler(treeView1_KeyDown);
      treeView1.MouseUp += new MouseEventHandler(treeView1_MouseUp);
      //
      // gbProductionRight
      //
      gbProductionRight.Controls.Add(lblProdIsHeld);
      gbProductionRight.Controls.Add(lblProductionMessage);
      gbProductionRight.Controls.Add(btnProdEnd);
      gbProductionRight.Controls.Add(btnProdSendStop);
      gbProductionRight.Controls.Add(btnProdSendStart);
      gbProductionRight.Controls.Add(btnProdSendRelease);
      gbProductionRight.Controls.Add(lblProdActData);
      gbProductionRight.Controls.Add(lblProdClearState);
      gbProductionRight.Controls.Add(lblProdCapState);
      gbProductionRight.Controls.Add(lblProdConn);
      gbProductionRight.Controls.Add(lblProdLightState);
      gbProductionRight.Location = new Point(101, 394);
      gbProductionRight.Name = "gbProductionRight";
      gbProductionRight.Size = new Size(255, 168);
      gbProductionRight.TabIndex = 23;
      gbProductionRight.TabStop = false;
      //
      // lblProdIsHeld
      //
      lblProdIsHeld.AutoSize = true;
      lblProdIsHeld.Location = new Point(9, 89);
      lblProdIsHeld.Name = "lblProdIsHeld";
      lblProdIsHeld.Size = new Size(10, 13);
      lblProdIsHeld.TabIndex = 15;
      lblProdIsHeld.Text = "-";
      //
      // lblProductionMessage
      //
      lblProductionMessage.AutoSize = true;
      lblProductionMessage.ForeColor = Color.Red;
      lblProductionMessage.Location = new Point(9, 149);
      lblProductionMessage.Name = "lblProductionMessage";
      lblProductionMessage.Size = new Size(11, 13);
      lblProductionMessage.TabIndex = 14;
      lblProductionMessage.Text = "*";
      //
      // btnProdEnd
      //
      btnProdEnd.Location = new Point(154, 101);
      btnProdEnd.Name = "btnProdEnd";
      btnProdEnd.Size = new Size(95, 23);
      btnProdEnd.TabIndex = 13;
      btnProdEnd.Text = "End";
      btnProdEnd.UseVisualStyleBackColor = true;
      //
      // btnProdSendStop
      //
      btnProdSendStop.Location = new Point(154, 72);
      btnProdSendStop.Name = "btnProdSendStop";
      btnProdSendStop.Size = new Size(95, 23);
      btnProdSendStop.TabIndex = 12;
      btnProdSendStop.Text = "Send Stop";
      btnProdSendStop.UseVisualStyleBackColor = true;
      btnProdSendStop.Click += new EventHandler(btnProdSendStop_Click);
      //
      // btnProdSendStart
      //
      btnProdSendStart.Location = new Point(154, 44);
      btnProdSendStart.Name = "btnProdSendStart";
      btnProdSendStart.Size = new Size(95, 23);
      btnProdSendStart.TabIndex = 11;
      btnProdSendStart.Text = "Send Start";
      btnProdSendStart.UseVisualStyleBackColor = true;
      btnProdSendStart.Click += new EventHandler(btnProdSendStart_Click);
      //
      // btnProdSendRelease
      //
      btnProdSendRelease.Location = new Point(154, 15);
      btnProdSendRelease.Name = "btnProdSendRelease";
      btnProdSendRelease.Size = new Size(95, 23);
      btnProdSendRelease.TabIndex = 10;
      btnProdSendRelease.Text = "Send Release";
      btnProdSendRelease.UseVisualStyleBackColor = true;
      btnProdSendRelease.Click += new EventHandler(btnProdSendRelease_Click);
      //
      // lblProdActData
      //
      lblProdActData.AutoSize = true;
      lblProdActData.Location = new Point(9, 130);
      lblProdActData.Name = "lblProdActData";
      lblProdActData.Size = new Size(43, 13);
      lblProdActData.TabIndex = 9;
      lblProdActData.Text = "Act Dat";
      //
      // lblProdClearState
      //
      lblProdClearState.AutoSize = true;
      lblProdClearState.Location = new Point(9, 66);
      lblProdClearState.Name = "lblProdClearState";
      lblProdClearState.Size = new Size(59, 13);
      lblProdClearState.TabIndex = 8;
      lblProdClearState.Text = "Clear State";
      //
      // lblProdCapState
      //
      lblProdCapState.AutoSize = true;
      lblProdCapState.Location = new Point(9, 41);
      lblProdCapState.Name = "lblProdCapState";
      lblProdCapState.Size = new Size(54, 13);
      lblProdCapState.TabIndex = 7;
      lblProdCapState.Text = "Cap State";
      //
      // lblProdConn
      //
      lblProdConn.AutoSize = true;
      lblProdConn.Location = new Point(9, 111);
      lblProdConn.Name = "lblProdConn";
      lblProdConn.Size = new Size(32, 13);
      lblProdConn.TabIndex = 6;
      lblProdConn.Text = "Conn";
      //
      // lblProdLightState
      //
      lblProdLightState.AutoSize = true;
      lblProdLightState.Location = new Point(9, 16);
      lblProdLightState.Name = "lblProdLightState";
      lblProdLightState.Size = new Size(58, 13);
      lblProdLightState.TabIndex = 5;
      lblProdLightState.Text = "Light State";
      //
      // lblDebugText
      //
      lblDebugText.AutoSize = true;
      lblDebugText.Location = new Point(651, 381);
      lblDebugText.Name = "lblDebugText";
      lblDebugText.Size = new Size(15, 13);
      lblDebugText.TabIndex = 21;
      lblDebugText.Text = "**";
      //
      // lblErrorMessage
      //
      lblErrorMessage.AutoSize = true;
      lblErrorMessage.ForeColor = Color.Red;
      lblErrorMessage.Location = new Point(571, 346);
      lblErrorMessage.Name = "lblErrorMessage";
      lblErrorMessage.Size = new Size(11, 13);
      lblErrorMessage.TabIndex = 20;
      lblErrorMessage.Text = "*";
      //
      // lblConnStatus
      //
      lblConnStatus.AutoSize = true;
      lblConnStatus.Location = new Point(472, 379);
      lblConnStatus.Name = "lblConnStatus";
      lblConnStatus.Size = new Size(11, 13);
      lblConnStatus.TabIndex = 19;
      lblConnStatus.Text = "*";
      //
      // chkStartPolling
      //
      chkStartPolling.AutoSize = true;
      chkStartPolling.Checked = true;
      chkStartPolling.CheckState = CheckState.Checked;
      chkStartPolling.Location = new Point(470, 346);
      chkStartPolling.Name = "chkStartPolling";
      chkStartPolling.Size = new Size(82, 17);
      chkStartPolling.TabIndex = 18;
      chkStartPolling.Text = "Start Polling";
      chkStartPolling.UseVisualStyleBackColor = true;
      //
      // groupBox2
      //
      groupBox2.Controls.Add(chkIn7);
      groupBox2.Controls.Add(chkIn6);
      groupBox2.Controls.Add(chkIn4);
      groupBox2.Controls.Add(chkIn2);
      groupBox2.Controls.Add(chkIn0);
      groupBox2.Controls.Add(chkIn5);
      groupBox2.Controls.Add(chkIn3);
      groupBox2.Controls.Add(chkIn1);
      groupBox2.Controls.Add(btnRead);
      groupBox2.Controls.Add(txtValueIn);
      groupBox2.Controls.Add(label2);
      groupBox2.Location = new Point(3, 400);
      groupBox2.Name = "groupBox2";
      groupBox2.Size = new Size(729, 49);
      groupBox2.TabIndex = 17;
      groupBox2.TabStop = false;
      groupBox2.Text = "Input";
      //
      // chkIn7
      //
      chkIn7.AutoSize = true;
      chkIn7.Location = new Point(13, 20);
      chkIn7.Name = "chkIn7";
      chkIn7.Size = new Size(47, 17);
      chkIn7.TabIndex = 10;
      chkIn7.Text = "Bit 7";
      chkIn7.UseVisualStyleBackColor = true;
      //
      // chkIn6
      //
      chkIn6.AutoSize = true;
      chkIn6.Location = new Point(66, 19);
      chkIn6.Name = "chkIn6";
      chkIn6.Size = new Size(47, 17);
      chkIn6.TabIndex = 9;
      chkIn6.Text = "Bit 6";
      chkIn6.UseVisualStyleBackColor = true;
      //
      // chkIn4
      //
      chkIn4.AutoSize = true;
      chkIn4.Location = new Point(172, 19);
      chkIn4.Name = "chkIn4";
      chkIn4.Size = new Size(47, 17);
      chkIn4.TabIndex = 7;
      chkIn4.Text = "Bit 4";
      chkIn4.UseVisualStyleBackColor = true;
      //
      // chkIn2
      //
      chkIn2.AutoSize = true;
      chkIn2.Location = new Point(278, 20);
      chkIn2.Name = "chkIn2";
      chkIn2.Size = new Size(47, 17);
      chkIn2.TabIndex = 5;
      chkIn2.Text = "Bit 2";
      chkIn2.UseVisualStyleBackColor = true;
      //
      // chkIn0
      //
      chkIn0.AutoSize = true;
      chkIn0.Location = new Point(384, 20);
      chkIn0.Name = "chkIn0";
      chkIn0.Size = new Size(47, 17);
      chkIn0.TabIndex = 3;
      chkIn0.Text = "Bit 0";
      chkIn0.UseVisualStyleBackColor = true;
      //
      // chkIn5
      //
      chkIn5.AutoSize = true;
      chkIn5.Location = new Point(119, 19);
      chkIn5.Name = "chkIn5";
      chkIn5.Size = new Size(47, 17);
      chkIn5.TabIndex = 8;
      chkIn5.Text = "Bit 5";
      chkIn5.UseVisualStyleBackColor = true;
      //
      // chkIn3
      //
      chkIn3.AutoSize = true;
      chkIn3.Location = new Point(225, 19);
      chkIn3.Name = "chkIn3";
      chkIn3.Size = new Size(47, 17);
      chkIn3.TabIndex = 6;
      chkIn3.Text = "Bit 3";
      chkIn3.UseVisualStyleBackColor = true;
      //
      // chkIn1
      //
      chkIn1.AutoSize = true;
      chkIn1.Location = new Point(331, 19);
      chkIn1.Name = "chkIn1";
      chkIn1.Size = new Size(47, 17);
      chkIn1.TabIndex = 4;
      chkIn1.Text = "Bit 1";
      chkIn1.UseVisualStyleBackColor = true;
      //
      // btnRead
      //
      btnRead.Location = new Point(641, 15);
      btnRead.Name = "btnRead";
      btnRead.Size = new Size(75, 23);
      btnRead.TabIndex = 2;
      btnRead.Text = "Read";
      btnRead.UseVisualStyleBackColor = true;
      btnRead.Click += new EventHandler(btnRead_Click);
      //
      // txtValueIn
      //
      txtValueIn.Location = new Point(535, 17);
      txtValueIn.Name = "txtValueIn";
      txtValueIn.Size = new Size(100, 20);
      txtValueIn.TabIndex = 1;
      //
      // label2
      //
      label2.AutoSize = true;
      label2.Location = new Point(442, 20);
      label2.Name = "label2";
      label2.Size = new Size(88, 13);
      label2.TabIndex = 0;
      label2.Text = "Read DEC Value";
      //
      // groupBox1
      //
      groupBox1.Controls.Add(chkOut7);
      groupBox1.Controls.Add(chkOut6);
      groupBox1.Controls.Add(chkOut3);
      groupBox1.Controls.Add(chkOut2);
      groupBox1.Controls.Add(chkOut1);
      groupBox1.Controls.Add(chkOut5);
      groupBox1.Controls.Add(chkOut4);
      groupBox1.Controls.Add(chkOut0);
      groupBox1.Controls.Add(btnWrite);
      groupBox1.Controls.Add(txtValueOut);
      groupBox1.Controls.Add(label1);
      groupBox1.Location = new Point(3, 463);
      groupBox1.Name = "groupBox1";
      groupBox1.Size = new Size(729, 49);
      groupBox1.TabIndex = 16;
      groupBox1.TabStop = false;
      groupBox1.Text = "Output";
      //
      // chkOut7
      //
      chkOut7.AutoSize = true;
      chkOut7.Location = new Point(13, 19);
      chkOut7.Name = "chkOut7";
      chkOut7.Size = new Size(47, 17);
      chkOut7.TabIndex = 10;
      chkOut7.Text = "Bit 7";
      chkOut7.UseVisualStyleBackColor = true;
      //
      // chkOut6
      //
      chkOut6.AutoSize = true;
      chkOut6.Location = new Point(66, 19);
      chkOut6.Name = "chkOut6";
      chkOut6.Size = new Size(47, 17);
      chkOut6.TabIndex = 9;
      chkOut6.Text = "Bit 6";
      chkOut6.UseVisualStyleBackColor = true;
      //
      // chkOut3
      //
      chkOut3.AutoSize = true;
      chkOut3.Location = new Point(225, 19);
      chkOut3.Name = "chkOut3";
      chkOut3.Size = new Size(47, 17);
      chkOut3.TabIndex = 6;
      chkOut3.Text = "Bit 3";
      chkOut3.UseVisualStyleBackColor = true;
      //
      // chkOut2
      //
      chkOut2.AutoSize = true;
      chkOut2.Location = new Point(278, 19);
      chkOut2.Name = "chkOut2";
      chkOut2.Size = new Size(47, 17);
      chkOut2.TabIndex = 5;
      chkOut2.Text = "Bit 2";
      chkOut2.UseVisualStyleBackColor = true;
      //
      // chkOut1
      //
      chkOut1.AutoSize = true;
      chkOut1.Location = new Point(331, 19);
      chkOut1.Name = "chkOut1";
      chkOut1.Size = new Size(47, 17);
      chkOut1.TabIndex = 4;
      chkOut1.Text = "Bit 1";
      chkOut1.UseVisualStyleBackColor = true;
      //
      // chkOut5
      //
      chkOut5.AutoSize = true;
      chkOut5.Location = new Point(119, 19);
      chkOut5.Name = "chkOut5";
      chkOut5.Size = new Size(47, 17);
      chkOut5.TabIndex = 8;
      chkOut5.Text = "Bit 5";
      chkOut5.UseVisualStyleBackColor = true;
      //
      // chkOut4
      //
      chkOut4.AutoSize = true;
      chkOut4.Location = new Point(172, 19);
      chkOut4.Name = "chkOut4";
      chkOut4.Size = new Size(47, 17);
      chkOut4.TabIndex = 7;
      chkOut4.Text = "Bit 4";
      chkOut4.UseVisualStyleBackColor = true;
      //
      // chkOut0
      //
      chkOut0.AutoSize = true;
      chkOut0.Location = new Point(384, 19);
      chkOut0.Name = "chkOut0";
      chkOut0.Size = new Size(47, 17);
      chkOut0.TabIndex = 3;
      chkOut0.Text = "Bit 0";
      chkOut0.UseVisualStyleBackColor = true;
      //
      // btnWrite
      //
      btnWrite.Location = new Point(641, 15);
      btnWrite.Name = "btnWrite";
      btnWrite.Size = new Size(75, 23);
      btnWrite.TabIndex = 2;
      btnWrite.Text = "Write";
      btnWrite.UseVisualStyleBackColor = true;
      btnWrite.Click += new EventHandler(btnWrite_Click);
      //
      // txtValueOut
      //
      txtValueOut.Location = new Point(535, 17);
      txtValueOut.Name = "txtValueOut";
      txtValueOut.Size = new Size(100, 20);
      txtValueOut.TabIndex = 1;
      //
      // label1
      //
      label1.AutoSize = true;
      label1.Location = new Point(442, 20);
      label1.Name = "label1";
      label1.Size = new Size(87, 13);
      label1.TabIndex = 0;
      label1.Text = "Write DEC Value";
      //
      // groupBox3
      //
      groupBox3.Controls.Add(btnConnect);
      groupBox3.Controls.Add(lstBaudrate);
      groupBox3.Controls.Add(lstPorts);
      groupBox3.Controls.Add(label3);
      groupBox3.Controls.Add(label4);
      groupBox3.Location = new Point(3, 337);
      groupBox3.Name = "groupBox3";
      groupBox3.Size = new Size(461, 57);
      groupBox3.TabIndex = 14;
      groupBox3.TabStop = false;
      groupBox3.Text = "Port";
      //
      // btnConnect
      //
      btnConnect.Location = new Point(369, 17);
      btnConnect.Name = "btnConnect";
      btnConnect.Size = new Size(75, 23);
      btnConnect.TabIndex = 4;
      btnConnect.Text = "Connect";
      btnConnect.UseVisualStyleBackColor = true;
      btnConnect.Click += new EventHandler(btnConnect_Click);
      //
      // lstBaudrate
      //
      lstBaudrate.FormattingEnabled = true;
      lstBaudrate.Location = new Point(238, 19);
      lstBaudrate.Name = "lstBaudrate";
      lstBaudrate.Size = new Size(114, 21);
      lstBaudrate.TabIndex = 3;
      //
      // lstPorts
      //
      lstPorts.FormattingEnabled = true;
      lstPorts.Location = new Point(61, 19);
      lstPorts.Name = "lstPorts";
      lstPorts.Size = new Size(96, 21);
      lstPorts.TabIndex = 2;
      //
      // label3
      //
      label3.AutoSize = true;
      label3.Location = new Point(179, 22);
      label3.Name = "label3";
      label3.Size = new Size(53, 13);
      label3.TabIndex = 1;
      label3.Text = "Baudrate:";
      //
      // label4
      //
      label4.AutoSize = true;
      label4.Location = new Point(12, 22);
      label4.Name = "label4";
      label4.Size = new Size(29, 13);
      label4.TabIndex = 0;
      label4.Text = "Port:";
      //
      // panel2
      //
      panel2.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
      panel2.Location = new Point(964, 557);
      panel2.Name = "panel2";
      panel2.Size = new Size(20, 20);
      panel2.TabIndex = 6;
      //
      // panel1
      //
      panel1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
      panel1.ContextMenuStrip = contextMenuStrip1;
      panel1.Location = new Point(6, 8);
      panel1.Margin = new Padding(0);
      panel1.Name = "panel1";
      panel1.Size = new Size(777, 367);
      panel1.TabIndex = 5;
      panel1.SizeChanged += new EventHandler(panel1_SizeChanged);
      panel1.Paint += new PaintEventHandler(panel1_Paint);
      panel1.MouseDown += new MouseEventHandler(panel1_MouseDown);
      panel1.MouseMove += new MouseEventHandler(panel1_MouseMove);
      panel1.MouseUp += new MouseEventHandler(panel1_MouseUp);
      panel1.Resize += new EventHandler(panel1_Resize);
      //
      // contextMenuStrip1
      //
      contextMenuStrip1.Items.AddRange(new ToolStripItem[] { zoomToFitToolStripMenuItem, zoomActualPixelsToolStripMenuItem, zoomRectangleToolStripMenuItem, toolStripSeparator7, connectToolStripMenuItem, toolStripSeparator3, saveImageAsToolStripMenuItem, removeToolStripMenuItem, toolStripSeparator2, propertiesToolStripMenuItem });
      contextMenuStrip1.Name = "contextMenuStrip1";
      contextMenuStrip1.Size = new Size(176, 176);
      //
      // zoomToFitToolStripMenuItem
      //
      zoomToFitToolStripMenuItem.Name = "zoomToFitToolStripMenuItem";
      zoomToFitToolStripMenuItem.Size = new Size(175, 22);
      zoomToFitToolStripMenuItem.Text = "Zoom To Fit";
      zoomToFitToolStripMenuItem.Click += new EventHandler(zoomToFitToolStripMenuItem_Click);
      //
      // zoomActualPixelsToolStripMenuItem
      //
      zoomActualPixelsToolStripMenuItem.Name = "zoomActualPixelsToolStripMenuItem";
      zoomActualPixelsToolStripMenuItem.Size = new Size(175, 22);
      zoomActualPixelsToolStripMenuItem.Text = "Zoom Actual Pixels";
      zoomActualPixelsToolStripMenuItem.Click += new EventHandler(zoomActualPixelsToolStripMenuItem_Click);
      //
      // zoomRectangleToolStripMenuItem
      //
      zoomRectangleToolStripMenuItem.Name = "zoomRectangleToolStripMenuItem";
      zoomRectangleToolStripMenuItem.Size = new Size(175, 22);
      zoomRectangleToolStripMenuItem.Text = "Zoom Rectangle";
      zoomRectangleToolStripMenuItem.Click += new EventHandler(zoomRectangleToolStripMenuItem_Click);
      //
      // toolStripSeparator7
      //
      toolStripSeparator7.Name = "toolStripSeparator7";
      toolStripSeparator7.Size = new Size(172, 6);
      //
      // connectToolStripMenuItem
      //
      connectToolStripMenuItem.Name = "connectToolStripMenuItem";
      connectToolStripMenuItem.Size = new Size(175, 22);
      connectToolStripMenuItem.Text = "Copy";
      connectToolStripMenuItem.Click += new EventHandler(connectToolStripMenuItem_Click);
      //
      // toolStripSeparator3
      //
      toolStripSeparator3.Name = "toolStripSeparator3";
      toolStripSeparator3.Size = new Size(172, 6);
      //
      // saveImageAsToolStripMenuItem
      //
      saveImageAsToolStripMenuItem.Name = "saveImageAsToolStripMenuItem";
      saveImageAsToolStripMenuItem.Size = new Size(175, 22);
      saveImageAsToolStripMenuItem.Text = "Save Image As...";
      saveImageAsToolStripMenuItem.Click += new EventHandler(saveImageAsToolStripMenuItem_Click);
      //
      // removeToolStripMenuItem
      //
      removeToolStripMenuItem.Name = "removeToolStripMenuItem";
      removeToolStripMenuItem.Size = new Size(175, 22);
      removeToolStripMenuItem.Text = "Delete...";
      removeToolStripMenuItem.Click += new EventHandler(removeToolStripMenuItem_Click);
      //
      // toolStripSeparator2
      //
      toolStripSeparator2.Name = "toolStripSeparator2";
      toolStripSeparator2.Size = new Size(172, 6);
      //
      // propertiesToolStripMenuItem
      //
      propertiesToolStripMenuItem.Name = "propertiesToolStripMenuItem";
      propertiesToolStripMenuItem.Size = new Size(175, 22);
      propertiesToolStripMenuItem.Text = "Properties...";
      propertiesToolStripMenuItem.Click += new EventHandler(propertiesToolStripMenuItem_Click);
      //
      // vScrollBar1
      //
      vScrollBar1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Right;
      vScrollBar1.Location = new Point(964, 0);
      vScrollBar1.Name = "vScrollBar1";
      vScrollBar1.Size = new Size(20, 557);
      vScrollBar1.TabIndex = 4;
      vScrollBar1.ValueChanged += new EventHandler(vScrollBar1_ValueChanged);
      //
      // hScrollBar1
      //
      hScrollBar1.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
      hScrollBar1.Location = new Point(0, 557);
      hScrollBar1.Name = "hScrollBar1";
      hScrollBar1.Size = new Size(964, 20);
      hScrollBar1.TabIndex = 3;
      hScrollBar1.ValueChanged += new EventHandler(hScrollBar1_ValueChanged);
      //
      // toolStrip2
      //
      toolStrip2.AllowItemReorder = true;
      toolStrip2.ClickThrough = true;
      toolStrip2.Dock = DockStyle.None;
      toolStrip2.ImageScalingSize = new Size(48, 48);
      toolStrip2.Items.AddRange(new ToolStripItem[] { buttonConnect, buttonSnapshot, buttonSave, buttonPrevious, buttonNext, buttonImageProperties });
      toolStrip2.Location = new Point(3, 0);
      toolStrip2.Name = "toolStrip2";
      toolStrip2.Size = new Size(324, 55);
      toolStrip2.TabIndex = 8;
      toolStrip2.Text = "toolStrip2";
      //
      // buttonConnect
      //
      buttonConnect.DisplayStyle = ToolStripItemDisplayStyle.Image;
      buttonConnect.Image = (Image)resources.GetObject("buttonConnect.Image");
      buttonConnect.ImageTransparentColor = Color.Magenta;
      buttonConnect.Name = "buttonConnect";
      buttonConnect.Size = new Size(52, 52);
      buttonConnect.Text = "toolStripButton5";
      buttonConnect.ToolTipText = "Connect to device";
      buttonConnect.Click += new EventHandler(toolStripButton9_Click);
      //
      // buttonSnapshot
      //
      buttonSnapshot.DisplayStyle = ToolStripItemDisplayStyle.Image;
      buttonSnapshot.Image = (Image)resources.GetObject("buttonSnapshot.Image");
      buttonSnapshot.ImageTransparentColor = Color.Magenta;
      buttonSnapshot.Name = "buttonSnapshot";
      buttonSnapshot.Size = new Size(52, 52);
      buttonSnapshot.Text = "toolStripButton5";
      buttonSnapshot.ToolTipText = "Take snapshot";
      buttonSnapshot.Click += new EventHandler(toolStripButton11_Click);
      //
      // buttonSave
      //
      buttonSave.DisplayStyle = ToolStripItemDisplayStyle.Image;
      buttonSave.Image = (Image)resources.GetObject("buttonSave.Image");
      buttonSave.ImageTransparentColor = Color.Magenta;
      buttonSave.Name = "buttonSave";
      buttonSave.Size = new Size(52, 52);
      buttonSave.Text = "toolStripButton5";
      buttonSave.ToolTipText = "Save image copy...";
      buttonSave.Click += new EventHandler(toolStripButton3_Click);
      //
      // buttonPrevious
      //
      buttonPrevious.DisplayStyle = ToolStripItemDisplayStyle.Image;
      buttonPrevious.Image = (Image)resources.GetObject("buttonPrevious.Image");
      buttonPrevious.ImageTransparentColor = Color.Magenta;
      buttonPrevious.Name = "buttonPrevious";
      buttonPrevious.Size = new Size(52, 52);
      buttonPrevious.Text = "toolStripButton1";
      buttonPrevious.ToolTipText = "Previous image";
      buttonPrevious.Click += new EventHandler(toolStripButton4_Click);
      //
      // buttonNext
      //
      buttonNext.DisplayStyle = ToolStripItemDisplayStyle.Image;
      buttonNext.Image = (Image)resources.GetObject("buttonNext.Image");
      buttonNext.ImageTransparentColor = Color.Magenta;
      buttonNext.Name = "buttonNext";
      buttonNext.Size = new Size(52, 52);
      buttonNext.Text = "toolStripButton2";
      buttonNext.ToolTipText = "Next image";
      buttonNext.Click += new EventHandler(toolStripButton10_Click);
      //
      // buttonImageProperties
      //
      buttonImageProperties.DisplayStyle = ToolStripItemDisplayStyle.Image;
      buttonImageProperties.Image = (Image)resources.GetObject("buttonImageProperties.Image");
      buttonImageProperties.ImageTransparentColor = Color.Magenta;
      buttonImageProperties.Name = "buttonImageProperties";
      buttonImageProperties.Size = new Size(52, 52);
      buttonImageProperties.Text = "toolStripButton2";
      buttonImageProperties.ToolTipText = "Image properties...";
      buttonImageProperties.Click += new EventHandler(toolStripButton6_Click);
      //
      // toolStrip1
      //
      toolStrip1.AllowItemReorder = true;
      toolStrip1.ClickThrough = true;
      toolStrip1.Dock = DockStyle.None;
      toolStrip1.ImageScalingSize = new Size(48, 48);
      toolStrip1.Items.AddRange(new ToolStripItem[] { buttonZoomIn, buttonZoomOut, buttonZoomFit, buttonZoomPixels, buttonZoomRectangle });
      toolStrip1.Location = new Point(3, 55);
      toolStrip1.Name = "toolStrip1";
      toolStrip1.Size = new Size(272, 55);
      toolStrip1.TabIndex = 7;
      toolStrip1.Text = "toolStrip1";
      //
      // buttonZoomIn
      //
      buttonZoomIn.DisplayStyle = ToolStripItemDisplayStyle.Image;
      buttonZoomIn.Image = (Image)resources.GetObject("buttonZoomIn.Image");
      buttonZoomIn.ImageTransparentColor = Color.Magenta;
      buttonZoomIn.Name = "buttonZoomIn";
      buttonZoomIn.Size = new Size(52, 52);
      buttonZoomIn.Text = "toolStripButton5";
      buttonZoomIn.ToolTipText = "Zoom in";
      buttonZoomIn.Click += new EventHandler(toolStripButton5_Click);
      //
      // buttonZoomOut
      //
      buttonZoomOut.DisplayStyle = ToolStripItemDisplayStyle.Image;
      buttonZoomOut.Image = (Image)resources.GetObject("buttonZoomOut.Image");
      buttonZoomOut.ImageTransparentColor = Color.Magenta;
      buttonZoomOut.Name = "buttonZoomOut";
      buttonZoomOut.Size = new Size(52, 52);
      buttonZoomOut.Text = "toolStripButton1";
      buttonZoomOut.ToolTipText = "Zoom out";
      buttonZoomOut.Click += new EventHandler(toolStripButton1_Click);
      //
      // buttonZoomFit
      //
      buttonZoomFit.DisplayStyle = ToolStripItemDisplayStyle.Image;
      buttonZoomFit.Image = (Image)resources.GetObject("buttonZoomFit.Image");
      buttonZoomFit.ImageTransparentColor = Color.Magenta;
      buttonZoomFit.Name = "buttonZoomFit";
      buttonZoomFit.Size = new Size(52, 52);
      buttonZoomFit.Text = "toolStripButton2";
      buttonZoomFit.ToolTipText = "Zoom to fit";
      buttonZoomFit.Click += new EventHandler(toolStripButton2_Click);
      //
      // buttonZoomPixels
      //
      buttonZoomPixels.DisplayStyle = ToolStripItemDisplayStyle.Image;
      buttonZoomPixels.Image = (Image)resources.GetObject("buttonZoomPixels.Image");
      buttonZoomPixels.ImageTransparentColor = Color.Magenta;
      buttonZoomPixels.Name = "buttonZoomPixels";
      buttonZoomPixels.Size = new Size(52, 52);
      buttonZoomPixels.Text = "toolStripButton2";
      buttonZoomPixels.ToolTipText = "Zoom actual pixels";
      buttonZoomPixels.Click += new EventHandler(toolStripButton8_Click);
      //
      // buttonZoomRectangle
      //
      buttonZoomRectangle.DisplayStyle = ToolStripItemDisplayStyle.Image;
      buttonZoomRectangle.Image = (Image)resources.GetObject("buttonZoomRectangle.Image");
      buttonZoomRectangle.ImageTransparentColor = Color.Magenta;
      buttonZoomRectangle.Name = "buttonZoomRectangle";
      buttonZoomRectangle.Size = new Size(52, 52);
      buttonZoomRectangle.Text = "toolStripButton2";
      buttonZoomRectangle.ToolTipText = "Zoom rectangle";
      buttonZoomRectangle.Click += new EventHandler(toolStripButton7_Click);
      //
      // saveFileDialog1
      //
      saveFileDialog1.DefaultExt = "*.jpg";
      saveFileDialog1.Filter = "JPG Files (*.jpg)|*.jpg";
      saveFileDialog1.FilterIndex = 0;
      saveFileDialog1.Title = "Save File...";
      //
      // timer1
      //
      timer1.Interval = 1000;
      timer1.Tick += new EventHandler(timer1_Tick);
      //
      // serialPort1
      //
      serialPort1.BaudRate = 115200;
      serialPort1.DataReceived += new System.IO.Ports.SerialDataReceivedEventHandler(serialPort1_DataReceived);
      //
      // backgroundWorker1
      //
      backgroundWorker1.DoWork += new DoWorkEventHandler(backgroundWorker1_DoWork);
      //
      // backgroundWorker2
      //
      backgroundWorker2.DoWork += new DoWorkEventHandler(backgroundWorker2_DoWork);
      //
      // timerModbusIOCard
      //
      timerModbusIOCard.Enabled = true;
      timerModbusIOCard.Interval = 200;
      timerModbusIOCard.Tick += new EventHandler(timerModbusIOCard_Tick);
      //
      // timerImageMgr
      //
      timerImageMgr.Interval = 400;
      timerImageMgr.Tick += new EventHandler(timerImageMgr_Tick);
      //
      // timerRemoteCommand
      //
      timerRemoteCommand.Enabled = true;
      timerRemoteCommand.Interval = 2000;
      timerRemoteCommand.Tick += new EventHandler(timerRemoteCommand_Tick);
      //
      // timerMillis
      //
      timerMillis.Enabled = true;
      timerMillis.Interval = 10;
      timerMillis.Tick += new EventHandler(timerMillis_Tick);
      //
      // timerMultiple
      //
      timerMultiple.Enabled = true;
      timerMultiple.Interval = 4000;
      timerMultiple.Tick += new EventHandler(timerMultiple_Tick);
      //
      // ViewImageForm
      //
      AutoScaleDimensions = new SizeF(6f, 13f);
      AutoScaleMode = AutoScaleMode.Font;
      ClientSize = new Size(1254, 733);
      Controls.Add(toolStripContainer1);
      Controls.Add(statusStrip1);
      Controls.Add(menuStrip1);
      Icon = (Icon)resources.GetObject("$this.Icon");
      MainMenuStrip = menuStrip1;
      MaximizeBox = false;
      Name = "ViewImageForm";
      StartPosition = FormStartPosition.CenterScreen;
      Text = "Obmelia Screen Print";
      WindowState = FormWindowState.Minimized;
      FormClosing += new FormClosingEventHandler(ViewImageForm_FormClosing);
      Load += new EventHandler(ViewImageForm_Load);
      Shown += new EventHandler(ViewImageForm_Shown);
      statusStrip1.ResumeLayout(false);
      statusStrip1.PerformLayout();
      menuStrip1.ResumeLayout(false);
      menuStrip1.PerformLayout();
      toolStripContainer1.ContentPanel.ResumeLayout(false);
      toolStripContainer1.TopToolStripPanel.ResumeLayout(false);
      toolStripContainer1.TopToolStripPanel.PerformLayout();
      toolStripContainer1.ResumeLayout(false);
      toolStripContainer1.PerformLayout();
      splitContainer1.Panel1.ResumeLayout(false);
      splitContainer1.Panel2.ResumeLayout(false);
      splitContainer1.Panel2.PerformLayout();
      ((ISupportInitialize)splitContainer1).EndInit();
      splitContainer1.ResumeLayout(false);
      gbProduction.ResumeLayout(false);
      gbProduction.PerformLayout();
      gbProductionRight.ResumeLayout(false);
      gbProductionRight.PerformLayout();
      groupBox2.ResumeLayout(false);
      groupBox2.PerformLayout();
      groupBox1.ResumeLayout(false);
      groupBox1.PerformLayout();
      groupBox3.ResumeLayout(false);
      groupBox3.PerformLayout();
      contextMenuStrip1.ResumeLayout(false);
      toolStrip2.ResumeLayout(false);
      toolStrip2.PerformLayout();
      toolStrip1.ResumeLayout(false);
      toolStrip1.PerformLayout();
      ResumeLayout(false);
      PerformLayout();
    }
  }
}
