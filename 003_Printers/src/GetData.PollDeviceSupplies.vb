' Polls one printer over SNMP and turns the answers into counter, supply and inventory records. A
' single Get request carries 19 object identifiers, and the response is read back by position, so
' every index in the later reads must match the order in which the identifiers were added. Counter
' lines go into _reportLines and per-colour supply lines into _detailLines. Both lists are cleared
' first. Further counters come from eight separate QueryValueText queries and from an HTTP request
' to the device. Later stages sit in their own Try blocks so that one failing stage does not stop
' the ones after it: two of them discard errors silently, and the others write a five-line entry
' to _errorLog and then call GravaLogError.
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Net
Imports System.Text
Imports SnmpSharpNet
Imports Resources
Imports System.Net.Sockets

Partial Public Class [GetData]

#Region "Declarations"
#End Region

    Private Sub PollDeviceSupplies(ByVal deviceAddress As String, ByVal community As String, ByVal versionName As String, ByVal flag As Boolean)
        Try
            ' The community string is wrapped as an OctetString because SnmpSharpNet's
            ' AgentParameters takes it in that form. The agent parameters then also carry the
            ' protocol version selected below.
            Dim communityText As New OctetString(community)
            Dim agentParams As New AgentParameters(communityText)
            ' These two resource values are not used until the final SaveInventoryReport call.
            ' They are fetched up front together with the other per-poll constants.
            Dim clientCode As String = ResourceStrings.GetString(82443000)
            Dim printerCode As String = ResourceStrings.GetString(82437233)
            Dim result As Object
            Dim requestPdu As Pdu
            ' Both timestamps come from the same moment in two different formats. captureDate goes
            ' into every report and detail line, the XML write and the inventory report, while
            ' registerDate is used only by SaveSupplyLevel. The error-log entries reuse
            ' captureDate's format.
            Dim captureDate As String = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            Dim registerDate As String = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))
            Dim pageSum As Integer
            Dim monoCounter As Integer
            Dim colorCounter As Integer
            Dim deviceId As String
            Dim valueText1 As String
            Dim valueText2 As String
            Dim supplyType As String
            Dim valueText5 As String
            Dim hexText6 As String
            Dim hexText7 As String
            Dim totalCounter As Integer
            Dim modelText As String
            Dim deviceDescription As String
            Dim versionText As String

            ' Clearing here keeps the lines from a previous device out of this device's output. It
            ' also means that output from the previous poll must already be consumed before this
            ' method is called again.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The version name is upper-cased and trimmed, so the match below ignores case and
            ' surrounding spaces in whatever the caller passes.
            versionText = versionName.ToUpper.Trim

            ' Each branch sets the protocol version on the agent parameters and pairs it with the
            ' packet type of the same version. The Request call later replaces result with the
            ' actual response.
            Select Case versionText
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet
            End Select

            ' The address string is parsed through SnmpSharpNet's IpAddress and then converted to
            ' System.Net.IPAddress, which is the type UdpTarget takes.
            Dim deviceIp As New SnmpSharpNet.IpAddress(deviceAddress)
            ' The UdpTarget arguments are the standard SNMP agent port 161, a 2000 ms timeout and
            ' one retry. An unreachable device therefore costs at most about two timeouts before
            ' the request fails.
            Dim target As New UdpTarget(CType(deviceIp, System.Net.IPAddress), 161, 2000, 1)

            ' Nineteen identifiers are added in a fixed order. The reads below address them by
            ' zero-based position: 0 to 10 feed the description, inventory fields and the three
            ' counters, and 11 to 18 are the name and level pairs for black, cyan, magenta and
            ' yellow.
            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82386066))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439233))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82331539))
            requestPdu.VbList.Add(ResourceStrings.GetString(82337553))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397990))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398015))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439498))
            requestPdu.VbList.Add(ResourceStrings.GetString(82331421))
            requestPdu.VbList.Add(ResourceStrings.GetString(82335991))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442369))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442309))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442279))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442715))
            requestPdu.VbList.Add(ResourceStrings.GetString(82437954))
            requestPdu.VbList.Add(ResourceStrings.GetString(82437894))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442932))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442856))

            ' The target is closed in Finally, so the socket is released even when the request
            ' throws. That exception then reaches the outer SnmpException handler. The response is
            ' already held in result, which is why parsing can safely follow the close.
            Try
                result = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            deviceDescription = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            modelText = ResourceStrings.GetString(82433320)
            valueText1 = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            valueText2 = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' supplyType starts empty, so a device code that matches none of the five cases below
            ' leaves it empty. It is passed on to SaveInventoryReport in that form.
            supplyType = String.Empty
            Select Case CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
                Case ResourceStrings.GetString(82437027)
                    supplyType = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    supplyType = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    supplyType = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    supplyType = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    supplyType = ResourceStrings.GetString(82436943)
            End Select
            ' deviceId is read at position 4. It is part of every report, detail and event line,
            ' so it acts as the row key together with the device name and serial.
            deviceId = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            valueText5 = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Positions 6 and 7 have one resource string stripped out of their text before
            ' HexToString converts them. The converted results are used only in the inventory
            ' report.
            hexText6 = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            hexText7 = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' The three counters at positions 8, 9 and 10 are converted with CInt outside any
            ' inner Try. A non-numeric value throws past the SnmpException handler before any
            ' report line is written.
            totalCounter = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            monoCounter = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            colorCounter = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' Each report line has the same four prefix fields joined by the separator string,
            ' followed by a per-counter label and the value. Only the label resource differs
            ' between the total, mono and colour lines.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & captureDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & totalCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & captureDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443894) & monoCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & captureDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443870) & colorCounter)

            ' All eight queried values must convert before either line is added. If any query or
            ' conversion throws, the empty Catch drops both the sum line and the remaining-count
            ' line without logging.
            Try
                pageSum = CInt(QueryValueText(deviceAddress, community, versionName, ResourceStrings.GetString(82336409)))
                pageSum += CInt(QueryValueText(deviceAddress, community, versionName, ResourceStrings.GetString(82336368)))
                pageSum += CInt(QueryValueText(deviceAddress, community, versionName, ResourceStrings.GetString(82336331)))
                pageSum += CInt(QueryValueText(deviceAddress, community, versionName, ResourceStrings.GetString(82336290)))
                pageSum += CInt(QueryValueText(deviceAddress, community, versionName, ResourceStrings.GetString(82336765)))
                pageSum += CInt(QueryValueText(deviceAddress, community, versionName, ResourceStrings.GetString(82336724)))
                pageSum += CInt(QueryValueText(deviceAddress, community, versionName, ResourceStrings.GetString(82336687)))
                pageSum += CInt(QueryValueText(deviceAddress, community, versionName, ResourceStrings.GetString(82336646)))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & captureDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82390617) & pageSum)
                ' remainingCount is the total counter minus the eight queried values. For example,
                ' a total of 1000 with queried values that sum to 600 gives 400. The result can be
                ' negative if the queried values exceed the total.
                Dim remainingCount As Integer = totalCounter - pageSum
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & captureDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82390642) & remainingCount)
            Catch
            End Try

            ' The HTTP response is split on carriage returns, and every fragment is written to the
            ' trace log with its index. That makes the log show which positions the scan count is
            ' read from.
            Try
                Dim lines() As String
                lines = Web_Request(ResourceStrings.GetString(82389888) & deviceAddress & ResourceStrings.GetString(82335791), ResourceStrings.GetString(82336252)).ToString.Split(vbCr)
                Dim lineIndex As Integer = 0
                For Each line As String In lines
                    _logger.TraceLog(ResourceStrings.GetString(82334091), ResourceStrings.GetString(82337744) & lineIndex & ResourceStrings.GetString(82337743) & line)
                    lineIndex += 1
                Next
                ' The scan count adds fragments 5 and 6, so "120" and "30" give 150. A response
                ' with fewer than seven fragments, or non-numeric text at those positions, throws
                ' and is silently ignored.
                Dim scanCount As Integer = CInt(lines(5)) + CInt(lines(6))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & captureDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437485) & scanCount)
            Catch
            End Try

            Try
                Dim supplyName As String = String.Empty
                ' serialDoc and supplyKind are taken once from _dh and shared by all four colour
                ' entries. supplyDescription is always written as empty.
                Dim serialDoc As String = CStr(_dh.Spl_Serial_Doc)
                Dim supplyDescription As String = String.Empty
                Dim supplyKind As String = _dh.Ink_Cartridge
                Dim supplyLevel As Integer = 0
                ' For each colour, the separator string is removed from the supply name so that
                ' the name cannot add a field to the delimited detail line. The level at the next
                ' position is then converted with CInt.
                Dim supplyColor As String = String.Empty

                ' Check ALL Supplies
                supplyName = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                supplyLevel = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Black
                supplyDescription = String.Empty
                ' The detail line repeats the report prefix and then adds the total counter, name,
                ' serial document, description, kind, level and colour. Each detail line is
                ' followed by a SaveSupplyLevel call for the same colour.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & captureDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & totalCounter & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyKind & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                ' SaveSupplyLevel gets totalCounter for black. The three colour calls below pass colorCounter
                ' instead.
                SaveSupplyLevel(_deviceName, _deviceSerial, registerDate, deviceDescription, modelText, deviceId, _dh.Ink_Cartridge, _dh.Color_Black, supplyName, totalCounter, serialDoc, supplyLevel)

                ' The colours are processed in order: black, cyan, magenta, yellow. If a read or
                ' save fails partway through, the colours already handled keep their detail line
                ' and saved level, and the remaining colours are skipped.
                supplyName = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                supplyLevel = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Cyan
                supplyDescription = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & captureDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & totalCounter & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyKind & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, registerDate, deviceDescription, modelText, deviceId, _dh.Ink_Cartridge, _dh.Color_Cyan, supplyName, colorCounter, serialDoc, supplyLevel)

                supplyName = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                supplyLevel = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Magenta
                supplyDescription = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & captureDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & totalCounter & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyKind & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, registerDate, deviceDescription, modelText, deviceId, _dh.Ink_Cartridge, _dh.Color_Magenta, supplyName, colorCounter, serialDoc, supplyLevel)

                supplyName = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                supplyLevel = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Yellow
                supplyDescription = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & captureDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & totalCounter & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyKind & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, registerDate, deviceDescription, modelText, deviceId, _dh.Ink_Cartridge, _dh.Color_Yellow, supplyName, colorCounter, serialDoc, supplyLevel)

            Catch ex1 As Exception
                ' The error entry is framed by the same resource line before and after. Between
                ' them are three timestamped lines: a stage message, the device address and the
                ' exception message. GravaLogError is called right after the entry is added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceAddress)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex1.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Both alert lookups run whether or not the supply stage succeeded. The second one
            ' also receives deviceId, the name, the serial and the total counter, so it depends on
            ' the reads above having completed.
            Alertas = GetDeviceAlerts(deviceAddress, community, versionName)

            Eventos = _deviceEvents.GetDeviceAlerts(deviceAddress, community, versionName, deviceId, _deviceName, _deviceSerial, totalCounter)

            Try
                ' If the XML write throws, SaveInventoryReport is skipped for this device.
                WriteXMLData(deviceAddress, community, versionName, modelText, deviceDescription, deviceId, captureDate)
                ' SaveInventoryReport receives the fields collected from positions 0 to 7 together
                ' with the two resource codes fetched at the start of the method.
                SaveInventoryReport(_deviceName, _deviceSerial, captureDate, modelText, deviceDescription, deviceId, valueText5, valueText2, supplyType, hexText6, hexText7, deviceAddress, valueText1, clientCode, printerCode)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceAddress)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' Only SNMP failures reach this handler, such as a timeout or an error from the Get
            ' request. In that case the method logs and returns with whatever lines were added
            ' before the failure.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceAddress)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

End Class
