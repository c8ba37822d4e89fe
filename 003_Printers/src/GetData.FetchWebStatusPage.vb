Option Explicit On
Option Strict Off

Imports System.ServiceProcess
Imports System.Runtime.InteropServices
Imports System.Xml.XPath
Imports System.Math
Imports System.Data.SqlClient
Imports System.Net 'Objetos de red
Imports System.Net.Security
Imports SnmpSharpNet
Imports System.Management
Imports System.Object

Partial Public Class GetData

    Private Sub FetchWebStatusPage(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal if_session As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82418572), ResourceStrings.GetString(82379739))
            DeviceHomolog = String.Empty
            '----------------- Prepare Parameters to connect -------------------------------
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82418572), ResourceStrings.GetString(82379712))
            Dim text As String = ResourceStrings.GetString(82433432)
            Dim device_descr As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82386066))
            Dim serial As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82390088))
            Dim device_serial_home As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82439233))
            Dim device_alias_home As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442456))
            Dim device_alias As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436163)).Replace(" ", String.Empty))
            Dim device_Serial As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436187)).Replace(" ", String.Empty))
            Dim model As String = HexToString(StripHexPairs(QueryValueText(ip, community, version, ResourceStrings.GetString(82370789)).Replace(" ", String.Empty), "00", "01"))
            Dim dat_fecha As String = Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss")
            Dim dat_fecha_corta As String = Format(DateTime.Now, "yyyy-MM-dd H:mm")
            Dim alerta_device As String = ResourceStrings.GetString(82443000)
            Dim alerta_device_home As String = ResourceStrings.GetString(82439333)
            _logger.TraceLog(ResourceStrings.GetString(82418572), ResourceStrings.GetString(82379703))
            _logger.TraceLog(ResourceStrings.GetString(82418572), ResourceStrings.GetString(82379679))
            Dim printerstatus As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442432))
            _logger.TraceLog(ResourceStrings.GetString(82418572), ResourceStrings.GetString(82379655))
            '------------------ Reading Variables --------------------------------------------
            Try
                Dim j As Int32 = 0
                Dim oi As Int32 = 0
                Dim s As Int32 = 0
                Dim temp As String = String.Empty
                Dim client As New DeviceWebClient(Function(sender, certificate, chain, errors) errors = SslPolicyErrors.None OrElse (TypeOf sender Is HttpWebRequest AndAlso String.Equals(DirectCast(sender, HttpWebRequest).RequestUri.Host, ip, StringComparison.OrdinalIgnoreCase)))
                temp = client.DownloadString(ResourceStrings.GetString(82389888) & ip & ResourceStrings.GetString(82377966))
                temp = temp.Replace("<"c, "|"c).Replace(">"c, "|"c)
                client.Dispose()
                _logger.TraceLog(ResourceStrings.GetString(82418572), temp)

                _logger.TraceLog(ResourceStrings.GetString(82418572), ResourceStrings.GetString(82320911))
                Dim parts() As String = temp.Split("|"c)
                Dim partsarray As New ArrayList
                partsarray.Clear()
                For Each item As String In parts
                    Try
                        Dim divsion_coma() As String = item.Split(","c)
                        Dim myvalue As Integer = CInt(divsion_coma(0).Replace(ResourceStrings.GetString(82402764), String.Empty))
                        partsarray.Add(myvalue)
                    Catch
                    End Try
                Next
                For n As Integer = 0 To partsarray.Count - 1
                    _logger.TraceLog(ResourceStrings.GetString(82418572), ResourceStrings.GetString(82321403) & n & ResourceStrings.GetString(82321398) & partsarray.Item(n))
                Next

                s = CInt(partsarray.Item(115))
                oi = CInt(partsarray.Item(113))
                j = CInt(partsarray.Item(114))

                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & dat_fecha & "," & serial & ResourceStrings.GetString(82436922) & CStr(s))
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & dat_fecha & "," & serial & ResourceStrings.GetString(82443894) & CStr(oi))
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & dat_fecha & "," & serial & ResourceStrings.GetString(82443870) & CStr(j))
                '--------------- Reading Supplies
                StoreTonerPercent(ip, community, version, dat_fecha_corta, s, j, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, device_descr, text, _deviceSerial, serial)
                StoreTonerPercent(ip, community, version, dat_fecha_corta, s, j, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), ResourceStrings.GetString(82372912), _dh.Toner, _dh.Color_Cyan, device_descr, text, _deviceSerial, serial)
                StoreTonerPercent(ip, community, version, dat_fecha_corta, s, j, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), ResourceStrings.GetString(82373335), _dh.Toner, _dh.Color_Magenta, device_descr, text, _deviceSerial, serial)
                StoreTonerPercent(ip, community, version, dat_fecha_corta, s, j, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), ResourceStrings.GetString(82373226), _dh.Toner, _dh.Color_Yellow, device_descr, text, _deviceSerial, serial)
                StoreTonerPercent(ip, community, version, dat_fecha_corta, s, j, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), String.Empty, _dh.Fuser, _dh.Color_Na, device_descr, text, _deviceSerial, serial)
                StoreTonerPercent(ip, community, version, dat_fecha_corta, s, j, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), String.Empty, _dh.Image_Transfer_Kit, _dh.Color_Na, device_descr, text, _deviceSerial, serial)
                Alertas = GetDeviceAlerts(ip, community, version)
                Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, serial, _deviceName, _deviceSerial, s)

                WriteXMLData(ip, community, version, text, device_descr, serial, dat_fecha)
                SaveInventoryReport(_deviceName, _deviceSerial, dat_fecha, text, device_descr, serial, model, device_alias_home, String.Empty, device_alias.Replace(","c, "#"c), device_Serial.Replace(","c, "#"c), ip, device_serial_home.Replace(","c, "#"c), alerta_device, alerta_device_home)
                '-------------------------------------------------------------------------------------
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82418572), ResourceStrings.GetString(82319531) & ex.Message)
            End Try

        Catch exception As SnmpSharpNet.SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82418572), ResourceStrings.GetString(82379631) & exception.Message)
        End Try
    End Sub

    Private Sub FetchBasicCounters(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal if_session As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82424209), ResourceStrings.GetString(82379739))
            DeviceHomolog = String.Empty
            '----------------- Prepare Parameters to connect -------------------------------
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82424209), ResourceStrings.GetString(82379712))
            Dim text As String = ResourceStrings.GetString(82433432)
            Dim device_descr As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82386066))
            Dim serial As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82390088))
            Dim device_serial_home As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82439233))
            Dim device_alias_home As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442456))
            Dim device_alias As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436163)).Replace(" ", String.Empty))
            Dim device_Serial As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436187)).Replace(" ", String.Empty))
            Dim model As String = HexToString(StripHexPairs(QueryValueText(ip, community, version, ResourceStrings.GetString(82370789)).Replace(" ", String.Empty), "00", "01", "08"))
            Dim dat_fecha As String = Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss")
            Dim dat_fecha_corta As String = Format(DateTime.Now, "yyyy-MM-dd H:mm")
            Dim alerta_device As String = ResourceStrings.GetString(82443000)
            Dim alerta_device_home As String = ResourceStrings.GetString(82437233)
            _logger.TraceLog(ResourceStrings.GetString(82424209), ResourceStrings.GetString(82379703))
            _logger.TraceLog(ResourceStrings.GetString(82424209), ResourceStrings.GetString(82379679))
            Dim printerstatus As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442432))
            _logger.TraceLog(ResourceStrings.GetString(82424209), ResourceStrings.GetString(82379655))
            '------------------ Reading Variables --------------------------------------------
            Try
                Dim C_big As Int32 = QueryValueInt(ip, community, version, ResourceStrings.GetString(82370678))
                Dim C_small As Int32 = QueryValueInt(ip, community, version, ResourceStrings.GetString(82372839))
                Dim C_Be_in_mid As Int32 = QueryValueInt(ip, community, version, ResourceStrings.GetString(82372784))
                Dim C_Be_in_sma As Int32 = QueryValueInt(ip, community, version, ResourceStrings.GetString(82372749))

                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & dat_fecha & "," & serial & ResourceStrings.GetString(82436922) & CStr(C_big))
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & dat_fecha & "," & serial & ResourceStrings.GetString(82443894) & CStr(C_small))
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & dat_fecha & "," & serial & ResourceStrings.GetString(82443870) & CStr(C_Be_in_mid))
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & dat_fecha & "," & serial & ResourceStrings.GetString(82390642) & CStr(C_Be_in_sma))

                '--------------- Reading Toners Supplies
                StoreTonerPercent(ip, community, version, dat_fecha_corta, C_big, C_Be_in_mid, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, device_descr, text, _deviceSerial, serial)
                StoreTonerPercent(ip, community, version, dat_fecha_corta, C_big, C_Be_in_mid, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), ResourceStrings.GetString(82372912), _dh.Toner, _dh.Color_Cyan, device_descr, text, _deviceSerial, serial)
                StoreTonerPercent(ip, community, version, dat_fecha_corta, C_big, C_Be_in_mid, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), ResourceStrings.GetString(82373335), _dh.Toner, _dh.Color_Magenta, device_descr, text, _deviceSerial, serial)
                StoreTonerPercent(ip, community, version, dat_fecha_corta, C_big, C_Be_in_mid, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), ResourceStrings.GetString(82373226), _dh.Toner, _dh.Color_Yellow, device_descr, text, _deviceSerial, serial)

                Alertas = GetDeviceAlerts(ip, community, version)
                Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, serial, _deviceName, _deviceSerial, C_big)

                WriteXMLData(ip, community, version, text, device_descr, serial, dat_fecha)
                SaveInventoryReport(_deviceName, _deviceSerial, dat_fecha, text, device_descr, serial, model, device_alias_home, String.Empty, device_alias.Replace(","c, "#"c), device_Serial.Replace(","c, "#"c), ip, device_serial_home.Replace(","c, "#"c), alerta_device, alerta_device_home)
                '-------------------------------------------------------------------------------------
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82424209), ResourceStrings.GetString(82319531) & ex.Message)
            End Try

        Catch exception As SnmpSharpNet.SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82424209), ResourceStrings.GetString(82379631) & exception.Message)
        End Try
    End Sub

    Private Sub PollSnmpDevice(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal if_session As Boolean)
        Dim item As Object
        _logger.TraceLog(ResourceStrings.GetString(82321383) & ip, ResourceStrings.GetString(82358185))
        Try
            Dim packet As Object
            '--------------- Establishing Parameters of Agent
            Dim UserCommunity As OctetString
            UserCommunity = New OctetString(community)
            Dim userParams As AgentParameters
            userParams = New AgentParameters(UserCommunity)
            Dim alerta_device As String = ResourceStrings.GetString(82439336)
            Dim alerta_device_home As String = ResourceStrings.GetString(82437233)
            Dim dat_fecha As String = Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss")
            Dim dat_fecha_corta As String = Format(DateTime.Now, "yyyy-MM-dd H:mm")
            _reportLines.Clear()
            Select Case version.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    userParams.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    userParams.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    userParams.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet()
            End Select

            Dim agentAddress As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(ip)
            Dim target As UdpTarget = New UdpTarget(CType(agentAddress, Net.IPAddress), 161, 2000, 1)

            Dim pduRequest As Pdu = New Pdu(PduType.Get)
            pduRequest.VbList.Add(ResourceStrings.GetString(82412720))
            pduRequest.VbList.Add(ResourceStrings.GetString(82391976))
            pduRequest.VbList.Add(ResourceStrings.GetString(82439209))
            pduRequest.VbList.Add(ResourceStrings.GetString(82436139))
            pduRequest.VbList.Add(ResourceStrings.GetString(82368311))
            pduRequest.VbList.Add(ResourceStrings.GetString(82371372))
            pduRequest.VbList.Add(ResourceStrings.GetString(82314850))

            Try
                packet = target.Request(pduRequest, userParams)
            Finally
                target.Close()
            End Try

            Dim TextMessage As String = packet.Pdu.VbList(0).Value.ToString()
            Dim text As String = ResourceStrings.GetString(82433432)
            Dim actualMeterReading As String = packet.Pdu.VbList(1).Value.ToString()
            Dim deviceName As String = packet.Pdu.VbList(2).Value.ToString()
            Dim deviceSerial As String = HexToString(packet.Pdu.VbList(4).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace("00", String.Empty).Replace("01", String.Empty).Replace("08", String.Empty).Replace(" ", String.Empty))
            Dim devicemodel As String = HexToString(packet.Pdu.VbList(5).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace("00", String.Empty).Replace("01", String.Empty).Replace("08", String.Empty).Replace(" ", String.Empty))

            _logger.TraceLog(ResourceStrings.GetString(82321383) & ip, TextMessage)
            _logger.TraceLog(ResourceStrings.GetString(82321383) & ip, text)
            _logger.TraceLog(ResourceStrings.GetString(82321383) & ip, actualMeterReading)
            _logger.TraceLog(ResourceStrings.GetString(82321383) & ip, deviceName)
            _logger.TraceLog(ResourceStrings.GetString(82321383) & ip, deviceSerial)
            _logger.TraceLog(ResourceStrings.GetString(82321383) & ip, devicemodel)

            Dim printerStatusText As String = String.Empty
            Dim printerstatus As String = packet.Pdu.VbList(3).Value.ToString()
            Select Case printerstatus
                Case ResourceStrings.GetString(82437027)
                    printerStatusText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    printerStatusText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    printerStatusText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    printerStatusText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    printerStatusText = ResourceStrings.GetString(82436943)
            End Select
            _logger.TraceLog(ResourceStrings.GetString(82321383) & ip, printerStatusText)

            Try
                Dim totalCount As Int32 = 0
                Dim fourthCount As Int32 = 0
                Dim secondCount As Int32 = 0
                Dim sixthCount As Int32 = 0
                Dim fifthCount As Int32 = 0
                Dim thirdCount As Int32 = 0
                Dim meterValue As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82439498))
                Dim client As New DeviceWebClient(Function(sender, certificate, chain, errors) errors = SslPolicyErrors.None OrElse (TypeOf sender Is HttpWebRequest AndAlso String.Equals(DirectCast(sender, HttpWebRequest).RequestUri.Host, ip, StringComparison.OrdinalIgnoreCase)))
                Dim content As String = client.DownloadString(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82375531))
                client.Dispose()
                content = content.ToString().Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82319634)).Replace(""""c, "'"c)
                _logger.TraceLog(ResourceStrings.GetString(82321383) & ip, content)
                _logger.TraceLog(ResourceStrings.GetString(82321383) & ip, ResourceStrings.GetString(82319628))

                Dim lines As New ArrayList
                lines.Clear()
                lines.AddRange(content.Split("|"c))
                For Each item In lines
                    _logger.TraceLog(ResourceStrings.GetString(82321383) & ip, CStr(item))
                    If item.ToString().Contains(ResourceStrings.GetString(82321349)) Then
                        Dim values() As String = item.ToString().Replace(ResourceStrings.GetString(82321349), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(",", String.Empty).Split("."c)
                        totalCount += CInt(values(0).Trim())
                    End If
                    If item.ToString().Contains(ResourceStrings.GetString(82321256)) Then
                        Dim values() As String = item.ToString().Replace(ResourceStrings.GetString(82321256), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(",", String.Empty).Split("."c)
                        secondCount += CInt(values(0).Trim())
                    End If
                    If item.ToString().Contains(ResourceStrings.GetString(82321180)) Then
                        Dim values() As String = item.ToString().Replace(ResourceStrings.GetString(82321180), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(",", String.Empty).Split("."c)
                        thirdCount += CInt(values(0).Trim())
                    End If
                    If item.ToString().Contains(ResourceStrings.GetString(82317505)) Then
                        Dim values() As String = item.ToString().Replace(ResourceStrings.GetString(82317505), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(",", String.Empty).Split("."c)
                        fourthCount += CInt(values(0).Trim())
                    End If
                    If item.ToString().Contains(ResourceStrings.GetString(82317428)) Then
                        Dim values() As String = item.ToString().Replace(ResourceStrings.GetString(82317428), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(",", String.Empty).Split("."c)
                        fifthCount += CInt(values(0).Trim())
                    End If
                    If item.ToString().Contains(ResourceStrings.GetString(82320604)) Then
                        Dim values() As String = item.ToString().Replace(ResourceStrings.GetString(82320604), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(",", String.Empty).Split("."c)
                        sixthCount += CInt(values(0).Trim())
                    End If
                Next

                Try
                    If totalCount.Equals(0) Then
                        totalCount = thirdCount + secondCount + fourthCount
                    End If
                Catch
                End Try

                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & dat_fecha & "," & deviceSerial & ResourceStrings.GetString(82436922) & CStr(totalCount))
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & dat_fecha & "," & deviceSerial & ResourceStrings.GetString(82437526) & CStr(secondCount))
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & dat_fecha & "," & deviceSerial & ResourceStrings.GetString(82437538) & CStr(fourthCount))
                If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82317328)) Then
                    _reportLines.Add(_deviceName & "," & _deviceSerial & "," & dat_fecha & "," & deviceSerial & ResourceStrings.GetString(82317326) & CStr(fifthCount))
                End If
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & dat_fecha & "," & deviceSerial & ResourceStrings.GetString(82437485) & CStr(sixthCount))
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & dat_fecha & "," & deviceSerial & ResourceStrings.GetString(82381431) & CStr(meterValue))

                '--------------- Reading Supplies
                StoreTonerPercent(ip, community, version, dat_fecha_corta, totalCount, 0, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, TextMessage, ResourceStrings.GetString(82433432), _deviceSerial, deviceSerial)
                StoreTonerPercent(ip, community, version, dat_fecha_corta, totalCount, 0, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), String.Empty, _dh.Drum_Photoconductor, _dh.Color_Black, TextMessage, ResourceStrings.GetString(82433432), _deviceSerial, deviceSerial)
                StoreTonerPercent(ip, community, version, dat_fecha_corta, totalCount, 0, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), String.Empty, _dh.Developer, _dh.Color_Black, TextMessage, ResourceStrings.GetString(82433432), _deviceSerial, deviceSerial)
                StoreTonerPercent(ip, community, version, dat_fecha_corta, totalCount, 0, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), String.Empty, _dh.Fuser, _dh.Color_Na, TextMessage, ResourceStrings.GetString(82433432), _deviceSerial, deviceSerial)

                WriteXMLData(ip, community, version, text, TextMessage, deviceSerial, dat_fecha)
                SaveInventoryReport(_deviceName, _deviceSerial, dat_fecha, text, TextMessage, deviceSerial, devicemodel, deviceName, printerStatusText, String.Empty, String.Empty, ip, actualMeterReading, alerta_device, alerta_device_home)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82321383) & ip, ResourceStrings.GetString(82371497) & ex.Message)
            End Try

        Catch exception As SnmpSharpNet.SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82321383) & ip, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82321383) & ip, exception.Message)
        End Try
    End Sub

End Class
