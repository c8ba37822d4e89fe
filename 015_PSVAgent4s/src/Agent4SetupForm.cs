/*
 * A setup window for the agent. On load it copies values from PSVAgentConfig.Local into the
 * controls. It then removes tabs and hides controls according to the debug flag and the feature
 * codes "PP", "SD", "STS" and "JL", and shows the Windows service status. The save, test and
 * service buttons write edited values back to PSVAgentConfig.Local and restart the Windows service
 * after a change. Network work and the send-data request run on background threads, and most
 * handler bodies are wrapped in TryCatch.
 */
using System;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using nsoftware.IPWorksSSNMP;
using WinIoLibNet;
using System.Net.Sockets;
using PSVCore;
using System.ComponentModel;
using System.Collections.Generic;
using OKIPSVInterface.Data;
using System.ServiceProcess;
using System.Configuration.Install;
using PSVCore.PSVAgent;
using PSVCore.Web;
using PSVCore.Network;
using PSVCore.Installer;
using PSVCore.Printing;

namespace PSVAgent4s
{
    public partial class Agent4SetupForm : Form
    {
        /// <summary>
        /// Copied from PSVAgentConfig.Local.DEBUG at load. When it is false, HideUnusedFeatures
        /// removes the debug-only tabs and controls, so it must be set before that call.
        /// </summary>
        private bool debug = false;
        public HttpListen _HttpServer = null;
        private JobLogsManager jlman;
        LogFileWatcher watchJobLogs;
        AuthDeviceListener crl;

