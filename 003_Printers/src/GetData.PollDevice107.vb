' Polls one printer over SNMP with a single GET request and turns the reply into report lines,
' supply-level records, alerts, events and an inventory record, all kept on the shared GetData
' state. PollDevice107 and PollDeviceSimple take the same path: build agent parameters from the
' community and version code, send the request, read the answer values by position, add lines to
' _reportLines and _detailLines, call SaveSupplyLevel, fetch alerts and events, then call
' WriteXMLData and SaveInventoryReport. They differ in how many OIDs they request and in how they
' parse the description, hardware version and toner fields. Both clear _reportLines on entry, so
' lines from the previous poll are gone once the next one starts, while _detailLines keeps
' growing. Failures are added to _errorLog as framed blocks and written out by GravaLogError.
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Get Impressora"


    ''' <summary>
    ''' Variant that requests twelve OIDs and takes the description, hardware version and toner name
    ''' from text the device returns.
    ''' </summary>
    Private Sub PollDevice107(ByVal IP As String, ByVal community As String, ByVal model As String, ByVal homolog As Boolean)
        Try
            ' Declared as Object so that pkt.Pdu is resolved by late binding whichever packet
            ' class is in use. This needs Option Strict Off.
            Dim pkt As Object
            Dim pduRequest As Pdu
            Dim num_serie As String
            Dim status_ocorrencia As String
            Dim date_browser As String
            Dim param As AgentParameters
            Dim iUptime As Integer
            Dim Brand As String
            Dim description As String
            Dim vetorToner() As String
            Dim snmpDevice() As String
            Dim nameToner As String
            Dim nivel_toner As String
            Dim toner_nivel As Integer
            Dim color As String

            Dim parm As New OctetString(community)
            param = New AgentParameters(parm)
            Dim printWidth As String = ResourceStrings.GetString(82439336)
            Dim status_impressora As String = ResourceStrings.GetString(82439333)
            date_browser = Format(DateTime.Now, "yyyy-MM-dd HH:mm")
            Dim Date_report As String = Format(DateTime.Now, "dd/MM/yyyy")
            ' Only _reportLines is reset per device. _detailLines and _errorLog are appended to
            ' across calls.
            _reportLines.Clear()
            Me.DeviceHomolog = "NO"

            ' The version code picks the SNMP version. Any other value leaves param.Version at the
            ' AgentParameters default. The packet built here is replaced by the return value of
            ' unt.Request below.
            Select Case model.ToUpper.Trim
                Case Is = "V1"
                    param.Version = SnmpVersion.Ver1
                    pkt = New SnmpV1Packet
                Case Is = "V2"
                    param.Version = SnmpVersion.Ver2
                    pkt = New SnmpV2Packet
                Case Is = "V3"
                    param.Version = SnmpVersion.Ver3
                    pkt = New SnmpV3Packet
            End Select
            'Construct target
            Dim target As New IpAddress(IP)
            ' Standard SNMP agent port 161, a 2000 ms timeout and one retry.
            Dim unt As New UdpTarget(target, 161, 2000, 1)

            'Pdu class used for all requests
            pduRequest = New Pdu(PduType.Get)


            ' Each reply is read by its position in VbList, so this Add order fixes every index
            ' used below. Inserting or removing an OID shifts all later indices.
            pduRequest.VbList.Add("1.3.6.1.2.1.43.12.1.1.4")

            pduRequest.VbList.Add("1.3.6.1.2.1.2.2.1.6")

            pduRequest.VbList.Add("1.3.6.1.2.1.25.3.2.1")
            pduRequest.VbList.Add("1.3.6.1.2.1.1.5.0")
            pduRequest.VbList.Add("1.3.6.1.2.1.1.3.0")
            pduRequest.VbList.Add("1.3.6.1.2.1.43.5.1.1.17.1")
            pduRequest.VbList.Add("1.3.6.1.4.1.2699.1.2.1.2.1.1.1.1.26.1")
            pduRequest.VbList.Add("1.3.6.1.4.1.2699.1.2.1.2.1.1.1.1.27.1")
            pduRequest.VbList.Add("1.3.6.1.2.1.25.3.5.1.1.1")
            pduRequest.VbList.Add("1.3.6.1.2.1.2.2.1.8.12")
            pduRequest.VbList.Add("1.3.6.1.2.1.2.2.1.2.12")
            pduRequest.VbList.Add("1.3.6.1.2.1.2.2.1.2.13")
            Try
                pkt = unt.Request(pduRequest, param)
            Finally
                ' Closing in Finally releases the UDP socket even when Request throws, for example
                ' on a timeout.
                unt.Close()
            End Try
            Brand = ResourceStrings.GetString(82364652)

            ' The first value is split on ";". For a reply of "ABC; Hardware: 1.2, Software: 3",
            ' description becomes "ABC" and snmpDevice(1) holds the hardware/software part.
            snmpDevice = pkt.Pdu.VbList(0).Value.ToString.Split(";")
            description = snmpDevice(0).Trim
            num_serie = pkt.Pdu.VbList(1).Value.ToString.Trim
            Dim versao_snmp As String = pkt.Pdu.VbList(2).Value.ToString
            Dim status_printer As String = pkt.Pdu.VbList(3).Value.ToString
            Dim status_toner As String = HexToString(pkt.Pdu.VbList(4).Value.ToString)
            Dim toner_estimate As String = HexToString(pkt.Pdu.VbList(5).Value.ToString)
            ' Requires a ";" in the first value. Without one, snmpDevice(1) raises
            ' IndexOutOfRangeException, which the outer Catch (SnmpException only) does not
            ' handle, so it escapes to the caller. Continuing the example, hardwareVersion is
            ' "1.2".
            Dim snmpConfigs() As String = snmpDevice(1).Trim.Split(",")
            Dim hardwareVersion As String = snmpConfigs(0).Replace("Hardware:", String.Empty).Trim
            ' CInt on a non-numeric string throws InvalidCastException, which also escapes this
            ' method.
            iUptime = CInt(pkt.Pdu.VbList(7).Value.ToString)
            Dim iCounter As Integer = CInt(pkt.Pdu.VbList(8).Value.ToString)
            status_ocorrencia = String.Empty

            ' Maps the textual state to a short code. Any value other than these five leaves
            ' status_ocorrencia empty.
            Select Case pkt.Pdu.VbList(6).Value.ToString
                Case Is = "down"
                    status_ocorrencia = "OFF"
                Case Is = "up"
                    status_ocorrencia = "ON"
                Case Is = "testing"
                    status_ocorrencia = "TEST"
                Case Is = "unknown"
                    status_ocorrencia = "UNK"
                Case Is = "dormant"
                    status_ocorrencia = "SLEEP"
            End Select

            ' Per-device report lines are keyed by device name and serial plus the poll timestamp.
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & date_browser & ";" & num_serie & ":" & iUptime)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & date_browser & ";" & num_serie & ResourceStrings.GetString(82390642) & iCounter)

            Try
                ' The tenth value must split into at least three comma parts, because
                ' vetorToner(2) is read next. If not, the exception is caught below and the supply
                ' record is skipped.
                vetorToner = pkt.Pdu.VbList(9).Value.ToString.Split(",")
                nameToner = String.Empty
                Dim toner_description As String = vetorToner(2).Replace("Toner ", String.Empty).Trim
                nivel_toner = _dh.Toner
                ' Percentage is value 11 divided by value 10, times 100, using floating division
                ' and then CInt rounding. For example, 450 and 600 give 0.75 × 100 = 75, and 1 and
                ' 3 give 33.3, which rounds to 33. A zero divisor gives Infinity or NaN, and CInt
                ' throws OverflowException, which lands in the Catch below.
                toner_nivel = CInt(CInt(pkt.Pdu.VbList(11).Value.ToString) / CInt(pkt.Pdu.VbList(10).Value.ToString) * 100)
                color = _dh.Color_Black
                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & date_browser & ";" & num_serie & ";" & iUptime & ";" & vetorToner(0) & ";" & nameToner & ";" & toner_description & ";" & nivel_toner & ";" & toner_nivel & ";" & color)
                ' Uses Date_report (day/month/year) rather than the minute-level date_browser used
                ' in the text lines.
                SaveSupplyLevel(_deviceName, _deviceSerial, Date_report, description, Brand, num_serie, nivel_toner, color, vetorToner(0), iUptime, nameToner, toner_nivel)

            Catch ex As Exception
                ' Errors are framed by the same resource line before and after, each inner line
                ' stamped with the current time, then flushed with GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm") & ResourceStrings.GetString(82362439))
                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm") & ResourceStrings.GetString(82413964) & IP)
                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm") & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Runs even when the supply block failed, because that block handles its own
            ' exceptions. Eventos also receives num_serie and iUptime from this poll.
            Alertas = GetDeviceAlerts(IP, community, model)
            Eventos = _deviceEvents.GetDeviceAlerts(IP, community, model, num_serie, _deviceName, _deviceSerial, iUptime)

            ' If WriteXMLData throws, SaveInventoryReport is skipped for this device.
            Try
                WriteXMLData(IP, community, model, Brand, description, num_serie, date_browser)
                SaveInventoryReport(_deviceName, _deviceSerial, date_browser, Brand, description, num_serie, hardwareVersion, status_printer, status_ocorrencia, status_toner, toner_estimate, IP, versao_snmp, printWidth, status_impressora)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm") & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm") & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException
            ' Only SnmpException (for example a request timeout) is logged here. Parsing or
            ' conversion exceptions outside the inner Try blocks propagate to the caller.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm") & ResourceStrings.GetString(82365114))
            _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm") & ResourceStrings.GetString(82413964) & IP)
            _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm") & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Variant that requests eleven OIDs, uses a fixed resource description and no counter, and
    ''' parses the toner name from a ":"-separated value.
    ''' </summary>
    Private Sub PollDeviceSimple(ByVal IP As String, ByVal community As String, ByVal model As String, ByVal homolog As Boolean)
        Try
            Dim pkt As Object
            Dim pduRequest As Pdu
            Dim num_serie As String
            Dim status_ocorrencia As String
            Dim param As AgentParameters
            Dim date_browser As String
            Dim iUptime As Integer
            Dim Brand As String
            Dim description As String
            Dim nameToner As String
            Dim nivel_toner As String
            Dim toner_nivel As Integer
            Dim color As String

            Dim parm As New OctetString(community)
            param = New AgentParameters(parm)
            Dim printWidth As String = ResourceStrings.GetString(82439336)
            Dim status_impressora As String = ResourceStrings.GetString(82439333)
            date_browser = Format(DateTime.Now, "yyyy-MM-dd HH:mm")
            Dim Date_report As String = Format(DateTime.Now, "dd/MM/yyyy")
            _reportLines.Clear()
            Me.DeviceHomolog = "NO"

            Select Case model.ToUpper.Trim
                Case Is = "V1"
                    param.Version = SnmpVersion.Ver1
                    pkt = New SnmpV1Packet
                Case Is = "V2"
                    param.Version = SnmpVersion.Ver2
                    pkt = New SnmpV2Packet
                Case Is = "V3"
                    param.Version = SnmpVersion.Ver3
                    pkt = New SnmpV3Packet
            End Select
            'Construct target
            Dim target As New IpAddress(IP)
            Dim unt As New UdpTarget(target, 161, 2000, 1)

            'Pdu class used for all requests
            pduRequest = New Pdu(PduType.Get)


            ' Without the OID requested at the ninth position in PollDevice107, the toner value
            ' and the level operands here sit one index lower (8, 9, 10).
            pduRequest.VbList.Add("1.3.6.1.2.1.43.12.1.1.4")

            pduRequest.VbList.Add("1.3.6.1.2.1.2.2.1.6")

            pduRequest.VbList.Add("1.3.6.1.2.1.25.3.2.1")
            pduRequest.VbList.Add("1.3.6.1.2.1.1.5.0")
            pduRequest.VbList.Add("1.3.6.1.2.1.1.3.0")
            pduRequest.VbList.Add("1.3.6.1.2.1.43.5.1.1.17.1")
            pduRequest.VbList.Add("1.3.6.1.4.1.2699.1.2.1.2.1.1.1.1.26.1")
            pduRequest.VbList.Add("1.3.6.1.4.1.2699.1.2.1.2.1.1.1.1.27.1")
            pduRequest.VbList.Add("1.3.6.1.2.1.2.2.1.8.12")
            pduRequest.VbList.Add("1.3.6.1.2.1.2.2.1.2.12")
            pduRequest.VbList.Add("1.3.6.1.2.1.2.2.1.2.13")
            Try
                pkt = unt.Request(pduRequest, param)
            Finally
                unt.Close()
            End Try
            Brand = ResourceStrings.GetString(82364652)

            ' Only the first ";" part is used, so a reply without ";" still works here, unlike in
            ' PollDevice107.
            Dim snmpDescription() As String = pkt.Pdu.VbList(0).Value.ToString.Split(";")
            ' The description is fixed from resources, not read from the device.
            description = ResourceStrings.GetString(82360393)
            num_serie = pkt.Pdu.VbList(1).Value.ToString.Trim
            Dim versao_snmp As String = pkt.Pdu.VbList(2).Value.ToString
            Dim status_printer As String = pkt.Pdu.VbList(3).Value.ToString
            Dim status_toner As String = HexToString(pkt.Pdu.VbList(4).Value.ToString)
            Dim toner_estimate As String = HexToString(pkt.Pdu.VbList(5).Value.ToString)
            ' The hardware version is the first ";" part with a resource-defined prefix removed
            ' and then trimmed.
            Dim hardwareVersion As String = snmpDescription(0).Replace(ResourceStrings.GetString(82362865), String.Empty).Trim
            iUptime = CInt(pkt.Pdu.VbList(7).Value.ToString)
            status_ocorrencia = String.Empty

            Select Case pkt.Pdu.VbList(6).Value.ToString
                Case Is = "down"
                    status_ocorrencia = "OFF"
                Case Is = "up"
                    status_ocorrencia = "ON"
                Case Is = "testing"
                    status_ocorrencia = "TEST"
                Case Is = "unknown"
                    status_ocorrencia = "UNK"
                Case Is = "dormant"
                    status_ocorrencia = "SLEEP"
            End Select

            ' Unlike PollDevice107, only the uptime line is written and no counter line is added.
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & date_browser & ";" & num_serie & ":" & iUptime)

            Try

                ' The value must contain a ":", because vetorToner(1) is read next. Otherwise the
                ' exception is caught below and logged.
                Dim vetorToner() As String = pkt.Pdu.VbList(8).Value.ToString.Split(":")
                nameToner = vetorToner(1).Replace(ResourceStrings.GetString(82402819), String.Empty).Trim
                Dim toner_description As String = String.Empty
                nivel_toner = _dh.Toner
                ' Same rounding as PollDevice107 with shifted indices: value 10 over value 9,
                ' times 100. For example, 300 over 1200 gives 25. A zero divisor throws
                ' OverflowException into the Catch below.
                toner_nivel = CInt(CInt(pkt.Pdu.VbList(10).Value.ToString) / CInt(pkt.Pdu.VbList(9).Value.ToString) * 100)
                color = _dh.Color_Black
                ' toner_description stays empty, so that field of the detail line is blank for
                ' this variant.
                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & date_browser & ";" & num_serie & ";" & iUptime & ResourceStrings.GetString(82362842) & nameToner & ";" & toner_description & ";" & nivel_toner & ";" & toner_nivel & ";" & color)
                ' A fixed resource string takes the place of the device-supplied toner part that
                ' PollDevice107 passes.
                SaveSupplyLevel(_deviceName, _deviceSerial, Date_report, description, Brand, num_serie, nivel_toner, color, ResourceStrings.GetString(82397875), iUptime, nameToner, toner_nivel)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm") & ResourceStrings.GetString(82362439))
                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm") & ResourceStrings.GetString(82413964) & IP)
                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm") & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Reached whether or not the supply block succeeded.
            Alertas = GetDeviceAlerts(IP, community, model)
            Eventos = _deviceEvents.GetDeviceAlerts(IP, community, model, num_serie, _deviceName, _deviceSerial, iUptime)

            ' If WriteXMLData throws, SaveInventoryReport is skipped for this device.
            Try
                WriteXMLData(IP, community, model, Brand, description, num_serie, date_browser)
                SaveInventoryReport(_deviceName, _deviceSerial, date_browser, Brand, description, num_serie, hardwareVersion, status_printer, status_ocorrencia, status_toner, toner_estimate, IP, versao_snmp, printWidth, status_impressora)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm") & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm") & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException
            ' As in PollDevice107, only SnmpException is handled, so other failures before the
            ' inner Try blocks reach the caller.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm") & ResourceStrings.GetString(82365114))
            _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm") & ResourceStrings.GetString(82413964) & IP)
            _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm") & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

#End Region

End Class
