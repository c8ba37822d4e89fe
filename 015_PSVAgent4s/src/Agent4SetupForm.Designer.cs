namespace PSVAgent4s
{
    partial class Agent4SetupForm
    {
        /// <summary>
        /// Creates the controls of the form, one tab page per tab, and wires their handlers.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.splitContainerHoriz = new System.Windows.Forms.SplitContainer();
            this.tabPages = new System.Windows.Forms.TabControl();
            this.tabService = new System.Windows.Forms.TabPage();
            this.label7 = new System.Windows.Forms.Label();
            this.lblServiceStatus = new System.Windows.Forms.Label();
            this.btnServiceRefreshStatus = new System.Windows.Forms.Button();
            this.btnServiceStart = new System.Windows.Forms.Button();
            this.btnServiceStop = new System.Windows.Forms.Button();
            this.btnShowServiceLog = new System.Windows.Forms.Button();
            this.chbWatchLog = new System.Windows.Forms.CheckBox();
            this.btnArchiveServiceLog = new System.Windows.Forms.Button();
            this.tabOptions = new System.Windows.Forms.TabPage();
            this.label1 = new System.Windows.Forms.Label();
            this.txtInterval = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.lblOptionsPsvUrl = new System.Windows.Forms.Label();
            this.txtURL = new System.Windows.Forms.TextBox();
            this.btnTestUrl = new System.Windows.Forms.Button();
            this.lblSpKeepFiles = new System.Windows.Forms.Label();
            this.txtSpKeepFiles = new System.Windows.Forms.TextBox();
            this.lblSpKeepHours = new System.Windows.Forms.Label();
            this.lblAdminUsernames = new System.Windows.Forms.Label();
            this.txtAdmins = new System.Windows.Forms.TextBox();
            this.chbSpSendAuthEvents = new System.Windows.Forms.CheckBox();
            this.btnSaveConfig = new System.Windows.Forms.Button();
            this.label3 = new System.Windows.Forms.Label();
            this.btnSendData = new System.Windows.Forms.Button();
            this.btnGetPrintDevices = new System.Windows.Forms.Button();
            this.btnSpDirUserInfo = new System.Windows.Forms.Button();
            this.btnSpPendingJobs = new System.Windows.Forms.Button();
            this.tabStatus = new System.Windows.Forms.TabPage();
            this.chkStatusWin32 = new System.Windows.Forms.CheckBox();
            this.chkStatusWmiProvider = new System.Windows.Forms.CheckBox();
            this.chkRunScript = new System.Windows.Forms.CheckBox();
            this.label49 = new System.Windows.Forms.Label();
            this.txtStatusLogFile = new System.Windows.Forms.TextBox();
            this.label50 = new System.Windows.Forms.Label();
            this.textBox3 = new System.Windows.Forms.TextBox();
            this.btnStatusSaveOptions = new System.Windows.Forms.Button();
            this.btnStatusUsbDevices = new System.Windows.Forms.Button();
            this.btnJobLogsMonitor = new System.Windows.Forms.Button();
            this.tabJobLogs = new System.Windows.Forms.TabPage();
            this.label24 = new System.Windows.Forms.Label();
            this.txtJobLogsModels = new System.Windows.Forms.TextBox();
            this.label26 = new System.Windows.Forms.Label();
            this.txtJobLogsExcludeSNs = new System.Windows.Forms.TextBox();
            this.label28 = new System.Windows.Forms.Label();
            this.txtJobLogsFile = new System.Windows.Forms.TextBox();
            this.btnJobLogsBrowse = new System.Windows.Forms.Button();
            this.lblJobLogsInterval = new System.Windows.Forms.Label();
            this.txtJobLogsInterval = new System.Windows.Forms.TextBox();
            this.label29 = new System.Windows.Forms.Label();
            this.lblJobLogsServerId = new System.Windows.Forms.Label();
            this.btnJobLogsApply = new System.Windows.Forms.Button();
            this.btnJobLogsStart = new System.Windows.Forms.Button();
            this.btnJobLogsStop = new System.Windows.Forms.Button();
            this.btnJobLogsPrinters = new System.Windows.Forms.Button();
            this.btnJobLogsStatus = new System.Windows.Forms.Button();
            this.label30 = new System.Windows.Forms.Label();
            this.lblJobLogsStatus = new System.Windows.Forms.Label();
            this.lvJobLogsDevices = new System.Windows.Forms.ListView();
            this.btnJobLogsView = new System.Windows.Forms.Button();
            this.btnJobLogsOpen = new System.Windows.Forms.Button();
            this.btnJobLogsArchive = new System.Windows.Forms.Button();
            this.chkJobLogsWatch = new System.Windows.Forms.CheckBox();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.label39 = new System.Windows.Forms.Label();
            this.txtJobLogsAddress = new System.Windows.Forms.TextBox();
            this.btnJobLogsStopLogs = new System.Windows.Forms.Button();
            this.tabInterface = new System.Windows.Forms.TabPage();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.label43 = new System.Windows.Forms.Label();
            this.txtInterfaceSendHttpURL = new System.Windows.Forms.TextBox();
            this.btnInterfaceSendHttpTest = new System.Windows.Forms.Button();
            this.chbInterfaceSendJobLogs = new System.Windows.Forms.CheckBox();
            this.chbInterfaceUsbStatus = new System.Windows.Forms.CheckBox();
            this.lblInterfaceTcpSendAddress = new System.Windows.Forms.Label();
            this.txtInterfaceSendTcpAddress = new System.Windows.Forms.TextBox();
            this.lblInterfaceTcpSendPort = new System.Windows.Forms.Label();
            this.txtInterfaceSendTcpPort = new System.Windows.Forms.TextBox();
            this.btnInterfaceSendTcpTest = new System.Windows.Forms.Button();
            this.groupBox3 = new System.Windows.Forms.GroupBox();
            this.chbInterfaceHttpListen = new System.Windows.Forms.CheckBox();
            this.label47 = new System.Windows.Forms.Label();
            this.label46 = new System.Windows.Forms.Label();
            this.txtInterfaceHttpListenUrl = new System.Windows.Forms.TextBox();
            this.btnInterfaceListenHttpTest = new System.Windows.Forms.Button();
            this.btnInterfaceHttpListenerTest = new System.Windows.Forms.Button();
            this.btnInterfaceSave = new System.Windows.Forms.Button();
            this.tabSecurePrint = new System.Windows.Forms.TabPage();
            this.label42 = new System.Windows.Forms.Label();
            this.txtSpSubnet = new System.Windows.Forms.TextBox();
            this.label31 = new System.Windows.Forms.Label();
            this.txtSpFromAddr = new System.Windows.Forms.TextBox();
            this.label32 = new System.Windows.Forms.Label();
            this.txtSpToAddr = new System.Windows.Forms.TextBox();
            this.label56 = new System.Windows.Forms.Label();
            this.txtSpDelayMs = new System.Windows.Forms.TextBox();
            this.btnSpFindPrintDevices = new System.Windows.Forms.Button();
            this.lbSpPrintDevices = new System.Windows.Forms.ListBox();
            this.label6 = new System.Windows.Forms.Label();
            this.cbSpAuthDeviceType = new System.Windows.Forms.ComboBox();
            this.btnSpFindCRs = new System.Windows.Forms.Button();
            this.label33 = new System.Windows.Forms.Label();
            this.cbSpAuthDevAddress = new System.Windows.Forms.ComboBox();
            this.btnCardReaderTest = new System.Windows.Forms.Button();
            this.lblCardReaderAddress = new System.Windows.Forms.Label();
            this.btnSpAssign = new System.Windows.Forms.Button();
            this.lblAssignedPrinters = new System.Windows.Forms.Label();
            this.btnSpReadConfig = new System.Windows.Forms.Button();
            this.btnSpEditConfig = new System.Windows.Forms.Button();
            this.btnSpServiceStatus = new System.Windows.Forms.Button();
            this.btnPrintServiceStart = new System.Windows.Forms.Button();
            this.btnPrintServiceStop = new System.Windows.Forms.Button();
            this.btnTestPrint = new System.Windows.Forms.Button();
            this.button2 = new System.Windows.Forms.Button();
            this.tabMFP_SP = new System.Windows.Forms.TabPage();
            this.label25 = new System.Windows.Forms.Label();
            this.txtMFPSP_Name = new System.Windows.Forms.TextBox();
            this.label27 = new System.Windows.Forms.Label();
            this.txtMFPSP_Share = new System.Windows.Forms.TextBox();
            this.label44 = new System.Windows.Forms.Label();
            this.cbMFPSP_Address = new System.Windows.Forms.ComboBox();
            this.label45 = new System.Windows.Forms.Label();
            this.cbMFPSP_Action = new System.Windows.Forms.ComboBox();
            this.btnMFPSP_Queues = new System.Windows.Forms.Button();
            this.btnMFPSP_AddQueue = new System.Windows.Forms.Button();
            this.btnMFPSP_Delete = new System.Windows.Forms.Button();
            this.label48 = new System.Windows.Forms.Label();
            this.lvMFPSP = new System.Windows.Forms.ListView();
            this.tabPrintQueues = new System.Windows.Forms.TabPage();
            this.label38 = new System.Windows.Forms.Label();
            this.cbWinPrintDriver = new System.Windows.Forms.ComboBox();
            this.btnWinPrintDrivers = new System.Windows.Forms.Button();
            this.label37 = new System.Windows.Forms.Label();
            this.txtWinPrintQueueName = new System.Windows.Forms.TextBox();
            this.label40 = new System.Windows.Forms.Label();
            this.txtWinPrintShareName = new System.Windows.Forms.TextBox();
            this.label41 = new System.Windows.Forms.Label();
            this.txtWinPrintLocation = new System.Windows.Forms.TextBox();
            this.label52 = new System.Windows.Forms.Label();
            this.txtWinPrintComment = new System.Windows.Forms.TextBox();
            this.chkSpQueuesAdvanced = new System.Windows.Forms.CheckBox();
            this.lblSpQueuesAddress = new System.Windows.Forms.Label();
            this.txtWinPrintPortAddress = new System.Windows.Forms.TextBox();
            this.lblSpQueuesPort = new System.Windows.Forms.Label();
            this.txtWinPrintPortNumber = new System.Windows.Forms.TextBox();
            this.lblSpQueuesModel = new System.Windows.Forms.Label();
            this.cbPqDeviceModel = new System.Windows.Forms.ComboBox();
            this.btnWinPrintPortSave = new System.Windows.Forms.Button();
            this.btnWinPrintQueueAdd = new System.Windows.Forms.Button();
            this.btnWinPrintQueueConfig = new System.Windows.Forms.Button();
            this.btnCreateSpQueue = new System.Windows.Forms.Button();
            this.label53 = new System.Windows.Forms.Label();
            this.label54 = new System.Windows.Forms.Label();
            this.tabDatabase = new System.Windows.Forms.TabPage();
            this.label51 = new System.Windows.Forms.Label();
            this.txtFilesSearch = new System.Windows.Forms.TextBox();
            this.btnDbPrintFiles = new System.Windows.Forms.Button();
            this.dataGridView1 = new System.Windows.Forms.DataGridView();
            this.label5 = new System.Windows.Forms.Label();
            this.txtDbUsername = new System.Windows.Forms.TextBox();
            this.cbDbField = new System.Windows.Forms.ComboBox();
            this.txtDbValue = new System.Windows.Forms.TextBox();
            this.btnDbSave = new System.Windows.Forms.Button();
            this.tabAbout = new System.Windows.Forms.TabPage();
            this.label4 = new System.Windows.Forms.Label();
            this.lblVersion = new System.Windows.Forms.Label();
            this.lblAboutCopy = new System.Windows.Forms.Label();
            this.btnRegister = new System.Windows.Forms.Button();
            this.tabPJL = new System.Windows.Forms.TabPage();
            this.btnUsbDiscovery = new System.Windows.Forms.Button();
            this.cbUsbPorts = new System.Windows.Forms.ComboBox();
            this.btnPrintersDeviceID = new System.Windows.Forms.Button();
            this.label8 = new System.Windows.Forms.Label();
            this.btnPrinterView = new System.Windows.Forms.Button();
            this.chkUsbParsePjl = new System.Windows.Forms.CheckBox();
            this.btnGetAndSendLocal = new System.Windows.Forms.Button();
            this.btnClearW = new System.Windows.Forms.Button();
            this.splitContainerVert = new System.Windows.Forms.SplitContainer();
            this.lvPrinterData = new System.Windows.Forms.ListView();
            this.label10 = new System.Windows.Forms.Label();
            this.txtPjlRequest = new System.Windows.Forms.TextBox();
            this.btnPjlConnect = new System.Windows.Forms.Button();
            this.btnPjlRead = new System.Windows.Forms.Button();
            this.btnPjlWrite = new System.Windows.Forms.Button();
            this.btnPjlWriteRead = new System.Windows.Forms.Button();
            this.btnPjlClose = new System.Windows.Forms.Button();
            this.btnPjlVars = new System.Windows.Forms.Button();
            this.btnPjlTest = new System.Windows.Forms.Button();
            this.chkUsbContinous = new System.Windows.Forms.CheckBox();
            this.tabSNMP = new System.Windows.Forms.TabPage();
            this.label21 = new System.Windows.Forms.Label();
            this.txtSnmpGetCommunity = new System.Windows.Forms.TextBox();
            this.label22 = new System.Windows.Forms.Label();
            this.txtSnmpSetCommunity = new System.Windows.Forms.TextBox();
            this.tabsSNMP = new System.Windows.Forms.TabControl();
            this.tabSnmpManager = new System.Windows.Forms.TabPage();
            this.label9 = new System.Windows.Forms.Label();
            this.txtSnmpManAddress = new System.Windows.Forms.TextBox();
            this.chkSnmpManIpV6 = new System.Windows.Forms.CheckBox();
            this.label11 = new System.Windows.Forms.Label();
            this.txtSnmpManOID = new System.Windows.Forms.TextBox();
            this.label23 = new System.Windows.Forms.Label();
            this.txtSnmpValue = new System.Windows.Forms.TextBox();
            this.txtSnmpOids = new System.Windows.Forms.TextBox();
            this.btnSnmpGetTest = new System.Windows.Forms.Button();
            this.btnSnmpWalk = new System.Windows.Forms.Button();
            this.btnSnmpSet = new System.Windows.Forms.Button();
            this.btnSnmpDiscovery = new System.Windows.Forms.Button();
            this.tabSnmpTrapManager = new System.Windows.Forms.TabPage();
            this.btnSnmpTrapMgrListen = new System.Windows.Forms.Button();
            this.tabSnmpTrapAgent = new System.Windows.Forms.TabPage();
            this.label12 = new System.Windows.Forms.Label();
            this.txtRemHost = new System.Windows.Forms.TextBox();
            this.label13 = new System.Windows.Forms.Label();
            this.cbTrapOID = new System.Windows.Forms.ComboBox();
            this.label14 = new System.Windows.Forms.Label();
            this.rbV1 = new System.Windows.Forms.RadioButton();
            this.rbV2c = new System.Windows.Forms.RadioButton();
            this.rbV3 = new System.Windows.Forms.RadioButton();
            this.gbAuthPriv = new System.Windows.Forms.GroupBox();
            this.label19 = new System.Windows.Forms.Label();
            this.txtTrapUser = new System.Windows.Forms.TextBox();
            this.label17 = new System.Windows.Forms.Label();
            this.cboAuthAlg = new System.Windows.Forms.ComboBox();
            this.label15 = new System.Windows.Forms.Label();
            this.txtTrapAPassword = new System.Windows.Forms.TextBox();
            this.label18 = new System.Windows.Forms.Label();
            this.cboEncAlg = new System.Windows.Forms.ComboBox();
            this.label16 = new System.Windows.Forms.Label();
            this.txtTrapEPassword = new System.Windows.Forms.TextBox();
            this.label20 = new System.Windows.Forms.Label();
            this.txtSnmpTrapAgentValues = new System.Windows.Forms.TextBox();
            this.cmdSendTrap = new System.Windows.Forms.Button();
            this.tabWinJobLogs = new System.Windows.Forms.TabPage();
            this.chbWinJobLogs = new System.Windows.Forms.CheckBox();
            this.btnWinJobLogs_List = new System.Windows.Forms.Button();
            this.tabFeatures = new System.Windows.Forms.TabPage();
            this.chbFeaturesUsb = new System.Windows.Forms.CheckBox();
            this.chbFeaturesStatus = new System.Windows.Forms.CheckBox();
            this.chbFeaturesWinLogs = new System.Windows.Forms.CheckBox();
            this.groupBox4 = new System.Windows.Forms.GroupBox();
            this.label34 = new System.Windows.Forms.Label();
            this.txtFeaturesPP = new System.Windows.Forms.TextBox();
            this.groupBox5 = new System.Windows.Forms.GroupBox();
            this.label35 = new System.Windows.Forms.Label();
            this.txtFeaturesJL = new System.Windows.Forms.TextBox();
            this.chkFeaturesDevLogs = new System.Windows.Forms.CheckBox();
            this.btnFeaturesSave = new System.Windows.Forms.Button();
            this.tabUsers = new System.Windows.Forms.TabPage();
            this.groupBox6 = new System.Windows.Forms.GroupBox();
            this.label36 = new System.Windows.Forms.Label();
            this.txtUsersSearch = new System.Windows.Forms.TextBox();
            this.btnUsersDirectory = new System.Windows.Forms.Button();
            this.chkUsersImport = new System.Windows.Forms.CheckBox();
            this.chkUsersDisabled = new System.Windows.Forms.CheckBox();
            this.groupBox7 = new System.Windows.Forms.GroupBox();
            this.lblUsername = new System.Windows.Forms.Label();
            this.txtSpUsername = new System.Windows.Forms.TextBox();
            this.lblCardID = new System.Windows.Forms.Label();
            this.txtSpCardID = new System.Windows.Forms.TextBox();
            this.chkUserInactive = new System.Windows.Forms.CheckBox();
            this.btnSpSaveUserCardID = new System.Windows.Forms.Button();
            this.lblSpCardID = new System.Windows.Forms.Label();
            this.btnDbDirUserInfo = new System.Windows.Forms.Button();
            this.label55 = new System.Windows.Forms.Label();
            this.dgvUsers = new System.Windows.Forms.DataGridView();
            this.tabWeb = new System.Windows.Forms.TabPage();
            this.btnWebConfigIIS = new System.Windows.Forms.Button();
            this.btnWebOpenApp = new System.Windows.Forms.Button();
            this.btnWebShowStatus = new System.Windows.Forms.Button();
            this.txtW = new System.Windows.Forms.TextBox();
            this.btnClear = new System.Windows.Forms.Button();
            this.panelHeader = new System.Windows.Forms.Panel();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.TitleLabel = new System.Windows.Forms.Label();
            this.labelPSV = new System.Windows.Forms.Label();
            this.btnSpRestore = new System.Windows.Forms.Panel();
            this.columnName = new System.Windows.Forms.ColumnHeader();
            this.columnValue = new System.Windows.Forms.ColumnHeader();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.snmpagent1 = new nsoftware.IPWorksSSNMP.Snmpagent();
            this.snmptrapmgr1 = new nsoftware.IPWorksSSNMP.Snmptrapmgr();
            this.SuspendLayout();
            // splitContainerHoriz
            this.splitContainerHoriz.Panel1.Controls.Add(this.tabPages);
            this.splitContainerHoriz.Panel2.Controls.Add(this.txtW);
            this.splitContainerHoriz.Panel2.Controls.Add(this.btnClear);
            this.splitContainerHoriz.Name = "splitContainerHoriz";
            this.splitContainerHoriz.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainerHoriz.Orientation = System.Windows.Forms.Orientation.Horizontal;
            this.splitContainerHoriz.Size = new System.Drawing.Size(800, 630);
            this.splitContainerHoriz.SplitterDistance = 450;
            // tabPages
            this.tabPages.Controls.Add(this.tabService);
            this.tabPages.Controls.Add(this.tabOptions);
            this.tabPages.Controls.Add(this.tabStatus);
            this.tabPages.Controls.Add(this.tabJobLogs);
            this.tabPages.Controls.Add(this.tabInterface);
            this.tabPages.Controls.Add(this.tabSecurePrint);
            this.tabPages.Controls.Add(this.tabMFP_SP);
            this.tabPages.Controls.Add(this.tabPrintQueues);
            this.tabPages.Controls.Add(this.tabDatabase);
            this.tabPages.Controls.Add(this.tabAbout);
            this.tabPages.Controls.Add(this.tabPJL);
            this.tabPages.Controls.Add(this.tabSNMP);
            this.tabPages.Controls.Add(this.tabWinJobLogs);
            this.tabPages.Controls.Add(this.tabFeatures);
            this.tabPages.Controls.Add(this.tabUsers);
            this.tabPages.Controls.Add(this.tabWeb);
            this.tabPages.Name = "tabPages";
            this.tabPages.Dock = System.Windows.Forms.DockStyle.Fill;
            // tabService
            this.tabService.Controls.Add(this.label7);
            this.tabService.Controls.Add(this.lblServiceStatus);
            this.tabService.Controls.Add(this.btnServiceRefreshStatus);
            this.tabService.Controls.Add(this.btnServiceStart);
            this.tabService.Controls.Add(this.btnServiceStop);
            this.tabService.Controls.Add(this.btnShowServiceLog);
            this.tabService.Controls.Add(this.chbWatchLog);
            this.tabService.Controls.Add(this.btnArchiveServiceLog);
            this.tabService.Name = "tabService";
            this.tabService.Text = "Service";
            this.tabService.AutoScroll = true;
            // label7
            this.label7.Name = "label7";
            this.label7.Location = new System.Drawing.Point(6, 6);
            this.label7.Size = new System.Drawing.Size(130, 20);
            this.label7.Text = "Service Status:";
            // lblServiceStatus
            this.lblServiceStatus.Name = "lblServiceStatus";
            this.lblServiceStatus.Location = new System.Drawing.Point(142, 6);
            this.lblServiceStatus.Size = new System.Drawing.Size(40, 20);
            this.lblServiceStatus.Text = "";
            // btnServiceRefreshStatus
            this.btnServiceRefreshStatus.Name = "btnServiceRefreshStatus";
            this.btnServiceRefreshStatus.Location = new System.Drawing.Point(6, 32);
            this.btnServiceRefreshStatus.Size = new System.Drawing.Size(178, 24);
            this.btnServiceRefreshStatus.Text = "Service Refresh Status";
            this.btnServiceRefreshStatus.Click += new System.EventHandler(this.btnServiceRefreshStatus_Click);
            // btnServiceStart
            this.btnServiceStart.Name = "btnServiceStart";
            this.btnServiceStart.Location = new System.Drawing.Point(190, 32);
            this.btnServiceStart.Size = new System.Drawing.Size(115, 24);
            this.btnServiceStart.Text = "Service Start";
            this.btnServiceStart.Click += new System.EventHandler(this.btnServiceStart_Click);
            // btnServiceStop
            this.btnServiceStop.Name = "btnServiceStop";
            this.btnServiceStop.Location = new System.Drawing.Point(311, 32);
            this.btnServiceStop.Size = new System.Drawing.Size(108, 24);
            this.btnServiceStop.Text = "Service Stop";
            this.btnServiceStop.Click += new System.EventHandler(this.btnServiceStop_Click);
            // btnShowServiceLog
            this.btnShowServiceLog.Name = "btnShowServiceLog";
            this.btnShowServiceLog.Location = new System.Drawing.Point(6, 62);
            this.btnShowServiceLog.Size = new System.Drawing.Size(136, 24);
            this.btnShowServiceLog.Text = "Show Service Log";
            this.btnShowServiceLog.Click += new System.EventHandler(this.btnShowServiceLog_Click);
            // chbWatchLog
            this.chbWatchLog.Name = "chbWatchLog";
            this.chbWatchLog.Location = new System.Drawing.Point(148, 62);
            this.chbWatchLog.Size = new System.Drawing.Size(180, 20);
            this.chbWatchLog.Text = "Watch Log";
            this.chbWatchLog.CheckedChanged += new System.EventHandler(this.chbWatchLog_CheckedChanged);
            // btnArchiveServiceLog
            this.btnArchiveServiceLog.Name = "btnArchiveServiceLog";
            this.btnArchiveServiceLog.Location = new System.Drawing.Point(6, 92);
            this.btnArchiveServiceLog.Size = new System.Drawing.Size(157, 24);
            this.btnArchiveServiceLog.Text = "Archive Service Log";
            this.btnArchiveServiceLog.Click += new System.EventHandler(this.btnArchiveServiceLog_Click);
            // tabOptions
            this.tabOptions.Controls.Add(this.label1);
            this.tabOptions.Controls.Add(this.txtInterval);
            this.tabOptions.Controls.Add(this.label2);
            this.tabOptions.Controls.Add(this.lblOptionsPsvUrl);
            this.tabOptions.Controls.Add(this.txtURL);
            this.tabOptions.Controls.Add(this.btnTestUrl);
            this.tabOptions.Controls.Add(this.lblSpKeepFiles);
            this.tabOptions.Controls.Add(this.txtSpKeepFiles);
            this.tabOptions.Controls.Add(this.lblSpKeepHours);
            this.tabOptions.Controls.Add(this.lblAdminUsernames);
            this.tabOptions.Controls.Add(this.txtAdmins);
            this.tabOptions.Controls.Add(this.chbSpSendAuthEvents);
            this.tabOptions.Controls.Add(this.btnSaveConfig);
            this.tabOptions.Controls.Add(this.label3);
            this.tabOptions.Controls.Add(this.btnSendData);
            this.tabOptions.Controls.Add(this.btnGetPrintDevices);
            this.tabOptions.Controls.Add(this.btnSpDirUserInfo);
            this.tabOptions.Controls.Add(this.btnSpPendingJobs);
            this.tabOptions.Name = "tabOptions";
            this.tabOptions.Text = "Options";
            this.tabOptions.AutoScroll = true;
            // label1
            this.label1.Name = "label1";
            this.label1.Location = new System.Drawing.Point(6, 6);
            this.label1.Size = new System.Drawing.Size(130, 20);
            this.label1.Text = "Interval:";
            // txtInterval
            this.txtInterval.Name = "txtInterval";
            this.txtInterval.Location = new System.Drawing.Point(142, 6);
            this.txtInterval.Size = new System.Drawing.Size(60, 20);
            // label2
            this.label2.Name = "label2";
            this.label2.Location = new System.Drawing.Point(208, 6);
            this.label2.Size = new System.Drawing.Size(59, 20);
            this.label2.Text = "minutes";
            // lblOptionsPsvUrl
            this.lblOptionsPsvUrl.Name = "lblOptionsPsvUrl";
            this.lblOptionsPsvUrl.Location = new System.Drawing.Point(6, 32);
            this.lblOptionsPsvUrl.Size = new System.Drawing.Size(130, 20);
            this.lblOptionsPsvUrl.Text = "PrintSuperVision URL:";
            // txtURL
            this.txtURL.Name = "txtURL";
            this.txtURL.Location = new System.Drawing.Point(142, 32);
            this.txtURL.Size = new System.Drawing.Size(300, 20);
            // btnTestUrl
            this.btnTestUrl.Name = "btnTestUrl";
            this.btnTestUrl.Location = new System.Drawing.Point(448, 32);
            this.btnTestUrl.Size = new System.Drawing.Size(90, 24);
            this.btnTestUrl.Text = "Test URL";
            this.btnTestUrl.Click += new System.EventHandler(this.btnTestURL_Click);
            // lblSpKeepFiles
            this.lblSpKeepFiles.Name = "lblSpKeepFiles";
            this.lblSpKeepFiles.Location = new System.Drawing.Point(6, 62);
            this.lblSpKeepFiles.Size = new System.Drawing.Size(130, 20);
            this.lblSpKeepFiles.Text = "Keep Files:";
            // txtSpKeepFiles
            this.txtSpKeepFiles.Name = "txtSpKeepFiles";
            this.txtSpKeepFiles.Location = new System.Drawing.Point(142, 62);
            this.txtSpKeepFiles.Size = new System.Drawing.Size(60, 20);
            // lblSpKeepHours
            this.lblSpKeepHours.Name = "lblSpKeepHours";
            this.lblSpKeepHours.Location = new System.Drawing.Point(208, 62);
            this.lblSpKeepHours.Size = new System.Drawing.Size(45, 20);
            this.lblSpKeepHours.Text = "hours";
            // lblAdminUsernames
            this.lblAdminUsernames.Name = "lblAdminUsernames";
            this.lblAdminUsernames.Location = new System.Drawing.Point(6, 88);
            this.lblAdminUsernames.Size = new System.Drawing.Size(130, 20);
            this.lblAdminUsernames.Text = "Admin Usernames:";
            // txtAdmins
            this.txtAdmins.Name = "txtAdmins";
            this.txtAdmins.Location = new System.Drawing.Point(142, 88);
            this.txtAdmins.Size = new System.Drawing.Size(300, 20);
            // chbSpSendAuthEvents
            this.chbSpSendAuthEvents.Name = "chbSpSendAuthEvents";
            this.chbSpSendAuthEvents.Location = new System.Drawing.Point(6, 114);
            this.chbSpSendAuthEvents.Size = new System.Drawing.Size(180, 20);
            this.chbSpSendAuthEvents.Text = "Sp Send Auth Events";
            // btnSaveConfig
            this.btnSaveConfig.Name = "btnSaveConfig";
            this.btnSaveConfig.Location = new System.Drawing.Point(6, 140);
            this.btnSaveConfig.Size = new System.Drawing.Size(101, 24);
            this.btnSaveConfig.Text = "Save Config";
            this.btnSaveConfig.Click += new System.EventHandler(this.btnSaveConfig_Click);
            // label3
            this.label3.Name = "label3";
            this.label3.Location = new System.Drawing.Point(113, 140);
            this.label3.Size = new System.Drawing.Size(40, 20);
            this.label3.Text = "";
            // btnSendData
            this.btnSendData.Name = "btnSendData";
            this.btnSendData.Location = new System.Drawing.Point(6, 170);
            this.btnSendData.Size = new System.Drawing.Size(90, 24);
            this.btnSendData.Text = "Send Data";
            this.btnSendData.Click += new System.EventHandler(this.btnSendData_Click);
            // btnGetPrintDevices
            this.btnGetPrintDevices.Name = "btnGetPrintDevices";
            this.btnGetPrintDevices.Location = new System.Drawing.Point(102, 170);
            this.btnGetPrintDevices.Size = new System.Drawing.Size(143, 24);
            this.btnGetPrintDevices.Text = "Get Print Devices";
            this.btnGetPrintDevices.Click += new System.EventHandler(this.btnGetPrintDevices_Click);
            // btnSpDirUserInfo
            this.btnSpDirUserInfo.Name = "btnSpDirUserInfo";
            this.btnSpDirUserInfo.Location = new System.Drawing.Point(251, 170);
            this.btnSpDirUserInfo.Size = new System.Drawing.Size(90, 24);
            this.btnSpDirUserInfo.Text = "Get Users";
            this.btnSpDirUserInfo.Click += new System.EventHandler(this.btnSpDirUserInfo_Click_1);
            // btnSpPendingJobs
            this.btnSpPendingJobs.Name = "btnSpPendingJobs";
            this.btnSpPendingJobs.Location = new System.Drawing.Point(347, 170);
            this.btnSpPendingJobs.Size = new System.Drawing.Size(129, 24);
            this.btnSpPendingJobs.Text = "Sp Pending Jobs";
            // tabStatus
            this.tabStatus.Controls.Add(this.chkStatusWin32);
            this.tabStatus.Controls.Add(this.chkStatusWmiProvider);
            this.tabStatus.Controls.Add(this.chkRunScript);
            this.tabStatus.Controls.Add(this.label49);
            this.tabStatus.Controls.Add(this.txtStatusLogFile);
            this.tabStatus.Controls.Add(this.label50);
            this.tabStatus.Controls.Add(this.textBox3);
            this.tabStatus.Controls.Add(this.btnStatusSaveOptions);
            this.tabStatus.Controls.Add(this.btnStatusUsbDevices);
            this.tabStatus.Controls.Add(this.btnJobLogsMonitor);
            this.tabStatus.Name = "tabStatus";
            this.tabStatus.Text = "Status";
            this.tabStatus.AutoScroll = true;
            // chkStatusWin32
            this.chkStatusWin32.Name = "chkStatusWin32";
            this.chkStatusWin32.Location = new System.Drawing.Point(6, 6);
            this.chkStatusWin32.Size = new System.Drawing.Size(180, 20);
            this.chkStatusWin32.Text = "Set Windows Queue Status";
            // chkStatusWmiProvider
            this.chkStatusWmiProvider.Name = "chkStatusWmiProvider";
            this.chkStatusWmiProvider.Location = new System.Drawing.Point(192, 6);
            this.chkStatusWmiProvider.Size = new System.Drawing.Size(180, 20);
            this.chkStatusWmiProvider.Text = "WMI Provider";
            // chkRunScript
            this.chkRunScript.Name = "chkRunScript";
            this.chkRunScript.Location = new System.Drawing.Point(378, 6);
            this.chkRunScript.Size = new System.Drawing.Size(180, 20);
            this.chkRunScript.Text = "Run Script";
            // label49
            this.label49.Name = "label49";
            this.label49.Location = new System.Drawing.Point(6, 32);
            this.label49.Size = new System.Drawing.Size(130, 20);
            this.label49.Text = "Status Log File:";
            // txtStatusLogFile
            this.txtStatusLogFile.Name = "txtStatusLogFile";
            this.txtStatusLogFile.Location = new System.Drawing.Point(142, 32);
            this.txtStatusLogFile.Size = new System.Drawing.Size(300, 20);
            // label50
            this.label50.Name = "label50";
            this.label50.Location = new System.Drawing.Point(6, 58);
            this.label50.Size = new System.Drawing.Size(130, 20);
            this.label50.Text = "Script:";
            // textBox3
            this.textBox3.Name = "textBox3";
            this.textBox3.Location = new System.Drawing.Point(142, 58);
            this.textBox3.Size = new System.Drawing.Size(200, 20);
            // btnStatusSaveOptions
            this.btnStatusSaveOptions.Name = "btnStatusSaveOptions";
            this.btnStatusSaveOptions.Location = new System.Drawing.Point(6, 84);
            this.btnStatusSaveOptions.Size = new System.Drawing.Size(157, 24);
            this.btnStatusSaveOptions.Text = "Status Save Options";
            this.btnStatusSaveOptions.Click += new System.EventHandler(this.btnStatusSaveOptions_Click);
            // btnStatusUsbDevices
            this.btnStatusUsbDevices.Name = "btnStatusUsbDevices";
            this.btnStatusUsbDevices.Location = new System.Drawing.Point(169, 84);
            this.btnStatusUsbDevices.Size = new System.Drawing.Size(150, 24);
            this.btnStatusUsbDevices.Text = "Status Usb Devices";
            this.btnStatusUsbDevices.Click += new System.EventHandler(this.btnStatusUsbDevices_Click);
            // btnJobLogsMonitor
            this.btnJobLogsMonitor.Name = "btnJobLogsMonitor";
            this.btnJobLogsMonitor.Location = new System.Drawing.Point(325, 84);
            this.btnJobLogsMonitor.Size = new System.Drawing.Size(136, 24);
            this.btnJobLogsMonitor.Text = "Job Logs Monitor";
            this.btnJobLogsMonitor.Click += new System.EventHandler(this.btnJobLogsMonitor_Click);
            // tabJobLogs
            this.tabJobLogs.Controls.Add(this.label24);
            this.tabJobLogs.Controls.Add(this.txtJobLogsModels);
            this.tabJobLogs.Controls.Add(this.label26);
            this.tabJobLogs.Controls.Add(this.txtJobLogsExcludeSNs);
            this.tabJobLogs.Controls.Add(this.label28);
            this.tabJobLogs.Controls.Add(this.txtJobLogsFile);
            this.tabJobLogs.Controls.Add(this.btnJobLogsBrowse);
            this.tabJobLogs.Controls.Add(this.lblJobLogsInterval);
            this.tabJobLogs.Controls.Add(this.txtJobLogsInterval);
            this.tabJobLogs.Controls.Add(this.label29);
            this.tabJobLogs.Controls.Add(this.lblJobLogsServerId);
            this.tabJobLogs.Controls.Add(this.btnJobLogsApply);
            this.tabJobLogs.Controls.Add(this.btnJobLogsStart);
            this.tabJobLogs.Controls.Add(this.btnJobLogsStop);
            this.tabJobLogs.Controls.Add(this.btnJobLogsPrinters);
            this.tabJobLogs.Controls.Add(this.btnJobLogsStatus);
            this.tabJobLogs.Controls.Add(this.label30);
            this.tabJobLogs.Controls.Add(this.lblJobLogsStatus);
            this.tabJobLogs.Controls.Add(this.lvJobLogsDevices);
            this.tabJobLogs.Controls.Add(this.btnJobLogsView);
            this.tabJobLogs.Controls.Add(this.btnJobLogsOpen);
            this.tabJobLogs.Controls.Add(this.btnJobLogsArchive);
            this.tabJobLogs.Controls.Add(this.chkJobLogsWatch);
            this.tabJobLogs.Controls.Add(this.groupBox1);
            this.tabJobLogs.Name = "tabJobLogs";
            this.tabJobLogs.Text = "Job Logs";
            this.tabJobLogs.AutoScroll = true;
            // label24
            this.label24.Name = "label24";
            this.label24.Location = new System.Drawing.Point(6, 6);
            this.label24.Size = new System.Drawing.Size(130, 20);
            this.label24.Text = "Models:";
            // txtJobLogsModels
            this.txtJobLogsModels.Name = "txtJobLogsModels";
            this.txtJobLogsModels.Location = new System.Drawing.Point(142, 6);
            this.txtJobLogsModels.Size = new System.Drawing.Size(300, 20);
            // label26
            this.label26.Name = "label26";
            this.label26.Location = new System.Drawing.Point(6, 32);
            this.label26.Size = new System.Drawing.Size(130, 20);
            this.label26.Text = "Exclude SNs:";
            // txtJobLogsExcludeSNs
            this.txtJobLogsExcludeSNs.Name = "txtJobLogsExcludeSNs";
            this.txtJobLogsExcludeSNs.Location = new System.Drawing.Point(142, 32);
            this.txtJobLogsExcludeSNs.Size = new System.Drawing.Size(300, 20);
            // label28
            this.label28.Name = "label28";
            this.label28.Location = new System.Drawing.Point(6, 58);
            this.label28.Size = new System.Drawing.Size(130, 20);
            this.label28.Text = "Log File:";
            // txtJobLogsFile
            this.txtJobLogsFile.Name = "txtJobLogsFile";
            this.txtJobLogsFile.Location = new System.Drawing.Point(142, 58);
            this.txtJobLogsFile.Size = new System.Drawing.Size(300, 20);
            // btnJobLogsBrowse
            this.btnJobLogsBrowse.Name = "btnJobLogsBrowse";
            this.btnJobLogsBrowse.Location = new System.Drawing.Point(448, 58);
            this.btnJobLogsBrowse.Size = new System.Drawing.Size(129, 24);
            this.btnJobLogsBrowse.Text = "Job Logs Browse";
            this.btnJobLogsBrowse.Click += new System.EventHandler(this.btnJobLogsBrowse_Click);
            // lblJobLogsInterval
            this.lblJobLogsInterval.Name = "lblJobLogsInterval";
            this.lblJobLogsInterval.Location = new System.Drawing.Point(6, 88);
            this.lblJobLogsInterval.Size = new System.Drawing.Size(130, 20);
            this.lblJobLogsInterval.Text = "Interval Seconds:";
            // txtJobLogsInterval
            this.txtJobLogsInterval.Name = "txtJobLogsInterval";
            this.txtJobLogsInterval.Location = new System.Drawing.Point(142, 88);
            this.txtJobLogsInterval.Size = new System.Drawing.Size(60, 20);
            // label29
            this.label29.Name = "label29";
            this.label29.Location = new System.Drawing.Point(208, 88);
            this.label29.Size = new System.Drawing.Size(80, 20);
            this.label29.Text = "Server ID:";
            // lblJobLogsServerId
            this.lblJobLogsServerId.Name = "lblJobLogsServerId";
            this.lblJobLogsServerId.Location = new System.Drawing.Point(294, 88);
            this.lblJobLogsServerId.Size = new System.Drawing.Size(40, 20);
            this.lblJobLogsServerId.Text = "";
            // btnJobLogsApply
            this.btnJobLogsApply.Name = "btnJobLogsApply";
            this.btnJobLogsApply.Location = new System.Drawing.Point(6, 114);
            this.btnJobLogsApply.Size = new System.Drawing.Size(122, 24);
            this.btnJobLogsApply.Text = "Job Logs Apply";
            this.btnJobLogsApply.Click += new System.EventHandler(this.btnJobLogsApply_Click);
            // btnJobLogsStart
            this.btnJobLogsStart.Name = "btnJobLogsStart";
            this.btnJobLogsStart.Location = new System.Drawing.Point(134, 114);
            this.btnJobLogsStart.Size = new System.Drawing.Size(122, 24);
            this.btnJobLogsStart.Text = "Job Logs Start";
            this.btnJobLogsStart.Click += new System.EventHandler(this.btnJobLogsStart_Click);
            // btnJobLogsStop
            this.btnJobLogsStop.Name = "btnJobLogsStop";
            this.btnJobLogsStop.Location = new System.Drawing.Point(262, 114);
            this.btnJobLogsStop.Size = new System.Drawing.Size(115, 24);
            this.btnJobLogsStop.Text = "Job Logs Stop";
            this.btnJobLogsStop.Click += new System.EventHandler(this.btnJobLogsStop_Click);
            // btnJobLogsPrinters
            this.btnJobLogsPrinters.Name = "btnJobLogsPrinters";
            this.btnJobLogsPrinters.Location = new System.Drawing.Point(383, 114);
            this.btnJobLogsPrinters.Size = new System.Drawing.Size(143, 24);
            this.btnJobLogsPrinters.Text = "Job Logs Printers";
            this.btnJobLogsPrinters.Click += new System.EventHandler(this.btnJobLogsPrinters_Click);
            // btnJobLogsStatus
            this.btnJobLogsStatus.Name = "btnJobLogsStatus";
            this.btnJobLogsStatus.Location = new System.Drawing.Point(6, 144);
            this.btnJobLogsStatus.Size = new System.Drawing.Size(129, 24);
            this.btnJobLogsStatus.Text = "Job Logs Status";
            this.btnJobLogsStatus.Click += new System.EventHandler(this.btnJobLogsStatus_Click);
            // label30
            this.label30.Name = "label30";
            this.label30.Location = new System.Drawing.Point(141, 144);
            this.label30.Size = new System.Drawing.Size(59, 20);
            this.label30.Text = "Status:";
            // lblJobLogsStatus
            this.lblJobLogsStatus.Name = "lblJobLogsStatus";
            this.lblJobLogsStatus.Location = new System.Drawing.Point(206, 144);
            this.lblJobLogsStatus.Size = new System.Drawing.Size(250, 20);
            this.lblJobLogsStatus.Text = "";
            // lvJobLogsDevices
            this.lvJobLogsDevices.Name = "lvJobLogsDevices";
            this.lvJobLogsDevices.Location = new System.Drawing.Point(6, 174);
            this.lvJobLogsDevices.Size = new System.Drawing.Size(764, 120);
            this.lvJobLogsDevices.View = System.Windows.Forms.View.Details;
            this.lvJobLogsDevices.FullRowSelect = true;
            // btnJobLogsView
            this.btnJobLogsView.Name = "btnJobLogsView";
            this.btnJobLogsView.Location = new System.Drawing.Point(6, 300);
            this.btnJobLogsView.Size = new System.Drawing.Size(115, 24);
            this.btnJobLogsView.Text = "Job Logs View";
            this.btnJobLogsView.Click += new System.EventHandler(this.btnJobLogsView_Click);
            // btnJobLogsOpen
            this.btnJobLogsOpen.Name = "btnJobLogsOpen";
            this.btnJobLogsOpen.Location = new System.Drawing.Point(127, 300);
            this.btnJobLogsOpen.Size = new System.Drawing.Size(115, 24);
            this.btnJobLogsOpen.Text = "Job Logs Open";
            this.btnJobLogsOpen.Click += new System.EventHandler(this.btnJobLogsOpen_Click);
            // btnJobLogsArchive
            this.btnJobLogsArchive.Name = "btnJobLogsArchive";
            this.btnJobLogsArchive.Location = new System.Drawing.Point(248, 300);
            this.btnJobLogsArchive.Size = new System.Drawing.Size(136, 24);
            this.btnJobLogsArchive.Text = "Job Logs Archive";
            this.btnJobLogsArchive.Click += new System.EventHandler(this.btnJobLogsArchive_Click);
            // chkJobLogsWatch
            this.chkJobLogsWatch.Name = "chkJobLogsWatch";
            this.chkJobLogsWatch.Location = new System.Drawing.Point(390, 300);
            this.chkJobLogsWatch.Size = new System.Drawing.Size(180, 20);
            this.chkJobLogsWatch.Text = "Job Logs Watch";
            this.chkJobLogsWatch.CheckedChanged += new System.EventHandler(this.chkJobLogsWatch_CheckedChanged);
            // groupBox1
            this.groupBox1.Controls.Add(this.label39);
            this.groupBox1.Controls.Add(this.txtJobLogsAddress);
            this.groupBox1.Controls.Add(this.btnJobLogsStopLogs);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Location = new System.Drawing.Point(6, 330);
            this.groupBox1.Size = new System.Drawing.Size(764, 56);
            this.groupBox1.Text = "Turn Off Job Logging";
            // label39
            this.label39.Name = "label39";
            this.label39.Location = new System.Drawing.Point(6, 20);
            this.label39.Size = new System.Drawing.Size(130, 20);
            this.label39.Text = "Port / Address:";
            // txtJobLogsAddress
            this.txtJobLogsAddress.Name = "txtJobLogsAddress";
            this.txtJobLogsAddress.Location = new System.Drawing.Point(142, 20);
            this.txtJobLogsAddress.Size = new System.Drawing.Size(200, 20);
            // btnJobLogsStopLogs
            this.btnJobLogsStopLogs.Name = "btnJobLogsStopLogs";
            this.btnJobLogsStopLogs.Location = new System.Drawing.Point(348, 20);
            this.btnJobLogsStopLogs.Size = new System.Drawing.Size(150, 24);
            this.btnJobLogsStopLogs.Text = "Job Logs Stop Logs";
            this.btnJobLogsStopLogs.Click += new System.EventHandler(this.btnJobLogsStopLogs_Click);
            // tabInterface
            this.tabInterface.Controls.Add(this.groupBox2);
            this.tabInterface.Controls.Add(this.groupBox3);
            this.tabInterface.Controls.Add(this.btnInterfaceSave);
            this.tabInterface.Name = "tabInterface";
            this.tabInterface.Text = "Interface";
            this.tabInterface.AutoScroll = true;
            // groupBox2
            this.groupBox2.Controls.Add(this.label43);
            this.groupBox2.Controls.Add(this.txtInterfaceSendHttpURL);
            this.groupBox2.Controls.Add(this.btnInterfaceSendHttpTest);
            this.groupBox2.Controls.Add(this.chbInterfaceSendJobLogs);
            this.groupBox2.Controls.Add(this.chbInterfaceUsbStatus);
            this.groupBox2.Controls.Add(this.lblInterfaceTcpSendAddress);
            this.groupBox2.Controls.Add(this.txtInterfaceSendTcpAddress);
            this.groupBox2.Controls.Add(this.lblInterfaceTcpSendPort);
            this.groupBox2.Controls.Add(this.txtInterfaceSendTcpPort);
            this.groupBox2.Controls.Add(this.btnInterfaceSendTcpTest);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Location = new System.Drawing.Point(6, 6);
            this.groupBox2.Size = new System.Drawing.Size(764, 112);
            this.groupBox2.Text = "Send";
            // label43
            this.label43.Name = "label43";
            this.label43.Location = new System.Drawing.Point(6, 20);
            this.label43.Size = new System.Drawing.Size(130, 20);
            this.label43.Text = "HTTP POST URL:";
            // txtInterfaceSendHttpURL
            this.txtInterfaceSendHttpURL.Name = "txtInterfaceSendHttpURL";
            this.txtInterfaceSendHttpURL.Location = new System.Drawing.Point(142, 20);
            this.txtInterfaceSendHttpURL.Size = new System.Drawing.Size(300, 20);
            // btnInterfaceSendHttpTest
            this.btnInterfaceSendHttpTest.Name = "btnInterfaceSendHttpTest";
            this.btnInterfaceSendHttpTest.Location = new System.Drawing.Point(448, 20);
            this.btnInterfaceSendHttpTest.Size = new System.Drawing.Size(90, 24);
            this.btnInterfaceSendHttpTest.Text = "Test HTTP";
            this.btnInterfaceSendHttpTest.Click += new System.EventHandler(this.btnInterfaceSendHttpTest_Click);
            // chbInterfaceSendJobLogs
            this.chbInterfaceSendJobLogs.Name = "chbInterfaceSendJobLogs";
            this.chbInterfaceSendJobLogs.Location = new System.Drawing.Point(6, 50);
            this.chbInterfaceSendJobLogs.Size = new System.Drawing.Size(180, 20);
            this.chbInterfaceSendJobLogs.Text = "Send Job Logs";
            // chbInterfaceUsbStatus
            this.chbInterfaceUsbStatus.Name = "chbInterfaceUsbStatus";
            this.chbInterfaceUsbStatus.Location = new System.Drawing.Point(192, 50);
            this.chbInterfaceUsbStatus.Size = new System.Drawing.Size(180, 20);
            this.chbInterfaceUsbStatus.Text = "Send USB Status";
            // lblInterfaceTcpSendAddress
            this.lblInterfaceTcpSendAddress.Name = "lblInterfaceTcpSendAddress";
            this.lblInterfaceTcpSendAddress.Location = new System.Drawing.Point(6, 76);
            this.lblInterfaceTcpSendAddress.Size = new System.Drawing.Size(130, 20);
            this.lblInterfaceTcpSendAddress.Text = "TCP Address:";
            // txtInterfaceSendTcpAddress
            this.txtInterfaceSendTcpAddress.Name = "txtInterfaceSendTcpAddress";
            this.txtInterfaceSendTcpAddress.Location = new System.Drawing.Point(142, 76);
            this.txtInterfaceSendTcpAddress.Size = new System.Drawing.Size(200, 20);
            // lblInterfaceTcpSendPort
            this.lblInterfaceTcpSendPort.Name = "lblInterfaceTcpSendPort";
            this.lblInterfaceTcpSendPort.Location = new System.Drawing.Point(348, 76);
            this.lblInterfaceTcpSendPort.Size = new System.Drawing.Size(45, 20);
            this.lblInterfaceTcpSendPort.Text = "Port:";
            // txtInterfaceSendTcpPort
            this.txtInterfaceSendTcpPort.Name = "txtInterfaceSendTcpPort";
            this.txtInterfaceSendTcpPort.Location = new System.Drawing.Point(399, 76);
            this.txtInterfaceSendTcpPort.Size = new System.Drawing.Size(60, 20);
            // btnInterfaceSendTcpTest
            this.btnInterfaceSendTcpTest.Name = "btnInterfaceSendTcpTest";
            this.btnInterfaceSendTcpTest.Location = new System.Drawing.Point(465, 76);
            this.btnInterfaceSendTcpTest.Size = new System.Drawing.Size(90, 24);
            this.btnInterfaceSendTcpTest.Text = "Test TCP";
            this.btnInterfaceSendTcpTest.Click += new System.EventHandler(this.btnInterfaceSendTcpTest_Click);
            // groupBox3
            this.groupBox3.Controls.Add(this.chbInterfaceHttpListen);
            this.groupBox3.Controls.Add(this.label47);
            this.groupBox3.Controls.Add(this.label46);
            this.groupBox3.Controls.Add(this.txtInterfaceHttpListenUrl);
            this.groupBox3.Controls.Add(this.btnInterfaceListenHttpTest);
            this.groupBox3.Controls.Add(this.btnInterfaceHttpListenerTest);
            this.groupBox3.Name = "groupBox3";
            this.groupBox3.Location = new System.Drawing.Point(6, 124);
            this.groupBox3.Size = new System.Drawing.Size(764, 108);
            this.groupBox3.Text = "Listen";
            // chbInterfaceHttpListen
            this.chbInterfaceHttpListen.Name = "chbInterfaceHttpListen";
            this.chbInterfaceHttpListen.Location = new System.Drawing.Point(6, 20);
            this.chbInterfaceHttpListen.Size = new System.Drawing.Size(180, 20);
            this.chbInterfaceHttpListen.Text = "Enable HTTP Listener";
            // label47
            this.label47.Name = "label47";
            this.label47.Location = new System.Drawing.Point(192, 20);
            this.label47.Size = new System.Drawing.Size(40, 20);
            this.label47.Text = "";
            // label46
            this.label46.Name = "label46";
            this.label46.Location = new System.Drawing.Point(6, 46);
            this.label46.Size = new System.Drawing.Size(130, 20);
            this.label46.Text = "Listen URL:";
            // txtInterfaceHttpListenUrl
            this.txtInterfaceHttpListenUrl.Name = "txtInterfaceHttpListenUrl";
            this.txtInterfaceHttpListenUrl.Location = new System.Drawing.Point(142, 46);
            this.txtInterfaceHttpListenUrl.Size = new System.Drawing.Size(300, 20);
            // btnInterfaceListenHttpTest
            this.btnInterfaceListenHttpTest.Name = "btnInterfaceListenHttpTest";
            this.btnInterfaceListenHttpTest.Location = new System.Drawing.Point(6, 72);
            this.btnInterfaceListenHttpTest.Size = new System.Drawing.Size(90, 24);
            this.btnInterfaceListenHttpTest.Text = "Start";
            this.btnInterfaceListenHttpTest.Click += new System.EventHandler(this.btnInterfaceListenHttpTest_Click);
            // btnInterfaceHttpListenerTest
            this.btnInterfaceHttpListenerTest.Name = "btnInterfaceHttpListenerTest";
            this.btnInterfaceHttpListenerTest.Location = new System.Drawing.Point(102, 72);
            this.btnInterfaceHttpListenerTest.Size = new System.Drawing.Size(90, 24);
            this.btnInterfaceHttpListenerTest.Text = "Open URL";
            this.btnInterfaceHttpListenerTest.Click += new System.EventHandler(this.btnInterfaceHttpListenerTest_Click);
            // btnInterfaceSave
            this.btnInterfaceSave.Name = "btnInterfaceSave";
            this.btnInterfaceSave.Location = new System.Drawing.Point(6, 238);
            this.btnInterfaceSave.Size = new System.Drawing.Size(122, 24);
            this.btnInterfaceSave.Text = "Interface Save";
            this.btnInterfaceSave.Click += new System.EventHandler(this.btnInterfaceSave_Click);
            // tabSecurePrint
            this.tabSecurePrint.Controls.Add(this.label42);
            this.tabSecurePrint.Controls.Add(this.txtSpSubnet);
            this.tabSecurePrint.Controls.Add(this.label31);
            this.tabSecurePrint.Controls.Add(this.txtSpFromAddr);
            this.tabSecurePrint.Controls.Add(this.label32);
            this.tabSecurePrint.Controls.Add(this.txtSpToAddr);
            this.tabSecurePrint.Controls.Add(this.label56);
            this.tabSecurePrint.Controls.Add(this.txtSpDelayMs);
            this.tabSecurePrint.Controls.Add(this.btnSpFindPrintDevices);
            this.tabSecurePrint.Controls.Add(this.lbSpPrintDevices);
            this.tabSecurePrint.Controls.Add(this.label6);
            this.tabSecurePrint.Controls.Add(this.cbSpAuthDeviceType);
            this.tabSecurePrint.Controls.Add(this.btnSpFindCRs);
            this.tabSecurePrint.Controls.Add(this.label33);
            this.tabSecurePrint.Controls.Add(this.cbSpAuthDevAddress);
            this.tabSecurePrint.Controls.Add(this.btnCardReaderTest);
            this.tabSecurePrint.Controls.Add(this.lblCardReaderAddress);
            this.tabSecurePrint.Controls.Add(this.btnSpAssign);
            this.tabSecurePrint.Controls.Add(this.lblAssignedPrinters);
            this.tabSecurePrint.Controls.Add(this.btnSpReadConfig);
            this.tabSecurePrint.Controls.Add(this.btnSpEditConfig);
            this.tabSecurePrint.Controls.Add(this.btnSpServiceStatus);
            this.tabSecurePrint.Controls.Add(this.btnPrintServiceStart);
            this.tabSecurePrint.Controls.Add(this.btnPrintServiceStop);
            this.tabSecurePrint.Controls.Add(this.btnTestPrint);
            this.tabSecurePrint.Controls.Add(this.button2);
            this.tabSecurePrint.Name = "tabSecurePrint";
            this.tabSecurePrint.Text = "Secure Print";
            this.tabSecurePrint.AutoScroll = true;
            // label42
            this.label42.Name = "label42";
            this.label42.Location = new System.Drawing.Point(6, 6);
            this.label42.Size = new System.Drawing.Size(130, 20);
            this.label42.Text = "Subnet:";
            // txtSpSubnet
            this.txtSpSubnet.Name = "txtSpSubnet";
            this.txtSpSubnet.Location = new System.Drawing.Point(142, 6);
            this.txtSpSubnet.Size = new System.Drawing.Size(200, 20);
            // label31
            this.label31.Name = "label31";
            this.label31.Location = new System.Drawing.Point(348, 6);
            this.label31.Size = new System.Drawing.Size(45, 20);
            this.label31.Text = "From:";
            // txtSpFromAddr
            this.txtSpFromAddr.Name = "txtSpFromAddr";
            this.txtSpFromAddr.Location = new System.Drawing.Point(399, 6);
            this.txtSpFromAddr.Size = new System.Drawing.Size(50, 20);
            // label32
            this.label32.Name = "label32";
            this.label32.Location = new System.Drawing.Point(455, 6);
            this.label32.Size = new System.Drawing.Size(40, 20);
            this.label32.Text = "To:";
            // txtSpToAddr
            this.txtSpToAddr.Name = "txtSpToAddr";
            this.txtSpToAddr.Location = new System.Drawing.Point(501, 6);
            this.txtSpToAddr.Size = new System.Drawing.Size(50, 20);
            // label56
            this.label56.Name = "label56";
            this.label56.Location = new System.Drawing.Point(557, 6);
            this.label56.Size = new System.Drawing.Size(73, 20);
            this.label56.Text = "Delay ms:";
            // txtSpDelayMs
            this.txtSpDelayMs.Name = "txtSpDelayMs";
            this.txtSpDelayMs.Location = new System.Drawing.Point(636, 6);
            this.txtSpDelayMs.Size = new System.Drawing.Size(50, 20);
            this.txtSpDelayMs.Text = "100";
            // btnSpFindPrintDevices
            this.btnSpFindPrintDevices.Name = "btnSpFindPrintDevices";
            this.btnSpFindPrintDevices.Location = new System.Drawing.Point(6, 32);
            this.btnSpFindPrintDevices.Size = new System.Drawing.Size(171, 24);
            this.btnSpFindPrintDevices.Text = "Sp Find Print Devices";
            this.btnSpFindPrintDevices.Click += new System.EventHandler(this.btnSpFindPrintDevices_Click);
            // lbSpPrintDevices
            this.lbSpPrintDevices.Name = "lbSpPrintDevices";
            this.lbSpPrintDevices.Location = new System.Drawing.Point(6, 62);
            this.lbSpPrintDevices.Size = new System.Drawing.Size(764, 120);
            // label6
            this.label6.Name = "label6";
            this.label6.Location = new System.Drawing.Point(6, 188);
            this.label6.Size = new System.Drawing.Size(130, 20);
            this.label6.Text = "Auth Device Type:";
            // cbSpAuthDeviceType
            this.cbSpAuthDeviceType.Name = "cbSpAuthDeviceType";
            this.cbSpAuthDeviceType.Location = new System.Drawing.Point(142, 188);
            this.cbSpAuthDeviceType.Size = new System.Drawing.Size(200, 21);
            // btnSpFindCRs
            this.btnSpFindCRs.Name = "btnSpFindCRs";
            this.btnSpFindCRs.Location = new System.Drawing.Point(348, 188);
            this.btnSpFindCRs.Size = new System.Drawing.Size(101, 24);
            this.btnSpFindCRs.Text = "Sp Find CRs";
            this.btnSpFindCRs.Click += new System.EventHandler(this.btnSpFindCRs_Click);
            // label33
            this.label33.Name = "label33";
            this.label33.Location = new System.Drawing.Point(6, 218);
            this.label33.Size = new System.Drawing.Size(130, 20);
            this.label33.Text = "Address:";
            // cbSpAuthDevAddress
            this.cbSpAuthDevAddress.Name = "cbSpAuthDevAddress";
            this.cbSpAuthDevAddress.Location = new System.Drawing.Point(142, 218);
            this.cbSpAuthDevAddress.Size = new System.Drawing.Size(200, 21);
            this.cbSpAuthDevAddress.SelectedIndexChanged += new System.EventHandler(this.cbSpAuthDevAddress_SelectedIndexChanged);
            // btnCardReaderTest
            this.btnCardReaderTest.Name = "btnCardReaderTest";
            this.btnCardReaderTest.Location = new System.Drawing.Point(348, 218);
            this.btnCardReaderTest.Size = new System.Drawing.Size(90, 24);
            this.btnCardReaderTest.Text = "Test";
            this.btnCardReaderTest.Click += new System.EventHandler(this.btnCardReaderTest_Click);
            // lblCardReaderAddress
            this.lblCardReaderAddress.Name = "lblCardReaderAddress";
            this.lblCardReaderAddress.Location = new System.Drawing.Point(444, 218);
            this.lblCardReaderAddress.Size = new System.Drawing.Size(40, 20);
            this.lblCardReaderAddress.Text = "";
            // btnSpAssign
            this.btnSpAssign.Name = "btnSpAssign";
            this.btnSpAssign.Location = new System.Drawing.Point(6, 248);
            this.btnSpAssign.Size = new System.Drawing.Size(90, 24);
            this.btnSpAssign.Text = "Sp Assign";
            this.btnSpAssign.Click += new System.EventHandler(this.btnSpAssign_Click);
            // lblAssignedPrinters
            this.lblAssignedPrinters.Name = "lblAssignedPrinters";
            this.lblAssignedPrinters.Location = new System.Drawing.Point(102, 248);
            this.lblAssignedPrinters.Size = new System.Drawing.Size(300, 40);
            this.lblAssignedPrinters.Text = "";
            // btnSpReadConfig
            this.btnSpReadConfig.Name = "btnSpReadConfig";
            this.btnSpReadConfig.Location = new System.Drawing.Point(6, 294);
            this.btnSpReadConfig.Size = new System.Drawing.Size(101, 24);
            this.btnSpReadConfig.Text = "View Config";
            this.btnSpReadConfig.Click += new System.EventHandler(this.btnSpViewConfig_Click);
            // btnSpEditConfig
            this.btnSpEditConfig.Name = "btnSpEditConfig";
            this.btnSpEditConfig.Location = new System.Drawing.Point(113, 294);
            this.btnSpEditConfig.Size = new System.Drawing.Size(122, 24);
            this.btnSpEditConfig.Text = "Sp Edit Config";
            this.btnSpEditConfig.Click += new System.EventHandler(this.btnSpEditConfig_Click);
            // btnSpServiceStatus
            this.btnSpServiceStatus.Name = "btnSpServiceStatus";
            this.btnSpServiceStatus.Location = new System.Drawing.Point(241, 294);
            this.btnSpServiceStatus.Size = new System.Drawing.Size(143, 24);
            this.btnSpServiceStatus.Text = "Sp Service Status";
            this.btnSpServiceStatus.Click += new System.EventHandler(this.btnSpServiceStatus_Click);
            // btnPrintServiceStart
            this.btnPrintServiceStart.Name = "btnPrintServiceStart";
            this.btnPrintServiceStart.Location = new System.Drawing.Point(6, 324);
            this.btnPrintServiceStart.Size = new System.Drawing.Size(157, 24);
            this.btnPrintServiceStart.Text = "Print Service Start";
            this.btnPrintServiceStart.Click += new System.EventHandler(this.btnPrintServiceStart_Click);
            // btnPrintServiceStop
            this.btnPrintServiceStop.Name = "btnPrintServiceStop";
            this.btnPrintServiceStop.Location = new System.Drawing.Point(169, 324);
            this.btnPrintServiceStop.Size = new System.Drawing.Size(150, 24);
            this.btnPrintServiceStop.Text = "Print Service Stop";
            this.btnPrintServiceStop.Click += new System.EventHandler(this.btnPrintServiceStop_Click);
            // btnTestPrint
            this.btnTestPrint.Name = "btnTestPrint";
            this.btnTestPrint.Location = new System.Drawing.Point(325, 324);
            this.btnTestPrint.Size = new System.Drawing.Size(94, 24);
            this.btnTestPrint.Text = "Test Print";
            this.btnTestPrint.Click += new System.EventHandler(this.btnTestPrint_Click);
            // button2
            this.button2.Name = "button2";
            this.button2.Location = new System.Drawing.Point(425, 324);
            this.button2.Size = new System.Drawing.Size(90, 24);
            this.button2.Text = "...";
            // tabMFP_SP
            this.tabMFP_SP.Controls.Add(this.label25);
            this.tabMFP_SP.Controls.Add(this.txtMFPSP_Name);
            this.tabMFP_SP.Controls.Add(this.label27);
            this.tabMFP_SP.Controls.Add(this.txtMFPSP_Share);
            this.tabMFP_SP.Controls.Add(this.label44);
            this.tabMFP_SP.Controls.Add(this.cbMFPSP_Address);
            this.tabMFP_SP.Controls.Add(this.label45);
            this.tabMFP_SP.Controls.Add(this.cbMFPSP_Action);
            this.tabMFP_SP.Controls.Add(this.btnMFPSP_Queues);
            this.tabMFP_SP.Controls.Add(this.btnMFPSP_AddQueue);
            this.tabMFP_SP.Controls.Add(this.btnMFPSP_Delete);
            this.tabMFP_SP.Controls.Add(this.label48);
            this.tabMFP_SP.Controls.Add(this.lvMFPSP);
            this.tabMFP_SP.Name = "tabMFP_SP";
            this.tabMFP_SP.Text = "MFP SP";
            this.tabMFP_SP.AutoScroll = true;
            // label25
            this.label25.Name = "label25";
            this.label25.Location = new System.Drawing.Point(6, 6);
            this.label25.Size = new System.Drawing.Size(130, 20);
            this.label25.Text = "Name:";
            // txtMFPSP_Name
            this.txtMFPSP_Name.Name = "txtMFPSP_Name";
            this.txtMFPSP_Name.Location = new System.Drawing.Point(142, 6);
            this.txtMFPSP_Name.Size = new System.Drawing.Size(200, 20);
            // label27
            this.label27.Name = "label27";
            this.label27.Location = new System.Drawing.Point(348, 6);
            this.label27.Size = new System.Drawing.Size(52, 20);
            this.label27.Text = "Share:";
            // txtMFPSP_Share
            this.txtMFPSP_Share.Name = "txtMFPSP_Share";
            this.txtMFPSP_Share.Location = new System.Drawing.Point(406, 6);
            this.txtMFPSP_Share.Size = new System.Drawing.Size(200, 20);
            // label44
            this.label44.Name = "label44";
            this.label44.Location = new System.Drawing.Point(6, 32);
            this.label44.Size = new System.Drawing.Size(130, 20);
            this.label44.Text = "Address:";
            // cbMFPSP_Address
            this.cbMFPSP_Address.Name = "cbMFPSP_Address";
            this.cbMFPSP_Address.Location = new System.Drawing.Point(142, 32);
            this.cbMFPSP_Address.Size = new System.Drawing.Size(200, 21);
            // label45
            this.label45.Name = "label45";
            this.label45.Location = new System.Drawing.Point(348, 32);
            this.label45.Size = new System.Drawing.Size(59, 20);
            this.label45.Text = "Action:";
            // cbMFPSP_Action
            this.cbMFPSP_Action.Name = "cbMFPSP_Action";
            this.cbMFPSP_Action.Location = new System.Drawing.Point(413, 32);
            this.cbMFPSP_Action.Size = new System.Drawing.Size(200, 21);
            // btnMFPSP_Queues
            this.btnMFPSP_Queues.Name = "btnMFPSP_Queues";
            this.btnMFPSP_Queues.Location = new System.Drawing.Point(6, 59);
            this.btnMFPSP_Queues.Size = new System.Drawing.Size(108, 24);
            this.btnMFPSP_Queues.Text = "MFPSP Queues";
            this.btnMFPSP_Queues.Click += new System.EventHandler(this.btnMFPSP_Queues_Click);
            // btnMFPSP_AddQueue
            this.btnMFPSP_AddQueue.Name = "btnMFPSP_AddQueue";
            this.btnMFPSP_AddQueue.Location = new System.Drawing.Point(120, 59);
            this.btnMFPSP_AddQueue.Size = new System.Drawing.Size(129, 24);
            this.btnMFPSP_AddQueue.Text = "MFPSP Add Queue";
            this.btnMFPSP_AddQueue.Click += new System.EventHandler(this.btnMFPSP_AddQueue_Click);
            // btnMFPSP_Delete
            this.btnMFPSP_Delete.Name = "btnMFPSP_Delete";
            this.btnMFPSP_Delete.Location = new System.Drawing.Point(255, 59);
            this.btnMFPSP_Delete.Size = new System.Drawing.Size(108, 24);
            this.btnMFPSP_Delete.Text = "MFPSP Delete";
            // label48
            this.label48.Name = "label48";
            this.label48.Location = new System.Drawing.Point(369, 59);
            this.label48.Size = new System.Drawing.Size(40, 20);
            this.label48.Text = "";
            // lvMFPSP
            this.lvMFPSP.Name = "lvMFPSP";
            this.lvMFPSP.Location = new System.Drawing.Point(6, 89);
            this.lvMFPSP.Size = new System.Drawing.Size(764, 120);
            this.lvMFPSP.View = System.Windows.Forms.View.Details;
            this.lvMFPSP.FullRowSelect = true;
            // tabPrintQueues
            this.tabPrintQueues.Controls.Add(this.label38);
            this.tabPrintQueues.Controls.Add(this.cbWinPrintDriver);
            this.tabPrintQueues.Controls.Add(this.btnWinPrintDrivers);
            this.tabPrintQueues.Controls.Add(this.label37);
            this.tabPrintQueues.Controls.Add(this.txtWinPrintQueueName);
            this.tabPrintQueues.Controls.Add(this.label40);
            this.tabPrintQueues.Controls.Add(this.txtWinPrintShareName);
            this.tabPrintQueues.Controls.Add(this.label41);
            this.tabPrintQueues.Controls.Add(this.txtWinPrintLocation);
            this.tabPrintQueues.Controls.Add(this.label52);
            this.tabPrintQueues.Controls.Add(this.txtWinPrintComment);
            this.tabPrintQueues.Controls.Add(this.chkSpQueuesAdvanced);
            this.tabPrintQueues.Controls.Add(this.lblSpQueuesAddress);
            this.tabPrintQueues.Controls.Add(this.txtWinPrintPortAddress);
            this.tabPrintQueues.Controls.Add(this.lblSpQueuesPort);
            this.tabPrintQueues.Controls.Add(this.txtWinPrintPortNumber);
            this.tabPrintQueues.Controls.Add(this.lblSpQueuesModel);
            this.tabPrintQueues.Controls.Add(this.cbPqDeviceModel);
            this.tabPrintQueues.Controls.Add(this.btnWinPrintPortSave);
            this.tabPrintQueues.Controls.Add(this.btnWinPrintQueueAdd);
            this.tabPrintQueues.Controls.Add(this.btnWinPrintQueueConfig);
            this.tabPrintQueues.Controls.Add(this.btnCreateSpQueue);
            this.tabPrintQueues.Controls.Add(this.label53);
            this.tabPrintQueues.Controls.Add(this.label54);
            this.tabPrintQueues.Name = "tabPrintQueues";
            this.tabPrintQueues.Text = "Print Queues";
            this.tabPrintQueues.AutoScroll = true;
            // label38
            this.label38.Name = "label38";
            this.label38.Location = new System.Drawing.Point(6, 6);
            this.label38.Size = new System.Drawing.Size(130, 20);
            this.label38.Text = "Driver:";
            // cbWinPrintDriver
            this.cbWinPrintDriver.Name = "cbWinPrintDriver";
            this.cbWinPrintDriver.Location = new System.Drawing.Point(142, 6);
            this.cbWinPrintDriver.Size = new System.Drawing.Size(200, 21);
            this.cbWinPrintDriver.SelectedIndexChanged += new System.EventHandler(this.cbWinPrintDriver_SelectedIndexChanged);
            // btnWinPrintDrivers
            this.btnWinPrintDrivers.Name = "btnWinPrintDrivers";
            this.btnWinPrintDrivers.Location = new System.Drawing.Point(348, 6);
            this.btnWinPrintDrivers.Size = new System.Drawing.Size(143, 24);
            this.btnWinPrintDrivers.Text = "Win Print Drivers";
            this.btnWinPrintDrivers.Click += new System.EventHandler(this.btnWinPrintDrivers_Click);
            // label37
            this.label37.Name = "label37";
            this.label37.Location = new System.Drawing.Point(6, 36);
            this.label37.Size = new System.Drawing.Size(130, 20);
            this.label37.Text = "Queue:";
            // txtWinPrintQueueName
            this.txtWinPrintQueueName.Name = "txtWinPrintQueueName";
            this.txtWinPrintQueueName.Location = new System.Drawing.Point(142, 36);
            this.txtWinPrintQueueName.Size = new System.Drawing.Size(200, 20);
            // label40
            this.label40.Name = "label40";
            this.label40.Location = new System.Drawing.Point(348, 36);
            this.label40.Size = new System.Drawing.Size(52, 20);
            this.label40.Text = "Share:";
            // txtWinPrintShareName
            this.txtWinPrintShareName.Name = "txtWinPrintShareName";
            this.txtWinPrintShareName.Location = new System.Drawing.Point(406, 36);
            this.txtWinPrintShareName.Size = new System.Drawing.Size(200, 20);
            // label41
            this.label41.Name = "label41";
            this.label41.Location = new System.Drawing.Point(6, 62);
            this.label41.Size = new System.Drawing.Size(130, 20);
            this.label41.Text = "Location:";
            // txtWinPrintLocation
            this.txtWinPrintLocation.Name = "txtWinPrintLocation";
            this.txtWinPrintLocation.Location = new System.Drawing.Point(142, 62);
            this.txtWinPrintLocation.Size = new System.Drawing.Size(200, 20);
            // label52
            this.label52.Name = "label52";
            this.label52.Location = new System.Drawing.Point(348, 62);
            this.label52.Size = new System.Drawing.Size(66, 20);
            this.label52.Text = "Comment:";
            // txtWinPrintComment
            this.txtWinPrintComment.Name = "txtWinPrintComment";
            this.txtWinPrintComment.Location = new System.Drawing.Point(420, 62);
            this.txtWinPrintComment.Size = new System.Drawing.Size(200, 20);
            // chkSpQueuesAdvanced
            this.chkSpQueuesAdvanced.Name = "chkSpQueuesAdvanced";
            this.chkSpQueuesAdvanced.Location = new System.Drawing.Point(6, 88);
            this.chkSpQueuesAdvanced.Size = new System.Drawing.Size(180, 20);
            this.chkSpQueuesAdvanced.Text = "Sp Queues Advanced";
            this.chkSpQueuesAdvanced.CheckedChanged += new System.EventHandler(this.chkSpQueuesAdvanced_CheckedChanged);
            // lblSpQueuesAddress
            this.lblSpQueuesAddress.Name = "lblSpQueuesAddress";
            this.lblSpQueuesAddress.Location = new System.Drawing.Point(6, 114);
            this.lblSpQueuesAddress.Size = new System.Drawing.Size(130, 20);
            this.lblSpQueuesAddress.Text = "Address:";
            // txtWinPrintPortAddress
            this.txtWinPrintPortAddress.Name = "txtWinPrintPortAddress";
            this.txtWinPrintPortAddress.Location = new System.Drawing.Point(142, 114);
            this.txtWinPrintPortAddress.Size = new System.Drawing.Size(200, 20);
            // lblSpQueuesPort
            this.lblSpQueuesPort.Name = "lblSpQueuesPort";
            this.lblSpQueuesPort.Location = new System.Drawing.Point(348, 114);
            this.lblSpQueuesPort.Size = new System.Drawing.Size(45, 20);
            this.lblSpQueuesPort.Text = "Port:";
            // txtWinPrintPortNumber
            this.txtWinPrintPortNumber.Name = "txtWinPrintPortNumber";
            this.txtWinPrintPortNumber.Location = new System.Drawing.Point(399, 114);
            this.txtWinPrintPortNumber.Size = new System.Drawing.Size(200, 20);
            // lblSpQueuesModel
            this.lblSpQueuesModel.Name = "lblSpQueuesModel";
            this.lblSpQueuesModel.Location = new System.Drawing.Point(6, 140);
            this.lblSpQueuesModel.Size = new System.Drawing.Size(130, 20);
            this.lblSpQueuesModel.Text = "Model:";
            // cbPqDeviceModel
            this.cbPqDeviceModel.Name = "cbPqDeviceModel";
            this.cbPqDeviceModel.Location = new System.Drawing.Point(142, 140);
            this.cbPqDeviceModel.Size = new System.Drawing.Size(200, 21);
            // btnWinPrintPortSave
            this.btnWinPrintPortSave.Name = "btnWinPrintPortSave";
            this.btnWinPrintPortSave.Location = new System.Drawing.Point(6, 167);
            this.btnWinPrintPortSave.Size = new System.Drawing.Size(157, 24);
            this.btnWinPrintPortSave.Text = "Win Print Port Save";
            this.btnWinPrintPortSave.Click += new System.EventHandler(this.btnWinPrintPortSave_Click);
            // btnWinPrintQueueAdd
            this.btnWinPrintQueueAdd.Name = "btnWinPrintQueueAdd";
            this.btnWinPrintQueueAdd.Location = new System.Drawing.Point(169, 167);
            this.btnWinPrintQueueAdd.Size = new System.Drawing.Size(157, 24);
            this.btnWinPrintQueueAdd.Text = "Win Print Queue Add";
            this.btnWinPrintQueueAdd.Click += new System.EventHandler(this.btnWinPrintQueueAdd_Click);
            // btnWinPrintQueueConfig
            this.btnWinPrintQueueConfig.Name = "btnWinPrintQueueConfig";
            this.btnWinPrintQueueConfig.Location = new System.Drawing.Point(332, 167);
            this.btnWinPrintQueueConfig.Size = new System.Drawing.Size(178, 24);
            this.btnWinPrintQueueConfig.Text = "Win Print Queue Config";
            this.btnWinPrintQueueConfig.Click += new System.EventHandler(this.btnWinPrintQueueConfig_Click);
            // btnCreateSpQueue
            this.btnCreateSpQueue.Name = "btnCreateSpQueue";
            this.btnCreateSpQueue.Location = new System.Drawing.Point(6, 197);
            this.btnCreateSpQueue.Size = new System.Drawing.Size(129, 24);
            this.btnCreateSpQueue.Text = "Create Sp Queue";
            this.btnCreateSpQueue.Click += new System.EventHandler(this.btnCreateSpQueue_Click);
            // label53
            this.label53.Name = "label53";
            this.label53.Location = new System.Drawing.Point(141, 197);
            this.label53.Size = new System.Drawing.Size(40, 20);
            this.label53.Text = "";
            // label54
            this.label54.Name = "label54";
            this.label54.Location = new System.Drawing.Point(187, 197);
            this.label54.Size = new System.Drawing.Size(40, 20);
            this.label54.Text = "";
            // tabDatabase
            this.tabDatabase.Controls.Add(this.label51);
            this.tabDatabase.Controls.Add(this.txtFilesSearch);
            this.tabDatabase.Controls.Add(this.btnDbPrintFiles);
            this.tabDatabase.Controls.Add(this.dataGridView1);
            this.tabDatabase.Controls.Add(this.label5);
            this.tabDatabase.Controls.Add(this.txtDbUsername);
            this.tabDatabase.Controls.Add(this.cbDbField);
            this.tabDatabase.Controls.Add(this.txtDbValue);
            this.tabDatabase.Controls.Add(this.btnDbSave);
            this.tabDatabase.Name = "tabDatabase";
            this.tabDatabase.Text = "Database";
            this.tabDatabase.AutoScroll = true;
            // label51
            this.label51.Name = "label51";
            this.label51.Location = new System.Drawing.Point(6, 6);
            this.label51.Size = new System.Drawing.Size(130, 20);
            this.label51.Text = "Search:";
            // txtFilesSearch
            this.txtFilesSearch.Name = "txtFilesSearch";
            this.txtFilesSearch.Location = new System.Drawing.Point(142, 6);
            this.txtFilesSearch.Size = new System.Drawing.Size(200, 20);
            // btnDbPrintFiles
            this.btnDbPrintFiles.Name = "btnDbPrintFiles";
            this.btnDbPrintFiles.Location = new System.Drawing.Point(348, 6);
            this.btnDbPrintFiles.Size = new System.Drawing.Size(122, 24);
            this.btnDbPrintFiles.Text = "Db Print Files";
            this.btnDbPrintFiles.Click += new System.EventHandler(this.btnDbPrintFiles_Click);
            // dataGridView1
            this.dataGridView1.Name = "dataGridView1";
            this.dataGridView1.Location = new System.Drawing.Point(6, 36);
            this.dataGridView1.Size = new System.Drawing.Size(764, 120);
            // label5
            this.label5.Name = "label5";
            this.label5.Location = new System.Drawing.Point(6, 162);
            this.label5.Size = new System.Drawing.Size(130, 20);
            this.label5.Text = "Username:";
            // txtDbUsername
            this.txtDbUsername.Name = "txtDbUsername";
            this.txtDbUsername.Location = new System.Drawing.Point(142, 162);
            this.txtDbUsername.Size = new System.Drawing.Size(200, 20);
            // cbDbField
            this.cbDbField.Name = "cbDbField";
            this.cbDbField.Location = new System.Drawing.Point(348, 162);
            this.cbDbField.Size = new System.Drawing.Size(200, 21);
            // txtDbValue
            this.txtDbValue.Name = "txtDbValue";
            this.txtDbValue.Location = new System.Drawing.Point(554, 162);
            this.txtDbValue.Size = new System.Drawing.Size(200, 20);
            // btnDbSave
            this.btnDbSave.Name = "btnDbSave";
            this.btnDbSave.Location = new System.Drawing.Point(760, 162);
            this.btnDbSave.Size = new System.Drawing.Size(90, 24);
            this.btnDbSave.Text = "Db Save";
            // tabAbout
            this.tabAbout.Controls.Add(this.label4);
            this.tabAbout.Controls.Add(this.lblVersion);
            this.tabAbout.Controls.Add(this.lblAboutCopy);
            this.tabAbout.Controls.Add(this.btnRegister);
            this.tabAbout.Name = "tabAbout";
            this.tabAbout.Text = "About";
            this.tabAbout.AutoScroll = true;
            // label4
            this.label4.Name = "label4";
            this.label4.Location = new System.Drawing.Point(6, 6);
            this.label4.Size = new System.Drawing.Size(400, 20);
            this.label4.Text = "PrintSuperVision Agent";
            // lblVersion
            this.lblVersion.Name = "lblVersion";
            this.lblVersion.Location = new System.Drawing.Point(6, 32);
            this.lblVersion.Size = new System.Drawing.Size(400, 20);
            this.lblVersion.Text = "";
            // lblAboutCopy
            this.lblAboutCopy.Name = "lblAboutCopy";
            this.lblAboutCopy.Location = new System.Drawing.Point(6, 58);
            this.lblAboutCopy.Size = new System.Drawing.Size(400, 20);
            this.lblAboutCopy.Text = "";
            // btnRegister
            this.btnRegister.Name = "btnRegister";
            this.btnRegister.Location = new System.Drawing.Point(6, 84);
            this.btnRegister.Size = new System.Drawing.Size(90, 24);
            this.btnRegister.Text = "Register";
            // tabPJL
            this.tabPJL.Controls.Add(this.btnUsbDiscovery);
            this.tabPJL.Controls.Add(this.cbUsbPorts);
            this.tabPJL.Controls.Add(this.btnPrintersDeviceID);
            this.tabPJL.Controls.Add(this.label8);
            this.tabPJL.Controls.Add(this.btnPrinterView);
            this.tabPJL.Controls.Add(this.chkUsbParsePjl);
            this.tabPJL.Controls.Add(this.btnGetAndSendLocal);
            this.tabPJL.Controls.Add(this.btnClearW);
            this.tabPJL.Controls.Add(this.splitContainerVert);
            this.tabPJL.Name = "tabPJL";
            this.tabPJL.Text = "PJL";
            this.tabPJL.AutoScroll = true;
            // btnUsbDiscovery
            this.btnUsbDiscovery.Name = "btnUsbDiscovery";
            this.btnUsbDiscovery.Location = new System.Drawing.Point(6, 6);
            this.btnUsbDiscovery.Size = new System.Drawing.Size(115, 24);
            this.btnUsbDiscovery.Text = "USB Discovery";
            this.btnUsbDiscovery.Click += new System.EventHandler(this.btnUsbDiscovery_Click);
            // cbUsbPorts
            this.cbUsbPorts.Name = "cbUsbPorts";
            this.cbUsbPorts.Location = new System.Drawing.Point(127, 6);
            this.cbUsbPorts.Size = new System.Drawing.Size(200, 21);
            // btnPrintersDeviceID
            this.btnPrintersDeviceID.Name = "btnPrintersDeviceID";
            this.btnPrintersDeviceID.Location = new System.Drawing.Point(333, 6);
            this.btnPrintersDeviceID.Size = new System.Drawing.Size(90, 24);
            this.btnPrintersDeviceID.Text = "Device ID";
            this.btnPrintersDeviceID.Click += new System.EventHandler(this.btnPrintersDeviceID_Click);
            // label8
            this.label8.Name = "label8";
            this.label8.Location = new System.Drawing.Point(429, 6);
            this.label8.Size = new System.Drawing.Size(40, 20);
            this.label8.Text = "";
            // btnPrinterView
            this.btnPrinterView.Name = "btnPrinterView";
            this.btnPrinterView.Location = new System.Drawing.Point(6, 36);
            this.btnPrinterView.Size = new System.Drawing.Size(90, 24);
            this.btnPrinterView.Text = "View";
            this.btnPrinterView.Click += new System.EventHandler(this.btnPrinterView_Click);
            // chkUsbParsePjl
            this.chkUsbParsePjl.Name = "chkUsbParsePjl";
            this.chkUsbParsePjl.Location = new System.Drawing.Point(102, 36);
            this.chkUsbParsePjl.Size = new System.Drawing.Size(180, 20);
            this.chkUsbParsePjl.Text = "Parse PJL";
            // btnGetAndSendLocal
            this.btnGetAndSendLocal.Name = "btnGetAndSendLocal";
            this.btnGetAndSendLocal.Location = new System.Drawing.Point(288, 36);
            this.btnGetAndSendLocal.Size = new System.Drawing.Size(150, 24);
            this.btnGetAndSendLocal.Text = "Get and Send Local";
            this.btnGetAndSendLocal.Click += new System.EventHandler(this.btnGetAndSendLocal_Click);
            // btnClearW
            this.btnClearW.Name = "btnClearW";
            this.btnClearW.Location = new System.Drawing.Point(444, 36);
            this.btnClearW.Size = new System.Drawing.Size(90, 24);
            this.btnClearW.Text = "Clear";
            this.btnClearW.Click += new System.EventHandler(this.btnClearW_Click);
            // splitContainerVert
            this.splitContainerVert.Panel1.Controls.Add(this.lvPrinterData);
            this.splitContainerVert.Panel2.Controls.Add(this.label10);
            this.splitContainerVert.Panel2.Controls.Add(this.txtPjlRequest);
            this.splitContainerVert.Panel2.Controls.Add(this.btnPjlConnect);
            this.splitContainerVert.Panel2.Controls.Add(this.btnPjlRead);
            this.splitContainerVert.Panel2.Controls.Add(this.btnPjlWrite);
            this.splitContainerVert.Panel2.Controls.Add(this.btnPjlWriteRead);
            this.splitContainerVert.Panel2.Controls.Add(this.btnPjlClose);
            this.splitContainerVert.Panel2.Controls.Add(this.btnPjlVars);
            this.splitContainerVert.Panel2.Controls.Add(this.btnPjlTest);
            this.splitContainerVert.Panel2.Controls.Add(this.chkUsbContinous);
            this.splitContainerVert.Name = "splitContainerVert";
            this.splitContainerVert.Location = new System.Drawing.Point(6, 66);
            this.splitContainerVert.Size = new System.Drawing.Size(764, 220);
            this.splitContainerVert.SplitterDistance = 382;
            // lvPrinterData
            this.lvPrinterData.Name = "lvPrinterData";
            this.lvPrinterData.View = System.Windows.Forms.View.Details;
            this.lvPrinterData.FullRowSelect = true;
            this.lvPrinterData.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lvPrinterData.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] { this.columnName, this.columnValue });
            // label10
            this.label10.Name = "label10";
            this.label10.Location = new System.Drawing.Point(6, 6);
            this.label10.Size = new System.Drawing.Size(130, 20);
            this.label10.Text = "PJL Request:";
            // txtPjlRequest
            this.txtPjlRequest.Name = "txtPjlRequest";
            this.txtPjlRequest.Location = new System.Drawing.Point(6, 32);
            this.txtPjlRequest.Size = new System.Drawing.Size(350, 80);
            this.txtPjlRequest.Multiline = true;
            this.txtPjlRequest.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            // btnPjlConnect
            this.btnPjlConnect.Name = "btnPjlConnect";
            this.btnPjlConnect.Location = new System.Drawing.Point(6, 118);
            this.btnPjlConnect.Size = new System.Drawing.Size(101, 24);
            this.btnPjlConnect.Text = "Pjl Connect";
            this.btnPjlConnect.Click += new System.EventHandler(this.btnPjlConnect_Click);
            // btnPjlRead
            this.btnPjlRead.Name = "btnPjlRead";
            this.btnPjlRead.Location = new System.Drawing.Point(113, 118);
            this.btnPjlRead.Size = new System.Drawing.Size(90, 24);
            this.btnPjlRead.Text = "Pjl Read";
            this.btnPjlRead.Click += new System.EventHandler(this.btnPjlRead_Click);
            // btnPjlWrite
            this.btnPjlWrite.Name = "btnPjlWrite";
            this.btnPjlWrite.Location = new System.Drawing.Point(209, 118);
            this.btnPjlWrite.Size = new System.Drawing.Size(90, 24);
            this.btnPjlWrite.Text = "Pjl Write";
            this.btnPjlWrite.Click += new System.EventHandler(this.btnPjlWrite_Click);
            // btnPjlWriteRead
            this.btnPjlWriteRead.Name = "btnPjlWriteRead";
            this.btnPjlWriteRead.Location = new System.Drawing.Point(6, 148);
            this.btnPjlWriteRead.Size = new System.Drawing.Size(122, 24);
            this.btnPjlWriteRead.Text = "Pjl Write Read";
            this.btnPjlWriteRead.Click += new System.EventHandler(this.btnPjlWriteRead_Click);
            // btnPjlClose
            this.btnPjlClose.Name = "btnPjlClose";
            this.btnPjlClose.Location = new System.Drawing.Point(134, 148);
            this.btnPjlClose.Size = new System.Drawing.Size(90, 24);
            this.btnPjlClose.Text = "Pjl Close";
            this.btnPjlClose.Click += new System.EventHandler(this.btnPjlClose_Click);
            // btnPjlVars
            this.btnPjlVars.Name = "btnPjlVars";
            this.btnPjlVars.Location = new System.Drawing.Point(230, 148);
            this.btnPjlVars.Size = new System.Drawing.Size(90, 24);
            this.btnPjlVars.Text = "PJL Vars";
            this.btnPjlVars.Click += new System.EventHandler(this.btnPjlVars_Click);
            // btnPjlTest
            this.btnPjlTest.Name = "btnPjlTest";
            this.btnPjlTest.Location = new System.Drawing.Point(6, 178);
            this.btnPjlTest.Size = new System.Drawing.Size(90, 24);
            this.btnPjlTest.Text = "PJL Test";
            this.btnPjlTest.Click += new System.EventHandler(this.btnPjlTest_Click);
            // chkUsbContinous
            this.chkUsbContinous.Name = "chkUsbContinous";
            this.chkUsbContinous.Location = new System.Drawing.Point(102, 178);
            this.chkUsbContinous.Size = new System.Drawing.Size(180, 20);
            this.chkUsbContinous.Text = "Continuous";
            this.chkUsbContinous.CheckedChanged += new System.EventHandler(this.chkUsbThread_CheckedChanged);
            // tabSNMP
            this.tabSNMP.Controls.Add(this.label21);
            this.tabSNMP.Controls.Add(this.txtSnmpGetCommunity);
            this.tabSNMP.Controls.Add(this.label22);
            this.tabSNMP.Controls.Add(this.txtSnmpSetCommunity);
            this.tabSNMP.Controls.Add(this.tabsSNMP);
            this.tabSNMP.Name = "tabSNMP";
            this.tabSNMP.Text = "SNMP";
            this.tabSNMP.AutoScroll = true;
            // label21
            this.label21.Name = "label21";
            this.label21.Location = new System.Drawing.Point(6, 6);
            this.label21.Size = new System.Drawing.Size(130, 20);
            this.label21.Text = "Get Community:";
            // txtSnmpGetCommunity
            this.txtSnmpGetCommunity.Name = "txtSnmpGetCommunity";
            this.txtSnmpGetCommunity.Location = new System.Drawing.Point(142, 6);
            this.txtSnmpGetCommunity.Size = new System.Drawing.Size(200, 20);
            // label22
            this.label22.Name = "label22";
            this.label22.Location = new System.Drawing.Point(348, 6);
            this.label22.Size = new System.Drawing.Size(108, 20);
            this.label22.Text = "Set Community:";
            // txtSnmpSetCommunity
            this.txtSnmpSetCommunity.Name = "txtSnmpSetCommunity";
            this.txtSnmpSetCommunity.Location = new System.Drawing.Point(462, 6);
            this.txtSnmpSetCommunity.Size = new System.Drawing.Size(200, 20);
            // tabsSNMP
            this.tabsSNMP.Controls.Add(this.tabSnmpManager);
            this.tabsSNMP.Controls.Add(this.tabSnmpTrapManager);
            this.tabsSNMP.Controls.Add(this.tabSnmpTrapAgent);
            this.tabsSNMP.Name = "tabsSNMP";
            this.tabsSNMP.Location = new System.Drawing.Point(6, 32);
            this.tabsSNMP.Size = new System.Drawing.Size(764, 300);
            // tabSnmpManager
            this.tabSnmpManager.Controls.Add(this.label9);
            this.tabSnmpManager.Controls.Add(this.txtSnmpManAddress);
            this.tabSnmpManager.Controls.Add(this.chkSnmpManIpV6);
            this.tabSnmpManager.Controls.Add(this.label11);
            this.tabSnmpManager.Controls.Add(this.txtSnmpManOID);
            this.tabSnmpManager.Controls.Add(this.label23);
            this.tabSnmpManager.Controls.Add(this.txtSnmpValue);
            this.tabSnmpManager.Controls.Add(this.txtSnmpOids);
            this.tabSnmpManager.Controls.Add(this.btnSnmpGetTest);
            this.tabSnmpManager.Controls.Add(this.btnSnmpWalk);
            this.tabSnmpManager.Controls.Add(this.btnSnmpSet);
            this.tabSnmpManager.Controls.Add(this.btnSnmpDiscovery);
            this.tabSnmpManager.Name = "tabSnmpManager";
            this.tabSnmpManager.Text = "Manager";
            this.tabSnmpManager.AutoScroll = true;
            // label9
            this.label9.Name = "label9";
            this.label9.Location = new System.Drawing.Point(6, 6);
            this.label9.Size = new System.Drawing.Size(130, 20);
            this.label9.Text = "Address:";
            // txtSnmpManAddress
            this.txtSnmpManAddress.Name = "txtSnmpManAddress";
            this.txtSnmpManAddress.Location = new System.Drawing.Point(142, 6);
            this.txtSnmpManAddress.Size = new System.Drawing.Size(200, 20);
            // chkSnmpManIpV6
            this.chkSnmpManIpV6.Name = "chkSnmpManIpV6";
            this.chkSnmpManIpV6.Location = new System.Drawing.Point(348, 6);
            this.chkSnmpManIpV6.Size = new System.Drawing.Size(180, 20);
            this.chkSnmpManIpV6.Text = "IPv6";
            // label11
            this.label11.Name = "label11";
            this.label11.Location = new System.Drawing.Point(6, 32);
            this.label11.Size = new System.Drawing.Size(130, 20);
            this.label11.Text = "OID:";
            // txtSnmpManOID
            this.txtSnmpManOID.Name = "txtSnmpManOID";
            this.txtSnmpManOID.Location = new System.Drawing.Point(142, 32);
            this.txtSnmpManOID.Size = new System.Drawing.Size(200, 20);
            // label23
            this.label23.Name = "label23";
            this.label23.Location = new System.Drawing.Point(6, 58);
            this.label23.Size = new System.Drawing.Size(130, 20);
            this.label23.Text = "Value:";
            // txtSnmpValue
            this.txtSnmpValue.Name = "txtSnmpValue";
            this.txtSnmpValue.Location = new System.Drawing.Point(142, 58);
            this.txtSnmpValue.Size = new System.Drawing.Size(200, 20);
            // txtSnmpOids
            this.txtSnmpOids.Name = "txtSnmpOids";
            this.txtSnmpOids.Location = new System.Drawing.Point(6, 84);
            this.txtSnmpOids.Size = new System.Drawing.Size(350, 80);
            this.txtSnmpOids.Multiline = true;
            this.txtSnmpOids.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            // btnSnmpGetTest
            this.btnSnmpGetTest.Name = "btnSnmpGetTest";
            this.btnSnmpGetTest.Location = new System.Drawing.Point(6, 170);
            this.btnSnmpGetTest.Size = new System.Drawing.Size(90, 24);
            this.btnSnmpGetTest.Text = "Get";
            this.btnSnmpGetTest.Click += new System.EventHandler(this.btnSnmpGetTest_Click);
            // btnSnmpWalk
            this.btnSnmpWalk.Name = "btnSnmpWalk";
            this.btnSnmpWalk.Location = new System.Drawing.Point(102, 170);
            this.btnSnmpWalk.Size = new System.Drawing.Size(90, 24);
            this.btnSnmpWalk.Text = "Walk";
            this.btnSnmpWalk.Click += new System.EventHandler(this.btnSnmpWalk_Click);
            // btnSnmpSet
            this.btnSnmpSet.Name = "btnSnmpSet";
            this.btnSnmpSet.Location = new System.Drawing.Point(198, 170);
            this.btnSnmpSet.Size = new System.Drawing.Size(90, 24);
            this.btnSnmpSet.Text = "Set";
            // btnSnmpDiscovery
            this.btnSnmpDiscovery.Name = "btnSnmpDiscovery";
            this.btnSnmpDiscovery.Location = new System.Drawing.Point(294, 170);
            this.btnSnmpDiscovery.Size = new System.Drawing.Size(90, 24);
            this.btnSnmpDiscovery.Text = "Discovery";
            this.btnSnmpDiscovery.Click += new System.EventHandler(this.btnSnmpDiscovery_Click);
            // tabSnmpTrapManager
            this.tabSnmpTrapManager.Controls.Add(this.btnSnmpTrapMgrListen);
            this.tabSnmpTrapManager.Name = "tabSnmpTrapManager";
            this.tabSnmpTrapManager.Text = "Trap Manager";
            this.tabSnmpTrapManager.AutoScroll = true;
            // btnSnmpTrapMgrListen
            this.btnSnmpTrapMgrListen.Name = "btnSnmpTrapMgrListen";
            this.btnSnmpTrapMgrListen.Location = new System.Drawing.Point(6, 6);
            this.btnSnmpTrapMgrListen.Size = new System.Drawing.Size(90, 24);
            this.btnSnmpTrapMgrListen.Text = "Listen";
            this.btnSnmpTrapMgrListen.Click += new System.EventHandler(this.btnSnmpTrapMgrListen_Click);
            // tabSnmpTrapAgent
            this.tabSnmpTrapAgent.Controls.Add(this.label12);
            this.tabSnmpTrapAgent.Controls.Add(this.txtRemHost);
            this.tabSnmpTrapAgent.Controls.Add(this.label13);
            this.tabSnmpTrapAgent.Controls.Add(this.cbTrapOID);
            this.tabSnmpTrapAgent.Controls.Add(this.label14);
            this.tabSnmpTrapAgent.Controls.Add(this.rbV1);
            this.tabSnmpTrapAgent.Controls.Add(this.rbV2c);
            this.tabSnmpTrapAgent.Controls.Add(this.rbV3);
            this.tabSnmpTrapAgent.Controls.Add(this.gbAuthPriv);
            this.tabSnmpTrapAgent.Controls.Add(this.label20);
            this.tabSnmpTrapAgent.Controls.Add(this.txtSnmpTrapAgentValues);
            this.tabSnmpTrapAgent.Controls.Add(this.cmdSendTrap);
            this.tabSnmpTrapAgent.Name = "tabSnmpTrapAgent";
            this.tabSnmpTrapAgent.Text = "Trap Agent";
            this.tabSnmpTrapAgent.AutoScroll = true;
            // label12
            this.label12.Name = "label12";
            this.label12.Location = new System.Drawing.Point(6, 6);
            this.label12.Size = new System.Drawing.Size(130, 20);
            this.label12.Text = "Remote Host:";
            // txtRemHost
            this.txtRemHost.Name = "txtRemHost";
            this.txtRemHost.Location = new System.Drawing.Point(142, 6);
            this.txtRemHost.Size = new System.Drawing.Size(200, 20);
            // label13
            this.label13.Name = "label13";
            this.label13.Location = new System.Drawing.Point(348, 6);
            this.label13.Size = new System.Drawing.Size(73, 20);
            this.label13.Text = "Trap OID:";
            // cbTrapOID
            this.cbTrapOID.Name = "cbTrapOID";
            this.cbTrapOID.Location = new System.Drawing.Point(427, 6);
            this.cbTrapOID.Size = new System.Drawing.Size(200, 21);
            // label14
            this.label14.Name = "label14";
            this.label14.Location = new System.Drawing.Point(6, 33);
            this.label14.Size = new System.Drawing.Size(130, 20);
            this.label14.Text = "Version:";
            // rbV1
            this.rbV1.Name = "rbV1";
            this.rbV1.Location = new System.Drawing.Point(142, 33);
            this.rbV1.Size = new System.Drawing.Size(60, 20);
            this.rbV1.Text = "v1";
            this.rbV1.Checked = true;
            // rbV2c
            this.rbV2c.Name = "rbV2c";
            this.rbV2c.Location = new System.Drawing.Point(208, 33);
            this.rbV2c.Size = new System.Drawing.Size(60, 20);
            this.rbV2c.Text = "v2c";
            // rbV3
            this.rbV3.Name = "rbV3";
            this.rbV3.Location = new System.Drawing.Point(274, 33);
            this.rbV3.Size = new System.Drawing.Size(60, 20);
            this.rbV3.Text = "v3";
            // gbAuthPriv
            this.gbAuthPriv.Controls.Add(this.label19);
            this.gbAuthPriv.Controls.Add(this.txtTrapUser);
            this.gbAuthPriv.Controls.Add(this.label17);
            this.gbAuthPriv.Controls.Add(this.cboAuthAlg);
            this.gbAuthPriv.Controls.Add(this.label15);
            this.gbAuthPriv.Controls.Add(this.txtTrapAPassword);
            this.gbAuthPriv.Controls.Add(this.label18);
            this.gbAuthPriv.Controls.Add(this.cboEncAlg);
            this.gbAuthPriv.Controls.Add(this.label16);
            this.gbAuthPriv.Controls.Add(this.txtTrapEPassword);
            this.gbAuthPriv.Name = "gbAuthPriv";
            this.gbAuthPriv.Location = new System.Drawing.Point(6, 59);
            this.gbAuthPriv.Size = new System.Drawing.Size(744, 106);
            this.gbAuthPriv.Text = "SNMPv3";
            // label19
            this.label19.Name = "label19";
            this.label19.Location = new System.Drawing.Point(6, 20);
            this.label19.Size = new System.Drawing.Size(130, 20);
            this.label19.Text = "User:";
            // txtTrapUser
            this.txtTrapUser.Name = "txtTrapUser";
            this.txtTrapUser.Location = new System.Drawing.Point(142, 20);
            this.txtTrapUser.Size = new System.Drawing.Size(200, 20);
            // label17
            this.label17.Name = "label17";
            this.label17.Location = new System.Drawing.Point(6, 46);
            this.label17.Size = new System.Drawing.Size(130, 20);
            this.label17.Text = "Auth:";
            // cboAuthAlg
            this.cboAuthAlg.Name = "cboAuthAlg";
            this.cboAuthAlg.Location = new System.Drawing.Point(142, 46);
            this.cboAuthAlg.Size = new System.Drawing.Size(80, 21);
            this.cboAuthAlg.Items.AddRange(new object[] { "MD5", "SHA" });
            // label15
            this.label15.Name = "label15";
            this.label15.Location = new System.Drawing.Point(228, 46);
            this.label15.Size = new System.Drawing.Size(73, 20);
            this.label15.Text = "Password:";
            // txtTrapAPassword
            this.txtTrapAPassword.Name = "txtTrapAPassword";
            this.txtTrapAPassword.Location = new System.Drawing.Point(307, 46);
            this.txtTrapAPassword.Size = new System.Drawing.Size(200, 20);
            // label18
            this.label18.Name = "label18";
            this.label18.Location = new System.Drawing.Point(6, 73);
            this.label18.Size = new System.Drawing.Size(130, 20);
            this.label18.Text = "Encryption:";
            // cboEncAlg
            this.cboEncAlg.Name = "cboEncAlg";
            this.cboEncAlg.Location = new System.Drawing.Point(142, 73);
            this.cboEncAlg.Size = new System.Drawing.Size(80, 21);
            this.cboEncAlg.Items.AddRange(new object[] { "DES", "AES" });
            // label16
            this.label16.Name = "label16";
            this.label16.Location = new System.Drawing.Point(228, 73);
            this.label16.Size = new System.Drawing.Size(73, 20);
            this.label16.Text = "Password:";
            // txtTrapEPassword
            this.txtTrapEPassword.Name = "txtTrapEPassword";
            this.txtTrapEPassword.Location = new System.Drawing.Point(307, 73);
            this.txtTrapEPassword.Size = new System.Drawing.Size(200, 20);
            // label20
            this.label20.Name = "label20";
            this.label20.Location = new System.Drawing.Point(6, 171);
            this.label20.Size = new System.Drawing.Size(150, 20);
            this.label20.Text = "Values (oid=value):";
            // txtSnmpTrapAgentValues
            this.txtSnmpTrapAgentValues.Name = "txtSnmpTrapAgentValues";
            this.txtSnmpTrapAgentValues.Location = new System.Drawing.Point(162, 171);
            this.txtSnmpTrapAgentValues.Size = new System.Drawing.Size(350, 60);
            this.txtSnmpTrapAgentValues.Multiline = true;
            this.txtSnmpTrapAgentValues.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            // cmdSendTrap
            this.cmdSendTrap.Name = "cmdSendTrap";
            this.cmdSendTrap.Location = new System.Drawing.Point(6, 237);
            this.cmdSendTrap.Size = new System.Drawing.Size(90, 24);
            this.cmdSendTrap.Text = "Send Trap";
            this.cmdSendTrap.Click += new System.EventHandler(this.cmdSendTrap_Click);
            // tabWinJobLogs
            this.tabWinJobLogs.Controls.Add(this.chbWinJobLogs);
            this.tabWinJobLogs.Controls.Add(this.btnWinJobLogs_List);
            this.tabWinJobLogs.Name = "tabWinJobLogs";
            this.tabWinJobLogs.Text = "Win Job Logs";
            this.tabWinJobLogs.AutoScroll = true;
            // chbWinJobLogs
            this.chbWinJobLogs.Name = "chbWinJobLogs";
            this.chbWinJobLogs.Location = new System.Drawing.Point(6, 6);
            this.chbWinJobLogs.Size = new System.Drawing.Size(180, 20);
            this.chbWinJobLogs.Text = "Windows Job Logs";
            // btnWinJobLogs_List
            this.btnWinJobLogs_List.Name = "btnWinJobLogs_List";
            this.btnWinJobLogs_List.Location = new System.Drawing.Point(192, 6);
            this.btnWinJobLogs_List.Size = new System.Drawing.Size(90, 24);
            this.btnWinJobLogs_List.Text = "List";
            this.btnWinJobLogs_List.Click += new System.EventHandler(this.btnWinJobLogs_List_Click);
            // tabFeatures
            this.tabFeatures.Controls.Add(this.chbFeaturesUsb);
            this.tabFeatures.Controls.Add(this.chbFeaturesStatus);
            this.tabFeatures.Controls.Add(this.chbFeaturesWinLogs);
            this.tabFeatures.Controls.Add(this.groupBox4);
            this.tabFeatures.Controls.Add(this.groupBox5);
            this.tabFeatures.Controls.Add(this.btnFeaturesSave);
            this.tabFeatures.Name = "tabFeatures";
            this.tabFeatures.Text = "Features";
            this.tabFeatures.AutoScroll = true;
            // chbFeaturesUsb
            this.chbFeaturesUsb.Name = "chbFeaturesUsb";
            this.chbFeaturesUsb.Location = new System.Drawing.Point(6, 6);
            this.chbFeaturesUsb.Size = new System.Drawing.Size(180, 20);
            this.chbFeaturesUsb.Text = "Features Usb";
            // chbFeaturesStatus
            this.chbFeaturesStatus.Name = "chbFeaturesStatus";
            this.chbFeaturesStatus.Location = new System.Drawing.Point(192, 6);
            this.chbFeaturesStatus.Size = new System.Drawing.Size(180, 20);
            this.chbFeaturesStatus.Text = "Features Status";
            // chbFeaturesWinLogs
            this.chbFeaturesWinLogs.Name = "chbFeaturesWinLogs";
            this.chbFeaturesWinLogs.Location = new System.Drawing.Point(378, 6);
            this.chbFeaturesWinLogs.Size = new System.Drawing.Size(180, 20);
            this.chbFeaturesWinLogs.Text = "Features Win Logs";
            // groupBox4
            this.groupBox4.Controls.Add(this.label34);
            this.groupBox4.Controls.Add(this.txtFeaturesPP);
            this.groupBox4.Name = "groupBox4";
            this.groupBox4.Location = new System.Drawing.Point(6, 32);
            this.groupBox4.Size = new System.Drawing.Size(764, 52);
            this.groupBox4.Text = "AuPrint";
            // label34
            this.label34.Name = "label34";
            this.label34.Location = new System.Drawing.Point(6, 20);
            this.label34.Size = new System.Drawing.Size(130, 20);
            this.label34.Text = "AuPrint:";
            // txtFeaturesPP
            this.txtFeaturesPP.Name = "txtFeaturesPP";
            this.txtFeaturesPP.Location = new System.Drawing.Point(142, 20);
            this.txtFeaturesPP.Size = new System.Drawing.Size(200, 20);
            // groupBox5
            this.groupBox5.Controls.Add(this.label35);
            this.groupBox5.Controls.Add(this.txtFeaturesJL);
            this.groupBox5.Controls.Add(this.chkFeaturesDevLogs);
            this.groupBox5.Name = "groupBox5";
            this.groupBox5.Location = new System.Drawing.Point(6, 90);
            this.groupBox5.Size = new System.Drawing.Size(764, 52);
            this.groupBox5.Text = "Job Logs";
            // label35
            this.label35.Name = "label35";
            this.label35.Location = new System.Drawing.Point(6, 20);
            this.label35.Size = new System.Drawing.Size(130, 20);
            this.label35.Text = "Job Logs:";
            // txtFeaturesJL
            this.txtFeaturesJL.Name = "txtFeaturesJL";
            this.txtFeaturesJL.Location = new System.Drawing.Point(142, 20);
            this.txtFeaturesJL.Size = new System.Drawing.Size(200, 20);
            // chkFeaturesDevLogs
            this.chkFeaturesDevLogs.Name = "chkFeaturesDevLogs";
            this.chkFeaturesDevLogs.Location = new System.Drawing.Point(348, 20);
            this.chkFeaturesDevLogs.Size = new System.Drawing.Size(180, 20);
            this.chkFeaturesDevLogs.Text = "Features Dev Logs";
            // btnFeaturesSave
            this.btnFeaturesSave.Name = "btnFeaturesSave";
            this.btnFeaturesSave.Location = new System.Drawing.Point(6, 148);
            this.btnFeaturesSave.Size = new System.Drawing.Size(115, 24);
            this.btnFeaturesSave.Text = "Features Save";
            // tabUsers
            this.tabUsers.Controls.Add(this.groupBox6);
            this.tabUsers.Controls.Add(this.groupBox7);
            this.tabUsers.Controls.Add(this.btnDbDirUserInfo);
            this.tabUsers.Controls.Add(this.label55);
            this.tabUsers.Controls.Add(this.dgvUsers);
            this.tabUsers.Name = "tabUsers";
            this.tabUsers.Text = "Users";
            this.tabUsers.AutoScroll = true;
            // groupBox6
            this.groupBox6.Controls.Add(this.label36);
            this.groupBox6.Controls.Add(this.txtUsersSearch);
            this.groupBox6.Controls.Add(this.btnUsersDirectory);
            this.groupBox6.Controls.Add(this.chkUsersImport);
            this.groupBox6.Controls.Add(this.chkUsersDisabled);
            this.groupBox6.Name = "groupBox6";
            this.groupBox6.Location = new System.Drawing.Point(6, 6);
            this.groupBox6.Size = new System.Drawing.Size(764, 82);
            this.groupBox6.Text = "Active Directory";
            // label36
            this.label36.Name = "label36";
            this.label36.Location = new System.Drawing.Point(6, 20);
            this.label36.Size = new System.Drawing.Size(130, 20);
            this.label36.Text = "Search:";
            // txtUsersSearch
            this.txtUsersSearch.Name = "txtUsersSearch";
            this.txtUsersSearch.Location = new System.Drawing.Point(142, 20);
            this.txtUsersSearch.Size = new System.Drawing.Size(200, 20);
            // btnUsersDirectory
            this.btnUsersDirectory.Name = "btnUsersDirectory";
            this.btnUsersDirectory.Location = new System.Drawing.Point(348, 20);
            this.btnUsersDirectory.Size = new System.Drawing.Size(129, 24);
            this.btnUsersDirectory.Text = "Users Directory";
            this.btnUsersDirectory.Click += new System.EventHandler(this.btnUsersDirectory_Click);
            // chkUsersImport
            this.chkUsersImport.Name = "chkUsersImport";
            this.chkUsersImport.Location = new System.Drawing.Point(6, 50);
            this.chkUsersImport.Size = new System.Drawing.Size(180, 20);
            this.chkUsersImport.Text = "Users Import";
            // chkUsersDisabled
            this.chkUsersDisabled.Name = "chkUsersDisabled";
            this.chkUsersDisabled.Location = new System.Drawing.Point(192, 50);
            this.chkUsersDisabled.Size = new System.Drawing.Size(180, 20);
            this.chkUsersDisabled.Text = "Users Disabled";
            // groupBox7
            this.groupBox7.Controls.Add(this.lblUsername);
            this.groupBox7.Controls.Add(this.txtSpUsername);
            this.groupBox7.Controls.Add(this.lblCardID);
            this.groupBox7.Controls.Add(this.txtSpCardID);
            this.groupBox7.Controls.Add(this.chkUserInactive);
            this.groupBox7.Controls.Add(this.btnSpSaveUserCardID);
            this.groupBox7.Controls.Add(this.lblSpCardID);
            this.groupBox7.Name = "groupBox7";
            this.groupBox7.Location = new System.Drawing.Point(6, 94);
            this.groupBox7.Size = new System.Drawing.Size(764, 82);
            this.groupBox7.Text = "Card ID";
            // lblUsername
            this.lblUsername.Name = "lblUsername";
            this.lblUsername.Location = new System.Drawing.Point(6, 20);
            this.lblUsername.Size = new System.Drawing.Size(130, 20);
            this.lblUsername.Text = "Username:";
            // txtSpUsername
            this.txtSpUsername.Name = "txtSpUsername";
            this.txtSpUsername.Location = new System.Drawing.Point(142, 20);
            this.txtSpUsername.Size = new System.Drawing.Size(200, 20);
            // lblCardID
            this.lblCardID.Name = "lblCardID";
            this.lblCardID.Location = new System.Drawing.Point(348, 20);
            this.lblCardID.Size = new System.Drawing.Size(66, 20);
            this.lblCardID.Text = "Card ID:";
            // txtSpCardID
            this.txtSpCardID.Name = "txtSpCardID";
            this.txtSpCardID.Location = new System.Drawing.Point(420, 20);
            this.txtSpCardID.Size = new System.Drawing.Size(200, 20);
            // chkUserInactive
            this.chkUserInactive.Name = "chkUserInactive";
            this.chkUserInactive.Location = new System.Drawing.Point(6, 46);
            this.chkUserInactive.Size = new System.Drawing.Size(180, 20);
            this.chkUserInactive.Text = "User Inactive";
            // btnSpSaveUserCardID
            this.btnSpSaveUserCardID.Name = "btnSpSaveUserCardID";
            this.btnSpSaveUserCardID.Location = new System.Drawing.Point(192, 46);
            this.btnSpSaveUserCardID.Size = new System.Drawing.Size(164, 24);
            this.btnSpSaveUserCardID.Text = "Sp Save User Card ID";
            this.btnSpSaveUserCardID.Click += new System.EventHandler(this.btnSpSaveUserCardID_Click);
            // lblSpCardID
            this.lblSpCardID.Name = "lblSpCardID";
            this.lblSpCardID.Location = new System.Drawing.Point(362, 46);
            this.lblSpCardID.Size = new System.Drawing.Size(250, 20);
            this.lblSpCardID.Text = "";
            // btnDbDirUserInfo
            this.btnDbDirUserInfo.Name = "btnDbDirUserInfo";
            this.btnDbDirUserInfo.Location = new System.Drawing.Point(6, 182);
            this.btnDbDirUserInfo.Size = new System.Drawing.Size(136, 24);
            this.btnDbDirUserInfo.Text = "Db Dir User Info";
            this.btnDbDirUserInfo.Click += new System.EventHandler(this.btnDbDirUserInfo_Click);
            // label55
            this.label55.Name = "label55";
            this.label55.Location = new System.Drawing.Point(148, 182);
            this.label55.Size = new System.Drawing.Size(40, 20);
            this.label55.Text = "";
            // dgvUsers
            this.dgvUsers.Name = "dgvUsers";
            this.dgvUsers.Location = new System.Drawing.Point(6, 212);
            this.dgvUsers.Size = new System.Drawing.Size(764, 120);
            // tabWeb
            this.tabWeb.Controls.Add(this.btnWebConfigIIS);
            this.tabWeb.Controls.Add(this.btnWebOpenApp);
            this.tabWeb.Controls.Add(this.btnWebShowStatus);
            this.tabWeb.Name = "tabWeb";
            this.tabWeb.Text = "Web";
            this.tabWeb.AutoScroll = true;
            // btnWebConfigIIS
            this.btnWebConfigIIS.Name = "btnWebConfigIIS";
            this.btnWebConfigIIS.Location = new System.Drawing.Point(6, 6);
            this.btnWebConfigIIS.Size = new System.Drawing.Size(122, 24);
            this.btnWebConfigIIS.Text = "Web Config IIS";
            this.btnWebConfigIIS.Click += new System.EventHandler(this.btnWebConfigIIS_Click);
            // btnWebOpenApp
            this.btnWebOpenApp.Name = "btnWebOpenApp";
            this.btnWebOpenApp.Location = new System.Drawing.Point(134, 6);
            this.btnWebOpenApp.Size = new System.Drawing.Size(108, 24);
            this.btnWebOpenApp.Text = "Web Open App";
            this.btnWebOpenApp.Click += new System.EventHandler(this.btnWebOpenApp_Click);
            // btnWebShowStatus
            this.btnWebShowStatus.Name = "btnWebShowStatus";
            this.btnWebShowStatus.Location = new System.Drawing.Point(248, 6);
            this.btnWebShowStatus.Size = new System.Drawing.Size(129, 24);
            this.btnWebShowStatus.Text = "Web Show Status";
            this.btnWebShowStatus.Click += new System.EventHandler(this.btnWebShowStatus_Click);
            // txtW
            this.txtW.Name = "txtW";
            this.txtW.Dock = System.Windows.Forms.DockStyle.Fill;
            this.txtW.Multiline = true;
            this.txtW.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            // btnClear
            this.btnClear.Name = "btnClear";
            this.btnClear.Text = "Clear";
            this.btnClear.Dock = System.Windows.Forms.DockStyle.Right;
            this.btnClear.Size = new System.Drawing.Size(75, 24);
            this.btnClear.Click += new System.EventHandler(this.btnClear_Click);
            // panelHeader
            this.panelHeader.Controls.Add(this.pictureBox1);
            this.panelHeader.Controls.Add(this.TitleLabel);
            this.panelHeader.Controls.Add(this.labelPSV);
            this.panelHeader.Controls.Add(this.btnSpRestore);
            this.panelHeader.Name = "panelHeader";
            this.panelHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.panelHeader.Size = new System.Drawing.Size(800, 50);
            // pictureBox1
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Location = new System.Drawing.Point(6, 5);
            this.pictureBox1.Size = new System.Drawing.Size(40, 40);
            // TitleLabel
            this.TitleLabel.Name = "TitleLabel";
            this.TitleLabel.Text = "Agent Setup";
            this.TitleLabel.Location = new System.Drawing.Point(52, 6);
            this.TitleLabel.Size = new System.Drawing.Size(300, 20);
            // labelPSV
            this.labelPSV.Name = "labelPSV";
            this.labelPSV.Text = "PrintSuperVision";
            this.labelPSV.Location = new System.Drawing.Point(52, 26);
            this.labelPSV.Size = new System.Drawing.Size(300, 20);
            // btnSpRestore
            this.btnSpRestore.Name = "btnSpRestore";
            this.btnSpRestore.Location = new System.Drawing.Point(770, 13);
            this.btnSpRestore.Size = new System.Drawing.Size(24, 24);
            this.btnSpRestore.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.btnSpRestore.Click += new System.EventHandler(this.btnSpRestore_Click);
            // columnName
            this.columnName.Text = "Name";
            this.columnName.Width = 150;
            // columnValue
            this.columnValue.Text = "Value";
            this.columnValue.Width = 220;
            // toolTip1
            this.toolTip1.SetToolTip(this.btnSpRestore, "Restore");
            // snmptrapmgr1
            this.snmptrapmgr1.OnTrap += this.snmptrapmgr1_OnTrap;
            // Agent4SetupForm
            this.ClientSize = new System.Drawing.Size(800, 680);
            this.Controls.Add(this.splitContainerHoriz);
            this.Controls.Add(this.panelHeader);
            this.Name = "Agent4SetupForm";
            this.Text = "Agent Setup";
            this.Load += new System.EventHandler(this.Agent4SetupForm_Load);
            this.ResumeLayout(false);
        }
    }
}
