' Two private routines poll one printer at an IP address and turn its answers into report lines,
' toner records, an XML write, an inventory record and device events. QueryPrinterViaSnmp sends
' one SNMP Get carrying seven identifiers, then downloads a counter page from the printer's web
' server and sums the counters named there. CollectPrinterReport instead makes many single-value
' queries through QueryValueText and QueryValueInt. Both clear the shared _reportLines list before
' filling it, and both take date and time from one reading of the clock. A failure in the counter
' stage is logged and ends that stage, so later steps in it do not run.
Imports SnmpSharpNet
Imports TorneRo.Resources.Library
Imports System.Security.Cryptography.X509Certificates
Imports System.Data.SqlClient
Imports System.Net
Imports System.Data.OleDb

Partial Public Class GetData

    ''' <summary>
    ''' Polls a printer with one batched SNMP Get plus an HTTP counter page. The version text picks
    ''' the protocol, and community becomes the agent's community string.
    ''' </summary>
    Private Sub QueryPrinterViaSnmp(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal pingOnly As Boolean)
        _logger.TraceLog("[HP] SNMP: " & ip, ResourceStrings.GetString(82358185))
        Try
            Dim printer_alert As String
            Dim command_sts, reponse_error_printer, printer_machine_model, printer_serial, installado, Ghostscript As String
            Dim itemptr1, packet As Object
            ' Each counter accumulates over every matching entry of the counter page, not just the
            ' first.
            Dim counter_total, counter_total_b, counter_total_c, counter_total_copy, counter_total_faxes, counter_total_v As Integer
            Dim tots As String
            Dim ArrayListTOTS As ArrayList
            Dim param As AgentParameters
            Dim Contacts As New OctetString(community)
            param = New AgentParameters(Contacts)
            ' Fixed mode tag passed to SaveInventoryReport; CollectPrinterReport takes its tag
            ' from a resource string instead.
            Dim MODE_DATA As String = "OBRIGATORIOS"
            Dim PingSNMP As String = ""
            ' Date and time come from one read of Now, so both describe the same moment.
            Dim poll_now As DateTime = System.DateTime.Now
            Dim print_date_file As String = Format(poll_now, "yyyyMMdd")
            Dim print_time_file As String = Format(poll_now, "HH:mm:ss")
            ' Clearing here keeps report lines from an earlier poll out of this device's output.
            _reportLines.Clear()
            ' Trim and ToUpper make " v2 " match "V2". The packet created here is replaced by the
            ' reply that Target.Request returns below.
            Select Case version.ToUpper.Trim
                Case "V1"
                    param.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case "V2"
                    param.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case "V3"
                    param.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet
            End Select
            Dim IPAddr As New SnmpSharpNet.IpAddress(ip)
            ' Port 161 is the standard SNMP agent port; the request waits 2000 ms and retries
            ' once.
            Dim Target As New UdpTarget(IPAddr, 161, 2000, 1)
            Dim request_pdu As Pdu = New Pdu(PduType.Get)
            ' The seven identifiers are sent in this order, and the reply is read back by position
            ' (0 to 5 below), so reordering these lines changes which value lands in which
            ' variable.
            request_pdu.VbList.Add(ResourceStrings.GetString(82412720))
            request_pdu.VbList.Add(ResourceStrings.GetString(82391976))
            request_pdu.VbList.Add(ResourceStrings.GetString(82439209))
            request_pdu.VbList.Add(ResourceStrings.GetString(82436139))
            request_pdu.VbList.Add(ResourceStrings.GetString(82368311))
            request_pdu.VbList.Add(ResourceStrings.GetString(82371372))
            request_pdu.VbList.Add(ResourceStrings.GetString(82314850))

            ' Finally closes the UDP socket even when Request throws; an SnmpException then
            ' reaches the outer Catch.
            Try
                packet = Target.Request(request_pdu, param)
            Finally
                Target.Close()
            End Try
            ' packet is declared Object, so these member accesses are late bound on whatever
            ' Request returned.
            printer_machine_model = packet.Pdu.VbList(0).Value.ToString
            Ghostscript = ResourceStrings.GetString(82433432)
            printer_serial = packet.Pdu.VbList(1).Value.ToString
            installado = packet.Pdu.VbList(2).Value.ToString
            ' Several resource-defined substrings are removed from the raw value before
            ' HexToString converts what is left; index 5 gets the same chain of removals.
            command_sts = HexToString(packet.Pdu.VbList(4).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            reponse_error_printer = HexToString(packet.Pdu.VbList(5).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            _logger.TraceLog("[HP] SNMP: " & ip, printer_machine_model)
            _logger.TraceLog("[HP] SNMP: " & ip, Ghostscript)
            _logger.TraceLog("[HP] SNMP: " & ip, printer_serial)
            _logger.TraceLog("[HP] SNMP: " & ip, installado)
            _logger.TraceLog("[HP] SNMP: " & ip, command_sts)
            _logger.TraceLog("[HP] SNMP: " & ip, reponse_error_printer)

            ' Starting empty means a status value matching none of the five cases leaves an empty
            ' alert text in the inventory record.
            printer_alert = String.Empty
            Select Case packet.Pdu.VbList(3).Value.ToString
                Case ResourceStrings.GetString(82437027)
                    printer_alert = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    printer_alert = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    printer_alert = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    printer_alert = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    printer_alert = ResourceStrings.GetString(82436943)
            End Select

            _logger.TraceLog(ResourceStrings.GetString(82323306) & ip, printer_alert)

            Try
                ' All counters restart at zero because the loop below only adds to them.
                counter_total = 0
                counter_total_copy = 0
                counter_total_b = 0
                counter_total_v = 0
                counter_total_faxes = 0
                counter_total_c = 0

                ' This value comes from its own SNMP query, not from the web page, and becomes the
                ' last report line.
                Dim extraction_value As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82439498))

                ' Using disposes the WebClient after the download. A failed download throws, and
                ' the inner Catch then skips every report, toner and inventory step that follows.
                Using wc As WebClient = New WebClient

                    tots = wc.DownloadString("http://" & ip & "/web/guest/pt/websys/status/getUnificationCounter.cgi")
                End Using
                ' One resource-defined substring is swapped for another, and double quotes become
                ' single quotes (Chr(34) to Chr(39)).
                tots = tots.ToString().Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82319634)).Replace(Chr(34), Chr(39))

                _logger.TraceLog("[HP] SNMP: " & ip, tots)
                _logger.TraceLog("[HP] SNMP: " & ip, "TOTS **************************")

                ArrayListTOTS = New ArrayList
                ArrayListTOTS.Clear()
                ' Each pipe-separated piece of the page becomes one entry; Clear on the freshly
                ' created list has no effect.
                ArrayListTOTS.AddRange(tots.Split("|"c))

                ' Each entry is tested against all six keys independently. For example,
                ' "printAllTotal0012 ffffffffffff01500.0" loses its key, then the "0012
                ' ffffffffffff0" prefix, leaving "1500.0"; splitting on "." gives "1500", so 1500
                ' is added to counter_total. A piece that is not numeric after stripping makes
                ' CInt throw, which ends the stage.
                For Each itemptr1 In ArrayListTOTS
                    _logger.TraceLog("[HP] SNMP: " & itemptr1, tots)
                    If itemptr1.ToString.Contains("printAllTotal") = True Then
                        Dim test = itemptr1.ToString.Replace("printAllTotal", String.Empty).Replace("0012 ffffffffffff0", String.Empty).Replace("|", String.Empty).Split("."c)
                        counter_total = counter_total + CInt(test(0).Trim)
                    End If

                    If itemptr1.ToString.Contains("printAllBw") = True Then
                        Dim test = itemptr1.ToString.Replace("printAllBw", String.Empty).Replace("0012 ffffffffffff0", String.Empty).Replace("|", String.Empty).Split("."c)
                        counter_total_b = counter_total_b + CInt(test(0).Trim)
                    End If

                    If itemptr1.ToString.Contains("printAllColor") = True Then
                        Dim test = itemptr1.ToString.Replace("printAllColor", String.Empty).Replace("0012 ffffffffffff0", String.Empty).Replace("|", String.Empty).Split("."c)
                        counter_total_c = counter_total_c + CInt(test(0).Trim)
                    End If

                    If itemptr1.ToString.Contains("copyAllTotal") = True Then
                        Dim test = itemptr1.ToString.Replace("copyAllTotal", String.Empty).Replace("0012 ffffffffffff0", String.Empty).Replace("|", String.Empty).Split("."c)
                        counter_total_copy = counter_total_copy + CInt(test(0).Trim)
                    End If

                    If itemptr1.ToString.Contains("facsimileScanTotal") = True Then
                        Dim test = itemptr1.ToString.Replace("facsimileScanTotal", String.Empty).Replace("0012 ffffffffffff0", String.Empty).Replace("|", String.Empty).Split("."c)
                        counter_total_faxes = counter_total_faxes + CInt(test(0).Trim)
                    End If

                    ' The sixth key comes from a resource string and feeds counter_total_v.
                    If itemptr1.ToString.Contains(ResourceStrings.GetString(82320604)) = True Then
                        Dim test = itemptr1.ToString.Replace(ResourceStrings.GetString(82320604), String.Empty).Replace("0012 ffffffffffff0", String.Empty).Replace("|", String.Empty).Split("."c)
                        counter_total_v = counter_total_v + CInt(test(0).Trim)
                    End If
                Next

                ' Each line has the form name|serial|date|status text, then a resource label and
                ' the value; six lines are added here, one per counter plus the extraction value.
                _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & print_date_file & "|" & command_sts & ResourceStrings.GetString(82436922) & counter_total)
                _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & print_date_file & "|" & command_sts & ResourceStrings.GetString(82437526) & counter_total_b)
                _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & print_date_file & "|" & command_sts & ResourceStrings.GetString(82437538) & counter_total_copy)
                _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & print_date_file & "|" & command_sts & ResourceStrings.GetString(82380239) & counter_total_faxes)
                _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & print_date_file & "|" & command_sts & ResourceStrings.GetString(82437485) & counter_total_v)
                _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & print_date_file & "|" & command_sts & ResourceStrings.GetString(82381431) & extraction_value)

                ' The three calls share counter_total and pass 0 as the sixth argument. They
                ' differ in their resource keys, the fourth text and the _dh item and colour.
                StoreTonerPercent(ip, community, version, print_time_file, counter_total, 0, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, printer_machine_model, ResourceStrings.GetString(82433432), _deviceSerial, command_sts)
                StoreTonerPercent(ip, community, version, print_time_file, counter_total, 0, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), String.Empty, _dh.Document_Feeder, _dh.Color_Na, printer_machine_model, ResourceStrings.GetString(82433432), _deviceSerial, command_sts)
                StoreTonerPercent(ip, community, version, print_time_file, counter_total, 0, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), String.Empty, _dh.Clean_Document_Feeder_Rollers, _dh.Color_Na, printer_machine_model, ResourceStrings.GetString(82433432), _deviceSerial, command_sts)

                ' Runs after the toner records, with the same model and status text used in the
                ' report lines.
                WriteXMLData(ip, community, version, Ghostscript, printer_machine_model, command_sts, print_date_file)

                ' The two error-counter positions get empty strings here; CollectPrinterReport
                ' fills them from its own queries.
                Call SaveInventoryReport(_deviceName, _deviceSerial, print_date_file, Ghostscript, printer_machine_model, command_sts, reponse_error_printer, installado, printer_alert, String.Empty, String.Empty, ip, printer_serial, MODE_DATA, PingSNMP)

                ' Device events are built from the decoded status text and the summed total
                ' counter.
                Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, command_sts, _deviceName, _deviceSerial, counter_total)
            Catch ex As Exception
                ' Any failure in the counter stage is logged with its message only, and the
                ' routine returns normally.
                _logger.TraceLog("[HP] SNMP: " & ip, "Erro: " & ex.Message)
            End Try

        Catch snmpex As SnmpException
            ' Only SnmpException is handled at this level; it covers the batched request above.
            _logger.TraceLog("[HP] SNMP: " & ip, "SNMP Exception:")
            _logger.TraceLog("[HP] SNMP: " & ip, snmpex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Collects the same kind of report as QueryPrinterViaSnmp, but each value comes from a
    ''' separate query. DeviceHomolog, _reportLines and _detailLines are reset first, so no earlier
    ''' poll's data survives.
    ''' </summary>
    Private Sub CollectPrinterReport(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal pingOnly As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82431412), "---BEGIN DEVICE COMUNICATION---")
            DeviceHomolog = String.Empty
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82431412), "Preparing Monitored Parameters: ")

            Dim printer_align As String
            Dim Ghostscript As String = ResourceStrings.GetString(82433432)
            ' Each QueryValueText call is its own round trip to the device, so this routine makes
            ' many more requests than the batched one.
            Dim printer_machine_model As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82386066))
            printer_align = QueryValueText(ip, community, version, ResourceStrings.GetString(82390088))
            Dim date_string As String
            Dim counter_total As Integer
            Dim printer_data_alerts As String
            Dim counter_total_c As Integer
            Dim time_string As String
            Dim printer_serial As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82439233))
            Dim machine_errors As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442456))
            ' Each error counter has resource-defined substrings removed before HexToString; the
            ' third counter has four removed.
            Dim counter_machine_error_01 As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim counter_machine_error_02 As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim counter_machine_error_03 As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82370789)).Replace(ResourceStrings.GetString(82412121), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty))

            ' One read of Now makes date_string and time_string describe the same moment.
            Dim poll_now As DateTime = System.DateTime.Now
            date_string = Format(poll_now, "yyyyMMdd")
            time_string = Format(poll_now, "HH:mm:ss")
            Dim MODE_DATA As String = ResourceStrings.GetString(82443000)
            Dim PingSNMP As String = ""

            _logger.TraceLog(ResourceStrings.GetString(82431412), ResourceStrings.GetString(82379703))
            _logger.TraceLog(ResourceStrings.GetString(82431412), ResourceStrings.GetString(82379679))

            ' Alert text read before the counter stage; it is not passed on below.
            printer_data_alerts = QueryValueText(ip, community, version, ResourceStrings.GetString(82442432))

            _logger.TraceLog(ResourceStrings.GetString(82431412), ResourceStrings.GetString(82379655))

            ' Four counters come from four separate integer queries; any failure skips all output
            ' below.
            Try
                counter_total = QueryValueInt(ip, community, version, ResourceStrings.GetString(82370678))
                Dim counter_total_b As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82372839))
                counter_total_c = QueryValueInt(ip, community, version, ResourceStrings.GetString(82372784))
                Dim counter_total_copy As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82372749))

                ' printer_align sits in the slot that holds the decoded status text in
                ' QueryPrinterViaSnmp, so both routines produce lines of the same shape.
                _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & date_string & "|" & printer_align & ResourceStrings.GetString(82436922) & counter_total)
                _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & date_string & "|" & printer_align & ResourceStrings.GetString(82443894) & counter_total_b)
                _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & date_string & "|" & printer_align & ResourceStrings.GetString(82443870) & counter_total_c)
                _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & date_string & "|" & printer_align & ResourceStrings.GetString(82390642) & counter_total_copy)

                ' One call per toner colour (black, cyan, magenta, yellow); all four get the total
                ' and colour counters so ratios can be computed from them.
                StoreTonerRatio(ip, community, version, time_string, counter_total, counter_total_c, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, printer_machine_model, Ghostscript, _deviceSerial, printer_align)
                StoreTonerRatio(ip, community, version, time_string, counter_total, counter_total_c, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), ResourceStrings.GetString(82372912), _dh.Toner, _dh.Color_Cyan, printer_machine_model, Ghostscript, _deviceSerial, printer_align)
                StoreTonerRatio(ip, community, version, time_string, counter_total, counter_total_c, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), ResourceStrings.GetString(82373335), _dh.Toner, _dh.Color_Magenta, printer_machine_model, Ghostscript, _deviceSerial, printer_align)
                StoreTonerRatio(ip, community, version, time_string, counter_total, counter_total_c, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), ResourceStrings.GetString(82373226), _dh.Toner, _dh.Color_Yellow, printer_machine_model, Ghostscript, _deviceSerial, printer_align)

                ' Alerts come from this class's own GetDeviceAlerts; the events from _deviceEvents
                ' follow, using the same total counter as the report lines.
                Alertas = GetDeviceAlerts(ip, community, version)

                Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, printer_align, _deviceName, _deviceSerial, counter_total)

                ' Same XML write as in the other routine, with printer_align as the status text.
                WriteXMLData(ip, community, version, Ghostscript, printer_machine_model, printer_align, date_string)

                ' Commas in both error counters and in the serial are replaced with '#' before
                ' saving. counter_machine_error_03 and machine_errors take the positions that hold
                ' the error response and the install value in the other routine, and the alert
                ' argument is empty.
                Call SaveInventoryReport(_deviceName, _deviceSerial, date_string, Ghostscript, printer_machine_model, printer_align, counter_machine_error_03, machine_errors, String.Empty, counter_machine_error_01.Replace(","c, "#"c), counter_machine_error_02.Replace(","c, "#"c), ip, printer_serial.Replace(","c, "#"c), MODE_DATA, PingSNMP)

            Catch ex As Exception
                ' Non-SNMP failures in the counter stage are logged with a resource prefix and
                ' their message.
                _logger.TraceLog(ResourceStrings.GetString(82431412), ResourceStrings.GetString(82319531) & ex.Message)
            End Try

        Catch snmpex As SnmpException
            ' An SnmpException raised outside the inner block is logged here with its message.
            _logger.TraceLog(ResourceStrings.GetString(82431412), ResourceStrings.GetString(82379631) & snmpex.Message)
        End Try
    End Sub

End Class
