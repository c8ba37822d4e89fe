' Polls one printer over SNMP and turns a single GET reply into report text, per-supply detail
' text and saved records. A positional request list is built, sent once, and then read back by
' index through late-bound property calls on the reply object, so the request order and the read
' indexes must change together. Results leave through shared class state: _reportLines and
' _detailLines are refilled, SaveSupplyLevel runs for each supply group that parses, and then the
' alert lookups, WriteXMLData and SaveInventoryReport run in that order. SNMP errors and
' write-step errors go to _errorLog. Errors within a supply group go to the trace log.
Imports System.IO
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.Security.Cryptography
Imports System.Text
Imports System.Net
Imports System.Net.Sockets
Imports SnmpSharpNet
Imports TorneRo.Resources.Library
Imports System.Management
Imports System.ServiceProcess

Partial Public Class GetData


    ''' <summary>
    ''' Polls one printer with a single SNMP GET and reads every value back by its position in the
    ''' request list, so the order of the Add calls below is part of the contract. It clears and
    ''' refills _reportLines and _detailLines, saves one row per supply through SaveSupplyLevel, then
    ''' collects alerts and writes the XML and database records. _deviceName and _deviceSerial must
    ''' already hold this device's values; if they are Nothing, the &amp; operator turns them into
    ''' empty text in every line.
    ''' </summary>
    Private Sub PollPrinterSnmp5(SiteAddress As String, CommunityVal As String, ByVal VersionSnmp As String, dbTrue As Boolean)
        ' Only SnmpSharpNet.SnmpException is handled at this level. A CInt cast failure, a missing
        ' ';' in position 8, or any other exception raised outside the inner handlers leaves the
        ' method and reaches the caller. The two line lists then hold whatever had been added up
        ' to that point.
        Try
            ' The TraceLog calls share one category text. They run at the start, after the reply,
            ' before the counters, before the report lines and after them, so the last stage
            ' message in the trace shows how far a failed poll got.
            _logger.TraceLog(ResourceStrings.GetString(82408122), ResourceStrings.GetString(82379739))

            Dim pdu As SnmpSharpNet.Pdu
            Dim VersionControl As String
            Dim objResultado As Object
            ' Each supply group reassigns Cartuxo, so it holds only the current group's split
            ' description.
            Dim Cartuxo() As String 'Cartuxo de Toner
            Dim OnlyTimeFormated As String
            Dim QBelts As Integer
            Dim PageCounter, DataFormated As String
            Dim GPMponto As Integer
            Dim TipoTonner As String
            Dim Agent_Parameters As AgentParameters
            Dim Typo As String
            Dim GPMvirgu, QToners, QDrums, QWasteToner As Integer

            ' The community string is wrapped as an OctetString and carried by Agent_Parameters.
            ' The Select below stores the version on the same object, and both travel with the
            ' request.
            Dim VcomunityString As SnmpSharpNet.OctetString = New SnmpSharpNet.OctetString(CommunityVal)
            Agent_Parameters = New SnmpSharpNet.AgentParameters(VcomunityString)

            ' These two texts are fixed resource values, not values read from the printer. They
            ' are passed only to SaveInventoryReport at the end.
            Dim VDescriptionPrinteres As String = ResourceStrings.GetString(82443000)
            Dim VSerialPrinter As String = ResourceStrings.GetString(82437233)
            ' Now is read twice, with two resource formats. DataFormated goes to the report lines,
            ' WriteXMLData and SaveInventoryReport. OnlyTimeFormated goes to the detail lines and
            ' SaveSupplyLevel. The two reads are separate, so they can fall on different instants.
            DataFormated = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            OnlyTimeFormated = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))
            ' Both lists are cleared before any network traffic. If the request then fails with an
            ' SnmpException, they stay empty instead of keeping the previous device's lines.
            _reportLines.Clear()
            _detailLines.Clear()
            ' The version text is upper-cased and trimmed before it is compared with three
            ' resource values, so case and surrounding spaces in the caller's value do not matter.
            ' There is no Case Else, so an unmatched value leaves Agent_Parameters.Version as its
            ' constructor set it.
            Select Case VersionSnmp.ToUpper.Trim
                Case Is = ResourceStrings.GetString(82414588)
                    Agent_Parameters.Version = SnmpSharpNet.SnmpVersion.Ver1
                    objResultado = New SnmpSharpNet.SnmpV1Packet
                Case Is = ResourceStrings.GetString(82414568)
                    Agent_Parameters.Version = SnmpSharpNet.SnmpVersion.Ver2
                    objResultado = New SnmpSharpNet.SnmpV2Packet
                Case Is = ResourceStrings.GetString(82414564)
                    Agent_Parameters.Version = SnmpSharpNet.SnmpVersion.Ver3
                    objResultado = New SnmpSharpNet.SnmpV3Packet
            End Select


            ' SiteAddress is parsed by SnmpSharpNet.IpAddress, and the request goes to that single
            ' host.
            Dim agent As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(SiteAddress)
            ' The target uses UDP port 161, a 2000 ms timeout and 1 retry.
            Dim target As SnmpSharpNet.UdpTarget = New SnmpSharpNet.UdpTarget(agent, 161, 2000, 1)
            ' Pdu class used for all requests
            pdu = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            ' Add values to GET
            pdu.VbList.Add(ResourceStrings.GetString(82365051))
            ' Position 1 is read back as PageCounter. It fills the counter field of every report
            ' and detail line, becomes POid for SaveSupplyLevel, and is passed to the device-event
            ' lookup, WriteXMLData and SaveInventoryReport.
            pdu.VbList.Add(ResourceStrings.GetString(82392063))
            pdu.VbList.Add(ResourceStrings.GetString(82392030))
            ' Position 3 is read as DeviceId and position 4 as Machine. Both only reach
            ' SaveInventoryReport.
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            ' Positions 5 and 6 arrive as hex text. A resource-defined substring is removed before
            ' HexToString, and the results go only to SaveInventoryReport.
            pdu.VbList.Add(ResourceStrings.GetString(82397990))
            pdu.VbList.Add(ResourceStrings.GetString(82398015))
            ' Position 7 is read into TipoTonner. Position 8 supplies the ';'-separated text that
            ' becomes CartuxoInfo and then Cabecario.
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82401073))
            ' Positions 9 to 15 are read as whole numbers through CInt, in this order: GPMponto,
            ' GPMvirgu, QBelts, QToners, QDrums, QWasteToner and VPagesColor.
            pdu.VbList.Add(ResourceStrings.GetString(82365557))
            pdu.VbList.Add(ResourceStrings.GetString(82365784))
            pdu.VbList.Add(ResourceStrings.GetString(82365748))
            pdu.VbList.Add(ResourceStrings.GetString(82366053))
            pdu.VbList.Add(ResourceStrings.GetString(82366001))
            pdu.VbList.Add(ResourceStrings.GetString(82366089))
            pdu.VbList.Add(ResourceStrings.GetString(82366251))
            ' The same entry is added again at positions 16, 17 and 18. These entries hold their
            ' indexes so the supply groups keep starting at position 19. Dropping them would move
            ' every supply read.
            pdu.VbList.Add(ResourceStrings.GetString(82366251))
            pdu.VbList.Add(ResourceStrings.GetString(82366251))
            pdu.VbList.Add(ResourceStrings.GetString(82366251))
            ' Position 19 starts the supply groups. Each group has three entries: a description at
            ' n, a divisor at n+1 and a dividend at n+2. The groups start at 19, 22, 25, 31, 34,
            ' 37, 40, 43, 46 and 49.
            pdu.VbList.Add(ResourceStrings.GetString(82442279))
            pdu.VbList.Add(ResourceStrings.GetString(82442745))
            pdu.VbList.Add(ResourceStrings.GetString(82442715))
            pdu.VbList.Add(ResourceStrings.GetString(82437954))
            pdu.VbList.Add(ResourceStrings.GetString(82437924))
            pdu.VbList.Add(ResourceStrings.GetString(82437894))
            pdu.VbList.Add(ResourceStrings.GetString(82442932))
            pdu.VbList.Add(ResourceStrings.GetString(82442902))
            pdu.VbList.Add(ResourceStrings.GetString(82442856))
            pdu.VbList.Add(ResourceStrings.GetString(82442826))
            pdu.VbList.Add(ResourceStrings.GetString(82442754))
            pdu.VbList.Add(ResourceStrings.GetString(82443236))
            pdu.VbList.Add(ResourceStrings.GetString(82443206))
            pdu.VbList.Add(ResourceStrings.GetString(82443134))
            pdu.VbList.Add(ResourceStrings.GetString(82443088))
            pdu.VbList.Add(ResourceStrings.GetString(82443058))
            pdu.VbList.Add(ResourceStrings.GetString(82443498))
            pdu.VbList.Add(ResourceStrings.GetString(82443468))
            pdu.VbList.Add(ResourceStrings.GetString(82443438))
            pdu.VbList.Add(ResourceStrings.GetString(82443366))
            pdu.VbList.Add(ResourceStrings.GetString(82443320))
            pdu.VbList.Add(ResourceStrings.GetString(82443290))
            pdu.VbList.Add(ResourceStrings.GetString(82443730))
            pdu.VbList.Add(ResourceStrings.GetString(82443700))
            pdu.VbList.Add(ResourceStrings.GetString(82400819))
            pdu.VbList.Add(ResourceStrings.GetString(82400788))
            pdu.VbList.Add(ResourceStrings.GetString(82401257))
            pdu.VbList.Add(ResourceStrings.GetString(82369959))
            pdu.VbList.Add(ResourceStrings.GetString(82369912))
            pdu.VbList.Add(ResourceStrings.GetString(82369885))
            pdu.VbList.Add(ResourceStrings.GetString(82369854))
            pdu.VbList.Add(ResourceStrings.GetString(82369811))
            ' Position 51 is the dividend of the last supply group, which starts at 49. New
            ' entries belong after this line so that no existing index moves.
            pdu.VbList.Add(ResourceStrings.GetString(82370292))

            ' Send the request and wait for the response
            Try
                ' Request returns the reply packet, which replaces the empty packet created in the
                ' Select, and every later read goes through this object. The Finally closes the
                ' target even when Request throws, and the exception then continues to the outer
                ' handler.
                objResultado = target.Request(pdu, Agent_Parameters)
            Finally
                target.Close()
            End Try
            ' This is logged only when Request returned, which separates network failures from
            ' parsing failures in the trace.
            _logger.TraceLog(ResourceStrings.GetString(82408122), ResourceStrings.GetString(82379712))

            ' Typo is a fixed resource text passed to WriteXMLData and SaveInventoryReport.
            ' POidTonerTypeIndex, set further down, uses the same resource key.
            Typo = ResourceStrings.GetString(82364652)
            ' VersionControl is the same resource text used as the category of every stage
            ' TraceLog call. It is also passed as a data value to WriteXMLData,
            ' SaveInventoryReport and SaveSupplyLevel, and it forms part of the supply-failure
            ' trace category.
            VersionControl = ResourceStrings.GetString(82408122) 'Xml Version Control

            ' Every read follows one late-bound chain: a property of the reply object, then an
            ' indexed member of it at the given position, then a member of that item, converted
            ' with ToString. objResultado is typed Object, so these names are resolved at run
            ' time, and a wrong resource name fails only when the line executes.
            PageCounter = CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                ResourceStrings.GetString(82414538), CallType.Get, 1),
                                     ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' DeviceId and Machine keep their raw text. Unlike positions 5 and 6, they are not
            ' passed through HexToString.
            Dim DeviceId As String = CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                           ResourceStrings.GetString(82414538), CallType.Get, 3),
                                                ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim Machine As String = CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                          ResourceStrings.GetString(82414538), CallType.Get, 4),
                                               ResourceStrings.GetString(82414521), CallType.Get).ToString

            Dim VersaoPrinter As String = HexToString(CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                                            ResourceStrings.GetString(82414538), CallType.Get, 5),
                                                                 ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(
                                                                     ResourceStrings.GetString(82412121), String.Empty))
            Dim MacAdd As String = HexToString(CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                                     ResourceStrings.GetString(82414538), CallType.Get, 6),
                                                          ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(
                                                              ResourceStrings.GetString(82412121), String.Empty))

            ' Worked example: if position 8 reads "a;b,c;d", Split gives three parts,
            ' CartuxoInfo(1) is "b,c", and Cabecario(0) below becomes "b".
            Dim CartuxoInfo() As String = CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                                ResourceStrings.GetString(82414538), CallType.Get, 8),
                                                     ResourceStrings.GetString(82414521), CallType.Get).ToString.Split(";"c)

            ' Only the second ';'-part is used; its first ','-item becomes Cabecario(0) for
            ' SaveInventoryReport. A value without ';' makes CartuxoInfo(1) throw
            ' IndexOutOfRangeException, which leaves the method because only SnmpException is
            ' caught.
            Dim Cabecario() As String = CartuxoInfo(1).Split(","c)


            ' This marks the start of the numeric reads. If it is the last stage in the trace, the
            ' failure came from a read, a CInt conversion or a subtraction between here and the
            ' next stage call.
            _logger.TraceLog(ResourceStrings.GetString(82408122), ResourceStrings.GetString(82379703))
            ' CInt parses the text and rounds: "42" gives 42, and fractional text is rounded half
            ' to even. Non-numeric text throws InvalidCastException, which is not an
            ' SnmpException, so it leaves the method before any report line is added.
            GPMponto = CInt(CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                  ResourceStrings.GetString(82414538), CallType.Get, 9),
                                       ResourceStrings.GetString(82414521), CallType.Get).ToString)
            GPMvirgu = CInt(CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                  ResourceStrings.GetString(82414538), CallType.Get, 10),
                                       ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' QBelts, from position 11, also fills the per-group counter field in supply groups
            ' two to ten, besides its own report line and BeltSprecentagem.
            QBelts = CInt(CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                ResourceStrings.GetString(82414538), CallType.Get, 11),
                                     ResourceStrings.GetString(82414521), CallType.Get).ToString)
            QToners = CInt(CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                 ResourceStrings.GetString(82414538), CallType.Get, 12),
                                      ResourceStrings.GetString(82414521), CallType.Get).ToString)
            QDrums = CInt(CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                ResourceStrings.GetString(82414538), CallType.Get, 13),
                                     ResourceStrings.GetString(82414521), CallType.Get).ToString)
            QWasteToner = CInt(CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                     ResourceStrings.GetString(82414538), CallType.Get, 14),
                                          ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' VPagesColor, from position 15, appears only in the last report line.
            Dim VPagesColor As Integer = CInt(CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                                    ResourceStrings.GetString(82414538), CallType.Get, 15),
                                                         ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' The three derived values are plain Integer differences of the counters read above.
            ' For example, GPMponto 1500 and QWasteToner 300 give TotalLines 1200. GPMvirgu 40 and
            ' QToners 55 give FusorPrecentagem -15, because nothing limits the result to zero or
            ' above.
            Dim TotalLines As Integer = GPMponto - QWasteToner
            Dim FusorPrecentagem As Integer = GPMvirgu - QToners
            Dim BeltSprecentagem As Integer = QBelts - QDrums

            _logger.TraceLog(ResourceStrings.GetString(82408122), ResourceStrings.GetString(82379679))
            'Mostra TOner Type
            TipoTonner = CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                               ResourceStrings.GetString(82414538), CallType.Get, 7),
                                    ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' ADD CABEÇALHOS
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                             DataFormated & ResourceStrings.GetString(82438990) & PageCounter & ResourceStrings.GetString(82436922) & GPMponto)
            ' This and every other report line joins the name, serial, date and PageCounter with
            ' the same resource separator, then a resource label joined directly to one number.
            ' The & operator turns the Integer into text. The ten lines hold the six raw counters
            ' first, then the differences, then VPagesColor.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                             DataFormated & ResourceStrings.GetString(82438990) & PageCounter & ResourceStrings.GetString(82443894) & GPMvirgu)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                             DataFormated & ResourceStrings.GetString(82438990) & PageCounter & ResourceStrings.GetString(82443870) & QBelts)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                             DataFormated & ResourceStrings.GetString(82438990) & PageCounter & ResourceStrings.GetString(82380222) & QToners)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                             DataFormated & ResourceStrings.GetString(82438990) & PageCounter & ResourceStrings.GetString(82380196) & QDrums)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                             DataFormated & ResourceStrings.GetString(82438990) & PageCounter & ResourceStrings.GetString(82380239) & QWasteToner)
            ' The differences are written in the order TotalLines, BeltSprecentagem,
            ' FusorPrecentagem, which is not the order in which they were computed.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                             DataFormated & ResourceStrings.GetString(82438990) & PageCounter & ResourceStrings.GetString(82379870) & TotalLines)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                             DataFormated & ResourceStrings.GetString(82438990) & PageCounter & ResourceStrings.GetString(82380147) & BeltSprecentagem)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                             DataFormated & ResourceStrings.GetString(82438990) & PageCounter & ResourceStrings.GetString(82380173) & FusorPrecentagem)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                             DataFormated & ResourceStrings.GetString(82438990) & PageCounter & ResourceStrings.GetString(82437485) & VPagesColor)
            _logger.TraceLog(ResourceStrings.GetString(82408122), ResourceStrings.GetString(82379655))


            ' Any exception that the per-supply handlers do not take, including one raised inside
            ' those handlers, is discarded by the empty Catch at the end of this block. The method
            ' then goes on to the alert lookups.
            Try

                ' These locals are shared by all ten supply groups. Each group overwrites them as
                ' it runs; they are not reset between groups.
                Dim tonerRemaing As String = String.Empty
                Dim PTonerRemain As String = String.Empty
                Dim Toner_Type As String = String.Empty
                Dim Toner_Remeining As String = String.Empty
                Dim Toner_Color As String = String.Empty
                Dim TonerRemain As Integer = 0

                ' PData and POid stay the same for the whole device: the serial and PageCounter
                ' are written into every detail line and every SaveSupplyLevel call.
                Dim PData As String = _deviceSerial
                Dim POid As String = PageCounter
                ' This uses the same resource key as Typo, so SaveSupplyLevel receives the same
                ' text that WriteXMLData and SaveInventoryReport get as Typo.
                Dim POidTonerTypeIndex As String = ResourceStrings.GetString(82364652)


                ' First supply group: description at position 19, divisor at 20, dividend at 21,
                ' labelled with _dh.Toner and _dh.Color_Yellow. Unlike the other nine groups, it
                ' writes GPMponto into the detail line and SaveSupplyLevel where the others write
                ' QBelts.
                Try

                    ' The description is trimmed, a resource-defined substring is replaced by
                    ' another resource text, commas become spaces, and the result is split on ';'.
                    ' For example, when that substring is absent, " Cart A,1;TypeX " becomes "Cart
                    ' A 1;TypeX" and splits into "Cart A 1" and "TypeX".
                    Cartuxo = CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                    ResourceStrings.GetString(82414538), CallType.Get, 19),
                                         ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim.Replace(
                                             ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    ' Split always returns at least one element, so Cartuxo(0) exists even when
                    ' the text is empty.
                    tonerRemaing = Cartuxo(0)
                    PTonerRemain = String.Empty
                    ' A description without ';' has no second part. The IndexOutOfRangeException
                    ' is caught here, Toner_Type becomes empty, and the group continues.
                    Try
                        Toner_Type = Cartuxo(1)

                    Catch ex As Exception
                        Toner_Type = String.Empty

                    End Try

                    ' The category and colour labels come from _dh, not from the printer. Only the
                    ' description and the two numbers vary per device.
                    Toner_Remeining = _dh.Toner

                    Toner_Color = _dh.Color_Yellow

                    ' The / operator divides the two Integers as Double, and CInt then rounds the
                    ' product half to even. Dividend 750 with divisor 1000 gives 75. Dividend 1
                    ' with divisor 8 gives 12.5, which rounds to 12. A divisor of 0 gives infinity
                    ' or NaN, so CInt throws OverflowException, and this group goes to its Catch
                    ' with no detail line and no save.
                    TonerRemain = CInt(CInt(CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                                  ResourceStrings.GetString(82414538), CallType.Get, 21),
                                                       ResourceStrings.GetString(82414521), CallType.Get).ToString) /
                                       CInt(CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                                  ResourceStrings.GetString(82414538), CallType.Get, 20),
                                                       ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)

                    ' The line is added before SaveSupplyLevel runs. If the save throws, this supply
                    ' keeps its detail line even though the catch logs it as failed.
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & PData & ResourceStrings.GetString(82438990) &
                                     OnlyTimeFormated & ResourceStrings.GetString(82438990) & POid & ResourceStrings.GetString(82438990) &
                                     GPMponto & ResourceStrings.GetString(82438990) & tonerRemaing & ResourceStrings.GetString(82438990) &
                                     Toner_Type & ResourceStrings.GetString(82438990) & PTonerRemain & ResourceStrings.GetString(82438990) &
                                     Toner_Remeining & ResourceStrings.GetString(82438990) & TonerRemain & ResourceStrings.GetString(82438990) &
                                     Toner_Color)

                    ' The arguments are positional: name, serial, time, VersionControl,
                    ' POidTonerTypeIndex, POid, category label, colour label, description,
                    ' per-group counter, Toner_Type and the rounded percentage. Reordering them
                    ' changes which value lands in which parameter.
                    SaveSupplyLevel(_deviceName, PData, OnlyTimeFormated, VersionControl, POidTonerTypeIndex, POid, Toner_Remeining,
                              Toner_Color,
                              tonerRemaing, GPMponto, Toner_Type, TonerRemain)

                Catch ex As Exception

                    ' The three trace entries share a category built from VersionControl and POid.
                    ' The locals carry over between groups, so a failure before tonerRemaing or
                    ' Toner_Color is reassigned logs the previous group's values, or empty strings
                    ' in this first group.
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & VersionControl & ResourceStrings.GetString(82413855) & POid,
                                     ResourceStrings.GetString(82438937) & tonerRemaing & ResourceStrings.GetString(82414465) & Toner_Color)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & VersionControl & ResourceStrings.GetString(82413855) & POid,
                                     ResourceStrings.GetString(82439418) & VersionControl & ResourceStrings.GetString(82414465) & POid)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & VersionControl & ResourceStrings.GetString(82413855) & POid, ex.Message)
                End Try


                ' Second group: positions 22, 23 and 24, labelled toner and magenta. From this
                ' group on, the detail line and the save carry QBelts as the counter.
                Try

                    Cartuxo = CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                    ResourceStrings.GetString(82414538), CallType.Get, 22),
                                         ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim.Replace(
                                             ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    tonerRemaing = Cartuxo(0)
                    PTonerRemain = String.Empty
                    Try
                        Toner_Type = Cartuxo(1)

                    Catch ex As Exception
                        Toner_Type = String.Empty

                    End Try

                    Toner_Remeining = _dh.Toner

                    Toner_Color = _dh.Color_Magenta

                    TonerRemain = CInt(CInt(CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                                  ResourceStrings.GetString(82414538), CallType.Get, 24),
                                                       ResourceStrings.GetString(82414521), CallType.Get).ToString) /
                                       CInt(CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                                  ResourceStrings.GetString(82414538), CallType.Get, 23),
                                                       ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)

                    ' Detail lines have eleven separator-joined fields: name, serial, time,
                    ' PageCounter, counter, description, Toner_Type, PTonerRemain (always empty),
                    ' category label, percentage and colour label.
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & PData & ResourceStrings.GetString(82438990) &
                                     OnlyTimeFormated & ResourceStrings.GetString(82438990) & POid & ResourceStrings.GetString(82438990) &
                                     QBelts & ResourceStrings.GetString(82438990) & tonerRemaing & ResourceStrings.GetString(82438990) &
                                     Toner_Type & ResourceStrings.GetString(82438990) & PTonerRemain & ResourceStrings.GetString(82438990) &
                                     Toner_Remeining & ResourceStrings.GetString(82438990) & TonerRemain & ResourceStrings.GetString(82438990) &
                                     Toner_Color)

                    SaveSupplyLevel(_deviceName, PData, OnlyTimeFormated, VersionControl, POidTonerTypeIndex, POid, Toner_Remeining,
                              Toner_Color,
                              tonerRemaing, QBelts, Toner_Type, TonerRemain)

                Catch ex As Exception

                    _logger.TraceLog(ResourceStrings.GetString(82438982) & VersionControl & ResourceStrings.GetString(82413855) & POid,
                                     ResourceStrings.GetString(82438937) & tonerRemaing & ResourceStrings.GetString(82414465) & Toner_Color)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & VersionControl & ResourceStrings.GetString(82413855) & POid,
                                     ResourceStrings.GetString(82439418) & VersionControl & ResourceStrings.GetString(82414465) & POid)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & VersionControl & ResourceStrings.GetString(82413855) & POid, ex.Message)
                End Try

                ' Third group: positions 25, 26 and 27, labelled toner and cyan. Positions 28 to
                ' 30 are not read, so the next group starts at 31.
                Try

                    Cartuxo = CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                    ResourceStrings.GetString(82414538), CallType.Get, 25),
                                         ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim.Replace(
                                             ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    tonerRemaing = Cartuxo(0)
                    PTonerRemain = String.Empty
                    Try
                        Toner_Type = Cartuxo(1)

                    Catch ex As Exception
                        Toner_Type = String.Empty

                    End Try

                    Toner_Remeining = _dh.Toner

                    Toner_Color = _dh.Color_Cyan

                    TonerRemain = CInt(CInt(CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                                  ResourceStrings.GetString(82414538), CallType.Get, 27),
                                                       ResourceStrings.GetString(82414521), CallType.Get).ToString) /
                                       CInt(CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                                  ResourceStrings.GetString(82414538), CallType.Get, 26),
                                                       ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)

                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & PData & ResourceStrings.GetString(82438990) &
                                     OnlyTimeFormated & ResourceStrings.GetString(82438990) & POid & ResourceStrings.GetString(82438990) &
                                     QBelts & ResourceStrings.GetString(82438990) & tonerRemaing & ResourceStrings.GetString(82438990) &
                                     Toner_Type & ResourceStrings.GetString(82438990) & PTonerRemain & ResourceStrings.GetString(82438990) &
                                     Toner_Remeining & ResourceStrings.GetString(82438990) & TonerRemain & ResourceStrings.GetString(82438990) &
                                     Toner_Color)

                    SaveSupplyLevel(_deviceName, PData, OnlyTimeFormated, VersionControl, POidTonerTypeIndex, POid, Toner_Remeining,
                              Toner_Color,
                              tonerRemaing, QBelts, Toner_Type, TonerRemain)

                Catch ex As Exception

                    _logger.TraceLog(ResourceStrings.GetString(82438982) & VersionControl & ResourceStrings.GetString(82413855) & POid,
                                     ResourceStrings.GetString(82438937) & tonerRemaing & ResourceStrings.GetString(82414465) & Toner_Color)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & VersionControl & ResourceStrings.GetString(82413855) & POid,
                                     ResourceStrings.GetString(82439418) & VersionControl & ResourceStrings.GetString(82414465) & POid)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & VersionControl & ResourceStrings.GetString(82413855) & POid, ex.Message)
                End Try

                ' Fourth group: positions 31, 32 and 33, the first group to use
                ' _dh.Drum_Photoconductor, with black as its colour.
                Try

                    Cartuxo = CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                    ResourceStrings.GetString(82414538), CallType.Get, 31),
                                         ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim.Replace(
                                             ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    tonerRemaing = Cartuxo(0)
                    PTonerRemain = String.Empty
                    Try
                        Toner_Type = Cartuxo(1)

                    Catch ex As Exception
                        Toner_Type = String.Empty

                    End Try

                    ' Groups four to seven use the drum label and take their colours in the order
                    ' black, yellow, magenta, cyan.
                    Toner_Remeining = _dh.Drum_Photoconductor

                    Toner_Color = _dh.Color_Black

                    TonerRemain = CInt(CInt(CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                                  ResourceStrings.GetString(82414538), CallType.Get, 33),
                                                       ResourceStrings.GetString(82414521), CallType.Get).ToString) /
                                       CInt(CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                                  ResourceStrings.GetString(82414538), CallType.Get, 32),
                                                       ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)

                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & PData & ResourceStrings.GetString(82438990) &
                                     OnlyTimeFormated & ResourceStrings.GetString(82438990) & POid & ResourceStrings.GetString(82438990) &
                                     QBelts & ResourceStrings.GetString(82438990) & tonerRemaing & ResourceStrings.GetString(82438990) &
                                     Toner_Type & ResourceStrings.GetString(82438990) & PTonerRemain & ResourceStrings.GetString(82438990) &
                                     Toner_Remeining & ResourceStrings.GetString(82438990) & TonerRemain & ResourceStrings.GetString(82438990) &
                                     Toner_Color)

                    SaveSupplyLevel(_deviceName, PData, OnlyTimeFormated, VersionControl, POidTonerTypeIndex, POid, Toner_Remeining,
                              Toner_Color,
                              tonerRemaing, QBelts, Toner_Type, TonerRemain)

                Catch ex As Exception

                    _logger.TraceLog(ResourceStrings.GetString(82438982) & VersionControl & ResourceStrings.GetString(82413855) & POid,
                                     ResourceStrings.GetString(82438937) & tonerRemaing & ResourceStrings.GetString(82414465) & Toner_Color)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & VersionControl & ResourceStrings.GetString(82413855) & POid,
                                     ResourceStrings.GetString(82439418) & VersionControl & ResourceStrings.GetString(82414465) & POid)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & VersionControl & ResourceStrings.GetString(82413855) & POid, ex.Message)
                End Try


                ' Fifth group: positions 34, 35 and 36, labelled drum and yellow.
                Try

                    Cartuxo = CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                    ResourceStrings.GetString(82414538), CallType.Get, 34),
                                         ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim.Replace(
                                             ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    tonerRemaing = Cartuxo(0)
                    PTonerRemain = String.Empty
                    Try
                        Toner_Type = Cartuxo(1)

                    Catch ex As Exception
                        Toner_Type = String.Empty

                    End Try

                    Toner_Remeining = _dh.Drum_Photoconductor

                    Toner_Color = _dh.Color_Yellow

                    ' For this group, dividend 0 with divisor 100 gives 0. A negative dividend
                    ' such as -2 with divisor 100 gives -0.02, which CInt rounds to 0.
                    TonerRemain = CInt(CInt(CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                                  ResourceStrings.GetString(82414538), CallType.Get, 36),
                                                       ResourceStrings.GetString(82414521), CallType.Get).ToString) /
                                       CInt(CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                                  ResourceStrings.GetString(82414538), CallType.Get, 35),
                                                       ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)


                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & PData & ResourceStrings.GetString(82438990) &
                                     OnlyTimeFormated & ResourceStrings.GetString(82438990) & POid & ResourceStrings.GetString(82438990) &
                                     QBelts & ResourceStrings.GetString(82438990) & tonerRemaing & ResourceStrings.GetString(82438990) &
                                     Toner_Type & ResourceStrings.GetString(82438990) & PTonerRemain & ResourceStrings.GetString(82438990) &
                                     Toner_Remeining & ResourceStrings.GetString(82438990) & TonerRemain & ResourceStrings.GetString(82438990) &
                                     Toner_Color)

                    SaveSupplyLevel(_deviceName, PData, OnlyTimeFormated, VersionControl, POidTonerTypeIndex, POid, Toner_Remeining,
                              Toner_Color,
                              tonerRemaing, QBelts, Toner_Type, TonerRemain)

                Catch ex As Exception

                    _logger.TraceLog(ResourceStrings.GetString(82438982) & VersionControl & ResourceStrings.GetString(82413855) & POid,
                                     ResourceStrings.GetString(82438937) & tonerRemaing & ResourceStrings.GetString(82414465) & Toner_Color)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & VersionControl & ResourceStrings.GetString(82413855) & POid,
                                     ResourceStrings.GetString(82439418) & VersionControl & ResourceStrings.GetString(82414465) & POid)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & VersionControl & ResourceStrings.GetString(82413855) & POid, ex.Message)
                End Try


                ' Sixth group: positions 37, 38 and 39, labelled drum and magenta.
                Try

                    Cartuxo = CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                    ResourceStrings.GetString(82414538), CallType.Get, 37),
                                         ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim.Replace(
                                             ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    tonerRemaing = Cartuxo(0)
                    PTonerRemain = String.Empty
                    Try
                        Toner_Type = Cartuxo(1)

                    Catch ex As Exception
                        Toner_Type = String.Empty

                    End Try

                    Toner_Remeining = _dh.Drum_Photoconductor

                    Toner_Color = _dh.Color_Magenta

                    TonerRemain = CInt(CInt(CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                                  ResourceStrings.GetString(82414538), CallType.Get, 39),
                                                       ResourceStrings.GetString(82414521), CallType.Get).ToString) /
                                       CInt(CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                                  ResourceStrings.GetString(82414538), CallType.Get, 38),
                                                       ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)


                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & PData & ResourceStrings.GetString(82438990) &
                                     OnlyTimeFormated & ResourceStrings.GetString(82438990) & POid & ResourceStrings.GetString(82438990) &
                                     QBelts & ResourceStrings.GetString(82438990) & tonerRemaing & ResourceStrings.GetString(82438990) &
                                     Toner_Type & ResourceStrings.GetString(82438990) & PTonerRemain & ResourceStrings.GetString(82438990) &
                                     Toner_Remeining & ResourceStrings.GetString(82438990) & TonerRemain & ResourceStrings.GetString(82438990) &
                                     Toner_Color)

                    SaveSupplyLevel(_deviceName, PData, OnlyTimeFormated, VersionControl, POidTonerTypeIndex, POid, Toner_Remeining,
                              Toner_Color,
                              tonerRemaing, QBelts, Toner_Type, TonerRemain)

                Catch ex As Exception

                    _logger.TraceLog(ResourceStrings.GetString(82438982) & VersionControl & ResourceStrings.GetString(82413855) & POid,
                                     ResourceStrings.GetString(82438937) & tonerRemaing & ResourceStrings.GetString(82414465) & Toner_Color)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & VersionControl & ResourceStrings.GetString(82413855) & POid,
                                     ResourceStrings.GetString(82439418) & VersionControl & ResourceStrings.GetString(82414465) & POid)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & VersionControl & ResourceStrings.GetString(82413855) & POid, ex.Message)
                End Try


                ' Seventh group: positions 40, 41 and 42, labelled drum and cyan.
                Try

                    Cartuxo = CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                    ResourceStrings.GetString(82414538), CallType.Get, 40),
                                         ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim.Replace(
                                             ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    tonerRemaing = Cartuxo(0)
                    PTonerRemain = String.Empty
                    Try
                        Toner_Type = Cartuxo(1)

                    Catch ex As Exception
                        Toner_Type = String.Empty

                    End Try

                    Toner_Remeining = _dh.Drum_Photoconductor

                    Toner_Color = _dh.Color_Cyan

                    TonerRemain = CInt(CInt(CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                                  ResourceStrings.GetString(82414538), CallType.Get, 42),
                                                       ResourceStrings.GetString(82414521), CallType.Get).ToString) /
                                       CInt(CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                                  ResourceStrings.GetString(82414538), CallType.Get, 41),
                                                       ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)

                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & PData & ResourceStrings.GetString(82438990) &
                                     OnlyTimeFormated & ResourceStrings.GetString(82438990) & POid & ResourceStrings.GetString(82438990) &
                                     QBelts & ResourceStrings.GetString(82438990) & tonerRemaing & ResourceStrings.GetString(82438990) &
                                     Toner_Type & ResourceStrings.GetString(82438990) & PTonerRemain & ResourceStrings.GetString(82438990) &
                                     Toner_Remeining & ResourceStrings.GetString(82438990) & TonerRemain & ResourceStrings.GetString(82438990) &
                                     Toner_Color)

                    SaveSupplyLevel(_deviceName, PData, OnlyTimeFormated, VersionControl, POidTonerTypeIndex, POid, Toner_Remeining,
                              Toner_Color,
                              tonerRemaing, QBelts, Toner_Type, TonerRemain)

                Catch ex As Exception

                    _logger.TraceLog(ResourceStrings.GetString(82438982) & VersionControl & ResourceStrings.GetString(82413855) & POid,
                                     ResourceStrings.GetString(82438937) & tonerRemaing & ResourceStrings.GetString(82414465) & Toner_Color)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & VersionControl & ResourceStrings.GetString(82413855) & POid,
                                     ResourceStrings.GetString(82439418) & VersionControl & ResourceStrings.GetString(82414465) & POid)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & VersionControl & ResourceStrings.GetString(82413855) & POid, ex.Message)
                End Try


                ' Eighth group: positions 43, 44 and 45. It is the only group labelled _dh.Fuser,
                ' and its colour label is _dh.Color_Na.
                Try

                    Cartuxo = CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                    ResourceStrings.GetString(82414538), CallType.Get, 43),
                                         ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim.Replace(
                                             ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    tonerRemaing = Cartuxo(0)
                    PTonerRemain = String.Empty
                    Try
                        Toner_Type = Cartuxo(1)

                    Catch ex As Exception
                        Toner_Type = String.Empty

                    End Try

                    Toner_Remeining = _dh.Fuser

                    Toner_Color = _dh.Color_Na

                    ' Equal dividend and divisor give exactly 100. A dividend above the divisor
                    ' gives more than 100, because nothing clamps the ratio; 1200 over 1000 gives
                    ' 120.
                    TonerRemain = CInt(CInt(CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                                  ResourceStrings.GetString(82414538), CallType.Get, 45),
                                                       ResourceStrings.GetString(82414521), CallType.Get).ToString) /
                                       CInt(CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                                  ResourceStrings.GetString(82414538), CallType.Get, 44),
                                                       ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)


                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & PData & ResourceStrings.GetString(82438990) &
                                     OnlyTimeFormated & ResourceStrings.GetString(82438990) & POid & ResourceStrings.GetString(82438990) &
                                     QBelts & ResourceStrings.GetString(82438990) & tonerRemaing & ResourceStrings.GetString(82438990) &
                                     Toner_Type & ResourceStrings.GetString(82438990) & PTonerRemain & ResourceStrings.GetString(82438990) &
                                     Toner_Remeining & ResourceStrings.GetString(82438990) & TonerRemain & ResourceStrings.GetString(82438990) &
                                     Toner_Color)

                    SaveSupplyLevel(_deviceName, PData, OnlyTimeFormated, VersionControl, POidTonerTypeIndex, POid, Toner_Remeining,
                              Toner_Color,
                              tonerRemaing, QBelts, Toner_Type, TonerRemain)

                Catch ex As Exception

                    _logger.TraceLog(ResourceStrings.GetString(82438982) & VersionControl & ResourceStrings.GetString(82413855) & POid,
                                     ResourceStrings.GetString(82438937) & tonerRemaing & ResourceStrings.GetString(82414465) & Toner_Color)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & VersionControl & ResourceStrings.GetString(82413855) & POid,
                                     ResourceStrings.GetString(82439418) & VersionControl & ResourceStrings.GetString(82414465) & POid)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & VersionControl & ResourceStrings.GetString(82413855) & POid, ex.Message)
                End Try


                ' Ninth group: positions 46, 47 and 48, back to the toner label, with black as the
                ' colour.
                Try

                    Cartuxo = CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                    ResourceStrings.GetString(82414538), CallType.Get, 46),
                                         ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim.Replace(
                                             ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    tonerRemaing = Cartuxo(0)
                    PTonerRemain = String.Empty
                    Try
                        Toner_Type = Cartuxo(1)

                    Catch ex As Exception
                        Toner_Type = String.Empty

                    End Try

                    Toner_Remeining = _dh.Toner

                    Toner_Color = _dh.Color_Black
                    TonerRemain = CInt(CInt(CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                                  ResourceStrings.GetString(82414538), CallType.Get, 48),
                                                       ResourceStrings.GetString(82414521), CallType.Get).ToString) /
                                       CInt(CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                                  ResourceStrings.GetString(82414538), CallType.Get, 47),
                                                       ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)


                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & PData & ResourceStrings.GetString(82438990) &
                                     OnlyTimeFormated & ResourceStrings.GetString(82438990) & POid & ResourceStrings.GetString(82438990) &
                                     QBelts & ResourceStrings.GetString(82438990) & tonerRemaing & ResourceStrings.GetString(82438990) &
                                     Toner_Type & ResourceStrings.GetString(82438990) & PTonerRemain & ResourceStrings.GetString(82438990) &
                                     Toner_Remeining & ResourceStrings.GetString(82438990) & TonerRemain & ResourceStrings.GetString(82438990) &
                                     Toner_Color)
                    SaveSupplyLevel(_deviceName, PData, OnlyTimeFormated, VersionControl, POidTonerTypeIndex, POid, Toner_Remeining,
                              Toner_Color,
                              tonerRemaing, QBelts, Toner_Type, TonerRemain)

                Catch ex As Exception

                    _logger.TraceLog(ResourceStrings.GetString(82438982) & VersionControl & ResourceStrings.GetString(82413855) & POid,
                                     ResourceStrings.GetString(82438937) & tonerRemaing & ResourceStrings.GetString(82414465) & Toner_Color)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & VersionControl & ResourceStrings.GetString(82413855) & POid,
                                     ResourceStrings.GetString(82439418) & VersionControl & ResourceStrings.GetString(82414465) & POid)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & VersionControl & ResourceStrings.GetString(82413855) & POid, ex.Message)
                End Try


                ' Tenth and last group: positions 49, 50 and 51. Groups nine and ten both use the
                ' toner label and differ only in colour label, _dh.Color_Black against
                ' _dh.Color_Black_K2.
                Try

                    Cartuxo = CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                    ResourceStrings.GetString(82414538), CallType.Get, 49),
                                         ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim.Replace(
                                             ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(","c, " "c).Split(";"c)
                    tonerRemaing = Cartuxo(0)
                    PTonerRemain = String.Empty
                    Try
                        Toner_Type = Cartuxo(1)

                    Catch ex As Exception
                        Toner_Type = String.Empty

                    End Try

                    Toner_Remeining = _dh.Toner

                    Toner_Color = _dh.Color_Black_K2
                    ' The dividend is at 51 and the divisor at 50. Swapping these positions would
                    ' invert the ratio: 250 over 1000 gives 25, but 1000 over 250 would give 400.
                    TonerRemain = CInt(CInt(CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                                  ResourceStrings.GetString(82414538), CallType.Get, 51),
                                                       ResourceStrings.GetString(82414521), CallType.Get).ToString) /
                                       CInt(CallByName(CallByName(CallByName(objResultado, ResourceStrings.GetString(82414544), CallType.Get),
                                                                  ResourceStrings.GetString(82414538), CallType.Get, 50),
                                                       ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)


                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & PData & ResourceStrings.GetString(82438990) &
                                     OnlyTimeFormated & ResourceStrings.GetString(82438990) & POid & ResourceStrings.GetString(82438990) &
                                     QBelts & ResourceStrings.GetString(82438990) & tonerRemaing & ResourceStrings.GetString(82438990) &
                                     Toner_Type & ResourceStrings.GetString(82438990) & PTonerRemain & ResourceStrings.GetString(82438990) &
                                     Toner_Remeining & ResourceStrings.GetString(82438990) & TonerRemain & ResourceStrings.GetString(82438990) &
                                     Toner_Color)
                    SaveSupplyLevel(_deviceName, PData, OnlyTimeFormated, VersionControl, POidTonerTypeIndex, POid, Toner_Remeining,
                              Toner_Color,
                              tonerRemaing, QBelts, Toner_Type, TonerRemain)

                Catch ex As Exception

                    _logger.TraceLog(ResourceStrings.GetString(82438982) & VersionControl & ResourceStrings.GetString(82413855) & POid,
                                     ResourceStrings.GetString(82438937) & tonerRemaing & ResourceStrings.GetString(82414465) & Toner_Color)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & VersionControl & ResourceStrings.GetString(82413855) & POid,
                                     ResourceStrings.GetString(82439418) & VersionControl & ResourceStrings.GetString(82414465) & POid)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & VersionControl & ResourceStrings.GetString(82413855) & POid, ex.Message)
                End Try

            Catch ex As Exception

            End Try


            'LOAD ALL PRINTER ALERTS

            Alertas = GetDeviceAlerts(SiteAddress, CommunityVal, VersionSnmp)

            ' This call and the GetDeviceAlerts call above it run outside the inner Try. An
            ' exception from either one skips WriteXMLData and SaveInventoryReport, and only an
            ' SnmpException is logged here. This lookup also receives PageCounter, the device
            ' name, the serial and GPMponto.
            Eventos = _deviceEvents.GetDeviceAlerts(SiteAddress, CommunityVal,
                                                    VersionSnmp, PageCounter, _deviceName, _deviceSerial, GPMponto)

            ' If WriteXMLData throws, SaveInventoryReport does not run. Both failures end up in the same
            ' _errorLog entry.
            Try

                'Save printer data to XML
                WriteXMLData(SiteAddress, CommunityVal, VersionSnmp, Typo, VersionControl, PageCounter,
                             DataFormated)

                'Save printer data to DataBase
                SaveInventoryReport(_deviceName, _deviceSerial, DataFormated, Typo, VersionControl, PageCounter,
                            Cabecario(0),
                            Machine, String.Empty, VersaoPrinter, MacAdd, SiteAddress,
                            DeviceId, VDescriptionPrinteres, VSerialPrinter)

            Catch ex As Exception
                ' The error block opens and closes with the same resource line. Between them are
                ' two timestamped lines: a fixed message and the exception message. The timestamps
                ' use the DataFormated format but take a fresh Now.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError is called after all four entries are added, so it sees the
                ' complete block.
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' SNMP agent maze have return meaning error
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' The SNMP error block has five entries: the two frame lines, a fixed message,
            ' SiteAddress and the exception message, so the failing printer can be identified from
            ' _errorLog.
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82365114))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & SiteAddress)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' As in the write-step handler, this is called once per failure, after the whole block
            ' has been added.
            GravaLogError()
        End Try
    End Sub

End Class
