Imports System.Reflection
Imports System.Windows.Forms
Imports Search = TorneRoSearchPrinters.TorneRoSearchPrinters

''' <summary>
''' 010_TorneRoSearchPrinters started once from its own start (My.Application, main form
''' TorneRoSearchPrinters): its single-instance mutex ends a second start, and closing it runs End,
''' so every test drives this one instance.
''' </summary>
Public Class Program010
    Implements IDisposable
    Public ReadOnly App As String = IO.Path.GetDirectoryName(GetType(Search).Assembly.Location)
    ''' <summary>Where 003's Debug writes its trace (the exe's folder once installed).</summary>
    Public ReadOnly LogDir As String = IO.Path.GetDirectoryName(GetType(Printers.Debug).Assembly.Location)
    Public ReadOnly Main As Search
    Public ReadOnly ConfigAtStart As String
    Public ReadOnly ComboAtStart As String()

    Public Sub New()
        IO.File.WriteAllText(App & "/CONFIG.xml", "<INFO><REVENDA>R1</REVENDA><CLIENTE>C1</CLIENTE></INFO>")
        IO.File.Delete(App & "/SearchConfig.xml")
        IO.Directory.CreateDirectory(App & "/Base/SubNet")
        For Each f In IO.Directory.GetFiles(App & "/Base/SubNet")
            IO.File.Delete(f)
        Next
        IO.File.WriteAllText(App & "/Base/SubNet/127.0.0.1.3.subnet", "")
        StartProgram(GetType(Search).Assembly)
        Main = WaitForm(Of Search)()
        WaitUntil(Main, Function() Ctl(Of ComboBox)(Main, "cmb_Search").SelectedIndex = 0)
        ConfigAtStart = IO.File.ReadAllText(App & "/SearchConfig.xml")
        ComboAtStart = OnUi(Main, Function() Ctl(Of ComboBox)(Main, "cmb_Search").Items.Cast(Of Object).Select(Function(i) i.ToString).ToArray())
    End Sub

    ''' <summary>Closes the form without its End, which would end the test run too.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dim fim = [Delegate].CreateDelegate(GetType(FormClosedEventHandler), Main, "TorneRoSearchPrinters_FormClosed")
        OnUi(Main, Sub()
                       RemoveHandler Main.FormClosed, CType(fim, FormClosedEventHandler)
                       Main.Close()
                   End Sub)
    End Sub
End Class

<Collection("WinForms programs")>
Public Class Part010Tests
    Implements IClassFixture(Of Program010)
    Private ReadOnly P As Program010
    Private ReadOnly Main As Search

    Public Sub New(ByVal program As Program010)
        P = program
        Main = program.Main
    End Sub

    Private Function Label(ByVal name As String) As String
        Return OnUi(Main, Function() Ctl(Of Control)(Main, name).Text)
    End Function

    Private Function Listed() As String()
        Return OnUi(Main, Function() Ctl(Of ListBox)(Main, "lstRangeLido").Items.Cast(Of Object).Select(Function(i) i.ToString).ToArray())
    End Function

    Private Sub Choose(ByVal index As Integer)
        Tab(0)
        OnUi(Main, Sub() Ctl(Of ComboBox)(Main, "cmb_Search").SelectedIndex = index)
    End Sub

    Private Sub Tab(ByVal index As Integer)
        OnUi(Main, Sub() Ctl(Of TabControl)(Main, "TabControl1").SelectedIndex = index)
    End Sub

    <Fact>
    Public Sub StartWritesTheDefaultSearchSettingsAndListsTheSubnets()
        Dim xml As New Xml.XmlDocument
        xml.LoadXml(P.ConfigAtStart)
        Assert.Equal({"True", "500", "True", "150", "public"}, xml.SelectSingleNode("CONFIG").ChildNodes.Cast(Of Xml.XmlNode).Select(Function(n) n.InnerText).ToArray())
        Assert.Equal({"Todas as sub-redes cadastradas", "Todos os endereços da base", "127.0.0.1.3"}, P.ComboAtStart)
        Assert.Equal("DOC|MPS Search Printers", OnUi(Main, Function() Main.Text))
    End Sub

    <Fact>
    Public Sub SearchWalksEverySubnetOrTheChosenOne()
        Choose(0)
        Click(Main, "cmdBuscar")
        Assert.Equal("Concluído!", NextBox())
        Assert.Equal("LENDO SUBNET 1/1", Label("lblSubNet"))
        Assert.Equal("127.0.0.1 > 3", Label("lblSNetAtual"))
        Assert.Equal("127.0.0.3", Label("lblEndereco"))
        ' 003's search answers "" here for every address (under the hidden-string stand-in its settings
        ' and reply names are "_" and digits), so nothing is listed.
        Assert.Empty(Listed())
        Assert.Equal("0", Label("lblDevCount"))

        Choose(2)
        Click(Main, "cmdBuscar")
        Assert.Equal("Concluído!", NextBox())
        Assert.Equal("LENDO SUBNET 127.0.0.1.3", Label("lblSubNet"))
        Assert.Equal("127.0.0.3", Label("lblEndereco"))
        Settle(Main)
        Assert.True(OnUi(Main, Function() Ctl(Of Button)(Main, "cmdBuscar").Enabled))

        ' A subnet file name without five parts is reported, and the other subnets are still read.
        IO.File.WriteAllText(P.App & "/Base/SubNet/127.0.0.subnet", "")
        Try
            Choose(0)
            Click(Main, "cmdBuscar")
            Assert.StartsWith("Erro ao ler sub-rede 127.0.0" & vbCr, NextBox())
            Assert.Equal("Concluído!", NextBox())
        Finally
            IO.File.Delete(P.App & "/Base/SubNet/127.0.0.subnet")
        End Try
    End Sub

    ''' <summary>Base holds 127.0.0.1 to 127.0.0.3, with the BASEFULL trace switched on and empty.</summary>
    Private Function BaseTrace() As String
        For Each f In IO.Directory.GetFiles(P.App & "/Base")
            IO.File.Delete(f)
        Next
        For i As Integer = 1 To 3
            IO.File.WriteAllText(P.App & "/Base/127.0.0." & i, "")
        Next
        IO.File.WriteAllText(P.LogDir & "/LogConfig.ini", "")
        IO.File.Delete(P.LogDir & "/Log/BASEFULL_Trace.log")
        Choose(1)
        Return P.LogDir & "/Log/BASEFULL_Trace.log"
    End Function

    <Fact>
    Public Sub BaseSearchQueriesEachStoredAddressAndTracesIt()
        Dim arquivo = BaseTrace()
        Click(Main, "cmdBuscar")
        Assert.Equal("Concluído!", NextBox())
        Assert.Equal("127.0.0.3", Label("lblEndereco"))
        Click(Main, "cmdBuscar")
        Assert.Equal("Concluído!", NextBox())
        Dim trace = IO.File.ReadAllLines(arquivo).Select(Function(l) l.Substring(l.IndexOf("|") + 1)).ToArray()
        ' The header is written once, by the first search.
        Assert.Equal("ID;ENDERECO;PING;RETORNO", trace(0))
        Assert.Matches("^\d{4}-\d\d-\d\d \d\d:\d\d;127\.0\.0\.1;;$", trace(1))
        Assert.EndsWith(";127.0.0.3;;", trace(3))
        Assert.EndsWith(";127.0.0.3;;", trace(6))
        Assert.Equal(7, trace.Length)
    End Sub

    <Fact>
    Public Sub StopEndsTheSearchBeforeTheNextAddress()
        Dim arquivo = BaseTrace()
        Click(Main, "cmdBuscar")
        ' Queued behind BUSCAR, so PARAR runs at the search's first DoEvents.
        Main.BeginInvoke(New Action(Sub() Ctl(Of Button)(Main, "Button1").PerformClick()))
        Assert.Equal("Concluído!", NextBox())
        Assert.InRange(IO.File.ReadAllLines(arquivo).Length, 1, 3)
        Assert.Equal("0.0.0.0", Label("lblEndereco"))
    End Sub

    <Fact>
    Public Sub ImportCreatesADeviceFileForEachNewAddress()
        IO.File.WriteAllText(P.App & "/Base/127.0.0.9", "guardado")
        IO.File.Delete(P.App & "/Base/127.0.0.8")
        Dim lista As String = P.App & "/lista.csv"
        IO.File.WriteAllLines(lista, {"127.0.0.8", "127.0.0.9"})
        Tab(1)
        Click(Main, "cmd_ImportEnderecos")
        Dim dialogo = CType(GetType(Search).GetProperty("LocateFileImport", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Main), FileDialog)
        Dim janela = CType(GetType(CommonDialog).GetField("form", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialogo), Form)
        WaitUntil(Main, Function() janela.Visible)
        Assert.Equal(P.App & "\Import", dialogo.InitialDirectory)
        OnUi(janela, Sub()
                         CType(GetType(FileDialog).GetField("fileNameComboBox", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialogo), ComboBox).Text = lista
                         CType(GetType(FileDialog).GetField("openSaveButton", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialogo), Button).PerformClick()
                     End Sub)
        Assert.Equal("Importação efetuada com sucesso!" & vbCr & "Endereços Importados: 2", NextBox())
        Dim xml As New Xml.XmlDocument
        xml.Load(P.App & "/Base/127.0.0.8")
        Assert.Equal({"127.0.0.8", "public", "", "", "", "", ""}, xml.SelectSingleNode("INFO").ChildNodes.Cast(Of Xml.XmlNode).Select(Function(n) n.InnerText).ToArray())
        Assert.Equal("guardado", IO.File.ReadAllText(P.App & "/Base/127.0.0.9"))
        Assert.True(IO.Directory.Exists(P.App & "/Import"))
    End Sub

    <Fact>
    Public Sub SaveRewritesTheSearchSettingsUnlessTheCommunityIsEmpty()
        Tab(2)
        OnUi(Main, Sub()
                       Ctl(Of CheckBox)(Main, "chk_UsePing").Checked = False
                       Ctl(Of NumericUpDown)(Main, "num_RawTimeOut").Value = 900
                       Ctl(Of TextBox)(Main, "txt_DefaultComm").Text = "privada"
                   End Sub)
        Click(Main, "cmd_saveConfig")
        Assert.Equal("Configurações salvas com sucesso!", NextBox())
        Dim xml As New Xml.XmlDocument
        xml.Load(P.App & "/SearchConfig.xml")
        Assert.Equal({"False", "500", "True", "900", "privada"}, xml.SelectSingleNode("CONFIG").ChildNodes.Cast(Of Xml.XmlNode).Select(Function(n) n.InnerText).ToArray())

        OnUi(Main, Sub() Ctl(Of TextBox)(Main, "txt_DefaultComm").Text = "  ")
        Click(Main, "cmd_saveConfig")
        Assert.Equal("Informe uma comunidade SNMP padrão!", NextBox())
        Assert.Contains("<DEFAULT_COMMUNITY>privada</DEFAULT_COMMUNITY>", IO.File.ReadAllText(P.App & "/SearchConfig.xml"))
    End Sub
End Class
