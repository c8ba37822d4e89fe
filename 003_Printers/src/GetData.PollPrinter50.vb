' Polls one printer over SNMP with a single Get request for 25 OIDs and turns the reply into
' counter lines, supply rows and an inventory record. PollPrinter50 clears the shared _reportLines
' and _detailLines, sets the SNMP version from do_Version, and sends the request through a
' UdpTarget. It then reads each reply value by its position through late-bound CallByName chains.
' Those values feed nine _reportLines entries, five _detailLines rows with one SaveSupplyLevel
' call each, the alert and event lookups, and finally WriteXMLData and SaveInventoryReport, in
' that order. A few values come from extra requests through QueryValueInt and QueryValueText
' instead of the main reply, and failures go to _errorLog followed by a GravaLogError call.
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Variaveis Membro"

#End Region

#Region "Private"

    ''' <summary>
    ''' Reads _deviceName and _deviceSerial but never sets them, so the caller must load this
    ''' device's values into them first, or every line and saved record carries another device's
    ''' identity. do_Version is compared after ToUpper and Trim, so case and surrounding spaces do
    ''' not matter. as_Ip is used both for the main request and for each separate query further
    ''' down.
    ''' </summary>
    Private Sub PollPrinter50(ByVal as_Ip As String, ByVal by_Community As String, ByVal do_Version As String, ByVal if_Print As Boolean)
        ' The outer handler catches only SnmpException. Any other exception raised outside the two
        ' inner Try blocks goes to the caller without being logged, for example a failed integer
        ' conversion of a reply value.
        Try

            'Declaracao de Variaveis -----------------------------------------------------

            Dim io_SnmpVersion As Object
            ' Despite its name, this holds the outgoing Get request PDU, not a reply. The reply
            ' arrives as the object returned by Request and is stored in io_SnmpVersion.
            Dim is_PDUReceived As Pdu
            Dim tr_Device_Status As String
            Dim iv_AgentParameters As AgentParameters
            Dim ik_TotalPagesMono As Integer
            Dim ik_TotalPagesColor1 As Integer


            ' is_OSDesc comes from reply position 0, while is_OSName is a fixed resource string
            ' and does not come from the device.
            Dim is_OSDesc As String
            Dim is_OSName As String
            Dim il_Sys As String
            ' Printer-side date text from reply position 4. It is repeated in every report line,
            ' detail row and saved record.
            Dim ip_CounterPrinterDate As String

            '-----------------------------------------------------------------------------

            Dim ir_ValueID As New OctetString(by_Community)

            ' The community string is wrapped in an OctetString because AgentParameters takes it
            ' in that form.
            iv_AgentParameters = New AgentParameters(ir_ValueID)

            ' These two resource strings are not used for the request. They are passed unchanged
            ' to SaveInventoryReport at the end.
            Dim is_TopNumberOf_PageFiltered As String = ResourceStrings.GetString(82443000)
            Dim is_PrinterName As String = ResourceStrings.GetString(82437233)

            ' Date.Now is formatted twice with two different patterns. q_CounterDate goes into the
            ' text lines, XML and inventory, while q_CounterDate_string is passed only to
            ' SaveSupplyLevel.
            Dim q_CounterDate As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim q_CounterDate_string As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Both lists are class fields shared across polls. Clearing them first keeps lines
            ' from an earlier device out of this device's output.
            _reportLines.Clear()
            _detailLines.Clear()

            ' If no case matches, iv_AgentParameters keeps the version its constructor set and
            ' io_SnmpVersion stays Nothing until it is replaced by the reply from Request.
            Select Case do_Version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    iv_AgentParameters.Version = SnmpVersion.Ver1
                    io_SnmpVersion = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    iv_AgentParameters.Version = SnmpVersion.Ver2
                    io_SnmpVersion = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    iv_AgentParameters.Version = SnmpVersion.Ver3
                    io_SnmpVersion = New SnmpV3Packet
            End Select

            Dim ir_IPAddress As IpAddress = New IpAddress(as_Ip)
            ' Sends to UDP port 161 with a 2000 ms timeout and one retry, so an unreachable device
            ' costs a few seconds before Request throws.
            Dim iq_UDPTarget As UdpTarget = New UdpTarget(ir_IPAddress, 161, 2000, 1)
            is_PDUReceived = New Pdu(PduType.Get)

            ' The order of these 25 adds fixes the reply positions 0 to 24 that are read below by
            ' index. Inserting or removing an entry shifts every later index, so each CallByName
            ' index must be updated to match.
            is_PDUReceived.VbList.Add(ResourceStrings.GetString(82412720))
            is_PDUReceived.VbList.Add(ResourceStrings.GetString(82347510))
            is_PDUReceived.VbList.Add(ResourceStrings.GetString(82439209))
            is_PDUReceived.VbList.Add(ResourceStrings.GetString(82436139))
            is_PDUReceived.VbList.Add(ResourceStrings.GetString(82346057))
            is_PDUReceived.VbList.Add(ResourceStrings.GetString(82346028))
            is_PDUReceived.VbList.Add(ResourceStrings.GetString(82397990))
            is_PDUReceived.VbList.Add(ResourceStrings.GetString(82398015))
            is_PDUReceived.VbList.Add(ResourceStrings.GetString(82346648))
            is_PDUReceived.VbList.Add(ResourceStrings.GetString(82352634))
            is_PDUReceived.VbList.Add(ResourceStrings.GetString(82352596))
            is_PDUReceived.VbList.Add(ResourceStrings.GetString(82352558))
            is_PDUReceived.VbList.Add(ResourceStrings.GetString(82346689))
            is_PDUReceived.VbList.Add(ResourceStrings.GetString(82352660))
            is_PDUReceived.VbList.Add(ResourceStrings.GetString(82352505))
            is_PDUReceived.VbList.Add(ResourceStrings.GetString(82351658))
            is_PDUReceived.VbList.Add(ResourceStrings.GetString(82346378))
            is_PDUReceived.VbList.Add(ResourceStrings.GetString(82351621))
            is_PDUReceived.VbList.Add(ResourceStrings.GetString(82353042))
            is_PDUReceived.VbList.Add(ResourceStrings.GetString(82352092))
            is_PDUReceived.VbList.Add(ResourceStrings.GetString(82353005))
            is_PDUReceived.VbList.Add(ResourceStrings.GetString(82352055))
            is_PDUReceived.VbList.Add(ResourceStrings.GetString(82352964))
            is_PDUReceived.VbList.Add(ResourceStrings.GetString(82353134))
            is_PDUReceived.VbList.Add(ResourceStrings.GetString(82353080))


            Try
                ' The reply packet returned by Request replaces the packet object created in the
                ' Select Case. The Finally closes the target even when Request throws, and an
                ' SnmpException from a timeout then goes to the outer handler.
                io_SnmpVersion = iq_UDPTarget.Request(is_PDUReceived, iv_AgentParameters)
            Finally
                iq_UDPTarget.Close()
            End Try

            ' Each value is read through three nested late-bound property gets whose names come
            ' from ResourceStrings. The integer passed to the middle call picks the reply
            ' position, here 0, and the final result is turned into text with ToString.
            is_OSDesc = CallByName(CallByName(CallByName(io_SnmpVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            is_OSName = ResourceStrings.GetString(82433409)
            il_Sys = CallByName(CallByName(CallByName(io_SnmpVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim l_OID_SysName As String = CallByName(CallByName(CallByName(io_SnmpVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' Starting from String.Empty means a status code that matches none of the five cases
            ' leaves the status empty in the inventory record.
            tr_Device_Status = String.Empty

            ' Maps the raw status text at reply position 3 to one of five display strings. The
            ' comparison is an exact string match.
            Select Case CallByName(CallByName(CallByName(io_SnmpVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
                Case ResourceStrings.GetString(82437027)
                    tr_Device_Status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    tr_Device_Status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    tr_Device_Status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    tr_Device_Status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    tr_Device_Status = ResourceStrings.GetString(82436943)
            End Select

            ip_CounterPrinterDate = CallByName(CallByName(CallByName(io_SnmpVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim l_OID_SysLocation As String = CallByName(CallByName(CallByName(io_SnmpVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Positions 6 and 7 have every occurrence of one resource substring removed before the
            ' remaining text goes to HexToString.
            Dim is_OID_SysObjectId As String = HexToString(CallByName(CallByName(CallByName(io_SnmpVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim is_OID_SysContact As String = HexToString(CallByName(CallByName(CallByName(io_SnmpVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' The reply text is converted to Integer implicitly, so a non-numeric or out-of-range
            ' value throws an InvalidCastException or OverflowException. That exception is not an
            ' SnmpException, so it escapes the method.
            ik_TotalPagesMono = CallByName(CallByName(CallByName(io_SnmpVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim ik_TotalPagesColor As Integer = CallByName(CallByName(CallByName(io_SnmpVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ik_TotalPagesColor1 = CallByName(CallByName(CallByName(io_SnmpVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim ik_TotalPagesColor2 As Integer = CallByName(CallByName(CallByName(io_SnmpVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim ik_TotalPagesColor3 As Integer = CallByName(CallByName(CallByName(io_SnmpVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Adds reply positions 23 and 24 after converting each with CInt. For example, 1200
            ' and 300 give 1500 in the last report line.
            Dim ik_TotalPages_used As Integer = CInt(CallByName(CallByName(CallByName(io_SnmpVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 23), ResourceStrings.GetString(82414521), CallType.Get).ToString) + CInt(CallByName(CallByName(CallByName(io_SnmpVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 24), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' Positions are read out of their declaration order here: 14 feeds the color value and
            ' 13, on the next line, feeds the mono value.
            Dim ik_TotalLinearColor1 As Integer = CallByName(CallByName(CallByName(io_SnmpVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim ik_TotalLinearMono As Integer = CallByName(CallByName(CallByName(io_SnmpVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Makes a separate SNMP request through QueryValueInt with the same address, community
            ' and version, rather than reading from the 25-entry reply.
            Dim q_FilteredJobs As Integer = QueryValueInt(as_Ip, by_Community, do_Version, ResourceStrings.GetString(82353327))


            ' Every report line shares one layout: device name, serial, local timestamp and
            ' printer date joined by the same separator resource string. A line-specific resource
            ' string and one counter value follow, so the first four fields are identical across
            ' all nine lines.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + q_CounterDate + ResourceStrings.GetString(82438990) + ip_CounterPrinterDate + ResourceStrings.GetString(82436922) + CStr(ik_TotalPagesMono))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + q_CounterDate + ResourceStrings.GetString(82438990) + ip_CounterPrinterDate + ResourceStrings.GetString(82443894) + CStr(ik_TotalPagesColor))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + q_CounterDate + ResourceStrings.GetString(82438990) + ip_CounterPrinterDate + ResourceStrings.GetString(82443870) + CStr(ik_TotalPagesColor1))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + q_CounterDate + ResourceStrings.GetString(82438990) + ip_CounterPrinterDate + ResourceStrings.GetString(82437526) + CStr(ik_TotalPagesColor2))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + q_CounterDate + ResourceStrings.GetString(82438990) + ip_CounterPrinterDate + ResourceStrings.GetString(82437538) + CStr(ik_TotalPagesColor3))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + q_CounterDate + ResourceStrings.GetString(82438990) + ip_CounterPrinterDate + ResourceStrings.GetString(82380239) + CStr(ik_TotalLinearMono))
            ' Only this report line takes its value from the separate query at q_FilteredJobs
            ' instead of the main reply.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + q_CounterDate + ResourceStrings.GetString(82438990) + ip_CounterPrinterDate + ResourceStrings.GetString(82437499) + CStr(q_FilteredJobs))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + q_CounterDate + ResourceStrings.GetString(82438990) + ip_CounterPrinterDate + ResourceStrings.GetString(82390642) + CStr(ik_TotalLinearColor1))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + q_CounterDate + ResourceStrings.GetString(82438990) + ip_CounterPrinterDate + ResourceStrings.GetString(82437485) + CStr(ik_TotalPages_used))

            '--------------------------------------------------------

            Try

                ' Toner readings come from the reply in pairs: serial then level at positions
                ' 15/16 for black, 17/18 for cyan, 19/20 for magenta and 21/22 for yellow. An
                ' exception in one supply stops the ones after it. Rows already added and saved
                ' remain.
                Dim is_TonerSerial As String = CallByName(CallByName(CallByName(io_SnmpVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString
                Dim tm_TonerManufacturer As String = String.Empty
                Dim tm_TonerModelo As String = String.Empty
                Dim is_TonerType As String = _dh.Toner
                Dim il_TonerPercentage As Integer = CallByName(CallByName(CallByName(io_SnmpVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString
                Dim is_TonerColor As String = _dh.Color_Black


                ' Detail rows use the separator between all twelve fields. Manufacturer and model
                ' are always empty here but still occupy their columns, so the field count stays
                ' constant for readers of the rows.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + q_CounterDate + ResourceStrings.GetString(82438990) + ip_CounterPrinterDate + ResourceStrings.GetString(82438990) + CStr(ik_TotalPagesMono) + ResourceStrings.GetString(82438990) + is_TonerSerial + ResourceStrings.GetString(82438990) + tm_TonerManufacturer + ResourceStrings.GetString(82438990) + tm_TonerModelo + ResourceStrings.GetString(82438990) + is_TonerType + ResourceStrings.GetString(82438990) + CStr(il_TonerPercentage) + ResourceStrings.GetString(82438990) + is_TonerColor)

                ' Each supply is written twice: once as a text row in _detailLines and once
                ' through SaveSupplyLevel, which receives q_CounterDate_string rather than
                ' q_CounterDate.
                SaveSupplyLevel(_deviceName, _deviceSerial, q_CounterDate_string, is_OSDesc, is_OSName, ip_CounterPrinterDate, _dh.Toner, _dh.Color_Black, is_TonerSerial, ik_TotalPagesMono, CStr(_dh.Spl_Serial_Doc), il_TonerPercentage)


                ' Black used the mono counter, but cyan, magenta, yellow and the waste row all
                ' carry ik_TotalPagesColor1 as their page count.
                is_TonerSerial = CallByName(CallByName(CallByName(io_SnmpVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString
                tm_TonerManufacturer = String.Empty
                tm_TonerModelo = String.Empty
                is_TonerType = _dh.Toner
                il_TonerPercentage = CallByName(CallByName(CallByName(io_SnmpVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString
                is_TonerColor = _dh.Color_Cyan

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + q_CounterDate + ResourceStrings.GetString(82438990) + ip_CounterPrinterDate + ResourceStrings.GetString(82438990) + CStr(ik_TotalPagesColor1) + ResourceStrings.GetString(82438990) + is_TonerSerial + ResourceStrings.GetString(82438990) + tm_TonerManufacturer + ResourceStrings.GetString(82438990) + tm_TonerModelo + ResourceStrings.GetString(82438990) + is_TonerType + ResourceStrings.GetString(82438990) + CStr(il_TonerPercentage) + ResourceStrings.GetString(82438990) + is_TonerColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, q_CounterDate_string, is_OSDesc, is_OSName, ip_CounterPrinterDate, _dh.Toner, _dh.Color_Cyan, is_TonerSerial, ik_TotalPagesColor1, CStr(_dh.Spl_Serial_Doc), il_TonerPercentage)

                is_TonerSerial = CallByName(CallByName(CallByName(io_SnmpVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19), ResourceStrings.GetString(82414521), CallType.Get).ToString
                tm_TonerManufacturer = String.Empty
                tm_TonerModelo = String.Empty
                is_TonerType = _dh.Toner
                il_TonerPercentage = CallByName(CallByName(CallByName(io_SnmpVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 20), ResourceStrings.GetString(82414521), CallType.Get).ToString
                is_TonerColor = _dh.Color_Magenta

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + q_CounterDate + ResourceStrings.GetString(82438990) + ip_CounterPrinterDate + ResourceStrings.GetString(82438990) + CStr(ik_TotalPagesColor1) + ResourceStrings.GetString(82438990) + is_TonerSerial + ResourceStrings.GetString(82438990) + tm_TonerManufacturer + ResourceStrings.GetString(82438990) + tm_TonerModelo + ResourceStrings.GetString(82438990) + is_TonerType + ResourceStrings.GetString(82438990) + CStr(il_TonerPercentage) + ResourceStrings.GetString(82438990) + is_TonerColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, q_CounterDate_string, is_OSDesc, is_OSName, ip_CounterPrinterDate, _dh.Toner, _dh.Color_Magenta, is_TonerSerial, ik_TotalPagesColor1, CStr(_dh.Spl_Serial_Doc), il_TonerPercentage)

                is_TonerSerial = CallByName(CallByName(CallByName(io_SnmpVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 21), ResourceStrings.GetString(82414521), CallType.Get).ToString
                tm_TonerManufacturer = String.Empty
                tm_TonerModelo = String.Empty
                is_TonerType = _dh.Toner
                il_TonerPercentage = CallByName(CallByName(CallByName(io_SnmpVersion, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 22), ResourceStrings.GetString(82414521), CallType.Get).ToString
                is_TonerColor = _dh.Color_Yellow


                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + q_CounterDate + ResourceStrings.GetString(82438990) + ip_CounterPrinterDate + ResourceStrings.GetString(82438990) + CStr(ik_TotalPagesColor1) + ResourceStrings.GetString(82438990) + is_TonerSerial + ResourceStrings.GetString(82438990) + tm_TonerManufacturer + ResourceStrings.GetString(82438990) + tm_TonerModelo + ResourceStrings.GetString(82438990) + is_TonerType + ResourceStrings.GetString(82438990) + CStr(il_TonerPercentage) + ResourceStrings.GetString(82438990) + is_TonerColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, q_CounterDate_string, is_OSDesc, is_OSName, ip_CounterPrinterDate, _dh.Toner, _dh.Color_Yellow, is_TonerSerial, ik_TotalPagesColor1, CStr(_dh.Spl_Serial_Doc), il_TonerPercentage)

                ' The waste toner serial and level come from two more separate requests through
                ' QueryValueText and QueryValueInt, not from the main reply.
                is_TonerSerial = QueryValueText(as_Ip, by_Community, do_Version, ResourceStrings.GetString(82442279))


                tm_TonerManufacturer = String.Empty
                tm_TonerModelo = String.Empty
                is_TonerType = _dh.Waste_Toner
                il_TonerPercentage = QueryValueInt(as_Ip, by_Community, do_Version, ResourceStrings.GetString(82442715))
                is_TonerColor = _dh.Color_Na

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + q_CounterDate + ResourceStrings.GetString(82438990) + ip_CounterPrinterDate + ResourceStrings.GetString(82438990) + CStr(ik_TotalPagesColor1) + ResourceStrings.GetString(82438990) + is_TonerSerial + ResourceStrings.GetString(82438990) + tm_TonerManufacturer + ResourceStrings.GetString(82438990) + tm_TonerModelo + ResourceStrings.GetString(82438990) + is_TonerType + ResourceStrings.GetString(82438990) + CStr(il_TonerPercentage) + ResourceStrings.GetString(82438990) + is_TonerColor)
                ' Passes is_TonerType and is_TonerColor, which at this point hold the same values
                ' the earlier calls passed directly.
                SaveSupplyLevel(_deviceName, _deviceSerial, q_CounterDate_string, is_OSDesc, is_OSName, ip_CounterPrinterDate, is_TonerType, is_TonerColor, is_TonerSerial, ik_TotalPagesColor1, CStr(_dh.Spl_Serial_Doc), il_TonerPercentage)


            Catch ex As Exception

                ' Each error block begins and ends with the same marker resource string, and each
                ' line in between carries a timestamp. The block ends with a GravaLogError call
                ' after the entries have been added to _errorLog.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82352806))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + as_Ip)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try


            ' GetDeviceAlerts runs its own query with the same address, community and version.
            ' Like the next call, it sits outside every inner Try.
            Alertas = GetDeviceAlerts(as_Ip, by_Community, do_Version)


            ' This runs outside the inner Try blocks, so an exception other than SnmpException
            ' here skips WriteXMLData and SaveInventoryReport and reaches the caller.
            Eventos = _deviceEvents.GetDeviceAlerts(as_Ip, by_Community, do_Version, ip_CounterPrinterDate, _deviceName, _deviceSerial, ik_TotalPagesMono)


            ' If WriteXMLData throws, SaveInventoryReport is skipped and only this block's error
            ' entries are recorded.
            Try

                WriteXMLData(as_Ip, by_Community, do_Version, is_OSName, is_OSDesc, ip_CounterPrinterDate, q_CounterDate)

                ' Brings together nearly every value read earlier: the location, name, contact and
                ' object-id texts from positions 5, 2, 7 and 6, the mapped status, the reply value
                ' from position 1 and the two fixed resource strings from the start.
                SaveInventoryReport(_deviceName, _deviceSerial, q_CounterDate, is_OSName, is_OSDesc, ip_CounterPrinterDate, l_OID_SysLocation, l_OID_SysName, tr_Device_Status, is_OID_SysObjectId, is_OID_SysContact, as_Ip, il_Sys, is_TopNumberOf_PageFiltered, is_PrinterName)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' Reached when Request or any separate query raises an SnmpException. Work done before
            ' that point stays in place, such as report lines already added or supply levels
            ' already saved.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82352734))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + as_Ip)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

#End Region

End Class
