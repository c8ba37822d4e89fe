' Polls one printer over SNMP and records its counters, supply levels and inventory data. A single
' GET carries all 19 OIDs, and each value is then read from the response by its position in the
' list. The counter values go into `_reportLines`. Toner and drum percentages go into
' `_detailLines` and are stored through `SaveSupplyLevel`. Alerts, events, XML data and the
' inventory report follow. The method shares `_reportLines`, `_detailLines`, `_errorLog`,
' `_deviceName`, `_deviceSerial` and `_dh` with the rest of the class. Failures in the supply
' block and in the XML/inventory block are logged without stopping the poll, while the outer
' handler catches only `SnmpException`.
Imports System.Text
Imports SnmpSharpNet
Imports System.Net
Imports TorneRo.Resources.Library
Imports System.Data.DataTable
Imports System.Math
Imports System.Data.OleDb

Partial Public Class GetData

    ''' <summary>
    ''' `printerAddress` is parsed by SnmpSharpNet's `IpAddress`, and `community` becomes the octet
    ''' string in the agent parameters. `versionText` picks the SNMP version and is also passed
    ''' unchanged to every follow-up query.
    ''' </summary>
    Private Sub PollPrinter24(ByVal printerAddress As String, ByVal community As String, ByVal versionText As String, ByVal flag As Boolean)
        Try
            ' Declared As Object so every later read of the response is late-bound, whichever
            ' packet type `Request` returns.
            Dim packet As Object
            Dim request As Pdu
            Dim deviceId As String
            Dim timeStamp As String
            Dim pageCount As Integer

            Dim statusText As String
            Dim supplyDescription As String
            Dim supplyType As String
            Dim supplyLevel As Integer
            Dim supplyColor As String
            Dim statusCode As String
            Dim agentParams As AgentParameters
            Dim model As String
            Dim manufacturer As String
            Dim supplyState As String
            Dim supplyNote As String
            Dim versionKey As String
            Dim dateStamp As String
            Dim queriedCount As Integer
            Dim OctetKey As New OctetString(community)

            agentParams = New AgentParameters(OctetKey)


            ' These two texts are read once and passed unchanged to `SaveInventoryReport`; nothing
            ' else uses them.
            Dim presetText1 As String = ResourceStrings.GetString(82439336)
            Dim presetText2 As String = ResourceStrings.GetString(82437233)

            ' Two formats of the current time. `timeStamp` goes into the report and detail lines,
            ' the XML and the inventory report, while `dateStamp` is used only by
            ' `SaveSupplyLevel`.
            timeStamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            dateStamp = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Clearing the shared buffers means they hold only this poll's lines afterwards, so a
            ' later call discards whatever an earlier one wrote.
            _reportLines.Clear()
            _detailLines.Clear()
            ' The version text is uppercased and trimmed before being compared with three resource
            ' strings. If none matches, `agentParams.Version` keeps its default and `packet` stays
            ' Nothing until `Request` assigns it.
            versionKey = versionText.ToUpper.Trim()

            'Versão do SNMP
            Select Case versionKey
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet
            End Select


            Dim agentAddress As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(printerAddress)
            ' Standard SNMP agent port 161, a 2000 ms timeout and one retry.
            Dim target As UdpTarget = New UdpTarget(agentAddress, 161, 2000, 1)

            ' One Get PDU carries every OID, so all values arrive in a single round trip.
            request = New Pdu(PduType.Get)

            ' VbList indexes the response in the order the OIDs are added: 0 model, 1–2 info, 3
            ' status, 4 device id, 5–6 hex text, 7 info, 8–10 toner, 11–13 drum, 14–18 counters.
            ' Inserting or reordering an Add shifts every index read below.
            request.VbList.Add(ResourceStrings.GetString(82412720))
            request.VbList.Add(ResourceStrings.GetString(82439233))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82390088))
            request.VbList.Add(ResourceStrings.GetString(82397990))
            request.VbList.Add(ResourceStrings.GetString(82398015))

            request.VbList.Add(ResourceStrings.GetString(82337971))
            request.VbList.Add(ResourceStrings.GetString(82439468))
            request.VbList.Add(ResourceStrings.GetString(82439906))
            request.VbList.Add(ResourceStrings.GetString(82439425))
            request.VbList.Add(ResourceStrings.GetString(82439879))
            request.VbList.Add(ResourceStrings.GetString(82439805))
            request.VbList.Add(ResourceStrings.GetString(82439832))
            request.VbList.Add(ResourceStrings.GetString(82335363))
            request.VbList.Add(ResourceStrings.GetString(82337935))
            request.VbList.Add(ResourceStrings.GetString(82337873))
            request.VbList.Add(ResourceStrings.GetString(82337827))
            request.VbList.Add(ResourceStrings.GetString(82338293))

            'SNMP GET
            Try
                ' `Finally` closes the UDP socket even when `Request` throws. An `SnmpException`
                ' from here skips the rest of the method and goes to the outer handler.
                packet = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try


            ' `CallByName` reads, late-bound, the member named by the resource string from each
            ' variable binding, and `ToString` turns it into text.
            model = CallByName(packet.Pdu.VbList(0), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' The manufacturer is a fixed resource string, not a value read from the device.
            manufacturer = ResourceStrings.GetString(82335435)
            Dim infoText1 As String = CallByName(packet.Pdu.VbList(1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim infoText2 As String = CallByName(packet.Pdu.VbList(2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            statusText = String.Empty


            statusCode = CallByName(packet.Pdu.VbList(3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Maps the raw status code to display text. A code matching none of the five cases
            ' leaves `statusText` empty.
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

            'resultados
            deviceId = CallByName(packet.Pdu.VbList(4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim infoText3 As String = CallByName(packet.Pdu.VbList(7), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' A resource-string fragment is removed from the raw value before `HexToString`
            ' decodes it.
            Dim decodedText1 As String = HexToString(CallByName(packet.Pdu.VbList(5), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedText2 As String = HexToString(CallByName(packet.Pdu.VbList(6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' `CType` from String throws `InvalidCastException` on non-numeric text or values
            ' beyond Integer range. Only `SnmpException` is caught outside, so such a failure
            ' leaves the method. Note that `counter3` reads index 18 and `counter4` reads index
            ' 17.
            pageCount = CType(CallByName(packet.Pdu.VbList(14), ResourceStrings.GetString(82414521), CallType.Get).ToString, Integer)
            Dim counter1 As Integer = CType(CallByName(packet.Pdu.VbList(15), ResourceStrings.GetString(82414521), CallType.Get).ToString, Integer)
            Dim counter2 As Integer = CType(CallByName(packet.Pdu.VbList(16), ResourceStrings.GetString(82414521), CallType.Get).ToString, Integer)
            Dim counter3 As Integer = CType(CallByName(packet.Pdu.VbList(18), ResourceStrings.GetString(82414521), CallType.Get).ToString, Integer)
            Dim counter4 As Integer = CType(CallByName(packet.Pdu.VbList(17), ResourceStrings.GetString(82414521), CallType.Get).ToString, Integer)
            ' A separate SNMP query outside the batch. Its value is always reported on the sixth
            ' line and replaces `pageCount` when `_deviceName` matches the first resource string.
            queriedCount = QueryValueInt(printerAddress, community, versionText, ResourceStrings.GetString(82439498))

            If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82317328)) Then
                pageCount = queriedCount
            End If
            ' For a second device name, `pageCount` comes from yet another separate query instead.
            If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82368003)) Then
                pageCount = QueryValueInt(printerAddress, community, versionText, ResourceStrings.GetString(82338247))
            End If


            ' Each line joins name, serial, timestamp and device id with the separator string,
            ' then adds a per-counter label and value. This yields six lines in a fixed order,
            ' where `pageCount` already reflects the overrides above.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & pageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437526) & counter1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437538) & counter2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437499) & counter3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437485) & counter4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82381431) & queriedCount)

            Try

                ' Fields are reset so each supply entry starts empty; state and note are never
                ' filled and stay empty in every line written.
                supplyDescription = String.Empty
                supplyState = String.Empty
                supplyNote = String.Empty
                supplyType = String.Empty
                supplyLevel = 0
                supplyColor = String.Empty

                ' The toner entry gets its type and black colour from `_dh`, not from the device.
                supplyType = _dh.Toner

                supplyDescription = (CallByName(packet.Pdu.VbList(8), ResourceStrings.GetString(82414521), CallType.Get).ToString)

                ' `/` on two Integers yields a Double, so level 750 over max 1000 gives 0.75 × 100
                ' = 75. The result is converted to Integer by rounding to nearest, with .5 going
                ' to even. A max of 0 produces infinity or NaN, whose conversion throws
                ' `OverflowException`; that is caught below and the drum entry is skipped.
                supplyLevel = (CInt(CallByName(packet.Pdu.VbList(9), ResourceStrings.GetString(82414521), CallType.Get).ToString)) / (CInt(CallByName(packet.Pdu.VbList(10), ResourceStrings.GetString(82414521), CallType.Get).ToString)) * 100

                supplyColor = _dh.Color_Black
                supplyNote = String.Empty

                ' Detail line fields, in order: name, serial, timestamp, device id, page count,
                ' description, state, note, type, level, colour.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyState & ResourceStrings.GetString(82438990) & supplyNote & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, model, manufacturer, deviceId, supplyType, supplyColor, supplyDescription, pageCount, supplyState, supplyLevel)

                ' The drum entry repeats the toner steps using indices 11 to 13.
                supplyType = _dh.Drum_Photoconductor

                supplyDescription = (CallByName(packet.Pdu.VbList(11), ResourceStrings.GetString(82414521), CallType.Get).ToString)

                supplyLevel = (CInt(CallByName(packet.Pdu.VbList(12), ResourceStrings.GetString(82414521), CallType.Get).ToString)) / (CInt(CallByName(packet.Pdu.VbList(13), ResourceStrings.GetString(82414521), CallType.Get).ToString)) * 100

                supplyColor = _dh.Color_Black
                supplyNote = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyState & ResourceStrings.GetString(82438990) & supplyNote & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, model, manufacturer, deviceId, supplyType, supplyColor, supplyDescription, pageCount, supplyState, supplyLevel)

            Catch ex As Exception
                ' Any failure in the supply block writes a five-entry block framed by the
                ' separator entry, then calls `GravaLogError`. A toner failure therefore also
                ' loses the drum entry, but polling continues with the alerts.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82338194))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & printerAddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
                Exit Try
            End Try

            ' Both alert calls run whatever happened in the supply block, each issuing its own
            ' queries against the same address, community and version.
            Alertas = GetDeviceAlerts(printerAddress, community, versionText)
            ' Receives `deviceId` and the final `pageCount` from this poll along with the device
            ' name and serial.
            Eventos = _deviceEvents.GetDeviceAlerts(printerAddress, community, versionText, deviceId, _deviceName, _deviceSerial, pageCount)

            ' If WriteXMLData throws, SaveInventoryReport is skipped for this poll.
            Try
                WriteXMLData(printerAddress, community, versionText, manufacturer, model, deviceId, timeStamp)
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, manufacturer, model, deviceId, infoText3, infoText2, statusText, decodedText1, decodedText2, printerAddress, infoText1, presetText1, presetText2)
            Catch ex As Exception
                ' Same log layout as the supply failure, with a different message string after the
                ' timestamp.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & printerAddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
                Exit Try
            End Try


        Catch ex1 As SnmpException
            ' SNMP exceptions
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' Only SNMP library errors are handled here; any other exception thrown outside the
            ' two inner blocks propagates to the caller.
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82338124))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & printerAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex1.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try
    End Sub
End Class
