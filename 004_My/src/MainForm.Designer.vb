<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial NotInheritable Class MainForm
    Inherits System.Windows.Forms.Form

    Private _configDirectory As String
    Private _serverName As String
    Private _subnetMask As String
    Private _mode As String
    Private _periodOption As String
    Private _selectionLabel As String
    Private _ativaImpQuebrada As Integer
    Private _numericValueA As Integer
    Private _selectedRowIndex As Integer
    Private _fileListRowIndex As Integer
    Private _checkFlagB As Integer
    Private _timeText As String
    Private _checkFlagC As Integer
    Private _checkFlagD As Integer
    Private _seventhText As String
    Private _poolPort As Integer
    Private _cachedValueOne As String
    Private _proxyPassword As String
    Private _cachedValueTwo As String
    Private _checkFlagE As Integer
    Private _selectedIndexValue As Integer
    Private _targetPath As String
    Private _configuredName As String
    Private _settings As TextHolder
    Private _components As System.ComponentModel.IContainer

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' Creates every control that the code names, one tab page per job, each page laid out as a
    ' plain flow of its controls, and joins each handler to its control and event.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        ' A flow of controls, top to bottom: the plain layout of every page and group.
        Dim flow = Function(items As Control()) As FlowLayoutPanel
                       Dim panel As New FlowLayoutPanel()
                       panel.Dock = DockStyle.Fill
                       panel.AutoScroll = True
                       panel.FlowDirection = FlowDirection.TopDown
                       panel.Controls.AddRange(items)
                       Return panel
                   End Function
        ' A row of controls, left to right, sized to them (radio buttons of one choice).
        Dim row = Function(items As Control()) As FlowLayoutPanel
                      Dim panel As New FlowLayoutPanel()
                      panel.AutoSize = True
                      panel.Controls.AddRange(items)
                      Return panel
                  End Function

        Me._components = New System.ComponentModel.Container()
        Me.MainTabControl = New System.Windows.Forms.TabControl()
        Me._firstTabPage = New System.Windows.Forms.TabPage()
        Me._secondTabPage = New System.Windows.Forms.TabPage()
        Me._thirdTabPage = New System.Windows.Forms.TabPage()
        Me._tabPage06 = New System.Windows.Forms.TabPage()
        Me._tabPage07 = New System.Windows.Forms.TabPage()
        Me._tabPage08 = New System.Windows.Forms.TabPage()
        Me._tabPage09 = New System.Windows.Forms.TabPage()
        Me._subTabControl = New System.Windows.Forms.TabControl()
        Me._tabPage04 = New System.Windows.Forms.TabPage()
        Me._tabPage05 = New System.Windows.Forms.TabPage()
        Me._topPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me._statusStrip = New System.Windows.Forms.StatusStrip()
        Me._statusMessageLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me._statusLabel01 = New System.Windows.Forms.ToolStripStatusLabel()
        Me._statusLabel02 = New System.Windows.Forms.ToolStripStatusLabel()
        Me._statusLabel03 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.RefreshTimer = New System.Windows.Forms.Timer(Me._components)
        Me.tmrUsers = New System.Windows.Forms.Timer(Me._components)
        Me.tmSUsr = New System.Windows.Forms.Timer(Me._components)
        ' Servers
        Me._eighthGroup = New System.Windows.Forms.GroupBox()
        Me._ninthGroup = New System.Windows.Forms.GroupBox()
        Me._label04 = New System.Windows.Forms.Label()
        Me._textBox01 = New System.Windows.Forms.TextBox()
        Me._label05 = New System.Windows.Forms.Label()
        Me._countUpDown = New System.Windows.Forms.NumericUpDown()
        Me._checkBox01 = New System.Windows.Forms.CheckBox()
        Me._codeLabel = New System.Windows.Forms.Label()
        Me._codeTextBox = New System.Windows.Forms.TextBox()
        Me._nameLabel = New System.Windows.Forms.Label()
        Me._nameTextBox = New System.Windows.Forms.TextBox()
        Me._firstOptionRadio = New System.Windows.Forms.RadioButton()
        Me._secondOptionRadio = New System.Windows.Forms.RadioButton()
        Me._firstButton = New System.Windows.Forms.Button()
        Me._secondButton = New System.Windows.Forms.Button()
        Me._checkBox06 = New System.Windows.Forms.CheckBox()
        Me.GridView = New System.Windows.Forms.DataGridView()
        Me._button04 = New System.Windows.Forms.Button()
        ' Device read
        Me._label06 = New System.Windows.Forms.Label()
        Me._textBox11 = New System.Windows.Forms.TextBox()
        Me._label07 = New System.Windows.Forms.Label()
        Me._textBox13 = New System.Windows.Forms.TextBox()
        Me._optionRadio03 = New System.Windows.Forms.RadioButton()
        Me._optionRadio04 = New System.Windows.Forms.RadioButton()
        Me._button03 = New System.Windows.Forms.Button()
        Me._thirdGroup = New System.Windows.Forms.GroupBox()
        Me._textBox02 = New System.Windows.Forms.TextBox()
        Me._textBox03 = New System.Windows.Forms.TextBox()
        Me._textBox04 = New System.Windows.Forms.TextBox()
        Me._textBox05 = New System.Windows.Forms.TextBox()
        Me._textBox06 = New System.Windows.Forms.TextBox()
        Me._textBox07 = New System.Windows.Forms.TextBox()
        Me._textBox08 = New System.Windows.Forms.TextBox()
        Me._textBox09 = New System.Windows.Forms.TextBox()
        Me._textBox10 = New System.Windows.Forms.TextBox()
        Me._label02 = New System.Windows.Forms.Label()
        Me._textBox14 = New System.Windows.Forms.TextBox()
        Me._grid02 = New System.Windows.Forms.DataGridView()
        Me._grid03 = New System.Windows.Forms.DataGridView()
        Me._grid04 = New System.Windows.Forms.DataGridView()
        ' Settings
        Me._label01 = New System.Windows.Forms.Label()
        Me._label03 = New System.Windows.Forms.Label()
        Me.DetailLabel7 = New System.Windows.Forms.Label()
        Me._textBox15 = New System.Windows.Forms.TextBox()
        Me._textBox16 = New System.Windows.Forms.TextBox()
        Me._optionRadio05 = New System.Windows.Forms.RadioButton()
        Me._optionRadio06 = New System.Windows.Forms.RadioButton()
        Me._optionRadio07 = New System.Windows.Forms.RadioButton()
        Me._optionRadio08 = New System.Windows.Forms.RadioButton()
        Me._countUpDown02 = New System.Windows.Forms.NumericUpDown()
        Me._checkBox03 = New System.Windows.Forms.CheckBox()
        Me.chkUSB = New System.Windows.Forms.CheckBox()
        Me.NumericUpDown10 = New System.Windows.Forms.NumericUpDown()
        Me._checkBox02 = New System.Windows.Forms.CheckBox()
        Me._comboBox01 = New System.Windows.Forms.ComboBox()
        Me._countUpDown03 = New System.Windows.Forms.NumericUpDown()
        Me._countUpDown04 = New System.Windows.Forms.NumericUpDown()
        Me._checkBox04 = New System.Windows.Forms.CheckBox()
        Me.CheckBox27 = New System.Windows.Forms.CheckBox()
        Me.TextBox26 = New System.Windows.Forms.TextBox()
        Me.btnTPinstIP = New System.Windows.Forms.Button()
        Me.CheckBox30 = New System.Windows.Forms.CheckBox()
        Me.TextBox34 = New System.Windows.Forms.TextBox()
        Me.TextBox32 = New System.Windows.Forms.TextBox()
        Me.TextBox33 = New System.Windows.Forms.TextBox()
        Me.TextBox31 = New System.Windows.Forms.TextBox()
        Me.Button29 = New System.Windows.Forms.Button()
        Me._button05 = New System.Windows.Forms.Button()
        Me._button06 = New System.Windows.Forms.Button()
        ' Network printer files
        Me.CheckBox13 = New System.Windows.Forms.CheckBox()
        Me.TextBox12 = New System.Windows.Forms.TextBox()
        Me.txIP = New System.Windows.Forms.TextBox()
        Me.NumericUpDown17 = New System.Windows.Forms.NumericUpDown()
        Me.Button15 = New System.Windows.Forms.Button()
        Me.DataGridView20 = New System.Windows.Forms.DataGridView()
        Me.Button14 = New System.Windows.Forms.Button()
        ' Services
        Me.ModeDetailLabel1 = New System.Windows.Forms.Label()
        Me.ModeDetailLabel2 = New System.Windows.Forms.Label()
        Me.ModeDetailLabel3 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label65 = New System.Windows.Forms.Label()
        Me.ModeButton = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.lb_ads_scl = New System.Windows.Forms.Label()
        Me.lb_stop_start_txt = New System.Windows.Forms.Label()
        Me.btn_allow_pathprinter = New System.Windows.Forms.Button()
        Me.lb_lanman_tss = New System.Windows.Forms.Label()
        Me.lb_sop = New System.Windows.Forms.Label()
        Me.btn_scl_tss_start_stop = New System.Windows.Forms.Button()
        Me.CheckBox69 = New System.Windows.Forms.CheckBox()
        Me.txt_IP_set_prn = New System.Windows.Forms.TextBox()
        Me.lblEstado = New System.Windows.Forms.Label()
        Me.btnInstalar = New System.Windows.Forms.Button()
        Me.btnDesinstalar = New System.Windows.Forms.Button()
        ' Users
        Me.dgvUsers = New System.Windows.Forms.DataGridView()
        Me.dgvDActiv = New System.Windows.Forms.DataGridView()
        Me.lNUsers = New System.Windows.Forms.Label()
        Me.lBUsers = New System.Windows.Forms.Label()
        ' Administration
        Me.txLugar = New System.Windows.Forms.TextBox()
        Me.txCentro = New System.Windows.Forms.TextBox()
        Me.txEDO = New System.Windows.Forms.TextBox()
        Me.txStdPerm = New System.Windows.Forms.TextBox()
        Me.txSPass = New System.Windows.Forms.TextBox()
        Me.txSItems = New System.Windows.Forms.TextBox()
        Me.txSysPass = New System.Windows.Forms.TextBox()
        Me._button13 = New System.Windows.Forms.Button()
        Me._button12 = New System.Windows.Forms.Button()
        ' Tools
        Me._button07 = New System.Windows.Forms.Button()
        Me._button08 = New System.Windows.Forms.Button()
        Me._button09 = New System.Windows.Forms.Button()
        Me._button10 = New System.Windows.Forms.Button()
        Me._button11 = New System.Windows.Forms.Button()
        CType(Me.GridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._grid02, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._grid03, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._grid04, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvUsers, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvDActiv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Servers
        '
        Me._label04.Text = "Output folder"
        Me._textBox01.Width = 400
        Me._label05.Text = "Periodic wait time"
        Me._checkBox01.Text = "Check at startup"
        Me._checkBox01.AutoSize = True
        Me._eighthGroup.Height = 190
        Me._eighthGroup.Controls.Add(flow({Me._label04, Me._textBox01, Me._label05, Me._countUpDown, Me._checkBox01}))
        Me._codeLabel.Text = "Subnet mask"
        Me._nameLabel.Text = "Server name"
        Me._firstOptionRadio.Text = "MPS"
        Me._secondOptionRadio.Text = "LPS"
        Me._firstButton.Text = "Save"
        Me._secondButton.Text = "Server list"
        Me._checkBox06.Text = "Refresh"
        Me._button04.Text = "Delete"
        Me.GridView.AllowUserToAddRows = False
        Me.GridView.Size = New System.Drawing.Size(740, 200)
        Me.GridView.Columns.Add("ServerName", "ServerName")
        Me.GridView.Columns.Add("SubnetMask", "SubnetMask")
        Me.GridView.Columns.Add("ServerType", "ServerType")
        Me.GridView.Columns.Add("ServerCustomer", "ServerCustomer")
        Me.GridView.Columns.Add("LocalSPRPath", "LocalSPRPath")
        Me.GridView.Columns.Add("LastRecievedRV", "LastRecievedRV")
        Me.GridView.Columns.Add("Destination", "Destination")
        Me._firstTabPage.Text = "Servers"
        Me._firstTabPage.Controls.Add(flow({Me._eighthGroup, Me._ninthGroup, Me._codeLabel, Me._codeTextBox, Me._nameLabel, Me._nameTextBox, row({Me._firstOptionRadio, Me._secondOptionRadio}), Me._firstButton, Me._secondButton, Me._checkBox06, Me.GridView, Me._button04}))
        '
        'Device read
        '
        Me._label06.Text = "Address"
        Me._label07.Text = "Community"
        Me._optionRadio03.Text = "Mode 1"
        Me._optionRadio04.Text = "Mode 2"
        Me._button03.Text = "Read"
        Me._textBox14.Enabled = False
        Me._textBox14.ReadOnly = True
        Me._thirdGroup.Size = New System.Drawing.Size(240, 400)
        Me._thirdGroup.Controls.Add(flow({Me._textBox02, Me._textBox03, Me._textBox04, Me._textBox05, Me._textBox06, Me._textBox07, Me._textBox08, Me._textBox09, Me._textBox10, Me._label02, Me._textBox14}))
        Me._grid02.AllowUserToAddRows = False
        Me._grid02.ColumnCount = 2
        Me._grid02.Size = New System.Drawing.Size(480, 130)
        Me._grid03.AllowUserToAddRows = False
        Me._grid03.ColumnCount = 5
        Me._grid03.Size = New System.Drawing.Size(480, 130)
        Me._grid04.AllowUserToAddRows = False
        Me._grid04.Size = New System.Drawing.Size(480, 130)
        Me._secondTabPage.Text = "Device"
        Me._secondTabPage.Controls.Add(flow({Me._label06, Me._textBox11, Me._label07, Me._textBox13, row({Me._optionRadio03, Me._optionRadio04}), Me._button03, Me._thirdGroup, Me._grid02, Me._grid03, Me._grid04}))
        '
        'Settings
        '
        Me._label01.AutoSize = True
        Me._label03.AutoSize = True
        Me.DetailLabel7.AutoSize = True
        Me._optionRadio05.Text = "Mode 1"
        Me._optionRadio06.Text = "Mode 2"
        Me._optionRadio07.Text = "Mode 5"
        Me._optionRadio08.Text = "Pool"
        Me._checkBox03.Text = "Broken printers"
        Me.chkUSB.Text = "USB"
        Me.NumericUpDown10.Enabled = False
        Me._checkBox02.Text = "Option 63"
        For index As Integer = 0 To 20
            Me._comboBox01.Items.Add(CStr(index))
        Next
        Me._comboBox01.DropDownStyle = ComboBoxStyle.DropDownList
        Me._countUpDown03.Maximum = 65535
        Me._checkBox04.Text = "Registry disabled"
        Me.CheckBox27.Text = "Proxy"
        Me.TextBox26.Enabled = False
        Me.btnTPinstIP.Text = "Proxy address"
        Me.btnTPinstIP.Enabled = False
        Me.CheckBox30.Text = "Proxy login"
        Me.CheckBox30.Enabled = False
        Me.TextBox34.Enabled = False
        Me.TextBox32.Enabled = False
        Me.TextBox33.Enabled = False
        Me.TextBox33.UseSystemPasswordChar = True
        Me.TextBox31.Enabled = False
        Me.TextBox31.UseSystemPasswordChar = True
        Me.Button29.Text = "Proxy login"
        Me.Button29.Enabled = False
        Me._button05.Text = "Apply"
        Me._button06.Text = "Options"
        Me._thirdTabPage.Text = "Settings"
        Me._thirdTabPage.Controls.Add(flow({Me._label01, Me._label03, Me.DetailLabel7, Me._textBox15, Me._textBox16, row({Me._optionRadio05, Me._optionRadio06, Me._optionRadio07, Me._optionRadio08}), Me._countUpDown02, Me._checkBox03, Me.chkUSB, Me.NumericUpDown10, Me._checkBox02, Me._comboBox01, Me._countUpDown03, Me._countUpDown04, Me._checkBox04, Me.CheckBox27, Me.TextBox26, Me.btnTPinstIP, Me.CheckBox30, Me.TextBox34, Me.TextBox32, Me.TextBox33, Me.TextBox31, Me.Button29, Me._button05, Me._button06}))
        '
        'Network printer files
        '
        Me.CheckBox13.Text = "Network printers"
        Me.CheckBox13.AutoSize = True
        Me.TextBox12.Enabled = False
        Me.txIP.Enabled = False
        Me.NumericUpDown17.Enabled = False
        Me.Button15.Text = "Add"
        Me.Button15.Enabled = False
        Me.DataGridView20.AllowUserToAddRows = False
        Me.DataGridView20.ColumnCount = 2
        Me.DataGridView20.Size = New System.Drawing.Size(480, 200)
        Me.DataGridView20.Enabled = False
        Me.Button14.Text = "Delete"
        Me.Button14.Enabled = False
        Me._tabPage06.Text = "Network printers"
        Me._tabPage06.Controls.Add(flow({Me.CheckBox13, Me.TextBox12, Me.txIP, Me.NumericUpDown17, Me.Button15, Me.DataGridView20, Me.Button14}))
        '
        'Services
        '
        Me.ModeDetailLabel1.AutoSize = True
        Me.ModeDetailLabel2.AutoSize = True
        Me.ModeDetailLabel3.AutoSize = True
        Me.Label21.AutoSize = True
        Me.Label65.AutoSize = True
        Me.ModeButton.Text = "N/A"
        Me.Button3.Text = "Restart"
        Me.Button3.Visible = False
        Me.lb_ads_scl.AutoSize = True
        Me.lb_stop_start_txt.AutoSize = True
        Me.btn_allow_pathprinter.Text = "RpcSs"
        Me.btn_allow_pathprinter.Visible = False
        Me.lb_lanman_tss.AutoSize = True
        Me.lb_sop.AutoSize = True
        Me.btn_scl_tss_start_stop.Text = "LanmanWorkstation"
        Me.btn_scl_tss_start_stop.AutoSize = True
        Me.btn_scl_tss_start_stop.Visible = False
        Me.CheckBox69.Text = "Target folder"
        Me.CheckBox69.AutoSize = True
        Me.lblEstado.AutoSize = True
        Me.btnInstalar.Text = StringDecoder.GetString(1055819585)
        Me.btnInstalar.AutoSize = True
        Me.btnDesinstalar.Text = "Uninstall"
        Me._tabPage04.Text = "4"
        Me._tabPage05.Text = "5"
        Me._subTabControl.TabPages.AddRange(New TabPage() {Me._tabPage04, Me._tabPage05})
        Me._subTabControl.Size = New System.Drawing.Size(200, 60)
        Me._tabPage07.Text = "Services"
        Me._tabPage07.Controls.Add(flow({Me.ModeDetailLabel1, Me.ModeDetailLabel2, Me.ModeDetailLabel3, Me.Label21, Me.Label65, Me.ModeButton, Me.Button3, Me.lb_ads_scl, Me.lb_stop_start_txt, Me.btn_allow_pathprinter, Me.lb_lanman_tss, Me.lb_sop, Me.btn_scl_tss_start_stop, Me.CheckBox69, Me.txt_IP_set_prn, Me.lblEstado, Me.btnInstalar, Me.btnDesinstalar, Me._subTabControl}))
        '
        'Users
        '
        Me.dgvUsers.AllowUserToAddRows = False
        Me.dgvUsers.ColumnCount = 6
        Me.dgvUsers.Size = New System.Drawing.Size(640, 200)
        Me.dgvDActiv.AllowUserToAddRows = False
        Me.dgvDActiv.ColumnCount = 1
        Me.dgvDActiv.Size = New System.Drawing.Size(640, 150)
        Me.lNUsers.AutoSize = True
        Me.lBUsers.AutoSize = True
        Me._tabPage08.Text = "Users"
        Me._tabPage08.Controls.Add(flow({Me.dgvUsers, Me.lNUsers, Me.dgvDActiv, Me.lBUsers}))
        '
        'Administration
        '
        Me.txSPass.UseSystemPasswordChar = True
        Me.txSysPass.UseSystemPasswordChar = True
        Me._button13.Text = "Save"
        Me._button12.Text = "Reload settings"
        Me._button12.AutoSize = True
        Me._tabPage09.Text = "Administration"
        Me._tabPage09.Controls.Add(flow({Me.txLugar, Me.txCentro, Me.txEDO, Me.txStdPerm, Me.txSPass, Me.txSItems, Me.txSysPass, Me._button13, Me._button12}))
        '
        'Tools, tabs and status bar
        '
        Me._button07.Text = "Help"
        Me._button08.Text = "About"
        Me._button09.Text = "Restart"
        Me._button10.Text = "Readme"
        Me._button11.Text = "Credentials"
        Me._topPanel.AutoSize = True
        Me._topPanel.Dock = DockStyle.Top
        Me._topPanel.Controls.AddRange(New Control() {Me._button07, Me._button08, Me._button09, Me._button10, Me._button11})
        Me.MainTabControl.Dock = DockStyle.Fill
        Me.MainTabControl.TabPages.AddRange(New TabPage() {Me._firstTabPage, Me._secondTabPage, Me._thirdTabPage, Me._tabPage06, Me._tabPage07, Me._tabPage08, Me._tabPage09})
        Me._statusStrip.Items.AddRange(New ToolStripItem() {Me._statusMessageLabel, Me._statusLabel01, Me._statusLabel02, Me._statusLabel03})
        Me.RefreshTimer.Interval = 60000
        Me.tmrUsers.Interval = 60000
        '
        'MainForm
        '
        Me.ClientSize = New System.Drawing.Size(800, 600)
        Me.Controls.Add(Me.MainTabControl)
        Me.Controls.Add(Me._topPanel)
        Me.Controls.Add(Me._statusStrip)
        Me.Name = "MainForm"
        Me.Text = "Scheduled Transfers"
        '
        'Handlers
        '
        AddHandler Me._codeTextBox.Leave, AddressOf Me.ValidateIpAddress
        AddHandler Me._nameTextBox.Leave, AddressOf Me.TrimHostText
        AddHandler Me.txt_IP_set_prn.Leave, AddressOf Me.OnIpAddressLeave
        AddHandler Me.TextBox12.Leave, AddressOf Me.FormatTimeText
        AddHandler Me.txIP.Leave, AddressOf Me.ValidateIpAddress2
        AddHandler Me.TextBox34.Leave, AddressOf Me.CaptureFirstValue
        AddHandler Me.TextBox32.Leave, AddressOf Me.CaptureSecondValue
        AddHandler Me._checkBox06.CheckedChanged, AddressOf Me.RefreshOnToggle
        AddHandler Me.CheckBox30.CheckedChanged, AddressOf Me.ToggleAdvancedOptions
        AddHandler Me.CheckBox13.CheckedChanged, AddressOf Me.ToggleServerControls
        AddHandler Me.chkUSB.CheckedChanged, AddressOf Me.ToggleExtraOption
        AddHandler Me.CheckBox27.CheckedChanged, AddressOf Me.ToggleFeatureGroup
        AddHandler Me.CheckBox69.CheckedChanged, AddressOf Me.SelectTargetFolder
        AddHandler Me.ModeButton.Click, AddressOf Me.OnToggleInstallClick
        AddHandler Me.Button3.Click, AddressOf Me.OnUninstallClick
        AddHandler Me.GridView.CellClick, AddressOf Me.OnGridCellClick
        AddHandler Me._button04.Click, AddressOf Me.OnDeleteFileClick
        AddHandler Me.DataGridView20.CellClick, AddressOf Me.RememberSelectedRow
        AddHandler Me.Button14.Click, AddressOf Me.DeleteSelectedFile
        AddHandler Me.Button15.Click, AddressOf Me.WriteConfigFile
        AddHandler Me.btnInstalar.Click, AddressOf Me.RunInstallerSequence
        AddHandler Me.btnDesinstalar.Click, AddressOf Me.RunUninstallSequence
        AddHandler Me._firstTabPage.Enter, AddressOf Me.StartRefreshTimer
        AddHandler Me._firstTabPage.Leave, AddressOf Me.StopRefreshTimer
        AddHandler Me._tabPage08.Enter, AddressOf Me.StartGridAutoRefresh
        AddHandler Me._tabPage08.Leave, AddressOf Me.StopGridAutoRefresh
        AddHandler Me._tabPage09.Enter, AddressOf Me.StartPollingTimer
        AddHandler Me._tabPage09.Leave, AddressOf Me.StopPollingTimer
        AddHandler Me.tmrUsers.Tick, AddressOf Me.RefreshGridNow
        ' The server list reloads on each tick, as StartRefreshTimer loads it once at the start.
        AddHandler Me.RefreshTimer.Tick, Sub(sender As Object, e As EventArgs)
                                             RefreshGridState()
                                             LoadEntries()
                                         End Sub
        AddHandler Me._button11.MouseClick, AddressOf Me.ShowOptions
        AddHandler Me._firstButton.Click, AddressOf Me.SaveClick
        AddHandler Me._secondButton.Click, AddressOf Me.ShowInfoDialog
        AddHandler Me._button03.Click, AddressOf Me.ReadInventory
        AddHandler Me._button05.Click, AddressOf Me.ApplySettings
        AddHandler Me._button06.Click, AddressOf Me.OpenOptionsDialog
        AddHandler Me._button07.Click, AddressOf Me.OpenHelpForm
        AddHandler Me._button08.Click, AddressOf Me.OpenAboutForm
        AddHandler Me._button09.Click, AddressOf Me.RestartApplication
        AddHandler Me._button10.Click, AddressOf Me.ShowReadme
        AddHandler Me._button12.Click, AddressOf Me.OnSaveClick
        AddHandler Me._button13.Click, AddressOf Me.SaveEncryptedSettings
        CType(Me.GridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._grid02, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._grid03, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._grid04, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvUsers, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvDActiv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents _mainTabs As System.Windows.Forms.TabControl
    Friend WithEvents _firstTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _secondTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _statusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents _thirdTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _topPanel As System.Windows.Forms.Panel
    Friend WithEvents _bottomPanel As System.Windows.Forms.Panel
    Friend WithEvents _nameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _nameLabel As System.Windows.Forms.Label
    Friend WithEvents _codeTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _codeLabel As System.Windows.Forms.Label
    Friend WithEvents _firstGrid As System.Windows.Forms.DataGridView
    Friend WithEvents _firstButton As System.Windows.Forms.Button
    Friend WithEvents _firstOptionRadio As System.Windows.Forms.RadioButton
    Friend WithEvents _secondOptionRadio As System.Windows.Forms.RadioButton
    Friend WithEvents _statusMessageLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents _firstGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _secondButton As System.Windows.Forms.Button
    Friend WithEvents _label01 As System.Windows.Forms.Label
    Friend WithEvents _label02 As System.Windows.Forms.Label
    Friend WithEvents _label03 As System.Windows.Forms.Label
    Friend WithEvents _label04 As System.Windows.Forms.Label
    Friend WithEvents _label05 As System.Windows.Forms.Label
    Friend WithEvents _label06 As System.Windows.Forms.Label
    Friend WithEvents _label07 As System.Windows.Forms.Label
    Friend WithEvents _label08 As System.Windows.Forms.Label
    Friend WithEvents _statusLabel01 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents _statusLabel02 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents _statusLabel03 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents RefreshTimer As System.Windows.Forms.Timer
    Friend WithEvents _secondGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _countUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _label09 As System.Windows.Forms.Label
    Friend WithEvents _textBox01 As System.Windows.Forms.TextBox
    Friend WithEvents _label10 As System.Windows.Forms.Label
    Friend WithEvents _button03 As System.Windows.Forms.Button
    Friend WithEvents _grid02 As System.Windows.Forms.DataGridView
    Friend WithEvents _thirdGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _textBox02 As System.Windows.Forms.TextBox
    Friend WithEvents _label11 As System.Windows.Forms.Label
    Friend WithEvents _textBox03 As System.Windows.Forms.TextBox
    Friend WithEvents _label12 As System.Windows.Forms.Label
    Friend WithEvents _textBox04 As System.Windows.Forms.TextBox
    Friend WithEvents _label13 As System.Windows.Forms.Label
    Friend WithEvents _textBox05 As System.Windows.Forms.TextBox
    Friend WithEvents _label14 As System.Windows.Forms.Label
    Friend WithEvents _textBox06 As System.Windows.Forms.TextBox
    Friend WithEvents _label15 As System.Windows.Forms.Label
    Friend WithEvents _textBox07 As System.Windows.Forms.TextBox
    Friend WithEvents _label16 As System.Windows.Forms.Label
    Friend WithEvents _textBox08 As System.Windows.Forms.TextBox
    Friend WithEvents _label17 As System.Windows.Forms.Label
    Friend WithEvents _textBox09 As System.Windows.Forms.TextBox
    Friend WithEvents _label18 As System.Windows.Forms.Label
    Friend WithEvents _textBox10 As System.Windows.Forms.TextBox
    Friend WithEvents _label19 As System.Windows.Forms.Label
    Friend WithEvents _optionPanel As System.Windows.Forms.Panel
    Friend WithEvents _button04 As System.Windows.Forms.Button
    Friend WithEvents _optionRadio03 As System.Windows.Forms.RadioButton
    Friend WithEvents _optionRadio04 As System.Windows.Forms.RadioButton
    Friend WithEvents _textBox11 As System.Windows.Forms.TextBox
    Friend WithEvents _label20 As System.Windows.Forms.Label
    Friend WithEvents TextBox12 As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents _fourthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _button05 As System.Windows.Forms.Button
    Friend WithEvents _optionRadio05 As System.Windows.Forms.RadioButton
    Friend WithEvents _optionRadio06 As System.Windows.Forms.RadioButton
    Friend WithEvents _textBox13 As System.Windows.Forms.TextBox
    Friend WithEvents _label22 As System.Windows.Forms.Label
    Friend WithEvents _fifthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _label23 As System.Windows.Forms.Label
    Friend WithEvents _label24 As System.Windows.Forms.Label
    Friend WithEvents _label25 As System.Windows.Forms.Label
    Friend WithEvents _button06 As System.Windows.Forms.Button
    Friend WithEvents _label26 As System.Windows.Forms.Label
    Friend WithEvents _label27 As System.Windows.Forms.Label
    Friend WithEvents _label28 As System.Windows.Forms.Label
    Friend WithEvents _button07 As System.Windows.Forms.Button
    Friend WithEvents _button08 As System.Windows.Forms.Button
    Friend WithEvents _optionRadio07 As System.Windows.Forms.RadioButton
    Friend WithEvents _checkBox01 As System.Windows.Forms.CheckBox
    Friend WithEvents _sixthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _seventhGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _label29 As System.Windows.Forms.Label
    Friend WithEvents _countUpDown02 As System.Windows.Forms.NumericUpDown
    Friend WithEvents _checkBox02 As System.Windows.Forms.CheckBox
    Friend WithEvents _textBox14 As System.Windows.Forms.TextBox
    Friend WithEvents _checkBox03 As System.Windows.Forms.CheckBox
    Friend WithEvents _button09 As System.Windows.Forms.Button
    Friend WithEvents _button10 As System.Windows.Forms.Button
    Friend WithEvents _label30 As System.Windows.Forms.Label
    Friend WithEvents _countUpDown03 As System.Windows.Forms.NumericUpDown
    Friend WithEvents _label31 As System.Windows.Forms.Label
    Friend WithEvents _textBox15 As System.Windows.Forms.TextBox
    Friend WithEvents _grid03 As System.Windows.Forms.DataGridView
    Friend WithEvents _label32 As System.Windows.Forms.Label
    Friend WithEvents _label33 As System.Windows.Forms.Label
    Friend WithEvents _eighthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _label34 As System.Windows.Forms.Label
    Friend WithEvents _label35 As System.Windows.Forms.Label
    Friend WithEvents _textBox16 As System.Windows.Forms.TextBox
    Friend WithEvents _checkBox04 As System.Windows.Forms.CheckBox
    Friend WithEvents _countUpDown04 As System.Windows.Forms.NumericUpDown
    Friend WithEvents _button11 As System.Windows.Forms.Button
    Friend WithEvents _checkBox05 As System.Windows.Forms.CheckBox
    Friend WithEvents _textBox17 As System.Windows.Forms.TextBox
    Friend WithEvents _textBox18 As System.Windows.Forms.TextBox
    Friend WithEvents _textBox19 As System.Windows.Forms.TextBox
    Friend WithEvents _textBox20 As System.Windows.Forms.TextBox
    Friend WithEvents _label36 As System.Windows.Forms.Label
    Friend WithEvents _label37 As System.Windows.Forms.Label
    Friend WithEvents _label38 As System.Windows.Forms.Label
    Friend WithEvents _label39 As System.Windows.Forms.Label
    Friend WithEvents _ninthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _grid04 As System.Windows.Forms.DataGridView
    Friend WithEvents _tenthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _button12 As System.Windows.Forms.Button
    Friend WithEvents _eleventhGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _grid05 As System.Windows.Forms.DataGridView
    Friend WithEvents _column01 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column02 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column03 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column04 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column05 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column06 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column07 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column08 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column09 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column10 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column11 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column12 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column13 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column14 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column15 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column16 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _twelfthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _button13 As System.Windows.Forms.Button
    Friend WithEvents _checkBox06 As System.Windows.Forms.CheckBox
    Friend WithEvents _label40 As System.Windows.Forms.Label
    Friend WithEvents _label41 As System.Windows.Forms.Label
    Friend WithEvents _comboBox01 As System.Windows.Forms.ComboBox
    Friend WithEvents _thirteenthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents Button14 As System.Windows.Forms.Button
    Friend WithEvents _checkBox07 As System.Windows.Forms.CheckBox
    Friend WithEvents _tabPage04 As System.Windows.Forms.TabPage
    Friend WithEvents _subTabControl As System.Windows.Forms.TabControl
    Friend WithEvents _tabPage05 As System.Windows.Forms.TabPage
    Friend WithEvents _fourteenthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents Button15 As System.Windows.Forms.Button
    Friend WithEvents _label42 As System.Windows.Forms.Label
    Friend WithEvents _button16 As System.Windows.Forms.Button
    Friend WithEvents _label43 As System.Windows.Forms.Label
    Friend WithEvents _fifteenthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _grid06 As System.Windows.Forms.DataGridView
    Friend WithEvents _sixteenthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _grid07 As System.Windows.Forms.DataGridView
    Friend WithEvents _timer02 As System.Windows.Forms.Timer
    Friend WithEvents _column17 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _tabPage06 As System.Windows.Forms.TabPage
    Friend WithEvents _seventeenthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _grid08 As System.Windows.Forms.DataGridView
    Friend WithEvents _eighteenthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _button17 As System.Windows.Forms.Button
    Friend WithEvents _button18 As System.Windows.Forms.Button
    Friend WithEvents _label44 As System.Windows.Forms.Label
    Friend WithEvents _timer03 As System.Windows.Forms.Timer
    Friend WithEvents _nineteenthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _button19 As System.Windows.Forms.Button
    Friend WithEvents _textBox21 As System.Windows.Forms.TextBox
    Friend WithEvents _column18 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column19 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column20 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column21 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column22 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column23 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _tabPage07 As System.Windows.Forms.TabPage
    Friend WithEvents _twentiethGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _button20 As System.Windows.Forms.Button
    Friend WithEvents _label45 As System.Windows.Forms.Label
    Friend WithEvents _button21 As System.Windows.Forms.Button
    Friend WithEvents _label46 As System.Windows.Forms.Label
    Friend WithEvents _twentyFirstGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _textBox22 As System.Windows.Forms.TextBox
    Friend WithEvents _label47 As System.Windows.Forms.Label
    Friend WithEvents _textBox23 As System.Windows.Forms.TextBox
    Friend WithEvents _label48 As System.Windows.Forms.Label
    Friend WithEvents _textBox24 As System.Windows.Forms.TextBox
    Friend WithEvents _label49 As System.Windows.Forms.Label
    Friend WithEvents _button22 As System.Windows.Forms.Button
    Friend WithEvents _tabPage08 As System.Windows.Forms.TabPage
    Friend WithEvents _twentySecondGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _grid09 As System.Windows.Forms.DataGridView
    Friend WithEvents _twentyThirdGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _button23 As System.Windows.Forms.Button
    Friend WithEvents _label50 As System.Windows.Forms.Label
    Friend WithEvents _button24 As System.Windows.Forms.Button
    Friend WithEvents _label51 As System.Windows.Forms.Label
    Friend WithEvents _timer04 As System.Windows.Forms.Timer
    Friend WithEvents _twentyFourthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _textBox25 As System.Windows.Forms.TextBox
    Friend WithEvents _button25 As System.Windows.Forms.Button
    Friend WithEvents _column24 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column25 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column26 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column27 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _tabPage09 As System.Windows.Forms.TabPage
    Friend WithEvents _twentyFifthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _label52 As System.Windows.Forms.Label
    Friend WithEvents TextBox26 As System.Windows.Forms.TextBox
    Friend WithEvents _label53 As System.Windows.Forms.Label
    Friend WithEvents _textBox27 As System.Windows.Forms.TextBox
    Friend WithEvents _twentySixthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _grid10 As System.Windows.Forms.DataGridView
    Friend WithEvents _column28 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column29 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column30 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column31 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _twentySeventhGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _button26 As System.Windows.Forms.Button
    Friend WithEvents _label54 As System.Windows.Forms.Label
    Friend WithEvents _button27 As System.Windows.Forms.Button
    Friend WithEvents _label55 As System.Windows.Forms.Label
    Friend WithEvents _button28 As System.Windows.Forms.Button
    Friend WithEvents _twentyEighthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _textBox28 As System.Windows.Forms.TextBox
    Friend WithEvents _timer05 As System.Windows.Forms.Timer
    Friend WithEvents _twentyNinthGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _textBox29 As System.Windows.Forms.TextBox
    Friend WithEvents _textBox30 As System.Windows.Forms.TextBox
    Friend WithEvents _label56 As System.Windows.Forms.Label
    Friend WithEvents _label57 As System.Windows.Forms.Label
    Friend WithEvents _label58 As System.Windows.Forms.Label
    Friend WithEvents TextBox31 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox32 As System.Windows.Forms.TextBox
    Friend WithEvents _label59 As System.Windows.Forms.Label
    Friend WithEvents _label60 As System.Windows.Forms.Label
    Friend WithEvents TextBox33 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox34 As System.Windows.Forms.TextBox
    Friend WithEvents _column32 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column33 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _column34 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents _optionRadio08 As System.Windows.Forms.RadioButton
    Friend WithEvents _thirtiethGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _countUpDown05 As System.Windows.Forms.NumericUpDown
    Friend WithEvents _checkBox08 As System.Windows.Forms.CheckBox
    Friend WithEvents _thirtyFirstGroup As System.Windows.Forms.GroupBox
    Friend WithEvents Button29 As System.Windows.Forms.Button
    Friend WithEvents _thirtySecondGroup As System.Windows.Forms.GroupBox
    Friend WithEvents _button30 As System.Windows.Forms.Button

    Friend WithEvents MainTabControl As System.Windows.Forms.TabControl
    Friend WithEvents GridView As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridView20 As System.Windows.Forms.DataGridView
    Friend WithEvents dgvUsers As System.Windows.Forms.DataGridView
    Friend WithEvents dgvDActiv As System.Windows.Forms.DataGridView
    Friend WithEvents ModeButton As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents btn_allow_pathprinter As System.Windows.Forms.Button
    Friend WithEvents btn_scl_tss_start_stop As System.Windows.Forms.Button
    Friend WithEvents btnTPinstIP As System.Windows.Forms.Button
    Friend WithEvents btnInstalar As System.Windows.Forms.Button
    Friend WithEvents btnDesinstalar As System.Windows.Forms.Button
    Friend WithEvents ModeDetailLabel1 As System.Windows.Forms.Label
    Friend WithEvents ModeDetailLabel2 As System.Windows.Forms.Label
    Friend WithEvents ModeDetailLabel3 As System.Windows.Forms.Label
    Friend WithEvents Label65 As System.Windows.Forms.Label
    Friend WithEvents lb_ads_scl As System.Windows.Forms.Label
    Friend WithEvents lb_stop_start_txt As System.Windows.Forms.Label
    Friend WithEvents lb_lanman_tss As System.Windows.Forms.Label
    Friend WithEvents lb_sop As System.Windows.Forms.Label
    Friend WithEvents DetailLabel7 As System.Windows.Forms.Label
    Friend WithEvents lblEstado As System.Windows.Forms.Label
    Friend WithEvents lNUsers As System.Windows.Forms.Label
    Friend WithEvents lBUsers As System.Windows.Forms.Label
    Friend WithEvents txt_IP_set_prn As System.Windows.Forms.TextBox
    Friend WithEvents txIP As System.Windows.Forms.TextBox
    Friend WithEvents txCentro As System.Windows.Forms.TextBox
    Friend WithEvents txEDO As System.Windows.Forms.TextBox
    Friend WithEvents txStdPerm As System.Windows.Forms.TextBox
    Friend WithEvents txSPass As System.Windows.Forms.TextBox
    Friend WithEvents txSItems As System.Windows.Forms.TextBox
    Friend WithEvents txLugar As System.Windows.Forms.TextBox
    Friend WithEvents txSysPass As System.Windows.Forms.TextBox
    Friend WithEvents CheckBox69 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox13 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox27 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox30 As System.Windows.Forms.CheckBox
    Friend WithEvents chkUSB As System.Windows.Forms.CheckBox
    Friend WithEvents NumericUpDown10 As System.Windows.Forms.NumericUpDown
    Friend WithEvents NumericUpDown17 As System.Windows.Forms.NumericUpDown
    Friend WithEvents tmrUsers As System.Windows.Forms.Timer
    Friend WithEvents tmSUsr As System.Windows.Forms.Timer

    ' The controls that the code reaches through a function.
    Private Function GetGridView() As DataGridView
        Return GridView
    End Function
    Private Function GetDetailGrid() As DataGridView
        Return _grid02
    End Function
    Private Function CountersGrid() As DataGridView
        Return _grid02
    End Function
    Private Function GetDataGridView20() As DataGridView
        Return DataGridView20
    End Function
    Private Function GetDataGridView40() As DataGridView
        Return _grid03
    End Function
    Private Function GetDataGridView44() As DataGridView
        Return _grid04
    End Function
    Private Function GetSubnetMaskTextBox() As TextBox
        Return _codeTextBox
    End Function
    Private Function GetNameTextBox() As TextBox
        Return _nameTextBox
    End Function
    Private Function GetSettingTextBox() As TextBox
        Return _textBox01
    End Function
    Private Function DeviceIPTB() As TextBox
        Return _textBox11
    End Function
    Private Function GetDetailTextBox10() As TextBox
        Return _textBox13
    End Function
    Private Function GetDetailTextBox9() As TextBox
        Return _textBox02
    End Function
    Private Function GetDetailTextBox8() As TextBox
        Return _textBox03
    End Function
    Private Function DeviceSerialTB() As TextBox
        Return _textBox04
    End Function
    Private Function GetDetailTextBox6() As TextBox
        Return _textBox05
    End Function
    Private Function DeviceCountTB() As TextBox
        Return _textBox06
    End Function
    Private Function GetDetailTextBox4() As TextBox
        Return _textBox07
    End Function
    Private Function GetDetailTextBox3() As TextBox
        Return _textBox08
    End Function
    Private Function GetDetailTextBox2() As TextBox
        Return _textBox09
    End Function
    Private Function GetDetailTextBox1() As TextBox
        Return _textBox10
    End Function
    Private Function GetModeTextBox() As TextBox
        Return _textBox14
    End Function
    Private Function KeyTB() As TextBox
        Return _textBox15
    End Function
    Private Function SenderTB() As TextBox
        Return _textBox16
    End Function
    Private Function GetTextBox12() As TextBox
        Return TextBox12
    End Function
    Private Function GetTextBox26() As TextBox
        Return TextBox26
    End Function
    Private Function GetTextBox31() As TextBox
        Return TextBox31
    End Function
    Private Function GetTextBox32() As TextBox
        Return TextBox32
    End Function
    Private Function GetTextBox33() As TextBox
        Return TextBox33
    End Function
    Private Function GetTextBox34() As TextBox
        Return TextBox34
    End Function
    Private Function GetDetailLabel1() As Label
        Return _label01
    End Function
    Private Function GetDetailLabel3() As Label
        Return _label03
    End Function
    Private Function GetModeLabel() As Label
        Return _label02
    End Function
    Private Function GetDetailLabel7() As Label
        Return DetailLabel7
    End Function
    Private Function GetStatusLabel() As ToolStripStatusLabel
        Return _statusMessageLabel
    End Function
    Private Function GetTimeStatusLabel() As ToolStripStatusLabel
        Return _statusLabel01
    End Function
    Private Function GetUserStatusLabel() As ToolStripStatusLabel
        Return _statusLabel02
    End Function
    Private Function GetProgressStatusLabel() As ToolStripStatusLabel
        Return _statusLabel03
    End Function
    Private Function GetCheckBox6() As CheckBox
        Return _checkBox06
    End Function
    Private Function GetEnableStartupCheckBox() As CheckBox
        Return _checkBox01
    End Function
    Private Function GetCheckBox63() As CheckBox
        Return _checkBox02
    End Function
    Private Function ifAtivaImpQuebrada() As CheckBox
        Return _checkBox03
    End Function
    Private Function ChangeRegDisabled() As CheckBox
        Return _checkBox04
    End Function
    Private Function GetCheckBox13() As CheckBox
        Return CheckBox13
    End Function
    Private Function GetCheckBox27() As CheckBox
        Return CheckBox27
    End Function
    Private Function GetCheckBox30() As CheckBox
        Return CheckBox30
    End Function
    Private Function GetAltRadioButton() As RadioButton
        Return _firstOptionRadio
    End Function
    Private Function GetOptionRadioButton() As RadioButton
        Return _secondOptionRadio
    End Function
    Private Function GetDetailRadioButton1() As RadioButton
        Return _optionRadio03
    End Function
    Private Function GetDetailRadioButton2() As RadioButton
        Return _optionRadio04
    End Function
    Private Function GetModeRadioButton1() As RadioButton
        Return _optionRadio05
    End Function
    Private Function GetModeRadioButton2() As RadioButton
        Return _optionRadio06
    End Function
    Private Function GetRadioButton5() As RadioButton
        Return _optionRadio07
    End Function
    Private Function rbRedeFixaPool() As RadioButton
        Return _optionRadio08
    End Function
    Private Function GetComboBox66() As ComboBox
        Return _comboBox01
    End Function
    Private Function GetStartupDelay() As NumericUpDown
        Return _countUpDown
    End Function
    Private Function DevicePoolUpDown() As NumericUpDown
        Return _countUpDown02
    End Function
    Private Function PoolPortUpDown() As NumericUpDown
        Return _countUpDown03
    End Function
    Private Function RegistryUpDown() As NumericUpDown
        Return _countUpDown04
    End Function
    Private Function GetNumericUpDown10() As NumericUpDown
        Return NumericUpDown10
    End Function
    Private Function GetTabControl71() As TabControl
        Return _subTabControl
    End Function
    Private Function GetTabPage4() As TabPage
        Return _tabPage04
    End Function
    Private Function GetTabPage5() As TabPage
        Return _tabPage05
    End Function
    Private Function GetGroupBox8() As GroupBox
        Return _eighthGroup
    End Function
    Private Function GetHiddenControl() As Control
        Return _ninthGroup
    End Function
    Private Function GetButton4() As Button
        Return _button04
    End Function
    Private Function GetRefreshTimer() As Timer
        Return RefreshTimer
    End Function

End Class
