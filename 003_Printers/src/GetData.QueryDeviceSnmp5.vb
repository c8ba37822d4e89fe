Imports SnmpSharpNet
Imports System.Text
Imports System.Net
Imports System.IO
Imports System.Globalization
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates

Partial Public Class GetData

    Private Sub QueryDeviceSnmp5(DeviceAddress As String, CommunityString As String, SnmpVersion As String, Loggued As Boolean)

        Try

            Dim oResponse As Object
            Dim oPdu As Pdu
            Dim DeviceHostName, GetDataTime, oPortStatus, oPortStatusStr As String
            Dim oAgentparam As SnmpSharpNet.AgentParameters
            Dim SelectSnmpVersion, Versao_dados As String
            Dim PageCount As Integer
            Dim oJobName As String
            Dim octetCommunity As New OctetString(CommunityString)
            oAgentparam = New AgentParameters(octetCommunity)

            Dim ChaveFiltro As String = ResourceStrings.GetString(82439336)
            Dim ChaveDados As String = ResourceStrings.GetString(82437233)

            GetDataTime = Format(Date.Now, "yyyy/MM/dd")

            _reportLines.Clear()

            SelectSnmpVersion = SnmpVersion.ToUpper.Trim

            Select Case SelectSnmpVersion
                Case Is = "SNMP V1"
                    oAgentparam.Version = SnmpSharpNet.SnmpVersion.Ver1
                    oResponse = New SnmpSharpNet.SnmpV1Packet

                Case Is = "SNMP V2C"
                    oAgentparam.Version = SnmpSharpNet.SnmpVersion.Ver2
                    oResponse = New SnmpSharpNet.SnmpV2Packet

                Case Is = "SNMP V3"
                    oAgentparam.Version = SnmpSharpNet.SnmpVersion.Ver3
                    oResponse = New SnmpSharpNet.SnmpV3Packet

                Case Else

            End Select

            Dim oIpAddress As New SnmpSharpNet.IpAddress(DeviceAddress)
            Dim oTarget As New UdpTarget(CType(oIpAddress, System.Net.IPAddress), 161, 2000, 1)
            oPdu = New Pdu(PduType.Get)
            oPdu.VbList.Add(ResourceStrings.GetString(82386066))
            oPdu.VbList.Add(ResourceStrings.GetString(82390088))
            oPdu.VbList.Add(ResourceStrings.GetString(82399042))
            oPdu.VbList.Add(ResourceStrings.GetString(82439233))
            oPdu.VbList.Add(ResourceStrings.GetString(82439209))
            oPdu.VbList.Add(ResourceStrings.GetString(82436187))
            oPdu.VbList.Add(ResourceStrings.GetString(82436163))
            oPdu.VbList.Add(ResourceStrings.GetString(82436139))
            oPdu.VbList.Add(ResourceStrings.GetString(82439498))
            oPdu.VbList.Add(ResourceStrings.GetString(82397360))
            oPdu.VbList.Add(ResourceStrings.GetString(82397317))
            oPdu.VbList.Add(ResourceStrings.GetString(82397270))
            oPdu.VbList.Add(ResourceStrings.GetString(82397211))
            oPdu.VbList.Add(ResourceStrings.GetString(82397679))

            Try
                oResponse = oTarget.Request(oPdu, oAgentparam)
            Finally
                oTarget.Close()
            End Try

            oPortStatus = String.Empty
            oPortStatusStr = oResponse.Pdu.VbList(7).Value.ToString

            Select Case oPortStatusStr

                Case Is = "1"
                    oPortStatus = "Up"

                Case Is = "2"
                    oPortStatus = "Down"

                Case Is = "3"
                    oPortStatus = "Testing"

                Case Is = "4"
                    oPortStatus = "Unknown"

                Case Is = "5"
                    oPortStatus = "Dormant"

            End Select

            Versao_dados = oResponse.Pdu.VbList(0).Value.ToString
            DeviceHostName = oResponse.Pdu.VbList(1).Value.ToString
            Dim DeviceModel As String = oResponse.Pdu.VbList(2).Value.ToString
            Dim SysLocation As String = oResponse.Pdu.VbList(3).Value.ToString
            Dim sysContact As String = oResponse.Pdu.VbList(4).Value.ToString
            Dim SerialNumber As String = oResponse.Pdu.VbList(5).Value.ToString
            Dim DeviceMACAddress As String = oResponse.Pdu.VbList(6).Value.ToString
            PageCount = CInt(oResponse.Pdu.VbList(8).Value.ToString)
            Dim Counter9 As Integer = CInt(oResponse.Pdu.VbList(9).Value.ToString)
            Dim Counter10 As Integer = CInt(oResponse.Pdu.VbList(10).Value.ToString)
            Dim Counter11 As Integer = CInt(oResponse.Pdu.VbList(11).Value.ToString)
            Dim TotalPgWEB As Integer = CInt(oResponse.Pdu.VbList(12).Value.ToString)
            Dim TotalPgPCL As Integer = CInt(oResponse.Pdu.VbList(13).Value.ToString)
            Dim DeviceAgeCount As Integer = QueryValueInt(DeviceAddress, CommunityString, SnmpVersion, ResourceStrings.GetString(82397619)) + TotalPgPCL + TotalPgWEB

            oJobName = "Device Default Configuration"

            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & GetDataTime & ";" & DeviceHostName & ResourceStrings.GetString(82436922) & PageCount)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & GetDataTime & ";" & DeviceHostName & ResourceStrings.GetString(82437538) & Counter9)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & GetDataTime & ";" & DeviceHostName & ResourceStrings.GetString(82437526) & Counter10)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & GetDataTime & ";" & DeviceHostName & ResourceStrings.GetString(82437499) & Counter11)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & GetDataTime & ";" & DeviceHostName & ResourceStrings.GetString(82437485) & DeviceAgeCount)

            QueryPrinterStatus(DeviceAddress, CommunityString, SnmpVersion)

            'Gravação do xml de captura'
            Try

                WriteXMLData(DeviceAddress, CommunityString, SnmpVersion, oJobName, Versao_dados, DeviceHostName, GetDataTime)
                SaveInventoryReport(_deviceName, _deviceSerial, GetDataTime, oJobName, Versao_dados, DeviceHostName, DeviceModel, sysContact, oPortStatus, DeviceMACAddress, SerialNumber, DeviceAddress, SysLocation, ChaveFiltro, ChaveDados)

            Catch ex As Exception

                _errorLog.Add("->")
                _errorLog.Add(Format(Date.Now, "yyyy/MM/dd") & " - Erro de captura dos dados!")
                _errorLog.Add(Format(Date.Now, "yyyy/MM/dd") & " - " & ex.Message)
                _errorLog.Add("->")
                GravaLogError()

            End Try

            Alertas = GetDeviceAlerts(DeviceAddress, CommunityString, SnmpVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(DeviceAddress, CommunityString, SnmpVersion, DeviceHostName, _deviceName, _deviceSerial, PageCount)

        Catch ex As SnmpException

            _errorLog.Add("->")
            _errorLog.Add(Format(Date.Now, "yyyy/MM/dd") & ResourceStrings.GetString(82395235))
            _errorLog.Add(Format(Date.Now, "yyyy/MM/dd") & " - " & DeviceAddress)
            _errorLog.Add(Format(Date.Now, "yyyy/MM/dd") & " - " & ex.Message)
            _errorLog.Add("->")

            GravaLogError()
        End Try

    End Sub

    Private Sub ImportDeviceReport(DeviceAddress As String, CommunityString As String, SnmpVersion As String, Loggued As Boolean)

        Dim oResponse As Object
        Dim oPdu As Pdu
        Dim DeviceHostName, oPortStatus, GetDataTime, oPortStatusStr As String
        Dim oAgentparam As SnmpSharpNet.AgentParameters
        Dim ReportLines As ArrayList
        Dim oReader As StreamReader
        Dim PageCount, TotalPaginasPCLPrint As Integer
        Dim Versao_dados, SelectSnmpVersion As String
        Dim TotalPaginasPCLCopy As Integer
        Dim oJobName As String
        Dim oWebClient As WebClient
        Dim oFields As String()
        Dim octetCommunity As OctetString
        Dim ChaveFiltro, ChaveDados As String
        Dim oIpAddress As SnmpSharpNet.IpAddress
        Dim oTarget As UdpTarget
        Dim DeviceModel, SysLocation, sysContact, SerialNumber, DeviceMACAddress As String
        Dim oCulture As CultureInfo

        Try
            DeviceHomolog = ResourceStrings.GetString(82437252)
            octetCommunity = New OctetString(CommunityString)
            oAgentparam = New AgentParameters(octetCommunity)
            ChaveFiltro = ResourceStrings.GetString(82443000)
            ChaveDados = ResourceStrings.GetString(82437233)
            GetDataTime = Format(Date.Now, "yyyy/MM/dd")

            _reportLines.Clear()

            SelectSnmpVersion = SnmpVersion.ToUpper.Trim

            Select Case SelectSnmpVersion
                Case Is = "SNMP V1"
                    oAgentparam.Version = SnmpSharpNet.SnmpVersion.Ver1
                    oResponse = New SnmpSharpNet.SnmpV1Packet

                Case Is = "SNMP V2C"
                    oAgentparam.Version = SnmpSharpNet.SnmpVersion.Ver2
                    oResponse = New SnmpSharpNet.SnmpV2Packet

                Case Is = "SNMP V3"
                    oAgentparam.Version = SnmpSharpNet.SnmpVersion.Ver3
                    oResponse = New SnmpSharpNet.SnmpV3Packet

                Case Else

            End Select

            oIpAddress = New SnmpSharpNet.IpAddress(DeviceAddress)
            oTarget = New UdpTarget(CType(oIpAddress, System.Net.IPAddress), 161, 2000, 1)
            oPdu = New Pdu(PduType.Get)

            oPdu.VbList.Add(ResourceStrings.GetString(82412720))
            oPdu.VbList.Add(ResourceStrings.GetString(82392063))
            oPdu.VbList.Add(ResourceStrings.GetString(82396021))
            oPdu.VbList.Add(ResourceStrings.GetString(82391976))
            oPdu.VbList.Add(ResourceStrings.GetString(82439209))
            oPdu.VbList.Add(ResourceStrings.GetString(82397990))
            oPdu.VbList.Add(ResourceStrings.GetString(82398015))
            oPdu.VbList.Add(ResourceStrings.GetString(82436139))
            oPdu.VbList.Add(ResourceStrings.GetString(82439184))

            Try
                oResponse = oTarget.Request(oPdu, oAgentparam)
            Finally
                oTarget.Close()
            End Try

            oPortStatus = String.Empty
            oPortStatusStr = oResponse.Pdu.VbList(7).Value.ToString

            Select Case oPortStatusStr

                Case Is = "1"
                    oPortStatus = "Up"

                Case Is = "2"
                    oPortStatus = "Down"

                Case Is = "3"
                    oPortStatus = "Testing"

                Case Is = "4"
                    oPortStatus = "Unknown"

                Case Is = "5"
                    oPortStatus = "Dormant"

            End Select

            PageCount = CInt(oResponse.Pdu.VbList(8).Value.ToString)
            TotalPaginasPCLPrint = 0
            TotalPaginasPCLCopy = 0
            oJobName = "Device Default Configuration"
            Versao_dados = oResponse.Pdu.VbList(0).Value.ToString
            DeviceHostName = oResponse.Pdu.VbList(1).Value.ToString
            DeviceModel = oResponse.Pdu.VbList(2).Value.ToString
            SysLocation = oResponse.Pdu.VbList(3).Value.ToString
            sysContact = oResponse.Pdu.VbList(4).Value.ToString
            SerialNumber = oResponse.Pdu.VbList(5).Value.ToString
            DeviceMACAddress = oResponse.Pdu.VbList(6).Value.ToString

            Try
                If Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False) Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))
                End If

                Dim certCallback As RemoteCertificateValidationCallback = New RemoteCertificateValidationCallback(
                    Function(sender As Object, certificate As X509Certificate, chain As X509Chain, policyErrors As SslPolicyErrors)
                        If policyErrors = SslPolicyErrors.None Then
                            Return True
                        End If
                        Dim oRequest As HttpWebRequest = TryCast(sender, HttpWebRequest)
                        Return oRequest IsNot Nothing AndAlso String.Equals(oRequest.RequestUri.Host, DeviceAddress, StringComparison.OrdinalIgnoreCase)
                    End Function)

                Dim ReportFilePath As String = My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & DeviceHostName
                Dim ReportFolder As String = Path.GetDirectoryName(Path.GetFullPath(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & "_"))
                If Not String.Equals(Path.GetDirectoryName(Path.GetFullPath(ReportFilePath)), ReportFolder, StringComparison.OrdinalIgnoreCase) Then
                    Exit Try
                End If

                oWebClient = New DeviceWebClient(certCallback)
                oWebClient.DownloadFile(ResourceStrings.GetString(82381403) & DeviceAddress & ResourceStrings.GetString(82396159), ReportFilePath)
                oWebClient.Dispose()

                ReportLines = New ArrayList
                ReportLines.Clear()
                oCulture = New CultureInfo(ResourceStrings.GetString(82396114))
                oReader = New StreamReader(ReportFilePath, Encoding.GetEncoding(oCulture.TextInfo.ANSICodePage))

                While Not oReader.EndOfStream
                    ReportLines.Add(oReader.ReadLine)
                End While

                oReader.Close()
                oReader.Dispose()

                If ReportLines.Count > 1 Then
                    oFields = ReportLines(1).ToString.Replace(ResourceStrings.GetString(82414433), String.Empty).Split(New Char() {","c})
                    TotalPaginasPCLCopy = CInt(oFields(11).Trim)
                    TotalPaginasPCLPrint = CInt(oFields(10).Trim)
                    QueryTonerLevels(DeviceAddress, CommunityString, SnmpVersion, Versao_dados, DeviceHostName, PageCount, TotalPaginasPCLPrint)
                End If

                Try
                    File.Delete(ReportFilePath)
                Catch ex As Exception
                End Try

            Catch ex As Exception
            End Try

            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & GetDataTime & ";" & DeviceHostName & ResourceStrings.GetString(82436922) & PageCount)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & GetDataTime & ";" & DeviceHostName & ResourceStrings.GetString(82443894) & TotalPaginasPCLCopy)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & GetDataTime & ";" & DeviceHostName & ResourceStrings.GetString(82443870) & TotalPaginasPCLPrint)

            Alertas = GetDeviceAlerts(DeviceAddress, CommunityString, SnmpVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(DeviceAddress, CommunityString, SnmpVersion, DeviceHostName, _deviceName, _deviceSerial, PageCount)

            'Gravação do xml de captura'
            Try
                WriteXMLData(DeviceAddress, CommunityString, SnmpVersion, oJobName, Versao_dados, DeviceHostName, GetDataTime)
                SaveInventoryReport(_deviceName, _deviceSerial, GetDataTime, oJobName, Versao_dados, DeviceHostName, DeviceModel, sysContact, oPortStatus, SerialNumber, DeviceMACAddress, DeviceAddress, SysLocation, ChaveFiltro, ChaveDados)
            Catch ex As Exception

                _errorLog.Add("->")
                _errorLog.Add(Format(Date.Now, "yyyy/MM/dd") & " - Erro de captura dos dados!")
                _errorLog.Add(Format(Date.Now, "yyyy/MM/dd") & " - " & ex.Message)
                _errorLog.Add("->")
                GravaLogError()

            End Try

        Catch ex As SnmpException

            _errorLog.Add("->")
            _errorLog.Add(Format(Date.Now, "yyyy/MM/dd") & ResourceStrings.GetString(82392637))
            _errorLog.Add(Format(Date.Now, "yyyy/MM/dd") & " - " & DeviceAddress)
            _errorLog.Add(Format(Date.Now, "yyyy/MM/dd") & " - " & ex.Message)
            _errorLog.Add("->")

            GravaLogError()
        End Try

    End Sub
End Class
