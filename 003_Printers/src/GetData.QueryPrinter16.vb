Imports System.Data.OleDb
Imports System.Net
Imports System.IO
Imports System.Xml
Imports System.Management
Imports System.Runtime.InteropServices.Marshal
Imports System.ServiceProcess
Imports System.Text.RegularExpressions.Regex
Imports System.Net.Mail
Imports System.Data.SqlClient
Imports System.Security
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports System.IO.Ports
Imports SnmpSharpNet

Partial Public Class GetData


    Private Sub QueryPrinter16(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal flag As Boolean)

        Try
            Dim octetString = New OctetString(community)
            Dim AgentParam = New AgentParameters(octetString)
            Dim fixedValue1 As String = ""
            Dim fixedValue2 As String = ""
            Dim dateTimeGet As String = Format(DateTime.Now(), "yyyy.MM.dd HH:mm:ss")
            _reportLines.Clear()
            Select Case version.ToUpper.Trim
                Case ""
                    AgentParam.Version = SnmpVersion.Ver1
                    Dim authMd5ReportOid As New SnmpV1Packet()
                Case ""
                    AgentParam.Version = SnmpVersion.Ver2
                    Dim authMd5ReportOid As New SnmpV2Packet()
                Case ""
                    AgentParam.Version = SnmpVersion.Ver3
                    Dim authMd5ReportOid As New SnmpV3Packet()
            End Select

            Dim agentAddress = New SnmpSharpNet.IpAddress(ip)
            Dim target = New UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)
            Dim pdu1 = New Pdu(PduType.Get)
            pdu1.VbList.Add("")
            pdu1.VbList.Add("")
            pdu1.VbList.Add("")
            pdu1.VbList.Add("")
            pdu1.VbList.Add("")
            pdu1.VbList.Add("")
            pdu1.VbList.Add("")
            pdu1.VbList.Add("")
            pdu1.VbList.Add("")
            pdu1.VbList.Add("")
            pdu1.VbList.Add("")
            pdu1.VbList.Add("")
            pdu1.VbList.Add("")
            pdu1.VbList.Add("")
            pdu1.VbList.Add("")
            pdu1.VbList.Add("")
            Try
                target.Request(pdu1, AgentParam)
            Finally
                target.Close()
            End Try

            Dim name = QueryValueText(ip, community, version, "")

            Dim StringName() As String = name.Split(" "c)

            Dim modelo = QueryValueText(ip, community, version, "")

            Dim enderecoIP = QueryValueText(ip, community, version, "")

            Dim modeloPerrosServiceTag As String = String.Empty

            Dim ModeloPerros = QueryValueText(ip, community, version, "")

            Select Case ModeloPerros
                Case ""
                    modeloPerrosServiceTag = ""
                Case ""
                    modeloPerrosServiceTag = ""
                Case ""
                    modeloPerrosServiceTag = ""
                Case ""
                    modeloPerrosServiceTag = ""
                Case ""
                    modeloPerrosServiceTag = ""
            End Select

            Dim serialNumber = QueryValueText(ip, community, version, "")
            Dim pontoDados As String = QueryValueText(ip, community, version, "")
            Dim p1 = HexToString(QueryValueText(ip, community, version, "").Replace("", String.Empty).Replace("", String.Empty).Replace("", String.Empty))
            Dim p2 = HexToString(QueryValueText(ip, community, version, "").Replace("", String.Empty).Replace("", String.Empty).Replace("", String.Empty))
            Dim totalPages As Integer = QueryValueInt(ip, community, version, "")
            Dim extraCount As Integer = QueryValueInt(ip, community, version, "")
            Dim blackLevel As Integer = 0
            Dim cyanLevel As Integer = 0
            Dim magentaLevel As Integer = 0


            Try
                Dim firstCount As Integer = QueryValueInt(ip, community, version, "")
                _reportLines.Add(_deviceName + "|" + _deviceSerial + "|" + dateTimeGet + "|" + serialNumber + "" + CStr(firstCount))
                Dim secondCount As Integer = QueryValueInt(ip, community, version, "")
                _reportLines.Add(_deviceName + "|" + _deviceSerial + "|" + dateTimeGet + "|" + serialNumber + "" + CStr(secondCount))
                totalPages = secondCount + firstCount
                _reportLines.Add(_deviceName + "|" + _deviceSerial + "|" + dateTimeGet + "|" + serialNumber + "" + CStr(extraCount))
                Dim firstDeduction As Integer = QueryValueInt(ip, community, version, "")
                _reportLines.Add(_deviceName + "|" + _deviceSerial + "|" + dateTimeGet + "|" + serialNumber + "Color Page Count: " + CStr(firstDeduction))
                Dim secondDeduction As Integer = QueryValueInt(ip, community, version, "")
                _reportLines.Add(_deviceName + "|" + _deviceSerial + "|" + dateTimeGet + "|" + serialNumber + "Black Page Count: " + CStr(secondDeduction))
                Dim firstNet As Integer = firstCount - firstDeduction
                _reportLines.Add(_deviceName + "|" + _deviceSerial + "|" + dateTimeGet + "|" + serialNumber + "" + CStr(firstNet))
                Dim secondNet As Integer = secondCount - secondDeduction
                _reportLines.Add(_deviceName + "|" + _deviceSerial + "|" + dateTimeGet + "|" + serialNumber + "" + CStr(secondNet))
                Dim combinedCount As Integer = QueryValueInt(ip, community, version, "") + QueryValueInt(ip, community, version, "")
                _reportLines.Add(_deviceName + "|" + _deviceSerial + "|" + dateTimeGet + "|" + serialNumber + "" + CStr(combinedCount))

                HP_Ink_OfficeJet_MCYK_XML(ip, Format(DateTime.Now(), ""), name, serialNumber, totalPages, secondCount)

            Catch ex As Exception
                _errorLog.Add("")
                _errorLog.Add(Format(DateTime.Now(), "yyyy.MM.dd HH:mm:ss") + " #------------# ")
                _errorLog.Add(Format(DateTime.Now(), "yyyy.MM.dd HH:mm:ss") + "" + ip)
                _errorLog.Add(Format(DateTime.Now(), "yyyy.MM.dd HH:mm:ss") + "" + ex.Message)
                _errorLog.Add("")
                GravaLogError()
            End Try


            Try

                Dim validationCallback As RemoteCertificateValidationCallback =
                    Function(sender As Object, certificate As X509Certificate, chain As X509Chain, errors As SslPolicyErrors) AcceptsDeviceCertificate(sender, errors, ip)

                Dim webClient As WebClient = New DeviceWebClient(validationCallback)

                Dim result = webClient.DownloadString("" + ip + "")
                webClient.Dispose()


                Dim PathFolder = ""

                Dim bExists As Boolean = Directory.Exists(My.Application.Info.DirectoryPath + "").Equals(False)
                If bExists Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath + "")
                End If

                PathFolder = My.Application.Info.DirectoryPath + "" + ip + " - " + Format(DateTime.Now(), "") + ""

                Try
                File.WriteAllText(PathFolder, result.Replace("", String.Empty).Replace("", String.Empty))

                Dim xmlDocument As XmlDocument = New XmlDocument()
                xmlDocument.XmlResolver = Nothing

                xmlDocument.Load(PathFolder)

                Dim blackParts() As String = xmlDocument.SelectSingleNode("").SelectSingleNode("").SelectSingleNode("").SelectSingleNode("").InnerText.Split("."c)
                Dim cyanParts() As String = xmlDocument.SelectSingleNode("").SelectSingleNode("").SelectSingleNode("").SelectSingleNode("").InnerText.Split("."c)
                Dim magentaParts() As String = xmlDocument.SelectSingleNode("").SelectSingleNode("").SelectSingleNode("").SelectSingleNode("").InnerText.Split("."c)
                Dim yellowLevel As Integer = CInt(xmlDocument.SelectSingleNode("").SelectSingleNode("").ChildNodes(0).InnerText)

                Dim useLevelAsTotal As Boolean = _deviceName.ToUpper().Equals("") And totalPages < yellowLevel
                If useLevelAsTotal Then
                    totalPages = yellowLevel
                End If

                Dim useLevelAsTotal2 As Boolean = _deviceName.ToUpper().Equals("") And totalPages < yellowLevel
                If useLevelAsTotal2 Then
                    totalPages = yellowLevel
                End If

                blackLevel = CInt(blackParts(0))
                cyanLevel = CInt(cyanParts(0))
                magentaLevel = CInt(magentaParts(0))

                _reportLines.Add(_deviceName + "|" + _deviceSerial + "|" + dateTimeGet + "|" + serialNumber + "Black Toner Level: " + CStr(blackLevel))
                _reportLines.Add(_deviceName + "|" + _deviceSerial + "|" + dateTimeGet + "|" + serialNumber + "Cyan Toner Level: " + CStr(cyanLevel))
                _reportLines.Add(_deviceName + "|" + _deviceSerial + "|" + dateTimeGet + "|" + serialNumber + "Magenta Toner Level: " + CStr(magentaLevel))
                _reportLines.Add(_deviceName + "|" + _deviceSerial + "|" + dateTimeGet + "|" + serialNumber + "Yellow Toner Level: " + CStr(yellowLevel))

                Finally
                    File.Delete(PathFolder)
                End Try

            Catch
            End Try

            _reportLines.Add(_deviceName + "|" + _deviceSerial + "|" + dateTimeGet + "|" + serialNumber + "" + CStr(totalPages))
            'Alertas
            Alertas = GetDeviceAlerts(ip, community, version)

            'Eventos
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, serialNumber, _deviceName, _deviceSerial, totalPages)

            Try

                WriteXMLData(ip, community, version, StringName(0), name, serialNumber, dateTimeGet)

                Call SaveInventoryReport(_deviceName, _deviceSerial, dateTimeGet, StringName(0), name, serialNumber, pontoDados, enderecoIP, modeloPerrosServiceTag, p2, p1, ip, modelo, fixedValue1, fixedValue2)
            Catch ex As Exception
                _errorLog.Add("")
                _errorLog.Add(Format(DateTime.Now(), "yyyy.MM.dd HH:mm:ss") + "")
                _errorLog.Add(Format(DateTime.Now(), "yyyy.MM.dd HH:mm:ss") + "" + ex.Message)
                _errorLog.Add("")
                GravaLogError()
            End Try

        Catch ex As SnmpException
            _errorLog.Add("")
            _errorLog.Add(Format(DateTime.Now(), "yyyy.MM.dd HH:mm:ss") + "")
            _errorLog.Add(Format(DateTime.Now(), "yyyy.MM.dd HH:mm:ss") + "" + ip)
            _errorLog.Add(Format(DateTime.Now(), "yyyy.MM.dd HH:mm:ss") + "" + ex.Message)
            _errorLog.Add("")
            GravaLogError()
        End Try

    End Sub

End Class
