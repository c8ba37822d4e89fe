' Polls one printer over SNMP and turns its readings into report lines, per-supply detail lines
' and stored records. PollPrinter16 sends one Get request for fifteen OIDs and reads the reply by
' position. It fetches further counters and most supply values through separate QueryValueInt and
' QueryValueText calls. It fills the class-level _reportLines and _detailLines lists and calls
' SaveSupplyLevel for each supply block that succeeds. It then collects alerts and events and ends
' with WriteXMLData and SaveInventoryReport, logging failures through _errorLog and GravaLogError.
Imports SnmpSharpNet

Partial Public Class GetData

#Region "06 - Hp 1"

    ''' <summary>
    ''' hostAddress, community and versionText are passed unchanged to every QueryValueInt,
    ''' QueryValueText and GetDeviceAlerts call, so every request of one poll uses the same agent
    ''' settings as the first Get.
    ''' </summary>
    Private Sub PollPrinter16(ByVal hostAddress As String, ByVal community As String, ByVal versionText As String, ByVal flag As Boolean)

        Dim decommunity As String
        Dim snmp As Object
        Dim valor1 As String

        Dim vb1 As String
        Dim vb2 As String
        Dim vb3 As String
        Dim vb4 As String
        Dim vb5 As String
        Dim vb6 As String
        Dim vb7 As String
        Dim vb8 As Integer
        Dim vb9 As Integer
        Dim vb10 As Integer
        Dim vb11 As Integer
        Dim vb2fixo As Integer
        Dim vb2conta As Integer
        Dim vb3fixo As Integer

        Try

            ' The community argument becomes the OctetString credential held by ap; ap's version
            ' is set by the Select Case below, before the request is sent.
            Dim da As New SnmpSharpNet.OctetString(community)
            Dim ap As AgentParameters = New AgentParameters(da)

            ' hpid and hpserial are fixed resource strings; they are only passed on, unchanged, to
            ' SaveInventoryReport at the end.
            Dim hpid, hpserial As String
            hpid = ResourceStrings.GetString(82443000)
            hpserial = ResourceStrings.GetString(82437233)
            Dim equip As String
            Dim vbconta As String
            ' vbconta and equip are each read from the clock once, with their own format strings,
            ' so all report and detail lines of this poll carry the same time. vbconta goes into
            ' the lines, WriteXMLData and SaveInventoryReport; equip goes only to SaveSupplyLevel.
            ' The error log entries below read the clock again when they are written.
            vbconta = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))

            equip = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))
            ' Both lists are class-level and are cleared here so each poll starts from empty and
            ' holds only this device's lines.
            _reportLines.Clear()
            _detailLines.Clear()

            ' versionText is upper-cased and trimmed before matching, so letter case and
            ' surrounding spaces make no difference. The matched case sets ap.Version; when
            ' nothing matches, ap keeps the version it was constructed with.
            Select Case versionText.ToUpper().Trim

                Case ResourceStrings.GetString(82414588)
                    ap.Version = SnmpVersion.Ver1
                    snmp = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    ap.Version = SnmpVersion.Ver2
                    snmp = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    ap.Version = SnmpVersion.Ver3
                    snmp = New SnmpV3Packet()
                Case Else

            End Select

            Dim outdata As New SnmpSharpNet.IpAddress(hostAddress)
            ' Per the SnmpSharpNet UdpTarget constructor (address, port, timeout, retries), this
            ' targets port 161 with a 2000 ms timeout and one retry.
            Dim ur As New UdpTarget(CType(outdata, System.Net.IPAddress), 161, 2000, 1)

            Dim ims As String
            Dim pb As Pdu = New Pdu(PduType.Get)


            ' The reply is read by position, so the order of these Add calls decides which index
            ' each value comes from: index 0 is the first OID added and index 14 the last. Adding,
            ' removing or reordering an OID shifts every index read below.
            pb.VbList.Add(ResourceStrings.GetString(82412720))    'vb1
            pb.VbList.Add(ResourceStrings.GetString(82326636))    'vb2
            pb.VbList.Add(ResourceStrings.GetString(82439209))    'vb3
            pb.VbList.Add(ResourceStrings.GetString(82436139))    'vb4
            pb.VbList.Add(ResourceStrings.GetString(82392063))    'vb5
            pb.VbList.Add(ResourceStrings.GetString(82326594))    'vb6
            pb.VbList.Add(ResourceStrings.GetString(82397990))    'vb7
            pb.VbList.Add(ResourceStrings.GetString(82326553))    'vb8
            pb.VbList.Add(ResourceStrings.GetString(82327223))    'vb9
            pb.VbList.Add(ResourceStrings.GetString(82327182))    'vb10
            pb.VbList.Add(ResourceStrings.GetString(82327143))    'vb11
            pb.VbList.Add(ResourceStrings.GetString(82327100))    'vb12
            pb.VbList.Add(ResourceStrings.GetString(82439468))    'vb13
            pb.VbList.Add(ResourceStrings.GetString(82439425))    'vb14
            pb.VbList.Add(ResourceStrings.GetString(82439906))    'vb15

            Try
                ' The Finally closes the UDP target whether or not Request succeeds, and an
                ' exception from Request then goes to the outer handler. The reply replaces
                ' whatever packet object snmp held from the version switch.
                snmp = ur.Request(pb, ap)
            Finally
                ur.Close()
            End Try
            ' Each CallByName chain makes three late-bound reads: a property of the reply, then an
            ' indexed property at the given position, then a property of that element, which is
            ' turned into text. The three member names come from resource strings. Position 0
            ' gives vb1.
            vb1 = CallByName(CallByName(CallByName(snmp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' decommunity comes from a resource string, not from the community argument, and this
            ' same value goes to SaveSupplyLevel, WriteXMLData and SaveInventoryReport.
            decommunity = ResourceStrings.GetString(82326873)
            ' Position 1 is the OID marked vb2 in the list above, but its value goes into valor1.
            ' vb2 itself is read from position 2, the OID marked vb3, and each later variable is
            ' likewise read from the position after its list label.
            valor1 = CallByName(CallByName(CallByName(snmp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            vb2 = CallByName(CallByName(CallByName(snmp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ims = String.Empty
            vb3 = CallByName(CallByName(CallByName(snmp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' vb3 is compared with five fixed strings and ims takes the paired value. When none
            ' match, ims stays the empty string set above, and that is what SaveInventoryReport
            ' receives.
            Select Case vb3
                Case ResourceStrings.GetString(82437027)
                    ims = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    ims = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    ims = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    ims = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    ims = ResourceStrings.GetString(82436943)

            End Select
            vb4 = CallByName(CallByName(CallByName(snmp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            vb5 = CallByName(CallByName(CallByName(snmp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' For vb6 and vb7, one substring is removed from the reply text before HexToString
            ' converts what is left.
            vb6 = HexToString(CallByName(CallByName(CallByName(snmp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            vb7 = HexToString(CallByName(CallByName(CallByName(snmp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' CInt converts the text at positions 8 to 10. A non-numeric reading throws
            ' InvalidCastException, which the SnmpException handler does not catch, so the method
            ' leaves before any report line is added.
            vb8 = CInt(CallByName(CallByName(CallByName(snmp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            vb9 = CInt(CallByName(CallByName(CallByName(snmp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            vb10 = CInt(CallByName(CallByName(CallByName(snmp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' These counters are not part of the Get above; each QueryValueInt call makes its own
            ' request with the same host, community and version.
            vb2fixo = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82327332))
            vb2conta = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82329641))
            vb3fixo = CInt(CallByName(CallByName(CallByName(snmp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            vb11 = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82332384))

            Dim vb13 = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82333139))
            Dim vb14 = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82333099))
            ' The nine report lines share one prefix: device name, serial, vbconta and vb4, joined
            ' by the same separator. Each then adds its own label string and one counter, in the
            ' order vb8, vb9, vb10, vb2fixo, vb2conta, vb11, vb13, vb14, vb3fixo.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vbconta & ResourceStrings.GetString(82438990) & vb4 & ResourceStrings.GetString(82436922) & vb8)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vbconta & ResourceStrings.GetString(82438990) & vb4 & ResourceStrings.GetString(82437538) & vb9)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vbconta & ResourceStrings.GetString(82438990) & vb4 & ResourceStrings.GetString(82437526) & vb10)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vbconta & ResourceStrings.GetString(82438990) & vb4 & ResourceStrings.GetString(82407848) & vb2fixo)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vbconta & ResourceStrings.GetString(82438990) & vb4 & ResourceStrings.GetString(82407824) & vb2conta)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vbconta & ResourceStrings.GetString(82438990) & vb4 & ResourceStrings.GetString(82379870) & vb11)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vbconta & ResourceStrings.GetString(82438990) & vb4 & ResourceStrings.GetString(82380173) & vb13)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vbconta & ResourceStrings.GetString(82438990) & vb4 & ResourceStrings.GetString(82380147) & vb14)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vbconta & ResourceStrings.GetString(82438990) & vb4 & ResourceStrings.GetString(82437485) & vb3fixo)

            ' Five supply blocks follow, each in its own Try, so a failed read or a bad division
            ' skips only that supply. Each block builds one detail line, calls SaveSupplyLevel,
            ' and on error adds a four-entry block to _errorLog and calls GravaLogError.
            Try
                ' Only this first supply is read from the single reply, at positions 12 to 14; the
                ' other four blocks query all their values separately.
                Dim vbb4 As String = CallByName(CallByName(CallByName(snmp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString  'Cyan
                Dim vbb5 As String = String.Empty
                Dim vbb6 As String = String.Empty
                Dim hp_board As String = _dh.Toner
                Dim valor_vbb7 As Integer = CInt(CallByName(CallByName(CallByName(snmp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                Dim valor2_vbb7 As Integer = CInt(CallByName(CallByName(CallByName(snmp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                ' The percentage is the value at position 14 divided by the value at position 13,
                ' times 100, rounded by CInt to the nearest integer with ties going to even. For
                ' example, 37 / 150 * 100 = 24.67 gives 25. The / operator works in Double, so a
                ' divisor of 0 yields infinity or NaN; CInt then throws OverflowException, which
                ' the Catch below logs.
                Dim vbb7 As Integer = CInt(valor_vbb7 / valor2_vbb7 * 100)
                Dim termo As String = _dh.Color_Cyan
                ' The detail line fields are, in order: device name, serial, vbconta, vb4, vb8,
                ' the supply text, two empty fields, hp_board, the percentage and termo, all
                ' joined by the same separator.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vbconta & ResourceStrings.GetString(82438990) & vb4 & ResourceStrings.GetString(82438990) & vb8 & ResourceStrings.GetString(82438990) & vbb4 & ResourceStrings.GetString(82438990) & vbb5 & ResourceStrings.GetString(82438990) & vbb6 _
                       & ResourceStrings.GetString(82438990) & hp_board & ResourceStrings.GetString(82438990) & vbb7 & ResourceStrings.GetString(82438990) & termo)

                ' SaveSupplyLevel gets the same device values in every block; only hp_board,
                ' termo, the supply text and the percentage change, and vbb5 is always passed as
                ' an empty string.
                SaveSupplyLevel(_deviceName, _deviceSerial, equip, vb1, decommunity, vb4, hp_board, termo, vbb4, vb8, vbb5, vbb7)
            Catch ex As Exception
                ' The log block puts a timestamped message and the exception text between two
                ' marker entries, then GravaLogError is called.
                _errorLog.Add(ResourceStrings.GetString(82438662))

                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82326871))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

            ' This block and the three after it divide the QueryValueInt result by the CInt of a
            ' QueryValueText result. In the first block, the dividend came from the later position
            ' in the reply.
            Try

                Dim vbb12 As String = QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82442279))
                Dim vbb13 As String = String.Empty
                Dim vbb14 As String = String.Empty
                Dim hp_board As String = _dh.Toner
                ' If QueryValueText returns text that is not a whole number, CInt throws here and
                ' control goes straight to the Catch, so no detail line or saved level is written
                ' for this supply.
                Dim valor_vbb15 As Integer = CInt(QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82442745)))
                Dim valor2_vbb15 As Integer = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82442715))
                ' Example: a QueryValueInt result of 60 over 240 gives 60 / 240 * 100 = 25. A
                ' result of 0 from the text query makes the division non-finite, and CInt throws.
                Dim vbb15 As Integer = CInt(valor2_vbb15 / valor_vbb15 * 100)
                Dim termo As String = _dh.Color_Magenta
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vbconta & ResourceStrings.GetString(82438990) & vb4 & ResourceStrings.GetString(82438990) & vb8 & ResourceStrings.GetString(82438990) & vbb12 & ResourceStrings.GetString(82438990) & vbb13 _
                    & ResourceStrings.GetString(82438990) & vbb14 & ResourceStrings.GetString(82438990) & hp_board & ResourceStrings.GetString(82438990) & vbb15 & ResourceStrings.GetString(82438990) & termo)


                SaveSupplyLevel(_deviceName, _deviceSerial, equip, vb1, decommunity, vb4, hp_board, termo, vbb12, vb8, vbb13, vbb15)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))

                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82326871))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try


            ' This block follows the same pattern with its own three OIDs; only termo comes from a
            ' different _dh member.
            Try

                Dim vbb8 As String = QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82437954))

                Dim vbb9 As String = String.Empty
                Dim vbb10 As String = String.Empty
                Dim hp_board As String = _dh.Toner
                Dim valor_vbb11 As Integer = CInt(QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82437924)))
                Dim valor2_vbb11 As Integer = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82437894))
                Dim vbb11 As Integer = CInt(valor2_vbb11 / valor_vbb11 * 100)
                Dim termo As String = _dh.Color_Yellow
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vbconta & ResourceStrings.GetString(82438990) & vb4 & ResourceStrings.GetString(82438990) & vb8 & ResourceStrings.GetString(82438990) & vbb8 & ResourceStrings.GetString(82438990) & vbb9 _
                    & ResourceStrings.GetString(82438990) & vbb10 & ResourceStrings.GetString(82438990) & hp_board & ResourceStrings.GetString(82438990) & vbb11 & ResourceStrings.GetString(82438990) & termo)

                SaveSupplyLevel(_deviceName, _deviceSerial, equip, vb1, decommunity, vb4, hp_board, termo, vbb8, vb8, vbb9, vbb11)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))

                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82326871))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

            ' Here the percentage is stored in vbb18. The next block reuses that name for its text
            ' value, which is allowed because each Try block has its own scope.
            Try
                Dim vbb15 As String = QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82442932))
                Dim vbb16 As String = String.Empty
                Dim vbb17 As String = String.Empty
                Dim hp_board As String = _dh.Toner
                Dim valor_vbb18 As Integer = CInt(QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82442902)))
                Dim valor2_vbb18 As Integer = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82442856))
                Dim vbb18 As Integer = CInt(valor2_vbb18 / valor_vbb18 * 100)
                Dim termo As String = _dh.Color_Black
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vbconta & ResourceStrings.GetString(82438990) & vb4 & ResourceStrings.GetString(82438990) & vb8 & ResourceStrings.GetString(82438990) & vbb15 & ResourceStrings.GetString(82438990) & vbb16 _
                    & ResourceStrings.GetString(82438990) & vbb17 & ResourceStrings.GetString(82438990) & hp_board & ResourceStrings.GetString(82438990) & vbb18 & ResourceStrings.GetString(82438990) & termo)

                SaveSupplyLevel(_deviceName, _deviceSerial, equip, vb1, decommunity, vb4, hp_board, termo, vbb15, vb8, vbb16, vbb18)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))

                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82326871))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

            ' This last supply block follows the same pattern, but its text, numbers and
            ' percentage have their own names (vbb18, valor_vbb20, vbb23).
            Try

                Dim vbb18 As String = QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82442826))
                Dim vbb19 As String = String.Empty
                Dim vbb20 As String = String.Empty
                ' This block takes hp_board from _dh.Waste_Toner instead of _dh.Toner, and termo
                ' from _dh.Color_Na. The request and calculation steps are the same as in the
                ' blocks above.
                Dim hp_board As String = _dh.Waste_Toner
                Dim valor_vbb20 As Integer = CInt(QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82442754)))
                Dim valor2_vbb20 As Integer = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82443236))
                Dim vbb23 As Integer = CInt(valor2_vbb20 / valor_vbb20 * 100)
                Dim termo As String = _dh.Color_Na
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vbconta & ResourceStrings.GetString(82438990) & vb4 & ResourceStrings.GetString(82438990) & vb8 & ResourceStrings.GetString(82438990) & vbb18 & ResourceStrings.GetString(82438990) & vbb19 _
                       & ResourceStrings.GetString(82438990) & vbb20 & ResourceStrings.GetString(82438990) & hp_board & ResourceStrings.GetString(82438990) & vbb23 & ResourceStrings.GetString(82438990) & termo)

                SaveSupplyLevel(_deviceName, _deviceSerial, equip, vb1, decommunity, vb4, hp_board, termo, vbb18, vb8, vbb19, vbb23)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))

                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82326871))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try


            ' Alerts and events are fetched after all supply blocks, whether or not any of them
            ' failed. These calls sit outside the inner Try blocks, so only an SnmpException from
            ' them is handled, by the outer Catch.
            Alertas = GetDeviceAlerts(hostAddress, community, versionText)

            ' Besides the connection values, the events query also receives vb4, the device name,
            ' the serial and vb8, the same values used in the report prefix.
            Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, versionText, vb4, _deviceName, _deviceSerial, vb8)

            Try
                ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped for this poll
                ' and the error is logged.
                WriteXMLData(hostAddress, community, versionText, decommunity, vb1, vb4, vbconta)
                ' SaveInventoryReport receives the values from the first Get (vb1, vb2, vb4 to vb7
                ' and valor1), the ims value mapped from vb3, the host address, and the fixed hpid
                ' and hpserial strings.
                SaveInventoryReport(_deviceName, _deviceSerial, vbconta, decommunity, vb1, vb4, vb5, vb2, ims, vb6, vb7, hostAddress, valor1, hpid, hpserial)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))

                ' This handler logs its own message string, different from the one used by the
                ' supply blocks, so the log shows which step failed.
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' SnmpException from anywhere in the method outside the inner Try blocks lands here,
            ' including a failed Get request. This block also logs hostAddress, so the entry names
            ' the printer that failed, before GravaLogError is called.
            _errorLog.Add(ResourceStrings.GetString(82438662))

            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82326791))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) + hostAddress)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()
        End Try
    End Sub

#End Region

End Class
