' Polls one printer for counters, supply levels and inventory data, and turns the answers into
' report lines and saved records. PollDevice62 sends a single SNMP Get with fourteen variable
' bindings and reads the reply by position. It then fetches page counters over HTTP through
' Web_Request and splits the total into mono and colour counts. Results build up in the shared
' _reportLines and _detailLines lists, which are cleared at the start of each call, and are also
' passed to WriteXMLData, SaveSupplyLevel and SaveInventoryReport together with the _deviceName
' and _deviceSerial fields. The web counter, supply and XML/inventory stages each catch and log
' their own failures, while an SnmpException ends the poll and is written to _errorLog.
Imports System.Net
Imports TorneRo.Resources
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections
Imports System.Management
Imports SnmpSharpNet
Imports System.Text
Imports TorneRo.STD.Vars

Partial Public Class GetData

#Region "Variaveis"

#End Region

#Region "Metodos"

    ''' <summary>
    ''' Polls the agent at hostAddress using the given community and an SNMP version code of "1",
    ''' "2" or "3". Its results go into the class's shared lists and save methods rather than a
    ''' return value.
    ''' </summary>
    Private Sub PollDevice62(ByVal hostAddress As String, ByVal community As String, ByVal versionCode As String, ByVal flag As Boolean)
        Dim response As Object
        Dim serial As String
        Dim thePacket As SnmpSharpNet.Pdu
        Dim timeStamp As String
        Dim totalCounter As Integer
        Dim description As String
        Dim statusText As String
        Dim colorCounter As Integer
        Dim statusCode As String
        Dim supplySerial As String
        Dim supplyName As String
        Dim levelPercent As Integer
        Dim remaining As Integer
        Dim supplyType As String
        Dim supplyColor As String
        Dim agentParams As SnmpSharpNet.AgentParameters
        Dim dateText As String
        Dim deviceModel As String
        Dim versionText As String
        Dim capacityText As String
        Dim pageCount As Integer
        Dim descriptionParts As String()
        Dim supplyParts As String()

        Try
            Dim communityString As OctetString = New OctetString(community)
            agentParams = New SnmpSharpNet.AgentParameters(communityString)
            ' These two resource texts are read up front but used only as the last two arguments
            ' of SaveInventoryReport at the end of the poll.
            Dim defaultValue1 As String = ResourceStrings.GetString(82443000)
            Dim defaultValue2 As String = ResourceStrings.GetString(82439333)

            ' The timestamps are formatted once, so every report and detail line from one poll
            ' carries the same time even if the web requests take a while.
            timeStamp = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
            dateText = Format(Date.Now, "yyyy-MM-dd")
            ' Both lists are shared with the rest of the class, so they are emptied before any
            ' Add. Otherwise lines from the previous device would mix into this poll's output.
            _reportLines.Clear()
            _detailLines.Clear()
            ' The code is trimmed and upper-cased before matching, so " 2 " still selects version
            ' 2. Only the three listed values set a version here.
            versionText = versionCode.ToUpper.Trim
            Select Case versionText

                Case "1"
                    agentParams.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet
                Case "2"
                    agentParams.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet
                Case "3"
                    agentParams.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet
            End Select

            'Configuracao PDU
            Dim agentAddress As New SnmpSharpNet.IpAddress(hostAddress)
            ' UdpTarget arguments are peer, port 161 (standard SNMP), a 2000 ms timeout and 1
            ' retry.
            Dim target As New SnmpSharpNet.UdpTarget(agentAddress, 161, 2000, 1)
            ' The replies are read by position, so the order of the Add calls below fixes the
            ' index of each value in response.Pdu.VbList. Inserting or reordering an entry shifts
            ' every index used later.
            thePacket = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            thePacket.VbList.Add(ResourceStrings.GetString(82401073))
            thePacket.VbList.Add(ResourceStrings.GetString(82392063))
            thePacket.VbList.Add(ResourceStrings.GetString(82391976))
            thePacket.VbList.Add(ResourceStrings.GetString(82439209))
            thePacket.VbList.Add(ResourceStrings.GetString(82436139))
            thePacket.VbList.Add(ResourceStrings.GetString(82439184))
            thePacket.VbList.Add(ResourceStrings.GetString(82436187))
            thePacket.VbList.Add(ResourceStrings.GetString(82436163))
            thePacket.VbList.Add(ResourceStrings.GetString(82442826))
            thePacket.VbList.Add(ResourceStrings.GetString(82442754))
            thePacket.VbList.Add(ResourceStrings.GetString(82443236))
            thePacket.VbList.Add(ResourceStrings.GetString(82443206))
            thePacket.VbList.Add(ResourceStrings.GetString(82443134))
            thePacket.VbList.Add(ResourceStrings.GetString(82443088))

            Try
                ' Close runs in Finally so the UDP socket is released even when Request throws. An
                ' SnmpException then goes on to the outer handler.
                response = target.Request(thePacket, agentParams)
            Finally
                target.Close()
            End Try

            deviceModel = ResourceStrings.GetString(82402837)

            ' response is declared As Object, so .Pdu.VbList is bound at run time. The first value
            ' must contain a ';', because index 1 is read next. Without one, an
            ' IndexOutOfRangeException is raised, and since only SnmpException is caught outside,
            ' it leaves the method.
            descriptionParts = response.Pdu.VbList(0).Value.ToString().Split(New Char() {";"c})
            description = descriptionParts(0)
            Dim descriptionDetail As String = descriptionParts(1)
            ' The raw text of bindings 2 and 3 is kept unparsed and passed through to
            ' SaveInventoryReport.
            Dim valueAt3 As String = response.Pdu.VbList(3).Value.ToString()
            Dim valueAt2 As String = response.Pdu.VbList(2).Value.ToString()
            serial = response.Pdu.VbList(1).Value.ToString()
            ' CInt on non-numeric text throws InvalidCastException, which is not caught in this
            ' method.
            totalCounter = CInt(response.Pdu.VbList(5).Value.ToString())
            ' The brackets and "0x" markers are stripped before HexToString, so a value printed as
            ' "[0x01]" is passed on as "01".
            Dim decodedText6 As String = HexToString(response.Pdu.VbList(6).Value.ToString().Replace("[", String.Empty).Replace("]", String.Empty).Replace("0x", String.Empty))
            Dim decodedText7 As String = HexToString(response.Pdu.VbList(7).Value.ToString().Replace("[", String.Empty).Replace("]", String.Empty).Replace("0x", String.Empty))

            statusText = String.Empty
            statusCode = response.Pdu.VbList(4).Value.ToString()

            ' The status code is compared with five resource texts. A code that matches none
            ' leaves statusText as the empty string set above.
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
            ' Every report line has the same shape: device name, device serial, timestamp and
            ' printer serial joined by the same separator, then a label and a number. This first
            ' line records the SNMP total.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + serial + ResourceStrings.GetString(82436922) + CStr(totalCounter))

            colorCounter = 0
            Dim webResult1 As String()
            Dim webResult2 As String()
            Dim webResult3 As String()
            Dim monoCounter As Integer
            Dim webResult4 As String()
            Dim webResult5 As String()
            Dim webResult6 As String()
            Dim webResult7 As String()
            Dim webResult8 As String()
            Dim webResult9 As String()

            Try
                ' Each Web_Request result is split on carriage return, and index 1 (the second
                ' line) is parsed as the number. A reply without a CR, or with non-numeric text
                ' there, throws and is caught below.
                webResult1 = Web_Request(ResourceStrings.GetString(82381403) + hostAddress + ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405279)).ToString().Split(New Char() {ControlChars.Cr})
                webResult2 = Web_Request(ResourceStrings.GetString(82381403) + hostAddress + ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405230)).ToString().Split(New Char() {ControlChars.Cr})
                webResult3 = Web_Request(ResourceStrings.GetString(82381403) + hostAddress + ResourceStrings.GetString(82405877), ResourceStrings.GetString(82404391)).ToString().Split(New Char() {ControlChars.Cr})
                ' From here totalCounter holds the web total instead of the SNMP value already
                ' written to the first report line. Supply lines, events and WriteXMLData
                ' use whichever value was current when this block stopped.
                totalCounter = CInt(webResult3(1))
                ' For example, a total of 1000 with 300 and 100 from the first two requests gives
                ' colorCounter 400 and monoCounter 600.
                colorCounter = CInt(webResult1(1)) + CInt(webResult2(1))
                monoCounter = totalCounter - colorCounter
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + serial + ResourceStrings.GetString(82443894) + CStr(monoCounter))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + serial + ResourceStrings.GetString(82443870) + CStr(colorCounter))
                webResult4 = Web_Request(ResourceStrings.GetString(82381403) + hostAddress + ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405182)).ToString().Split(New Char() {ControlChars.Cr})
                ' This sends the same request as webResult2, and webResult7 repeats webResult1's
                ' request. So the sums written below reuse counters that are already part of
                ' colorCounter.
                webResult5 = Web_Request(ResourceStrings.GetString(82381403) + hostAddress + ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405230)).ToString().Split(New Char() {ControlChars.Cr})
                webResult6 = Web_Request(ResourceStrings.GetString(82381403) + hostAddress + ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405133)).ToString().Split(New Char() {ControlChars.Cr})
                webResult7 = Web_Request(ResourceStrings.GetString(82381403) + hostAddress + ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405279)).ToString().Split(New Char() {ControlChars.Cr})
                webResult8 = Web_Request(ResourceStrings.GetString(82381403) + hostAddress + ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405691)).ToString().Split(New Char() {ControlChars.Cr})
                webResult9 = Web_Request(ResourceStrings.GetString(82381403) + hostAddress + ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405831)).ToString().Split(New Char() {ControlChars.Cr})
                ' Report lines are added one by one, so a failure partway through leaves the lines
                ' added so far in _reportLines.
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + serial + ResourceStrings.GetString(82437538) + CStr(CInt(webResult9(1))))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + serial + ResourceStrings.GetString(82406371) + CStr(CInt(webResult8(1))))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + serial + ResourceStrings.GetString(82390642) + CStr(CInt(webResult4(1)) + CInt(webResult5(1))))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + serial + ResourceStrings.GetString(82390617) + CStr(CInt(webResult6(1)) + CInt(webResult7(1))))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + serial + ResourceStrings.GetString(82443833) + CStr(totalCounter))
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82409691) + description)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) + hostAddress)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) + serial)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) + ex.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            End Try

            ' Zero colour, from a failed web block or from counters that read zero, skips
            ' WriteXMLData and only logs.
            If colorCounter > 0 Then
                ' This overload receives the counters. The second WriteXMLData call near the end
                ' passes model and serial data instead.
                WriteXMLData(hostAddress, community, versionCode, colorCounter, totalCounter, description, serial)
            Else
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82409640) + description)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82409572))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) + hostAddress)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) + serial)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            End If

            Try
                ' One resource text is replaced before splitting on '@'. The text before the '@'
                ' becomes the supply name and the text after it the supply serial, so a value
                ' without '@' throws here.
                supplyParts = response.Pdu.VbList(8).Value.ToString().Replace(ResourceStrings.GetString(82402819), ResourceStrings.GetString(82403324)).Split(New Char() {"@"c})
                supplySerial = supplyParts(1).Trim()
                supplyName = supplyParts(0).Trim()
                capacityText = ResourceStrings.GetString(82392178)
                pageCount = totalCounter
                ' VB "/" divides as Double before CInt rounds. For example, a current value of 37
                ' over a maximum of 120 gives 30.83, which is stored as 31. A maximum of zero
                ' yields Infinity or NaN, and CInt throws, which skips both supplies.
                levelPercent = CInt(CInt(response.Pdu.VbList(10).Value.ToString()) / CInt(response.Pdu.VbList(9).Value.ToString()) * 100)
                ' A current value of zero or less is stored as 1, so the remaining value passed to
                ' SaveSupplyLevel is never below 1.
                If CInt(response.Pdu.VbList(10).Value.ToString()) > 0 Then
                    remaining = CInt(response.Pdu.VbList(10).Value.ToString())
                Else
                    remaining = 1
                End If
                supplyType = _dh.Belt
                supplyColor = _dh.Color_Na

                ' Detail lines use the date rather than the full timestamp and join eleven fields
                ' with the same separator as the report lines.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + serial + ResourceStrings.GetString(82438990) + CStr(totalCounter) + ResourceStrings.GetString(82438990) + supplyName + ResourceStrings.GetString(82438990) + supplySerial + ResourceStrings.GetString(82438990) + capacityText + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) + CStr(levelPercent) + ResourceStrings.GetString(82438990) + supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, description, deviceModel, serial, supplyType, supplyColor, supplyName, pageCount, remaining, supplySerial, levelPercent)

                ' The second supply shares this Try with the first, so any exception in the first
                ' supply also drops the second. Its serial comes from a class member, not from the
                ' SNMP reply.
                supplySerial = CStr(_dh.Spl_Serial_Doc)
                supplyName = response.Pdu.VbList(11).Value.ToString()
                capacityText = ResourceStrings.GetString(82392178)
                pageCount = totalCounter
                ' Same calculation as the first supply, using bindings 12 (maximum) and 13
                ' (current), and the same floor of 1 for the remaining value.
                levelPercent = CInt(CInt(response.Pdu.VbList(13).Value.ToString()) / CInt(response.Pdu.VbList(12).Value.ToString()) * 100)
                If CInt(response.Pdu.VbList(13).Value.ToString()) > 0 Then
                    remaining = CInt(response.Pdu.VbList(13).Value.ToString())
                Else
                    remaining = 1
                End If

                supplyType = _dh.Fuser
                supplyColor = _dh.Color_Na

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + serial + ResourceStrings.GetString(82438990) + CStr(totalCounter) + ResourceStrings.GetString(82438990) + supplyName + ResourceStrings.GetString(82438990) + supplySerial + ResourceStrings.GetString(82438990) + capacityText + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) + CStr(levelPercent) + ResourceStrings.GetString(82438990) + supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, description, deviceModel, serial, supplyType, supplyColor, supplyName, pageCount, remaining, supplySerial, levelPercent)

            Catch ex As Exception
                ' Any parse or save failure for either supply is logged once under the printer
                ' serial, and the poll continues to alerts and events.
                _logger.SPL_Error(serial, "Page Counters: " + ex.Message)
            End Try

            ' Neither call is inside an inner Try, so a non-SNMP exception here ends the method
            ' without reaching the XML and inventory stage. totalCounter is passed to the events
            ' call in whatever state the web block left it.
            Alertas = GetDeviceAlerts(hostAddress, community, versionCode)
            Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, versionCode, serial, _deviceName, _deviceSerial, totalCounter)

            ' XML and chart share one Try, so a WriteXMLData failure also skips SaveInventoryReport.
            Try

                WriteXMLData(hostAddress, community, versionCode, deviceModel, description, serial, timeStamp)

                ' This gathers the raw SNMP fields kept earlier (the description detail, bindings
                ' 2 and 3, both hex-decoded texts and the status text) along with the resource
                ' defaults read at the start.
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, deviceModel, description, serial, descriptionDetail, valueAt3, statusText, decodedText7, decodedText6, hostAddress, valueAt2, defaultValue1, defaultValue2)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82409494) + description)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) + hostAddress)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) + serial)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) + ex.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            End Try

        Catch e As SnmpException

            ' The five _errorLog entries are written before GravaLogError is called. The
            ' Portuguese texts are the system banner and the "SNMP server not found" message shown
            ' to users.
            _errorLog.Add("Sistema de Relatórios Gerenciais")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") + ": SNMP Server não encontrado.")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") + ResourceStrings.GetString(82413964) + hostAddress)
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") + ResourceStrings.GetString(82413964) + e.Message)
            _errorLog.Add("Sistema de Relatórios Gerenciais")
            GravaLogError()

            ' The trace log receives the same failure, with the host and the exception message,
            ' framed by the same separator line used by the other handlers.
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82409914))
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) + hostAddress)
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) + e.Message)
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))

        End Try

    End Sub

#End Region

End Class
