' Collects one printer's identity, page counters, supply levels, alerts and inventory data, and
' passes them to the class's report, detail, XML and save routines. A single SNMP Get fetches 23
' values, and each value's position in the variable list fixes what its index means. Indices 0 to
' 7 feed identity and counters, and indices 8 to 22 form five triples, one per supply. Colour page
' totals come from separate web requests, and black-and-white is derived as total minus colour.
' Results build up in the class-level lists _reportLines and _detailLines, which are cleared at
' the start, and most stages catch and log their own failures so that later stages still run.
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Runs the whole collection for the device at IP. The method does not return a value; its
    ''' results are the added lines and the calls to the save and write routines further down. An
    ''' SnmpException that escapes the inner handlers ends the method in the outer handler. Any
    ''' other exception raised outside those handlers leaves the method.
    ''' </summary>
    Private Sub CollectPrinterData8(ByVal IP As String, ByVal community As String, ByVal version As String, ByVal vendorData As Boolean)

        Try

            ' SnmpSharpNet takes the community as an OctetString inside AgentParameters, and the
            ' same agent object carries the SNMP version chosen below.
            Dim parameter As New OctetString(community)

            Dim agent As New AgentParameters(parameter)

            ' Declared as Object because Target.Request replaces it below. Every later .Pdu.VbList
            ' access is therefore late-bound.
            Dim Pacote As Object = Nothing

            Dim Complement1 As String = ResourceStrings.GetString(82443000)
            Dim Complement2 As String = ResourceStrings.GetString(82439333)

            ' DateCollect goes into report lines and the inventory save, while DateHourCollect
            ' goes into detail lines and SaveSupplyLevel. They come from two separate DateTime.Now
            ' reads formatted two ways.
            Dim DateCollect As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim DateHourCollect As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Both lists are class fields, so clearing them here discards anything a previous call
            ' left. Every line added later in this method belongs to this device only.
            _reportLines.Clear()
            _detailLines.Clear()


            ' The version text is upper-cased and trimmed before it is compared with the three
            ' resource strings. If none matches, no case runs and agent.Version keeps whatever
            ' value it had when agent was constructed.
            Select Case version.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    agent.Version = SnmpVersion.Ver1
                    Pacote = New SnmpSharpNet.SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agent.Version = SnmpVersion.Ver2
                    Pacote = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agent.Version = SnmpVersion.Ver3
                    Pacote = New SnmpSharpNet.SnmpV3Packet
            End Select

            Dim Address As IpAddress = New IpAddress(IP)

            ' Uses UDP port 161, the standard SNMP agent port, a 2000 ms timeout and 1 retry, as
            ' SnmpSharpNet's UdpTarget arguments.
            Dim Target As New SnmpSharpNet.UdpTarget(CType(Address, System.Net.IPAddress), 161, 2000, 1)

            Dim Pdu As New SnmpSharpNet.Pdu(PduType.Get)

            ' The order of these 23 Add calls is the index order read back from VbList below.
            ' Inserting or removing an entry shifts every later index, and the parsing below would
            ' then read the wrong value.
            Pdu.VbList.Add(ResourceStrings.GetString(82401073))
            Pdu.VbList.Add(ResourceStrings.GetString(82392063))
            Pdu.VbList.Add(ResourceStrings.GetString(82391976))
            Pdu.VbList.Add(ResourceStrings.GetString(82439209))
            Pdu.VbList.Add(ResourceStrings.GetString(82436139))
            Pdu.VbList.Add(ResourceStrings.GetString(82439184))
            Pdu.VbList.Add(ResourceStrings.GetString(82436187))
            Pdu.VbList.Add(ResourceStrings.GetString(82436163))
            Pdu.VbList.Add(ResourceStrings.GetString(82442826))
            Pdu.VbList.Add(ResourceStrings.GetString(82442754))
            Pdu.VbList.Add(ResourceStrings.GetString(82443236))
            Pdu.VbList.Add(ResourceStrings.GetString(82443206))
            Pdu.VbList.Add(ResourceStrings.GetString(82443134))
            Pdu.VbList.Add(ResourceStrings.GetString(82443088))
            Pdu.VbList.Add(ResourceStrings.GetString(82443058))
            Pdu.VbList.Add(ResourceStrings.GetString(82443498))
            Pdu.VbList.Add(ResourceStrings.GetString(82443468))
            Pdu.VbList.Add(ResourceStrings.GetString(82443438))
            Pdu.VbList.Add(ResourceStrings.GetString(82443366))
            Pdu.VbList.Add(ResourceStrings.GetString(82443320))
            Pdu.VbList.Add(ResourceStrings.GetString(82443290))
            Pdu.VbList.Add(ResourceStrings.GetString(82443730))
            Pdu.VbList.Add(ResourceStrings.GetString(82443700))

            ' The Finally closes the UDP socket even when the request times out or fails. The
            ' exception still goes on to the outer handler.
            Try
                Pacote = Target.Request(Pdu, agent)
            Finally
                Target.Close()
            End Try


            Dim NameConsumer As String = ResourceStrings.GetString(82402837)

            ' Index 0 must hold two fields joined by ";", the device name first and the MAC
            ' second. A value without ";" makes the (1) access throw, and that exception is not an
            ' SnmpException.
            Dim Split_MAC_Extract As String() = Pacote.Pdu.VbList(0).Value.ToString.Split(";")
            Dim Nome_Equipamento As String = Split_MAC_Extract(0)
            Dim MacAddress As String = Split_MAC_Extract(1)

            Dim Vendor As String = Pacote.Pdu.VbList(3).Value.ToString()
            Dim Info_Equipamento As String = Pacote.Pdu.VbList(2).Value.ToString()
            Dim model As String = Pacote.Pdu.VbList(1).Value.ToString()
            ' The page total must parse as an Integer. It is reused below as the base for the
            ' black-and-white count, the supply counter and the event query.
            Dim Pagecountimpressa As Integer = CInt(Pacote.Pdu.VbList(5).Value.ToString())
            ' Three resource-string substrings are removed from the raw value before HexToString
            ' converts what is left. Index 7 for firmware goes through the same cleanup.
            Dim OutputCategory As String = HexToString(Pacote.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim FirmwareDeviceInstalled As String = HexToString(Pacote.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))


            Dim Count_Cyan As String = String.Empty

            ' Maps the value at index 4 through five fixed pairs of resource strings. If the value
            ' matches none of them, Count_Cyan stays an empty string when it is passed to
            ' SaveInventoryReport.
            Select Case Pacote.Pdu.VbList(4).Value.ToString()
                Case ResourceStrings.GetString(82437027)
                    Count_Cyan = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Count_Cyan = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Count_Cyan = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Count_Cyan = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Count_Cyan = ResourceStrings.GetString(82436943)
            End Select

            ' Each report line has the form name, serial, date and model joined by the 82438990
            ' separator, then a label string and a number. This first line carries the total page
            ' count.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateCollect & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & Pagecountimpressa)

            Dim Qtd_Imp_Color As Integer = 0

            Try

                ' Each web request takes a URL built as prefix plus IP plus suffix, and a second
                ' argument that selects the value. The response is split on carriage returns, and
                ' element 1 is the number used.
                Dim ColorPages1 As String() = Web_Request(ResourceStrings.GetString(82381403) & IP & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405279)).ToString().Split(ControlChars.Cr)
                Dim ColorPages2 As String() = Web_Request(ResourceStrings.GetString(82381403) & IP & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405230)).ToString().Split(ControlChars.Cr)

                ' The colour total is the sum of the two responses, and black-and-white is the
                ' total minus that sum. For example, a total of 1500 with responses of 400 and 200
                ' gives colour 600 and black-and-white 900.
                Qtd_Imp_Color = CInt(ColorPages1(1)) + CInt(ColorPages2(1))
                Dim Qtd_Imp_PB As Integer = Pagecountimpressa - Qtd_Imp_Color

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateCollect & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443894) & Qtd_Imp_PB)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateCollect & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443870) & Qtd_Imp_Color)

                ' Counter2 and Counter4 use the same second arguments as ColorPages2 and
                ' ColorPages1, so they fetch those same values again. Counter1 to Counter4 are
                ' summed in pairs for two lines, and Counter5 and Counter6 are written on their
                ' own.
                Dim Counter1 As String() = Web_Request(ResourceStrings.GetString(82381403) & IP & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405182)).ToString().Split(ControlChars.Cr)
                Dim Counter2 As String() = Web_Request(ResourceStrings.GetString(82381403) & IP & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405230)).ToString().Split(ControlChars.Cr)
                Dim Counter3 As String() = Web_Request(ResourceStrings.GetString(82381403) & IP & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405133)).ToString().Split(ControlChars.Cr)
                Dim Counter4 As String() = Web_Request(ResourceStrings.GetString(82381403) & IP & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405279)).ToString().Split(ControlChars.Cr)
                Dim Counter5 As String() = Web_Request(ResourceStrings.GetString(82381403) & IP & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405691)).ToString().Split(ControlChars.Cr)
                Dim Counter6 As String() = Web_Request(ResourceStrings.GetString(82381403) & IP & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405831)).ToString().Split(ControlChars.Cr)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateCollect & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437538) & CInt(Counter6(1)))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateCollect & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82406371) & CInt(Counter5(1)))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateCollect & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82390642) & (CInt(Counter1(1)) + CInt(Counter2(1))))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateCollect & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82390617) & (CInt(Counter3(1)) + CInt(Counter4(1))))

            Catch Err As Exception
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82409691) + Nome_Equipamento)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) + IP)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) + model)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) + Err.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            End Try

            ' Qtd_Imp_Color decides the branch. It is 0 when the web requests failed or the device
            ' reports no colour pages, and in that case only a trace block is written. This
            ' WriteXMLData call passes two Integers, unlike the call near the end, which passes
            ' only Strings.
            If Qtd_Imp_Color > 0 Then
                WriteXMLData(IP, community, version, Qtd_Imp_Color, Pagecountimpressa, Nome_Equipamento, model)
            Else
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82409640) + Nome_Equipamento)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82409572))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) + IP)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) + model)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            End If

            ' These locals are shared by the five supply blocks. Each block assigns every one of
            ' them before use, so no value carries over from the block before.
            Dim Supply_Extra As String
            Dim Supply_Description As String
            Dim Supply_Level As Integer
            Dim Supply_Type As String
            Dim Supply_Counter As Integer
            Dim Supply_Color As String
            Dim Supply_Name As String

            Try

                ' Each supply has its own Try, so a missing or unparsable value for one supply is
                ' logged and the remaining supplies are still processed.
                Try

                    Supply_Extra = String.Empty
                    Supply_Description = Pacote.Pdu.VbList(8).Value.ToString()
                    ' The level is the value at index 10 divided by the value at index 9, times
                    ' 100. VB's "/" gives a Double and CInt rounds it, so 45000 over 150000 gives
                    ' 30. A zero divisor yields a Double that CInt cannot convert, so the call
                    ' throws and the inner handler logs it.
                    Supply_Level = CInt(CInt(Pacote.Pdu.VbList(10).Value.ToString()) / CInt(Pacote.Pdu.VbList(9).Value.ToString()) * 100)
                    Supply_Type = ResourceStrings.GetString(82392178)
                    Supply_Counter = Pagecountimpressa
                    Supply_Color = _dh.Color_Na
                    Supply_Name = _dh.Belt
                    ' The detail line field order must match the parameter order of
                    ' SaveSupplyLevel below: name, serial, time, model, pages, description,
                    ' extra, type, name, level, color.
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateHourCollect & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & Pagecountimpressa & ResourceStrings.GetString(82438990) & Supply_Description & ResourceStrings.GetString(82438990) & Supply_Extra & ResourceStrings.GetString(82438990) & Supply_Type & ResourceStrings.GetString(82438990) & Supply_Name & ResourceStrings.GetString(82438990) & Supply_Level & ResourceStrings.GetString(82438990) & Supply_Color)
                    SaveSupplyLevel(_deviceName, _deviceSerial, DateHourCollect, Nome_Equipamento, NameConsumer, model, Supply_Name, Supply_Color, Supply_Description, Pagecountimpressa, Supply_Counter, Supply_Extra, Supply_Level)

                Catch Err As Exception

                    ' The error is logged against the model with a message specific to this
                    ' supply. Execution then continues with the next supply block.
                    _logger.SPL_Error(model, ResourceStrings.GetString(82411351) + Err.Message)

                End Try

                Try

                    Supply_Extra = String.Empty
                    ' The second supply follows the same pattern with indices 11, 12 and 13, with
                    ' the value at index 13 as the current amount and the value at index 12 as the
                    ' divisor.
                    Supply_Description = Pacote.Pdu.VbList(11).Value.ToString()
                    Supply_Level = CInt(CInt(Pacote.Pdu.VbList(13).Value.ToString()) / CInt(Pacote.Pdu.VbList(12).Value.ToString()) * 100)
                    Supply_Type = ResourceStrings.GetString(82392178)
                    Supply_Counter = Pagecountimpressa
                    Supply_Color = _dh.Color_Na
                    Supply_Name = _dh.Fuser
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateHourCollect & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & Pagecountimpressa & ResourceStrings.GetString(82438990) & Supply_Description & ResourceStrings.GetString(82438990) & Supply_Extra & ResourceStrings.GetString(82438990) & Supply_Type & ResourceStrings.GetString(82438990) & Supply_Name & ResourceStrings.GetString(82438990) & Supply_Level & ResourceStrings.GetString(82438990) & Supply_Color)
                    SaveSupplyLevel(_deviceName, _deviceSerial, DateHourCollect, Nome_Equipamento, NameConsumer, model, Supply_Name, Supply_Color, Supply_Description, Pagecountimpressa, Supply_Counter, Supply_Extra, Supply_Level)

                Catch Err As Exception

                    _logger.SPL_Error(model, ResourceStrings.GetString(82411321) + Err.Message)

                End Try

                Try

                    Supply_Extra = String.Empty
                    ' The third supply reads indices 14 to 16. CStr converts the name member to a
                    ' String for the detail line and for SaveSupplyLevel.
                    Supply_Description = Pacote.Pdu.VbList(14).Value.ToString()
                    Supply_Level = CInt(CInt(Pacote.Pdu.VbList(16).Value.ToString()) / CInt(Pacote.Pdu.VbList(15).Value.ToString()) * 100)
                    Supply_Type = ResourceStrings.GetString(82392178)
                    Supply_Counter = Pagecountimpressa
                    Supply_Color = _dh.Color_Na
                    Supply_Name = CStr(_dh.Samsung_T2_Roller)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateHourCollect & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & Pagecountimpressa & ResourceStrings.GetString(82438990) & Supply_Description & ResourceStrings.GetString(82438990) & Supply_Extra & ResourceStrings.GetString(82438990) & Supply_Type & ResourceStrings.GetString(82438990) & Supply_Name & ResourceStrings.GetString(82438990) & Supply_Level & ResourceStrings.GetString(82438990) & Supply_Color)
                    SaveSupplyLevel(_deviceName, _deviceSerial, DateHourCollect, Nome_Equipamento, NameConsumer, model, Supply_Name, Supply_Color, Supply_Description, Pagecountimpressa, Supply_Counter, Supply_Extra, Supply_Level)

                Catch Err As Exception

                    _logger.SPL_Error(model, ResourceStrings.GetString(82411306) + Err.Message)

                End Try

                Try

                    Supply_Extra = String.Empty
                    ' The fourth supply reads indices 17 to 19, with the same rules for the level
                    ' calculation and the division.
                    Supply_Description = Pacote.Pdu.VbList(17).Value.ToString()
                    Supply_Level = CInt(CInt(Pacote.Pdu.VbList(19).Value.ToString()) / CInt(Pacote.Pdu.VbList(18).Value.ToString()) * 100)
                    Supply_Type = ResourceStrings.GetString(82392178)
                    Supply_Counter = Pagecountimpressa
                    Supply_Color = _dh.Color_Na
                    Supply_Name = _dh.Waste_Toner
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateHourCollect & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & Pagecountimpressa & ResourceStrings.GetString(82438990) & Supply_Description & ResourceStrings.GetString(82438990) & Supply_Extra & ResourceStrings.GetString(82438990) & Supply_Type & ResourceStrings.GetString(82438990) & Supply_Name & ResourceStrings.GetString(82438990) & Supply_Level & ResourceStrings.GetString(82438990) & Supply_Color)
                    SaveSupplyLevel(_deviceName, _deviceSerial, DateHourCollect, Nome_Equipamento, NameConsumer, model, Supply_Name, Supply_Color, Supply_Description, Pagecountimpressa, Supply_Counter, Supply_Extra, Supply_Level)

                Catch Err As Exception

                    _logger.SPL_Error(model, ResourceStrings.GetString(82411283) + Err.Message)

                End Try

                Try

                    Supply_Extra = String.Empty
                    ' The fifth supply reads indices 20 to 22, the last three values added to the
                    ' request. Adding a sixth supply means adding three more OIDs after them.
                    Supply_Description = Pacote.Pdu.VbList(20).Value.ToString()
                    Supply_Level = CInt(CInt(Pacote.Pdu.VbList(22).Value.ToString()) / CInt(Pacote.Pdu.VbList(21).Value.ToString()) * 100)
                    Supply_Type = ResourceStrings.GetString(82392178)
                    Supply_Counter = Pagecountimpressa
                    Supply_Color = _dh.Color_Na
                    Supply_Name = CStr(_dh.Samsung_Tray_1_Retard_Roller)
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateHourCollect & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & Pagecountimpressa & ResourceStrings.GetString(82438990) & Supply_Description & ResourceStrings.GetString(82438990) & Supply_Extra & ResourceStrings.GetString(82438990) & Supply_Type & ResourceStrings.GetString(82438990) & Supply_Name & ResourceStrings.GetString(82438990) & Supply_Level & ResourceStrings.GetString(82438990) & Supply_Color)
                    SaveSupplyLevel(_deviceName, _deviceSerial, DateHourCollect, Nome_Equipamento, NameConsumer, model, Supply_Name, Supply_Color, Supply_Description, Pagecountimpressa, Supply_Counter, Supply_Extra, Supply_Level)

                Catch Err As Exception

                    _logger.SPL_Error(model, ResourceStrings.GetString(82407674) + Err.Message)

                End Try

            Catch Err As Exception

                _logger.SPL_Error(model, ResourceStrings.GetString(82409526) + Err.Message)

            End Try


            ' Both alert queries run outside any inner handler. An SnmpException from either ends
            ' the method in the outer handler, and then the inventory write below is skipped.
            Alertas = GetDeviceAlerts(IP, community, version)

            Eventos = _deviceEvents.GetDeviceAlerts(IP, community, version, model, _deviceName, _deviceSerial, Pagecountimpressa)


            Try

                ' WriteXMLData runs before SaveInventoryReport. If it throws, the inventory save
                ' is skipped and the failure is only traced.
                WriteXMLData(IP, community, version, NameConsumer, Nome_Equipamento, model, DateCollect)

                ' Complement1 and Complement2, read at the start, are passed through here
                ' unchanged. No other code in this method reads them.
                Call SaveInventoryReport(_deviceName, _deviceSerial, DateCollect, NameConsumer, Nome_Equipamento, model, MacAddress, Vendor, Count_Cyan, FirmwareDeviceInstalled, OutputCategory, IP, Info_Equipamento, Complement1, Complement2)

            Catch Err As Exception
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82409494) + Nome_Equipamento)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) + IP)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) + model)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) + Err.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            End Try

        Catch Err As SnmpException

            ' The error lines are appended to _errorLog before GravaLogError is called. The
            ' time-stamped lines use the same date format as DateCollect.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Err.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

            ' The same failure is also written as a trace block, which reuses the delimiter, IP
            ' and message labels used by the other trace blocks in this method.
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82409914))
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & IP)
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & Err.Message)
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))

        End Try


    End Sub


End Class