        private IContainer components;
        private TextBox txtW;
        private SplitContainer splitContainerHoriz;
        private Panel panelHeader;
        private PictureBox pictureBox1;
        private Panel btnSpRestore;
        private Label TitleLabel;
        private ToolTip toolTip1;
        private Snmpagent snmpagent1;
        private Snmptrapmgr snmptrapmgr1;
        private Button btnClear;
        private TabControl tabPages;
        private TabPage tabService;
        private Label label7;
        private Button btnArchiveServiceLog;
        private Button btnShowServiceLog;
        private Label lblServiceStatus;
        private Button btnServiceStop;
        private Button btnServiceStart;
        private Button btnServiceRefreshStatus;
        private TabPage tabOptions;
        private Button btnSendData;
        private Button btnSaveConfig;
        private Label lblOptionsPsvUrl;
        private Button btnTestUrl;
        private TextBox txtURL;
        private TabPage tabStatus;
        private Button btnJobLogsMonitor;
        private Label label50;
        private TextBox textBox3;
        private TextBox txtStatusLogFile;
        private CheckBox chkRunScript;
        private Button btnStatusSaveOptions;
        private Button btnStatusUsbDevices;
        private CheckBox chkStatusWmiProvider;
        private CheckBox chkStatusWin32;
        private Label label49;
        private TabPage tabJobLogs;
        private Label label39;
        private TextBox txtJobLogsAddress;
        private TextBox txtJobLogsExcludeSNs;
        private Label lblJobLogsServerId;
        private Label label30;
        private Label label29;
        private Label label28;
        private ListView lvJobLogsDevices;
        private TextBox txtJobLogsFile;
        private TextBox txtJobLogsInterval;
        private TextBox txtJobLogsModels;
        private Button btnJobLogsStopLogs;
        private CheckBox chkJobLogsWatch;
        private Button btnJobLogsStop;
        private Button btnJobLogsOpen;
        private Button btnJobLogsStatus;
        private Button btnJobLogsPrinters;
        private Button btnJobLogsBrowse;
        private Label lblJobLogsStatus;
        private Button btnJobLogsArchive;
        private Button btnJobLogsView;
        private Button btnJobLogsApply;
        private Label lblJobLogsInterval;
        private Label label24;
        private Button btnJobLogsStart;
        private Label label26;
        private GroupBox groupBox1;
        private TabPage tabInterface;
        private Button btnInterfaceSave;
        private GroupBox groupBox2;
        private TextBox txtInterfaceSendTcpPort;
        private Button btnInterfaceSendTcpTest;
        private Label lblInterfaceTcpSendPort;
        private TextBox txtInterfaceSendTcpAddress;
        private Label lblInterfaceTcpSendAddress;
        private CheckBox chbInterfaceUsbStatus;
        private CheckBox chbInterfaceSendJobLogs;
        private Button btnInterfaceSendHttpTest;
        private Label label43;
        private TextBox txtInterfaceSendHttpURL;
        private GroupBox groupBox3;
        private Button btnInterfaceHttpListenerTest;
        private Label label46;
        private CheckBox chbInterfaceHttpListen;
        private Button btnInterfaceListenHttpTest;
        private TextBox txtInterfaceHttpListenUrl;
        private Label label47;
        private TabPage tabSecurePrint;
        private Button btnSpFindPrintDevices;
        private Label label42;
        private Button btnSpEditConfig;
        private TextBox txtSpSubnet;
        private TextBox txtSpFromAddr;
        private TextBox txtSpToAddr;
        private Label label6;
        private ComboBox cbSpAuthDeviceType;
        private Label label33;
        private Label label32;
        private Label label31;
        private Button btnSpFindCRs;
        private Button btnSpReadConfig;
        private Button btnTestPrint;
        private Button btnPrintServiceStop;
        private Button btnPrintServiceStart;
        private Label lblCardReaderAddress;
        private Button btnCardReaderTest;
        private TabPage tabMFP_SP;
        private TextBox txtMFPSP_Share;
        private TextBox txtMFPSP_Name;
        private ComboBox cbMFPSP_Address;
        private ComboBox cbMFPSP_Action;
        private Button btnMFPSP_Delete;
        private Label label48;
        private Label label45;
        private Label label44;
        private Button btnMFPSP_Queues;
        private ListView lvMFPSP;
        private Button btnMFPSP_AddQueue;
        private Label label27;
        private Label label25;
        private TabPage tabPrintQueues;
        private Label label41;
        private TextBox txtWinPrintLocation;
        private TextBox txtWinPrintComment;
        private TextBox txtWinPrintShareName;
        private TextBox txtWinPrintQueueName;
        private TextBox txtWinPrintPortAddress;
        private TextBox txtWinPrintPortNumber;
        private Label label40;
        private ComboBox cbWinPrintDriver;
        private Label label38;
        private Button btnWinPrintDrivers;
        private Button btnWinPrintQueueConfig;
        private Button btnWinPrintQueueAdd;
        private Label label37;
        private Label lblSpQueuesAddress;
        private Label lblSpQueuesPort;
        private Button btnWinPrintPortSave;
        private TabPage tabDatabase;
        private Button btnDbPrintFiles;
        private DataGridView dataGridView1;
        private TabPage tabAbout;
        private Label lblAboutCopy;
        private Label lblVersion;
        private Label label4;
        private TabPage tabPJL;
        private CheckBox chkUsbParsePjl;
        private Button btnPrintersDeviceID;
        private Button btnGetAndSendLocal;
        private Label label8;
        private SplitContainer splitContainerVert;
        private ListView lvPrinterData;
        private ColumnHeader columnName;
        private ColumnHeader columnValue;
        private Button btnPjlVars;
        private Button btnPjlWriteRead;
        private Label label10;
        private Button btnPjlClose;
        private Button btnPjlRead;
        private Button btnPjlWrite;
        private Button btnPjlConnect;
        private TextBox txtPjlRequest;
        private Button btnPjlTest;
        private Button btnPrinterView;
        private CheckBox chkUsbContinous;
        private ComboBox cbUsbPorts;
        private Button btnClearW;
        private Button btnUsbDiscovery;
        private TabPage tabSNMP;
        internal Label label22;
        internal Label label21;
        internal TextBox txtSnmpSetCommunity;
        internal TextBox txtSnmpGetCommunity;
        private TabControl tabsSNMP;
        private TabPage tabSnmpManager;
        private Button btnSnmpDiscovery;
        private TextBox txtSnmpOids;
        private Button btnSnmpSet;
        private Button btnSnmpWalk;
        private Label label23;
        private TextBox txtSnmpValue;
        private Label label11;
        private TextBox txtSnmpManOID;
        private Label label9;
        private CheckBox chkSnmpManIpV6;
        private TextBox txtSnmpManAddress;
        private Button btnSnmpGetTest;
        private TabPage tabSnmpTrapManager;
        private Button btnSnmpTrapMgrListen;
        private TabPage tabSnmpTrapAgent;
        internal Label label20;
        private TextBox txtSnmpTrapAgentValues;
        internal Button cmdSendTrap;
        internal ComboBox cbTrapOID;
        internal Label label13;
        internal Label label14;
        internal TextBox txtRemHost;
        internal Label label12;
        internal RadioButton rbV3;
        internal GroupBox gbAuthPriv;
        private ComboBox cboAuthAlg;
        private ComboBox cboEncAlg;
        internal Label label16;
        internal Label label15;
        internal TextBox txtTrapEPassword;
        internal TextBox txtTrapAPassword;
        internal Label label17;
        internal Label label18;
        internal Label label19;
        internal TextBox txtTrapUser;
        internal RadioButton rbV2c;
        internal RadioButton rbV1;
        private TextBox txtInterval;
        private Label label2;
        private Label label3;
        private Label label1;
        private Button btnSpAssign;
        private ComboBox cbSpAuthDevAddress;
        private Button button2;
        private Button btnGetPrintDevices;
        private Button btnSpDirUserInfo;
        private TextBox txtSpKeepFiles;
        private Label lblSpKeepFiles;
        private Label lblSpKeepHours;
        private ComboBox cbDbField;
        private TextBox txtDbValue;
        private Label label5;
        private TextBox txtDbUsername;
        private Button btnDbSave;
        private Label lblSpQueuesModel;
        private ComboBox cbPqDeviceModel;
        private ListBox lbSpPrintDevices;
        private CheckBox chbSpSendAuthEvents;
        private Button btnSpServiceStatus;
        private CheckBox chbWatchLog;
        private Label lblAdminUsernames;
        private TextBox txtAdmins;
        private Button btnSpPendingJobs;
        private Label label52;
        private Button btnCreateSpQueue;
        private Label label53;
        private Label label54;
        private CheckBox chkSpQueuesAdvanced;
        private Label lblAssignedPrinters;
        private TabPage tabWinJobLogs;
        private Button btnWinJobLogs_List;
        private CheckBox chbWinJobLogs;
        private TabPage tabFeatures;
        private CheckBox chbFeaturesStatus;
        private CheckBox chbFeaturesWinLogs;
        private Button btnFeaturesSave;
        private CheckBox chbFeaturesUsb;
        private GroupBox groupBox4;
        private Label label34;
        private TextBox txtFeaturesPP;
        private GroupBox groupBox5;
        private CheckBox chkFeaturesDevLogs;
        private Label label35;
        private TextBox txtFeaturesJL;
        private TabPage tabUsers;
        private Button btnDbDirUserInfo;
        private DataGridView dgvUsers;
        private Label lblUsername;
        private Button btnSpSaveUserCardID;
        private TextBox txtSpUsername;
        private TextBox txtSpCardID;
        private Label lblCardID;
        private Label lblSpCardID;
        private Label label36;
        private TextBox txtUsersSearch;
        private Button btnUsersDirectory;
        private CheckBox chkUserInactive;
        private Label label51;
        private TextBox txtFilesSearch;
        private CheckBox chkUsersImport;
        private GroupBox groupBox7;
        private GroupBox groupBox6;
        private CheckBox chkUsersDisabled;
        private Label label55;
        private Button btnRegister;
        private TabPage tabWeb;
        private Button btnWebShowStatus;
        private Button btnWebOpenApp;
        private Button btnWebConfigIIS;
        private Label label56;
        private TextBox txtSpDelayMs;
        private Label labelPSV;

