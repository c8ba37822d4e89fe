Imports System.Data.SqlClient
Imports System.IO
Imports System.Management
Imports System.Net
Imports System.Net.Mail
Imports System.Net.Security
Imports System.Xml
Imports Microsoft.Win32

Partial Public Class GetData

#Region " ************************************** Impressoras NET Otimizada ************************************** "

    Private Sub PollSnmpDevice3(ByVal ipAddress As String, ByVal communityName As String, ByVal snmpVersion As String, ByVal enabled As Boolean)

        _logger.TraceLog(ResourceStrings.GetString(82326462) & ipAddress, ResourceStrings.GetString(82358185))

        Try

            'Create SNMP community name used in SNMP packets
            Dim community As New SnmpSharpNet.OctetString(communityName)

            'Create an Agent Parameters class instance with the community name
            Dim agentParams As New SnmpSharpNet.AgentParameters(community)

            Dim componente As String = ResourceStrings.GetString(82443000)
            Dim alStatus As String = ResourceStrings.GetString(82437233)
            Dim dt1 As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim dt2 As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            _detailLines.Clear()

            Dim versionText As String = snmpVersion.ToUpper().Trim()
            Dim result As Object = Nothing

            'Make a SNMP request
            If versionText = ResourceStrings.GetString(82414588) Then
                'SNMPv1 Proccess
                'Set SNMP agent parameters version to 1
                agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1
                result = New SnmpSharpNet.SnmpV1Packet()

            ElseIf versionText = ResourceStrings.GetString(82414568) Then
                'SNMPv2 Proccess
                'Set SNMP agent parameters version to 2
                agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2
                result = New SnmpSharpNet.SnmpV2Packet()

            ElseIf versionText = ResourceStrings.GetString(82414564) Then
                'SNMPv3 Proccess
                'Set SNMP agent parameters version to 3
                agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3
                result = New SnmpSharpNet.SnmpV3Packet()
            End If

            'Construct target IP Address
            Dim targetAddress As New SnmpSharpNet.IpAddress(ipAddress)

            'Construct Target class
            Dim target As New SnmpSharpNet.UdpTarget(CType(targetAddress, IPAddress), 161, 2000, 1)

            Dim pdu As New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82390088))
            pdu.VbList.Add(ResourceStrings.GetString(82370789))
            pdu.VbList.Add(ResourceStrings.GetString(82370678))
            pdu.VbList.Add(ResourceStrings.GetString(82372839))
            pdu.VbList.Add(ResourceStrings.GetString(82372784))
            pdu.VbList.Add(ResourceStrings.GetString(82371448))
            pdu.VbList.Add(ResourceStrings.GetString(82371410))

            'Make SNMP request
            Try
                result = target.Request(pdu, agentParams)
            Finally
                target.Close()
            End Try

            Dim rsp As String = result.Pdu.VbList(0).Value.ToString()
            Dim colHxD As String() = rsp.Split(" "c)

            Dim macPrinter As String = result.Pdu.VbList(1).Value.ToString()
            Dim printerDescription As String = result.Pdu.VbList(2).Value.ToString()
            Dim statusText As String = String.Empty
            Dim statusCode As String = result.Pdu.VbList(3).Value.ToString()

            Select Case statusCode
                Case ResourceStrings.GetString(82437027)
                    statusText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    statusText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    statusText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    statusText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    statusText = ResourceStrings.GetString(82436943)
            End Select

            Dim serialNumber As String = HexToString(result.Pdu.VbList(4).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim modelVersion As String = HexToString(result.Pdu.VbList(5).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim tottalToner As Integer = CInt(result.Pdu.VbList(6).Value.ToString())
            Dim secondCounter As Integer = CInt(result.Pdu.VbList(7).Value.ToString())
            Dim maxCapacity As Integer = CInt(result.Pdu.VbList(8).Value.ToString())
            Dim thirdCounter As Integer = CInt(result.Pdu.VbList(9).Value.ToString())
            Dim tonerRemanent As Integer = CInt(result.Pdu.VbList(10).Value.ToString())
            Dim patrimaT As String = String.Empty
            Dim patrimaS As String = String.Empty

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt1 & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82436922) & tottalToner)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt1 & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443894) & secondCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt1 & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443870) & maxCapacity)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt1 & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82407848) & thirdCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt1 & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82407824) & tonerRemanent)

            Try
                Dim pageUri As New Uri(ResourceStrings.GetString(82381403) & ipAddress & ResourceStrings.GetString(82370850))
                Dim pageXml As String
                Using webClient As New DeviceWebClient(Function(sender, certificate, chain, policyErrors) policyErrors = SslPolicyErrors.None OrElse (TypeOf sender Is HttpWebRequest AndAlso String.Equals(DirectCast(sender, HttpWebRequest).RequestUri.Host, pageUri.Host, StringComparison.OrdinalIgnoreCase)))
                    pageXml = webClient.DownloadString(pageUri)
                End Using

                Dim createFolder As Boolean = Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False)
                If createFolder Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))
                End If

                Dim xmlPath As String = My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & ipAddress & ResourceStrings.GetString(82402613) & Format(DateTime.Now, ResourceStrings.GetString(82374233)) & ResourceStrings.GetString(82414409)
                Try
                File.WriteAllText(xmlPath, pageXml.Replace(ResourceStrings.GetString(82374220), String.Empty).Replace(ResourceStrings.GetString(82374214), String.Empty).Replace(ResourceStrings.GetString(82370823), String.Empty))

                Dim xmlDoc As New XmlDocument()
                xmlDoc.XmlResolver = Nothing
                xmlDoc.Load(xmlPath)
                Dim firstTotal As Integer = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82329045)).SelectSingleNode(ResourceStrings.GetString(82378663)).InnerText)
                Dim secondTotal As Integer = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82329045)).SelectSingleNode(ResourceStrings.GetString(82378647)).InnerText)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt1 & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437485) & (firstTotal + secondTotal))
                Finally
                    File.Delete(xmlPath)
                End Try
            Catch ex As Exception
            End Try

            HP_Toner_LaserJet_XML(ipAddress, dt2, rsp, serialNumber, tottalToner, maxCapacity)

            Alertas = GetDeviceAlerts(ipAddress, communityName, snmpVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, communityName, snmpVersion, serialNumber, _deviceName, _deviceSerial, tottalToner)

            Try

                WriteXMLData(ipAddress, communityName, snmpVersion, colHxD(0), rsp, serialNumber, dt1)

                SaveInventoryReport(_deviceName, _deviceSerial, dt1, colHxD(0), rsp, serialNumber, modelVersion, printerDescription, statusText, patrimaT, patrimaS, ipAddress, macPrinter, componente, alStatus)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch snmpEx As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392920))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    '/*-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=
    'Proccess Impressoras Gerais
    '/*-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-=-*/
    Private Sub PollPrinterStatus(ByVal ipAddress As String, ByVal communityName As String, ByVal snmpVersion As String, ByVal enabled As Boolean)

        _logger.TraceLog(ResourceStrings.GetString(82326421) & ipAddress, ResourceStrings.GetString(82358185))

        Try

            Dim Componente As String = ResourceStrings.GetString(82439336)
            Dim al_status As String = ResourceStrings.GetString(82437233)
            Dim dt1 As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim dt2 As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()

            Dim statusPrinter As String
            Dim serialPrinter As String
            Dim macPrinter As String
            Dim printerDescription As String
            Dim modelVersion As String
            Dim serialPrinter_TG As String
            Dim deviceStatus As String

            '#
            '# CAPTURA DO STATUS GERAL DA IMPRESSORA
            statusPrinter = QueryValueText(ipAddress, communityName, snmpVersion, ResourceStrings.GetString(82386066))
            serialPrinter = ResourceStrings.GetString(82433432)
            macPrinter = QueryValueText(ipAddress, communityName, snmpVersion, ResourceStrings.GetString(82439233))
            printerDescription = QueryValueText(ipAddress, communityName, snmpVersion, ResourceStrings.GetString(82442456))
            serialPrinter_TG = QueryValueText(ipAddress, communityName, snmpVersion, ResourceStrings.GetString(82390088))
            modelVersion = String.Empty

            _logger.TraceLog(ResourceStrings.GetString(82323342) & ipAddress, statusPrinter)
            _logger.TraceLog(ResourceStrings.GetString(82323342) & ipAddress, serialPrinter)
            _logger.TraceLog(ResourceStrings.GetString(82323342) & ipAddress, macPrinter)
            _logger.TraceLog(ResourceStrings.GetString(82323342) & ipAddress, printerDescription)
            _logger.TraceLog(ResourceStrings.GetString(82323342) & ipAddress, serialPrinter_TG)
            _logger.TraceLog(ResourceStrings.GetString(82323342) & ipAddress, modelVersion)

            deviceStatus = QueryValueText(ipAddress, communityName, snmpVersion, ResourceStrings.GetString(82442432))
            Select Case deviceStatus
                Case ResourceStrings.GetString(82437027)
                    deviceStatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    deviceStatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    deviceStatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    deviceStatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    deviceStatus = ResourceStrings.GetString(82436943)
            End Select

            _logger.TraceLog(ResourceStrings.GetString(82326421) & ipAddress, deviceStatus)

            Try

                Dim totalPapelToner As Integer = QueryValueInt(ipAddress, communityName, snmpVersion, ResourceStrings.GetString(82372839))
                Dim totalPapelEntrada As Integer = QueryValueInt(ipAddress, communityName, snmpVersion, ResourceStrings.GetString(82372749))
                Dim totalPapelSaida As Integer = QueryValueInt(ipAddress, communityName, snmpVersion, ResourceStrings.GetString(82439498))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt1 & ResourceStrings.GetString(82438990) & serialPrinter_TG & ResourceStrings.GetString(82436922) & totalPapelToner)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt1 & ResourceStrings.GetString(82438990) & serialPrinter_TG & ResourceStrings.GetString(82390642) & totalPapelEntrada)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt1 & ResourceStrings.GetString(82438990) & serialPrinter_TG & ResourceStrings.GetString(82381431) & totalPapelSaida)

                StoreTonerPercent(ipAddress, communityName, snmpVersion, dt2, totalPapelToner, 0, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, statusPrinter, ResourceStrings.GetString(82433432), _deviceSerial, serialPrinter_TG)
                StoreTonerPercent(ipAddress, communityName, snmpVersion, dt2, totalPapelToner, 0, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), String.Empty, _dh.Document_Feeder, _dh.Color_Na, statusPrinter, ResourceStrings.GetString(82433432), _deviceSerial, serialPrinter_TG)
                StoreTonerPercent(ipAddress, communityName, snmpVersion, dt2, totalPapelToner, 0, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), String.Empty, _dh.Clean_Document_Feeder_Rollers, _dh.Color_Na, statusPrinter, ResourceStrings.GetString(82433432), _deviceSerial, serialPrinter_TG)

                WriteXMLData(ipAddress, communityName, snmpVersion, serialPrinter, statusPrinter, serialPrinter_TG, dt1)

                SaveInventoryReport(_deviceName, _deviceSerial, dt1, serialPrinter, statusPrinter, serialPrinter_TG, modelVersion, printerDescription, deviceStatus, String.Empty, String.Empty, ipAddress, macPrinter, Componente, al_status)
                Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, communityName, snmpVersion, serialPrinter_TG, _deviceName, _deviceSerial, totalPapelToner)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82326421) & ipAddress, ResourceStrings.GetString(82371497) & ex.Message)
            End Try

        Catch Ex As SnmpSharpNet.SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82326421) & ipAddress, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82326421) & ipAddress, Ex.Message)
        End Try
    End Sub
#End Region

End Class
