Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Xml

''' <summary>
''' 004_My (ScheduledTransfers) from its start (My.Application, main form MainForm), driven through
''' the controls that MainForm's InitializeComponent creates and wires. The device read goes to the
''' SNMP printer stand-in (stubs/snmpd/start.sh), the share test to the samba stand-in
''' (stubs/samba/start.sh, \\127.0.0.1\docnet). Hidden strings read as "_" and their id.
''' </summary>
<Collection("WinForms programs")>
Public Class Part004Tests
    Private ReadOnly App As String = Path.GetDirectoryName(GetType(MainForm).Assembly.Location)

    Public Sub New()
        If Directory.Exists(App & "/scheduledTool") Then Directory.Delete(App & "/scheduledTool", True)
        For Each leftover In {App & "/DadosConexao.XML", App & "_1055823291"}
            File.Delete(leftover)
        Next
    End Sub

    Private Function Start() As MainForm
        StartProgram(GetType(MainForm).Assembly)
        Return WaitForm(Of MainForm)()
    End Function

    ''' <summary>A control of MainForm (or another form) by the name the code gives it.</summary>
    Private Shared Function Field(Of T)(ByVal f As Form, ByVal name As String) As T
        Return CType(f.GetType().GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), T)
    End Function

    ''' <summary>Raises a control's event through its On... method, on the form's thread, without waiting.</summary>
    Private Shared Sub Raise(ByVal f As Form, ByVal c As Control, ByVal onEvent As String, ByVal e As EventArgs)
        Dim method = c.GetType().GetMethod(onEvent, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType()}, Nothing)
        f.BeginInvoke(New Action(Sub() method.Invoke(c, {e})))
    End Sub

    Private Shared Sub Press(ByVal f As Form, ByVal name As String)
        f.BeginInvoke(New Action(Sub() Field(Of Button)(f, name).PerformClick()))
    End Sub

    ''' <summary>Waits for the next message box, answers it and gives its text.</summary>
    Private Shared Function Answer(ByVal result As DialogResult) As String
        For i As Integer = 1 To 400
            For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible Then
                    Dim text As String = CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                    f.Invoke(New Action(Sub() f.DialogResult = result))
                    Return text
                End If
            Next
            Threading.Thread.Sleep(50)
        Next
        Throw New TimeoutException("no message box")
    End Function

    Private Shared Function Rows(ByVal main As Form, ByVal grid As DataGridView) As List(Of String)
        Return OnUi(main, Function() grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value))).ToList())
    End Function

    Private Sub WriteServer(ByVal name As String, ByVal heartbeat As String)
        File.WriteAllText(App & "/scheduledTool/" & name, "<TorneRoPrinter><ServerName>" & name & "</ServerName><SubnetMask>m</SubnetMask><ServerType>MPS</ServerType><ServerCustomer/><LocalSPRPath/><LastRecievedRV/><Destination>" & heartbeat & "</Destination></TorneRoPrinter>")
    End Sub

    <Fact>
    Public Sub StartOpensMainFormWhoseLoadPreparesFoldersRegistryAndScreen()
        Dim main = Start()
        Assert.True(Directory.Exists(App & "/scheduledTool/RemoteMailserver"))
        Assert.Equal("1.41.4.2013", Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\TorneRo_ScheduledTransfers", "Version", Nothing))
        Assert.StartsWith("Scheduled Transfers ( Beta Version: ", OnUi(main, Function() main.Text))
        Assert.Equal(Environment.MachineName, OnUi(main, Function() Field(Of ToolStripStatusLabel)(main, "_statusLabel03").Text))
        Assert.Equal("Known servers (0", OnUi(main, Function() Field(Of ToolStripStatusLabel)(main, "_statusMessageLabel").Text))
        ' The two integrity tabs are removed; the default selection is item 20 of the list.
        Assert.Equal(0, OnUi(main, Function() Field(Of TabControl)(main, "_subTabControl").TabCount))
        Assert.Equal(20, OnUi(main, Function() Field(Of ComboBox)(main, "_comboBox01").SelectedIndex))
        OnUi(main, Sub() main.Close())
    End Sub

    <Fact>
    Public Sub ServersAreListedColouredByHeartbeatSavedAndDeleted()
        Directory.CreateDirectory(App & "/scheduledTool")
        WriteServer("late", DateTime.Now.AddMinutes(-31).ToString())
        WriteServer("recent", DateTime.Now.AddMinutes(-30).ToString())
        WriteServer("undated", "no date")
        Dim main = Start()
        Dim grid = Field(Of DataGridView)(main, "GridView")
        Dim colours = OnUi(main, Function() grid.Rows.Cast(Of DataGridViewRow).ToDictionary(Function(r) CStr(r.Cells(0).Value), Function(r) r.DefaultCellStyle.BackColor))
        Assert.Equal(Drawing.Color.Tomato, colours("late"))
        Assert.Equal(Drawing.Color.LightSkyBlue, colours("recent"))
        Assert.Equal(Drawing.Color.LightGray, colours("undated"))
        Assert.Equal("Known servers (3", OnUi(main, Function() Field(Of ToolStripStatusLabel)(main, "_statusMessageLabel").Text))

        OnUi(main, Sub()
                       Field(Of TextBox)(main, "_codeTextBox").Text = "10.0.0.9"
                       Field(Of TextBox)(main, "_nameTextBox").Text = "srv9"
                       Field(Of RadioButton)(main, "_firstOptionRadio").Checked = True
                   End Sub)
        Press(main, "_firstButton")
        Assert.Contains("10.0.0.9|srv9|MPS||||", Rows(main, grid))
        Assert.True(File.Exists(App & "/scheduledTool/10.0.0.9"))

        Dim row = Rows(main, grid).IndexOf("10.0.0.9|srv9|MPS||||")
        Raise(main, grid, "OnCellClick", New DataGridViewCellEventArgs(0, row))
        Press(main, "_button04")
        Assert.Equal("    Desea eliminar 10.0.0.9    ", Answer(DialogResult.Yes))
        Assert.Equal(3, OnUi(main, Function() grid.Rows.Count))
        Assert.False(File.Exists(App & "/scheduledTool/10.0.0.9"))
        OnUi(main, Sub() main.Close())
    End Sub
End Class
