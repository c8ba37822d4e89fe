' Reads one printer's identity, counters and supply levels over SNMP, then hands them to this
' class's report, save and XML routines. It first sends one batched Get for seven OIDs and reads
' the reply entries by position. It then calls QueryValueText and QueryValueInt for the remaining
' device values, one OID per call. Counters become seven summary lines in _reportLines, and each
' of ten supply blocks (four toners, four drums, belt, fuser) adds a line to _detailLines and
' calls SaveSupplyLevel inside its own Try. Both lists are cleared on entry, and the run ends with
' alert collection, WriteXMLData, SaveInventoryReport and _errorLog entries on failure.
Imports SnmpSharpNet

Partial Public Class GetData


    ''' <summary>
    ''' lê o data objeto usando snmp
    ''' </summary>
    Private Sub QueryPrinterSupplies(ByVal deviceaddress As String, ByVal com As String, ByVal snmp As String, ByVal test As Boolean)

        ' Only SnmpException is caught at this level. An exception of another type raised outside
        ' the inner Try blocks leaves the method to its caller, for example one raised while
        ' reading the batched reply or the counter values.
        Try

            ' Every trace in this method passes the same resource prefix joined with deviceaddress
            ' as its first argument, so each entry of one reading carries the device address.
            _logger.TraceLog(ResourceStrings.GetString(82339194) + deviceaddress, ResourceStrings.GetString(82339181))

            Dim errback As String

            Dim dt_data As String
            Dim dt_readdata As String

            Dim data As String = String.Empty
            Dim result As String = String.Empty
            Dim read_result As String
            Dim value_text As String

            Dim req_pdu As Pdu
            Dim packet As Object

            Dim oid_Drum_Black_Life As Integer
            Dim oid_Drum_Cyan_Life As Integer
            Dim oid_Drum_Black_Cur_Rev As Integer
            Dim oid_Drum_Black_Max_Rev As Integer

            Dim oid_Count_Black As String
            Dim oid_Count_Color_Total As String

            Dim versao As String
            Dim str_oper As String

            Dim xml_str_oper As String

            ' The community string com becomes the agent parameters for the batched request only.
            ' QueryValueText and QueryValueInt later receive com and snmp as plain strings.
            Dim mystring As OctetString = New OctetString(com)
            Dim param As AgentParameters = New AgentParameters(mystring)

            ' These two fixed resource strings are not read from the device. They are passed
            ' unchanged to SaveInventoryReport at the end.
            Dim XMLModelo As String = ResourceStrings.GetString(82443000)
            Dim XMLSerial As String = ResourceStrings.GetString(82437233)


            ' Two timestamps in different formats are taken once, so every line of this reading
            ' shares them. dt_readdata goes into the report lines, detail lines, WriteXMLData and
            ' SaveInventoryReport. result goes only to SaveSupplyLevel.
            dt_readdata = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            result = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Because both lists are emptied here, the lines from a previous device are gone as
            ' soon as this runs, even if this reading later fails. A caller must consume them
            ' before the next call.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Upper-casing and trimming make the version text match regardless of case and
            ' surrounding spaces. The packet created in each case is replaced by the reply of
            ' target.Request below, so the lasting effect here is param.Version.
            Select Case snmp.ToUpper().Trim()

                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet()

                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet()

                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet()

            End Select

            Dim ipadd As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(deviceaddress)
            ' These are SnmpSharpNet UdpTarget arguments: agent port 161, a 2000 ms timeout and 1
            ' retry. A silent device therefore makes Request fail after its retry instead of
            ' blocking this method.
            Dim target As UdpTarget = New UdpTarget(CType(ipadd, System.Net.IPAddress), 161, 2000, 1)

            req_pdu = New Pdu(PduType.Get)

            ' One Get PDU carries seven OIDs, and their order here fixes the reply index each
            ' later read uses: 0 data, 1 str_oper, 2 read_result, 3 dt_data, 4 errback, 5
            ' oid_Count_Black, 6 oid_Count_Color_Total. Inserting or reordering an OID shifts
            ' every one of those reads.
            req_pdu.VbList.Add(ResourceStrings.GetString(82386066))
            req_pdu.VbList.Add(ResourceStrings.GetString(82439233))
            req_pdu.VbList.Add(ResourceStrings.GetString(82442456))

            req_pdu.VbList.Add(ResourceStrings.GetString(82442432))
            req_pdu.VbList.Add(ResourceStrings.GetString(82339158))
            req_pdu.VbList.Add(ResourceStrings.GetString(82436163))
            req_pdu.VbList.Add(ResourceStrings.GetString(82436187))


            ' Close sits in Finally so the UDP target is released whether Request returns or
            ' throws. Every indexed read below works on the reply now held in packet.
            Try
                packet = target.Request(req_pdu, param)
            Finally
                target.Close()
            End Try

            _logger.TraceLog(ResourceStrings.GetString(82339194) + deviceaddress, ResourceStrings.GetString(82339106))

            ' packet is declared As Object, so the reply is read through late-bound CallByName.
            ' The chain gets a member, takes entry 0 of it, then reads that entry's value as text.
            ' The index passed in the middle call must match the OID's position in VbList.
            data = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            _logger.TraceLog(ResourceStrings.GetString(82339194) + deviceaddress, data)

            ' versao is a fixed resource string, not a device reply. It travels as the version
            ' field to SaveSupplyLevel, WriteXMLData and SaveInventoryReport.
            versao = ResourceStrings.GetString(82335435)

            _logger.TraceLog(ResourceStrings.GetString(82339194) + deviceaddress, versao)

            ' Reply entry 1, which is passed only to SaveInventoryReport.
            str_oper = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            _logger.TraceLog(ResourceStrings.GetString(82339194) + deviceaddress, str_oper)

            ' Reply entry 2, which is likewise used only by SaveInventoryReport.
            read_result = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            _logger.TraceLog(ResourceStrings.GetString(82339194) + deviceaddress, read_result)

            ' Starts empty, so when dt_data matches none of the cases below, SaveInventoryReport receives an
            ' empty string.
            xml_str_oper = String.Empty

            ' Reply entry 3 is never stored as read, only translated. The Select Case below
            ' compares its exact text with five resource strings and sets xml_str_oper to the
            ' paired output string.
            dt_data = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            'conver data
            Select Case dt_data
                Case ResourceStrings.GetString(82437027)
                    xml_str_oper = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    xml_str_oper = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    xml_str_oper = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    xml_str_oper = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    xml_str_oper = ResourceStrings.GetString(82436943)
            End Select


            _logger.TraceLog(ResourceStrings.GetString(82339194) + deviceaddress, xml_str_oper)

            ' errback (reply entry 4) appears in every report and detail line, in both save calls,
            ' in WriteXMLData and in the device-events alert call. Its text therefore shapes all
            ' output of this reading.
            errback = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            _logger.TraceLog(ResourceStrings.GetString(82339194) + deviceaddress, errback)

            ' Unlike the batched values, this one is fetched by a separate QueryValueText call
            ' after the batch target is closed. It goes only to SaveInventoryReport.
            value_text = QueryValueText(deviceaddress, com, snmp, ResourceStrings.GetString(82339095))

            _logger.TraceLog(ResourceStrings.GetString(82339194) + deviceaddress, value_text)

            ' The text of reply entry 5 has every occurrence of one resource substring removed
            ' before HexToString converts it, and entry 6 below goes through the same steps. Both
            ' results reach only SaveInventoryReport.
            oid_Count_Black = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            _logger.TraceLog(ResourceStrings.GetString(82339194) + deviceaddress, oid_Count_Black)

            oid_Count_Color_Total = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            _logger.TraceLog(ResourceStrings.GetString(82339194) + deviceaddress, oid_Count_Color_Total)

            _logger.TraceLog(ResourceStrings.GetString(82339194) + deviceaddress, ResourceStrings.GetString(82339559))

            ' Each QueryValueInt call reads a single OID. black_total sums these two values and is
            ' repeated in every report line, every detail line and every SaveSupplyLevel call.
            oid_Drum_Black_Life = QueryValueInt(deviceaddress, com, snmp, ResourceStrings.GetString(82338528))
            oid_Drum_Cyan_Life = QueryValueInt(deviceaddress, com, snmp, ResourceStrings.GetString(82338483))

            ' Each Rev value sums three separate reads, so reads of 10, 20 and 30 give 60.
            ' total_rev then adds the two sums; a max sum of 40 would give 60 + 40 = 100.
            oid_Drum_Black_Cur_Rev = QueryValueInt(deviceaddress, com, snmp, ResourceStrings.GetString(82339521)) + QueryValueInt(deviceaddress, com, snmp, ResourceStrings.GetString(82339475)) + QueryValueInt(deviceaddress, com, snmp, ResourceStrings.GetString(82339429))
            oid_Drum_Black_Max_Rev = QueryValueInt(deviceaddress, com, snmp, ResourceStrings.GetString(82339380)) + QueryValueInt(deviceaddress, com, snmp, ResourceStrings.GetString(82339334)) + QueryValueInt(deviceaddress, com, snmp, ResourceStrings.GetString(82339784))

            Dim total_rev As Integer = oid_Drum_Black_Cur_Rev + oid_Drum_Black_Max_Rev
            Dim black_total As Integer = oid_Drum_Cyan_Life + oid_Drum_Black_Life

            ' This read only feeds the seventh report line.
            Dim oid_Count_Duplex As Integer = QueryValueInt(deviceaddress, com, snmp, ResourceStrings.GetString(82339739))

            ' All seven summary lines share one prefix: device name, serial, dt_readdata and
            ' errback, joined by the same separator string. Each then appends its own label
            ' resource and one counter via CStr, in this order: black_total, black life, cyan
            ' life, current rev, max rev, total_rev, duplex count.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt_readdata + ResourceStrings.GetString(82438990) + errback + ResourceStrings.GetString(82436922) + CStr(black_total))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt_readdata + ResourceStrings.GetString(82438990) + errback + ResourceStrings.GetString(82443894) + CStr(oid_Drum_Black_Life))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt_readdata + ResourceStrings.GetString(82438990) + errback + ResourceStrings.GetString(82443870) + CStr(oid_Drum_Cyan_Life))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt_readdata + ResourceStrings.GetString(82438990) + errback + ResourceStrings.GetString(82380196) + CStr(oid_Drum_Black_Cur_Rev))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt_readdata + ResourceStrings.GetString(82438990) + errback + ResourceStrings.GetString(82380222) + CStr(oid_Drum_Black_Max_Rev))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt_readdata + ResourceStrings.GetString(82438990) + errback + ResourceStrings.GetString(82380239) + CStr(total_rev))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt_readdata + ResourceStrings.GetString(82438990) + errback + ResourceStrings.GetString(82437485) + CStr(oid_Count_Duplex))


            'toners
            Try
                ' Every supply block below follows the same pattern inside its own Try. It takes a
                ' category label from _dh, a text from QueryValueText, a percentage from two
                ' QueryValueInt reads and a colour label from _dh. The remain and empty fields
                ' stay empty strings in every block.
                Dim toner_bk_str As String = String.Empty
                Dim toner_bk_remain As String = String.Empty
                Dim toner_bk_empty As String = String.Empty
                Dim toner_bk_porc As String = String.Empty

                Dim toner_bk_porc_int As Integer = 0
                Dim toner_bk_color As String = String.Empty

                ' This is the category label written into the line, not a reading. _dh is only
                ' read in this method, never assigned.
                toner_bk_porc = _dh.Toner

                toner_bk_str = QueryValueText(deviceaddress, com, snmp, ResourceStrings.GetString(82442369))
                ' The first read is divided by the second and multiplied by 100. This happens in
                ' floating point because / on integers yields Double, and CInt then rounds half to
                ' even: 350 of 1000 gives 35, while 1 of 8 gives 12.5, stored as 12. A second read
                ' of zero yields Infinity or NaN, which CInt rejects with an exception that the
                ' Catch below logs, so that supply gets neither a detail line nor a save.
                toner_bk_porc_int = CInt(QueryValueInt(deviceaddress, com, snmp, ResourceStrings.GetString(82442309)) / QueryValueInt(deviceaddress, com, snmp, ResourceStrings.GetString(82442339)) * 100)
                toner_bk_color = _dh.Color_Black
                toner_bk_empty = String.Empty

                ' The detail line fields, joined by the same separator string, are: name, serial,
                ' dt_readdata, errback, black_total, supply text, remain, empty, category,
                ' percentage and colour.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt_readdata + ResourceStrings.GetString(82438990) + errback + ResourceStrings.GetString(82438990) + CStr(black_total) + ResourceStrings.GetString(82438990) + toner_bk_str + ResourceStrings.GetString(82438990) + toner_bk_remain + ResourceStrings.GetString(82438990) + toner_bk_empty + ResourceStrings.GetString(82438990) + toner_bk_porc + ResourceStrings.GetString(82438990) + CStr(toner_bk_porc_int) + ResourceStrings.GetString(82438990) + toner_bk_color)

                ' This runs after the detail line is added, so if SaveSupplyLevel throws, the line
                ' stays in _detailLines while the Catch logs the error. It receives result, the
                ' second timestamp format, rather than dt_readdata.
                SaveSupplyLevel(_deviceName, _deviceSerial, result, data, versao, errback, toner_bk_porc, toner_bk_color, toner_bk_str, black_total, toner_bk_remain, toner_bk_porc_int)

            Catch ex As Exception
                ' Each block logs its own message resource plus ex.Message, and execution then
                ' continues with the next supply.
                _logger.TraceLog(ResourceStrings.GetString(82339194) + deviceaddress, ResourceStrings.GetString(82340654) + ex.Message)
            End Try

            Try
                Dim toner_cy_str As String = String.Empty
                Dim toner_cy_remain As String = String.Empty
                Dim toner_cy_empty As String = String.Empty
                Dim toner_cy_porc As String = String.Empty
                Dim toner_cy_porc_int As Integer = 0
                Dim toner_cy_color As String = String.Empty


                toner_cy_porc = _dh.Toner

                ' These are the cyan OIDs; the same rounding and zero-divisor behaviour as the
                ' black toner applies.
                toner_cy_str = QueryValueText(deviceaddress, com, snmp, ResourceStrings.GetString(82442279))
                toner_cy_porc_int = CInt(QueryValueInt(deviceaddress, com, snmp, ResourceStrings.GetString(82442715)) / QueryValueInt(deviceaddress, com, snmp, ResourceStrings.GetString(82442745)) * 100)
                toner_cy_color = _dh.Color_Cyan

                toner_cy_empty = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt_readdata + ResourceStrings.GetString(82438990) + errback + ResourceStrings.GetString(82438990) + CStr(black_total) + ResourceStrings.GetString(82438990) + toner_cy_str + ResourceStrings.GetString(82438990) + toner_cy_remain + ResourceStrings.GetString(82438990) + toner_cy_empty + ResourceStrings.GetString(82438990) + toner_cy_porc + ResourceStrings.GetString(82438990) + CStr(toner_cy_porc_int) + ResourceStrings.GetString(82438990) + toner_cy_color)
                SaveSupplyLevel(_deviceName, _deviceSerial, result, data, versao, errback, toner_cy_porc, toner_cy_color, toner_cy_str, black_total, toner_cy_remain, toner_cy_porc_int)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82339194) + deviceaddress, ResourceStrings.GetString(82339699) + ex.Message)
            End Try

            Try
                Dim toner_my_str As String = String.Empty
                Dim toner_my_remain As String = String.Empty
                Dim toner_my_empty As String = String.Empty
                Dim toner_my_porc As String = String.Empty
                Dim toner_my_porc_int As Integer = 0
                Dim toner_my_color As String = String.Empty

                toner_my_porc = _dh.Toner

                ' A failure in this magenta block is logged with its own message and does not
                ' affect the yellow block after it.
                toner_my_str = QueryValueText(deviceaddress, com, snmp, ResourceStrings.GetString(82437954))
                toner_my_porc_int = CInt(QueryValueInt(deviceaddress, com, snmp, ResourceStrings.GetString(82437894)) / QueryValueInt(deviceaddress, com, snmp, ResourceStrings.GetString(82437924)) * 100)
                toner_my_color = _dh.Color_Magenta

                toner_my_empty = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt_readdata + ResourceStrings.GetString(82438990) + errback + ResourceStrings.GetString(82438990) + CStr(black_total) + ResourceStrings.GetString(82438990) + toner_my_str + ResourceStrings.GetString(82438990) + toner_my_remain + ResourceStrings.GetString(82438990) + toner_my_empty + ResourceStrings.GetString(82438990) + toner_my_porc + ResourceStrings.GetString(82438990) + CStr(toner_my_porc_int) + ResourceStrings.GetString(82438990) + toner_my_color)
                SaveSupplyLevel(_deviceName, _deviceSerial, result, data, versao, errback, toner_my_porc, toner_my_color, toner_my_str, black_total, toner_my_remain, toner_my_porc_int)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82339194) + deviceaddress, ResourceStrings.GetString(82339667) + ex.Message)
            End Try

            Try
                Dim toner_yw_str As String = String.Empty
                Dim toner_yw_remain As String = String.Empty
                Dim toner_yw_empty As String = String.Empty
                Dim toner_yw_porc As String = String.Empty
                Dim toner_yw_porc_int As Integer = 0
                Dim toner_yw_color As String = String.Empty

                toner_yw_porc = _dh.Toner

                ' The yellow toner block is the last of the four toner blocks; the drum blocks
                ' that follow use the same percentage formula.
                toner_yw_str = QueryValueText(deviceaddress, com, snmp, ResourceStrings.GetString(82442932))
                toner_yw_porc_int = CInt(QueryValueInt(deviceaddress, com, snmp, ResourceStrings.GetString(82442856)) / QueryValueInt(deviceaddress, com, snmp, ResourceStrings.GetString(82442902)) * 100)
                toner_yw_color = _dh.Color_Yellow

                toner_yw_empty = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt_readdata + ResourceStrings.GetString(82438990) + errback + ResourceStrings.GetString(82438990) + CStr(black_total) + ResourceStrings.GetString(82438990) + toner_yw_str + ResourceStrings.GetString(82438990) + toner_yw_remain + ResourceStrings.GetString(82438990) + toner_yw_empty + ResourceStrings.GetString(82438990) + toner_yw_porc + ResourceStrings.GetString(82438990) + CStr(toner_yw_porc_int) + ResourceStrings.GetString(82438990) + toner_yw_color)
                SaveSupplyLevel(_deviceName, _deviceSerial, result, data, versao, errback, toner_yw_porc, toner_yw_color, toner_yw_str, black_total, toner_yw_remain, toner_yw_porc_int)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82339194) + deviceaddress, ResourceStrings.GetString(82339636) + ex.Message)
            End Try

            'drums
            Try

                Dim drum_bk_str As String = String.Empty
                Dim drum_bk_remain As String = String.Empty
                Dim drum_bk_empty As String = String.Empty
                Dim drum_bk_porc As String = String.Empty
                Dim drum_bk_porc_int As Integer = 0
                Dim drum_bk_color As String = String.Empty

                ' The drum blocks use _dh.Drum_Photoconductor as their category and the same
                ' first-over-second percentage as the toners, so a larger first read gives a
                ' larger percentage.
                drum_bk_porc = _dh.Drum_Photoconductor

                drum_bk_str = QueryValueText(deviceaddress, com, snmp, ResourceStrings.GetString(82442826))
                drum_bk_porc_int = CInt(QueryValueInt(deviceaddress, com, snmp, ResourceStrings.GetString(82443236)) / QueryValueInt(deviceaddress, com, snmp, ResourceStrings.GetString(82442754)) * 100)
                drum_bk_color = _dh.Color_Black

                drum_bk_empty = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt_readdata + ResourceStrings.GetString(82438990) + errback + ResourceStrings.GetString(82438990) + CStr(black_total) + ResourceStrings.GetString(82438990) + drum_bk_str + ResourceStrings.GetString(82438990) + drum_bk_remain + ResourceStrings.GetString(82438990) + drum_bk_empty + ResourceStrings.GetString(82438990) + drum_bk_porc + ResourceStrings.GetString(82438990) + CStr(drum_bk_porc_int) + ResourceStrings.GetString(82438990) + drum_bk_color)
                SaveSupplyLevel(_deviceName, _deviceSerial, result, data, versao, errback, drum_bk_porc, drum_bk_color, drum_bk_str, black_total, drum_bk_remain, drum_bk_porc_int)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82339194) + deviceaddress, ResourceStrings.GetString(82339606) + ex.Message)
            End Try

            Try
                Dim drum_cy_str As String = String.Empty
                Dim drum_cy_remain As String = String.Empty
                Dim drum_cy_empty As String = String.Empty
                Dim drum_cy_porc As String = String.Empty
                Dim drum_cy_porc_int As Integer = 0
                Dim drum_cy_color As String = String.Empty

                drum_cy_porc = _dh.Drum_Photoconductor

                ' These are the cyan drum OIDs; the colour label comes from _dh.Color_Cyan, as in
                ' the cyan toner block.
                drum_cy_str = QueryValueText(deviceaddress, com, snmp, ResourceStrings.GetString(82443206))
                drum_cy_porc_int = CInt(QueryValueInt(deviceaddress, com, snmp, ResourceStrings.GetString(82443088)) / QueryValueInt(deviceaddress, com, snmp, ResourceStrings.GetString(82443134)) * 100)
                drum_cy_color = _dh.Color_Cyan

                drum_cy_empty = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt_readdata + ResourceStrings.GetString(82438990) + errback + ResourceStrings.GetString(82438990) + CStr(black_total) + ResourceStrings.GetString(82438990) + drum_cy_str + ResourceStrings.GetString(82438990) + drum_cy_remain + ResourceStrings.GetString(82438990) + drum_cy_empty + ResourceStrings.GetString(82438990) + drum_cy_porc + ResourceStrings.GetString(82438990) + CStr(drum_cy_porc_int) + ResourceStrings.GetString(82438990) + drum_cy_color)
                SaveSupplyLevel(_deviceName, _deviceSerial, result, data, versao, errback, drum_cy_porc, drum_cy_color, drum_cy_str, black_total, drum_cy_remain, drum_cy_porc_int)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82339194) + deviceaddress, ResourceStrings.GetString(82344182) + ex.Message)
            End Try

            Try
                Dim drum_my_str As String = String.Empty
                Dim drum_my_remain As String = String.Empty
                Dim drum_my_empty As String = String.Empty
                Dim drum_my_porc As String = String.Empty
                Dim drum_my_porc_int As Integer = 0
                Dim drum_my_color As String = String.Empty

                drum_my_porc = _dh.Drum_Photoconductor

                ' These are the magenta drum OIDs; the block's Catch uses a message resource
                ' separate from the magenta toner's.
                drum_my_str = QueryValueText(deviceaddress, com, snmp, ResourceStrings.GetString(82443058))
                drum_my_porc_int = CInt(QueryValueInt(deviceaddress, com, snmp, ResourceStrings.GetString(82443468)) / QueryValueInt(deviceaddress, com, snmp, ResourceStrings.GetString(82443498)) * 100)
                drum_my_color = _dh.Color_Magenta

                drum_my_empty = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt_readdata + ResourceStrings.GetString(82438990) + errback + ResourceStrings.GetString(82438990) + CStr(black_total) + ResourceStrings.GetString(82438990) + drum_my_str + ResourceStrings.GetString(82438990) + drum_my_remain + ResourceStrings.GetString(82438990) + drum_my_empty + ResourceStrings.GetString(82438990) + drum_my_porc + ResourceStrings.GetString(82438990) + CStr(drum_my_porc_int) + ResourceStrings.GetString(82438990) + drum_my_color)
                SaveSupplyLevel(_deviceName, _deviceSerial, result, data, versao, errback, drum_my_porc, drum_my_color, drum_my_str, black_total, drum_my_remain, drum_my_porc_int)


            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82339194) + deviceaddress, ResourceStrings.GetString(82344151) + ex.Message)
            End Try

            Try

                Dim drum_yw_str As String = String.Empty
                Dim drum_yw_remain As String = String.Empty
                Dim drum_yw_empty As String = String.Empty
                Dim drum_yw_porc As String = String.Empty
                Dim drum_yw_porc_int As Integer = 0
                Dim drum_yw_color As String = String.Empty

                drum_yw_porc = _dh.Drum_Photoconductor

                ' These are the yellow drum OIDs, and this is the last drum block before belt and
                ' fuser.
                drum_yw_str = QueryValueText(deviceaddress, com, snmp, ResourceStrings.GetString(82443438))
                drum_yw_porc_int = CInt(QueryValueInt(deviceaddress, com, snmp, ResourceStrings.GetString(82443320)) / QueryValueInt(deviceaddress, com, snmp, ResourceStrings.GetString(82443366)) * 100)
                drum_yw_color = _dh.Color_Yellow

                drum_yw_empty = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt_readdata + ResourceStrings.GetString(82438990) + errback + ResourceStrings.GetString(82438990) + CStr(black_total) + ResourceStrings.GetString(82438990) + drum_yw_str + ResourceStrings.GetString(82438990) + drum_yw_remain + ResourceStrings.GetString(82438990) + drum_yw_empty + ResourceStrings.GetString(82438990) + drum_yw_porc + ResourceStrings.GetString(82438990) + CStr(drum_yw_porc_int) + ResourceStrings.GetString(82438990) + drum_yw_color)
                SaveSupplyLevel(_deviceName, _deviceSerial, result, data, versao, errback, drum_yw_porc, drum_yw_color, drum_yw_str, black_total, drum_yw_remain, drum_yw_porc_int)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82339194) + deviceaddress, ResourceStrings.GetString(82344105) + ex.Message)
            End Try

            'belt

            Try
                Dim belt_str As String = String.Empty
                Dim belt_remain As String = String.Empty
                Dim belt_empty As String = String.Empty
                Dim belt_porc As String = String.Empty
                Dim belt_porc_int As Integer = 0
                Dim belt_color As String = String.Empty

                ' Belt and fuser both take _dh.Color_Na as their colour label instead of a toner
                ' colour.
                belt_porc = _dh.Belt

                belt_str = QueryValueText(deviceaddress, com, snmp, ResourceStrings.GetString(82443290))
                ' Unlike toners and drums, the rounded ratio is subtracted from 100, so reads of
                ' 250 and 1000 give 100 - 25 = 75. A first read larger than the second gives a
                ' negative result, e.g. 1200 of 1000 gives -20, which is stored unchanged.
                belt_porc_int = 100 - CInt(QueryValueInt(deviceaddress, com, snmp, ResourceStrings.GetString(82443700)) / QueryValueInt(deviceaddress, com, snmp, ResourceStrings.GetString(82443730)) * 100)
                belt_color = _dh.Color_Na

                belt_empty = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt_readdata + ResourceStrings.GetString(82438990) + errback + ResourceStrings.GetString(82438990) + CStr(black_total) + ResourceStrings.GetString(82438990) + belt_str + ResourceStrings.GetString(82438990) + belt_remain + ResourceStrings.GetString(82438990) + belt_empty + ResourceStrings.GetString(82438990) + belt_porc + ResourceStrings.GetString(82438990) + CStr(belt_porc_int) + ResourceStrings.GetString(82438990) + belt_color)
                SaveSupplyLevel(_deviceName, _deviceSerial, result, data, versao, errback, belt_porc, belt_color, belt_str, black_total, belt_remain, belt_porc_int)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82339194) + deviceaddress, ResourceStrings.GetString(82344072) + ex.Message)
            End Try


            'Fuser
            Try
                Dim fuser_str As String = String.Empty
                Dim fuser_remain As String = String.Empty
                Dim fuser_empty As String = String.Empty
                Dim fuser_porc As String = String.Empty
                Dim fuser_porc_int As Integer = 0
                Dim fuser_color As String = String.Empty

                fuser_porc = _dh.Fuser

                fuser_str = QueryValueText(deviceaddress, com, snmp, ResourceStrings.GetString(82443670))
                ' This uses the same inverted formula as the belt: 100 minus the rounded ratio of
                ' the two reads.
                fuser_porc_int = 100 - CInt(QueryValueInt(deviceaddress, com, snmp, ResourceStrings.GetString(82443557)) / QueryValueInt(deviceaddress, com, snmp, ResourceStrings.GetString(82443584)) * 100)
                fuser_color = _dh.Color_Na

                fuser_empty = String.Empty

                ' This is the last detail line of the reading. _detailLines now holds up to ten
                ' lines, one per supply block that completed its percentage without an exception.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt_readdata + ResourceStrings.GetString(82438990) + errback + ResourceStrings.GetString(82438990) + CStr(black_total) + ResourceStrings.GetString(82438990) + fuser_str + ResourceStrings.GetString(82438990) + fuser_remain + ResourceStrings.GetString(82438990) + fuser_empty + ResourceStrings.GetString(82438990) + fuser_porc + ResourceStrings.GetString(82438990) + CStr(fuser_porc_int) + ResourceStrings.GetString(82438990) + fuser_color)
                SaveSupplyLevel(_deviceName, _deviceSerial, result, data, versao, errback, fuser_porc, fuser_color, fuser_str, black_total, fuser_remain, fuser_porc_int)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82339194) + deviceaddress, ResourceStrings.GetString(82341093) + ex.Message)
            End Try

            ' Both alert calls run outside any inner Try, so an exception here skips WriteXMLData
            ' and SaveInventoryReport. The results land in Alertas and Eventos, which this method
            ' does not declare, so they outlive the call. The second call also gets errback, the
            ' device name and serial, and black_total from this reading.
            Alertas = GetDeviceAlerts(deviceaddress, com, snmp)
            Eventos = _deviceEvents.GetDeviceAlerts(deviceaddress, com, snmp, errback, _deviceName, _deviceSerial, black_total)

            Try

                ' WriteXMLData runs before SaveInventoryReport, so an exception in it also skips SaveInventoryReport.
                WriteXMLData(deviceaddress, com, snmp, versao, data, errback, dt_readdata)

                ' This call receives dt_readdata, versao, data, errback, value_text, read_result,
                ' xml_str_oper, the two hex-converted counters, deviceaddress, str_oper, and the
                ' two fixed XML resource strings.
                SaveInventoryReport(_deviceName, _deviceSerial, dt_readdata, versao, data, errback, value_text, read_result, xml_str_oper, oid_Count_Black, oid_Count_Color_Total, deviceaddress, str_oper, XMLModelo, XMLSerial)

            Catch ex As Exception
                ' Five entries are written here: a separator line, then three lines each prefixed
                ' with a fresh timestamp (a fixed message, the device address, ex.Message), then
                ' the separator again. The timestamp marks the failure time, not dt_readdata, and
                ' GravaLogError is called only after all five are added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + deviceaddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try


        Catch ex As SnmpSharpNet.SnmpException

            ' This block has the same five-entry shape as the one above, with its own fixed
            ' message. Inner Catch blocks take any Exception, so this handler only sees an
            ' SnmpException from the unguarded steps, such as target.Request or the counter reads.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82341804))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + deviceaddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            Call GravaLogError()

        End Try
    End Sub

End Class
