' Polls one device over SNMP and turns the answer into report lines, consumable levels, alerts and
' a saved inventory record. A single Get request fetches eight values, and late-bound calls then
' read them back by their position in the request. The other counters come from separate
' QueryValueInt calls. Each supply and color pair goes through QueryTonerLevels. The class-level
' lists _reportLines and _detailLines are cleared first and then filled, so results from an
' earlier poll do not mix in. SNMP failures and write or save failures go to _errorLog, and
' GravaLogError is called for each.
Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' The community string and version come from the caller. Any exception from the outer block
    ''' that is not an SnmpException, such as a failed CInt conversion, is not caught here and
    ''' reaches the caller.
    ''' </summary>
    Private Sub PollDevice70(ByVal ipAddress As String, ByVal counterCommunity As String, ByVal SnmpVer As String, ByVal supressLog As Boolean)

        Try

            Dim nameSpac As String
            Dim itemTotalPagesPrinted As Int32
            Dim strLinhaDetail As String
            Dim sysDescr As String
            Dim total_pgs_monocromatico As Int32
            Dim dataHora_File As String
            Dim pkt As Object
            Dim dataHora As String
            Dim requestPdu As Pdu
            Dim pduPaperJam As String
            Dim erroCode As String
            Dim bw_pgs_acc As Int32
            Dim bw_pgs_scanned As Int32
            Dim total_pgs_color As Int32
            Dim total_pgs_printed As Int32
            Dim bw_pgs_paper_jam As Int32
            Dim bw_pgs_toner_low As Int32

            ' The community is wrapped as an OctetString because AgentParameters takes that type
            ' for the request's authentication.
            Dim octetResultA As New OctetString(counterCommunity)

            Dim param2 As New AgentParameters(octetResultA)

            ' These two values are only passed through to SaveInventoryReport at the end.
            Dim oidx As String = ResourceStrings.GetString(82443000)

            Dim oidReason As String = ResourceStrings.GetString(82437233)

            ' Two timestamps are formatted from separate DateTime.Now calls. dataHora goes into
            ' every report line and the saved record, and dataHora_File goes to each
            ' QueryTonerLevels call.
            dataHora = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            dataHora_File = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            'Limpando a data tables
            _reportLines.Clear()
            ' Both lists are shared class fields, so clearing them here keeps this poll's lines
            ' separate from the previous device's.
            _detailLines.Clear()

            ' The version text is upper-cased and trimmed before it is compared with three
            ' resource keys. If none matches, no branch runs and param2 keeps the version its
            ' constructor set.
            Select Case SnmpVer.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588) ' SNMP_V1
                    param2.Version = SnmpVersion.Ver1
                    pkt = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568) 'SNMP_V2C
                    param2.Version = SnmpVersion.Ver2
                    pkt = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564) 'SNMP_V3
                    param2.Version = SnmpVersion.Ver3
                    pkt = New SnmpV3Packet()
            End Select

            Dim ip As IpAddress
            Dim target As UdpTarget

            ip = New IpAddress(ipAddress)
            ' This targets UDP port 161 with a 2000 ms timeout and one retry. A request with no
            ' answer raises SnmpException, which the outer handler logs.
            target = New UdpTarget(CType(ip, System.Net.IPAddress), 161, 2000, 1)

            requestPdu = New Pdu(PduType.Get)

            ' The eight OIDs are read back by position, from index 0 to index 7, in the statements
            ' below. Adding, removing or reordering an entry here shifts which value each variable
            ' gets.
            requestPdu.VbList.Add(ResourceStrings.GetString(82401073))
            requestPdu.VbList.Add(ResourceStrings.GetString(82392063))
            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82408234))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436187))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436163))

            Try
                ' The packet created in the version switch is replaced here by the response. The
                ' Finally block closes the socket whether or not Request throws.
                pkt = target.Request(requestPdu, param2)
            Finally
                target.Close()
            End Try

            ' This is the starting detail text. It is handed to every QueryTonerLevels call and to
            ' WriteXMLData.
            strLinhaDetail = ResourceStrings.GetString(82408263)

            ' Each chain reads three members of the response through late binding, because pkt is
            ' typed Object. The member names come from resources. The middle member is indexed, so
            ' the number passed picks a value by its request position: 0 here is the first OID
            ' added.
            sysDescr = CallByName(CallByName(CallByName(pkt, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim sysLocal As String = String.Empty
            ' Position 3 is the fourth OID added and position 2 is the third. Both are kept as
            ' text and are passed only to SaveInventoryReport.
            Dim pduPageCountMono As String = CallByName(CallByName(CallByName(pkt, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim pduPageCountColor As String = CallByName(CallByName(CallByName(pkt, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Position 1 gives the value that is used as the fourth field of every report line.
            nameSpac = CallByName(CallByName(CallByName(pkt, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Position 5 must be numeric text. CInt throws InvalidCastException otherwise, and
            ' that exception is not an SnmpException.
            itemTotalPagesPrinted = CInt(CallByName(CallByName(CallByName(pkt, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            ' Three resource-defined substrings are removed from the raw text before HexToString
            ' converts what remains. Position 6 feeds the cyan value and position 7 the yellow
            ' one.
            Dim itensQtyDrumPhotoNewCyan As String = HexToString(CallByName(CallByName(CallByName(pkt, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim itensQtyDrumPhotoNewYellow As String = HexToString(CallByName(CallByName(CallByName(pkt, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            pduPaperJam = String.Empty

            ' Position 4 is compared with five resource codes. A code that matches none of them
            ' leaves pduPaperJam empty, as set just above.
            erroCode = CallByName(CallByName(CallByName(pkt, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            Select Case erroCode
                Case ResourceStrings.GetString(82437027)
                    pduPaperJam = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    pduPaperJam = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    pduPaperJam = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    pduPaperJam = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    pduPaperJam = ResourceStrings.GetString(82436943)
            End Select

            ' Each report line joins device name, serial, timestamp and nameSpac with the same
            ' separator, then a label key and a number. This first line carries the total page
            ' count from position 5.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & nameSpac & ResourceStrings.GetString(82436922) & itemTotalPagesPrinted)

            total_pgs_printed = 0
            bw_pgs_acc = 0
            bw_pgs_scanned = 0
            total_pgs_monocromatico = 0
            total_pgs_color = 0
            bw_pgs_paper_jam = 0
            bw_pgs_toner_low = 0

            ' The color total is the sum of two queried counters.
            total_pgs_color = QueryValueInt(ipAddress, counterCommunity, SnmpVer, ResourceStrings.GetString(82408471)) + _
                        QueryValueInt(ipAddress, counterCommunity, SnmpVer, ResourceStrings.GetString(82409131))

            ' The monochrome count is derived, not queried. For example, a total of 10000 with
            ' color counters of 3000 + 500 gives 10000 - 3500 = 6500. If the color sum exceeds the
            ' total, the result is negative.
            total_pgs_monocromatico = itemTotalPagesPrinted - total_pgs_color

            'JUNTA OS CONTADORES
            bw_pgs_acc = QueryValueInt(ipAddress, counterCommunity, SnmpVer, ResourceStrings.GetString(82409081)) + _
                        QueryValueInt(ipAddress, counterCommunity, SnmpVer, ResourceStrings.GetString(82408883)) + _
                        QueryValueInt(ipAddress, counterCommunity, SnmpVer, ResourceStrings.GetString(82409047)) + _
                        QueryValueInt(ipAddress, counterCommunity, SnmpVer, ResourceStrings.GetString(82408997)) + _
                        QueryValueInt(ipAddress, counterCommunity, SnmpVer, ResourceStrings.GetString(82409459)) + _
                        QueryValueInt(ipAddress, counterCommunity, SnmpVer, ResourceStrings.GetString(82409409))

            ' The printed total is the sum of this two-counter figure and the six-counter one. For
            ' example, scanned 1200 and accumulated 4800 give 6000.
            bw_pgs_scanned = QueryValueInt(ipAddress, counterCommunity, SnmpVer, ResourceStrings.GetString(82409375)) + _
                        QueryValueInt(ipAddress, counterCommunity, SnmpVer, ResourceStrings.GetString(82408933))

            total_pgs_printed = bw_pgs_scanned + bw_pgs_acc

            bw_pgs_paper_jam = QueryValueInt(ipAddress, counterCommunity, SnmpVer, ResourceStrings.GetString(82409325))
            bw_pgs_toner_low = QueryValueInt(ipAddress, counterCommunity, SnmpVer, ResourceStrings.GetString(82409273))

            ' Seven lines follow in a fixed order. Each uses the same four leading fields as the
            ' first line and its own label key.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & nameSpac & ResourceStrings.GetString(82443894) & total_pgs_color)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & nameSpac & ResourceStrings.GetString(82443870) & total_pgs_monocromatico)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & nameSpac & ResourceStrings.GetString(82380239) & total_pgs_printed)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & nameSpac & ResourceStrings.GetString(82380222) & bw_pgs_scanned)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & nameSpac & ResourceStrings.GetString(82380196) & bw_pgs_acc)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & nameSpac & ResourceStrings.GetString(82390642) & bw_pgs_toner_low)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & nameSpac & ResourceStrings.GetString(82437485) & bw_pgs_paper_jam)

            '----------------- Toner ------------------------------------------------------------
            QueryTonerLevels(ipAddress, counterCommunity, SnmpVer, dataHora_File, itemTotalPagesPrinted, total_pgs_monocromatico, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, sysDescr _
                                 , strLinhaDetail, _deviceSerial, nameSpac)
            ' The remaining toner calls match the cyan one except for their three resource keys
            ' and color. All of them pass dataHora_File, both page totals, sysDescr,
            ' strLinhaDetail, the serial and nameSpac.
            QueryTonerLevels(ipAddress, counterCommunity, SnmpVer, dataHora_File, itemTotalPagesPrinted, total_pgs_monocromatico, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, sysDescr _
                                 , strLinhaDetail, _deviceSerial, nameSpac)
            QueryTonerLevels(ipAddress, counterCommunity, SnmpVer, dataHora_File, itemTotalPagesPrinted, total_pgs_monocromatico, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, sysDescr _
                                 , strLinhaDetail, _deviceSerial, nameSpac)
            QueryTonerLevels(ipAddress, counterCommunity, SnmpVer, dataHora_File, itemTotalPagesPrinted, total_pgs_monocromatico, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, sysDescr _
                                 , strLinhaDetail, _deviceSerial, nameSpac)

            '----------------- Drum/Photoconductor ------------------------------------------------------------
            QueryTonerLevels(ipAddress, counterCommunity, SnmpVer, dataHora_File, itemTotalPagesPrinted, total_pgs_monocromatico, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Cyan, sysDescr _
                                 , strLinhaDetail, _deviceSerial, nameSpac)
            ' The drum calls repeat that pattern with the Drum_Photoconductor supply type in place
            ' of Toner.
            QueryTonerLevels(ipAddress, counterCommunity, SnmpVer, dataHora_File, itemTotalPagesPrinted, total_pgs_monocromatico, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, sysDescr _
                                 , strLinhaDetail, _deviceSerial, nameSpac)
            QueryTonerLevels(ipAddress, counterCommunity, SnmpVer, dataHora_File, itemTotalPagesPrinted, total_pgs_monocromatico, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, sysDescr _
                                 , strLinhaDetail, _deviceSerial, nameSpac)
            QueryTonerLevels(ipAddress, counterCommunity, SnmpVer, dataHora_File, itemTotalPagesPrinted, total_pgs_monocromatico, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.Drum_Photoconductor, _dh.Color_Black, sysDescr _
                                 , strLinhaDetail, _deviceSerial, nameSpac)

            '----------------- Developer ------------------------------------------------------------
            QueryTonerLevels(ipAddress, counterCommunity, SnmpVer, dataHora_File, itemTotalPagesPrinted, total_pgs_monocromatico, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Developer, _dh.Color_Cyan, sysDescr _
                                 , strLinhaDetail, _deviceSerial, nameSpac)
            ' The developer calls use the Developer supply type with the same four colors.
            QueryTonerLevels(ipAddress, counterCommunity, SnmpVer, dataHora_File, itemTotalPagesPrinted, total_pgs_monocromatico, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Developer, _dh.Color_Magenta, sysDescr _
                                 , strLinhaDetail, _deviceSerial, nameSpac)
            QueryTonerLevels(ipAddress, counterCommunity, SnmpVer, dataHora_File, itemTotalPagesPrinted, total_pgs_monocromatico, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Developer, _dh.Color_Yellow, sysDescr _
                                 , strLinhaDetail, _deviceSerial, nameSpac)
            QueryTonerLevels(ipAddress, counterCommunity, SnmpVer, dataHora_File, itemTotalPagesPrinted, total_pgs_monocromatico, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), _dh.Developer, _dh.Color_Black, sysDescr _
                                 , strLinhaDetail, _deviceSerial, nameSpac)

            '----------------- Fuser ------------------------------------------------------------
            QueryTonerLevels(ipAddress, counterCommunity, SnmpVer, dataHora_File, itemTotalPagesPrinted, total_pgs_monocromatico, ResourceStrings.GetString(82410064), ResourceStrings.GetString(82410037), ResourceStrings.GetString(82410006), _dh.Fuser, _dh.Color_Na, sysDescr _
                                 , strLinhaDetail, _deviceSerial, nameSpac)

            '----------------- Image Transfer Kit ------------------------------------------------------------
            QueryTonerLevels(ipAddress, counterCommunity, SnmpVer, dataHora_File, itemTotalPagesPrinted, total_pgs_monocromatico, ResourceStrings.GetString(82410475), ResourceStrings.GetString(82410444), ResourceStrings.GetString(82410401), _dh.Image_Transfer_Kit, _dh.Color_Na, sysDescr _
                                 , strLinhaDetail, _deviceSerial, nameSpac)

            '----------------- Transfer Roller ------------------------------------------------------------
            QueryTonerLevels(ipAddress, counterCommunity, SnmpVer, dataHora_File, itemTotalPagesPrinted, total_pgs_monocromatico, ResourceStrings.GetString(82410370), ResourceStrings.GetString(82410343), ResourceStrings.GetString(82410296), _dh.Transfer_Roller, _dh.Color_Na, sysDescr _
                                 , strLinhaDetail, _deviceSerial, nameSpac)

            '----------------- Ozone Filter ------------------------------------------------------------
            QueryTonerLevels(ipAddress, counterCommunity, SnmpVer, dataHora_File, itemTotalPagesPrinted, total_pgs_monocromatico, ResourceStrings.GetString(82410269), ResourceStrings.GetString(82410750), ResourceStrings.GetString(82410707), _
                            CStr(_dh.Konica_Ozone_Filter), _dh.Color_Na, sysDescr, strLinhaDetail, _deviceSerial, nameSpac)

            ' Both alert lookups run outside the inner Try. Only an SnmpException from them is
            ' caught, by the outer handler; any other exception reaches the caller.
            Alertas = GetDeviceAlerts(ipAddress, counterCommunity, SnmpVer)

            ' This call also receives nameSpac, the device name, the serial and the total page
            ' count gathered above.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, counterCommunity, SnmpVer, nameSpac, _deviceName, _deviceSerial, itemTotalPagesPrinted)

            ' This inner block catches any exception type. Failures in writing or inserting are
            ' logged here and never reach the SnmpException handler. If WriteXMLData throws,
            ' SaveInventoryReport is skipped.
            Try

                'Retorno XML
                WriteXMLData(ipAddress, counterCommunity, SnmpVer, strLinhaDetail, sysDescr, nameSpac, dataHora)

                ' The order of these arguments must match the parameter order of SaveInventoryReport.
                ' Several are plain strings, so a swap still compiles.
                SaveInventoryReport(_deviceName, _deviceSerial, dataHora, strLinhaDetail, sysDescr, nameSpac _
                    , sysLocal, pduPageCountMono, pduPaperJam, itensQtyDrumPhotoNewYellow, itensQtyDrumPhotoNewCyan _
                    , ipAddress, pduPageCountColor, oidx, oidReason)

            Catch e As Exception

                ' The entry is framed by the same separator key at its start and end. The middle
                ' lines carry a timestamp in the dataHora format, a message key for this failure
                ' kind, the address and the exception text.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & e.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                'Gera log de erro
                GravaLogError()
                Exit Sub

            End Try

        Catch ex As SnmpException

            ' This handler catches only SnmpException, such as a Request timeout after its retry.
            ' It writes the same framed layout as the inner handler but uses a different message
            ' key, so SNMP failures and write or save failures can be told apart in the log.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            'Gera log de erro
            GravaLogError()
            Exit Sub

        End Try

    End Sub

End Class
