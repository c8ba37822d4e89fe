' Runs the main form's startup sequence and keeps a grid of server entries, each stored as a small
' XML file under the scheduledTool folder. HandleLoad writes a registry key and checks the folder
' of an earlier install. It reads scheduledTools.xml into _settings, tidies helper script names
' and builds the folder tree, then loads saved settings or applies defaults and fills the status
' labels and grids. SaveClick checks the text boxes and calls SaveEntry to write one file, then
' RefreshGridState empties the grid and LoadEntries rebuilds it from three folders. LoadEntries
' reads each file's elements by position, so SaveEntry's element order sets the seven grid
' columns.
Imports System.IO
Imports System.Xml
Imports Microsoft.Win32

Partial Public NotInheritable Class MainForm
    Inherits System.Windows.Forms.Form


    Public Sub New()

        ' _settings starts empty here, and HandleLoad fills its four fields from
        ' scheduledTools.xml.
        _settings = New TextHolder()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub


    Private Sub HandleLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim addScheduledTransfer As RegistryKey
        Dim addMPSAdmin As RegistryKey

        Dim ib64Bit As Boolean

        Try

            ' Both branches write the same key and value. Writing under HKLM needs administrative
            ' rights. If it fails, the user sees a message and loading carries on with
            ' _targetPath left unset.
            ib64Bit = Environment.Is64BitOperatingSystem   'Verify whether Operating system is running 64Bit or 32Bit

            ' Check if registry key has been created, if not then create it

            If ib64Bit Then

                Dim iSubKey As RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE", True)
                addScheduledTransfer = iSubKey.CreateSubKey("TorneRo_ScheduledTransfers")
                addScheduledTransfer.SetValue("Version", "1.41.4.2013")
                _targetPath = My.Application.Info.DirectoryPath & "\"
            Else
                Dim iSubKey As RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE", True)
                addMPSAdmin = iSubKey.CreateSubKey("TorneRo_ScheduledTransfers")
                addMPSAdmin.SetValue("Version", "1.41.4.2013")
                _targetPath = My.Application.Info.DirectoryPath & "\"
            End If

        Catch ex As Exception
            MsgBox("Error opening registry ", vbInformation, Application.ProductName)
        End Try

        'Check registry to ensure same directory is being used

        Try

            ' Registry.GetValue returns Nothing when the key is missing, and any exception in this
            ' block is swallowed, so the check is skipped.
            Dim sVersion As String = CStr(My.Computer.Registry.GetValue( _
                                                "HKEY_LOCAL_MACHINE\SOFTWARE\Example Vendor\TorneRoBioCert", _
                                                "DirectoryPath", _
                                                Nothing))

            Dim sPath As String = My.Application.Info.DirectoryPath

            ' VB compares a Nothing string as if it were empty, so an empty stored value also
            ' skips the check.
            If sVersion <> Nothing Then

                ' The stored value is reduced to its directory, and both sides are lowercased so
                ' case alone never counts as a difference. For example, a stored
                ' "C:\Apps\Tool\app.exe" gives "c:\apps\tool", which matches a running folder of
                ' "C:\APPS\Tool".
                If Path.GetDirectoryName(sVersion).ToLower <> sPath.ToLower Then

                    ' End stops the whole process at once after the message, so nothing below runs
                    ' for a mismatched install.
                    MsgBox("Previous installation Path is : " & Path.GetDirectoryName(sVersion), MsgBoxStyle.Exclamation, Application.ProductName)
                    End

                End If

            End If

        Catch ex As Exception

        End Try


        GetHiddenControl().Visible = False
        GetGroupBox8().Width = 455


        Dim xmlSoftware As XmlDocument

        Try

            xmlSoftware = New XmlDocument()
            ' With no resolver, Load does not fetch external resources such as DTDs named in the
            ' file.
            xmlSoftware.XmlResolver = Nothing

            xmlSoftware.Load(String.Format("{0}\scheduledTools.xml", My.Application.Info.DirectoryPath))

            ' SelectSingleNode returns Nothing for a missing element, and the next call then
            ' throws. Any missing one of the four elements ends up in the catch, which ends the
            ' program.
            _settings.PrinterName = xmlSoftware.SelectSingleNode("TorneRoPrinter").SelectSingleNode("PrinterName").InnerText

            _settings.OutputFolder = xmlSoftware.SelectSingleNode("TorneRoPrinter").SelectSingleNode("OutputFolder").InnerText

            _settings.RegKey = xmlSoftware.SelectSingleNode("TorneRoPrinter").SelectSingleNode("RegKey").InnerText
            _settings.FileSuffix = xmlSoftware.SelectSingleNode("TorneRoPrinter").SelectSingleNode("FileSuffix").InnerText

            GetSettingTextBox().Text = _settings.OutputFolder

        Catch ex As Exception

            MsgBox("Unable to read XML data from scheduledTools.xml. This is temporary task or application needs to be reinstalled. Please try reinstalling application; otherwise the application will not work." & vbNewLine & "Expected location " & String.Format("{0}\ScheduledTools.xml", My.Application.Info.DirectoryPath) & "", MsgBoxStyle.Exclamation, Application.ProductName)

            End

        End Try

        ' These fields are reset on every load, and _configuredName mirrors the output folder just
        ' read.
        _cachedValueOne = String.Empty
        _proxyPassword = String.Empty
        _configuredName = _settings.OutputFolder

        'name correction 28092012
        If File.Exists(My.Application.Info.DirectoryPath & "\XmlUpload.vbs").Equals(True) And File.Exists(My.Application.Info.DirectoryPath & "\XMLUpload.vbs").Equals(False) Then
            ' The move runs only when the first name exists and the second does not. A failed move
            ' is ignored.
            Try

                File.Move(My.Application.Info.DirectoryPath & "\XmlUpload.vbs", My.Application.Info.DirectoryPath & "\XMLUpload.vbs")

            Catch ex As Exception

            End Try

        Else
            Try
                ' Any other case deletes the first name. File.Delete does not throw for a file
                ' that is absent.
                File.Delete(My.Application.Info.DirectoryPath & "\XmlUpload.vbs")
            Catch ex As Exception

            End Try

        End If

        ' This uses the same rename-or-delete rule as the upload script above, for the printer
        ' registration script.
        If File.Exists(My.Application.Info.DirectoryPath & "\Registerprinter.vbs").Equals(True) And File.Exists(My.Application.Info.DirectoryPath & "\RegisterPrinter.vbs").Equals(False) Then
            Try

                File.Move(My.Application.Info.DirectoryPath & "\Registerprinter.vbs", My.Application.Info.DirectoryPath & "\RegisterPrinter.vbs")

            Catch ex As Exception

            End Try

        Else
            Try
                File.Delete(My.Application.Info.DirectoryPath & "\Registerprinter.vbs")
            Catch ex As Exception

            End Try

        End If


        ' This uses the same rename-or-delete rule again, for the load script.
        If File.Exists(My.Application.Info.DirectoryPath & "\sprload.vbs").Equals(True) And File.Exists(My.Application.Info.DirectoryPath & "\sprLoad.vbs").Equals(False) Then
            Try

                File.Move(My.Application.Info.DirectoryPath & "\sprload.vbs", My.Application.Info.DirectoryPath & "\sprLoad.vbs")

            Catch ex As Exception

            End Try

        Else
            Try
                File.Delete(My.Application.Info.DirectoryPath & "\sprload.vbs")
            Catch ex As Exception

            End Try

        End If


        ' name correction ends


        _configDirectory = My.Application.Info.DirectoryPath

        'If sufficient directories do not exist then create them
        If (Directory.Exists(_configDirectory & "\scheduledTool").Equals(False)) Then
            ' LoadEntries lists scheduledTool, RemoteBackup and RemoteCMS with Directory.GetFiles,
            ' which throws for a missing folder, so these folders must exist before the grid is
            ' filled below.
            Directory.CreateDirectory(_configDirectory & "\scheduledTool")
        End If

        If (Directory.Exists(_configDirectory & "\scheduledTool\RemoteBackup").Equals(False)) Then
            Directory.CreateDirectory(_configDirectory & "\scheduledTool\RemoteBackup")
        End If

        If (Directory.Exists(_configDirectory & "\scheduledTool\RemoteCMS").Equals(False)) Then
            Directory.CreateDirectory(_configDirectory & "\scheduledTool\RemoteCMS")
        End If

        If (Directory.Exists(_configDirectory & "\scheduledTool\RemoteCompressBackup").Equals(False)) Then
            Directory.CreateDirectory(_configDirectory & "\scheduledTool\RemoteCompressBackup")
        End If

        If (Directory.Exists(_configDirectory & "\scheduledTool\RemoteDms").Equals(False)) Then
            Directory.CreateDirectory(_configDirectory & "\scheduledTool\RemoteDms")
        End If

        If (Directory.Exists(_configDirectory & "\scheduledTool\RemoteMailserver").Equals(False)) Then
            Directory.CreateDirectory(_configDirectory & "\scheduledTool\RemoteMailserver")
        End If

        If (File.Exists(My.Application.Info.DirectoryPath & "\ServerSettings.xml").Equals(False)) Then

            ' Without ServerSettings.xml, first-run defaults are set on the form controls instead
            ' of loading the file.
            GetModeRadioButton1().Select()
            GetCheckBox63().Checked = True

            ' The choice rests only on whether the OS display name contains "XP", in any case.
            If My.Computer.Info.OSFullName.ToUpper.Contains("XP") Then

                GetComboBox66().SelectedIndex = 1

            Else

                GetComboBox66().SelectedIndex = 20

            End If

        Else

            ' This is reached only when ServerSettings.xml exists.
            LoadSettingsFile()

        End If


        Try

            If Environment.Is64BitOperatingSystem Then


                ' The suffix reflects the OS bitness, not the bitness of this process.
                GetUserStatusLabel().Text = My.Computer.Info.OSFullName & " (x64)"
            Else

                GetUserStatusLabel().Text = My.Computer.Info.OSFullName & " (x86)"


            End If

        Catch ex As Exception

            GetUserStatusLabel().Text = "Not Supported"

        End Try


        Try

            ' The catch fills the label with "Not Supported" if reading the machine name fails.
            GetProgressStatusLabel().Text = My.Computer.Name

        Catch ex As Exception

            GetProgressStatusLabel().Text = "Not Supported"


        End Try


        'List all local ip addresses 

        ShowLocalAddresses()

        'Bind list on server tab

        RefreshGridState()
        ' RefreshGridState runs first because it empties the server grid, and LoadEntries only
        ' adds rows.
        ResetCounterGrid()
        ResetSupplyGrid()
        ResetFileListGrid()
        RefreshFileList()
        ' At this point every folder LoadEntries reads has been created.
        LoadEntries()
        RefreshServiceStatus()

        'hide tabs in integrity tool

        GetTabControl71().TabPages.Remove(GetTabPage4())
        ' Both pages are removed from the tab control at every load, so they are never shown.
        GetTabControl71().TabPages.Remove(GetTabPage5())

        ' This reads the key written at the start of this method. A missing value gives 4, but a
        ' missing key makes GetValue return Nothing, and CInt(Nothing) is 0. Value is assigned
        ' before the 1 to 24 range is applied.
        GetStartupDelay().Value = CInt(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\TorneRo_ScheduledTransfers", "PeriodicWaitTime", 4))
        GetStartupDelay().Minimum = 1
        GetStartupDelay().Maximum = 24
        ' A missing CheckStartup value gives False, and a missing key gives Nothing, which CBool
        ' turns into False.
        GetEnableStartupCheckBox().Checked = CBool(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\TorneRo_ScheduledTransfers", "CheckStartup", False))

        Try

            ' If the executable is absent, GetVersionInfo throws and the window title stays as
            ' designed.
            Dim lWindow As FileVersionInfo = FileVersionInfo.GetVersionInfo(My.Application.Info.DirectoryPath & "\ScheduledTransfers.exe")
            Me.Text = "Scheduled Transfers ( Beta Version: " & lWindow.FileVersion & " )"

        Catch ex As Exception
            'Do nothing

        End Try


    End Sub

#Region "validate ip address "
    Private Sub ValidateIpAddress(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' The trimmed text is written back, so the box shows it trimmed even when validation
        ' fails.
        GetSubnetMaskTextBox().Text = GetSubnetMaskTextBox().Text.Trim()

        Dim splitSubnet() As String = GetSubnetMaskTextBox().Text.Split(".")

        ' Only exactly four parts are checked. Any other count leaves the text as trimmed and
        ' shows nothing.
        If splitSubnet.Count = 4 Then

            Try
                'Splitstring
                Dim S1 As Integer = CInt(splitSubnet(0))
                Dim S2 As Integer = CInt(splitSubnet(1))
                Dim S3 As Integer = CInt(splitSubnet(2))
                Dim S4 As Integer = CInt(splitSubnet(3))

                ' A part that is not a number makes CInt throw and shows the same message from the
                ' catch.
                If S1 < 0 Or S2 < 0 Or S3 < 0 Or S4 < 0 Or S1 > 255 Or S2 > 255 Or S3 > 255 Or S4 > 255 Then

                    MsgBox("Invalid Ip address" & vbNewLine & "Please correct invalid portion of the Ip address and try again.", vbInformation, Application.ProductName)

                    GetSubnetMaskTextBox().Focus()

                    Exit Sub

                Else

                    GetSubnetMaskTextBox().Text = S1 & "." & S2 & "." & S3 & "." & S4

                End If

            Catch ex As Exception


                MsgBox("Invalid Ip address" & vbNewLine & "Please correct invalid portion of the Ip address and try again.", vbInformation, Application.ProductName)

                GetSubnetMaskTextBox().Focus()


            End Try

        End If

    End Sub


    Private Sub TrimHostText(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Only the text is trimmed here, and empty text is handled by SaveClick.
        GetNameTextBox().Text = GetNameTextBox().Text.Trim()

    End Sub

#End Region


#Region "Writing to XML"

    Private Sub SaveClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' The subnet box is checked first, so with both boxes empty only the subnet message shows
        ' and focus goes there.
        If GetSubnetMaskTextBox().Text.Equals(String.Empty) Then

            MsgBox("Please enter subnet mask and try again.", MsgBoxStyle.Exclamation, Application.ProductName)
            GetSubnetMaskTextBox().Focus()

        Else

            _subnetMask = GetSubnetMaskTextBox().Text

            If GetNameTextBox().Text.Equals(String.Empty) Then

                MsgBox("Please enter name of the server and try again.", MsgBoxStyle.Exclamation, Application.ProductName)
                GetNameTextBox().Focus()

            Else

                _serverName = GetNameTextBox().Text

                ' If neither radio button is checked, _mode keeps whatever value it had before,
                ' possibly from an earlier save.
                If GetAltRadioButton().Checked.Equals(True) Then

                    _mode = ("MPS")

                End If

                If GetOptionRadioButton().Checked.Equals(True) Then

                    _mode = ("LPS")

                End If

                'Call this fn to write data into xml file

                SaveEntry(_subnetMask, _serverName, _mode)
                ' The grid is cleared before LoadEntries so that every entry is listed once,
                ' including the file just written.
                RefreshGridState()
                LoadEntries()

            End If

        End If

    End Sub
#End Region

#Region "Reading From XML"

    Private Sub RefreshGridState()

        ' Only rows are removed, and the seven columns stay. LoadEntries sets the button's
        ' visibility again after it adds rows.
        GetGridView().Rows.Clear()

        GetGridView().Columns(0).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

        GetGridView().Columns(1).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

        GetGridView().Columns(2).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

        GetGridView().Columns(3).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

        GetGridView().Columns(4).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

        GetGridView().Columns(5).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

        GetGridView().Columns(6).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

        If GetGridView().RowCount > 0 Then

            GetButton4().Visible = True        'Hide button if no servers available

        Else

            GetButton4().Visible = False

        End If

    End Sub

#End Region

#Region "FileExistsInXML"

    ''' <summary>
    ''' SaveEntry writes one entry file with a root holding seven child elements, replacing any
    ''' existing file of that name. The first child receives the Subnet argument, the second the
    ''' ServerName argument and the third ServerType, and the last four are empty.
    ''' </summary>
    Public Sub SaveEntry(ByVal Subnet As String, ByVal ServerName As String, ByVal ServerType As String)

        ' The file is named by Subnet with no extension added, in the scheduledTool folder that
        ' HandleLoad creates and LoadEntries reads. If Subnet holds characters not allowed in a
        ' file name, the writer throws and the message below is shown.
        Try
            'Initializes a new instance of the XmlTextWriter class with Output file and Encoding
            Dim writer As New XmlTextWriter(_configDirectory & "\scheduledTool\" & Subnet, Nothing)

            'Start document
            writer.WriteStartDocument()

            'Specify indentation is used
            writer.Formatting = Formatting.Indented

            ' Write starting element
            writer.WriteStartElement("TorneRoPrinter")

            ' LoadEntries maps children by index, so this order is the grid's column order.
            ' Inserting or reordering elements shifts every column.
            writer.WriteElementString("ServerName", Subnet)
            writer.WriteElementString("SubnetMask", ServerName)
            writer.WriteElementString("ServerType", ServerType)
            writer.WriteElementString("ServerCustomer", String.Empty)
            writer.WriteElementString("LocalSPRPath", String.Empty)
            writer.WriteElementString("LastRecievedRV", String.Empty)
            ' The seventh child is left empty. LoadEntries fails to read that value as a date, so
            ' a freshly saved entry is shown in LightGray.
            writer.WriteElementString("Destination", String.Empty)

            writer.WriteEndElement()
            ' Close flushes the written XML to disk.
            writer.Close()

        Catch ex As Exception

            MsgBox("Error in writing file to xml, Incorrect file or out of hard disk space." & vbNewLine & ex.Message, vbCritical, Application.ProductName)

        End Try

    End Sub
#End Region

#Region "CheckOldFileBackup"
    ''' <summary>
    ''' LoadEntries adds one grid row per readable entry file from scheduledTool, then RemoteBackup,
    ''' then RemoteCMS. It never clears the grid, so callers run RefreshGridState first. Each row is
    ''' coloured by how long ago its seventh value was.
    ''' </summary>
    Public Sub LoadEntries()

        Dim xmlForWriter As XmlDocument
        Dim i As Integer

        Dim myArray As ArrayList = New ArrayList()
        myArray.Clear()
        ' GetFiles returns only files directly in the folder, so the subfolders' files are not
        ' included in this list.
        myArray.AddRange(Directory.GetFiles(My.Application.Info.DirectoryPath & "\scheduledTool"))

        Dim myArraySFTP As ArrayList = New ArrayList()
        myArraySFTP.Clear()
        myArraySFTP.AddRange(Directory.GetFiles(My.Application.Info.DirectoryPath & "\scheduledTool\RemoteBackup"))

        Dim myDos As ArrayList = New ArrayList()
        myDos.Clear()
        myDos.AddRange(Directory.GetFiles(My.Application.Info.DirectoryPath & "\scheduledTool\RemoteCMS"))


        ' One document is reused. Each Load replaces the previous file's content, and a failed
        ' Load leads to the catch for that file only.
        xmlForWriter = New XmlDocument()
        xmlForWriter.XmlResolver = Nothing


        For i = 0 To (myArray.Count - 1)

            Try
                xmlForWriter.Load(myArray(i))

                ' A root with fewer than seven children yields Nothing for a missing index, and
                ' reading InnerText on it throws into the outer catch, so no row is added.
                Dim rowIndex As Integer = GetGridView().Rows.Add(New Object() {xmlForWriter.SelectSingleNode("TorneRoPrinter").ChildNodes(0).InnerText, xmlForWriter.SelectSingleNode("TorneRoPrinter").ChildNodes(1).InnerText, xmlForWriter.SelectSingleNode("TorneRoPrinter").ChildNodes(2).InnerText, xmlForWriter.SelectSingleNode("TorneRoPrinter").ChildNodes(3).InnerText, xmlForWriter.SelectSingleNode("TorneRoPrinter").ChildNodes(4).InnerText, xmlForWriter.SelectSingleNode("TorneRoPrinter").ChildNodes(5).InnerText, xmlForWriter.SelectSingleNode("TorneRoPrinter").ChildNodes(6).InnerText})

                Try

                    ' The seventh child's text is converted to a Date. An empty or unparsable
                    ' value throws, and the row turns LightGray.
                    Dim yStatus As Date = xmlForWriter.SelectSingleNode("TorneRoPrinter").ChildNodes(6).InnerText
                    Dim cStatus As DateTime = DateTime.Now
                    Dim timeTaken As Long = DateDiff(DateInterval.Minute, yStatus, cStatus)

                    ' The difference is in whole minutes from the stored time to now. For example,
                    ' a value 45 minutes ago gives 45, which is over 30, so the row turns Tomato.
                    ' A value 20 minutes ago, or any future time, gives LightSkyBlue.
                    If (timeTaken > 30) Then

                        GetGridView().Rows(rowIndex).DefaultCellStyle.BackColor = Color.Tomato

                    Else

                        GetGridView().Rows(rowIndex).DefaultCellStyle.BackColor = Color.LightSkyBlue

                    End If

                Catch exception As Exception

                    GetGridView().Rows(rowIndex).DefaultCellStyle.BackColor = Color.LightGray

                End Try

            Catch ex As Exception

                ' Only files in the top scheduledTool folder get this fallback. An unreadable file
                ' is replaced by a placeholder that SaveEntry writes under the same name, while the
                ' other two loops skip bad files silently.
                SaveEntry(Path.GetFileName(CStr(myArray(i))), "Invalid Xml file expected file format is Subnetmask.xml", String.Empty)

            End Try

        Next


        ' This loop repeats the same row and colour logic for RemoteBackup, but an unreadable file
        ' is skipped without writing a placeholder.
        For i = 0 To (myArraySFTP.Count - 1)

            Try

                xmlForWriter.Load(myArraySFTP(i))

                Dim rowIndex As Integer = GetGridView().Rows.Add(New Object() {xmlForWriter.SelectSingleNode("TorneRoPrinter").ChildNodes(0).InnerText, xmlForWriter.SelectSingleNode("TorneRoPrinter").ChildNodes(1).InnerText, xmlForWriter.SelectSingleNode("TorneRoPrinter").ChildNodes(2).InnerText, xmlForWriter.SelectSingleNode("TorneRoPrinter").ChildNodes(3).InnerText, xmlForWriter.SelectSingleNode("TorneRoPrinter").ChildNodes(4).InnerText, xmlForWriter.SelectSingleNode("TorneRoPrinter").ChildNodes(5).InnerText, xmlForWriter.SelectSingleNode("TorneRoPrinter").ChildNodes(6).InnerText})

                Try


                    Dim yStatus As Date = xmlForWriter.SelectSingleNode("TorneRoPrinter").ChildNodes(6).InnerText
                    Dim cStatus As DateTime = DateTime.Now
                    Dim timeTaken As Long = DateDiff(DateInterval.Minute, yStatus, cStatus)

                    If (timeTaken > 30) Then

                        GetGridView().Rows(rowIndex).DefaultCellStyle.BackColor = Color.Tomato

                    Else

                        GetGridView().Rows(rowIndex).DefaultCellStyle.BackColor = Color.LightSkyBlue

                    End If

                Catch subException As Exception

                    GetGridView().Rows(rowIndex).DefaultCellStyle.BackColor = Color.LightGray

                End Try

            Catch ex As Exception

            End Try


        Next


        ' RemoteCMS files get the same handling as RemoteBackup.
        For i = 0 To (myDos.Count - 1)

            Try

                xmlForWriter.Load(myDos(i))

                Dim rowIndex As Integer = GetGridView().Rows.Add(New Object() {xmlForWriter.SelectSingleNode("TorneRoPrinter").ChildNodes(0).InnerText, xmlForWriter.SelectSingleNode("TorneRoPrinter").ChildNodes(1).InnerText, xmlForWriter.SelectSingleNode("TorneRoPrinter").ChildNodes(2).InnerText, xmlForWriter.SelectSingleNode("TorneRoPrinter").ChildNodes(3).InnerText, xmlForWriter.SelectSingleNode("TorneRoPrinter").ChildNodes(4).InnerText, xmlForWriter.SelectSingleNode("TorneRoPrinter").ChildNodes(5).InnerText, xmlForWriter.SelectSingleNode("TorneRoPrinter").ChildNodes(6).InnerText})

                Try


                    Dim yStatus As Date = xmlForWriter.SelectSingleNode("TorneRoPrinter").ChildNodes(6).InnerText
                    Dim cStatus As DateTime = DateTime.Now
                    Dim timeTaken As Long = DateDiff(DateInterval.Minute, yStatus, cStatus)

                    If (timeTaken > 30) Then

                        GetGridView().Rows(rowIndex).DefaultCellStyle.BackColor = Color.Tomato

                    Else

                        GetGridView().Rows(rowIndex).DefaultCellStyle.BackColor = Color.LightSkyBlue

                    End If

                Catch subException As Exception

                    GetGridView().Rows(rowIndex).DefaultCellStyle.BackColor = Color.LightGray

                End Try

            Catch ex As Exception

            End Try


        Next

        ' The count adds the file counts of the top folder and RemoteBackup, including files that
        ' failed to load. RemoteCMS files are not counted.
        GetStatusLabel().Text = "Known servers (" & CStr(myArray.Count + myArraySFTP.Count)

        ' The button is shown only when at least one row was added.
        If GetGridView().RowCount > 0 Then
            GetButton4().Visible = True        'Hide button if no servers available
        Else
            GetButton4().Visible = False
        End If

    End Sub
#End Region

#Region "List Ip Addresses"

    Private Sub ShowLocalAddresses()

        Try

            ' The machine's own name is resolved through DNS, and a lookup failure shows "Not
            ' Supported".
            Dim host As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(My.Computer.Name)

            Dim localIP As String = String.Empty

            For Each ipaddress As System.Net.IPAddress In host.AddressList

                ' Each address is followed by ", ", so two addresses give "a, b, " before the
                ' trimming below.
                localIP = localIP + ipaddress.ToString() + ", "

            Next

            GetTimeStatusLabel().Text = localIP.Trim() + ", "
            GetTimeStatusLabel().Text = GetTimeStatusLabel().Text.Replace(", ", String.Empty)


        Catch ex As Exception

            GetTimeStatusLabel().Text = "Not Supported"

        End Try

    End Sub


    Private Sub RefreshOnToggle(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Unchecking the box does nothing, and checking it rebuilds the grid from disk.
        If GetCheckBox6().Checked.Equals(True) Then

            RefreshGridState()
            LoadEntries()

        End If

    End Sub

    Private Sub ShowInfoDialog(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' A new dialog is created on each call, and ShowDialog blocks until it closes.
        Dim frmListServers As New InfoForm

        ' The dialog's menu item text is copied from the label before the dialog is shown.
        frmListServers.GetListServersMenuItem().Text = GetDetailLabel7().Text

        frmListServers.ShowDialog()


    End Sub

    Private Sub ResetCounterGrid()

        ' Only the rows are cleared, and the two existing columns keep their centred headers.
        GetDetailGrid().Rows.Clear()

        GetDetailGrid().Columns(0).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

        GetDetailGrid().Columns(1).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter

    End Sub

#End Region


End Class
