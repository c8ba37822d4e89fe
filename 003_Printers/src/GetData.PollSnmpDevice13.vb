' Polls one printer over SNMP with a single Get request for a fixed list of seventeen object
' identifiers, and turns the reply into report rows, supply records and inventory data. The
' reply's bindings are read by position, so each index used below must match the order in which
' the identifiers are added to the request. Results go into the shared _reportLines and
' _detailLines lists and out through SaveSupplyLevel, WriteXMLData and SaveInventoryReport. The
' counter, toner and export stages each have their own Try, so a failure in one is logged through
' _errorLog and GravaLogError while the later stages still run.
Imports SnmpSharpNet

Partial Public Class GetData

    'Get SNMP Data (v1, v2 or v3)
    Private Sub PollSnmpDevice13(ByVal ip_address As String, ByVal community As String, ByVal version As String, ByVal ignore_SSL_TLS_errors As Boolean)

        Try
            Dim result 'as SnmpPacket
            Dim request As SnmpSharpNet.Pdu

            ' The community string becomes the agent parameters used for the request, and the
            ' Select below sets the SNMP version on them.
            Dim peerCommunity As SnmpSharpNet.OctetString = New SnmpSharpNet.OctetString(community)
            Dim aParams As SnmpSharpNet.AgentParameters = New SnmpSharpNet.AgentParameters(peerCommunity)

            ' Read from resources, not from the device, and passed unchanged to
            ' SaveInventoryReport.
            Dim snmp_device_udp_port As String = ResourceStrings.GetString(82439336)
            Dim snmp_device_date_time As String = ResourceStrings.GetString(82437233)

            ' Both values come from DateTime.Now, formatted with two different resource patterns.
            ' They are computed once, so every row from this poll carries the same time, while
            ' error lines format the current time again.
            Dim epoch As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim timestamp As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Clearing first keeps rows from a previously polled device out of this device's
            ' output.
            _reportLines.Clear()
            _detailLines.Clear()

            'Set SNMP to version 1, v2 or 3
            Select Case version.ToUpper().Trim()
                ' The version argument is upper-cased and trimmed before it is compared, so each
                ' resource value is matched against that normalized text.
                Case ResourceStrings.GetString(82414588)
                    aParams.Version = SnmpSharpNet.SnmpVersion.Ver1
                    result = New SnmpSharpNet.SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    aParams.Version = SnmpSharpNet.SnmpVersion.Ver2
                    result = New SnmpSharpNet.SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    aParams.Version = SnmpSharpNet.SnmpVersion.Ver3
                    result = New SnmpSharpNet.SnmpV3Packet()
            End Select

            'Set IP Address and Port
            Dim ip As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(ip_address)
            ' SnmpSharpNet's UdpTarget takes port 161, a 2000 ms timeout and one retry here.
            Dim target As New SnmpSharpNet.UdpTarget(ip, 161, 2000, 1)

            ' A single Get PDU is sent, and the agent answers with bindings in request order.
            ' Index 0 of the reply is the first identifier added here, and index 16 is the last.
            request = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
            request.VbList.Add(ResourceStrings.GetString(82412720))
            request.VbList.Add(ResourceStrings.GetString(82347510))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82346057))
            request.VbList.Add(ResourceStrings.GetString(82346028))
            request.VbList.Add(ResourceStrings.GetString(82397990))
            request.VbList.Add(ResourceStrings.GetString(82398015))
            request.VbList.Add(ResourceStrings.GetString(82346648))
            request.VbList.Add(ResourceStrings.GetString(82352558))
            request.VbList.Add(ResourceStrings.GetString(82352349))
            request.VbList.Add(ResourceStrings.GetString(82347430))
            request.VbList.Add(ResourceStrings.GetString(82347338))
            request.VbList.Add(ResourceStrings.GetString(82353514))
            request.VbList.Add(ResourceStrings.GetString(82346611))
            request.VbList.Add(ResourceStrings.GetString(82439468))
            request.VbList.Add(ResourceStrings.GetString(82439906))

            Try
                ' The reply replaces the empty packet created by the version Select. Finally
                ' closes the target even when Request throws, and a thrown SnmpException goes
                ' straight to the outer Catch, skipping all parsing.
                result = target.Request(request, aParams)
            Finally
                target.Close()
            End Try

            Dim device_description As String = result.Pdu.VbList(0).Value.ToString()
            ' Manufacturer comes from resources, not from the device reply.
            Dim manufacturer As String = ResourceStrings.GetString(82433409)
            Dim value_1 As String = result.Pdu.VbList(1).Value.ToString()
            Dim value_2 As String = result.Pdu.VbList(2).Value.ToString()

            Dim device_status As String = String.Empty
            Dim device_status_code As String = result.Pdu.VbList(3).Value.ToString()
            ' Five status codes are mapped to text. Any other code leaves device_status empty, and
            ' that empty text is what SaveInventoryReport receives.
            Select Case device_status_code
                Case ResourceStrings.GetString(82437027)
                    device_status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    device_status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    device_status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    device_status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    device_status = ResourceStrings.GetString(82436943)
            End Select

            Dim device_model As String = result.Pdu.VbList(4).Value.ToString()
            Dim value_5 As String = result.Pdu.VbList(5).Value.ToString()
            ' The same resource substring is stripped from bindings 6 and 7 before the remaining
            ' text is passed to HexToString.
            Dim model_from_hex As String = HexToString(result.Pdu.VbList(6).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim status_from_hex As String = HexToString(result.Pdu.VbList(7).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' This conversion sits outside the inner Try blocks. If it throws, the outer handler
            ' catches only SnmpException, so that exception leaves this method.
            Dim total_pages As Integer = CInt(result.Pdu.VbList(8).Value.ToString())

            ' Each report row joins name, serial, epoch and model with the same resource
            ' separator, then appends a resource label and one value. This first row carries
            ' total_pages.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & epoch & ResourceStrings.GetString(82438990) & device_model & ResourceStrings.GetString(82436922) & total_pages)

            ' All six conversions run before any Add. If one reply value fails CInt, none of the
            ' five counter rows is written, and the error is logged instead.
            Try
                Dim value_9 As Integer = CInt(result.Pdu.VbList(9).Value.ToString())
                Dim value_10 As Integer = CInt(result.Pdu.VbList(10).Value.ToString())
                Dim value_11 As Integer = CInt(result.Pdu.VbList(11).Value.ToString())
                ' Bindings 12 and 13 are summed into one figure. For example, 300 and 200 are
                ' reported as 500 in the last counter row.
                Dim value_12_13 As Integer = CInt(result.Pdu.VbList(12).Value.ToString()) + CInt(result.Pdu.VbList(13).Value.ToString())
                Dim value_14 As Integer = CInt(result.Pdu.VbList(14).Value.ToString())

                ' value_10 is written before value_9, so row order follows the labels, not the
                ' reply indexes.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & epoch & ResourceStrings.GetString(82438990) & device_model & ResourceStrings.GetString(82437538) & value_10)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & epoch & ResourceStrings.GetString(82438990) & device_model & ResourceStrings.GetString(82437526) & value_9)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & epoch & ResourceStrings.GetString(82438990) & device_model & ResourceStrings.GetString(82437499) & value_11)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & epoch & ResourceStrings.GetString(82438990) & device_model & ResourceStrings.GetString(82390642) & value_14)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & epoch & ResourceStrings.GetString(82438990) & device_model & ResourceStrings.GetString(82437485) & value_12_13)
            Catch ex As Exception
                ' Each error entry is framed by two separator lines. The lines between them start
                ' with the current time, and GravaLogError is called once the entry is complete.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82347673))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip_address)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Try
                ' Supply data is recorded only when the alerts code is neither 4 nor 3. For
                ' example, a code of 3 skips both the detail row and SaveSupplyLevel.
                Dim check_toner As Boolean = Not (GetDeviceAlertsCode(ip_address, community, version) = 4) And Not (GetDeviceAlertsCode(ip_address, community, version) = 3)
                If check_toner Then
                    Dim toner_description As String = result.Pdu.VbList(15).Value.ToString()
                    Dim toner_serial As String = String.Empty
                    Dim toner_part_number As String = String.Empty
                    ' Only the description (binding 15) and the level (binding 16) come from the
                    ' device. Serial and part number stay empty, and unit and status are fixed
                    ' resource values.
                    Dim toner_unit As String = ResourceStrings.GetString(82352308)
                    Dim toner_level As Integer = CInt(result.Pdu.VbList(16).Value.ToString())
                    Dim toner_status As String = ResourceStrings.GetString(82352288)

                    ' The detail row uses the same separator as the report rows and includes
                    ' total_pages alongside the toner fields.
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & epoch & ResourceStrings.GetString(82438990) & device_model & ResourceStrings.GetString(82438990) & total_pages & ResourceStrings.GetString(82438990) & toner_description & ResourceStrings.GetString(82438990) & toner_serial & ResourceStrings.GetString(82438990) & toner_part_number & ResourceStrings.GetString(82438990) & toner_unit & ResourceStrings.GetString(82438990) & toner_level & ResourceStrings.GetString(82438990) & toner_status)
                    ' SaveSupplyLevel receives the timestamp format rather than epoch, together
                    ' with fixed toner, black-colour and status values taken from _dh.
                    SaveSupplyLevel(_deviceName, _deviceSerial, timestamp, device_description, manufacturer, device_model, _dh.Toner, _dh.Color_Black, toner_description, total_pages, CStr(_dh.Spl_Serial_Status_Ok), toner_level)
                End If
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' This log entry names the device description instead of a fixed message, so the
                ' failing device can be identified.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82356872) & device_description)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip_address)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' These two calls have no Try of their own. Only an SnmpException from them is caught,
            ' by the outer handler.
            Alertas = GetDeviceAlerts(ip_address, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(ip_address, community, version, device_model, _deviceName, _deviceSerial, total_pages)

            Try
                ' A failure in WriteXMLData skips SaveInventoryReport. Both share one handler.
                WriteXMLData(ip_address, community, version, manufacturer, device_description, device_model, epoch)
                SaveInventoryReport(_deviceName, _deviceSerial, epoch, manufacturer, device_description, device_model, value_5, value_2, device_status, model_from_hex, status_from_hex, ip_address, value_1, snmp_device_udp_port, snmp_device_date_time)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' Only SnmpException is handled at this level, and it covers the request and any
            ' failure not caught by an inner Try.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82346258))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip_address)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

End Class