        private PJLcomm pjlComm;
        private Thread t1;
        private int countUsers;
        private string searchUsers;
        private string titleDirectoryUsers;
        private Thread threadDirectoryUsers;
        private bool bUsersImport;
        private bool bUsersDisabled;
        private bool bCancelReadDirectory;
        private bool bParsePjl;
        /// <summary>
        /// Holds the thread started by btnSendData_Click. AbortUsbThread is called before this
        /// field is replaced by a new thread.
        /// </summary>
        private Thread tUSB;
        private string usbport;
        private bool viewing;
        private bool parsePjl = true;

        /// <summary>
        /// Only builds the controls. Configuration values are filled in later by
        /// Agent4SetupForm_Load.
        /// </summary>
        public Agent4SetupForm()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Validates the numeric fields, copies the edited options into PSVAgentConfig.Local and
        /// restarts the service. A validation failure returns before any field is written, so an
        /// invalid entry leaves the stored configuration unchanged.
        /// </summary>
        private void btnSaveConfig_Click(object sender, EventArgs e)
        {
            TryCatch(() =>
            {
                int interval;
                // A non-numeric entry or one below 1 is rejected. For example "abc" and "0" fail,
                // while "5" is stored as 5. The check guarantees the uint cast below never sees a
                // negative value.
                if (!int.TryParse(txtInterval.Text, out interval) || interval < 1)
                {
                    w("Error: Interval must be a number greater than 0");
                    return;
                }
                PSVAgentConfig.Local.Interval = (uint)interval;

                // The keep-files value is read and stored only when the "PP" feature is supported.
                // Here 0 passes the check, and only negative or non-numeric text is rejected.
                if (Features.IsFeatureSupported("PP"))
                {
                    int keepFilesInterval;
                    if (!int.TryParse(txtSpKeepFiles.Text, out keepFilesInterval) || keepFilesInterval < 0)
                    {
                        w("Error: Keep Files Interval must be a number greater than 0");
                        return;
                    }
                    PSVAgentConfig.Local.SpKeepFiles = (uint)keepFilesInterval;
                }

                // The URL is saved in its normalized form, the same form TestURL builds its
                // request from.
                SaveServerURL();

                PSVAgentConfig.Local.SpAuth2Server = chbSpSendAuthEvents.Checked;
                PSVAgentConfig.Local.SP_Admins = txtAdmins.Text;

                // Runs last, after every changed field has been assigned to PSVAgentConfig.Local.
                RestartWindowsService();
            });
        }
        
