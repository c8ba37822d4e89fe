' Reads supply levels from one networked printer with a single SNMP Get request and turns the
' response into thirteen readings. The method builds the community and protocol version, sends the
' request over UDP, and then reads fixed positions of the response in pairs: the first value of
' each pair is text and the second is a level converted to Integer. Each reading is added to the
' shared _detailLines list and passed to SaveSupplyLevel along with the timestamp, addresses and
' serial values from the caller. Failures while reading the response, and SNMP errors during setup
' or the request, are written to _errorLog and flushed with GravaLogError instead of being
' rethrown.
Imports SnmpSharpNet

Partial Public Class GetData


    '/' Metodo de Leitura de Dados da Impressora pela Rede usando SNMP Sharp                    /'
    Private Sub QueryPrinterSupplies2(ByVal Ip_printer As String, ByVal Community As String, ByVal Standard As String, ByVal Ip_prt_input As String, _
                                                    ByVal Printer_input As String, ByVal Serial_Ordem As Integer, ByVal Serial_Versao As Integer)

        ' Queries one printer and produces thirteen readings: four toner, four drum, four
        ' developer and one waste toner. Each reading becomes one line in _detailLines and is
        ' passed to SaveSupplyLevel.
        _logger.TraceLog(Ip_printer, ResourceStrings.GetString(82345601))

        ' Holds the text half of the current pair. It is reused by all thirteen readings and
        ' assigned first in each block, so no value carries over from the reading before.
        Dim Toner_Info As String
        ' Holds the level half of the current pair. The & operator turns it into decimal text in
        ' the detail line, so a level of 45 appears as "45".
        Dim Toner_Level_Value As Integer
        ' Declared as Object so one variable can hold a version 1, 2 or 3 packet and then whatever
        ' Request returns. CallByName reads it late bound, so no cast to a packet type is needed.
        Dim Snmp_Result As Object
        ' Toner_Model and Toner_Description are set to empty in every block. They exist only to
        ' fill their two columns in the detail line.
        Dim Toner_Model, Toner_Description, Toner_Type, Toner_Color As String
        ' Read once, so every reading from this query is passed to SaveSupplyLevel with the same value.
        Dim Probe_Ip As String = ResourceStrings.GetString(82433345)

        ' This Try catches only SnmpException. Any other exception raised here outside the inner
        ' Try goes to the caller, for example a NullReferenceException from Standard.ToUpper when
        ' Standard is Nothing.
        Try

            ' Both strings use format patterns read from resources. Date_Sys's pattern is also
            ' used for the timestamps in the error log below.
            Dim Date_Sys, Date_info As String
            ' Varbind holds the whole request Pdu, not a single variable binding. Its VbList
            ' receives the eight OIDs that make up the one Get request.
            Dim Varbind As Pdu
            ' Carries the community and the protocol version. It is passed together with the Pdu
            ' to Target.Request.
            Dim Query_Get_Info As AgentParameters

            ' Ip_Addr holds the community string as an OctetString, because AgentParameters takes
            ' the community in that form. It holds no address.
            Dim Ip_Addr As New OctetString(Community)

            _logger.TraceLog(Ip_printer, ResourceStrings.GetString(82345563))

            '/' Cria objeto para consultar oids com certa Community String           /'
            Query_Get_Info = New AgentParameters(Ip_Addr)
            ' Both formats are taken once, before the request, so all thirteen readings share one
            ' timestamp even if the query is slow. Date_Sys goes into the detail lines and
            ' Date_info goes to SaveSupplyLevel.
            Date_Sys = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' Date_info uses a second resource pattern, so the two strings can differ in layout
            ' even though they describe the same moment.
            Date_info = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both lists are emptied before any network traffic. A query that fails early
            ' therefore leaves them empty and does not leave rows from an earlier call. This
            ' method does not add anything to _reportLines afterwards.
            _reportLines.Clear()
            _detailLines.Clear()

            '/' Adiciona a versão do protocolo                                                    /'
            Select Case Standard.ToUpper.Trim
                ' Standard is upper-cased and trimmed before the comparison, so " v2c" and "V2C"
                ' match the same case if the resource value is stored that way. If no case
                ' matches, the version stays at whatever AgentParameters set, and Snmp_Result
                ' stays unassigned until Request.
                Case ResourceStrings.GetString(82414588)

                    ' Picks the protocol version that Target.Request uses when it encodes the Pdu.
                    Query_Get_Info.Version = SnmpVersion.Ver1
                    ' This packet object is replaced by the result of Target.Request, so it serves
                    ' only to give Snmp_Result a value in each branch.
                    Snmp_Result = New SnmpV1Packet()

                    ' Each branch logs a different resource message, so the trace shows which
                    ' version was chosen for this printer.
                    _logger.TraceLog(Ip_printer, ResourceStrings.GetString(82345559))

                Case ResourceStrings.GetString(82414568)

                    Query_Get_Info.Version = SnmpVersion.Ver2
                    Snmp_Result = New SnmpV2Packet()

                    _logger.TraceLog(Ip_printer, ResourceStrings.GetString(82345529))

                Case ResourceStrings.GetString(82414564)

                    ' Version 3 is set on the same community-based parameters as versions 1 and 2.
                    ' This method makes no other security settings.
                    Query_Get_Info.Version = SnmpVersion.Ver3
                    Snmp_Result = New SnmpV3Packet()

                    _logger.TraceLog(Ip_printer, ResourceStrings.GetString(82345515))

            End Select

            '/' Cria o objeto UDP com o IP e parametros 
            Dim Ip_Put As New IpAddress(Ip_printer)
            ' Uses SNMP agent port 161, a 2000 ms timeout and a retry count of 1. CType converts
            ' the SnmpSharpNet IpAddress into the System.Net.IPAddress that UdpTarget expects.
            Dim Target As New UdpTarget(CType(Ip_Put, System.Net.IPAddress), 161, 2000, 1)

            '/' Cria o pacote e passa o tipo de comando, GetNext ou Get                          /'
            Varbind = New Pdu(PduType.Get)

            _logger.TraceLog(Ip_printer, ResourceStrings.GetString(82345501))

            _logger.TraceLog(Ip_printer, ResourceStrings.GetString(82345786))

            '/' Adiciona objeto(s) identificador para pesquisa
            Varbind.VbList.Add(ResourceStrings.GetString(82439468))
            ' All eight OIDs go into one Get Pdu, so a single round trip fetches them. Each string
            ' is added as an OID with no value, as a Get request needs, and they stay in the order
            ' added.
            Varbind.VbList.Add(ResourceStrings.GetString(82439906))
            Varbind.VbList.Add(ResourceStrings.GetString(82439879))
            Varbind.VbList.Add(ResourceStrings.GetString(82439805))
            Varbind.VbList.Add(ResourceStrings.GetString(82439774))
            Varbind.VbList.Add(ResourceStrings.GetString(82439700))
            Varbind.VbList.Add(ResourceStrings.GetString(82398913))
            Varbind.VbList.Add(ResourceStrings.GetString(82398855))

            '/' Faz a pesquisa no OID e pega toner de cada cor
            Try
                ' Blocks until the printer replies or the timeout and retry are used up. The
                ' returned object replaces the placeholder packet, and everything below reads only
                ' from it.
                Snmp_Result = Target.Request(Varbind, Query_Get_Info)
            Finally
                ' Finally closes the UDP socket whether Request succeeds or throws. An exception
                ' still goes on to the outer SnmpException handler after the socket is closed, and
                ' Target is not used again after this point.
                Target.Close()
            End Try

            ' Reached only after Request returns. A trace that stops before this message points to
            ' a failure in setup or in the request itself.
            _logger.TraceLog(Ip_printer, ResourceStrings.GetString(82345914))

            ' Catches any Exception raised while reading the response or in SaveSupplyLevel, and
            ' logs it without rethrowing. The caller sees a normal return, and the readings after
            ' the failing one are skipped.
            Try

                ' Every reading takes two values from the response through the same late-bound
                ' chain. CallByName reads a member of Snmp_Result, then an indexed member at a
                ' fixed position, then a member of that item, and ToString gives its text.
                ' Positions run in pairs from 19 to 44: the lower one gives Toner_Info and the
                ' higher one gives the level. So cyan toner uses 19 and 20 and waste toner uses 43
                ' and 44. Shifting one position misaligns every reading after it.
                _logger.TraceLog(Ip_printer, ResourceStrings.GetString(82345767))

                'Toner - ciano
                Toner_Info = CallByName(CallByName(CallByName(Snmp_Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                ' Model and description are not read from the response. The empty strings keep
                ' their columns, so each detail line still has eleven fields.
                Toner_Model = String.Empty
                Toner_Description = String.Empty
                ' Toner_Type feeds only the detail line. SaveSupplyLevel receives _dh.Toner
                ' directly, so the two must be kept in step if either is changed.
                Toner_Type = _dh.Toner
                ' CInt throws on text that is not numeric. That stops this reading and all later
                ' ones, and the rows already added and passed to SaveSupplyLevel remain.
                Toner_Level_Value = CInt(CallByName(CallByName(CallByName(Snmp_Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 20), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                ' Like the type, Toner_Color is used only in the detail line. The save call below
                ' passes _dh.Color_Cyan itself.
                Toner_Color = _dh.Color_Cyan
                ' Joins eleven fields with the resource separator in this order: name, serial,
                ' Date_Sys, Printer_input, Serial_Ordem, info, model, description, type, level,
                ' color. Because model and description are empty, two pairs of separators sit next
                ' to each other. Serial_Ordem and the level are turned into text by &. All
                ' thirteen blocks build this same layout, so a change to it has to be made in each
                ' block.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Date_Sys & ResourceStrings.GetString(82438990) & Printer_input & ResourceStrings.GetString(82438990) & Serial_Ordem & ResourceStrings.GetString(82438990) &
                                 Toner_Info & ResourceStrings.GetString(82438990) & Toner_Model & ResourceStrings.GetString(82438990) & Toner_Description & ResourceStrings.GetString(82438990) & Toner_Type & ResourceStrings.GetString(82438990) &
                                 Toner_Level_Value & ResourceStrings.GetString(82438990) & Toner_Color)
                ' SaveSupplyLevel takes Date_info rather than Date_Sys, plus the input and probe addresses that
                ' the detail line does not carry.
                SaveSupplyLevel(_deviceName, _deviceSerial, Date_info, Ip_prt_input, Probe_Ip, Printer_input, _dh.Toner, _dh.Color_Cyan, Toner_Info, Serial_Versao, CStr(_dh.Spl_Serial_Doc), Toner_Level_Value)

                'Toner - magenta
                Toner_Info = CallByName(CallByName(CallByName(Snmp_Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 21), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                ' Magenta toner reads positions 21 and 22, the pair right after cyan's.
                Toner_Model = String.Empty
                Toner_Description = String.Empty
                ' The type stays _dh.Toner for positions 19 to 26, covering four colors in the
                ' order cyan, magenta, yellow, black.
                Toner_Type = _dh.Toner
                Toner_Level_Value = CInt(CallByName(CallByName(CallByName(Snmp_Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 22), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                ' Only the color changes from the cyan block. The rest of the assembly and the
                ' save call are the same apart from these arguments.
                Toner_Color = _dh.Color_Magenta
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Date_Sys & ResourceStrings.GetString(82438990) & Printer_input & ResourceStrings.GetString(82438990) & Serial_Ordem & ResourceStrings.GetString(82438990) &
                                 Toner_Info & ResourceStrings.GetString(82438990) & Toner_Model & ResourceStrings.GetString(82438990) & Toner_Description & ResourceStrings.GetString(82438990) & Toner_Type & ResourceStrings.GetString(82438990) &
                                 Toner_Level_Value & ResourceStrings.GetString(82438990) & Toner_Color)
                ' SaveSupplyLevel receives the values in this order: name, serial, Date_info,
                ' input address, probe address, Printer_input, type, color, info, serial value,
                ' the string form of _dh.Spl_Serial_Doc, and level. CStr is applied to
                ' Spl_Serial_Doc on each call.
                SaveSupplyLevel(_deviceName, _deviceSerial, Date_info, Ip_prt_input, Probe_Ip, Printer_input, _dh.Toner, _dh.Color_Magenta, Toner_Info, Serial_Versao, CStr(_dh.Spl_Serial_Doc), Toner_Level_Value)

                'Toner - amarelo
                Toner_Info = CallByName(CallByName(CallByName(Snmp_Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 23), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                ' Yellow toner reads positions 23 and 24.
                Toner_Model = String.Empty
                Toner_Description = String.Empty
                Toner_Type = _dh.Toner
                Toner_Level_Value = CInt(CallByName(CallByName(CallByName(Snmp_Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 24), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                ' Passed to the detail line here and as _dh.Color_Yellow in the save call.
                Toner_Color = _dh.Color_Yellow
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Date_Sys & ResourceStrings.GetString(82438990) & Printer_input & ResourceStrings.GetString(82438990) & Serial_Ordem & ResourceStrings.GetString(82438990) &
                                 Toner_Info & ResourceStrings.GetString(82438990) & Toner_Model & ResourceStrings.GetString(82438990) & Toner_Description & ResourceStrings.GetString(82438990) & Toner_Type & ResourceStrings.GetString(82438990) &
                                 Toner_Level_Value & ResourceStrings.GetString(82438990) & Toner_Color)
                ' Called before the black reading starts, so a failure in the black block still
                ' leaves the yellow row saved and in _detailLines.
                SaveSupplyLevel(_deviceName, _deviceSerial, Date_info, Ip_prt_input, Probe_Ip, Printer_input, _dh.Toner, _dh.Color_Yellow, Toner_Info, Serial_Versao, CStr(_dh.Spl_Serial_Doc), Toner_Level_Value)

                'Toner - preto
                Toner_Info = CallByName(CallByName(CallByName(Snmp_Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 25), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                ' Black toner reads positions 25 and 26, the last toner pair.
                Toner_Model = String.Empty
                Toner_Description = String.Empty
                Toner_Type = _dh.Toner
                Toner_Level_Value = CInt(CallByName(CallByName(CallByName(Snmp_Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 26), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Toner_Color = _dh.Color_Black
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Date_Sys & ResourceStrings.GetString(82438990) & Printer_input & ResourceStrings.GetString(82438990) & Serial_Ordem & ResourceStrings.GetString(82438990) &
                                 Toner_Info & ResourceStrings.GetString(82438990) & Toner_Model & ResourceStrings.GetString(82438990) & Toner_Description & ResourceStrings.GetString(82438990) & Toner_Type & ResourceStrings.GetString(82438990) &
                                 Toner_Level_Value & ResourceStrings.GetString(82438990) & Toner_Color)
                ' This is the last toner reading. The next four readings switch the type to drum.
                SaveSupplyLevel(_deviceName, _deviceSerial, Date_info, Ip_prt_input, Probe_Ip, Printer_input, _dh.Toner, _dh.Color_Black, Toner_Info, Serial_Ordem, CStr(_dh.Spl_Serial_Doc), Toner_Level_Value)

                'drum - ciano
                Toner_Info = CallByName(CallByName(CallByName(Snmp_Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 27), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                ' Drum readings use positions 27 to 34 and repeat the toner color order. Cyan drum
                ' is 27 and 28.
                Toner_Model = String.Empty
                Toner_Description = String.Empty
                ' The type becomes _dh.Drum_Photoconductor for these four readings, in both the
                ' detail line and SaveSupplyLevel.
                Toner_Type = _dh.Drum_Photoconductor
                Toner_Level_Value = CInt(CallByName(CallByName(CallByName(Snmp_Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 28), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Toner_Color = _dh.Color_Cyan
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Date_Sys & ResourceStrings.GetString(82438990) & Printer_input & ResourceStrings.GetString(82438990) & Serial_Ordem & ResourceStrings.GetString(82438990) &
                                 Toner_Info & ResourceStrings.GetString(82438990) & Toner_Model & ResourceStrings.GetString(82438990) & Toner_Description & ResourceStrings.GetString(82438990) & Toner_Type & ResourceStrings.GetString(82438990) &
                                 Toner_Level_Value & ResourceStrings.GetString(82438990) & Toner_Color)
                ' The same save call as the toner blocks, with only the type and color constants
                ' changed.
                SaveSupplyLevel(_deviceName, _deviceSerial, Date_info, Ip_prt_input, Probe_Ip, Printer_input, _dh.Drum_Photoconductor, _dh.Color_Cyan, Toner_Info, Serial_Versao, CStr(_dh.Spl_Serial_Doc), Toner_Level_Value)

                'drum - magenta
                Toner_Info = CallByName(CallByName(CallByName(Snmp_Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 29), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                ' Magenta drum reads positions 29 and 30.
                Toner_Model = String.Empty
                Toner_Description = String.Empty
                Toner_Type = _dh.Drum_Photoconductor
                Toner_Level_Value = CInt(CallByName(CallByName(CallByName(Snmp_Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 30), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Toner_Color = _dh.Color_Magenta
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Date_Sys & ResourceStrings.GetString(82438990) & Printer_input & ResourceStrings.GetString(82438990) & Serial_Ordem & ResourceStrings.GetString(82438990) &
                                 Toner_Info & ResourceStrings.GetString(82438990) & Toner_Model & ResourceStrings.GetString(82438990) & Toner_Description & ResourceStrings.GetString(82438990) & Toner_Type & ResourceStrings.GetString(82438990) &
                                 Toner_Level_Value & ResourceStrings.GetString(82438990) & Toner_Color)
                ' Saves the magenta drum reading before the yellow drum pair is read.
                SaveSupplyLevel(_deviceName, _deviceSerial, Date_info, Ip_prt_input, Probe_Ip, Printer_input, _dh.Drum_Photoconductor, _dh.Color_Magenta, Toner_Info, Serial_Versao, CStr(_dh.Spl_Serial_Doc), Toner_Level_Value)

                'drum - amarelo
                Toner_Info = CallByName(CallByName(CallByName(Snmp_Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 31), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                ' Yellow drum reads positions 31 and 32.
                Toner_Model = String.Empty
                Toner_Description = String.Empty
                Toner_Type = _dh.Drum_Photoconductor
                Toner_Level_Value = CInt(CallByName(CallByName(CallByName(Snmp_Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 32), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Toner_Color = _dh.Color_Yellow
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Date_Sys & ResourceStrings.GetString(82438990) & Printer_input & ResourceStrings.GetString(82438990) & Serial_Ordem & ResourceStrings.GetString(82438990) &
                                 Toner_Info & ResourceStrings.GetString(82438990) & Toner_Model & ResourceStrings.GetString(82438990) & Toner_Description & ResourceStrings.GetString(82438990) & Toner_Type & ResourceStrings.GetString(82438990) &
                                 Toner_Level_Value & ResourceStrings.GetString(82438990) & Toner_Color)
                ' Saves the yellow drum reading before the black drum pair is read.
                SaveSupplyLevel(_deviceName, _deviceSerial, Date_info, Ip_prt_input, Probe_Ip, Printer_input, _dh.Drum_Photoconductor, _dh.Color_Yellow, Toner_Info, Serial_Versao, CStr(_dh.Spl_Serial_Doc), Toner_Level_Value)

                'drum - preto
                Toner_Info = CallByName(CallByName(CallByName(Snmp_Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 33), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                ' Black drum reads positions 33 and 34, which closes the drum group.
                Toner_Model = String.Empty
                Toner_Description = String.Empty
                Toner_Type = _dh.Drum_Photoconductor
                Toner_Level_Value = CInt(CallByName(CallByName(CallByName(Snmp_Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 34), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Toner_Color = _dh.Color_Black
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Date_Sys & ResourceStrings.GetString(82438990) & Printer_input & ResourceStrings.GetString(82438990) & Serial_Ordem & ResourceStrings.GetString(82438990) &
                                 Toner_Info & ResourceStrings.GetString(82438990) & Toner_Model & ResourceStrings.GetString(82438990) & Toner_Description & ResourceStrings.GetString(82438990) & Toner_Type & ResourceStrings.GetString(82438990) &
                                 Toner_Level_Value & ResourceStrings.GetString(82438990) & Toner_Color)
                ' The last drum reading. Developer readings follow, starting at position 35.
                SaveSupplyLevel(_deviceName, _deviceSerial, Date_info, Ip_prt_input, Probe_Ip, Printer_input, _dh.Drum_Photoconductor, _dh.Color_Black, Toner_Info, Serial_Ordem, CStr(_dh.Spl_Serial_Doc), Toner_Level_Value)

                'Developer - Cyan
                Toner_Info = CallByName(CallByName(CallByName(Snmp_Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 35), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                ' Developer readings use positions 35 to 42 in the same color order. Cyan
                ' developer is 35 and 36.
                Toner_Model = String.Empty
                Toner_Description = String.Empty
                ' The type becomes _dh.Developer for these four readings.
                Toner_Type = _dh.Developer
                Toner_Level_Value = CInt(CallByName(CallByName(CallByName(Snmp_Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 36), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Toner_Color = _dh.Color_Cyan
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Date_Sys & ResourceStrings.GetString(82438990) & Printer_input & ResourceStrings.GetString(82438990) & Serial_Ordem & ResourceStrings.GetString(82438990) &
                                 Toner_Info & ResourceStrings.GetString(82438990) & Toner_Model & ResourceStrings.GetString(82438990) & Toner_Description & ResourceStrings.GetString(82438990) & Toner_Type & ResourceStrings.GetString(82438990) &
                                 Toner_Level_Value & ResourceStrings.GetString(82438990) & Toner_Color)
                ' Saves the cyan developer reading. A non-numeric value at position 38 would stop
                ' the run after this row.
                SaveSupplyLevel(_deviceName, _deviceSerial, Date_info, Ip_prt_input, Probe_Ip, Printer_input, _dh.Developer, _dh.Color_Cyan, Toner_Info, Serial_Versao, CStr(_dh.Spl_Serial_Doc), Toner_Level_Value)

                'Developer - Magenta
                Toner_Info = CallByName(CallByName(CallByName(Snmp_Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 37), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                ' Magenta developer reads positions 37 and 38.
                Toner_Model = String.Empty
                Toner_Description = String.Empty
                Toner_Type = _dh.Developer
                Toner_Level_Value = CInt(CallByName(CallByName(CallByName(Snmp_Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 38), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Toner_Color = _dh.Color_Magenta
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Date_Sys & ResourceStrings.GetString(82438990) & Printer_input & ResourceStrings.GetString(82438990) & Serial_Ordem & ResourceStrings.GetString(82438990) &
                                 Toner_Info & ResourceStrings.GetString(82438990) & Toner_Model & ResourceStrings.GetString(82438990) & Toner_Description & ResourceStrings.GetString(82438990) & Toner_Type & ResourceStrings.GetString(82438990) &
                                 Toner_Level_Value & ResourceStrings.GetString(82438990) & Toner_Color)
                ' Saves the magenta developer reading before the yellow pair is read.
                SaveSupplyLevel(_deviceName, _deviceSerial, Date_info, Ip_prt_input, Probe_Ip, Printer_input, _dh.Developer, _dh.Color_Magenta, Toner_Info, Serial_Versao, CStr(_dh.Spl_Serial_Doc), Toner_Level_Value)

                'Developer - Yellow
                Toner_Info = CallByName(CallByName(CallByName(Snmp_Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 39), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                ' Yellow developer reads positions 39 and 40.
                Toner_Model = String.Empty
                Toner_Description = String.Empty
                Toner_Type = _dh.Developer
                Toner_Level_Value = CInt(CallByName(CallByName(CallByName(Snmp_Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 40), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Toner_Color = _dh.Color_Yellow
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Date_Sys & ResourceStrings.GetString(82438990) & Printer_input & ResourceStrings.GetString(82438990) & Serial_Ordem & ResourceStrings.GetString(82438990) &
                                 Toner_Info & ResourceStrings.GetString(82438990) & Toner_Model & ResourceStrings.GetString(82438990) & Toner_Description & ResourceStrings.GetString(82438990) & Toner_Type & ResourceStrings.GetString(82438990) &
                                 Toner_Level_Value & ResourceStrings.GetString(82438990) & Toner_Color)
                ' Saves the yellow developer reading before the black pair is read.
                SaveSupplyLevel(_deviceName, _deviceSerial, Date_info, Ip_prt_input, Probe_Ip, Printer_input, _dh.Developer, _dh.Color_Yellow, Toner_Info, Serial_Versao, CStr(_dh.Spl_Serial_Doc), Toner_Level_Value)

                'Developer - black
                Toner_Info = CallByName(CallByName(CallByName(Snmp_Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 41), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                ' Black developer reads positions 41 and 42.
                Toner_Model = String.Empty
                Toner_Description = String.Empty
                Toner_Type = _dh.Developer
                Toner_Level_Value = CInt(CallByName(CallByName(CallByName(Snmp_Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 42), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Toner_Color = _dh.Color_Black
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Date_Sys & ResourceStrings.GetString(82438990) & Printer_input & ResourceStrings.GetString(82438990) & Serial_Ordem & ResourceStrings.GetString(82438990) &
                                 Toner_Info & ResourceStrings.GetString(82438990) & Toner_Model & ResourceStrings.GetString(82438990) & Toner_Description & ResourceStrings.GetString(82438990) & Toner_Type & ResourceStrings.GetString(82438990) &
                                 Toner_Level_Value & ResourceStrings.GetString(82438990) & Toner_Color)
                ' The last developer reading. Only the waste toner pair remains.
                SaveSupplyLevel(_deviceName, _deviceSerial, Date_info, Ip_prt_input, Probe_Ip, Printer_input, _dh.Developer, _dh.Color_Black, Toner_Info, Serial_Ordem, CStr(_dh.Spl_Serial_Doc), Toner_Level_Value)

                'Waste Toner
                Toner_Info = CallByName(CallByName(CallByName(Snmp_Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 43), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                ' Waste toner is the single reading without a color set and uses the final pair,
                ' positions 43 and 44.
                Toner_Model = String.Empty
                Toner_Description = String.Empty
                Toner_Type = _dh.Waste_Toner
                Toner_Level_Value = CInt(CallByName(CallByName(CallByName(Snmp_Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 44), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                ' _dh.Color_Na fills the color column. The detail line keeps eleven fields and
                ' SaveSupplyLevel still receives a color argument.
                Toner_Color = _dh.Color_Na
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Date_Sys & ResourceStrings.GetString(82438990) & Printer_input & ResourceStrings.GetString(82438990) & Serial_Ordem & ResourceStrings.GetString(82438990) &
                                 Toner_Info & ResourceStrings.GetString(82438990) & Toner_Model & ResourceStrings.GetString(82438990) & Toner_Description & ResourceStrings.GetString(82438990) & Toner_Type & ResourceStrings.GetString(82438990) &
                                 Toner_Level_Value & ResourceStrings.GetString(82438990) & Toner_Color)
                ' The thirteenth and last save. After it, _detailLines holds thirteen rows for
                ' this printer.
                SaveSupplyLevel(_deviceName, _deviceSerial, Date_info, Ip_prt_input, Probe_Ip, Printer_input, _dh.Waste_Toner, _dh.Color_Na, Toner_Info, Serial_Ordem, CStr(_dh.Spl_Serial_Doc), Toner_Level_Value)

                ' Logged only when all thirteen readings are saved. If this message is missing
                ' from the trace, an exception interrupted the readings.
                _logger.TraceLog(Ip_printer, ResourceStrings.GetString(82342128))

            Catch ex As Exception

                ' Writes a five-line block: separator, message, printer address, exception
                ' message, separator. The three middle lines are stamped with a fresh DateTime.Now
                ' in Date_Sys's pattern, not the query's timestamp.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' This resource message marks a failure while reading the response. It differs
                ' from the one used by the SnmpException handler, so the two kinds of failure can
                ' be told apart in the log.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82345235))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ip_printer)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' Called right after each block is added, so the failure is written out before the
                ' method returns.
                GravaLogError()

            End Try

        Catch ex As SnmpException

            ' Handles SnmpException raised during setup, in Target.Request or in Target.Close.
            ' Exceptions thrown inside the inner Try never reach here, because its handler catches
            ' every Exception type.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' A different resource message from the inner handler, marking a failure of the SNMP
            ' exchange itself.
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82345675))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ip_printer)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' Writes the block out, as the inner handler does. The method then returns normally
            ' with _detailLines left empty.
            GravaLogError()

        End Try

    End Sub

End Class
