' Polls one device over SNMP and turns the reply into report lines, per-color supply records,
' alerts, an XML file and an inventory record. PollPrinterSnmp sends a single Get request carrying
' 33 OIDs, closes the socket, and then reads each reply value by position through late-bound
' CallByName chains; further counters come from separate QueryValueInt calls. Results build up in
' the class-level _reportLines and _detailLines lists, which are cleared at the start of every
' poll, while four supply blocks pass each color to SaveSupplyLevel. Errors are appended to
' _errorLog and written by GravaLogError, and separate handlers let a supply or output failure be
' logged without aborting the steps that follow it.
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Collects everything known about the device at IP in one pass, using Comunidade as the SNMP
    ''' community and verSNMP to pick the protocol version. It returns nothing; its results are the
    ''' lines left in _reportLines and _detailLines, the values assigned to Alertas and Eventos, and
    ''' the calls to SaveSupplyLevel, WriteXMLData and SaveInventoryReport. Because both lists are
    ''' cleared on entry, callers must consume them after this call and before polling the next
    ''' device.
    ''' </summary>
    Private Sub PollPrinterSnmp(ByVal IP As String, ByVal Comunidade As String, ByVal verSNMP As String, ByVal BaseRemota As Boolean)

        ' The handler for this Try catches only SnmpException. Any other exception raised outside
        ' the inner Try blocks leaves the method without being logged here, and the output steps
        ' are skipped. Examples are a failed CInt on a counter or a failed CallByName lookup.
        Try
            Dim Serial_Number As String
            Dim myDate As String
            ' Declared as Object so it can hold whichever packet type the version switch creates,
            ' and later the value returned by target.Request. Every later read goes through
            ' CallByName, so member names are resolved at run time rather than checked by the
            ' compiler.
            Dim SnmpResult As Object
            Dim pdu1 As Pdu
            Dim Toner_Value As String
            Dim Tipo_De_Unidade_De_Toner As String
            Dim Monocromatico As String
            Dim Tamanho_Maximo_Porcent As Integer
            Dim Cor_Do_Toner As String
            Dim Total_Pages_Count As Integer
            Dim Monocromatico_Preparacao As String
            Dim Model As String
            Dim Fabricante As String
            Dim Status_Text As String
            Dim Counter_Restante As Integer
            Dim Status_Code As String
            Dim Agent_Parameters As AgentParameters
            Dim DataHoraAtual As String
            Dim Counter_Calculado As Integer
            Dim Multifuncionais_PB As Integer
            Dim Multifuncional_Mono As Integer

            ' The community text is wrapped in an OctetString and used to build the
            ' AgentParameters. The protocol version is not known yet; it is set on
            ' Agent_Parameters by the Select Case below, before the request is sent.
            Dim communityString As New OctetString(Comunidade)
            Agent_Parameters = New AgentParameters(communityString)

            ' Both version strings are only carried through to SaveInventoryReport at the end;
            ' nothing else in the poll reads them.
            Dim Versao_Lib As String = ResourceStrings.GetString(82443000)
            Dim Versao_SNMP As String = ResourceStrings.GetString(82437233)
            ' Two separate DateTime.Now reads in two formats. myDate goes into every report line,
            ' every detail line, WriteXMLData and SaveInventoryReport, while DataHoraAtual is used
            ' only for SaveSupplyLevel. The error handlers call DateTime.Now again, so their
            ' timestamps show when the failure happened.
            myDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            DataHoraAtual = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Both lists are emptied before any network traffic. If the request below throws an
            ' SnmpException, they stay empty rather than holding the previous device's lines.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The input is upper-cased and trimmed before matching, so differences in letter case
            ' or surrounding spaces in verSNMP still select the same branch. If no case matches,
            ' Agent_Parameters keeps the version it was constructed with, and the request is sent
            ' with that.
            Select Case verSNMP.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    Agent_Parameters.Version = SnmpVersion.Ver1
                    SnmpResult = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    Agent_Parameters.Version = SnmpVersion.Ver2
                    SnmpResult = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    Agent_Parameters.Version = SnmpVersion.Ver3
                    SnmpResult = New SnmpV3Packet
            End Select

            ' The string is parsed into an SnmpSharpNet IpAddress and converted to
            ' System.Net.IPAddress for the UdpTarget. The target uses UDP port 161, a 2000 ms
            ' timeout and one retry, so an unreachable device costs a few seconds before the
            ' request fails.
            Dim ipAddr As New IpAddress(IP)
            Dim target As New UdpTarget(CType(ipAddr, System.Net.IPAddress), 161, 2000, 1)
            ' A single Get PDU carries all 33 OIDs so the core values arrive in one round trip.
            ' The reads below address the reply by position, from index 0 to 32, one index per
            ' entry added here. Inserting, removing or reordering an entry therefore shifts every
            ' index used later in this method, and those indices must be updated together.
            pdu1 = New Pdu(PduType.Get)
            pdu1.VbList.Add(ResourceStrings.GetString(82412720))
            pdu1.VbList.Add(ResourceStrings.GetString(82326636))
            pdu1.VbList.Add(ResourceStrings.GetString(82439209))
            pdu1.VbList.Add(ResourceStrings.GetString(82436139))
            pdu1.VbList.Add(ResourceStrings.GetString(82392063))
            pdu1.VbList.Add(ResourceStrings.GetString(82326594))
            pdu1.VbList.Add(ResourceStrings.GetString(82397990))
            pdu1.VbList.Add(ResourceStrings.GetString(82326553))
            pdu1.VbList.Add(ResourceStrings.GetString(82327039))
            pdu1.VbList.Add(ResourceStrings.GetString(82326999))
            pdu1.VbList.Add(ResourceStrings.GetString(82327372))
            pdu1.VbList.Add(ResourceStrings.GetString(82326957))
            pdu1.VbList.Add(ResourceStrings.GetString(82327332))
            pdu1.VbList.Add(ResourceStrings.GetString(82331900))
            pdu1.VbList.Add(ResourceStrings.GetString(82331858))
            pdu1.VbList.Add(ResourceStrings.GetString(82439468))
            pdu1.VbList.Add(ResourceStrings.GetString(82439425))
            pdu1.VbList.Add(ResourceStrings.GetString(82439906))
            pdu1.VbList.Add(ResourceStrings.GetString(82439879))
            pdu1.VbList.Add(ResourceStrings.GetString(82439832))
            pdu1.VbList.Add(ResourceStrings.GetString(82439805))
            pdu1.VbList.Add(ResourceStrings.GetString(82439774))
            pdu1.VbList.Add(ResourceStrings.GetString(82439731))
            pdu1.VbList.Add(ResourceStrings.GetString(82439700))
            pdu1.VbList.Add(ResourceStrings.GetString(82398913))
            pdu1.VbList.Add(ResourceStrings.GetString(82402605))
            pdu1.VbList.Add(ResourceStrings.GetString(82398855))
            pdu1.VbList.Add(ResourceStrings.GetString(82331817))
            pdu1.VbList.Add(ResourceStrings.GetString(82331777))
            pdu1.VbList.Add(ResourceStrings.GetString(82331737))
            pdu1.VbList.Add(ResourceStrings.GetString(82331697))
            pdu1.VbList.Add(ResourceStrings.GetString(82331657))
            pdu1.VbList.Add(ResourceStrings.GetString(82332129))
            ' The Finally closes the UDP target whether Request succeeds or throws. An
            ' SnmpException from the request still reaches the outer handler after the socket is
            ' closed.
            Try
                ' The reply replaces the packet object created by the version switch. From here
                ' on, every value is read from this in-memory result; the QueryValueInt calls
                ' further down do not use this target.
                SnmpResult = target.Request(pdu1, Agent_Parameters)
            Finally
                target.Close()
            End Try

            Model = CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' The manufacturer is a fixed resource string rather than a value from the reply, so
            ' every device polled here reports the same manufacturer.
            Fabricante = ResourceStrings.GetString(82326873)
            Dim Descricao As String = CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim MPS_Value As String = CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Status_Text starts empty, so a Status_Code that matches none of the five cases below
            ' is reported to SaveInventoryReport as an empty string rather than failing.
            Status_Text = String.Empty
            Status_Code = CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' This is an exact string comparison of the raw reply text against five resource
            ' values; each match selects its paired display text.
            Select Case Status_Code
                Case ResourceStrings.GetString(82437027)
                    Status_Text = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Status_Text = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Status_Text = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Status_Text = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Status_Text = ResourceStrings.GetString(82436943)
            End Select

            ' The serial number read here is repeated in every report and detail line, and it is
            ' also passed to the events, XML, inventory and supply calls.
            Serial_Number = CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim MPSLock_Value As String = CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' The raw reply text has every occurrence of one resource substring removed before
            ' HexToString converts it. The firmware value on the next line goes through the same
            ' steps.
            Dim Hardware_Version_Value As String = HexToString(CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Firmware_Version_Value As String = HexToString(CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' These six counters are converted with CInt. Text that is not numeric, or a number
            ' outside the Int32 range, throws a non-SNMP exception that escapes the method before
            ' any report line is added.
            Total_Pages_Count = CInt(CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim Counter_A4_Total As Integer = CInt(CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim Counter_A3_Monochrome As Integer = CInt(CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim Counter_A3_Color As Integer = CInt(CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim Counter_A4_Monochrome As Integer = CInt(CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim Counter_A4_Color As Integer = CInt(CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            ' These values come from QueryValueInt rather than from SnmpResult, each called with
            ' the same address, community and version plus its own resource key. Impressoras_PB is
            ' the sum of two such results.
            Dim Impressoras_PB As Integer = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82333306)) + QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82326915))
            ' Counter_Restante is the total minus the two monochrome counters. For example, a
            ' total of 1000 with 100 A3 mono and 500 A4 mono gives 1000 - 600 = 400.
            Counter_Restante = Total_Pages_Count - (Counter_A3_Monochrome + Counter_A4_Monochrome)
            ' Subtracting the remainder from the total again leaves just the monochrome sum. With
            ' the numbers above, 1000 - 400 = 600, which is A3 mono plus A4 mono.
            Counter_Calculado = Total_Pages_Count - Counter_Restante
            Multifuncionais_PB = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82332384))
            Multifuncional_Mono = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82333139))

            ' This value is derived from two QueryValueInt results. For example, 800 - 300 = 500.
            ' A second result larger than the first gives a negative value, which is reported as
            ' it is.
            Dim Counter_A4_Monochrome_Final As Integer = Multifuncionais_PB - Multifuncional_Mono

            ' Each report line has the same prefix: device name, device serial, date and polled
            ' serial number, joined by the separator resource 82438990. A per-metric label
            ' resource follows, then the value, so only the label and value differ from line to
            ' line. The order of these Add calls is the order of the lines in the report.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82436922) & Total_Pages_Count)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82443894) & Counter_Calculado)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82443870) & Counter_Restante)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82437538) & Counter_A4_Total)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82437526) & Counter_A3_Color)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82437499) & Counter_A4_Color)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82437485) & Impressoras_PB)
            ' Counter_Restante plus Counter_Calculado always equals Total_Pages_Count, given how
            ' the two are derived above. With the earlier example, 400 + 600 = 1000.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82443833) & (Counter_Restante + Counter_Calculado))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82380239) & Multifuncionais_PB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82380222) & Multifuncional_Mono)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82380196) & Counter_A4_Monochrome_Final)

            ' Each of these three totals adds two consecutive reply entries (27+28, 29+30 and
            ' 31+32). All six reads happen before any Add, so if one fails, none of the three
            ' lines is added. The exception is discarded, and the poll continues with the next
            ' step.
            Try
                Dim Contador_Preto As Integer = CInt(CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 27), ResourceStrings.GetString(82414521), CallType.Get).ToString()) + CInt(CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 28), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Dim Contador_Colorido As Integer = CInt(CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 29), ResourceStrings.GetString(82414521), CallType.Get).ToString()) + CInt(CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 30), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Dim Contador_de_Folhas As Integer = CInt(CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 31), ResourceStrings.GetString(82414521), CallType.Get).ToString()) + CInt(CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 32), ResourceStrings.GetString(82414521), CallType.Get).ToString())

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82332089) & Contador_Preto)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82332069) & Contador_Colorido)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82332033) & Contador_de_Folhas)

            Catch ex As Exception
            End Try

            ' All 33 values are fetched with separate QueryValueInt calls whatever the device name
            ' is. They reach the report only if the name check below matches.
            Dim PCPB_01 As Integer = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82332660))
            Dim PCPB_02 As Integer = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82333388))
            Dim PCPB_03 As Integer = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82333428))
            Dim PCPB_04 As Integer = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82332620))
            Dim PCPB_05 As Integer = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82330033))
            Dim PCPB_06 As Integer = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82329993))
            Dim PCPB_07 As Integer = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82332580))
            Dim PCPB_08 As Integer = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82329953))
            Dim PCPB_09 As Integer = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82329913))
            Dim PCPB_10 As Integer = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82332540))
            Dim PCPB_11 As Integer = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82329873))
            Dim PCPB_12 As Integer = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82330345))
            Dim PCPB_13 As Integer = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82332500))
            Dim PCPB_14 As Integer = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82330305))
            Dim PCPB_15 As Integer = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82330265))
            Dim PCPB_16 As Integer = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82332460))
            Dim PCPB_17 As Integer = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82330225))
            Dim PCPB_18 As Integer = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82330185))
            Dim PCPB_19 As Integer = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82332420))
            Dim PCPB_20 As Integer = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82330145))
            Dim PCPB_21 As Integer = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82330617))
            Dim PCPB_22 As Integer = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82332892))
            Dim PCPB_23 As Integer = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82330577))
            Dim PCPB_24 As Integer = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82330537))
            Dim PCPB_25 As Integer = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82332852))
            Dim PCPB_26 As Integer = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82330497))
            Dim PCPB_27 As Integer = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82330456))
            Dim PCPB_28 As Integer = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82332815))
            Dim PCPB_29 As Integer = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82330419))
            Dim PCPB_30 As Integer = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82330378))
            Dim PCPB_31 As Integer = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82332774))
            Dim PCPB_32 As Integer = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82330853))
            Dim PCPB_33 As Integer = QueryValueInt(IP, Comunidade, verSNMP, ResourceStrings.GetString(82330812))

            ' String.Equals with no comparison argument is ordinal and case-sensitive, so
            ' _deviceName must match the resource text exactly for these 33 extra lines to be
            ' added.
            If _deviceName.Equals(ResourceStrings.GetString(82397102)) Then
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82379870) & PCPB_01)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82380173) & PCPB_02)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82380147) & PCPB_03)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82349351) & PCPB_04)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82330775) & PCPB_05)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82330749) & PCPB_06)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82395569) & PCPB_07)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82330722) & PCPB_08)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82330696) & PCPB_09)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82392937) & PCPB_10)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82330673) & PCPB_11)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82330663) & PCPB_12)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82332721) & PCPB_13)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82330636) & PCPB_14)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82331127) & PCPB_15)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82317326) & PCPB_16)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82323066) & PCPB_17)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82323089) & PCPB_18)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82395528) & PCPB_19)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82331089) & PCPB_20)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82331064) & PCPB_21)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82377512) & PCPB_22)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82323127) & PCPB_23)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82323146) & PCPB_24)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82323044) & PCPB_25)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82322986) & PCPB_26)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82323020) & PCPB_27)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82330087) & PCPB_28)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82331042) & PCPB_29)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82331020) & PCPB_30)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82330058) & PCPB_31)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82330985) & PCPB_32)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82330963) & PCPB_33)
            End If

            ' Four supply blocks follow in a fixed order: cyan, magenta, yellow, then black. Each
            ' block reads three consecutive reply entries (15–17, 18–20, 21–23, 24–26), adds one
            ' detail line and calls SaveSupplyLevel. If any block throws, the later blocks are
            ' skipped, but earlier colors keep their detail lines and saved records.
            Try
                Dim Capacidade_Maxima As Integer
                Dim Nivel_Atual_De_Toner As Integer

                ' In each block, the first index of the triplet is kept as raw text. The second
                ' index is used as the capacity and the third as the current level.
                Toner_Value = CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                ' The unit type and the mono value come from _dh, and the preparation text from a
                ' fixed resource. They are reassigned to the same sources in every block, so all
                ' four colors get identical values in these fields.
                Tipo_De_Unidade_De_Toner = CStr(_dh.Spl_Serial_Doc)
                Monocromatico_Preparacao = ResourceStrings.GetString(82392178)
                Monocromatico = _dh.Toner
                Nivel_Atual_De_Toner = CInt(CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Capacidade_Maxima = CInt(CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                ' The level is divided by the capacity using floating-point "/", multiplied by
                ' 100, and rounded by CInt to the nearest integer, with halves going to the even
                ' neighbour. For example, 150 / 200 * 100 = 75 and 45 / 200 * 100 = 22.5, which
                ' becomes 22. A capacity of zero gives an infinite or NaN result, which CInt
                ' rejects with an exception. That exception lands in the Catch below and stops the
                ' remaining colors.
                Tamanho_Maximo_Porcent = CInt(CInt(CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                Cor_Do_Toner = _dh.Color_Cyan

                ' The detail line joins, with the same separator as the report lines: device name,
                ' serial, date, polled serial number, total pages, raw supply value, unit type,
                ' preparation text, mono value, percentage and color. Anything that reads these
                ' lines depends on this field order.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82438990) & Total_Pages_Count & ResourceStrings.GetString(82438990) & Toner_Value & ResourceStrings.GetString(82438990) & Tipo_De_Unidade_De_Toner &
                                 ResourceStrings.GetString(82438990) & Monocromatico_Preparacao & ResourceStrings.GetString(82438990) & Monocromatico & ResourceStrings.GetString(82438990) & Tamanho_Maximo_Porcent & ResourceStrings.GetString(82438990) & Cor_Do_Toner)
                ' Persists this color's supply level. It is stamped with DataHoraAtual rather than
                ' myDate and passes Counter_Restante as the counter argument.
                SaveSupplyLevel(_deviceName, _deviceSerial, DataHoraAtual, Model, Fabricante, Serial_Number, Monocromatico, Cor_Do_Toner, Toner_Value, Counter_Restante, Tipo_De_Unidade_De_Toner, Tamanho_Maximo_Porcent)

                ' The magenta block repeats the cyan steps on reply entries 18 to 20.
                Toner_Value = CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                Tipo_De_Unidade_De_Toner = CStr(_dh.Spl_Serial_Doc)
                Monocromatico_Preparacao = ResourceStrings.GetString(82392178)
                Monocromatico = _dh.Toner
                Nivel_Atual_De_Toner = CInt(CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 20), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Capacidade_Maxima = CInt(CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Tamanho_Maximo_Porcent = CInt(CInt(CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 20), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                Cor_Do_Toner = _dh.Color_Magenta

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82438990) & Total_Pages_Count & ResourceStrings.GetString(82438990) & Toner_Value & ResourceStrings.GetString(82438990) & Tipo_De_Unidade_De_Toner &
                                 ResourceStrings.GetString(82438990) & Monocromatico_Preparacao & ResourceStrings.GetString(82438990) & Monocromatico & ResourceStrings.GetString(82438990) & Tamanho_Maximo_Porcent & ResourceStrings.GetString(82438990) & Cor_Do_Toner)
                SaveSupplyLevel(_deviceName, _deviceSerial, DataHoraAtual, Model, Fabricante, Serial_Number, Monocromatico, Cor_Do_Toner, Toner_Value, Counter_Restante, Tipo_De_Unidade_De_Toner, Tamanho_Maximo_Porcent)

                ' The yellow block repeats the same steps on reply entries 21 to 23.
                Toner_Value = CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 21), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                Tipo_De_Unidade_De_Toner = CStr(_dh.Spl_Serial_Doc)
                Monocromatico_Preparacao = ResourceStrings.GetString(82392178)
                Monocromatico = _dh.Toner
                Nivel_Atual_De_Toner = CInt(CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 23), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Capacidade_Maxima = CInt(CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 22), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Tamanho_Maximo_Porcent = CInt(CInt(CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 23), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 22), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                Cor_Do_Toner = _dh.Color_Yellow

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82438990) & Total_Pages_Count & ResourceStrings.GetString(82438990) & Toner_Value & ResourceStrings.GetString(82438990) & Tipo_De_Unidade_De_Toner &
                                 ResourceStrings.GetString(82438990) & Monocromatico_Preparacao & ResourceStrings.GetString(82438990) & Monocromatico & ResourceStrings.GetString(82438990) & Tamanho_Maximo_Porcent & ResourceStrings.GetString(82438990) & Cor_Do_Toner)
                SaveSupplyLevel(_deviceName, _deviceSerial, DataHoraAtual, Model, Fabricante, Serial_Number, Monocromatico, Cor_Do_Toner, Toner_Value, Counter_Restante, Tipo_De_Unidade_De_Toner, Tamanho_Maximo_Porcent)

                ' The black block repeats the same steps on reply entries 24 to 26.
                Toner_Value = CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 24), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                Tipo_De_Unidade_De_Toner = CStr(_dh.Spl_Serial_Doc)
                Monocromatico_Preparacao = ResourceStrings.GetString(82392178)
                Monocromatico = _dh.Toner
                Nivel_Atual_De_Toner = CInt(CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 26), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Capacidade_Maxima = CInt(CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 25), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Tamanho_Maximo_Porcent = CInt(CInt(CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 26), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(SnmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 25), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                Cor_Do_Toner = _dh.Color_Black

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82438990) & Total_Pages_Count & ResourceStrings.GetString(82438990) & Toner_Value & ResourceStrings.GetString(82438990) & Tipo_De_Unidade_De_Toner &
                                 ResourceStrings.GetString(82438990) & Monocromatico_Preparacao & ResourceStrings.GetString(82438990) & Monocromatico & ResourceStrings.GetString(82438990) & Tamanho_Maximo_Porcent & ResourceStrings.GetString(82438990) & Cor_Do_Toner)
                SaveSupplyLevel(_deviceName, _deviceSerial, DataHoraAtual, Model, Fabricante, Serial_Number, Monocromatico, Cor_Do_Toner, Toner_Value, Total_Pages_Count, Tipo_De_Unidade_De_Toner, Tamanho_Maximo_Porcent)

            Catch ex As Exception
                ' Each error entry is written as a delimiter line, a timestamped message, a
                ' timestamped line with the exception text, and a closing delimiter. GravaLogError
                ' is called right after, so the entry is written before the poll continues to
                ' alerts and output.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82332013))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' The alert and event lookups run after the supply step whether or not it failed.
            ' Eventos also receives the polled serial number, the device name and serial, and
            ' Total_Pages_Count.
            Alertas = GetDeviceAlerts(IP, Comunidade, verSNMP)
            Eventos = _deviceEvents.GetDeviceAlerts(IP, Comunidade, verSNMP, Serial_Number, _deviceName, _deviceSerial, Total_Pages_Count)

            Try
                ' XML is written before the inventory record. If WriteXMLData throws,
                ' SaveInventoryReport is skipped and only the log entry below is made.
                WriteXMLData(IP, Comunidade, verSNMP, Fabricante, Model, Serial_Number, myDate)
                ' The inventory record gathers values read earlier in the poll: the MPS and lock
                ' values, the mapped status text, the decoded hardware and firmware versions, the
                ' description and the two version strings. The supply and counter values are not
                ' included.
                SaveInventoryReport(_deviceName, _deviceSerial, myDate, Fabricante, Model, Serial_Number, MPSLock_Value,
                          MPS_Value, Status_Text, Hardware_Version_Value, Firmware_Version_Value, IP,
                          Descricao, Versao_Lib, Versao_SNMP)

            Catch ex As Exception
                ' Uses the same four-line pattern as the supply handler but with a different
                ' message resource. Because this is the last step, logging here ends the poll
                ' normally.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException

            ' This handler is reached when the SNMP request or any other SnmpSharpNet call raises
            ' SnmpException. Unlike the inner handlers, it also logs the device IP so the
            ' unreachable or failing address can be identified. Both lists are left as they were:
            ' empty if the request itself failed.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82332268))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' After logging, the method returns without calling the alert, XML or inventory steps
            ' for this device.
            GravaLogError()

        End Try

    End Sub

End Class