        private void SaveServerURL()
        {
            PSVAgentConfig.Local.ServerUrl = txtURL.Text.Trim().TrimEnd('/');
        }

        /// <summary>
        /// Order matters here. The debug flag is read first because HideUnusedFeatures consults it,
        /// and config values are shown before controls are hidden. With "PP" the database is also
        /// created or updated each time the form loads.
        /// </summary>
        private void Agent4SetupForm_Load(object sender, EventArgs e)
        {
            TryCatch(() =>
            {
                debug = PSVAgentConfig.Local.DEBUG;
                ShowConfigValues();
                // ShowConfigValues, which runs just above this, may already have restarted the
                // service when it forced the Win32 status option on.
                HideUnusedFeatures();
                ShowServiceStatus();
                // The "PP" branch replaces the window title and both labels and ensures the agent
                // database exists. Without "PP" only the title label changes.
                if (Features.IsFeatureSupported("PP"))
                {
                    TitleLabel.Text = "Print Agent Setup";
                    this.labelPSV.Text = "Au-thentic-ation";
                    this.Text = "VELROTRO AuPrint Agent Setup";
                    PSVCore.PSVAgent.AgentDB.CreateOrUpdateDb();
                    
                }
                else
                {
                    TitleLabel.Text = "USB Agent Setup";
                }
            });
        }
        
