' Polls one printer with a single SNMP Get of fourteen variables and turns the reply into several
' outputs. The reply is read by position: entry 7 becomes a status text, entries 0 to 6 become
' descriptive strings, entries 8 to 12 become page counters, and entry 13 is a text block from
' which four supply levels are cut. Counters go to the shared _reportLines list, and supply levels
' go to _detailLines and SaveSupplyLevel. The XML sample and the inventory report are then
' written, and alerts and events are fetched. Errors are gathered in _errorLog and written out by
' GravaLogError.
Imports TorneRo.Printers.Data
Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData

#Region "MÉTODOS PRIVADOS"

    ''' <summary>
    ''' Sends one SNMP Get to the printer and records report lines and per-supply detail lines. It
    ''' then writes the XML sample, passes the values to SaveInventoryReport, and fills Alertas and Eventos. Only
    ''' SnmpException is logged here; other exceptions reach the caller.
    ''' </summary>
    Private Sub PollDevice42(ByVal hostIp As String, ByVal community As String, ByVal versionText As String, ByVal flag As Boolean)
        Try

            Dim packet As Object
            Dim value1 As String
            Dim request As Pdu
            Dim timestamp, supplyType, serialDoc, supplyName As String
            Dim level As Integer
            Dim color As String
            Dim totalCount As Integer
            Dim supplyData, supplyCode, statusText, value0, baseValue, statusCode As String
            Dim agentParams As AgentParameters
            Dim displayTime, versionKey As String
            Dim communityString As New OctetString(community)
            ' The community text is wrapped in an OctetString because AgentParameters takes the
            ' community in that form; the version is set on it in the Select below.
            agentParams = New AgentParameters(communityString)
            ' Both code lists are passed to SaveInventoryReport unchanged.
            Dim codeList1 As String = "113,119,107,108"
            Dim codeList2 As String = "40,2,2,2,73,4,6,18,14,16"

            ' timestamp feeds the report lines, detail lines, XML and SaveInventoryReport. displayTime is used only
            ' for SaveSupplyLevel.
            timestamp = Format(Date.Now, "yyyy-MM-dd HH:mm")
            displayTime = Format(Date.Now, "dd/MM/yyyy HH:mm")
            ' Only _reportLines is emptied at the start of each poll; _detailLines is only
            ' appended to here, so its lines build up across calls unless other code clears them.
            _reportLines.Clear()
            versionKey = versionText.ToUpper.Trim
            ' The version text is upper-cased and trimmed first, so " v2c " selects the V2c
            ' branch. Any other text matches no case and leaves agentParams.Version as it was.
            Select Case versionKey
                Case "V1"
                    agentParams.Version = SnmpVersion.Ver1
                    packet = New SnmpSharpNet.SnmpV1Packet
                Case "V2C"
                    agentParams.Version = SnmpVersion.Ver2
                    packet = New SnmpSharpNet.SnmpV2Packet
                Case "V3"
                    agentParams.Version = SnmpVersion.Ver3
                    packet = New SnmpSharpNet.SnmpV3Packet
            End Select
            Dim address As New IpAddress(hostIp)
            ' Uses the SnmpSharpNet UdpTarget arguments for port 161, a 2000 ms timeout and one
            ' retry.
            Dim target As New UdpTarget(address, 161, 2000, 1)
            request = New Pdu(PduType.Get)
            ' The order of these fourteen Adds fixes the response positions 0 to 13 read below.
            ' Inserting, removing or reordering one shifts every later index, so the status,
            ' counters and supply text would be read from the wrong variables.
            request.VbList.Add(ResourceStrings.GetString(82386066))
            request.VbList.Add(ResourceStrings.GetString(82390088))
            request.VbList.Add(ResourceStrings.GetString(82392851))
            request.VbList.Add(ResourceStrings.GetString(82439233))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436187))
            request.VbList.Add(ResourceStrings.GetString(82436163))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82439498))
            request.VbList.Add(ResourceStrings.GetString(82397360))
            request.VbList.Add(ResourceStrings.GetString(82397317))
            request.VbList.Add(ResourceStrings.GetString(82397947))
            request.VbList.Add(ResourceStrings.GetString(82398781))
            request.VbList.Add(ResourceStrings.GetString(82397575))
            Try
                ' The reply replaces whatever packet the version Select created, so the values
                ' below always come from target.Request.
                packet = target.Request(request, agentParams)
            Finally
                ' Closing in Finally releases the UDP socket even when the request throws, for
                ' example on a timeout, before the exception reaches the SnmpException handler.
                target.Close()
            End Try
            statusText = String.Empty
            ' Each value is read by three late-bound property lookups on the reply whose names
            ' come from ResourceStrings, with the middle lookup taking the variable's position,
            ' here 7.
            statusCode = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Codes not listed, such as "4", leave statusText as String.Empty, and that empty text
            ' is passed on to SaveInventoryReport.
            Select Case statusCode
                Case "3"
                    statusText = "Imprimindo"
                Case "6"
                    statusText = "Vazio"
                Case "10"
                    statusText = "AguardandoPapel"
                Case "11"
                    statusText = "Standby"
                Case "14"
                    statusText = "Desabilitada"
            End Select
            value0 = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            value1 = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim value2 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim value3 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim value4 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Positions 5 and 6 are passed through HexToString before use, unlike positions 0 to
            ' 4, which are taken as text.
            Dim value5 As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim value6 As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' CInt requires positions 8 to 12 to hold numeric text. A non-numeric value raises an
            ' InvalidCastException, which is not an SnmpException, so it leaves this method
            ' without any log entry.
            totalCount = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim count9 As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim count10 As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim count11 As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim count12 As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' The whole value at position 13 is kept as one string; each supply level below is cut
            ' out of it by a text search.
            supplyData = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' baseValue is always "0" here and is passed as-is to SaveSupplyLevel, the XML writer and SaveInventoryReport.
            baseValue = "0"
            ' Each report line is name;serial;timestamp;value1;label;count, giving five lines per
            ' poll in a fixed order.
            _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + timestamp + ";" + value1 + ";" + "Total Impresso" + ";" + CStr(totalCount))
            _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + timestamp + ";" + value1 + ";" + "Total Impresso Face" + ";" + CStr(count9))
            _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + timestamp + ";" + value1 + ";" + "Total Copiado" + ";" + CStr(count10))
            ' Here the label and its separators come from a resource string, so no ";" is added
            ' between value1 and the label.
            _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + timestamp + ";" + value1 + ResourceStrings.GetString(82397900) + CStr(count11))
            _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + timestamp + ";" + value1 + ResourceStrings.GetString(82437485) + CStr(count12))
            ' If any step in this block throws, such as a search string missing from supplyData or
            ' text that is not hex, the remaining supplies are skipped without a log entry. Lines
            ' and saves already made for earlier supplies stay.
            Try
                supplyType = "Toner"
                serialDoc = CStr(_dh.Spl_Serial_Doc)
                supplyCode = "0"
                supplyName = _dh.Toner
                ' IndexOf finds the first occurrence of "1.5.". Twenty characters are taken from
                ' there, characters 15 to 19 are kept, dashes are removed, and the rest is parsed
                ' as hex and divided by 100. For example, "27-10" becomes "2710" = 10000, then
                ' 100. CInt rounds fractions to the nearest even number, so 2.5 becomes 2.
                level = CInt(Convert.ToInt32(supplyData.Substring(supplyData.IndexOf("1.5."), 20).Substring(15, 5).Replace("-", String.Empty), 16) / 100)
                color = _dh.Color_Black
                ' A detail line has eleven fields:
                ' name;serial;timestamp;value1;totalCount;type;serialDoc;code;supply
                ' name;level;color.
                _detailLines.Add(_deviceName + ";" + _deviceSerial + ";" + timestamp + ";" + value1 + ";" + CStr(totalCount) + ";" + supplyType + ";" + serialDoc + ";" + supplyCode + ";" + supplyName + ";" + CStr(level) + ";" + color)
                ' SaveSupplyLevel receives displayTime in dd/MM/yyyy form, not the yyyy-MM-dd
                ' timestamp used in the text lines.
                SaveSupplyLevel(_deviceName, _deviceSerial, displayTime, value0, baseValue, value1, supplyName, color, supplyType, totalCount, serialDoc, level)

                ' The drum, laser and fuser blocks repeat the toner extraction and differ only in
                ' the search string ("1.11.", "1.9.", "1.7."), the supply name and the color.
                supplyName = _dh.Drum_Photoconductor
                supplyType = "Drum_Photoconductor"
                serialDoc = CStr(_dh.Spl_Serial_Doc)
                color = _dh.Color_Black
                supplyCode = "0"
                level = CInt(Convert.ToInt32(supplyData.Substring(supplyData.IndexOf("1.11."), 20).Substring(15, 5).Replace("-", String.Empty), 16) / 100)
                _detailLines.Add(_deviceName + ";" + _deviceSerial + ";" + timestamp + ";" + value1 + ";" + CStr(totalCount) + ";" + supplyType + ";" + serialDoc + ";" + supplyCode + ";" + supplyName + ";" + CStr(level) + ";" + color)
                SaveSupplyLevel(_deviceName, _deviceSerial, displayTime, value0, baseValue, value1, supplyName, color, supplyType, totalCount, serialDoc, level)

                supplyName = _dh.Laser
                supplyType = "Laser"
                serialDoc = CStr(_dh.Spl_Serial_Doc)
                ' Laser and fuser use _dh.Color_Na, while toner and drum use _dh.Color_Black.
                color = _dh.Color_Na
                supplyCode = "0"
                level = CInt(Convert.ToInt32(supplyData.Substring(supplyData.IndexOf("1.9."), 20).Substring(15, 5).Replace("-", String.Empty), 16) / 100)
                _detailLines.Add(_deviceName + ";" + _deviceSerial + ";" + timestamp + ";" + value1 + ";" + CStr(totalCount) + ";" + supplyType + ";" + serialDoc + ";" + supplyCode + ";" + supplyName + ";" + CStr(level) + ";" + color)
                SaveSupplyLevel(_deviceName, _deviceSerial, displayTime, value0, baseValue, value1, supplyName, color, supplyType, totalCount, serialDoc, level)

                supplyName = _dh.Fuser
                supplyType = "Fuser"
                serialDoc = CStr(_dh.Spl_Serial_Doc)
                color = _dh.Color_Na
                supplyCode = "0"
                level = CInt(Convert.ToInt32(supplyData.Substring(supplyData.IndexOf("1.7."), 20).Substring(15, 5).Replace("-", String.Empty), 16) / 100)
                _detailLines.Add(_deviceName + ";" + _deviceSerial + ";" + timestamp + ";" + value1 + ";" + CStr(totalCount) + ";" + supplyType + ";" + serialDoc + ";" + supplyCode + ";" + supplyName + ";" + CStr(level) + ";" + color)
                SaveSupplyLevel(_deviceName, _deviceSerial, displayTime, value0, baseValue, value1, supplyName, color, supplyType, totalCount, serialDoc, level)
            Catch
            End Try
            Try
                ' The XML write and SaveInventoryReport share one handler, so a failure in the XML write means SaveInventoryReport
                ' is never called. The error is appended to _errorLog and flushed by
                ' GravaLogError.
                WriteXMLData(hostIp, community, versionText, baseValue, value0, value1, timestamp)
                ' SaveInventoryReport gets the status text, all seven descriptive values, the host
                ' and both code lists. It receives value6 before value5 and value3 after hostIp,
                ' so the argument order does not follow the response positions.
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, baseValue, value0, value1, value2, value4, statusText, value6, value5, hostIp, value3, codeList1, codeList2)
            Catch ex As Exception
                _errorLog.Add("=========================================")
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm") + " GRAVA POR ARQUIVO XML")
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm") + " IP: " + ex.Message)
                _errorLog.Add("=========================================")
                GravaLogError()
            End Try
            ' Both alert calls run only when no exception has left the method earlier. A failure
            ' in the XML or inventory step is caught above, so they still run after it. An
            ' SnmpException raised inside them is logged by the outer handler.
            Alertas = GetDeviceAlerts(hostIp, community, versionText)
            Eventos = _deviceEvents.GetDeviceAlerts(hostIp, community, versionText, value1, _deviceName, _deviceSerial, totalCount)
        Catch ex As SnmpException
            _errorLog.Add("=========================================")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm") + " OID e TRAP")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm") + " IP: " + hostIp)
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm") + " IP: " + ex.Message)
            _errorLog.Add("=========================================")
            GravaLogError()
        End Try
    End Sub

#End Region
End Class
