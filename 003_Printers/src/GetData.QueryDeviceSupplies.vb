' Polls one printer at a given IP, mostly over SNMP through SnmpSharpNet and once through a web
' request. It turns the readings into shared report and detail line lists, supply-level saves,
' alert and event lookups, an XML write and an inventory report. QueryDeviceSupplies and
' QueryDeviceSuppliesWithWaste run the same sequence, and the second adds one waste-ink entry
' after the four colours. Each poll clears _reportLines and _detailLines and sends one Get to the
' agent, and only then runs the many QueryValueText and QueryValueInt reads, each with the same
' ip, community and version. Stages sit in their own Try blocks, so a failure in one is logged and
' later stages still run, while an SnmpException reaching the outer level ends the poll.
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Vetores de Dados e Strings"

#End Region

    ''' <summary>
    ''' Reads counters, orientation and supply levels from the device at ip and hands them to the
    ''' report lists and save helpers. The order is fixed: version setup, one empty Get, identity
    ''' and counter reads, copy totals, web-page usage, colour supplies, alerts and events, then XML
    ''' and inventory output. Values read early, such as ManufacturerOID, host_name and
    ''' pagesprinted, are reused by every later stage, so they have to stay above their first use.
    ''' </summary>
    Private Sub QueryDeviceSupplies(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal ssl As Boolean)

        ' Only SnmpException is handled at this level. Any other exception raised outside the
        ' inner Try blocks leaves the method and reaches the caller, with the report lists holding
        ' whatever was added so far.
        Try
            ' SNMP community name
            Dim oCommunity As New OctetString(community)

            ' Define agent parameters class
            Dim oParam As New AgentParameters(oCommunity)

            ' behavior and Orientation are fixed resource strings, not device readings. They
            ' are only passed through to SaveInventoryReport.
            Dim behavior As String = ResourceStrings.GetString(82443000)
            Dim Orientation As String = ResourceStrings.GetString(82437233)
            ' The lines are stamped with str_datetime, while SaveSupplyLevel gets snmpdatetime.
            ' The two use different formats and are read from the clock separately, so they
            ' can differ by a tick.
            Dim str_datetime As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim snmpdatetime As String = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' Both lists are emptied at the start of every poll, so lines from a previous device
            ' are gone; whoever reads them has to do so before the next call to either method.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Set SNMP version
            Select Case version.ToUpper.Trim
                ' The version text is upper-cased and trimmed before it is compared with three
                ' resource strings. If it matches none of them, oParam.Version keeps whatever the
                ' AgentParameters constructor set, and the poll carries on with that version.
                Case ResourceStrings.GetString(82414588)
                    oParam.Version = SnmpVersion.Ver1
                    Dim packet As New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    oParam.Version = SnmpVersion.Ver2
                    Dim packet As New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    oParam.Version = SnmpVersion.Ver3
                    Dim packet As New SnmpV3Packet
            End Select

            ' Construct the agent address object
            ' This object is used to connect to the remote agent
            Dim oAgentIP As New IpAddress(ip)
            ' Construct target
            Dim oTarget As New UdpTarget(oAgentIP, 161, 2000, 1)

            ' A Get PDU with no variable bindings is sent once to port 161 with a 2000 ms timeout
            ' and one retry, and its reply is not read. If this request raises an SnmpException,
            ' every later read is skipped and control goes straight to the outer Catch.
            Dim v1 As New Pdu(PduType.Get)
            Try
                oTarget.Request(v1, oParam)
            Finally
                ' Finally closes the UdpTarget whether or not Request throws, so it is released
                ' before any exception reaches the outer Catch. The later reads go through
                ' QueryValueText and QueryValueInt, not through this target.
                oTarget.Close()
            End Try

            'Chamadas SNMP
            Dim host_name As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82386066))
            ' Unlike its neighbours, behavior_value is not read from the device; it is a fixed
            ' resource string later passed to SaveSupplyLevel, WriteXMLData and
            ' SaveInventoryReport.
            Dim behavior_value As String = ResourceStrings.GetString(82433320)
            ' Date_Value and serialnumber_value are kept as the raw reply text and passed
            ' unchanged to SaveInventoryReport.
            Dim Date_Value As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82439233))
            Dim serialnumber_value As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442456))
            Dim Orientation_value As String = String.Empty
            ' The reply is matched as returned, without trimming, against five resource strings,
            ' each mapped to its own display string. Any other reply, including an empty one,
            ' leaves Orientation_value empty, and that empty value still goes to
            ' SaveInventoryReport.
            Dim tmpValue As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442432))
            Select Case tmpValue
                Case ResourceStrings.GetString(82437027)
                    Orientation_value = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Orientation_value = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Orientation_value = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Orientation_value = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Orientation_value = ResourceStrings.GetString(82436943)
            End Select

            ' ManufacturerOID is part of every report and detail line and is passed to the event
            ' lookup, so it has to be read before any line is built.
            Dim ManufacturerOID As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82331539))
            Dim serialnumber As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82331496))
            ' The Replace removes every occurrence of one resource string from the reply.
            ' ColorCurCartridge is cleaned the same way, and both go only to SaveInventoryReport.
            Dim BlackCurCartridge As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty)
            Dim ColorCurCartridge As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty)
            ' The three totals come back as Integer from QueryValueInt. pagesprinted is reused
            ' later in the others difference, in every detail line, in the black SaveSupplyLevel
            ' call and in the event lookup.
            Dim pagesprinted As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82439498))
            Dim pagespagecolor As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82331421))
            Dim pagespageblack As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82335991))

            ' Each report line joins _deviceName, _deviceSerial, str_datetime and ManufacturerOID
            ' with the separator resource string, then appends a label resource string and the
            ' number. The & operator turns the Integer into its decimal text, so a pagesprinted of
            ' 1200 ends the line with the label followed by 1200. The next two lines have the same
            ' shape for the colour and black totals.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_datetime & ResourceStrings.GetString(82438990) & ManufacturerOID & ResourceStrings.GetString(82436922) & pagesprinted)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_datetime & ResourceStrings.GetString(82438990) & ManufacturerOID & ResourceStrings.GetString(82443894) & pagespagecolor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_datetime & ResourceStrings.GetString(82438990) & ManufacturerOID & ResourceStrings.GetString(82443870) & pagespageblack)

            ' The Catch is empty. If any of the eight replies fails CInt, for instance an empty or
            ' non-numeric string, neither the copy line nor the others line is added and nothing
            ' is logged.
            Try

                ' Eight separate text reads are each converted with CInt and added into pagescopy;
                ' replies of 100, 40 and six zeros give 140. Unlike the other counters these go
                ' through QueryValueText, so the conversion happens here, inside this Try.
                Dim pagescopy As Integer = CInt(QueryValueText(ip, community, version, ResourceStrings.GetString(82336409)))
                pagescopy += CInt(QueryValueText(ip, community, version, ResourceStrings.GetString(82336368)))
                pagescopy += CInt(QueryValueText(ip, community, version, ResourceStrings.GetString(82336331)))
                pagescopy += CInt(QueryValueText(ip, community, version, ResourceStrings.GetString(82336290)))
                pagescopy += CInt(QueryValueText(ip, community, version, ResourceStrings.GetString(82336765)))
                pagescopy += CInt(QueryValueText(ip, community, version, ResourceStrings.GetString(82336724)))
                pagescopy += CInt(QueryValueText(ip, community, version, ResourceStrings.GetString(82336687)))
                pagescopy += CInt(QueryValueText(ip, community, version, ResourceStrings.GetString(82336646)))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_datetime & ResourceStrings.GetString(82438990) & ManufacturerOID & ResourceStrings.GetString(82390617) & pagescopy)
                ' others is pagesprinted minus the summed counters: 1200 printed and 140 counted
                ' gives 1060. There is no clamp, so a sum larger than pagesprinted yields a
                ' negative value in the line.
                Dim others As Integer = pagesprinted - pagescopy
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_datetime & ResourceStrings.GetString(82438990) & ManufacturerOID & ResourceStrings.GetString(82390642) & others)

            Catch ex As Exception

            End Try

            ' The URL is built from a prefix resource string, the ip and a suffix resource string.
            ' The reply is split on carriage return only, so any line feed following a carriage
            ' return stays at the start of the next element. Any failure in this block, including
            ' a failed request, is caught below and the poll goes on.
            Try
                'Rlista a página html e divide por linhas, retorna o array de linhas
                Dim varbind() As String = Web_Request(ResourceStrings.GetString(82381403) + ip + ResourceStrings.GetString(82335791), ResourceStrings.GetString(82336252)).ToString.Split(Chr(13))
                ' Every element is written to the trace log with its index, which is how the
                ' positions read below can be matched against the page content.
                For contador As Integer = 0 To varbind.Count - 1
                    _logger.TraceLog(ResourceStrings.GetString(82335075), ResourceStrings.GetString(82387461) & contador & ResourceStrings.GetString(82335050) & varbind(contador))
                Next
                ' The usage figure is the sum of elements 43 and 44; for example, 12 and 30 give
                ' 42. A reply with fewer than 45 elements raises IndexOutOfRangeException, and a
                ' non-numeric element raises InvalidCastException. Either way no usage line is
                ' added.
                Dim Orientation_uso As Integer = CInt(varbind(43)) + CInt(varbind(44))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_datetime & ResourceStrings.GetString(82438990) & ManufacturerOID & ResourceStrings.GetString(82437485) & Orientation_uso)
            Catch ex As Exception
                ' Errors from the web-page stage go only to the trace log, not to _errorLog, and
                ' GravaLogError is not called for them.
                _logger.TraceLog(ResourceStrings.GetString(82335075), ResourceStrings.GetString(82335035))
                _logger.TraceLog(ResourceStrings.GetString(82335075), ex.Message)
            End Try

            'Informações de informações suplementares
            Try
                Dim CurLevel As String = String.Empty
                ' spl_Serial_Doc and nomecartucho are taken once from _dh and reused unchanged by
                ' every colour block. seriecartucho is set to an empty string in each block, so
                ' that field of every detail line is empty.
                Dim spl_Serial_Doc As String = _dh.Spl_Serial_Doc
                Dim seriecartucho As String = String.Empty
                Dim nomecartucho As String = _dh.Ink_Cartridge
                Dim nivelcartucho As Integer = 0
                Dim percent_Toner As String = String.Empty

                ' Removing the separator string from the level reply keeps it from adding extra
                ' fields to the separator-joined detail line below. nivelcartucho is a second,
                ' integer reading for the same colour, taken from its own OID.
                CurLevel = QueryValueText(ip, community, version, ResourceStrings.GetString(82442369)).Replace(ResourceStrings.GetString(82438990), String.Empty)
                nivelcartucho = QueryValueInt(ip, community, version, ResourceStrings.GetString(82442309))
                percent_Toner = _dh.Color_Black
                seriecartucho = String.Empty
                ' Detail fields, in order: device name, serial, str_datetime, ManufacturerOID,
                ' pagesprinted, the level text, spl_Serial_Doc, the empty cartridge serial, the
                ' cartridge name, the integer reading and the colour value from _dh. Each block
                ' writes this line before its SaveSupplyLevel call, so a throwing save still
                ' leaves that colour's line in _detailLines.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_datetime & ResourceStrings.GetString(82438990) & ManufacturerOID & ResourceStrings.GetString(82438990) & pagesprinted & ResourceStrings.GetString(82438990) & CurLevel & ResourceStrings.GetString(82438990) & spl_Serial_Doc & ResourceStrings.GetString(82438990) & seriecartucho & ResourceStrings.GetString(82438990) & nomecartucho & ResourceStrings.GetString(82438990) & nivelcartucho & ResourceStrings.GetString(82438990) & percent_Toner)
                ' Takes snmpdatetime, the colour from _dh, the level text and the integer reading;
                ' the page count passed here is pagesprinted.
                SaveSupplyLevel(_deviceName, _deviceSerial, snmpdatetime, host_name, behavior_value, ManufacturerOID, _dh.Ink_Cartridge, _dh.Color_Black, CurLevel, pagesprinted, spl_Serial_Doc, nivelcartucho)

                ' The cyan, magenta and yellow blocks repeat the black one with their own
                ' OIDs. If one throws, the colours after it are skipped, but lines and
                ' SaveSupplyLevel calls already made for earlier colours stay.
                CurLevel = QueryValueText(ip, community, version, ResourceStrings.GetString(82442279)).Replace(ResourceStrings.GetString(82438990), String.Empty)
                nivelcartucho = QueryValueInt(ip, community, version, ResourceStrings.GetString(82442715))
                percent_Toner = _dh.Color_Cyan
                seriecartucho = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_datetime & ResourceStrings.GetString(82438990) & ManufacturerOID & ResourceStrings.GetString(82438990) & pagesprinted & ResourceStrings.GetString(82438990) & CurLevel & ResourceStrings.GetString(82438990) & spl_Serial_Doc & ResourceStrings.GetString(82438990) & seriecartucho & ResourceStrings.GetString(82438990) & nomecartucho & ResourceStrings.GetString(82438990) & nivelcartucho & ResourceStrings.GetString(82438990) & percent_Toner)
                SaveSupplyLevel(_deviceName, _deviceSerial, snmpdatetime, host_name, behavior_value, ManufacturerOID, _dh.Ink_Cartridge, _dh.Color_Cyan, CurLevel, pagespageblack, spl_Serial_Doc, nivelcartucho)

                CurLevel = QueryValueText(ip, community, version, ResourceStrings.GetString(82437954)).Replace(ResourceStrings.GetString(82438990), String.Empty)
                nivelcartucho = QueryValueInt(ip, community, version, ResourceStrings.GetString(82437894))
                percent_Toner = _dh.Color_Magenta
                seriecartucho = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_datetime & ResourceStrings.GetString(82438990) & ManufacturerOID & ResourceStrings.GetString(82438990) & pagesprinted & ResourceStrings.GetString(82438990) & CurLevel & ResourceStrings.GetString(82438990) & spl_Serial_Doc & ResourceStrings.GetString(82438990) & seriecartucho & ResourceStrings.GetString(82438990) & nomecartucho & ResourceStrings.GetString(82438990) & nivelcartucho & ResourceStrings.GetString(82438990) & percent_Toner)
                SaveSupplyLevel(_deviceName, _deviceSerial, snmpdatetime, host_name, behavior_value, ManufacturerOID, _dh.Ink_Cartridge, _dh.Color_Magenta, CurLevel, pagespageblack, spl_Serial_Doc, nivelcartucho)

                CurLevel = QueryValueText(ip, community, version, ResourceStrings.GetString(82442932)).Replace(ResourceStrings.GetString(82438990), String.Empty)
                nivelcartucho = QueryValueInt(ip, community, version, ResourceStrings.GetString(82442856))
                percent_Toner = _dh.Color_Yellow
                seriecartucho = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_datetime & ResourceStrings.GetString(82438990) & ManufacturerOID & ResourceStrings.GetString(82438990) & pagesprinted & ResourceStrings.GetString(82438990) & CurLevel & ResourceStrings.GetString(82438990) & spl_Serial_Doc & ResourceStrings.GetString(82438990) & seriecartucho & ResourceStrings.GetString(82438990) & nomecartucho & ResourceStrings.GetString(82438990) & nivelcartucho & ResourceStrings.GetString(82438990) & percent_Toner)
                SaveSupplyLevel(_deviceName, _deviceSerial, snmpdatetime, host_name, behavior_value, ManufacturerOID, _dh.Ink_Cartridge, _dh.Color_Yellow, CurLevel, pagespageblack, spl_Serial_Doc, nivelcartucho)

            Catch ex As Exception
                ' A failure in any colour block lands here. Five entries are added: a separator
                ' resource string; three lines stamped with a fresh Date.Now in the str_datetime
                ' format, carrying a stage label, the ip and the exception message; then the
                ' separator again. GravaLogError is then called, and the method goes on to the
                ' alert lookups.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' These lookups run whether or not the supply stage failed. The class's own
            ' GetDeviceAlerts gets only the connection settings, while the _deviceEvents one also
            ' gets ManufacturerOID, the device identity and pagesprinted.
            Alertas = GetDeviceAlerts(ip, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, ManufacturerOID, _deviceName, _deviceSerial, pagesprinted)

            Try
                ' WriteXMLData runs first, so if it throws, SaveInventoryReport is skipped for this
                ' poll.
                WriteXMLData(ip, community, version, behavior_value, host_name, ManufacturerOID, str_datetime)
                ' SaveInventoryReport receives str_datetime, not snmpdatetime, together with the
                ' orientation mapping, both cartridge strings and the fixed behavior and
                ' Orientation strings.
                SaveInventoryReport(_deviceName, _deviceSerial, str_datetime, behavior_value, host_name, ManufacturerOID, serialnumber, serialnumber_value, Orientation_value, BlackCurCartridge, ColorCurCartridge, ip, Date_Value, behavior, Orientation)
            Catch ex As Exception
                ' Uses the same five-entry layout as the supply-stage catch but its own stage
                ' label, so the two failures can be told apart in the log.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException

            ' Reached by an SnmpException from the empty Get, the reads before the copy totals, or
            ' the alert lookups; those raised inside the inner Try blocks are handled there. The
            ' poll stops, and lines already added stay in the lists.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Does the same as QueryDeviceSupplies, and adds one more detail line and SaveSupplyLevel call
    ''' for waste ink after the four colours. Only an SnmpException is caught at this level.
    ''' </summary>
    Private Sub QueryDeviceSuppliesWithWaste(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal ssl As Boolean)

        ' The stages and their error handling match QueryDeviceSupplies step for step. A change to
        ' a read, a line layout or a resource id in one method has to be made in the other too, or
        ' the two device kinds will report differently.
        Try
            ' SNMP community name
            Dim oCommunity As New OctetString(community)

            ' Define agent parameters class
            Dim oParam As New AgentParameters(oCommunity)

            ' behavior and Orientation are fixed resource strings, only passed through to
            ' SaveInventoryReport.
            Dim behavior As String = ResourceStrings.GetString(82443000)
            Dim Orientation As String = ResourceStrings.GetString(82437233)
            Dim str_datetime As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim snmpdatetime As String = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' As in the other method, both lists restart empty, so a waste-ink poll never mixes
            ' its lines with an earlier device's.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Set SNMP version
            Select Case version.ToUpper.Trim
                ' Uses the same three-way version match; an unmatched version leaves oParam at its
                ' constructed default.
                Case ResourceStrings.GetString(82414588)
                    oParam.Version = SnmpVersion.Ver1
                    Dim packet As New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    oParam.Version = SnmpVersion.Ver2
                    Dim packet As New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    oParam.Version = SnmpVersion.Ver3
                    Dim packet As New SnmpV3Packet
            End Select

            ' Construct the agent address object
            ' This object is used to connect to the remote agent
            Dim oAgentIP As New IpAddress(ip)
            ' Construct target
            Dim oTarget As New UdpTarget(oAgentIP, 161, 2000, 1)

            ' If this single Get with no bindings raises an SnmpException, the handler at the end
            ' of the method runs before any report line exists.
            Dim v1 As New Pdu(PduType.Get)
            Try
                oTarget.Request(v1, oParam)
            Finally
                oTarget.Close()
            End Try

            'Chamadas SNMP
            Dim host_name As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82386066))
            Dim behavior_value As String = ResourceStrings.GetString(82433320)
            Dim Date_Value As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82439233))
            Dim serialnumber_value As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442456))
            Dim Orientation_value As String = String.Empty
            ' Uses the same five-way orientation mapping; an unrecognised reply leaves the value
            ' empty.
            Dim tmpValue As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442432))
            Select Case tmpValue
                Case ResourceStrings.GetString(82437027)
                    Orientation_value = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Orientation_value = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Orientation_value = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Orientation_value = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Orientation_value = ResourceStrings.GetString(82436943)
            End Select

            ' The identity and counter reads are identical to QueryDeviceSupplies. pagesprinted
            ' again feeds the others figure, every detail line, the black save, the events lookup
            ' and, here only, the waste-ink save.
            Dim ManufacturerOID As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82331539))
            Dim serialnumber As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82331496))
            Dim BlackCurCartridge As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty)
            Dim ColorCurCartridge As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty)
            Dim pagesprinted As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82439498))
            Dim pagespagecolor As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82331421))
            Dim pagespageblack As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82335991))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_datetime & ResourceStrings.GetString(82438990) & ManufacturerOID & ResourceStrings.GetString(82436922) & pagesprinted)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_datetime & ResourceStrings.GetString(82438990) & ManufacturerOID & ResourceStrings.GetString(82443894) & pagespagecolor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_datetime & ResourceStrings.GetString(82438990) & ManufacturerOID & ResourceStrings.GetString(82443870) & pagespageblack)

            ' Handled the same silent way: a copy counter that CInt cannot convert drops both the
            ' copy and others lines without any log entry.
            Try

                Dim pagescopy As Integer = CInt(QueryValueText(ip, community, version, ResourceStrings.GetString(82336409)))
                pagescopy += CInt(QueryValueText(ip, community, version, ResourceStrings.GetString(82336368)))
                pagescopy += CInt(QueryValueText(ip, community, version, ResourceStrings.GetString(82336331)))
                pagescopy += CInt(QueryValueText(ip, community, version, ResourceStrings.GetString(82336290)))
                pagescopy += CInt(QueryValueText(ip, community, version, ResourceStrings.GetString(82336765)))
                pagescopy += CInt(QueryValueText(ip, community, version, ResourceStrings.GetString(82336724)))
                pagescopy += CInt(QueryValueText(ip, community, version, ResourceStrings.GetString(82336687)))
                pagescopy += CInt(QueryValueText(ip, community, version, ResourceStrings.GetString(82336646)))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_datetime & ResourceStrings.GetString(82438990) & ManufacturerOID & ResourceStrings.GetString(82390617) & pagescopy)
                Dim others As Integer = pagesprinted - pagescopy
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_datetime & ResourceStrings.GetString(82438990) & ManufacturerOID & ResourceStrings.GetString(82390642) & others)

            Catch ex As Exception

            End Try

            Try
                'Rlista a página html e divide por linhas, retorna o array de linhas
                Dim varbind() As String = Web_Request(ResourceStrings.GetString(82381403) + ip + ResourceStrings.GetString(82335791), ResourceStrings.GetString(82336252)).ToString.Split(Chr(13))
                ' Each element of the split page is traced with its index, as in the other method.
                For contador As Integer = 0 To varbind.Count - 1
                    _logger.TraceLog(ResourceStrings.GetString(82335075), ResourceStrings.GetString(82387461) & contador & ResourceStrings.GetString(82335050) & varbind(contador))
                Next
                ' Elements 43 and 44 of the carriage-return split are summed. A shorter page or
                ' non-numeric text is caught below and only traced.
                Dim Orientation_uso As Integer = CInt(varbind(43)) + CInt(varbind(44))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_datetime & ResourceStrings.GetString(82438990) & ManufacturerOID & ResourceStrings.GetString(82437485) & Orientation_uso)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82335075), ResourceStrings.GetString(82335035))
                _logger.TraceLog(ResourceStrings.GetString(82335075), ex.Message)
            End Try

            'Informações de informações suplementares
            Try
                Dim CurLevel As String = String.Empty
                Dim spl_Serial_Doc As String = _dh.Spl_Serial_Doc
                Dim seriecartucho As String = String.Empty
                Dim nomecartucho As String = _dh.Ink_Cartridge
                Dim nivelcartucho As Integer = 0
                Dim percent_Toner As String = String.Empty

                ' The colour blocks repeat one pattern in the order black, cyan, magenta, yellow.
                ' A throw in any of them skips the remaining colours and the waste-ink entry as
                ' well.
                CurLevel = QueryValueText(ip, community, version, ResourceStrings.GetString(82442369)).Replace(ResourceStrings.GetString(82438990), String.Empty)
                nivelcartucho = QueryValueInt(ip, community, version, ResourceStrings.GetString(82442309))
                percent_Toner = _dh.Color_Black
                seriecartucho = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_datetime & ResourceStrings.GetString(82438990) & ManufacturerOID & ResourceStrings.GetString(82438990) & pagesprinted & ResourceStrings.GetString(82438990) & CurLevel & ResourceStrings.GetString(82438990) & spl_Serial_Doc & ResourceStrings.GetString(82438990) & seriecartucho & ResourceStrings.GetString(82438990) & nomecartucho & ResourceStrings.GetString(82438990) & nivelcartucho & ResourceStrings.GetString(82438990) & percent_Toner)
                SaveSupplyLevel(_deviceName, _deviceSerial, snmpdatetime, host_name, behavior_value, ManufacturerOID, _dh.Ink_Cartridge, _dh.Color_Black, CurLevel, pagesprinted, spl_Serial_Doc, nivelcartucho)

                CurLevel = QueryValueText(ip, community, version, ResourceStrings.GetString(82442279)).Replace(ResourceStrings.GetString(82438990), String.Empty)
                nivelcartucho = QueryValueInt(ip, community, version, ResourceStrings.GetString(82442715))
                percent_Toner = _dh.Color_Cyan
                seriecartucho = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_datetime & ResourceStrings.GetString(82438990) & ManufacturerOID & ResourceStrings.GetString(82438990) & pagesprinted & ResourceStrings.GetString(82438990) & CurLevel & ResourceStrings.GetString(82438990) & spl_Serial_Doc & ResourceStrings.GetString(82438990) & seriecartucho & ResourceStrings.GetString(82438990) & nomecartucho & ResourceStrings.GetString(82438990) & nivelcartucho & ResourceStrings.GetString(82438990) & percent_Toner)
                SaveSupplyLevel(_deviceName, _deviceSerial, snmpdatetime, host_name, behavior_value, ManufacturerOID, _dh.Ink_Cartridge, _dh.Color_Cyan, CurLevel, pagespageblack, spl_Serial_Doc, nivelcartucho)

                CurLevel = QueryValueText(ip, community, version, ResourceStrings.GetString(82437954)).Replace(ResourceStrings.GetString(82438990), String.Empty)
                nivelcartucho = QueryValueInt(ip, community, version, ResourceStrings.GetString(82437894))
                percent_Toner = _dh.Color_Magenta
                seriecartucho = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_datetime & ResourceStrings.GetString(82438990) & ManufacturerOID & ResourceStrings.GetString(82438990) & pagesprinted & ResourceStrings.GetString(82438990) & CurLevel & ResourceStrings.GetString(82438990) & spl_Serial_Doc & ResourceStrings.GetString(82438990) & seriecartucho & ResourceStrings.GetString(82438990) & nomecartucho & ResourceStrings.GetString(82438990) & nivelcartucho & ResourceStrings.GetString(82438990) & percent_Toner)
                SaveSupplyLevel(_deviceName, _deviceSerial, snmpdatetime, host_name, behavior_value, ManufacturerOID, _dh.Ink_Cartridge, _dh.Color_Magenta, CurLevel, pagespageblack, spl_Serial_Doc, nivelcartucho)

                CurLevel = QueryValueText(ip, community, version, ResourceStrings.GetString(82442932)).Replace(ResourceStrings.GetString(82438990), String.Empty)
                nivelcartucho = QueryValueInt(ip, community, version, ResourceStrings.GetString(82442856))
                percent_Toner = _dh.Color_Yellow
                seriecartucho = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_datetime & ResourceStrings.GetString(82438990) & ManufacturerOID & ResourceStrings.GetString(82438990) & pagesprinted & ResourceStrings.GetString(82438990) & CurLevel & ResourceStrings.GetString(82438990) & spl_Serial_Doc & ResourceStrings.GetString(82438990) & seriecartucho & ResourceStrings.GetString(82438990) & nomecartucho & ResourceStrings.GetString(82438990) & nivelcartucho & ResourceStrings.GetString(82438990) & percent_Toner)
                SaveSupplyLevel(_deviceName, _deviceSerial, snmpdatetime, host_name, behavior_value, ManufacturerOID, _dh.Ink_Cartridge, _dh.Color_Yellow, CurLevel, pagespageblack, spl_Serial_Doc, nivelcartucho)

                'Waste Ink
                CurLevel = _dh.Waste_Ink
                ' For waste ink only nivelcartucho is read from the device. The level text is
                ' _dh.Waste_Ink, so the detail line carries that value in both the level field and
                ' the name field, and the colour field is _dh.Color_Na.
                nivelcartucho = QueryValueInt(ip, community, version, ResourceStrings.GetString(82336463))
                percent_Toner = _dh.Color_Na
                seriecartucho = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_datetime & ResourceStrings.GetString(82438990) & ManufacturerOID & ResourceStrings.GetString(82438990) & pagesprinted & ResourceStrings.GetString(82438990) & CurLevel & ResourceStrings.GetString(82438990) & spl_Serial_Doc & ResourceStrings.GetString(82438990) & seriecartucho & ResourceStrings.GetString(82438990) & _dh.Waste_Ink & ResourceStrings.GetString(82438990) & nivelcartucho & ResourceStrings.GetString(82438990) & percent_Toner)
                ' This save passes _dh.Waste_Ink where the colour blocks pass _dh.Ink_Cartridge,
                ' with _dh.Color_Na as the colour and pagesprinted as the page count.
                SaveSupplyLevel(_deviceName, _deviceSerial, snmpdatetime, host_name, behavior_value, ManufacturerOID, _dh.Waste_Ink, _dh.Color_Na, CurLevel, pagesprinted, spl_Serial_Doc, nivelcartucho)

            Catch ex As Exception
                ' Uses the same supply-stage log block, which also covers a failure in the
                ' waste-ink read.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alerts and events are fetched even after a failed supply stage.
            Alertas = GetDeviceAlerts(ip, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, ManufacturerOID, _deviceName, _deviceSerial, pagesprinted)

            Try
                ' If WriteXMLData throws, SaveInventoryReport is skipped for this poll.
                WriteXMLData(ip, community, version, behavior_value, host_name, ManufacturerOID, str_datetime)
                SaveInventoryReport(_deviceName, _deviceSerial, str_datetime, behavior_value, host_name, ManufacturerOID, serialnumber, serialnumber_value, Orientation_value, BlackCurCartridge, ColorCurCartridge, ip, Date_Value, behavior, Orientation)
            Catch ex As Exception
                ' Output-stage failures are logged under their own label and do not stop the
                ' method, which then returns normally.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException

            ' Logs the ip and message between separator entries, calls GravaLogError and ends the
            ' poll; lines already added remain in both lists.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub
End Class