        /// <summary>
        /// Applies the visibility rules. Debug-only items go first, then each feature code removes
        /// or keeps its own tabs and controls. Removing a tab that is already gone repeats
        /// harmlessly, because both branches can touch the same controls.
        /// </summary>
        private void HideUnusedFeatures()
        {
            if (!debug)
            {
                tabPages.TabPages.Remove(tabWinJobLogs);
                HideDebugFeatures();
                HideInterfaceTcpSend();
            }

            // Without "SD", the Options tab is removed entirely when neither "PP" nor "STS" is
            // supported. If either is present, the tab stays but the send button is hidden, and
            // the server URL controls stay visible only with "PP".
            if (!Features.IsFeatureSupported("SD"))
            {
                if (!Features.IsFeatureSupported("PP") && !Features.IsFeatureSupported("STS"))
                {
                    tabPages.TabPages.Remove(tabOptions);
                }
                else
                {
                    btnSendData.Visible = false;

                    if (!Features.IsFeatureSupported("PP"))
                    {
                        lblOptionsPsvUrl.Visible = false;
                        txtURL.Visible = false;
                        btnTestUrl.Visible = false;
                    }
                }
            }

            // With "JL" the job-log settings are loaded into their tab. Without it, the tab and
            // the interface option for sending job logs are removed.
            if (Features.IsFeatureSupported("JL"))
            {
                ShowJobLogsConfig();
            }
            else
            {
                tabPages.TabPages.Remove(tabJobLogs);
                chbInterfaceSendJobLogs.Visible = false;
            }

            // With "PP" the secure-print tab is initialized. Otherwise every print-related tab is
            // removed and the print-only option controls on the Options tab are hidden.
            if (Features.IsFeatureSupported("PP"))
            {
                InitSecurePrintTab();
            }
            else
            {
                tabPages.TabPages.Remove(tabFeatures);
                tabPages.TabPages.Remove(tabSecurePrint);
                tabPages.TabPages.Remove(tabPrintQueues);
                tabPages.TabPages.Remove(tabUsers);
                tabPages.TabPages.Remove(tabWeb);
                tabPages.TabPages.Remove(tabDatabase);
                this.btnSpDirUserInfo.Visible = this.btnGetPrintDevices.Visible = false;
                this.chbSpSendAuthEvents.Visible = false;
                this.txtAdmins.Visible = false;
                lblSpKeepFiles.Visible = txtSpKeepFiles.Visible = lblSpKeepHours.Visible = chbSpSendAuthEvents.Visible = false;
                lblAdminUsernames.Visible = txtAdmins.Visible = false;
            }

            // Removed in every configuration, whatever the feature codes and debug flag.
            tabPages.TabPages.Remove(tabMFP_SP);

            // The Interface and Status tabs serve only the "JL" and "STS" features, so both go
            // when neither is supported.
            if (!Features.IsFeatureSupported("JL") && !Features.IsFeatureSupported("STS"))
            {
                tabPages.TabPages.Remove(tabInterface);
                tabPages.TabPages.Remove(tabStatus);
            }
        }

        /// <summary>
        /// The chained assignment sets every listed control's Visible to false in one statement.
        /// The HTTP listen test button is hidden along with the TCP send controls.
        /// </summary>
        private void HideInterfaceTcpSend()
        {
            lblInterfaceTcpSendAddress.Visible = lblInterfaceTcpSendPort.Visible = txtInterfaceSendTcpAddress.Visible = txtInterfaceSendTcpPort.Visible =
               btnInterfaceSendTcpTest.Visible = this.btnInterfaceListenHttpTest.Visible = false;
        }

