' Polls one printer over SNMP, turns the readings into separator-joined report and detail lines
' held in the class's shared lists, and passes values on to the class's supply-level, XML,
' inventory and alert routines. One batched Get fetches most values, which are then read back by
' their position in the reply. Further counters and 33 status values come from individual
' QueryValueInt calls. Both line lists are cleared first, so a poll leaves only this device's
' lines. Inner Try blocks isolate the counters, the toner section and the XML/inventory save,
' while the outer handler logs only SnmpException.
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Runs the whole poll for one address. The device name and serial written into every line are
    ''' read from the class fields _deviceName and _deviceSerial, not from the arguments. Only
    ''' SnmpException is caught at this level, so conversion or null errors raised outside the inner
    ''' Try blocks reach the caller.
    ''' </summary>
    Private Sub PollDevice11(ByVal ipz As String, ByVal comunity As String, ByVal versao As String, ByVal fast As Boolean)

        Try

            Dim NroSerie As String
            Dim Datahora As String
            ' Declared as Object, so the reply assigned by Request is read through late binding as
            ' oid.Pdu.VbList, whatever packet class it is.
            Dim oid As Object
            ' Despite its name, this holds the outgoing request PDU. Every value is read back from
            ' oid instead.
            Dim result As SnmpSharpNet.Pdu
            Dim txt As String
            Dim SerialCartucho As String
            Dim Toner As String
            Dim NivelToner As Integer
            Dim Color_Toner As String
            Dim Total_O As Integer
            Dim TipoSuprimento As String
            Dim Modelo As String
            Dim verStatus As String
            Dim TonerKit As String
            Dim Total_k As Integer
            Dim Parameters As SnmpSharpNet.AgentParameters
            Dim DataMedicao As String
            Dim Total_W As Integer
            Dim Pagina_16 As Integer
            Dim Pagina_8 As Integer

            Dim Community As OctetString

            ' AgentParameters takes the community as an OctetString, so the plain string argument
            ' is wrapped first.
            Community = New OctetString(comunity)

            ' Parameters carries the community and version for the batched Get only. Every
            ' QueryValueInt call below receives the raw comunity and versao strings instead.
            Parameters = New AgentParameters(Community)

            Dim DescriptionOID As String
            Dim NameOID As String

            ' These two OID strings are not added to the request list. They are passed unchanged
            ' to SaveInventoryReport at the end.
            DescriptionOID = ResourceStrings.GetString(82443000)
            NameOID = ResourceStrings.GetString(82437233)

            ' Datahora and DataMedicao format the clock in two different ways from two separate
            ' reads of DateTime.Now. Datahora goes into the report, detail and XML data, and
            ' DataMedicao goes only to SaveSupplyLevel.
            Datahora = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            DataMedicao = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            'LIMPAR TODAS AS INFORMAÇÕES DO ARRAY LIST
            _reportLines.Clear()
            ' Both lists are class fields shared with the save and report routines, so clearing
            ' them here makes each poll start empty. _errorLog is not cleared here.
            _detailLines.Clear()

            ' The argument is uppercased and trimmed, so case and surrounding spaces don't matter.
            ' A value matching none of the three resource strings leaves Parameters.Version as the
            ' constructor set it. A null versao throws NullReferenceException, which the outer
            ' Catch does not handle.
            Select Case versao.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    Parameters.Version = SnmpSharpNet.SnmpVersion.Ver1
                    oid = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    Parameters.Version = SnmpSharpNet.SnmpVersion.Ver2
                    oid = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    Parameters.Version = SnmpSharpNet.SnmpVersion.Ver3
                    oid = New SnmpV3Packet
            End Select


            Dim ip As New SnmpSharpNet.IpAddress(ipz)

            Dim Targety As New UdpTarget(ip, 161, 2000, 1)

            'Pass For IP With 161 port Number TimeOut Value 2000 And Retries Value 1

            result = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            ' The 33 OIDs below are read back by position: reply index 0 is this first entry and
            ' index 32 is the last. Inserting, removing or reordering an entry shifts every
            ' VbList(n) read further down.
            result.VbList.Add(ResourceStrings.GetString(82412720))
            result.VbList.Add(ResourceStrings.GetString(82326636))
            result.VbList.Add(ResourceStrings.GetString(82439209))
            result.VbList.Add(ResourceStrings.GetString(82436139))
            result.VbList.Add(ResourceStrings.GetString(82392063))
            result.VbList.Add(ResourceStrings.GetString(82326594))
            result.VbList.Add(ResourceStrings.GetString(82397990))
            result.VbList.Add(ResourceStrings.GetString(82326553))
            result.VbList.Add(ResourceStrings.GetString(82327039))
            result.VbList.Add(ResourceStrings.GetString(82326999))
            result.VbList.Add(ResourceStrings.GetString(82327372))
            result.VbList.Add(ResourceStrings.GetString(82326957))
            result.VbList.Add(ResourceStrings.GetString(82327332))
            result.VbList.Add(ResourceStrings.GetString(82331900))
            result.VbList.Add(ResourceStrings.GetString(82331858))
            result.VbList.Add(ResourceStrings.GetString(82439468))
            result.VbList.Add(ResourceStrings.GetString(82439425))
            result.VbList.Add(ResourceStrings.GetString(82439906))
            result.VbList.Add(ResourceStrings.GetString(82439879))
            result.VbList.Add(ResourceStrings.GetString(82439832))
            result.VbList.Add(ResourceStrings.GetString(82439805))
            result.VbList.Add(ResourceStrings.GetString(82439774))
            result.VbList.Add(ResourceStrings.GetString(82439731))
            result.VbList.Add(ResourceStrings.GetString(82439700))
            result.VbList.Add(ResourceStrings.GetString(82398913))
            result.VbList.Add(ResourceStrings.GetString(82402605))
            result.VbList.Add(ResourceStrings.GetString(82398855))
            result.VbList.Add(ResourceStrings.GetString(82331817))
            result.VbList.Add(ResourceStrings.GetString(82331777))
            result.VbList.Add(ResourceStrings.GetString(82331737))
            result.VbList.Add(ResourceStrings.GetString(82331697))
            result.VbList.Add(ResourceStrings.GetString(82331657))
            result.VbList.Add(ResourceStrings.GetString(82332129))

            Try
                ' After this call, oid holds the agent's reply. The Finally closes the UDP target
                ' even when Request throws, and none of the later QueryValueInt calls use this
                ' target.
                oid = Targety.Request(result, Parameters)
            Finally
                Targety.Close()
            End Try


            ' Indexes 0 to 2 give the model, a state string and the Page8 text, all kept as
            ' strings for SaveInventoryReport. verStatus is a fixed resource string, not a value
            ' read from the device.
            Modelo = oid.Pdu.VbList(0).Value.ToString
            verStatus = ResourceStrings.GetString(82326873)
            Dim Estado As String = oid.Pdu.VbList(1).Value.ToString
            Dim Page8 As String = oid.Pdu.VbList(2).Value.ToString
            TonerKit = String.Empty


            ' A value that matches none of the cases leaves TonerKit as String.Empty, and that
            ' empty string is what SaveInventoryReport receives.
            Select Case oid.Pdu.VbList(3).Value.ToString
                Case ResourceStrings.GetString(82437027)
                    TonerKit = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    TonerKit = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    TonerKit = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    TonerKit = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    TonerKit = ResourceStrings.GetString(82436943)
            End Select

            ' NroSerie is the serial reported by the device. It appears in every report and detail
            ' line and is passed to the events routine.
            NroSerie = oid.Pdu.VbList(4).Value.ToString
            ' Page16 stays as text for SaveInventoryReport. The integer Pagina_16 reported further
            ' down comes from a separate QueryValueInt call.
            Dim Page16 As String = oid.Pdu.VbList(5).Value.ToString

            ' Both counters strip every occurrence of one resource substring from the raw text
            ' before HexToString converts it. They stay strings and only reach
            ' SaveInventoryReport.
            Dim Contador_Hex_1 As String = HexToString(oid.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Contador_Hex_2 As String = HexToString(oid.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' CInt on indexes 8 to 13 throws InvalidCastException or OverflowException for
            ' non-numeric or out-of-range text. That is outside every inner Try and is not an
            ' SnmpException, so it leaves the method with nothing saved.
            Total_O = CInt(oid.Pdu.VbList(8).Value.ToString)
            Dim OID_CPB As Integer = CInt(oid.Pdu.VbList(9).Value.ToString)
            Dim OID_CCC As Integer = CInt(oid.Pdu.VbList(10).Value.ToString)
            Dim OID_CPC As Integer = CInt(oid.Pdu.VbList(11).Value.ToString)
            Dim Total_Up As Integer = CInt(oid.Pdu.VbList(12).Value.ToString)
            Dim OID_CCO As Integer = CInt(oid.Pdu.VbList(13).Value.ToString)

            ' Adds two integers, each read by its own QueryValueInt call with the same address,
            ' community and version.
            Dim Total_Scanner As Integer = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82333306)) + QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82326915))

            ' Total_k subtracts OID_CCC and Total_Up from Total_O, so Total_W on the next line
            ' equals OID_CCC + Total_Up. Example: Total_O 1000, OID_CCC 300 and Total_Up 50 give
            ' Total_k 650 and Total_W 350.
            Total_k = Total_O - (OID_CCC + Total_Up)
            Total_W = Total_O - Total_k

            Pagina_16 = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82332384))
            Pagina_8 = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82333139))

            ' Example: Pagina_16 500 and Pagina_8 200 give 300. A negative result is reported as
            ' it is.
            Dim Pagina_Diferenca As Integer = Pagina_16 - Pagina_8

            ' Every report line shares one prefix: device name, device serial, Datahora and
            ' NroSerie joined by the separator resource. A label resource and the value follow, so
            ' only the label differs between lines built at the same point.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82436922) & Total_O)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82443894) & Total_W)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82443870) & Total_k)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82437538) & OID_CPB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82437526) & OID_CPC)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82437499) & OID_CCO)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82437485) & Total_Scanner)
            ' Given the two assignments above, Total_k + Total_W equals Total_O whenever this line
            ' is reached. In the example, 650 + 350 gives 1000, the same value as the first line.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82443833) & (Total_k + Total_W))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82380239) & Pagina_16)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82380222) & Pagina_8)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82380196) & Pagina_Diferenca)

            ' All 36 integers start at zero. Only the three vContador values and the 33 status
            ' values are assigned below.
            Dim vEstadoImpressora_1, vEstadoImpressora_2, vEstadoImpressora_3, vEstadoImpressora_4, vEstadoImpressora_5, vEstadoImpressora_6, vEstadoImpressora_7, vEstadoImpressora_8, vEstadoImpressora_9, vEstadoImpressora_10, vEstadoImpressora_11, vEstadoImpressora_12, vEstadoImpressora_13, vEstadoImpressora_14, vEstadoImpressora_15, vEstadoImpressora_16, vEstadoImpressora_17, vEstadoImpressora_18, vEstadoImpressora_19, vEstadoImpressora_20, vEstadoImpressora_21, vEstadoImpressora_22, vEstadoImpressora_23, vEstadoImpressora_24, vEstadoImpressora_25, vEstadoImpressora_26, vEstadoImpressora_27, vEstadoImpressora_28, vEstadoImpressora_29, vEstadoImpressora_30, vEstadoImpressora_31, vEstadoImpressora_32, vEstadoImpressora_33, vContador_1, vContador_2, vContador_3 As Integer

            Try

                ' Each counter is the sum of two consecutive reply indexes (27+28, 29+30, 31+32).
                ' All three are computed before any line is added, so one unreadable value skips
                ' all three lines, and the empty Catch lets the poll continue without logging.
                vContador_1 = CInt(oid.Pdu.VbList(27).Value.ToString) + CInt(oid.Pdu.VbList(28).Value.ToString)
                vContador_2 = CInt(oid.Pdu.VbList(29).Value.ToString) + CInt(oid.Pdu.VbList(30).Value.ToString)
                vContador_3 = CInt(oid.Pdu.VbList(31).Value.ToString) + CInt(oid.Pdu.VbList(32).Value.ToString)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82332089) & vContador_1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82332069) & vContador_2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82332033) & vContador_3)

            Catch ex As Exception

            End Try

            ' The 33 status values are always queried, one QueryValueInt call each, even though
            ' the If below reports them only for one device name.
            vEstadoImpressora_1 = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82332660))
            vEstadoImpressora_2 = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82333388))
            vEstadoImpressora_3 = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82333428))
            vEstadoImpressora_4 = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82332620))
            vEstadoImpressora_5 = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82330033))
            vEstadoImpressora_6 = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82329993))
            vEstadoImpressora_7 = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82332580))
            vEstadoImpressora_8 = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82329953))
            vEstadoImpressora_9 = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82329913))
            vEstadoImpressora_10 = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82332540))
            vEstadoImpressora_11 = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82329873))
            vEstadoImpressora_12 = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82330345))
            vEstadoImpressora_13 = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82332500))
            vEstadoImpressora_14 = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82330305))
            vEstadoImpressora_15 = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82330265))
            vEstadoImpressora_16 = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82332460))
            vEstadoImpressora_17 = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82330225))
            vEstadoImpressora_18 = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82330185))
            vEstadoImpressora_19 = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82332420))
            vEstadoImpressora_20 = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82330145))
            vEstadoImpressora_21 = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82330617))
            vEstadoImpressora_22 = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82332892))
            vEstadoImpressora_23 = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82330577))
            vEstadoImpressora_24 = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82330537))
            vEstadoImpressora_25 = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82332852))
            vEstadoImpressora_26 = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82330497))
            vEstadoImpressora_27 = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82330456))
            vEstadoImpressora_28 = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82332815))
            vEstadoImpressora_29 = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82330419))
            vEstadoImpressora_30 = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82330378))
            vEstadoImpressora_31 = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82332774))
            vEstadoImpressora_32 = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82330853))
            vEstadoImpressora_33 = QueryValueInt(ipz, comunity, versao, ResourceStrings.GetString(82330812))

            ' String.Equals is an ordinal, case-sensitive comparison against one resource string.
            ' For any other device name, the 33 queried values are dropped.
            If _deviceName.Equals(ResourceStrings.GetString(82397102)) Then

                ' Each status line pairs its own label resource with one value, in the same order
                ' the values were queried.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82379870) & vEstadoImpressora_1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82380173) & vEstadoImpressora_2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82380147) & vEstadoImpressora_3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82349351) & vEstadoImpressora_4)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82330775) & vEstadoImpressora_5)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82330749) & vEstadoImpressora_6)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82395569) & vEstadoImpressora_7)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82330722) & vEstadoImpressora_8)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82330696) & vEstadoImpressora_9)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82392937) & vEstadoImpressora_10)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82330673) & vEstadoImpressora_11)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82330663) & vEstadoImpressora_12)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82332721) & vEstadoImpressora_13)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82330636) & vEstadoImpressora_14)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82331127) & vEstadoImpressora_15)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82317326) & vEstadoImpressora_16)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82323066) & vEstadoImpressora_17)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82323089) & vEstadoImpressora_18)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82395528) & vEstadoImpressora_19)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82331089) & vEstadoImpressora_20)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82331064) & vEstadoImpressora_21)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82377512) & vEstadoImpressora_22)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82323127) & vEstadoImpressora_23)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82323146) & vEstadoImpressora_24)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82323044) & vEstadoImpressora_25)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82322986) & vEstadoImpressora_26)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82323020) & vEstadoImpressora_27)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82330087) & vEstadoImpressora_28)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82331042) & vEstadoImpressora_29)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82331020) & vEstadoImpressora_30)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82330058) & vEstadoImpressora_31)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82330985) & vEstadoImpressora_32)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82330963) & vEstadoImpressora_33)

            End If

            ' All four cartridges share one Try, so the first failure stops the remaining colours.
            ' The detail lines and SaveSupplyLevel calls already made for earlier colours are kept.
            Try

                'Toner Cyan
                txt = oid.Pdu.VbList(15).Value.ToString
                ' SerialCartucho, Toner and the colour name come from _dh, not from the reply. The
                ' four colour blocks therefore differ only in their reply indexes and the _dh
                ' colour field.
                SerialCartucho = CStr(_dh.Spl_Serial_Doc)
                TipoSuprimento = ResourceStrings.GetString(82392178)
                Toner = _dh.Toner
                ' The level is current over maximum times 100, using Double division and then
                ' CInt's round-half-to-even. Example: index 17 = 45 and index 16 = 60 give 75, and
                ' 1 over 8 gives 12.5, which rounds to 12. A maximum of 0 yields infinity or NaN,
                ' CInt throws, and the Catch below ends the colour sequence.
                NivelToner = CInt(CInt(oid.Pdu.VbList(17).Value.ToString) / CInt(oid.Pdu.VbList(16).Value.ToString) * 100)
                Color_Toner = _dh.Color_Cyan
                ' Detail lines put the separator between every field, unlike the label-based
                ' report lines. They carry Total_O, the reply text at index 15 and the cartridge
                ' fields.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82438990) & Total_O & ResourceStrings.GetString(82438990) & txt & ResourceStrings.GetString(82438990) & SerialCartucho & ResourceStrings.GetString(82438990) & TipoSuprimento & ResourceStrings.GetString(82438990) & Toner & ResourceStrings.GetString(82438990) & NivelToner & ResourceStrings.GetString(82438990) & Color_Toner)
                ' SaveSupplyLevel receives DataMedicao instead of Datahora, and Total_k in its
                ' counter position.
                SaveSupplyLevel(_deviceName, _deviceSerial, DataMedicao, Modelo, verStatus, NroSerie, Toner, Color_Toner, txt, Total_k, SerialCartucho, NivelToner)

                'Toner Magenta
                txt = oid.Pdu.VbList(18).Value.ToString
                SerialCartucho = CStr(_dh.Spl_Serial_Doc)
                TipoSuprimento = ResourceStrings.GetString(82392178)
                Toner = _dh.Toner
                ' Magenta follows the cyan pattern, with text at index 18, maximum at 19 and
                ' current level at 20.
                NivelToner = CInt(CInt(oid.Pdu.VbList(20).Value.ToString) / CInt(oid.Pdu.VbList(19).Value.ToString) * 100)
                Color_Toner = _dh.Color_Magenta
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82438990) & Total_O & ResourceStrings.GetString(82438990) & txt & ResourceStrings.GetString(82438990) & SerialCartucho & ResourceStrings.GetString(82438990) & TipoSuprimento & ResourceStrings.GetString(82438990) & Toner & ResourceStrings.GetString(82438990) & NivelToner & ResourceStrings.GetString(82438990) & Color_Toner)
                SaveSupplyLevel(_deviceName, _deviceSerial, DataMedicao, Modelo, verStatus, NroSerie, Toner, Color_Toner, txt, Total_k, SerialCartucho, NivelToner)

                'Toner Yellow
                txt = oid.Pdu.VbList(21).Value.ToString
                SerialCartucho = CStr(_dh.Spl_Serial_Doc)
                TipoSuprimento = ResourceStrings.GetString(82392178)
                Toner = _dh.Toner
                ' Yellow uses index 21 for text, 22 for the maximum and 23 for the current level.
                NivelToner = CInt(CInt(oid.Pdu.VbList(23).Value.ToString) / CInt(oid.Pdu.VbList(22).Value.ToString) * 100)
                Color_Toner = _dh.Color_Yellow
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82438990) & Total_O & ResourceStrings.GetString(82438990) & txt & ResourceStrings.GetString(82438990) & SerialCartucho & ResourceStrings.GetString(82438990) & TipoSuprimento & ResourceStrings.GetString(82438990) & Toner & ResourceStrings.GetString(82438990) & NivelToner & ResourceStrings.GetString(82438990) & Color_Toner)
                SaveSupplyLevel(_deviceName, _deviceSerial, DataMedicao, Modelo, verStatus, NroSerie, Toner, Color_Toner, txt, Total_k, SerialCartucho, NivelToner)

                'Toner Black
                txt = oid.Pdu.VbList(24).Value.ToString
                SerialCartucho = CStr(_dh.Spl_Serial_Doc)
                TipoSuprimento = ResourceStrings.GetString(82392178)
                Toner = _dh.Toner
                ' Black uses index 24 for text, 25 for the maximum and 26 for the current level.
                NivelToner = CInt(CInt(oid.Pdu.VbList(26).Value.ToString) / CInt(oid.Pdu.VbList(25).Value.ToString) * 100)
                Color_Toner = _dh.Color_Black
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Datahora & ResourceStrings.GetString(82438990) & NroSerie & ResourceStrings.GetString(82438990) & Total_O & ResourceStrings.GetString(82438990) & txt & ResourceStrings.GetString(82438990) & SerialCartucho & ResourceStrings.GetString(82438990) & TipoSuprimento & ResourceStrings.GetString(82438990) & Toner & ResourceStrings.GetString(82438990) & NivelToner & ResourceStrings.GetString(82438990) & Color_Toner)
                ' This call passes Total_O in the counter position where the three colour calls
                ' above pass Total_k.
                SaveSupplyLevel(_deviceName, _deviceSerial, DataMedicao, Modelo, verStatus, NroSerie, Toner, Color_Toner, txt, Total_O, SerialCartucho, NivelToner)

            Catch ex As Exception
                ' The log entry is framed by the same resource line before and after. Between them
                ' are two lines stamped with the Datahora format, the second carrying the
                ' exception message, and GravaLogError runs after all four adds.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82332013))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alertas and Eventos are not declared in this method, so the results are stored
            ' outside it. These calls sit outside the inner Try blocks, so only an SnmpException
            ' from them is logged below, and anything else reaches the caller.
            Alertas = GetDeviceAlerts(ipz, comunity, versao)

            ' Unlike the call above, the events routine also receives NroSerie, the device name
            ' and serial, and Total_O.
            Eventos = _deviceEvents.GetDeviceAlerts(ipz, comunity, versao, NroSerie, _deviceName, _deviceSerial, Total_O)

            ' The XML write and SaveInventoryReport share one Try, so a failure in WriteXMLData also skips SaveInventoryReport. The
            ' report lines already built are left in place.
            Try

                ' WriteXMLData gets the same Datahora stamp as the report and detail lines, so all
                ' output from one poll shares a timestamp.
                WriteXMLData(ipz, comunity, versao, verStatus, Modelo, NroSerie, Datahora)
                ' Page16, Page8 and Estado are the raw reply strings from indexes 5, 2 and 1, not
                ' the Pagina_16 and Pagina_8 integers from QueryValueInt.
                SaveInventoryReport(_deviceName, _deviceSerial, Datahora, verStatus, Modelo, NroSerie, Page16, Page8, TonerKit, Contador_Hex_1, Contador_Hex_2, ipz, Estado, DescriptionOID, NameOID)

            Catch ex As Exception
                ' This block has the same framing as the toner block's log entry and differs only
                ' in its description resource.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException

            ' Reached for an SnmpException anywhere in the outer Try, such as a failed batched
            ' Get. The address is logged so the failing device can be found, and lines already
            ' added to _reportLines or _detailLines before the failure stay in place.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82332268))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipz)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try


    End Sub

End Class
