' Polls a device over SNMP and turns the answers into report lines, consumable records, an XML
' file and an inventory record, in a full form and a basic form. Both methods clear the shared
' _reportLines and _detailLines lists and send one multi-OID Get, where the position of each
' answer fixes what it means. They then issue single-value queries through QueryValueInt and
' per-part queries through QueryTonerLevels. Each report line carries device name, serial, one
' timestamp captured at the start and the location text, followed by a label and a value.
' WriteXMLData and then SaveInventoryReport close the poll inside their own Try. Each caught
' failure is written to _errorLog as a separator-bounded block before GravaLogError is called.
Partial Public Class GetData

    ''' <summary>
    ''' This is the full poll. One Get request reads identity and status, then separate counter
    ''' queries follow. It writes report lines, every colour of toner, drum and developer, four
    ''' other supplies, both alert sources, the XML file and SaveInventoryReport. Only SnmpException is caught at
    ''' this level.
    ''' </summary>
    Private Sub ReadSnmpStatus(ByVal Address As String, ByVal communitystring As String, ByVal commversion As String, ByVal bPing As Boolean)

        ' The outer Try spans the whole poll. An SnmpException from the first Get, or from any
        ' called method that lets one escape, lands in the Catch at the end. The inner Try near
        ' the end handles the XML and inventory steps separately.
        Try

            'Aqui verifico o termo SNMP informado pelo usuário para realizar leitura
            '********************************************************
            Dim objOctSnmp As New SnmpSharpNet.OctetString(communitystring)
            ' The community string travels inside these agent parameters; only their Version is
            ' set below, by the Select on commversion.
            Dim Credential As New SnmpSharpNet.AgentParameters(objOctSnmp)

            ' These two values are only handed to SaveInventoryReport as its last two arguments;
            ' ReadBasicSnmpStatus reads different resource entries for the same slots.
            Dim NButtonNew As String = ResourceStrings.GetString(82443000)
            Dim NEnviados As String = ResourceStrings.GetString(82437233)

            ' Both timestamps are taken once, before any request, so every report line of this
            ' poll carries the same DataHoraData even though the queries below take time.
            ' DataHoraDataDB, in a second format, goes only to QueryTonerLevels.
            Dim DataHoraData As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim DataHoraDataDB As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Cleared before the first request, so a poll whose Get fails leaves both lists empty
            ' instead of holding the previous device's lines.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Declared As Object, so the Pdu and VbList accesses further down are bound at run
            ' time. The packet built in each case is replaced by whatever target.Request returns,
            ' so only Credential.Version carries forward from this Select.
            Dim CPacket As Object

            'Creating Credentials for our request
            Select Case commversion.ToUpper.Trim
                ' Upper-casing and trimming commversion lets differently cased or padded input
                ' match these three resource strings; input that matches none leaves
                ' Credential.Version unassigned here.
                Case ResourceStrings.GetString(82414588)
                    Credential.Version = SnmpSharpNet.SnmpVersion.Ver1
                    'SNMPV1
                    CPacket = New SnmpSharpNet.SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    Credential.Version = SnmpSharpNet.SnmpVersion.Ver2
                    'SNMPV2
                    CPacket = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    Credential.Version = SnmpSharpNet.SnmpVersion.Ver3
                    'SNMPV3
                    CPacket = New SnmpSharpNet.SnmpV3Packet
            End Select

            ' The same Address string is also passed to every QueryValueInt, QueryTonerLevels and
            ' alert call further down.
            Dim ip As New SnmpSharpNet.IpAddress(Address)
            Dim target As New SnmpSharpNet.UdpTarget(ip, 161, 2000, 1) ' 161 = > SNMP port , 2 seconds timeout , 1 = > retries

            'Pdu class used for all requests
            Dim pdu As New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            ' The order of these eight Add calls fixes the VbList indices read after the request:
            ' 0 gives IcaoV, 1 Local, 2 FIdV, 3 FStateV, 4 the code mapped to locationX, 5
            ' TotalPaginas, and 6 and 7 the two values run through HexToString. Inserting or
            ' moving an OID shifts all of these.
            pdu.VbList.Add(ResourceStrings.GetString(82401073))
            pdu.VbList.Add(ResourceStrings.GetString(82392063))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82408234))
            pdu.VbList.Add(ResourceStrings.GetString(82436187))
            pdu.VbList.Add(ResourceStrings.GetString(82436163))

            'Make SNMP request
            Try
                ' The returned packet replaces CPacket; its Pdu.VbList holds the answers in
                ' request order.
                CPacket = target.Request(pdu, Credential)
            Finally
                ' Finally closes the UDP target whether the request succeeded or threw, before any
                ' response value is read.
                target.Close()
            End Try

            ' Icao1 is a fixed resource value, not read from the device; it travels with IcaoV
            ' into every QueryTonerLevels call, WriteXMLData and SaveInventoryReport.
            Dim Icao1 As String = ResourceStrings.GetString(82408263)
            Dim IcaoV As String = CPacket.Pdu.VbList(0).Value.ToString()

            ' Nothing in this method assigns ipAddress, so SaveInventoryReport always receives an empty string
            ' in that slot.
            Dim ipAddress As String = String.Empty

            ' Read out of index order: FStateV comes from index 3, FIdV from 2 and Local from 1.
            ' Local is also the fourth field of every report line.
            Dim FStateV As String = CPacket.Pdu.VbList(3).Value.ToString()
            Dim FIdV As String = CPacket.Pdu.VbList(2).Value.ToString()
            Dim Local As String = CPacket.Pdu.VbList(1).Value.ToString()

            ' CInt parses the text at index 5. The result is the base for the sheet split below
            ' and goes to every QueryTonerLevels call and to _deviceEvents. Non-numeric text makes
            ' CInt throw InvalidCastException, which is not an SnmpException and so is not caught
            ' in this method.
            Dim TotalPaginas As Integer = CInt(CPacket.Pdu.VbList(5).Value.ToString())

            ' The same three resource strings are stripped from the raw text before HexToString
            ' converts what remains, and index 7 gets identical treatment on the next statement.
            ' DateTimeVrboid ends up in the 11th SaveInventoryReport slot and DateTimeVrb in the
            ' 10th.
            Dim DateTimeVrboid As String = HexToString(CPacket.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim DateTimeVrb As String = HexToString(CPacket.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim locationX As String = String.Empty

            ' If the device value matches none of the cases, locationX stays empty and is
            ' passed to SaveInventoryReport that way.
            Select Case CPacket.Pdu.VbList(4).Value.ToString()

                ' Each of the five cases maps one device code to one resource text. Select Case
                ' takes the first case that matches. ReadBasicSnmpStatus uses the same five pairs
                ' on its index 3.
                Case ResourceStrings.GetString(82437027)

                    locationX = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)

                    locationX = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)

                    locationX = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)

                    locationX = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)

                    locationX = ResourceStrings.GetString(82436943)

            End Select

            ' Every report line has the same shape: device name, serial and DataHoraData joined by
            ' one shared resource separator, then Local, then a label string and the value. This
            ' first line carries the raw TotalPaginas, and ReadBasicSnmpStatus writes it with the
            ' same label.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraData & ResourceStrings.GetString(82438990) & Local & ResourceStrings.GetString(82436922) & CStr(TotalPaginas))

            ' All twelve counters are overwritten by query results before any report line reads
            ' them.
            Dim PagesTotal As Integer = 0
            Dim PagesSimplex As Integer = 0
            Dim PagesDuplex As Integer = 0
            Dim ServiceRecommendation As Integer = 0
            Dim FolhasDuplex As Integer = 0
            Dim FolhasSimplex As Integer = 0
            Dim gravaPagesDuplex As Integer = 0
            Dim gravaPaginas As Integer = 0
            Dim gravaPagesSimplex As Integer = 0
            Dim FeedErrors As Integer = 0
            Dim gravaFeedPage As Integer = 0
            Dim gravaFeedErrors As Integer = 0

            ' Seventeen QueryValueInt calls follow on this path, each with the same address,
            ' community and version and its own resource key. Here two counters are summed as
            ' simplex sheets, and duplex sheets are what remains of TotalPaginas. With
            ' TotalPaginas 1000 and counters 600 and 100, FolhasSimplex is 700 and FolhasDuplex
            ' 300. Counters summing 1100 would give FolhasDuplex −100.
            FolhasSimplex = QueryValueInt(Address, communitystring, commversion, ResourceStrings.GetString(82408471)) + QueryValueInt(Address, communitystring, commversion, ResourceStrings.GetString(82409131))
            FolhasDuplex = TotalPaginas - FolhasSimplex

            ' PagesSimplex sums six counters and PagesDuplex two, and PagesTotal adds them. Six
            ' counters of 100 and duplex counters of 50 and 50 give 600, 100 and 700. PagesTotal
            ' is built only from these counters and is not compared with TotalPaginas.
            PagesSimplex = QueryValueInt(Address, communitystring, commversion, ResourceStrings.GetString(82409081)) + QueryValueInt(Address, communitystring, commversion, ResourceStrings.GetString(82408883)) + QueryValueInt(Address, communitystring, commversion, ResourceStrings.GetString(82409047)) + QueryValueInt(Address, communitystring, commversion, ResourceStrings.GetString(82408997)) + QueryValueInt(Address, communitystring, commversion, ResourceStrings.GetString(82409459)) + QueryValueInt(Address, communitystring, commversion, ResourceStrings.GetString(82409409))
            PagesDuplex = QueryValueInt(Address, communitystring, commversion, ResourceStrings.GetString(82409375)) + QueryValueInt(Address, communitystring, commversion, ResourceStrings.GetString(82408933))
            PagesTotal = PagesDuplex + PagesSimplex

            ' These seven single counters are each reported once below, without any arithmetic.
            gravaPagesDuplex = QueryValueInt(Address, communitystring, commversion, ResourceStrings.GetString(82409325))
            gravaPaginas = QueryValueInt(Address, communitystring, commversion, ResourceStrings.GetString(82409273))

            ServiceRecommendation = QueryValueInt(Address, communitystring, commversion, ResourceStrings.GetString(82348522))

            gravaPagesSimplex = QueryValueInt(Address, communitystring, commversion, ResourceStrings.GetString(82348472))

            FeedErrors = QueryValueInt(Address, communitystring, commversion, ResourceStrings.GetString(82348438))
            gravaFeedPage = QueryValueInt(Address, communitystring, commversion, ResourceStrings.GetString(82348388))
            gravaFeedErrors = QueryValueInt(Address, communitystring, commversion, ResourceStrings.GetString(82348338))

            ' String.Equals here is an ordinal, case-sensitive match on the whole device name. For
            ' that one name the split is inverted: five counters give the duplex sheets and
            ' simplex is the remainder. Counters summing 250 with TotalPaginas 1000 give
            ' FolhasDuplex 250 and FolhasSimplex 750, replacing the values from above, at a cost
            ' of 22 counter queries instead of 17.
            If _deviceName.Equals(ResourceStrings.GetString(82408833)) Then

                FolhasDuplex = QueryValueInt(Address, communitystring, commversion, ResourceStrings.GetString(82408602)) + QueryValueInt(Address, communitystring, commversion, ResourceStrings.GetString(82408829)) + QueryValueInt(Address, communitystring, commversion, ResourceStrings.GetString(82408779)) + QueryValueInt(Address, communitystring, commversion, ResourceStrings.GetString(82408552)) + QueryValueInt(Address, communitystring, commversion, ResourceStrings.GetString(82408729))
                FolhasSimplex = TotalPaginas - FolhasDuplex

            End If

            ' Written after the device-specific override, so these two lines carry whichever split
            ' applied. The same FolhasDuplex is later passed to every QueryTonerLevels call.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraData & ResourceStrings.GetString(82438990) & Local & ResourceStrings.GetString(82443894) & CStr(FolhasSimplex))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraData & ResourceStrings.GetString(82438990) & Local & ResourceStrings.GetString(82443870) & CStr(FolhasDuplex))

            ' Page counts use their own labels, distinct from the sheet labels above, and appear
            ' as PagesTotal, PagesDuplex and PagesSimplex in that order.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraData & ResourceStrings.GetString(82438990) & Local & ResourceStrings.GetString(82380239) & CStr(PagesTotal))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraData & ResourceStrings.GetString(82438990) & Local & ResourceStrings.GetString(82380222) & CStr(PagesDuplex))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraData & ResourceStrings.GetString(82438990) & Local & ResourceStrings.GetString(82380196) & CStr(PagesSimplex))

            ' The gravaPagesDuplex label here is the same one ReadBasicSnmpStatus uses for its own
            ' duplex query.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraData & ResourceStrings.GetString(82438990) & Local & ResourceStrings.GetString(82390642) & CStr(gravaPaginas))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraData & ResourceStrings.GetString(82438990) & Local & ResourceStrings.GetString(82437485) & CStr(gravaPagesDuplex))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraData & ResourceStrings.GetString(82438990) & Local & ResourceStrings.GetString(82392937) & CStr(ServiceRecommendation))

            ' The feed lines are not in query order: gravaFeedErrors is written first, then
            ' gravaFeedPage and FeedErrors, and gravaPagesSimplex closes the set after them.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraData & ResourceStrings.GetString(82438990) & Local & ResourceStrings.GetString(82348288) & CStr(gravaFeedErrors))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraData & ResourceStrings.GetString(82438990) & Local & ResourceStrings.GetString(82348780) & CStr(gravaFeedPage))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraData & ResourceStrings.GetString(82438990) & Local & ResourceStrings.GetString(82348759) & CStr(FeedErrors))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraData & ResourceStrings.GetString(82438990) & Local & ResourceStrings.GetString(82348734) & CStr(gravaPagesSimplex))

            'TONER CYAN
            QueryTonerLevels(Address, communitystring, commversion, DataHoraDataDB, TotalPaginas, FolhasDuplex, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, IcaoV, Icao1, _deviceSerial, Local)

            'TONER MAGENTA
            QueryTonerLevels(Address, communitystring, commversion, DataHoraDataDB, TotalPaginas, FolhasDuplex, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, IcaoV, Icao1, _deviceSerial, Local)

            'TONER YELLOW
            QueryTonerLevels(Address, communitystring, commversion, DataHoraDataDB, TotalPaginas, FolhasDuplex, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, IcaoV, Icao1, _deviceSerial, Local)

            'TONER BLACK
            QueryTonerLevels(Address, communitystring, commversion, DataHoraDataDB, TotalPaginas, FolhasDuplex, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, IcaoV, Icao1, _deviceSerial, Local)

            'Drum CYAN
            QueryTonerLevels(Address, communitystring, commversion, DataHoraDataDB, TotalPaginas, FolhasDuplex, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Cyan, IcaoV, Icao1, _deviceSerial, Local)

            'Drum MAGENTA
            QueryTonerLevels(Address, communitystring, commversion, DataHoraDataDB, TotalPaginas, FolhasDuplex, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, IcaoV, Icao1, _deviceSerial, Local)

            'Drum YELLOW
            QueryTonerLevels(Address, communitystring, commversion, DataHoraDataDB, TotalPaginas, FolhasDuplex, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, IcaoV, Icao1, _deviceSerial, Local)

            'Drum BLACK
            QueryTonerLevels(Address, communitystring, commversion, DataHoraDataDB, TotalPaginas, FolhasDuplex, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.Drum_Photoconductor, _dh.Color_Black, IcaoV, Icao1, _deviceSerial, Local)

            'Developer CYAN
            QueryTonerLevels(Address, communitystring, commversion, DataHoraDataDB, TotalPaginas, FolhasDuplex, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Developer, _dh.Color_Cyan, IcaoV, Icao1, _deviceSerial, Local)

            'Developer MAGENTA
            QueryTonerLevels(Address, communitystring, commversion, DataHoraDataDB, TotalPaginas, FolhasDuplex, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Developer, _dh.Color_Magenta, IcaoV, Icao1, _deviceSerial, Local)

            'Developer YELLOW
            QueryTonerLevels(Address, communitystring, commversion, DataHoraDataDB, TotalPaginas, FolhasDuplex, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Developer, _dh.Color_Yellow, IcaoV, Icao1, _deviceSerial, Local)

            'Developer BLACK
            QueryTonerLevels(Address, communitystring, commversion, DataHoraDataDB, TotalPaginas, FolhasDuplex, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), _dh.Developer, _dh.Color_Black, IcaoV, Icao1, _deviceSerial, Local)

            'Fuser e Fuser Kit
            QueryTonerLevels(Address, communitystring, commversion, DataHoraDataDB, TotalPaginas, FolhasDuplex, ResourceStrings.GetString(82410064), ResourceStrings.GetString(82410037), ResourceStrings.GetString(82410006), _dh.Fuser, _dh.Color_Na, IcaoV, Icao1, _deviceSerial, Local)

            'Image Transfer Kit
            QueryTonerLevels(Address, communitystring, commversion, DataHoraDataDB, TotalPaginas, FolhasDuplex, ResourceStrings.GetString(82410475), ResourceStrings.GetString(82410444), ResourceStrings.GetString(82410401), _dh.Image_Transfer_Kit, _dh.Color_Na, IcaoV, Icao1, _deviceSerial, Local)

            'Transfer Roller e Transfer Unit
            QueryTonerLevels(Address, communitystring, commversion, DataHoraDataDB, TotalPaginas, FolhasDuplex, ResourceStrings.GetString(82410370), ResourceStrings.GetString(82410343), ResourceStrings.GetString(82410296), _dh.Transfer_Roller, _dh.Color_Na, IcaoV, Icao1, _deviceSerial, Local)

            'Ozone Removal Filter
            QueryTonerLevels(Address, communitystring, commversion, DataHoraDataDB, TotalPaginas, FolhasDuplex, ResourceStrings.GetString(82410269), ResourceStrings.GetString(82410750), ResourceStrings.GetString(82410707), CStr(_dh.Konica_Ozone_Filter), _dh.Color_Na, IcaoV, Icao1, _deviceSerial, Local)

            ' By here sixteen QueryTonerLevels calls have run: one per colour for toner, drum and
            ' developer, plus four parts tagged _dh.Color_Na. Each received DataHoraDataDB,
            ' TotalPaginas and FolhasDuplex with its own three resource keys. Only the ozone
            ' filter call passes its part type through CStr. Alertas is filled from this class's
            ' GetDeviceAlerts with just the connection values.
            Alertas = GetDeviceAlerts(Address, communitystring, commversion)

            ' Eventos comes from the _deviceEvents object, which also receives Local, name, serial
            ' and TotalPaginas. Both alert calls sit outside the inner Try, so an SnmpException
            ' from either goes to the outer Catch and skips the XML file and SaveInventoryReport.
            Eventos = _deviceEvents.GetDeviceAlerts(Address, communitystring, commversion, Local, _deviceName, _deviceSerial, TotalPaginas)

            ' A failure in WriteXMLData or SaveInventoryReport is logged here and does not propagate. The
            ' report lines and consumable calls above have already run by that point, so their
            ' output stands.
            Try

                ' WriteXMLData runs first; if it throws, SaveInventoryReport is skipped and the
                ' Catch below logs the failure.
                WriteXMLData(Address, communitystring, commversion, Icao1, IcaoV, Local, DataHoraData)

                ' SaveInventoryReport takes its arguments by position, and the two methods fill the same slots
                ' differently. Here the 8th, 10th, 11th and 13th slots get FStateV,
                ' DateTimeVrb, DateTimeVrboid and FIdV. ReadBasicSnmpStatus passes
                ' DateTimeVrbe, uptime, status and DateTimeUP in those slots. ipAddress is
                ' always empty.
                SaveInventoryReport(_deviceName, _deviceSerial, DataHoraData, Icao1, IcaoV, Local, ipAddress, FStateV, locationX, DateTimeVrb, DateTimeVrboid, Address, FIdV, NButtonNew, NEnviados)

            Catch dx As Exception

                ' Each log block starts and ends with the same separator line. The header
                ' string on the second line tells an XML or SaveInventoryReport failure apart from an SNMP
                ' failure.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' Each line after the opening separator is prefixed with the current time in the
                ' DataHoraData format, taken anew for each line.
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                ' The address line ties the failure to a device; ReadBasicSnmpStatus leaves it out
                ' of its matching block.
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Address)

                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & dx.Message)

                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' Called only after the closing separator is added, so it sees the complete block.
                Me.GravaLogError()

            End Try

        Catch dx As SnmpSharpNet.SnmpException

            ' The header string here also differs from the one ReadBasicSnmpStatus writes for its
            ' SNMP failures, so the log shows which poll failed.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Address)

            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & dx.Message)

            _errorLog.Add(ResourceStrings.GetString(82438662))
            Me.GravaLogError()

        End Try

    End Sub

    ''' <summary>
    ''' Shorter poll on the same skeleton: one six-OID Get, three counter queries, four report
    ''' lines, two consumable calls, then the XML file and SaveInventoryReport. It has no alert
    ''' calls and no sheet arithmetic, and catches only SnmpException at its outer level.
    ''' </summary>
    Private Sub ReadBasicSnmpStatus(ByVal Address As String, ByVal communitystring As String, ByVal commversion As String, ByVal bPing As Boolean)

        Try

            ' DeviceHomolog is assigned before anything else, so it is set even when the request
            ' below fails.
            DeviceHomolog = ResourceStrings.GetString(82437252)

            'Aqui verifico o termo SNMP informado pelo usuário para realizar leitura
            '********************************************************
            Dim objOctSnmp As New SnmpSharpNet.OctetString(communitystring)
            Dim Credential As New SnmpSharpNet.AgentParameters(objOctSnmp)

            Dim NButtonNew As String = ResourceStrings.GetString(82439336)
            Dim NEnviados As String = ResourceStrings.GetString(82439333)

            Dim DataHoraData As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim DataHoraDataDB As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            _detailLines.Clear()

            ' As in ReadSnmpStatus, the packet built by the Select is replaced by the request's
            ' result; only Credential.Version is kept from it.
            Dim result As Object

            'Creating Credentials for our request
            Select Case commversion.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    Credential.Version = SnmpSharpNet.SnmpVersion.Ver1
                    'SNMPV1
                    result = New SnmpSharpNet.SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    Credential.Version = SnmpSharpNet.SnmpVersion.Ver2
                    'SNMPV2
                    result = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    Credential.Version = SnmpSharpNet.SnmpVersion.Ver3
                    'SNMPV3
                    result = New SnmpSharpNet.SnmpV3Packet
            End Select

            Dim ip As New SnmpSharpNet.IpAddress(Address)
            Dim target As New SnmpSharpNet.UdpTarget(ip, 161, 2000, 1) ' 161 = > SNMP port , 2 seconds timeout , 1 = > retries

            'Pdu class used for all requests
            Dim pdu As New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            ' VbList positions after the request: 0 IcaoV, 1 DateTimeUP, 2 DateTimeVrbe, 3 the
            ' location code, 4 both DateTimeVrb and TotalPaginas, 5 Local. This mapping differs
            ' from ReadSnmpStatus, so the two OID lists cannot be swapped or shared.
            pdu.VbList.Add(ResourceStrings.GetString(82386066))
            pdu.VbList.Add(ResourceStrings.GetString(82439233))
            pdu.VbList.Add(ResourceStrings.GetString(82442456))
            pdu.VbList.Add(ResourceStrings.GetString(82442432))
            pdu.VbList.Add(ResourceStrings.GetString(82439498))
            pdu.VbList.Add(ResourceStrings.GetString(82390088))

            'Make SNMP request
            Try
                result = target.Request(pdu, Credential)
            Finally
                target.Close()
            End Try

            Dim IcaoV As String = result.Pdu.VbList(0).Value.ToString()

            Dim Icao1 As String = ResourceStrings.GetString(82408263)

            ' DateTimeUP goes to the 13th SaveInventoryReport slot and DateTimeVrbe to the 8th.
            ' Both are read as plain text, without the stripping and HexToString step
            ' ReadSnmpStatus applies.
            Dim DateTimeUP As String = result.Pdu.VbList(1).Value.ToString
            Dim DateTimeVrbe As String = result.Pdu.VbList(2).Value.ToString
            Dim DateTimeVrb As String = result.Pdu.VbList(4).Value.ToString

            Dim locationX As String = String.Empty

            ' Same five code-to-text pairs as ReadSnmpStatus, read here from index 3; an unmatched
            ' code leaves locationX empty.
            Select Case result.Pdu.VbList(3).Value.ToString

                Case ResourceStrings.GetString(82437027)

                    locationX = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)

                    locationX = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)

                    locationX = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)

                    locationX = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)

                    locationX = ResourceStrings.GetString(82436943)

            End Select

            ' Local comes from the last index; it appears in all four report lines and goes to
            ' both consumable calls.
            Dim Local As String = result.Pdu.VbList(5).Value.ToString

            ' uptime, status and ipAddress are never assigned in this method, so
            ' SaveInventoryReport receives empty strings in the 7th, 10th and 11th slots.
            Dim uptime As String = String.Empty
            Dim status As String = String.Empty
            Dim ipAddress As String = String.Empty

            ' Index 4 is parsed with CInt as well as read as text above, so it must hold numeric
            ' text. Otherwise InvalidCastException is raised, which the outer Catch does not
            ' handle.
            Dim TotalPaginas As Integer = CInt(result.Pdu.VbList(4).Value.ToString())

            ' Only three counter queries run here. The first two reuse the keys ReadSnmpStatus
            ' sums into FolhasSimplex, but here they stay separate as indice and indice2. The
            ' third uses the same key as gravaPagesDuplex in ReadSnmpStatus.
            Dim indice As Integer = QueryValueInt(Address, communitystring, commversion, ResourceStrings.GetString(82408471))
            Dim indice2 As Integer = QueryValueInt(Address, communitystring, commversion, ResourceStrings.GetString(82409131))
            Dim gravaPagesDuplex As Integer = QueryValueInt(Address, communitystring, commversion, ResourceStrings.GetString(82409325))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraData & ResourceStrings.GetString(82438990) & Local & ResourceStrings.GetString(82436922) & CStr(TotalPaginas))
            ' indice and indice2 get their own labels, so the basic report lists the two counters
            ' apart instead of as a sum.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraData & ResourceStrings.GetString(82438990) & Local & ResourceStrings.GetString(82437526) & CStr(indice))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraData & ResourceStrings.GetString(82438990) & Local & ResourceStrings.GetString(82437538) & CStr(indice2))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraData & ResourceStrings.GetString(82438990) & Local & ResourceStrings.GetString(82437485) & CStr(gravaPagesDuplex))

            'TONER BLACK
            QueryTonerLevels(Address, communitystring, commversion, DataHoraDataDB, TotalPaginas, TotalPaginas, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, IcaoV, Icao1, _deviceSerial, Local)

            ' Both consumable calls pass TotalPaginas in the two page slots where ReadSnmpStatus
            ' passes TotalPaginas and FolhasDuplex. They reuse the resource keys of the first two
            ' QueryTonerLevels calls in ReadSnmpStatus, but tag them _dh.Toner and
            ' _dh.Drum_Photoconductor with _dh.Color_Black.
            QueryTonerLevels(Address, communitystring, commversion, DataHoraDataDB, TotalPaginas, TotalPaginas, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, IcaoV, Icao1, _deviceSerial, Local)

            Try

                ' As in ReadSnmpStatus, an exception from WriteXMLData skips SaveInventoryReport.
                WriteXMLData(Address, communitystring, commversion, Icao1, IcaoV, Local, DataHoraData)

                SaveInventoryReport(_deviceName, _deviceSerial, DataHoraData, Icao1, IcaoV, Local, ipAddress, DateTimeVrbe, locationX, uptime, status, Address, DateTimeUP, NButtonNew, NEnviados)

            Catch dx As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                ' This block has no address line, so only the message identifies the failure;
                ' timestamps and separators follow the same layout as ReadSnmpStatus.
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & dx.Message)

                _errorLog.Add(ResourceStrings.GetString(82438662))
                Me.GravaLogError()

            End Try

        Catch dx As SnmpSharpNet.SnmpException

            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' This header differs from the one ReadSnmpStatus writes for SNMP failures, so the log
            ' shows which poll failed.
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392920))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Address)

            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & dx.Message)

            _errorLog.Add(ResourceStrings.GetString(82438662))
            Me.GravaLogError()

        End Try

    End Sub

End Class