        /// <summary>
        /// Copies stored configuration into the controls. It also writes the configuration in one
        /// case: when "STS" is supported and StatusWin32 is off, it switches StatusWin32 on and
        /// restarts the service, so simply opening the form can restart it.
        /// </summary>
        private void ShowConfigValues()
        {
            txtInterval.Text = PSVAgentConfig.Local.Interval.ToString();
            txtURL.Text = PSVAgentConfig.Local.ServerUrl;
            // "PP" maps to a product display name and "SD" to "USB". Any other code, including a
            // combined one, is shown exactly as stored.
            string feature = (PSVAgentConfig.Local.Features == "PP") ? "AuPrint" : (PSVAgentConfig.Local.Features == "SD" ? "USB" : PSVAgentConfig.Local.Features);
            lblVersion.Text = PSVAgentConfig.Local.DisplayVersion + "  " + feature;
            lblJobLogsServerId.Text = PSVAgentConfig.Local.ServerID;
            chbInterfaceSendJobLogs.Checked = PSVAgentConfig.Local.InterfaceSendJobLogs;
            chbInterfaceUsbStatus.Checked = PSVAgentConfig.Local.InterfaceSendUsbStatus;
            txtInterfaceSendHttpURL.Text = PSVAgentConfig.Local.InterfaceHttpPostUrl;
            txtInterfaceSendTcpAddress.Text = PSVAgentConfig.Local.InterfaceTcpAddress;
            int port = PSVAgentConfig.Local.InterfaceTcpPort;
            // A port of 0 or less is shown as an empty box rather than "0".
            txtInterfaceSendTcpPort.Text = port > 0 ? port.ToString() : "";
            txtInterfaceHttpListenUrl.Text = PSVAgentConfig.Local.InterfaceHttpListenUrl;
            chbInterfaceHttpListen.Checked = PSVAgentConfig.Local.InterfaceEnableListenHttp;
            if ((Features.IsFeatureSupported("STS")) && (!PSVAgentConfig.Local.StatusWin32))
            {
                PSVAgentConfig.Local.StatusWin32 = true;
                RestartWindowsService();
            }
            chkStatusWin32.Checked = PSVAgentConfig.Local.StatusWin32;
            txtStatusLogFile.Text = PSVAgentConfig.Local.StatusLogFile;
            // The year is taken from the local clock each time the form loads.
            lblAboutCopy.Text = "Copyright " + DateTime.Now.Year + " Velrotro Data Americas, Inc";
            // The secure-print lists and the auth-event option are filled only with "PP". In other
            // configurations those controls keep their designer defaults.
            if (Features.IsFeatureSupported("PP"))
            {
                UpdateFromSpConfigXml();
                chbSpSendAuthEvents.Checked = PSVAgentConfig.Local.SpAuth2Server;
            }
            chbWinJobLogs.Checked = PSVAgentConfig.Local.EnableWindowsLogs;
        }

        /// <summary>
        /// Refreshes the print-device list, the auth-device list and the device-model list, in that
        /// order.
        /// </summary>
        private void UpdateFromSpConfigXml()
        {
            UpdateCbSpPrintDevices();
            UpdateCbSpAuthDevices();
            UpdateCbPqDeviceModels();
        }

        /// <summary>
        /// Fills the auth-device type list with four device types and preselects the first one. An
        /// empty admin list is defaulted to the current Windows user name and written back to the
        /// configuration before being shown.
        /// </summary>
        private void InitSecurePrintTab()
        {
            cbSpAuthDeviceType.Items.Add(AuthDevice.Name(AuthDevice.DeviceType.Naprox));
            cbSpAuthDeviceType.Items.Add(AuthDevice.Name(AuthDevice.DeviceType.SSP));
            cbSpAuthDeviceType.Items.Add(AuthDevice.Name(AuthDevice.DeviceType.Numonix));
            cbSpAuthDeviceType.Items.Add(AuthDevice.Name(AuthDevice.DeviceType.G85_SA));
            cbSpAuthDeviceType.Text = AuthDevice.Name(AuthDevice.DeviceType.Naprox);
            
            if (string.IsNullOrEmpty(PSVAgentConfig.Local.SP_Admins)) 
            {
                PSVAgentConfig.Local.SP_Admins = System.Environment.UserName;
            }
            txtAdmins.Text = PSVAgentConfig.Local.SP_Admins;
            // The advanced-mode layout and the driver list are set up before the subnet and the
            // assigned printers are shown.
            SetSpQueuesAdvanced();
            GetSpQueuesPrintDrivers();
            // The subnet search box is prefilled with the local subnet, so a search can start
            // without typing.
            txtSpSubnet.Text = Util.LocalSubnet();

            ShowAssignedPrinters();

            // Prefills the user name used when saving a card ID with the logged-in Windows
            // account.
            txtSpUsername.Text = System.Environment.UserName;
        }

        /// <summary>
        /// Called only when debug is false. Besides hiding controls, it removes the SNMP and PJL
        /// tabs and collapses the second panel of the vertical splitter.
        /// </summary>
        private void HideDebugFeatures()
        {
            chkUsbContinous.Visible = false;
            // Unchecked as well as hidden, so its state cannot stay on while the user has no way
            // to change it.
            chkUsbContinous.Checked = false;
            btnPjlTest.Visible = false;
            txtPjlRequest.Visible = false;
            btnClearW.Visible = false;
            splitContainerVert.Panel2Collapsed = true;
            tabPages.TabPages.Remove(tabSNMP);
            tabPages.TabPages.Remove(tabPJL);
            btnJobLogsStart.Visible = btnJobLogsStop.Visible = btnJobLogsPrinters.Visible = false;
            btnPrintServiceStart.Visible = btnPrintServiceStop.Visible = btnTestPrint.Visible = false;
            lblJobLogsInterval.Visible = txtJobLogsInterval.Visible = false;
            chbSpSendAuthEvents.Visible = false;
        }

