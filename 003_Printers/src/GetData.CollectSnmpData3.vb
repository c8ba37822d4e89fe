Imports System.Management
Imports SnmpSharpNet
Imports System.Text
Imports System.IO
Imports System.Security.AccessControl
Imports System.Net.Mail
Imports System.Data.SqlClient
Imports System.ServiceProcess
Imports System.Net.NetworkInformation
Imports System.Net
Imports System.Globalization
Imports System.Security.Principal
Imports System.Xml.XPath
Imports TorneRo.Resources.Library

Partial Public Class GetData

    Private Sub CollectSnmpData3(ByVal host As String, ByVal community As String, ByVal version As String, ByVal flag As Boolean)

        Try

            DeviceHomolog = (ResourceStrings.GetString(82437252))

            Dim result As Object
            Dim StatusReader As String
            Dim SysDescrReader As String
            Dim pdu As SnmpSharpNet.Pdu
            Dim SerialReader As String

            Dim comunidade As New SnmpSharpNet.OctetString(community)

            Dim param As New AgentParameters(comunidade)

            Dim E2 As Integer = 0

            Dim modeloHomolog As String = ResourceStrings.GetString(82443000)
            Dim serialHomolog As String = ResourceStrings.GetString(82437233)

            ' Pega a hora do fim da execução
            Dim DataHora As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' Limpa o ArrayList
            _reportLines.Clear()

            ' Set SNMP version to 1 (or 2)
            Select Case version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    ' Set SNMP version to 1
                    param.Version = SnmpVersion.Ver1
                    result = New SnmpSharpNet.SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    ' Set SNMP version to 2
                    param.Version = SnmpVersion.Ver2
                    result = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    result = New SnmpSharpNet.SnmpV3Packet
            End Select

            ' Target SNMP agent
            Dim agentAddress As New SnmpSharpNet.IpAddress(host)
            Dim Agent As New SnmpSharpNet.UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)
            ' Create Pdu class - used for GET, GETNEXT, GETBULK
            pdu = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            ' Adiciona as OID na lista
            pdu.VbList.Add(ResourceStrings.GetString(82386066))
            pdu.VbList.Add(ResourceStrings.GetString(82390088))
            pdu.VbList.Add(ResourceStrings.GetString(82396110))
            pdu.VbList.Add(ResourceStrings.GetString(82439233))
            pdu.VbList.Add(ResourceStrings.GetString(82442456))
            pdu.VbList.Add(ResourceStrings.GetString(82436163))
            pdu.VbList.Add(ResourceStrings.GetString(82436187))
            pdu.VbList.Add(ResourceStrings.GetString(82442432))

            Dim NewValue As String

            Try
                result = Agent.Request(pdu, param)
            Finally
                Agent.Close()
            End Try

            ' Verifica o estado da impressora
            NewValue = String.Empty

            Select Case CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString
                Case ResourceStrings.GetString(82437027)
                    NewValue = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    NewValue = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    NewValue = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    NewValue = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    NewValue = ResourceStrings.GetString(82436943)
            End Select

            SerialReader = ResourceStrings.GetString(82391832)
            StatusReader = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            SysDescrReader = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim SysModelReader As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82414433), String.Empty).Replace(ResourceStrings.GetString(82396061), String.Empty)
            Dim SysLocReader As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim SysMemoReader As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim SysContReader As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim SysNameReader As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Dim getCopias As Integer = 0
            Dim getDigitalizacoes As Integer = 0

            Try

                Dim diretorio As Boolean = Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False)

                If (diretorio) Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))
                End If

                ' Iniciando a conexão HTTP com a impressora
                Dim validation As System.Net.Security.RemoteCertificateValidationCallback = New _
                System.Net.Security.RemoteCertificateValidationCallback(Function(ByVal sender As Object, ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain, ByVal errors As System.Net.Security.SslPolicyErrors) errors = System.Net.Security.SslPolicyErrors.None OrElse (TypeOf sender Is HttpWebRequest AndAlso String.Equals(DirectCast(sender, HttpWebRequest).RequestUri.Host, host, StringComparison.OrdinalIgnoreCase)))

                Dim exportBase As String = My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135)
                Dim exportFile As String = Path.GetFullPath(exportBase & SysDescrReader)
                If Not String.Equals(Path.GetDirectoryName(exportFile), Path.GetDirectoryName(Path.GetFullPath(exportBase & "_")), StringComparison.OrdinalIgnoreCase) Then
                    Throw New IOException()
                End If

                Dim wc As New DeviceWebClient(validation)
                wc.DownloadFile(ResourceStrings.GetString(82381403) & host & ResourceStrings.GetString(82401460), exportFile)
                wc.Dispose()

                Dim interactionsReader As New ArrayList
                interactionsReader.Clear()

                Dim culture As New CultureInfo(ResourceStrings.GetString(82396114))
                Dim sr As New StreamReader(exportFile, Encoding.GetEncoding(culture.TextInfo.ANSICodePage))
                While Not sr.EndOfStream ' Read text in the file until the end
                    interactionsReader.Add(sr.ReadLine)
                End While

                sr.Close()
                sr.Dispose()

                If interactionsReader.Count > 1 Then
                    Dim lineArray2 As String() = interactionsReader.Item(1).ToString.Replace(ResourceStrings.GetString(82414433), String.Empty).Split(New Char() {","c})
                    E2 = CInt(lineArray2(9).Trim())
                End If

                Try
                    File.Delete(exportFile)
                Catch
                End Try

            Catch
                E2 = QueryValueInt(host, community, version, ResourceStrings.GetString(82397619))
            End Try

            Dim gip As Boolean = _deviceName.ToUpper.Equals(ResourceStrings.GetString(82382441))

            If (gip) Then
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & SysDescrReader & ResourceStrings.GetString(82388268) & E2)
            End If

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & SysDescrReader & ResourceStrings.GetString(82437485) & E2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & SysDescrReader & ResourceStrings.GetString(82396042) & getCopias)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & SysDescrReader & ResourceStrings.GetString(82396042) & getDigitalizacoes)

            Me.Alertas = Me.GetDeviceAlerts(host, community, version)
            Me.Eventos = Me._deviceEvents.GetDeviceAlerts(host, community, version, SysDescrReader, _deviceName, _deviceSerial, E2)

            Try
                WriteXMLData(host, community, version, SerialReader, StatusReader, SysDescrReader, DataHora)
                SaveInventoryReport(_deviceName, _deviceSerial, DataHora, SerialReader, StatusReader, SysDescrReader, SysModelReader, SysMemoReader, NewValue, SysContReader, SysNameReader, host, SysLocReader, modeloHomolog, serialHomolog)
            Catch
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' Do nothing
        End Try

    End Sub

    Private Sub CollectCounterData(ByVal host As String, ByVal community As String, ByVal version As String, ByVal flag As Boolean)

        Try

            DeviceHomolog = String.Empty

            Dim ss As String

            Dim modeloreader As String = ResourceStrings.GetString(82443000)
            Dim serialreader As String = ResourceStrings.GetString(82437233)

            ' Pega a hora do fim da execução
            Dim DataHora As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' Limpa o ArrayList
            _reportLines.Clear()

            ' Impressora Generica
            ' Make a SNMP request
            ss = QueryValueText(host, community, version, ResourceStrings.GetString(82442432))
            ' Verifica o estado da impressora
            Select Case ss
                Case ResourceStrings.GetString(82437027)
                    ss = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    ss = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    ss = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    ss = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    ss = ResourceStrings.GetString(82436943)
            End Select


            ' Pega a quantidade de pagians na bandeija
            Dim pagemp As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82439498))
            Dim pageutras As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82392361)) + QueryValueInt(host, community, version, ResourceStrings.GetString(82392827)) + QueryValueInt(host, community, version, ResourceStrings.GetString(82401431))
            Dim pagecassete As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82392781)) + QueryValueInt(host, community, version, ResourceStrings.GetString(82392735)) + QueryValueInt(host, community, version, ResourceStrings.GetString(82401369))

            Dim OutTC As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82392361))
            Dim PaperJamH1 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82392781))

            Dim OutCTMIRG As Integer = OutTC + PaperJamH1

            Dim OutCTRALL As Integer = pagecassete + pageutras

            ' Impressora Generica
            Dim OutSerialReader As String = ResourceStrings.GetString(82391832)

            Dim SysModelReader As String = QueryValueText(host, community, version, ResourceStrings.GetString(82386066))
            Dim SysDescrReader As String = QueryValueText(host, community, version, ResourceStrings.GetString(82390088))

            Dim OutPC As String = QueryValueText(host, community, version, ResourceStrings.GetString(82392673))
            Dim OutCTMIY As String = QueryValueText(host, community, version, ResourceStrings.GetString(82439233))
            Dim OutCTMINY As String = QueryValueText(host, community, version, ResourceStrings.GetString(82442456))
            Dim OutPJGR As String = QueryValueText(host, community, version, ResourceStrings.GetString(82436163))
            Dim OutPJST As String = QueryValueText(host, community, version, ResourceStrings.GetString(82436187))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & SysDescrReader & ResourceStrings.GetString(82436922) & pagemp)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & SysDescrReader & ResourceStrings.GetString(82443894) & pageutras)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & SysDescrReader & ResourceStrings.GetString(82443870) & pagecassete)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & SysDescrReader & ResourceStrings.GetString(82380239) & OutCTMIRG)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & SysDescrReader & ResourceStrings.GetString(82380222) & OutTC)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & SysDescrReader & ResourceStrings.GetString(82380196) & PaperJamH1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & SysDescrReader & ResourceStrings.GetString(82443833) & OutCTRALL)

            QueryInkLevels(host, community, version, SysModelReader, SysDescrReader, pagemp, pagecassete)

            Me.Alertas = Me.GetDeviceAlerts(host, community, version)
            Me.Eventos = Me._deviceEvents.GetDeviceAlerts(host, community, version, SysDescrReader, _deviceName, _deviceSerial, pagemp)

            Try
                WriteXMLData(host, community, version, OutSerialReader, SysModelReader, SysDescrReader, DataHora)
                SaveInventoryReport(_deviceName, _deviceSerial, DataHora, OutSerialReader, SysModelReader, SysDescrReader, OutPC, OutCTMINY, ss, OutPJGR, OutPJST, host, OutCTMIY, modeloreader, serialreader)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                Call GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392637))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            Call GravaLogError()
        End Try

    End Sub


    Private Sub CollectStatusData(ByVal host As String, ByVal community As String, ByVal version As String, ByVal flag As Boolean)

        Try

            DeviceHomolog = (ResourceStrings.GetString(82437252))

            Dim ss As String

            Dim modeloreader As String = ResourceStrings.GetString(82439336)
            Dim serialreader As String = ResourceStrings.GetString(82437233)

            ' Pega a hora do fim da execução
            Dim DataHora As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' Limpa o ArrayList
            _reportLines.Clear()

            ' Impressora Generica
            ' Make a SNMP request
            ss = QueryValueText(host, community, version, ResourceStrings.GetString(82442432))
            ' Verifica o estado da impressora
            Select Case ss
                Case ResourceStrings.GetString(82437027)
                    ss = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    ss = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    ss = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    ss = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    ss = ResourceStrings.GetString(82436943)
            End Select

            ' Pega a quantidade de pagians na bandeija
            Dim pagemp As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82439498))
            Dim OutC1 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82397317))
            Dim OutC2 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82397360))
            Dim OutC3 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82398781))
            Dim OutC4 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82397947))
            Dim OutC5 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82397270))

            Dim fs2 As String = ResourceStrings.GetString(82391832)

            Dim OutModelReader As String = QueryValueText(host, community, version, ResourceStrings.GetString(82386066))
            Dim OutDescReader As String = QueryValueText(host, community, version, ResourceStrings.GetString(82390088))

            Dim OutPC As String = QueryValueText(host, community, version, ResourceStrings.GetString(82392851))
            Dim OutCTMIY As String = QueryValueText(host, community, version, ResourceStrings.GetString(82439233))
            Dim OutCTMINY As String = QueryValueText(host, community, version, ResourceStrings.GetString(82442456))
            Dim OutPJGR As String = QueryValueText(host, community, version, ResourceStrings.GetString(82436163))
            Dim OutPJST As String = QueryValueText(host, community, version, ResourceStrings.GetString(82436187))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & OutDescReader & ResourceStrings.GetString(82436922) & pagemp)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & OutDescReader & ResourceStrings.GetString(82437526) & OutC1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & OutDescReader & ResourceStrings.GetString(82437538) & OutC2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & OutDescReader & ResourceStrings.GetString(82437499) & OutC5)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & OutDescReader & ResourceStrings.GetString(82397900) & OutC4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & OutDescReader & ResourceStrings.GetString(82437485) & OutC3)

            QueryPrinterStatus(host, community, version)

            Me.Alertas = Me.GetDeviceAlerts(host, community, version)
            Me.Eventos = Me._deviceEvents.GetDeviceAlerts(host, community, version, OutDescReader, _deviceName, _deviceSerial, pagemp)

            Try
                WriteXMLData(host, community, version, fs2, OutModelReader, OutDescReader, DataHora)
                SaveInventoryReport(_deviceName, _deviceSerial, DataHora, fs2, OutModelReader, OutDescReader, OutPC, OutCTMINY, ss, OutPJGR, OutPJST, host, OutCTMIY, modeloreader, serialreader)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                Call GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392637))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            Call GravaLogError()
        End Try

    End Sub



End Class
