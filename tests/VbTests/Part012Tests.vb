Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' Runs a WinForms program of the family from its own start on a thread of its own, and drives
''' its forms from the test thread: clicks, reads and the message boxes the code shows.
''' </summary>
Friend Module UiDriver
    Function StartProgram(ByVal program As Assembly) As Thread
        Dim ui As New Thread(Sub() program.EntryPoint.Invoke(Nothing, {New String() {}}))
        ui.SetApartmentState(ApartmentState.STA)
        ui.IsBackground = True
        ui.Start()
        Return ui
    End Function

    Function WaitForm(Of T As Form)() As T
        For i As Integer = 1 To 200
            For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                ' Mono shows the form before its Load runs; its is_loaded is set once Load has ended.
                If TypeOf f Is T AndAlso f.IsHandleCreated AndAlso f.Visible AndAlso CBool(GetType(Form).GetField("is_loaded", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)) Then
                    Return CType(f, T)
                End If
            Next
            Thread.Sleep(50)
        Next
        Throw New TimeoutException("no open " & GetType(T).Name)
    End Function

    ''' <summary>Waits until a check on the form's thread holds.</summary>
    Sub WaitUntil(ByVal f As Form, ByVal check As Func(Of Boolean))
        For i As Integer = 1 To 200
            If OnUi(f, check) Then Exit Sub
            Thread.Sleep(50)
        Next
        Throw New TimeoutException("condition not met")
    End Sub

    ''' <summary>Closes what a test left open (of one program, when given; message boxes first) and waits for its thread.</summary>
    Sub CloseAll(ByVal ui As Thread, Optional ByVal program As Assembly = Nothing)
        For Each f As Form In Application.OpenForms.Cast(Of Form).Reverse().ToArray()
            If program Is Nothing OrElse f.GetType().Assembly Is program OrElse f.GetType().Name = "MessageBoxForm" Then
                Try
                    f.Invoke(New Action(Sub() f.Close()))
                Catch
                End Try
            End If
        Next
        If ui IsNot Nothing Then ui.Join(10000)
    End Sub

    Function Ctl(Of T As Control)(ByVal f As Form, ByVal name As String) As T
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    Function OnUi(Of R)(ByVal f As Form, ByVal read As Func(Of R)) As R
        Return CType(f.Invoke(read), R)
    End Function

    Sub OnUi(ByVal f As Form, ByVal act As Action)
        f.Invoke(act)
    End Sub

    Private ReadOnly Clicks As New Dictionary(Of Form, IAsyncResult)

    ''' <summary>Clicks without waiting, since the handler may show a modal box.</summary>
    Sub Click(ByVal f As Form, ByVal name As String)
        Settle(f)
        SyncLock Clicks
            Clicks(f) = f.BeginInvoke(New Action(Sub() Ctl(Of Button)(f, name).PerformClick()))
        End SyncLock
    End Sub

    ''' <summary>Waits until the last click on the form has run to its end (its boxes closed).</summary>
    Sub Settle(ByVal f As Form)
        Dim last As IAsyncResult = Nothing
        SyncLock Clicks
            Clicks.TryGetValue(f, last)
        End SyncLock
        If last IsNot Nothing AndAlso Not last.AsyncWaitHandle.WaitOne(10000) Then Throw New TimeoutException("click still running")
    End Sub

    ''' <summary>Waits for the next message box, closes it and gives its text.</summary>
    Function NextBox(Optional ByVal seconds As Integer = 20) As String
        For i As Integer = 1 To seconds * 20
            For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible Then
                    Dim text As String = CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                    f.Invoke(New Action(Sub() f.Close()))
                    Return text
                End If
            Next
            Thread.Sleep(50)
        Next
        Throw New TimeoutException("no message box")
    End Function
End Module

''' <summary>
''' 012_CyviTor from its start (My.Application, main form frm_Main) against the slapd stand-in
''' (stubs/slapd/start.sh, ldap://127.0.0.1:3389), with its settings in CONFIG.xml and LDAP.xml.
''' </summary>
<Collection("WinForms programs")>
Public Class Part012Tests
    Implements IDisposable
    Private Ui As Thread
    Private ReadOnly App As String = IO.Path.GetDirectoryName(GetType(CyviTor.frm_Main).Assembly.Location)
    Private Const Titulo As String = "DOC|PJA - Active Directory Sync"

    Public Sub New()
        IO.File.WriteAllText(App & "/CONFIG.xml", "<INFO><REVENDA>R1</REVENDA><CLIENTE>C1</CLIENTE></INFO>")
        Dim senha As String = New Secret.Cripto().Encripta("Senha123")
        IO.File.WriteAllText(App & "/LDAP.xml", "<LDAP><SERVER>127.0.0.1:3389</SERVER><USER>EXAMPLE\syncadmin</USER><PSW>" & senha & "</PSW>" &
                             "<SCHEDULE>5</SCHEDULE><ATRIBNOME>displayName</ATRIBNOME><ATRIBMAIL>mail</ATRIBMAIL><ATRIBCC>canonicalName</ATRIBCC></LDAP>")
    End Sub

    Private Function Start() As CyviTor.frm_Main
        Ui = StartProgram(GetType(CyviTor.frm_Main).Assembly)
        Return WaitForm(Of CyviTor.frm_Main)()
    End Function

    Private Sub Finish(ByVal main As CyviTor.frm_Main)
        Settle(main)
        OnUi(main, Sub() main.Close())
        Assert.True(Ui.Join(10000))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll(Ui, GetType(CyviTor.frm_Main).Assembly)
    End Sub

    Private Sub SetText(ByVal main As Form, ByVal name As String, ByVal text As String)
        OnUi(main, Sub() Ctl(Of TextBox)(main, name).Text = text)
    End Sub

    <Fact>
    Public Sub StartLoadsTheSavedSettingsAndTheServiceState()
        Dim main = Start()
        Assert.Equal("127.0.0.1:3389", OnUi(main, Function() Ctl(Of TextBox)(main, "txt_Server").Text))
        Assert.Equal("EXAMPLE\syncadmin", OnUi(main, Function() Ctl(Of TextBox)(main, "txt_User").Text))
        Assert.Equal("Senha123", OnUi(main, Function() Ctl(Of TextBox)(main, "txt_Senha").Text))
        Assert.Equal("05:00", OnUi(main, Function() Ctl(Of ComboBox)(main, "cmd_Schedule").Text))
        Assert.Equal("displayName", OnUi(main, Function() Ctl(Of TextBox)(main, "txt_AtribName").Text))
        Assert.True(OnUi(main, Function() Ctl(Of CheckBox)(main, "chk_OU").Checked))
        ' ServiceController throws on Mono: the code's own catch reports the service as not installed.
        Assert.Equal(Titulo & " [Serviço não instalado]", OnUi(main, Function() main.Text))
        Assert.Equal("Ativar Serviço", OnUi(main, Function() Ctl(Of Button)(main, "cmd_Ativar").Text))
        Finish(main)
    End Sub

    <Fact>
    Public Sub StartWithoutClientOrConfigShowsWhyAndCloses()
        IO.File.WriteAllText(App & "/CONFIG.xml", "<INFO><REVENDA>R1</REVENDA><CLIENTE></CLIENTE></INFO>")
        Ui = StartProgram(GetType(CyviTor.frm_Main).Assembly)
        Assert.StartsWith("Não foi identificado informação de Parceiro e Cliente.", NextBox())
        Assert.True(Ui.Join(10000))

        IO.File.Delete(App & "/CONFIG.xml")
        Ui = StartProgram(GetType(CyviTor.frm_Main).Assembly)
        Assert.Equal("Voce deve executar a configuração principal do DOC|MPS Agent.", NextBox())
        Assert.True(Ui.Join(10000))
    End Sub

    <Fact>
    Public Sub TestConnectionBindsWithTheLoginNameAndReportsFailures()
        Dim main = Start()
        Click(main, "cmd_TestConn")
        Assert.Equal("Conexao efetuada com sucesso!", NextBox())

        SetText(main, "txt_Senha", "errada")
        Click(main, "cmd_TestConn")
        Assert.EndsWith("Invalid Credentials", NextBox())

        SetText(main, "txt_User", "ninguem")
        Click(main, "cmd_TestConn")
        Assert.StartsWith("Falha na conexão com o servidor LDAP!", NextBox())

        SetText(main, "txt_Server", "127.0.0.1:3390")
        Click(main, "cmd_TestConn")
        Assert.StartsWith("Falha na conexão com o servidor LDAP!", NextBox())

        SetText(main, "txt_Server", " ")
        Click(main, "cmd_TestConn")
        Assert.Equal("Informe o servidor LDAP!", NextBox())
        Finish(main)
    End Sub

    <Fact>
    Public Sub PreviewListsTheDirectoryUsersOrClosesOnAFailedSignIn()
        Dim main = Start()
        Click(main, "cmd_Preview")
        Dim preview = WaitForm(Of CyviTor.FormPreview)()
        Dim grid = Ctl(Of DataGridView)(preview, "grid_Ldap_View")
        WaitUntil(preview, Function() grid.Rows.Count > 0)
        Dim linhas = OnUi(preview, Function() grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value))).ToList())
        Assert.Equal({"samaccountname", "displayName", "mail", "canonicalName"}, OnUi(preview, Function() grid.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.HeaderText).ToArray()))
        Assert.Equal(3, linhas.Count)
        Assert.Contains("jsilva|Joao Silva|jsilva@example.com|example.com/Users/Joao Silva", linhas)
        OnUi(preview, Sub() preview.Close())

        SetText(main, "txt_Senha", "errada")
        Click(main, "cmd_Preview")
        Assert.EndsWith("Invalid Credentials", NextBox())
        WaitUntil(main, Function() Not Application.OpenForms.OfType(Of CyviTor.FormPreview).Any(Function(f) f.Visible))
        Finish(main)
    End Sub

    <Fact>
    Public Sub RunNowWritesTheUsersFileOfPartnerAndClient()
        Dim main = Start()
        OnUi(main, Sub() Ctl(Of CheckBox)(main, "chk_OU").Checked = False)
        SetText(main, "txt_AtribCC", "departmentNumber")
        Click(main, "cmd_ExecNow")
        Dim texto = NextBox().Split(Chr(13))
        Assert.Equal({"Arquivo de usuários gerado com sucesso!", "Usuários: 3"}, texto.Take(2).ToArray())
        Assert.EndsWith("R1_C1_USERS.csv", texto(2))
        Dim linhas = IO.File.ReadAllLines(texto(2))
        Assert.Equal("samaccountname;displayName;mail;departmentNumber", linhas(0))
        Assert.Contains("msouza;Maria Souza;msouza@example.com;Compras", linhas)
        Assert.Equal(4, linhas.Length)

        SetText(main, "txt_Senha", "errada")
        Click(main, "cmd_ExecNow")
        Assert.StartsWith("Falha ao gerar arquivo de usuários!", NextBox())
        Finish(main)
    End Sub

    <Fact>
    Public Sub SaveWritesTheSettingsThatTheNextStartReads()
        Dim main = Start()
        SetText(main, "txt_Server", "localhost:3389")
        SetText(main, "txt_Senha", "Outra456")
        SetText(main, "txt_AtribCC", "departmentNumber")
        OnUi(main, Sub() Ctl(Of CheckBox)(main, "chk_OU").Checked = False)
        OnUi(main, Sub() Ctl(Of ComboBox)(main, "cmd_Schedule").SelectedIndex = 23)
        Click(main, "cmd_Save")
        Assert.Equal("Configuração salva com sucesso!!", NextBox())
        Finish(main)
        Ui = Nothing

        Dim xml As New Xml.XmlDocument
        xml.Load(App & "/LDAP.xml")
        Assert.Equal("localhost:3389", xml.SelectSingleNode("LDAP/SERVER").InnerText)
        Assert.NotEqual("Outra456", xml.SelectSingleNode("LDAP/PSW").InnerText)
        Assert.Equal("23", xml.SelectSingleNode("LDAP/SCHEDULE").InnerText)

        main = Start()
        Assert.Equal("Outra456", OnUi(main, Function() Ctl(Of TextBox)(main, "txt_Senha").Text))
        Assert.Equal("23:00", OnUi(main, Function() Ctl(Of ComboBox)(main, "cmd_Schedule").Text))
        Assert.Equal("departmentNumber", OnUi(main, Function() Ctl(Of TextBox)(main, "txt_AtribCC").Text))
        Assert.False(OnUi(main, Function() Ctl(Of CheckBox)(main, "chk_OU").Checked))

        SetText(main, "txt_User", "")
        Click(main, "cmd_Save")
        Assert.Equal("Informe o usuário e senha de conexão!", NextBox())
        Finish(main)
    End Sub

    <Fact>
    Public Sub ActivateServiceEndsInTheCodesOwnFailureOnMono()
        Dim main = Start()
        Click(main, "cmd_Ativar")
        Assert.StartsWith("Falha na instalação do serviço.", NextBox())
        Assert.StartsWith("Não foi possível ativar o serviço.", NextBox())
        Assert.Equal("Ativar Serviço", OnUi(main, Function() Ctl(Of Button)(main, "cmd_Ativar").Text))
        Finish(main)
    End Sub
End Class