        private void btnServiceRefreshStatus_Click(object sender, EventArgs e)
        {
            ShowServiceStatus();
        }

        /// <summary>
        /// The status is re-read right after the start call, so the label shows the service state
        /// that resulted.
        /// </summary>
        private void btnServiceStart_Click(object sender, EventArgs e)
        {
            StartWindowsService();
            ShowServiceStatus();
        }

        /// <summary>
        /// As with start, the status label is refreshed immediately after the stop request.
        /// </summary>
        private void btnServiceStop_Click(object sender, EventArgs e)
        {            
            StopWindowsService();
            ShowServiceStatus();
        }

        /// <summary>
        /// The test runs on a background thread so the window stays responsive during the HTTP
        /// request. A background thread does not keep the process alive if the form is closed
        /// mid-test.
        /// </summary>
        private void btnTestURL_Click(object sender, EventArgs e)
        {
            TryCatch(() =>
            {
                var t = new Thread(TestURL) { IsBackground = true };
                t.Start();
            });
        }

        private void TestURL()
        {
            TryCatch(() =>
            {
                string serverUrl = txtURL.Text.Trim().TrimEnd('/');
                // An empty or whitespace-only entry stops here, before any request is made.
                if (string.IsNullOrEmpty(serverUrl))
                {
                    w("Please enter valid URL of the PrintSuperVision server");
                    return;
                }
                w("Tesing connection to: " + serverUrl + " ...");

                string url = serverUrl + "/AgentData.aspx?mode=test";
                string resp = HTTPUtil.PostData(url, "text/custom", "", null, null);
                w("Response: " + resp);

                if (resp == "OK")
                {
                    SaveServerURL();
                    RestartWindowsService();
                }
            });
        }

        /// <summary>
        /// Starts the send on a new background thread stored in tUSB, after AbortUsbThread has been
        /// called on the previous one.
        /// </summary>
        private void btnSendData_Click(object sender, EventArgs e)
        {
            TryCatch(() =>
            {
                AbortUsbThread();
                tUSB = new Thread(SendDataThread);
                tUSB.IsBackground = true;
                tUSB.Start();
            });
        }

        /// <summary>
        /// Disables the send button while the message is sent. The finally block re-enables it even
        /// when SendIpcMessage throws, so the button cannot stay disabled after a failure.
        /// </summary>
        private void SendDataThread()
        {
            TryCatch(() =>
            {
                // The button is captured once, so the same control is disabled and later
                // re-enabled.
                var c = btnSendData;
                try
                {
                    ChangeControlEnabled(c, false);
                    SendIpcMessage("Get & Send Data", btnSendData);
                }
                finally
                {
                    ChangeControlEnabled(c, true);
                }
            });
        }

        /// <summary>
        /// Built from the install location on each call. For example "C:\Agent" gives
        /// "C:\Agent\AgentLog.txt".
        /// </summary>
        private string LogFileName
        {
            get { return PSVAgentConfig.Local.InstallLocation + "\\AgentLog.txt"; }
        }

        /// <summary>
        /// Writes a header with the log path, then the whole file content. If the file does not
        /// exist, only the header is shown.
        /// </summary>
        private void btnShowServiceLog_Click(object sender, EventArgs e)
        {
            TryCatch(() =>
            {
                w("=== " + LogFileName + " ===");
                if (!File.Exists(LogFileName))
                    return;

                // FileShare.ReadWrite lets the log be opened while another writer still holds it
                // open for writing. The read snapshot ends at whatever content exists at that
                // moment.
                using (var rdr = new StreamReader(
                            new FileStream(LogFileName,
                                FileMode.Open,
                                FileAccess.Read,
                                FileShare.ReadWrite)))
                {
                    w(rdr.ReadToEnd());
                }
            });
        }
    }
}
