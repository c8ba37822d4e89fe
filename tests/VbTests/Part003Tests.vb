Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Xml
Imports Printers

''' <summary>
''' 003_Printers through GetData, Debug and FileCrypto as 004, 007 and 010 call them, against the
''' printer stand-in (snmpd on 127.0.0.1:161, started by stubs/snmpd/start.sh) and files beside the
''' test host. Under the hidden-string stand-in the folders and XML names are "_" and digits.
''' </summary>
Public Class Part003Tests

    ' GetData's My.Application.Info.DirectoryPath: the folder its own assembly runs from.
    Private ReadOnly App As String = Path.GetDirectoryName(GetType(GetData).Assembly.Location)

    Private Function ErrorLog() As String
        Dim caminho = App & "\LogError\log_error.txt"
        Return If(File.Exists(caminho), File.ReadAllText(caminho), "")
    End Function

    ' Reads a file written by GetData.Cypher (AES key and IV derived as Cypher derives them).
    Private Shared Function Decifra(ByVal texto As String) As String
        Dim pdb As New Rfc2898DeriveBytes("<INVENTORY_KEY_PLACEHOLDER>", Text.Encoding.ASCII.GetBytes("<SALT_PLACEHOLDER>"))
        Dim aes As New RijndaelManaged With {.Key = pdb.GetBytes(16), .IV = pdb.GetBytes(16)}
        Dim dados = Convert.FromBase64String(texto)
        Return New Text.UnicodeEncoding().GetString(aes.CreateDecryptor().TransformFinalBlock(dados, 0, dados.Length))
    End Function

    ' Runs a per-model reader as PollPrinter calls it (address, community, version, flag) against
    ' the snmpd stand-in on 127.0.0.1, and returns the GetData it filled.
    Private Shared Function LePor(ByVal leitor As String, ByVal versao As String) As GetData
        Dim leitura As New GetData
        GetType(GetData).GetMethod(leitor, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, {GetType(String), GetType(String), GetType(String), GetType(Boolean)}, Nothing).Invoke(leitura, {"127.0.0.1", "public", versao, False})
        Return leitura
    End Function

    Private Shared Function Linhas(ByVal leitura As GetData, ByVal lista As String) As ArrayList
        Return CType(GetType(GetData).GetField(lista, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(leitura), ArrayList)
    End Function

    <Fact>
    Public Sub StartReadReachesThePrinterAndLeavesPjaWhenNoModelIsRead()
        Dim leitura As New GetData
        Dim antes = ErrorLog().Length

        ' As 007's SnmpCom calls it. The printer's sysName (LP-100) is no model id, so PollDevice
        ' hands it to its default reader, which marks DeviceHomolog and then fails on hidden OIDs.
        leitura.StartRead("127.0.0.1", "public", "VER.2", False, "2D3L3T3", "2D3L3T3")
        Assert.Equal("PJA", leitura.PJA_Modelo)
        Assert.Equal("PJA", leitura.PJA_Serial)
        Assert.Equal("_82439327", leitura.DeviceHomolog)
        Assert.Equal("", leitura.ArquivoInventario)
        Assert.Empty(leitura.CounterList)
        Assert.NotNull(leitura.Eventos)
        Assert.Contains("127.0.0.1", ErrorLog().Substring(antes))

        ' A read closes every UDP socket it opened, answered (127.0.0.1) or timed out.
        GC.Collect()
        GC.WaitForPendingFinalizers()
        Dim abertos = Directory.GetFileSystemEntries("/proc/self/fd").Length
        leitura.StartRead("127.0.0.1", "public", "VER.2", False, "2D3L3T3", "2D3L3T3")

        ' Nothing answers on this address: the sysName read times out into PollDevice's log entry.
        leitura.DeviceHomolog = Nothing
        antes = ErrorLog().Length
        leitura.StartRead("127.0.0.2", "public", "_82414568", False, "", "")
        Assert.True(Directory.GetFileSystemEntries("/proc/self/fd").Length <= abertos)
        Assert.Equal("PJA", leitura.PJA_Modelo)
        Assert.Null(leitura.DeviceHomolog)
        Assert.Contains("127.0.0.2", ErrorLog().Substring(antes))
    End Sub

    <Fact>
    Public Sub InfoLibraryListsTheSupportedModelsOnceAndSorted()
        Dim leitura As New GetData
        leitura.InfoLibrary()
        leitura.InfoLibrary()
        Dim modelos = leitura.ModelosValidados.Cast(Of String).ToList()
        Assert.Contains("_82412928", modelos)
        Assert.Equal(132, modelos.Count)
        Assert.Equal(modelos.OrderBy(Function(m) m, StringComparer.CurrentCulture).ToList(), modelos)
    End Sub

    <Fact>
    Public Sub SearchNewNetworkPrinterAnswersForALivePrinterAndNotForAnAddressWithoutPrintPort()
        Dim leitura As New GetData
        ' Search settings as 010 leaves them (ping 500 ms, port probe 150 ms) with the printer's
        ' community, and the account file the search reads (the project ships none; without it the
        ' search answers "").
        leitura.CreateSearchConfigFile(True, 500, True, 150, True, 150, "public")
        Dim conta As New XmlDocument
        conta.LoadXml("<_82414402><_82414336>conta</_82414336><_82414846>chave</_82414846></_82414402>")
        conta.Save(App & "_82561145")

        Dim porta As TcpListener = Nothing
        Try
            Try
                porta = New TcpListener(IPAddress.Loopback, 9100)
                porta.Start()
            Catch ex As SocketException
                porta = Nothing ' the PJL printer stand-in already listens on 9100
            End Try
            ' The answer's format is a hidden string without placeholders.
            Assert.Equal("_82561131", leitura.SearchNewNetworkPrinter("127.0.0.1"))
            Assert.Equal("PJA", leitura.PJA_Modelo)
            ' 127.0.0.2 answers ping but has neither 9100 nor 515 open.
            Assert.Equal("", leitura.SearchNewNetworkPrinter("127.0.0.2"))
        Finally
            If porta IsNot Nothing Then porta.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub TraceLogWritesOnlyWhileLogConfigExistsAndSplErrorAlways()
        Dim registro As New Printers.Debug
        Dim trace = App & "\Log\P003_Trace.log"
        Dim erro = App & "\Log\ERR_SPL_P003SN.log"
        File.Delete(trace)
        File.Delete(erro)
        File.Delete(App & "\LogConfig.ini")

        registro.TraceLog("P003", "antes")
        Assert.False(File.Exists(trace))
        registro.SPL_Error("P003SN", "falha")
        Assert.EndsWith("|falha", File.ReadAllLines(erro).Single())

        File.WriteAllText(App & "\LogConfig.ini", "")
        Try
            registro.TraceLog("P003", "inicio")
            registro.TraceLogExt("P003", "servico")
            Dim linhas = File.ReadAllLines(trace)
            Assert.Equal(2, linhas.Length)
            Assert.EndsWith("|inicio", linhas(0))
            Assert.EndsWith("|servico", linhas(1))
        Finally
            File.Delete(App & "\LogConfig.ini")
        End Try
    End Sub

    <Fact>
    Public Sub GetSnmpVersionFindsVersion2Or1AndWritesTheProfileThatCarregaPerfilReads()
        Dim leitura As New GetData
        File.Delete(App & "_82561624")
        Dim perfil As New SnmpConfig With {.DEVICE_ADDRESS = "127.0.0.1", .SNMP_PORT = "161", .SNMP_TIMEOUT = "1000", .SNMP_RETRY = "0"}

        Assert.Equal(2, leitura.GetSnmpVersion(perfil, "public"))
        Dim lido = leitura.CarregaPerfilSnmp(App & "_82561624", "127.0.0.1")
        Assert.True(lido.PERFIL_OK)
        Assert.Equal(2, lido.SNMP_VERSION)
        Assert.Equal("public", lido.PERFIL)
        Assert.Equal("161", lido.SNMP_PORT)

        ' The stand-in's community "v1only" answers SNMPv1 requests only. The v2c try times out, and
        ' the trace of both tries names the device but not the community.
        Dim trace = App & "\Log\SNMP_Trace.log"
        File.Delete(trace)
        File.WriteAllText(App & "\LogConfig.ini", "")
        Try
            Assert.Equal(1, leitura.GetSnmpVersion(perfil, "v1only"))
            Assert.Contains("127.0.0.1", File.ReadAllText(trace))
            Assert.DoesNotContain("v1only", File.ReadAllText(trace))
        Finally
            File.Delete(App & "\LogConfig.ini")
        End Try
    End Sub

    <Fact>
    Public Sub UsbCounterFromTheSpoolerRegistryIsSavedEncryptedAndTakenFromTheRegistry()
        Dim leitura As New GetData
        Dim fila = "P003Fila"
        Dim chave = "HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Print\Printers\" & fila
        My.Computer.Registry.SetValue(chave & "\Ports", "USB001", 42)
        My.Computer.Registry.SetValue(chave, "SerialNumber", "P003SN1")
        If Directory.Exists(App & "\UOUpdates") Then
            For Each antigo In Directory.GetFiles(App & "\UOUpdates", "__P003SN1_*.txt")
                File.Delete(antigo)
            Next
        End If

        leitura.USB_HPLaserJetProfessionalP1102w(fila)

        Assert.Equal("HP LaserJet Pro P1102w", leitura.PJA_Modelo)
        Assert.Equal("P003SN1", leitura.PJA_Serial)
        Assert.Null(My.Computer.Registry.GetValue(chave & "\Ports", "USB001", Nothing))
        Assert.Equal("Norvitor,HP LaserJet Pro P1102w,P003SN1,,,,,,", Decifra(leitura.ArquivoInventario))
        Dim campos = Decifra(File.ReadAllText(Directory.GetFiles(App & "\UOUpdates", "__P003SN1_*.txt").Single())).Split(","c)
        Assert.Equal(15, campos.Length)
        Assert.Equal({"Norvitor", "HP LaserJet Pro P1102w", "P003SN1"}, campos.Skip(3).Take(3).ToArray())
        Assert.Equal(My.Computer.Name & " 2", campos(11))
    End Sub

    <Fact>
    Public Sub CollectStatusFullSavesTheDeviceRecordWhenTheTrayReplyHoldsOneField()
        ' Under the hidden-string stand-in the tray OID can't be sent, so the tray reply is
        ' QueryValueText's "Error": one field, no comma or semicolon.
        Dim leitura = LePor("CollectStatusFull", "VER.2")

        ' The record is saved: group, reader, serial ("Error" too), and the tray field left empty.
        Dim campos = Decifra(leitura.ArquivoInventario).Split(","c)
        Assert.Equal({"_82364652", "_82361858", "Error", ""}, campos.Take(4).ToArray())
    End Sub

    <Theory>
    <InlineData("CollectLegacyData", "_82361256")>
    <InlineData("CollectMonoSupplies2", "_82359514")>
    Public Sub ReaderSavesTheDeviceRecordWhenACounterReplyIsNotNumeric(ByVal leitor As String, ByVal codigo As String)
        ' Under the hidden-string stand-in the counter OIDs after the total can't be sent, so their
        ' replies are QueryValueText's "Error", as from a printer that doesn't answer those counters.
        Dim leitura = LePor(leitor, "VER.2")

        ' The counters read 0 and the record is saved: group, reader, model ("Error" too).
        Dim campos = Decifra(leitura.ArquivoInventario).Split(","c)
        Assert.Equal({"_82364652", codigo, "Error"}, campos.Take(3).ToArray())
    End Sub

    <Fact>
    Public Sub ImportDeviceStatusSavesTheDeviceRecordWhenThePageCounterReplyIsNotNumeric()
        ' Under the hidden-string stand-in the page counter OID can't be sent, so its reply is
        ' QueryValueText's "Error", as from a printer that doesn't answer it.
        Dim leitura = LePor("ImportDeviceStatus", "VER.2")

        ' The counter reads 0 and the record is saved.
        Assert.EndsWith("0", CStr(Linhas(leitura, "_reportLines").Cast(Of Object).Single()))
        Assert.Equal(9, Decifra(leitura.ArquivoInventario).Split(","c).Length)
    End Sub

    <Fact>
    Public Sub ReportAllSuppliesSavesTheDeviceRecord()
        Dim leitura = LePor("ReportAllSupplies", "VER.2")

        ' The reading ends with the device record (SaveInventoryReport): its nine fields.
        Assert.Equal(9, Decifra(leitura.ArquivoInventario).Split(","c).Length)
    End Sub

    <Fact>
    Public Sub FileCryptoDecryptsWhatItEncrypted()
        Dim pasta = Path.Combine(Path.GetTempPath(), "p003crypto")
        Directory.CreateDirectory(pasta)
        Dim claro = Path.Combine(pasta, "dados.pja")
        Dim cifrado = Path.Combine(pasta, "dados.cpja")
        Dim volta = Path.Combine(pasta, "volta.pja")
        File.WriteAllText(claro, "linha 1" & vbCrLf & "linha 2")

        FileCrypto.EncryptFile(claro, cifrado, "k3y-8chr")
        Assert.NotEqual(File.ReadAllBytes(claro), File.ReadAllBytes(cifrado))
        FileCrypto.DecryptFile(cifrado, volta, "k3y-8chr")
        Assert.Equal("linha 1" & vbCrLf & "linha 2", File.ReadAllText(volta))
    End Sub

    <Fact>
    Public Sub CollectStatusCountersGoesOnPastASupplyWithoutCapacity()
        ' Under the hidden-string stand-in every level and capacity reads 0, as for a supply the
        ' printer lacks: the four toners are skipped, the waste toner line and the alerts follow.
        Dim leitura = LePor("CollectStatusCounters", "V2")
        Assert.Equal(1, Linhas(leitura, "_detailLines").Count)
        Assert.True(leitura.Eventos.Columns.Contains("Total"))
    End Sub

    <Fact>
    Public Sub QueryPrinter14ReportsThePrintersPageCount()
        Dim leitura = LePor("QueryPrinter14", "V2")
        ' The report line ends with the toner's maximum and the page count (prtMarkerLifeCount).
        Assert.EndsWith(";100|12345", CStr(Linhas(leitura, "_reportLines").Cast(Of Object).Single()))
    End Sub

    <Fact>
    Public Sub InkXmlPageSavesThePercentFullAsTheCartridgeLevel()
        ' The printer's consumables page, served on a free local port: one magenta cartridge, 40% full.
        Dim livre As New TcpListener(IPAddress.Loopback, 0)
        livre.Start()
        Dim endereco = "127.0.0.1:" & CType(livre.LocalEndpoint, IPEndPoint).Port
        livre.Stop()
        Dim pagina As New HttpListener
        pagina.Prefixes.Add("http://" & endereco & "/")
        pagina.Start()
        Task.Run(Sub()
                     Dim pedido = pagina.GetContext()
                     Dim corpo = Text.Encoding.UTF8.GetBytes("<ConsumableConfigDyn><consumable><consumableLabelCode>magenta</consumableLabelCode><percentFull>40</percentFull><serverFullCapacity>1500</serverFullCapacity></consumable></ConsumableConfigDyn>")
                     pedido.Response.OutputStream.Write(corpo, 0, corpo.Length)
                     pedido.Response.Close()
                 End Sub)
        Dim leitura As New GetData
        GetType(GetData).GetField("_deviceName", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(leitura, "P003Tinta")
        If Directory.Exists(App & "\UOSupplies") Then Array.ForEach(Directory.GetFiles(App & "\UOSupplies", "P003Tinta_*.txt"), AddressOf File.Delete)
        Try
            leitura.HP_Ink_OfficeJet_MCYK_XML_2(endereco, "2024-01", "modelo", "P003SN2", 100, 50)
        Finally
            pagina.Stop()
        End Try

        ' Name, capacity, (no unit), type, then the level: the percent left.
        Dim campos = CStr(Linhas(leitura, "_detailLines").Cast(Of Object).Single()).Split("|"c)
        Assert.Equal({"magenta", "1500", "", "40"}, {campos(5), campos(6), campos(7), campos(9)})
        ' The saved supply line ends with description, counter, part number (capacity) and level.
        Dim salvo = Decifra(File.ReadAllLines(Directory.GetFiles(App & "\UOSupplies", "P003Tinta_*.txt").Single()).Single())
        Assert.EndsWith(",magenta,50,1500,40", salvo)
    End Sub

End Class
