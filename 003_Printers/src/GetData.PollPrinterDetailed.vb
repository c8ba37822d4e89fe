' Polls a printer with one SNMP Get request and turns the returned values into supply-level
' records. PollPrinterDetailed requests twelve OIDs and reports toner, fuser and maintenance kit,
' while PollPrinterBasic requests six and reports toner only. Both methods read the response by
' position, so the order of the VbList.Add calls decides which index each value comes from. Each
' supply that parses becomes a delimited row in the shared _detailLines list and is passed to
' SaveSupplyLevel. Both methods read _deviceName and _deviceSerial from the class but do not set
' them.
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Response indexes: 0 is the printer name, 1 the serial and 2 the counter. Each supply then
    ''' uses three slots: a description, a divisor and a dividend. Toner uses 3 to 5, fuser 6 to 8
    ''' and maintenance kit 9 to 11.
    ''' </summary>
    Private Sub PollPrinterDetailed(ByVal printerAddress As String, ByVal communityName As String, ByVal versionText As String)

        ' Only SnmpException is caught here. Any other exception thrown outside the inner Try
        ' blocks, such as a failed CInt on the counter, goes up to the caller.
        Try
            ' The variable is untyped, so it is an Object. Its members are reached through
            ' CallByName by late binding.
            Dim packet
            Dim requestPdu As Pdu
            Dim serialNumber, supplyDescription, supplyPartNumber, supplyType As String
            Dim levelPercent As Integer
            Dim supplyColor, timeStamp, printerName As String
            Dim deviceCounter As Integer
            Dim supplySerial As String

            Dim communityString As New OctetString(communityName)

            Dim agentParams As New AgentParameters(communityString)
            ' The timestamp is taken once, so every row written by this poll carries the same
            ' time.
            timeStamp = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Case and surrounding spaces in versionText are ignored. If no case matches,
            ' agentParams keeps the version set by its constructor. The packet created here is
            ' replaced by the response at the Request call in any case.
            Select Case versionText.ToUpper.Trim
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

            Dim agentAddress As New IpAddress(printerAddress)

            ' The arguments are UDP port 161 (the standard SNMP agent port), a 2000 ms timeout and
            ' one retry.
            Dim target As New UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)
            '--- create a request packet ----
            requestPdu = New Pdu(PduType.Get)

            ' These twelve OIDs are added in a fixed order, and the response is read back by that
            ' same position. Inserting or reordering an entry shifts every index used below.
            requestPdu.VbList.Add(ResourceStrings.GetString(82433742))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439309))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439498))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439468))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439425))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439906))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439879))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439832))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439805))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439774))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439731))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439700))

            Try
                ' The response object replaces the packet chosen in the version switch. Close in
                ' the Finally releases the target even when Request throws.
                packet = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            ' Late-bound chain: a property of the response, then an indexed property at the given
            ' position, then a property of that item, finally as text. Indexes 0, 1 and 2 match
            ' the first three OIDs added.
            printerName = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            serialNumber = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' CInt of the text throws if the value is not numeric. This line is outside the inner
            ' Try blocks, so that exception is not caught here.
            deviceCounter = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' The host name is a fixed resource string and is not read from the printer.
            Dim hostName As String = ResourceStrings.GetString(82439669)

            ' Each supply is wrapped in its own Try, so a failure in one supply is logged and the
            ' remaining supplies are still processed.
            Try

                ' A resource substring is removed from the text before HexToString converts it
                ' into the description.
                supplyDescription = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
                supplyPartNumber = String.Empty
                supplySerial = String.Empty
                supplyType = _dh.Toner
                supplyColor = _dh.Color_Black
                ' The value at index 5 is divided by the value at index 4, times 100, then rounded
                ' by CInt. For example, 37 and 150 give 24.67, stored as 25. If index 4 is 0, the
                ' division gives Infinity or NaN. CInt then throws, the Catch logs it, and no row
                ' is added for this supply.
                levelPercent = CInt(CDbl(CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString)) / CDbl(CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString)) * 100)

                ' The row joins eleven fields with one separator in this order: device name,
                ' device serial, time, serial, counter, description, part number, supply serial,
                ' type, level and color. Any consumer of _detailLines depends on that order.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & CStr(deviceCounter) & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyPartNumber & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(levelPercent) & ResourceStrings.GetString(82438990) & supplyColor)

                ' SaveSupplyLevel gets a different field set than the row above: it adds
                ' printerName and hostName and leaves out supplySerial.
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, printerName, hostName, serialNumber, supplyType, supplyColor, supplyDescription, deviceCounter, supplyPartNumber, levelPercent)

            Catch ex As Exception

                ' The same resource string opens and closes the log entry. The second line names
                ' the failing supply, and it differs in each block.
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440119) & printerName)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & printerAddress)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & serialNumber)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))

            End Try

            ' The fuser block uses indexes 6 to 8. It resets part number and serial so that
            ' nothing carries over from the toner block.
            Try

                supplyDescription = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
                supplyPartNumber = String.Empty
                supplySerial = String.Empty
                supplyType = _dh.Fuser
                supplyColor = _dh.Color_Na
                ' Same formula as toner: the value at index 8 divided by the value at index 7,
                ' times 100.
                levelPercent = CInt(CDbl(CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)) / CDbl(CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString)) * 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & CStr(deviceCounter) & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyPartNumber & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(levelPercent) & ResourceStrings.GetString(82438990) & supplyColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, printerName, hostName, serialNumber, supplyType, supplyColor, supplyDescription, deviceCounter, supplyPartNumber, levelPercent)

            Catch ex As Exception

                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440032) & printerName)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & printerAddress)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & serialNumber)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))

            End Try

            ' The maintenance kit block uses indexes 9 to 11, the last three OIDs added above.
            Try
                supplyDescription = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
                supplyPartNumber = String.Empty
                supplySerial = String.Empty
                supplyType = _dh.Maintenance_Kit
                supplyColor = _dh.Color_Na
                ' The value at index 11 divided by the value at index 10, times 100, rounded by
                ' CInt.
                levelPercent = CInt(CDbl(CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString)) / CDbl(CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)) * 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & CStr(deviceCounter) & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyPartNumber & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(levelPercent) & ResourceStrings.GetString(82438990) & supplyColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, printerName, hostName, serialNumber, supplyType, supplyColor, supplyDescription, deviceCounter, supplyPartNumber, levelPercent)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440005) & printerName)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & printerAddress)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & serialNumber)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            End Try
        Catch ex As SnmpSharpNet.SnmpException

            ' This handler covers SNMP failures from the request. By this point no value has been
            ' read, so only the address and the message are logged.
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82439969))
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & printerAddress)
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))

        End Try

    End Sub
    ''' <summary>
    ''' A reduced form of PollPrinterDetailed. It sends the same first six OIDs and writes only the
    ''' toner record, using the same index layout (0 to 5) and the same row format.
    ''' </summary>
    Private Sub PollPrinterBasic(ByVal printerAddress As String, ByVal communityName As String, ByVal versionText As String)

        Try
            Dim packet
            Dim requestPdu As Pdu
            Dim agentParams As AgentParameters
            Dim serialNumber, printerName, timeStamp As String
            Dim deviceCounter As Integer
            Dim supplyDescription, supplyPartNumber, supplyType As String
            Dim levelPercent As Integer
            Dim supplyColor As String

            Dim communityString As New OctetString(communityName)

            ' The setup matches PollPrinterDetailed: same timestamp format, same version match and
            ' same target parameters. A change to one method needs the same change in the other.
            agentParams = New AgentParameters(communityString)
            timeStamp = Format(Date.Now, ResourceStrings.GetString(82413824))

            Select Case versionText.ToUpper.Trim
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

            Dim agentAddress As New IpAddress(printerAddress)

            Dim target As New UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)
            '--- create a request packet ----
            requestPdu = New Pdu(PduType.Get)
            ' These are the same first six OIDs, in the same order as the detailed poll, so
            ' indexes 0 to 5 have the same meaning in both methods.
            requestPdu.VbList.Add(ResourceStrings.GetString(82433742))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439309))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439498))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439468))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439425))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439906))

            Try
                ' As in the detailed poll, the response replaces the packet, and Close runs even
                ' when Request throws.
                packet = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            printerName = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            serialNumber = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' A non-numeric counter throws outside the inner Try and propagates to the caller.
            deviceCounter = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            Dim hostName As String = ResourceStrings.GetString(82439669)

            Try

                supplyDescription = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
                supplyPartNumber = String.Empty
                ' Here supplySerial is local to the Try block. It is always empty and fills the
                ' supply-serial slot of the row.
                Dim supplySerial As String = String.Empty
                supplyType = _dh.Toner
                supplyColor = _dh.Color_Black
                ' Toner level is the value at index 5 divided by the value at index 4, times 100.
                ' A zero divisor makes CInt throw, and the Catch logs it.
                levelPercent = CInt(CDbl(CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString)) / CDbl(CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString)) * 100)

                ' The row layout is identical to the detailed poll, so both methods produce rows
                ' with the same columns.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & CStr(deviceCounter) & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyPartNumber & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(levelPercent) & ResourceStrings.GetString(82438990) & supplyColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, printerName, hostName, serialNumber, supplyType, supplyColor, supplyDescription, deviceCounter, supplyPartNumber, levelPercent)

            Catch ex As Exception

                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440119) & printerName)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & printerAddress)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & serialNumber)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))

            End Try
        Catch ex As SnmpSharpNet.SnmpException

            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            ' The header line here uses a different resource string from the detailed poll's SNMP
            ' handler. This lets the log show which method failed.
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82436290))
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & printerAddress)
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))

        End Try

    End Sub

End Class
