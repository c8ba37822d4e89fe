Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' 004_My (ScheduledTransfers) started once from its own start (My.Application, which keeps one
''' instance per user, main form MainForm), with the files its Load reads: three servers and one
''' network printer file.
''' </summary>
Public Class ScheduledTransfersRun
    Implements IDisposable
    Public ReadOnly App As String = Path.GetDirectoryName(GetType(MainForm).Assembly.Location)
    Public ReadOnly Main As MainForm
    Public TitleAtStart As String

    Public Sub New()
        If Directory.Exists(App & "/scheduledTool") Then Directory.Delete(App & "/scheduledTool", True)
        For Each leftover In {App & "/DadosConexao.XML", App & "_1055823291", App & "_1055820214"}
            File.Delete(leftover)
        Next
        Directory.CreateDirectory(App & "/scheduledTool")
        WriteServer("late", DateTime.Now.AddMinutes(-31).ToString())
        WriteServer("recent", DateTime.Now.AddMinutes(-30).ToString())
        WriteServer("undated", "no date")
        Directory.CreateDirectory(App & "_1055820262")
        File.WriteAllText(App & "_1055820262/10.0.0.7.3_1055825830", "")
        StartProgram(GetType(MainForm).Assembly)
        Main = WaitForm(Of MainForm)()
        ' The form shows before its Load has run; Load ends by setting the title.
        For i As Integer = 1 To 100
            TitleAtStart = OnUi(Main, Function() Main.Text)
            If TitleAtStart <> "Scheduled Transfers" Then Exit For
            Threading.Thread.Sleep(100)
        Next
    End Sub

    Private Sub WriteServer(ByVal name As String, ByVal heartbeat As String)
        File.WriteAllText(App & "/scheduledTool/" & name, "<TorneRoPrinter><ServerName>" & name & "</ServerName><SubnetMask>m</SubnetMask><ServerType>MPS</ServerType><ServerCustomer/><LocalSPRPath/><LastRecievedRV/><Destination>" & heartbeat & "</Destination></TorneRoPrinter>")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        OnUi(Main, Sub() Main.Close())
    End Sub
End Class

''' <summary>
''' The jobs of 004_My, each driven through the controls that MainForm's InitializeComponent
''' creates and wires. The device read goes to the SNMP printer stand-in (stubs/snmpd/start.sh),
''' the share test to the samba stand-in (stubs/samba/start.sh, \\127.0.0.1\docnet). Hidden
''' strings read as "_" and their id.
''' </summary>
<Collection("WinForms programs")>
Public Class Part004Tests
    Implements IClassFixture(Of ScheduledTransfersRun)
    Private ReadOnly Program As ScheduledTransfersRun
    Private ReadOnly App As String

    Public Sub New(ByVal program As ScheduledTransfersRun)
        Me.Program = program
        App = program.App
    End Sub

    ''' <summary>Runs the job on the main form, then closes the dialogs it left open.</summary>
    Private Sub Run(ByVal job As Action(Of MainForm))
        Try
            job(Program.Main)
        Finally
            For Each f As Form In Application.OpenForms.Cast(Of Form).Reverse().ToArray()
                If f IsNot Program.Main AndAlso Ours(f) Then f.Invoke(New Action(Sub() f.Close()))
            Next
        End Try
    End Sub

    ''' <summary>True for a form of this program: one made on its thread (other programs may run beside it).</summary>
    Private Function Ours(ByVal f As Form) As Boolean
        Dim creator = GetType(Control).GetField("creator_thread", BindingFlags.NonPublic Or BindingFlags.Instance)
        Return creator.GetValue(f) Is creator.GetValue(Program.Main)
    End Function

    ''' <summary>A control of a form by the name the code gives it.</summary>
    Private Shared Function Field(Of T)(ByVal f As Form, ByVal name As String) As T
        Return CType(f.GetType().GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), T)
    End Function

    ''' <summary>Raises a control's event through its On... method on the form's thread, without waiting.</summary>
    Private Shared Sub Raise(ByVal f As Form, ByVal c As Control, ByVal onEvent As String, ByVal e As EventArgs)
        Dim method = c.GetType().GetMethod(onEvent, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType()}, Nothing)
        f.BeginInvoke(New Action(Sub() method.Invoke(c, {e})))
    End Sub

    ''' <summary>Clicks a button as a user does, on its tab, without waiting: the click may open a modal box.</summary>
    Private Shared Sub Press(ByVal f As Form, ByVal name As String)
        f.BeginInvoke(New Action(Sub()
                                     Dim button = Field(Of Button)(f, name)
                                     Dim page = button.Parent
                                     While page IsNot Nothing
                                         If TypeOf page Is TabPage Then CType(page.Parent, TabControl).SelectedTab = CType(page, TabPage)
                                         page = page.Parent
                                     End While
                                     button.PerformClick()
                                 End Sub))
    End Sub

    Private Shared Sub SetText(ByVal f As Form, ByVal name As String, ByVal text As String)
        OnUi(f, Sub() Field(Of Control)(f, name).Text = text)
    End Sub

    Private Shared Function GetText(ByVal f As Form, ByVal name As String) As String
        Return OnUi(f, Function() Field(Of Object)(f, name).Text)
    End Function

    ''' <summary>Waits for the next message box, answers it and gives its text.</summary>
    Private Function Answer(ByVal result As DialogResult) As String
        For i As Integer = 1 To 600
            For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible AndAlso Ours(f) Then
                    Dim text As String = CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                    Dim buttons = CType(f.GetType().GetField("buttons", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), Button())
                    f.Invoke(New Action(Sub() buttons.First(Function(b) b IsNot Nothing AndAlso b.Text.Replace("&", "") = result.ToString()).PerformClick()))
                    ' The code goes on once the box is gone and its modal loop has ended.
                    While Application.OpenForms.Cast(Of Form).Contains(f)
                        Threading.Thread.Sleep(20)
                    End While
                    Threading.Thread.Sleep(300)
                    Return text
                End If
            Next
            Threading.Thread.Sleep(50)
        Next
        Throw New TimeoutException("no message box")
    End Function

    Private Shared Function Rows(ByVal f As Form, ByVal grid As String) As List(Of String)
        Dim view = Field(Of DataGridView)(f, grid)
        Return OnUi(f, Function() view.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value))).ToList())
    End Function

    <Fact>
    Public Sub StartOpensMainFormWhoseLoadPreparesFoldersRegistryAndScreen()
        Run(Sub(main)
                Assert.True(Directory.Exists(App & "/scheduledTool/RemoteMailserver"))
                Assert.Equal("1.41.4.2013", Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\TorneRo_ScheduledTransfers", "Version", Nothing))
                Assert.StartsWith("Scheduled Transfers ( Beta Version: ", Program.TitleAtStart)
                Assert.Equal(Environment.MachineName, GetText(main, "_statusLabel03"))
                ' The two integrity tabs are gone, and the list selects its item 20.
                Assert.Equal(0, OnUi(main, Function() Field(Of TabControl)(main, "_subTabControl").TabCount))
                Assert.Equal(20, OnUi(main, Function() Field(Of ComboBox)(main, "_comboBox01").SelectedIndex))
            End Sub)
    End Sub

    <Fact>
    Public Sub ServersAreListedColouredByHeartbeatSavedAndDeleted()
        Run(Sub(main)
                Dim grid = Field(Of DataGridView)(main, "GridView")
                Dim colours = OnUi(main, Function() grid.Rows.Cast(Of DataGridViewRow).ToDictionary(Function(r) CStr(r.Cells(0).Value), Function(r) r.DefaultCellStyle.BackColor))
                Assert.Equal(Drawing.Color.Tomato, colours("late"))
                Assert.Equal(Drawing.Color.LightSkyBlue, colours("recent"))
                Assert.Equal(Drawing.Color.LightGray, colours("undated"))
                Assert.Equal("Known servers (3", GetText(main, "_statusMessageLabel"))
                Dim listed = Rows(main, "GridView").Count

                SetText(main, "_codeTextBox", "10.0.0.9")
                SetText(main, "_nameTextBox", "srv9")
                OnUi(main, Sub() Field(Of RadioButton)(main, "_firstOptionRadio").Checked = True)
                Press(main, "_firstButton")
                Assert.Contains("10.0.0.9|srv9|MPS||||", Rows(main, "GridView"))
                Assert.True(File.Exists(App & "/scheduledTool/10.0.0.9"))

                Raise(main, grid, "OnCellClick", New DataGridViewCellEventArgs(0, Rows(main, "GridView").IndexOf("10.0.0.9|srv9|MPS||||")))
                Press(main, "_button04")
                Assert.Equal("    Desea eliminar 10.0.0.9    ", Answer(DialogResult.Yes))
                Assert.Equal(listed, Rows(main, "GridView").Count)
                Assert.False(File.Exists(App & "/scheduledTool/10.0.0.9"))

                ' A server file that appears later is listed on the refresh timer's next tick.
                File.Copy(App & "/scheduledTool/late", App & "/scheduledTool/ticked")
                Dim timer = Field(Of Timer)(main, "RefreshTimer")
                OnUi(main, Sub() GetType(Timer).GetMethod("OnTick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(timer, {EventArgs.Empty}))
                File.Delete(App & "/scheduledTool/ticked")
                Assert.Equal(listed + 1, Rows(main, "GridView").Count)

                ' The server list window carries the licence label, empty here.
                Press(main, "_secondButton")
                Dim list = WaitForm(Of InfoForm)()
                Assert.Equal("", OnUi(list, Function() list.GetListServersMenuItem().Text))
                OnUi(list, Sub() list.Close())
            End Sub)
    End Sub

    <Fact>
    Public Sub ServerEntryIsCheckedBeforeItIsSaved()
        Run(Sub(main)
                SetText(main, "_codeTextBox", "")
                SetText(main, "_nameTextBox", "")
                Press(main, "_firstButton")
                Assert.Equal("Please enter subnet mask and try again.", Answer(DialogResult.OK))
                Dim mask = Field(Of TextBox)(main, "_codeTextBox")
                SetText(main, "_codeTextBox", " 010.1.2.3 ")
                Raise(main, mask, "OnLeave", EventArgs.Empty)
                Assert.Equal("10.1.2.3", GetText(main, "_codeTextBox"))
                SetText(main, "_codeTextBox", "10.1.2.256")
                Raise(main, mask, "OnLeave", EventArgs.Empty)
                Assert.StartsWith("Invalid Ip address", Answer(DialogResult.OK))
                Press(main, "_firstButton")
                Assert.Equal("Please enter name of the server and try again.", Answer(DialogResult.OK))
                Assert.False(File.Exists(App & "/scheduledTool/10.1.2.256"))
            End Sub)
    End Sub

    <Fact>
    Public Sub DeviceReadNeedsAddressAndCommunity()
        Run(Sub(main)
                Dim title = OnUi(main, Function() main.Text)
                SetText(main, "_textBox11", "")
                Press(main, "_button03")
                Assert.Equal("_1055820470", Answer(DialogResult.OK))
                SetText(main, "_textBox11", "127.0.0.1")
                SetText(main, "_textBox13", "")
                Press(main, "_button03")
                Assert.Equal("_1055820355", Answer(DialogResult.OK))
                Assert.Equal(title, OnUi(main, Function() main.Text))
            End Sub)
    End Sub

    ''' <summary>
    ''' The read goes through 003's StartRead to the SNMP stand-in. Under the hidden-string stand-in the
    ''' readers' OIDs are texts such as _82412659 that SNMP can't send, so no printer is identified and the
    ''' form takes its own failed-read path: its message, the title back, the boxes left empty.
    ''' </summary>
    <Fact>
    Public Sub ReadingThePrinterRunsStartReadAndShowsTheFailedRead()
        Run(Sub(main)
                Dim title = OnUi(main, Function() main.Text)
                SetText(main, "_textBox11", "127.0.0.1")
                SetText(main, "_textBox13", "public")
                OnUi(main, Sub() Field(Of RadioButton)(main, "_optionRadio03").Checked = True)
                Press(main, "_button03")
                Assert.StartsWith("_1055820550", Answer(DialogResult.OK))
                Assert.Equal(title, OnUi(main, Function() main.Text))
                Assert.Equal("", GetText(main, "_textBox02"))
                Assert.Empty(Rows(main, "_grid02"))
            End Sub)
    End Sub

    <Fact>
    Public Sub SettingsAreRefusedWithoutTheLicenceLabel()
        Run(Sub(main)
                Assert.Equal("", GetText(main, "DetailLabel7"))
                Press(main, "_button05")
                Assert.Equal("_1055819197", Answer(DialogResult.OK))
                Assert.False(File.Exists(App & "_1055820214"))
            End Sub)
    End Sub

    <Fact>
    Public Sub OptionsOpenTheDeviceDefaultsOnlyForTheFifthMode()
        Run(Sub(main)
                Press(main, "_button06")
                Assert.Equal(0, OnUi(main, Function() Application.OpenForms.OfType(Of DevDefaultForm).Count()))
                OnUi(main, Sub() Field(Of RadioButton)(main, "_optionRadio07").Checked = True)
                Press(main, "_button06")
                Dim options = WaitForm(Of DevDefaultForm)()
                OnUi(options, Sub() options.Close())
            End Sub)
    End Sub

    <Fact>
    Public Sub ServicesReadNotAvailableAndRepairNeedsItsLibrary()
        Run(Sub(main)
                For Each label In {"ModeDetailLabel1", "ModeDetailLabel3", "Label21", "Label65", "lb_ads_scl", "lb_lanman_tss"}
                    Assert.Equal("No disponible", GetText(main, label))
                Next
                Assert.Equal("N/A", GetText(main, "ModeButton"))
                Press(main, "ModeButton")
                Assert.Equal("No se encontró libreria de acceso a servidor DPC.dll", Answer(DialogResult.OK))
            End Sub)
    End Sub

    <Fact>
    Public Sub NetworkPrinterFilesAreCheckedWrittenAndListed()
        Dim written = App & "_1055825744" & "192_1055820430168_10558204300_105582043010_10558204305_1055825830"
        File.Delete(written)
        Run(Sub(main)
                Assert.Equal({"10_10558204300_10558204300_10558204307|10_10558204300_10558204300_10558204303_1055825830"}, Rows(main, "DataGridView20").ToArray())
                Assert.False(OnUi(main, Function() Field(Of TextBox)(main, "txIP").Enabled))
                OnUi(main, Sub() Field(Of CheckBox)(main, "CheckBox13").Checked = True)
                Assert.True(OnUi(main, Function() Field(Of TextBox)(main, "txIP").Enabled))

                SetText(main, "TextBox12", "24:00")
                Raise(main, Field(Of TextBox)(main, "TextBox12"), "OnLeave", EventArgs.Empty)
                Assert.Equal("_1055825820", Answer(DialogResult.OK))
                SetText(main, "txIP", "192.168.0.256")
                Raise(main, Field(Of TextBox)(main, "txIP"), "OnLeave", EventArgs.Empty)
                Assert.Equal("_1055820434", Answer(DialogResult.OK))
                SetText(main, "txIP", "192.168.0.-1")
                Raise(main, Field(Of TextBox)(main, "txIP"), "OnLeave", EventArgs.Empty)
                Assert.Equal("_1055820434", Answer(DialogResult.OK))

                SetText(main, "txIP", "192.168.0.10")
                OnUi(main, Sub() Field(Of NumericUpDown)(main, "NumericUpDown17").Value = 5)
                Press(main, "Button15")
                Assert.Single(Rows(main, "DataGridView20"))
                Assert.Equal("_1055825732", File.ReadAllText(written))
            End Sub)
        File.Delete(written)
    End Sub

    <Fact>
    Public Sub ProxyTogglesEnableTheirControls()
        Run(Sub(main)
                Dim enabled = Function(name As String) OnUi(main, Function() Field(Of Control)(main, name).Enabled)
                Assert.False(enabled("TextBox26"))
                OnUi(main, Sub() Field(Of CheckBox)(main, "CheckBox27").Checked = True)
                Assert.True(enabled("TextBox26") AndAlso enabled("CheckBox30"))
                Assert.False(enabled("TextBox34"))
                OnUi(main, Sub() Field(Of CheckBox)(main, "CheckBox30").Checked = True)
                Assert.True(enabled("TextBox34") AndAlso enabled("TextBox31") AndAlso enabled("Button29"))
                OnUi(main, Sub() Field(Of CheckBox)(main, "CheckBox27").Checked = False)
                Assert.False(enabled("TextBox34") OrElse enabled("CheckBox30") OrElse enabled("TextBox26"))
                OnUi(main, Sub() Field(Of CheckBox)(main, "chkUSB").Checked = True)
                Assert.True(enabled("NumericUpDown10"))
            End Sub)
    End Sub

    <Fact>
    Public Sub HelpOpensAndReadmeOnlyWithItsFile()
        Run(Sub(main)
                Press(main, "_button10")
                Assert.Equal(0, OnUi(main, Function() Application.OpenForms.OfType(Of HelpForm).Count()))
                Press(main, "_button07")
                Dim help = WaitForm(Of HelpForm)()
                OnUi(help, Sub() help.Close())
            End Sub)
    End Sub

    <Fact>
    Public Sub AboutListsTheValidatedModelsAndTheLibraryVersion()
        Run(Sub(main)
                Press(main, "_button08")
                Dim about = WaitForm(Of PrinterModelsForm)()
                Assert.StartsWith("Versión Librería : ", GetText(about, "VersionLabel"))
                Assert.NotEmpty(Rows(about, "ModelsGrid"))
                OnUi(about, Sub() about.Close())
            End Sub)
    End Sub

    <Fact>
    Public Sub CredentialsAreSavedOnlyWhenTheShareAcceptsThem()
        Run(Sub(main)
                Dim open = Function() As CredentialsForm
                               Raise(main, Field(Of Button)(main, "_button11"), "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0))
                               Return WaitForm(Of CredentialsForm)()
                           End Function
                Dim form = open()
                SetText(form, "TxtSharePath", "\\127.0.0.1\docnet")
                SetText(form, "TxtUser", "docnet")
                SetText(form, "TxtPassword", "wrong")
                Press(form, "BtnTest")
                Assert.Equal("docnet: STATUS_LOGON_FAILURE", Answer(DialogResult.OK))
                Assert.False(File.Exists(App & "/DadosConexao.XML"))

                SetText(form, "TxtPassword", "docnet")
                Press(form, "BtnTest")
                Assert.Equal("Conexão realizada com sucesso.", Answer(DialogResult.OK))
                OnUi(form, Sub() form.Close())

                ' The next opening reads the saved file back.
                form = open()
                Assert.Equal({"\\127.0.0.1\docnet", "docnet", "docnet"}, {GetText(form, "TxtSharePath"), GetText(form, "TxtUser"), GetText(form, "TxtPassword")})
                OnUi(form, Sub() form.Close())
            End Sub)
    End Sub

    <Fact>
    Public Sub RestartStaysOpenWhenThePrinterNameAsksNone()
        Run(Sub(main)
                Press(main, "_button09")
                Assert.Equal("_1055824063", OnUi(main, Function() main.Text))
                Assert.True(OnUi(main, Function() main.Visible AndAlso Field(Of TabControl)(main, "MainTabControl").Enabled))
            End Sub)
    End Sub

    <Fact>
    Public Sub UninstallRunsNothingUnlessConfirmed()
        Run(Sub(main)
                Press(main, "btnDesinstalar")
                Assert.Equal("_1055824203", Answer(DialogResult.No))
                Assert.Equal("", GetText(main, "lblEstado"))
                Assert.True(OnUi(main, Function() Field(Of Button)(main, "btnDesinstalar").Visible))
            End Sub)
    End Sub

    <Fact>
    Public Sub UsersAreSplitIntoActiveAndInactive()
        Dim folder = App & "_1055824808"
        Directory.CreateDirectory(folder)
        File.WriteAllText(folder & "/_1055824734", "<_1055824714><a>ana</a><b>admin</b><c>t</c><d>d</d><e>_1055824758</e><f>l</f><g>pw</g></_1055824714>")
        Run(Sub(main)
                Raise(main, Field(Of TabPage)(main, "_tabPage08"), "OnEnter", EventArgs.Empty)
                Assert.Equal({"ana|pw|admin|t|d|l"}, Rows(main, "dgvUsers").ToArray())
                Assert.Empty(Rows(main, "dgvDActiv"))
                Assert.Equal("_10558247641_1055824656", GetText(main, "lNUsers"))
                Assert.Equal("_10558246400_1055824656", GetText(main, "lBUsers"))
            End Sub)
        File.Delete(folder & "/_1055824734")
    End Sub

    <Fact>
    Public Sub AdminFileNeedsSixFieldsAndKeepsPasswordsEncrypted()
        Run(Sub(main)
                Press(main, "_button13")
                Assert.Equal("_1055824696", Answer(DialogResult.OK))
                Assert.False(File.Exists(App & "_1055823291"))

                For Each box In {"txLugar", "txCentro", "txEDO", "txStdPerm", "txSPass", "txSItems", "txSysPass"}
                    SetText(main, box, box & "1")
                Next
                Press(main, "_button13")
                Assert.Equal("_1055823141" & My.Computer.Name & "_1055823423", Answer(DialogResult.OK))
                ' Then the settings are reloaded; none are saved here, so the reload reports it.
                Assert.StartsWith("_1055819359", Answer(DialogResult.OK))
            End Sub)
        Dim doc As New Xml.XmlDocument()
        doc.Load(App & "_1055823291")
        Dim values = doc.SelectSingleNode("_1055821642").ChildNodes.Cast(Of Xml.XmlNode).Select(Function(n) n.InnerText).ToArray()
        Assert.Equal({"txLugar1", "txCentro1", "txEDO1", "txStdPerm1"}, values.Take(4).ToArray())
        Assert.Equal("txSItems1", values(5))
        Assert.Equal("txSPass1", New Secret.Cripto().Decripta(My.Computer.Name, values(4)))
        Assert.Equal("txSysPass1", New Secret.Cripto().Decripta(My.Computer.Name, values(6)))
    End Sub
End Class
