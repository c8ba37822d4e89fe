Option Strict Off
Option Explicit On
Imports System.Management

Imports TALDEFEN.Common
Imports SnmpSharpNet

Imports System.Text
Imports System.Data.SqlClient
Imports TorneRo.Resources


Partial Public Class GetData


    Private Shared Function AcceptPollPrinterCertificate(ByVal sender As Object, ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain, ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
        If sslPolicyErrors = System.Net.Security.SslPolicyErrors.None Then Return True
        Dim request As System.Net.HttpWebRequest = TryCast(sender, System.Net.HttpWebRequest)
        If request Is Nothing OrElse request.Address Is Nothing Then Return False
        SyncLock _printerHosts
            Return _printerHosts.Contains(request.Address.DnsSafeHost)
        End SyncLock
    End Function

    Private Sub PollPrinter(ByVal ip As String, ByVal comm As String, ByVal Version As String, ByVal poll_Override As Boolean)
        _logger.TraceLog(ResourceStrings.GetString(82317972) & ip, ResourceStrings.GetString(82358185))
        Try
            Dim str As String
            Dim obj As Object
            'Set up packet parameters
            Dim oct As New OctetString(comm)
            Dim aparam As New AgentParameters(oct)
            Dim sqlObject_id As String = ResourceStrings.GetString(82443000)
            Dim active_status As String = ResourceStrings.GetString(82437233)
            Dim time_stamp_now As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim poll_date As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()

            'Determine version of SNMP used
            Select Case Version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    aparam.Version = SnmpVersion.Ver1
                    obj = New SnmpSharpNet.SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    aparam.Version = SnmpVersion.Ver2
                    obj = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    aparam.Version = SnmpVersion.Ver3
                    obj = New SnmpSharpNet.SnmpV3Packet
            End Select
            'Define packet destination
            Dim address As New IpAddress(ip)
            Dim target As New UdpTarget(address, 161, 2000, 1)
            'Build pdu request
            Dim pdu As New Pdu(PduType.Get)
            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82368311))
            pdu.VbList.Add(ResourceStrings.GetString(82371372))
            pdu.VbList.Add(ResourceStrings.GetString(82314850))
            'Send request, receive response
            Try
                obj = target.Request(pdu, aparam)
            Finally
                target.Close()
            End Try
            Dim device_status As String = obj.Pdu.VbList(0).Value.ToString
            Dim device_label As String = ResourceStrings.GetString(82433432)
            Dim active_color As String = obj.Pdu.VbList(1).Value.ToString
            Dim traffic_info As String = obj.Pdu.VbList(2).Value.ToString
            Dim media_type As String = HexToString(obj.Pdu.VbList(4).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim active_version As String = HexToString(obj.Pdu.VbList(5).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            _logger.TraceLog(ResourceStrings.GetString(82317972) & ip, device_status)
            _logger.TraceLog(ResourceStrings.GetString(82317972) & ip, device_label)
            _logger.TraceLog(ResourceStrings.GetString(82317972) & ip, active_color)
            _logger.TraceLog(ResourceStrings.GetString(82317972) & ip, traffic_info)
            _logger.TraceLog(ResourceStrings.GetString(82317972) & ip, media_type)
            _logger.TraceLog(ResourceStrings.GetString(82317972) & ip, active_version)

            Dim active_status_text As String = String.Empty

            'find and set device status
            str = obj.Pdu.VbList(3).Value.ToString
            Select Case str
                Case ResourceStrings.GetString(82437027)
                    active_status_text = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    active_status_text = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    active_status_text = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    active_status_text = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    active_status_text = ResourceStrings.GetString(82436943)
            End Select

            _logger.TraceLog(ResourceStrings.GetString(82317972) & ip, active_status_text)

            Try
                Dim black_remaining As Integer = 0
                Dim cyan_remaining As Integer = 0
                Dim black_used As Integer = 0
                Dim magneta_used As Integer = 0
                Dim cyan_used As Integer = 0
                Dim yellow_used As Integer = 0
                Dim yellow_remaining As Integer = 0
                Dim magneta_remaining As Integer = 0
                Dim fuser_maintain_val As Integer = QueryValueInt(ip, comm, Version, ResourceStrings.GetString(82439498))
                Dim fuser_max_val As Integer = QueryValueInt(ip, comm, Version, ResourceStrings.GetString(82372784))
                Dim tcm_used_val As Integer = QueryValueInt(ip, comm, Version, ResourceStrings.GetString(82372839))
                Dim page_read As Boolean = False

                Try
                    'Accept the printer's own certificate for its web page
                    SyncLock _printerHosts
                        _printerHosts.Add(ip.Trim().Trim("["c, "]"c))
                    End SyncLock
                    Dim wc As New DeviceWebClient(New System.Net.Security.RemoteCertificateValidationCallback(AddressOf AcceptPollPrinterCertificate))
                    Dim html As String = wc.DownloadString(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82375531))

                    html = html.ToString.Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82319634)) _
                        .Replace(Chr(34), Chr(39))

                    _logger.TraceLog(ResourceStrings.GetString(82317972) & ip, html)
                    _logger.TraceLog(ResourceStrings.GetString(82317972) & ip, ResourceStrings.GetString(82319628))
                    Dim rexps As ArrayList = New ArrayList()
                    rexps.Clear()
                    rexps.AddRange(html.Split(Chr(124)))
                    For Each ln As Object In rexps
                        _logger.TraceLog(ResourceStrings.GetString(82317972) & ln, html)

                        If ln.ToString.Contains(ResourceStrings.GetString(82321349)) = True Then
                            Dim tmp() As String = ln.ToString.Replace(ResourceStrings.GetString(82321349), String.Empty).Replace( _
                                ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            black_remaining = black_remaining + CInt(tmp(0).Trim)
                        End If
                        If ln.ToString.Contains(ResourceStrings.GetString(82317928)) = True Then
                            Dim tmp() As String = ln.ToString.Replace(ResourceStrings.GetString(82317928), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty) _
                                .Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            black_used = black_used + CInt(tmp(0).Trim)
                        End If
                        If ln.ToString.Contains(ResourceStrings.GetString(82317855)) = True Then
                            Dim tmp() As String = ln.ToString.Replace(ResourceStrings.GetString(82317855), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty) _
                                .Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            cyan_remaining = cyan_remaining + CInt(tmp(0).Trim)
                        End If
                        If ln.ToString.Contains(ResourceStrings.GetString(82321256)) = True Then
                            Dim tmp() As String = ln.ToString.Replace(ResourceStrings.GetString(82321256), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty) _
                                .Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            cyan_used = cyan_used + CInt(tmp(0).Trim)
                        End If
                        If ln.ToString.Contains(ResourceStrings.GetString(82321180)) = True Then
                            Dim tmp() As String = ln.ToString.Replace(ResourceStrings.GetString(82321180), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty) _
                                .Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            magneta_remaining = magneta_remaining + CInt(tmp(0).Trim)
                        End If
                        If ln.ToString.Contains(ResourceStrings.GetString(82317505)) = True Then
                            Dim tmp() As String = ln.ToString.Replace(ResourceStrings.GetString(82317505), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty) _
                                .Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            magneta_used = magneta_used + CInt(tmp(0).Trim)
                        End If

                        If ln.ToString.Contains(ResourceStrings.GetString(82317779)) = True Then
                            Dim tmp() As String = ln.ToString.Replace(ResourceStrings.GetString(82317779), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty) _
                                .Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            yellow_remaining = yellow_remaining + CInt(tmp(0).Trim)
                        End If
                        If ln.ToString.Contains(ResourceStrings.GetString(82320604)) = True Then
                            Dim tmp() As String = ln.ToString.Replace(ResourceStrings.GetString(82320604), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty) _
                                .Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            yellow_used = yellow_used + CInt(tmp(0).Trim)
                        End If

                    Next
                    page_read = True
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82317972) & ip, ex.Message)
                End Try


                If page_read Then
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_stamp_now & ResourceStrings.GetString(82438990) & media_type & ResourceStrings.GetString(82436922) & black_remaining)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_stamp_now & ResourceStrings.GetString(82438990) & media_type & ResourceStrings.GetString(82443894) & cyan_remaining)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_stamp_now & ResourceStrings.GetString(82438990) & media_type & ResourceStrings.GetString(82443870) & black_used)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_stamp_now & ResourceStrings.GetString(82438990) & media_type & ResourceStrings.GetString(82437526) & cyan_used)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_stamp_now & ResourceStrings.GetString(82438990) & media_type & ResourceStrings.GetString(82437538) & magneta_used)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_stamp_now & ResourceStrings.GetString(82438990) & media_type & ResourceStrings.GetString(82380239) & yellow_remaining)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_stamp_now & ResourceStrings.GetString(82438990) & media_type & ResourceStrings.GetString(82437485) & yellow_used)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_stamp_now & ResourceStrings.GetString(82438990) & media_type & ResourceStrings.GetString(82381431) & fuser_maintain_val)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_stamp_now & ResourceStrings.GetString(82438990) & media_type & ResourceStrings.GetString(82319590) & tcm_used_val)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_stamp_now & ResourceStrings.GetString(82438990) & media_type & ResourceStrings.GetString(82319553) & fuser_max_val)
                StoreTonerPercent(ip, comm, Version, poll_date, fuser_maintain_val, fuser_max_val, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, device_status, ResourceStrings.GetString(82433432), _deviceSerial, media_type)
                StoreTonerPercent(ip, comm, Version, poll_date, fuser_maintain_val, fuser_max_val, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), ResourceStrings.GetString(82372912), _dh.Toner, _dh.Color_Cyan, device_status, ResourceStrings.GetString(82433432), _deviceSerial, media_type)
                StoreTonerPercent(ip, comm, Version, poll_date, fuser_maintain_val, fuser_max_val, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), ResourceStrings.GetString(82373335), _dh.Toner, _dh.Color_Magenta, device_status, ResourceStrings.GetString(82433432), _deviceSerial, media_type)
                StoreTonerPercent(ip, comm, Version, poll_date, fuser_maintain_val, fuser_max_val, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), ResourceStrings.GetString(82373226), _dh.Toner, _dh.Color_Yellow, device_status, ResourceStrings.GetString(82433432), _deviceSerial, media_type)
                StoreTonerPercent(ip, comm, Version, poll_date, black_remaining, 0, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), String.Empty, _dh.Fuser, _dh.Color_Na, device_status, ResourceStrings.GetString(82433432), _deviceSerial, media_type)
                StoreTonerPercent(ip, comm, Version, poll_date, black_remaining, 0, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), String.Empty, _dh.Document_Feeder, _dh.Color_Na, device_status, ResourceStrings.GetString(82433432), _deviceSerial, media_type)
                StoreTonerPercent(ip, comm, Version, poll_date, black_remaining, 0, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), String.Empty, _dh.Clean_Document_Feeder_Rollers, _dh.Color_Na, device_status, ResourceStrings.GetString(82433432), _deviceSerial, media_type)
                End If

                WriteXMLData(ip, comm, Version, device_label, device_status, media_type, time_stamp_now)
                SaveInventoryReport(_deviceName, _deviceSerial, time_stamp_now, device_label, device_status, media_type, active_version, traffic_info, active_status_text, String.Empty, String.Empty, ip, active_color, sqlObject_id, active_status)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82317972) & ip, ResourceStrings.GetString(82371497) & ex.Message)
            End Try
        Catch ex As SnmpSharpNet.SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82317972) & ip, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82317972) & ip, ex.Message)
        End Try
    End Sub


End Class
