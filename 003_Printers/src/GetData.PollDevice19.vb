' Polls one printer over SNMP with a single batched Get request and turns the answer into counter
' lines, per-supply detail lines and saved supply-level records. PollDevice19 clears and refills
' the shared _reportLines and _detailLines lists, and reads class state such as _deviceName,
' _deviceSerial and _dh. Response values are read by fixed index, so the order in which OIDs are
' added to the request decides what each index means. A failure while handling supplies is logged
' and the alert, event and inventory steps still run. An SnmpException ends the whole poll after
' it is written to _errorLog and GravaLogError is called.
Imports System.Text
Imports System.Data.OleDb
Imports System.Management
Imports System.Data.SqlClient
Imports System.Runtime
Imports System.ServiceProcess
Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.InteropServices.Marshal
Imports SnmpSharpNet
Partial Public Class GetData

    ''' <summary>
    ''' host must parse as an IP address, community is sent as the SNMP community string, and
    ''' versionText picks the protocol version.
    ''' </summary>
    Private Sub PollDevice19(ByVal host As String, ByVal community As String, ByVal versionText As String, ByVal flag As Boolean)
        Try
            Dim result As Object
            Dim request As Pdu
            Dim printerId As String
            Dim supplySerial As String
            Dim supplyLevel As Integer
            Dim supplyColor As String
            Dim timeStamp As String
            Dim docSerial As String
            Dim supplyNote As String
            Dim counter1 As Integer
            Dim upTime As String
            Dim deviceCode As String
            Dim supplyType As String
            Dim modelName As String
            Dim dateStamp As String
            Dim description As String
            Dim param As AgentParameters
            Dim counter3 As Integer
            Dim versionKey As String
            ' The community is wrapped as an OctetString for AgentParameters; the protocol version
            ' is set on param further down, once versionText has been matched.
            Dim id As OctetString = New OctetString(community)
            param = New AgentParameters(id)
            ' fieldA and fieldB are fixed resource values that are only passed on unchanged to
            ' SaveInventoryReport at the end.
            Dim fieldA As String = ResourceStrings.GetString(82443000)
            Dim fieldB As String = ResourceStrings.GetString(82437233)

            ' Both stamps are taken once, so every line and record from this poll carries the same
            ' time: timeStamp goes into text lines and the inventory, dateStamp into
            ' SaveSupplyLevel.
            timeStamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            dateStamp = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Clearing first leaves the shared lists holding only this device's lines when the
            ' poll ends.
            _reportLines.Clear()
            _detailLines.Clear()
            ' Upper-casing and trimming makes the version match ignore case and surrounding
            ' spaces, so a lowercase value with a trailing space compares equal to its upper-case
            ' form.
            versionKey = versionText.ToUpper().Trim()
            ' The new packet only sets the version-specific type of result; target.Request
            ' replaces it with the actual response.
            If versionKey = ResourceStrings.GetString(82414588) Then
                param.Version = SnmpVersion.Ver1
                result = New SnmpV1Packet()
            ElseIf versionKey = ResourceStrings.GetString(82414568) Then
                param.Version = SnmpVersion.Ver2
                result = New SnmpV2Packet()
            ElseIf versionKey = ResourceStrings.GetString(82414564) Then
                param.Version = SnmpVersion.Ver3
                result = New SnmpV3Packet()
            End If

            ' The UdpTarget sends to UDP port 161, the standard SNMP agent port, with a 2000 ms
            ' timeout and 1 retry.
            Dim targetIp As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(host)
            Dim target As UdpTarget = New UdpTarget(CType(targetIp, System.Net.IPAddress), 161, 2000, 1)

            'Pdu class used for all requests
            request = New Pdu(PduType.Get)
            ' Nineteen OIDs are added in this order, and the response's VbList indexes 0 to 18
            ' follow the same order; inserting or removing one shifts every index read below.
            request.VbList.Add(ResourceStrings.GetString(82386066))
            request.VbList.Add(ResourceStrings.GetString(82439233))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82331539))
            request.VbList.Add(ResourceStrings.GetString(82337553))
            request.VbList.Add(ResourceStrings.GetString(82397990))
            request.VbList.Add(ResourceStrings.GetString(82398015))
            request.VbList.Add(ResourceStrings.GetString(82439498))
            request.VbList.Add(ResourceStrings.GetString(82331421))
            request.VbList.Add(ResourceStrings.GetString(82335991))
            request.VbList.Add(ResourceStrings.GetString(82442369))
            request.VbList.Add(ResourceStrings.GetString(82442309))
            request.VbList.Add(ResourceStrings.GetString(82442279))
            request.VbList.Add(ResourceStrings.GetString(82442715))
            request.VbList.Add(ResourceStrings.GetString(82437954))
            request.VbList.Add(ResourceStrings.GetString(82437894))
            request.VbList.Add(ResourceStrings.GetString(82442932))
            request.VbList.Add(ResourceStrings.GetString(82442856))

            Try
                ' Finally closes the UDP socket whether the request succeeds or throws, so a
                ' failed poll does not leave it open.
                result = target.Request(request, param)
            Finally
                target.Close()
            End Try

            ' Index 0 is the first OID of the request; upTime is passed to every SaveSupplyLevel
            ' call and to the XML and inventory writers.
            upTime = result.Pdu.VbList(0).Value.ToString()
            ' deviceCode comes from a fixed resource string, not from the device response.
            deviceCode = ResourceStrings.GetString(82433320)
            Dim brand As String = result.Pdu.VbList(1).Value.ToString()
            Dim firmware As String = result.Pdu.VbList(2).Value.ToString()
            modelName = String.Empty
            description = result.Pdu.VbList(3).Value.ToString()

            ' The description at index 3 is compared with five known values to pick modelName; any
            ' other value leaves modelName as an empty string.
            If description = ResourceStrings.GetString(82437027) Then
                modelName = ResourceStrings.GetString(82436987)
            ElseIf description = ResourceStrings.GetString(82437019) Then
                modelName = ResourceStrings.GetString(82436983)
            ElseIf description = ResourceStrings.GetString(82437011) Then
                modelName = ResourceStrings.GetString(82436965)
            ElseIf description = ResourceStrings.GetString(82437003) Then
                modelName = ResourceStrings.GetString(82436958)
            ElseIf description = ResourceStrings.GetString(82436995) Then
                modelName = ResourceStrings.GetString(82436943)
            End If

            printerId = result.Pdu.VbList(4).Value.ToString()
            Dim printerInfo As String = result.Pdu.VbList(5).Value.ToString()
            ' A resource-defined substring is removed from the raw values at indexes 6 and 7
            ' before HexToString turns them into text.
            Dim decodedText1 As String = HexToString(result.Pdu.VbList(6).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedText2 As String = HexToString(result.Pdu.VbList(7).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' Indexes 8, 9 and 10 are converted with CInt; a non-numeric value throws an exception
            ' that is not an SnmpException, so the outer handler does not catch it and it leaves
            ' the method.
            counter1 = CInt(result.Pdu.VbList(8).Value.ToString())
            Dim counter2 As Integer = CInt(result.Pdu.VbList(9).Value.ToString())
            counter3 = CInt(result.Pdu.VbList(10).Value.ToString())

            ' The three report lines share the same prefix of device name, serial, time and
            ' printerId, and differ only in the label and the counter appended.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + printerId + ResourceStrings.GetString(82436922) + CStr(counter1))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + printerId + ResourceStrings.GetString(82443894) + CStr(counter2))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + printerId + ResourceStrings.GetString(82443870) + CStr(counter3))
            ' Any failure inside this block stops the remaining supplies, but lines and records
            ' already added for earlier supplies stay in place.
            Try
                ' These defaults apply before the first supply's values are read; supplyType stays
                ' the ink-cartridge type for all four color blocks.
                supplySerial = String.Empty
                docSerial = CStr(_dh.Spl_Serial_Doc)
                supplyNote = String.Empty
                supplyType = _dh.Ink_Cartridge
                supplyLevel = 0
                supplyColor = String.Empty

                ' The field separator used to join the detail line is stripped from the serial, so
                ' the serial cannot add extra fields to that delimited line.
                supplySerial = result.Pdu.VbList(11).Value.ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                supplyLevel = CInt(result.Pdu.VbList(12).Value.ToString())
                supplyColor = _dh.Color_Black
                supplyNote = String.Empty
                ' Field order is device name, device serial, time, printerId, counter1, supply
                ' serial, docSerial, note, type, level and color, each separated by the same
                ' resource string.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + printerId + ResourceStrings.GetString(82438990) + CStr(counter1) + ResourceStrings.GetString(82438990) + supplySerial + ResourceStrings.GetString(82438990) + docSerial + ResourceStrings.GetString(82438990) + supplyNote + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) + CStr(supplyLevel) + ResourceStrings.GetString(82438990) + supplyColor)
                ' The black cartridge record is saved with counter1 from index 8.
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, upTime, deviceCode, printerId, _dh.Ink_Cartridge, _dh.Color_Black, supplySerial, counter1, docSerial, supplyLevel)

                supplySerial = result.Pdu.VbList(13).Value.ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                supplyLevel = CInt(result.Pdu.VbList(14).Value.ToString())
                supplyColor = _dh.Color_Cyan
                supplyNote = String.Empty
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + printerId + ResourceStrings.GetString(82438990) + CStr(counter1) + ResourceStrings.GetString(82438990) + supplySerial + ResourceStrings.GetString(82438990) + docSerial + ResourceStrings.GetString(82438990) + supplyNote + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) + CStr(supplyLevel) + ResourceStrings.GetString(82438990) + supplyColor)
                ' The cyan, magenta and yellow records pass counter3 from index 10 as their
                ' counter, while their detail lines still carry counter1.
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, upTime, deviceCode, printerId, _dh.Ink_Cartridge, _dh.Color_Cyan, supplySerial, counter3, docSerial, supplyLevel)

                supplySerial = result.Pdu.VbList(15).Value.ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                supplyLevel = CInt(result.Pdu.VbList(16).Value.ToString())
                supplyColor = _dh.Color_Magenta
                supplyNote = String.Empty
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + printerId + ResourceStrings.GetString(82438990) + CStr(counter1) + ResourceStrings.GetString(82438990) + supplySerial + ResourceStrings.GetString(82438990) + docSerial + ResourceStrings.GetString(82438990) + supplyNote + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) + CStr(supplyLevel) + ResourceStrings.GetString(82438990) + supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, upTime, deviceCode, printerId, _dh.Ink_Cartridge, _dh.Color_Magenta, supplySerial, counter3, docSerial, supplyLevel)

                supplySerial = result.Pdu.VbList(17).Value.ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                supplyLevel = CInt(result.Pdu.VbList(18).Value.ToString())
                supplyColor = _dh.Color_Yellow
                supplyNote = String.Empty
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + printerId + ResourceStrings.GetString(82438990) + CStr(counter1) + ResourceStrings.GetString(82438990) + supplySerial + ResourceStrings.GetString(82438990) + docSerial + ResourceStrings.GetString(82438990) + supplyNote + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) + CStr(supplyLevel) + ResourceStrings.GetString(82438990) + supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, upTime, deviceCode, printerId, _dh.Ink_Cartridge, _dh.Color_Yellow, supplySerial, counter3, docSerial, supplyLevel)

                ' Waste-ink values are not in the batched request; QueryValueText and
                ' QueryValueInt each make their own query to the same host, community and version.
                supplyType = _dh.Waste_Ink
                supplySerial = QueryValueText(host, community, versionText, ResourceStrings.GetString(82333931))
                supplyLevel = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82336463))
                ' supplyType and supplyColor are reassigned here, so this SaveSupplyLevel call
                ' takes the waste-ink type and color from these variables.
                supplyColor = _dh.Color_Na
                supplyNote = String.Empty
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + printerId + ResourceStrings.GetString(82438990) + CStr(counter1) + ResourceStrings.GetString(82438990) + supplySerial + ResourceStrings.GetString(82438990) + docSerial + ResourceStrings.GetString(82438990) + supplyNote + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) + CStr(supplyLevel) + ResourceStrings.GetString(82438990) + supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, upTime, deviceCode, printerId, supplyType, supplyColor, supplySerial, counter1, docSerial, supplyLevel)

            Catch ex As Exception
                ' The error entry is framed by separator lines and records the time, a fixed
                ' message, the host and the exception text before GravaLogError is called.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + host)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

            ' Alerts and events are fetched even if the supply block failed, using the printerId
            ' and counter1 read earlier.
            Alertas = GetDeviceAlerts(host, community, versionText)
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, versionText, printerId, _deviceName, _deviceSerial, counter1)
            Try
                ' WriteXMLData runs before SaveInventoryReport, so an exception in the XML step
                ' skips the inventory report and goes to the log below.
                WriteXMLData(host, community, versionText, deviceCode, upTime, printerId, timeStamp)
                ' The inventory report combines the decoded texts, firmware, modelName, brand and
                ' the two fixed resource fields with the identifiers from this poll.
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, deviceCode, upTime, printerId, printerInfo, firmware, modelName, decodedText1, decodedText2, host, brand, fieldA, fieldB)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + host)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' Errors raised as SnmpException from anywhere in the outer block, including the
            ' request, are logged here in the same framed format and end the poll.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + host)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub
End Class
