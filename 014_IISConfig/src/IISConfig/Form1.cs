/*
 * Provides a window that checks the local IIS state, can launch an IIS configuration run, and can
 * create a virtual directory for a chosen web site on localhost. The constructor fills the
 * authentication choices and the site list first, so command-line arguments can then preselect
 * items in them, prefill the directories, and collect anonymous-access paths and folder names.
 * "Configure IIS" hands off to ConfigIIS.ConfigureIIS and resumes in IISConfigProcess_Exited,
 * while "Configure Web Site" packs the form values into ConfigWebSiteParameters and runs
 * ConfigureIISWebSite on a worker thread. StartLongOperation and StopLongOperation bracket both
 * runs, and ShowMessage, StopLongOperation and UpdateIISStatusUI re-invoke themselves on the UI
 * thread when called from elsewhere.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Windows.Forms;
using DirectoryServices;
using System.Text;
using System.IO;
using System.Diagnostics;

namespace IISConfig
{
    public partial class Form1 : Form
    {
        /// <summary>
        /// Combo box item that pairs a display string with the authentication type passed on to
        /// IISUtil.SaveWebVirDir.
        /// </summary>
        private class AuthenticationEntry
        {
            public string _description;
            public WebAuthenticationType AuthType;

            /// <summary>
            /// The combo box shows this text because LoadAuthenticationOptions sets DisplayMember
            /// to this property's name, so renaming it would change what is displayed.
            /// </summary>
            public string Description
            {
                get { return _description; }
                set { _description = value; }
            }

        }

        /// <summary>
        /// These delegates let ShowMessage, StopLongOperation and UpdateIISStatusUI call themselves
        /// again through Invoke when they are reached from a thread other than the UI thread.
        /// </summary>
        private delegate void ShowMessageDelegate(bool clearFirst, string Msg);
        private delegate void StopLongOperationDelegate();
        private delegate void UpdateIISStatusUIDelegate();

        // If virtual directory and web site dir options are specified on command line
        // controls are disabled in UI but value set in underlying string still available...
        bool _cmdLineVirtualDirProvided = false;
        /// <summary>
        /// While true, the web site directory box and its Browse button stay disabled, both after
        /// construction and after each StopLongOperation.
        /// </summary>
        bool _cmdLineWebSiteDirProvided = false;

        /// <summary>
        /// Maps an option name to the values collected for it; every "/anonymousfile:" value is
        /// appended under the key "WebPathsForAnonymousAccess", and the list is created on first
        /// use.
        /// </summary>
        Dictionary<String, List<String>> _dIISOptions = new Dictionary<String,List<String>>();
        /// <summary>
        /// Folder names from "/folder:" arguments, taken relative to the application base directory
        /// by SetFolderPermissions during web site configuration.
        /// </summary>
        List<String> _lstFolders = new List<String>();

        public Form1()
        {
            InitializeComponent();

            // This must run before ProcessCommandLine, because "/auth:" only selects among entries
            // that already exist.
            LoadAuthenticationOptions();

            // When IIS is not installed the site list stays empty, so a "/iissite:" argument has
            // nothing to match.
            if (IISUtil.IsIISInstalled())
            {
                RefreshWebSites(cbIISWebSite);
            }
            
            UpdateIISStatusUI();

            // Initialize progress bar...
            pbProgress.Visible = false;
            // A very large interval keeps the hidden marquee from animating; StartLongOperation
            // sets 100 and StopLongOperation restores this value.
            pbProgress.MarqueeAnimationSpeed = Int32.MaxValue;

            // Get command line parameters...
            ProcessCommandLine(Environment.GetCommandLineArgs());

            // Command-line arguments have been applied by now, so the directory controls can be
            // locked when "/webdir:" was given.
            txbWebSiteDir.Enabled = ! _cmdLineWebSiteDirProvided;
            btnWebSiteBrowse.Enabled = ! _cmdLineWebSiteDirProvided;
        }

        /// <summary>
        /// Scans arguments from index 1, since GetCommandLineArgs puts the program name at index 0,
        /// and matches each one by a case-sensitive prefix; unknown arguments are ignored and for
        /// repeated options the last one wins.
        /// </summary>
        void ProcessCommandLine(string[] cmdLine)
        {
            // Process command line parameters...
            String strIISSiteParamBase  = "/iissite:";
            String strVirDirParamBase   = "/virtdir:";
            String strWebDirParamBase   = "/webdir:";
            String strAnonymousParamBase = "/anonymousfile:";
            String strFolderParamBase = "/folder:";
            String strAuthType = "/auth:";

            // Only the last "/iissite:" value is kept, and it is matched against the site list
            // after the loop.
            String strSite = null;

            // Enumerate the command line options...
            for (int i = 1; i < cmdLine.Length; i++)
            {
                if (cmdLine[i].StartsWith(strIISSiteParamBase))
                {
                    strSite = cmdLine[i].Substring(strIISSiteParamBase.Length);
                }
                else if (cmdLine[i].StartsWith(strVirDirParamBase))
                {
                    txbVirtualDir.Text = cmdLine[i].Substring(strVirDirParamBase.Length);
                    _cmdLineVirtualDirProvided = true;
                }
                else if (cmdLine[i].StartsWith(strWebDirParamBase))
                {
                    txbWebSiteDir.Text = cmdLine[i].Substring(strWebDirParamBase.Length);
                    _cmdLineWebSiteDirProvided = true;
                }
                else if (cmdLine[i].StartsWith(strAnonymousParamBase))
                {
                    String strAnonymousKey = "WebPathsForAnonymousAccess";
                    String strAnonymousFile = cmdLine[i].Substring(strAnonymousParamBase.Length);

                    // add anonymous to collection for use later...
                    if (!_dIISOptions.ContainsKey(strAnonymousKey))
                    {
                        _dIISOptions[strAnonymousKey] = new List<string>();
                    }

                    _dIISOptions[strAnonymousKey].Add(strAnonymousFile);
                }
                else if (cmdLine[i].StartsWith(strFolderParamBase))
                {
                    String strFolder = cmdLine[i].Substring(strFolderParamBase.Length);
                    _lstFolders.Add(strFolder);
                }
                else if (cmdLine[i].StartsWith(strAuthType))
                {
                    // The value is matched by how the argument ends: "/auth:windows" selects
                    // Windows authentication and "/auth:app" selects Anonymous, while any other
                    // value keeps the current choice, which is index 0 (Windows) at startup.
                    if (cmdLine[i].EndsWith("windows"))
                    {
                        SelectAuthenticationOption(WebAuthenticationType.WindowsAuthentication);
                    }
                    else if (cmdLine[i].EndsWith("app"))
                    {
                        SelectAuthenticationOption(WebAuthenticationType.Anonymous);
                    }
                }
            } // end for


            if (strSite != null)
            {
                bool bDone = false;

                // Site descriptions are compared case-insensitively and the first match is
                // selected; with no match the selection from RefreshWebSites, the first site,
                // stays.
                for (int i = 0; !bDone && (i < cbIISWebSite.Items.Count); i++)
                {
                    // if strings are equal then select item and break out of loop...
                    if (String.Compare(strSite, ((IISWebSite)cbIISWebSite.Items[i]).Description, true) == 0)
                    {
                        bDone = true;
                        cbIISWebSite.SelectedIndex = i;
                    }
                } // end for
            }
        }


        /// <summary>
        /// Reloads the combo box with the localhost sites and selects the first one; on an
        /// exception the message is shown in a box and the list keeps whatever was added before the
        /// failure.
        /// </summary>
        private void RefreshWebSites(ComboBox list)
        {
            try
            {
                //refresh the list of current web sites...
                list.Items.Clear();
                list.DisplayMember = "Description";

                foreach (IISWebSite site in IISUtil.GetWebSites("localhost"))
                {
                    list.Items.Add(site);
                }

                if (list.Items.Count > 0)
                {
                    list.SelectedIndex = 0;
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
        }

        /// <summary>
        /// Entry order matters: index 0 is Windows Integrated Authentication and becomes the
        /// default selection.
        /// </summary>
        private void LoadAuthenticationOptions()
        {
            cbAuthentication.Items.Clear();

            cbAuthentication.DisplayMember = "Description";

            AuthenticationEntry windowsOption = new AuthenticationEntry { 
                    Description = "Windows Integrated Authentication", AuthType = WebAuthenticationType.WindowsAuthentication 
            };
            cbAuthentication.Items.Add(windowsOption);

            AuthenticationEntry anonymousOption = new AuthenticationEntry { 
                Description = "Application Authentication", AuthType = WebAuthenticationType.Anonymous 
            };
            cbAuthentication.Items.Add(anonymousOption);
            cbAuthentication.SelectedIndex = 0;
        }

        /// <summary>
        /// Selects the first entry whose type matches and returns true, or returns false and leaves
        /// the selection unchanged when no entry matches.
        /// </summary>
        private bool SelectAuthenticationOption(WebAuthenticationType eSelectedType)
        {
            bool bDone = false;

            for (int i = 0; !bDone && (i < cbAuthentication.Items.Count); i++)
            {
                if (((AuthenticationEntry)cbAuthentication.Items[i]).AuthType == eSelectedType)
                {
                    cbAuthentication.SelectedIndex = i;
                    bDone = true;
                }
            }
            return bDone;
        }

        /// <summary>
        /// Sets the status text and the two button states. Installed and configured gives "IIS is
        /// installed - IIS is configured" with only the web site button enabled; installed, not
        /// configured but configurable enables only Configure IIS; installed and not configurable
        /// enables only the web site button; not installed enables Configure IIS only if
        /// CanConfigureIIS.
        /// </summary>
        private void UpdateIISStatusUI()
        {
            // in case we're called from another thread...
            if (btnConfigure.InvokeRequired)
            {
                // Invoke waits until the UI-thread call has finished, and the return keeps the
                // body from running a second time on this thread.
                this.Invoke(new UpdateIISStatusUIDelegate(UpdateIISStatusUI));
                return;
            }

            bool bConfigureIISEnabled = false;
            bool bConfigureWebSiteEnabled = false;
            StringBuilder sb = new StringBuilder();

            if (IISUtil.IsIISInstalled())
            {
                sb.Append("IIS is installed");

                if (IISUtil.IsIISConfigured())
                {
                    sb.Append(" - IIS is configured");
                    bConfigureWebSiteEnabled = true;
                }
                else
                {
                    bConfigureIISEnabled = IISUtil.CanConfigureIIS;

                    if (bConfigureIISEnabled)
                    {
                        sb.Append(" - IIS is not configured");
                        bConfigureWebSiteEnabled = false;
                    }
                    else
                    {
                        bConfigureWebSiteEnabled = true;
                    }
                }
            }
            else
            {
                sb.Append("IIS is not installed");
                bConfigureIISEnabled = IISUtil.CanConfigureIIS;
            }

            btnConfigure.Enabled = bConfigureIISEnabled;
            btnConfigureWebSite.Enabled = bConfigureWebSiteEnabled;
            lblIISStatus.Text = sb.ToString();
        }


        /// <summary>
        /// Runs on the worker thread and performs its steps in order: register ASP.NET, remove any
        /// existing virtual directory so it is recreated from the current inputs, check the virtual
        /// directory's ASP.NET registration, set folder permissions, then start the site if needed.
        /// An exception from any step skips the steps after it and goes to the caller.
        /// </summary>
        private void ConfigureIISWebSite(String serverName, WebSite site, String virDir, String targetDir, WebAuthenticationType authType, String dotNetVersionPrefix)
        {
            IISWebSite website = site as IISWebSite;
            if (site == null)
            {
                throw new InvalidOperationException("Cannot configure PSV site because no IIS web site has been specified." + 
                    "  Please check your IIS configuration and verify that at least one web site exists.");
            }
            // check ASP.NET registration
            ShowMessage(false, "Registering ASP.NET with IIS...");
            IISUtil.RegisterAspNetWithIIS(dotNetVersionPrefix);

            // check if virtual dir exists...
            ShowMessage(false, "Checking for existing web site...");
            if (IISUtil.WebVirDirExists(serverName, website.Id, virDir))
            {
                IISUtil.DeleteWebVirDir(serverName, website.Id, virDir);
            }

            ShowMessage(false, "Creating virtual directory");
            // The last argument is true unless the prefix starts with "2": "4" gives true and
            // "2.0.50727" gives false.
            IISUtil.SaveWebVirDir(serverName, website.Id, virDir, targetDir, authType, ! dotNetVersionPrefix.StartsWith("2"));

            ShowMessage(false, "Checking web site ASP.NET registration...");
            if (!IISUtil.IsAspNetRegisteredWithVirDir(serverName, website.Id, virDir, dotNetVersionPrefix))
            {
                ShowMessage(false, "Registering web site with ASP.NET");
                IISUtil.RegisterAspNetWithVirDir(website.Id, virDir, dotNetVersionPrefix);
            }

            ShowMessage(false, "Setting folder permissions...");
            SetFolderPermissions(_lstFolders);

            ShowMessage(false, "Checking if web site is running...");
            // Any status string other than exactly "Running" causes a start request.
            if (IISUtil.GetWebSiteStatus(serverName, website.Id) != "Running")
            {
                ShowMessage(false, "Starting web site \"" + website.Description + "\"... ");
                IISUtil.StartWebSite(serverName, website.Id);
            }


            ShowMessage(false, "Web site configuration finished");
        }

        /// <summary>
        /// Each folder name is joined to the base directory by plain string concatenation, for
        /// example "App_Data" becomes the base directory followed by "App_Data", and the resulting
        /// path is echoed to the message box before its permissions are set.
        /// </summary>
        void SetFolderPermissions(List<string> lstFolderNames)
        {
            // grant the Everyone group access to each listed folder...
            string strEveryone = OtherUtil.GetName("S-1-1-0");
            string strCurrDirectory;

            foreach (string strFolder in lstFolderNames)
            {
                strCurrDirectory = AppDomain.CurrentDomain.BaseDirectory + strFolder;

                ShowMessage(false, strCurrDirectory);
                OtherUtil.SetPermissions(AppDomain.CurrentDomain.BaseDirectory, strEveryone, strCurrDirectory, true);
            }
        }

        /// <summary>
        /// Returns true only if "IISTool.exe.config" exists in the application base directory; the
        /// file's contents are not read.
        /// </summary>
        private bool IsUsingDotNet45()
        {
            bool bResult = false;

            // Check for existence of application configuration file
            string strConfigFileName = AppDomain.CurrentDomain.BaseDirectory + "IISTool.exe.config";

            if (File.Exists(strConfigFileName))
            {
                bResult = true;
            }

            return bResult;
        }

        /// <summary>
        /// Appends the message plus CRLF by rewriting the whole Text, after clearing it first when
        /// clearFirst is true.
        /// </summary>
        private void ShowMessage(bool clearFirst, String Msg)
        {
            if (txbMessages.InvokeRequired)
            {
                Invoke(new ShowMessageDelegate(ShowMessage), new object[]{clearFirst, Msg});
                return;
            }

            if (clearFirst)
            {
                txbMessages.Clear();
            }

            txbMessages.Text = txbMessages.Text + Msg + "\r\n";
        }   // end ShowMessage
        

        /// <summary>
        /// ConfigureIIS receives IISConfigProcess_Exited as a callback, so the long operation is
        /// left running here and ended in that handler; only an exception thrown while starting
        /// ends it here.
        /// </summary>
        private void btnConfigure_Click(object sender, EventArgs e)
        {
            StartLongOperation();
            ShowMessage(true, "Starting IIS Configuration - this may take several minutes...");

            String dotNetVersionPrefix;
            
            // use configuration file to cue .NET version...
            bool bUse45ConfigFile = IsUsingDotNet45();

            // Use .NET 4 when the configuration file exists, otherwise 2.0...
            dotNetVersionPrefix = bUse45ConfigFile ? "4" : "2.0.50727";

            ShowMessage(false, ".NET prefix = " + dotNetVersionPrefix);

            if (IISUtil.IsWindowsAuthSupported())
            {
                ShowMessage(false, "Windows Authentication supported");
            }
            else
            {
                ShowMessage(false, "Windows Authentication not supported");
            }
            
            try
            {
                // start IIS configuration and pass the handler that should be notified when it exits
                // so that we can resume our operations...
                ConfigIIS.ConfigureIIS(ConfigIIS.PackageType.Unknown, AppDomain.CurrentDomain.BaseDirectory, IISConfigProcess_Exited, bUse45ConfigFile);
            }
            catch (Exception exc)
            {
                StopLongOperation();
                ShowMessage(false, exc.Message);
            }
        }

        /// <summary>
        /// Ends the long operation begun in btnConfigure_Click and reloads the site list if IIS is
        /// now installed.
        /// </summary>
        private void IISConfigProcess_Exited(object sender, EventArgs e)
        {
            StopLongOperation();
                            
            if (IISUtil.IsIISInstalled())
            {
                RefreshWebSites(cbIISWebSite);
                ShowMessage(false, "IIS Configuration finished");
            }
            else
            {
                ShowMessage(false, "Not able to configure IIS");
            }

            // Runs after RefreshWebSites, so the button states reflect the state of IIS after the
            // configuration run.
            UpdateIISStatusUI();
        }

        /// <summary>
        /// Has no InvokeRequired check, so it must be called on the UI thread, as both click
        /// handlers do.
        /// </summary>
        private void StartLongOperation() 
        {
            // Disable editing while configuration in progress...
            btnConfigure.Enabled = false;
            btnConfigureWebSite.Enabled = false;
            btnWebSiteBrowse.Enabled = false;
            txbVirtualDir.Enabled = false;
            txbWebSiteDir.Enabled = false;
            cbAuthentication.Enabled = false;
            
            pbProgress.Visible = true;
            pbProgress.Value = 0;
            pbProgress.MarqueeAnimationSpeed = 100;
        }

        /// <summary>
        /// The virtual directory box and the authentication list are always re-enabled; the two
        /// configure buttons are set by UpdateIISStatusUI at the end.
        /// </summary>
        private void StopLongOperation() 
        {
            // handling case where we're asked to stop when another thread is running...
            if (btnConfigure.InvokeRequired)
            {
                this.Invoke(new StopLongOperationDelegate(StopLongOperation));
                return;
            }

            // Re-enable editing when configuration complete...
            txbVirtualDir.Enabled = true;
            txbWebSiteDir.Enabled = ! _cmdLineWebSiteDirProvided;
            btnWebSiteBrowse.Enabled = !_cmdLineWebSiteDirProvided;
            cbAuthentication.Enabled = true;

            pbProgress.MarqueeAnimationSpeed = Int32.MaxValue;
            pbProgress.Value = 0;
            pbProgress.Visible = false;

            UpdateIISStatusUI();
        }

        private void btnWebSiteBrowse_Click(object sender, EventArgs e)
        {
            FolderBrowserDialog folderDlg = new FolderBrowserDialog();
            // Cancelling the dialog leaves the current directory text unchanged.
            if (folderDlg.ShowDialog() == DialogResult.OK)
            {
                txbWebSiteDir.Text = folderDlg.SelectedPath;
            }
        }

        /// <summary>
        /// Checks that a site is selected and that both directory fields are non-empty, then starts
        /// the worker thread; exceptions raised before the thread starts are caught here.
        /// </summary>
        private void btnConfigureWebSite_Click(object sender, EventArgs e)
        {
            try
            {
                String dotNetVersionPrefix;

                // use configuration file to cue .NET version...
                bool bUse45ConfigFile = IsUsingDotNet45();

                // Use .NET 4 when the configuration file exists, otherwise 2.0...
                dotNetVersionPrefix = bUse45ConfigFile ? "4" : "2.0.50727";

                
                // thread off the configure command so that the main thread can go to work on progress
                // bar updates...
                if (txbVirtualDir.Text.Length > 0 && txbWebSiteDir.Text.Length > 0 && cbIISWebSite.SelectedIndex >= 0)
                {
                    StartLongOperation();

                    ShowMessage(true, "Starting web site configuration");

                    IISWebSite site = (IISWebSite)cbIISWebSite.Items[cbIISWebSite.SelectedIndex];


                    ConfigWebSiteParameters siteParams = new ConfigWebSiteParameters();
                    siteParams.site = site;
                    siteParams.virDir = txbVirtualDir.Text;
                    siteParams.targetDir = txbWebSiteDir.Text;
                    // Relies on an authentication entry being selected, which
                    // LoadAuthenticationOptions ensures by selecting index 0.
                    siteParams.authType = ((AuthenticationEntry)cbAuthentication.Items[cbAuthentication.SelectedIndex]).AuthType;
                    siteParams.dotNetVersionPrefix = dotNetVersionPrefix;

                    Thread configureThread = new Thread(new ParameterizedThreadStart(ConfigureWebSiteThreadStart));

                    // pass in the site, virtual directory, target directory, authentication type and .NET version...
                    configureThread.Start(siteParams);
                }
                else
                {
                    ShowMessage(false, "Web Site, Virtual Directory, and Web Site Directory cannot be blank.");
                }

            }
            catch (Exception exc)
            {
                StopLongOperation();
                ShowMessage(false, exc.Message);
            }
        }

        /// <summary>
        /// StopLongOperation runs after the try/catch, so the form is restored whether
        /// configuration succeeds or throws; the error text is shown first.
        /// </summary>
        private void ConfigureWebSiteThreadStart(object fxParams)
        {
            ConfigWebSiteParameters parameters = (ConfigWebSiteParameters)fxParams;

            try
            {
                ConfigureIISWebSite("localhost", parameters.site, parameters.virDir, parameters.targetDir, parameters.authType, parameters.dotNetVersionPrefix);
            }
            catch (Exception exc)
            {
                ShowMessage(false, exc.Message);
            }
            
            StopLongOperation();
        }

    }
}
