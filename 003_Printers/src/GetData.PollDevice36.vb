' Polls one printer over SNMP and turns its page counters, scan counters and consumable levels
' into delimited text lines and save calls. The method first clears the shared _reportLines and
' _detailLines buffers. It then reads the identity and counter values, and emits six report lines.
' Next come nine supply blocks, each in its own Try, so one failed reading drops only that supply.
' Counters are read before the supplies because every supply line and save carries either
' totalPages or colorPages. Alerts, events, the XML write and the inventory report come last.
Imports System.IO.Ports
Imports System.Data
Imports System.Data.OleDb
Imports TorneRo.Resources
Imports System.Net
Imports System.Text
Imports System.Net.NetworkInformation
Imports System.Management
Imports System.Drawing
Imports System.Security.Cryptography
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Rotate Consumables"
    ''' <summary>
    ''' Reads all values through the QueryValueText and QueryValueInt helpers, passing the raw
    ''' address, community and version strings. The agentParams built here are used only by the
    ''' single batched request further down. The verificaDadosReais argument is not read anywhere in
    ''' the body.
    ''' </summary>
    Private Sub PollDevice36(ByVal ipAddress As String, ByVal community As String, ByVal version As String, ByVal verificaDadosReais As Boolean)
        _logger.TraceLog(ResourceStrings.GetString(82426317), ResourceStrings.GetString(82344223))

        Try
            Dim SourceProg As String
            Dim SourceAccess As String
            Dim Toner As String
            Dim RemnantLifePercent As Integer
            Dim Color As String
            Dim location As String
            Dim supplyKind As String
            Dim dateTimeText As String
            Dim colorPages As Integer
            Dim printerDescription As String
            Dim printerOid As String
            Dim requestPdu As SnmpSharpNet.Pdu
            Dim totalPages As Integer
            Dim dateText As String
            Dim deviceStatus As String
            Dim agentParams As SnmpSharpNet.AgentParameters
            Dim monoPages As Integer

            ' The community string is wrapped as an SNMP OctetString and becomes the credential
            ' inside agentParams. The protocol version is assigned separately by the Select Case
            ' below.
            Dim communityString As New SnmpSharpNet.OctetString(community)
            agentParams = New SnmpSharpNet.AgentParameters(communityString)
            Dim HP_Name As String = ResourceStrings.GetString(82443000)
            Dim V3cv As String = ResourceStrings.GetString(82439333)
            ' Both timestamps are formatted once, so every report line, detail line and save from
            ' this poll carries the same date text. The error log below is the exception, because
            ' it formats DateTime.Now again for each line it writes.
            dateText = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            dateTimeText = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' These are shared class fields, so clearing them first keeps lines from an earlier
            ' device poll out of this one's output.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The input is upper-cased and trimmed before it is compared, so a match needs the
            ' resource strings in that same form. If nothing matches, agentParams.Version is left
            ' as it was.
            Select Case version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1
                    Dim v1Packet As New SnmpSharpNet.SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2
                    Dim v2Packet As New SnmpSharpNet.SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3
                    Dim v3Packet As New SnmpSharpNet.SnmpV3Packet

            End Select

            ' The UdpTarget arguments are the agent address, UDP port 161, a 2000 millisecond
            ' timeout and 1 retry.
            Dim agentAddress As New SnmpSharpNet.IpAddress(ipAddress)
            Dim target As New SnmpSharpNet.UdpTarget(agentAddress, 161, 2000, 1)

            '****************************************************
            'Get Dados Impresso
            '****************************************************
            requestPdu = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
            ' The ten OIDs are placed in one Get PDU, so they travel to the agent as a single
            ' request.
            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439233))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82335412))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397990))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398015))
            requestPdu.VbList.Add(ResourceStrings.GetString(82340765))
            requestPdu.VbList.Add(ResourceStrings.GetString(82341743))
            requestPdu.VbList.Add(ResourceStrings.GetString(82340719))

            '****************************************************
            'Processa request de Dados Impresso
            '****************************************************
            Try
                ' An SnmpException thrown here skips every step below and lands in the outer
                ' Catch. No report lines, supplies or inventory are produced for this device in
                ' that case.
                target.Request(requestPdu, agentParams)
            Finally
                ' The Finally closes the UDP socket whether or not the request throws.
                target.Close()
            End Try

            '****************************************************
            'Dados Impresso
            '****************************************************

            printerDescription = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82386066))
            ' The printer OID comes from a resource constant and is not queried. The same value is
            ' handed to every SaveSupplyLevel call and to the inventory save.
            printerOid = ResourceStrings.GetString(82335435)
            Dim HP_Serial_Doc As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82439233))
            Dim printerModel As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442456))
            deviceStatus = String.Empty

            ' The raw status text is mapped to one of five display strings. Any other value,
            ' including an empty reply, leaves deviceStatus as String.Empty.
            Select Case QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442432))
                Case ResourceStrings.GetString(82437027)
                    deviceStatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    deviceStatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    deviceStatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    deviceStatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    deviceStatus = ResourceStrings.GetString(82436943)
            End Select

            location = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82339158))
            Dim counterText As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82338858))
            ' The resource substring is stripped before HexToString converts the remaining text.
            ' This is done for both the toner name and the sub-area value.
            Dim HP_Toner_Name As String = HexToString(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim HP_Sub_Area As String = HexToString(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            '*****************************************************
            totalPages = 0
            ' totalPages is the sum of the mono and colour readings. For example, 12000 mono pages
            ' and 3000 colour pages give 15000.
            monoPages = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82338528))
            colorPages = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82338483))
            totalPages = colorPages + monoPages

            '*****************************************************
            Dim scanCount1 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82344883))
            ' The report lines below write the third scan counter first, then the first and the
            ' second, so line order does not follow query order.
            Dim scanCount2 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82344837))
            Dim scanCount3 As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82338247))

            '*****************************************************

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82436922) & totalPages)
            ' Each report line joins device name, serial, date and location with the 82438990
            ' separator. The per-counter label string is then appended directly, followed by the
            ' value, so the label must carry its own separator if one is wanted.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82443894) & monoPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82443870) & colorPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82344791) & scanCount3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82344764) & scanCount1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82344738) & scanCount2)

            '***************************************
            Try

                ' Every supply block resets its six working fields before filling them, so no
                ' value carries over from the previous block.
                SourceProg = String.Empty
                SourceAccess = String.Empty
                supplyKind = String.Empty
                Toner = String.Empty
                ' Assigning Nothing to an Integer sets it to 0.
                RemnantLifePercent = Nothing
                Color = String.Empty

                ' The source text is read first. If this query throws, the block ends before any
                ' percentage is computed.
                SourceProg = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442369))
                SourceAccess = _dh.Spl_Serial_Doc
                supplyKind = ResourceStrings.GetString(82392178)
                Toner = _dh.Toner
                ' The percentage is level divided by maximum times 100, and VB "/" does this in
                ' floating point. For example, 3200 / 8000 * 100 = 40. CInt rounds halves to even,
                ' so 2.5 becomes 2. A maximum of 0 gives Infinity or NaN, CInt then throws, and
                ' the empty Catch skips both the detail line and the save for this supply.
                RemnantLifePercent = CInt(QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82442309)) / QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82442339)) * 100)
                Color = _dh.Color_Black

                ' Detail line field order is name, serial, timestamp, location, counter, source,
                ' serial doc, supply kind, supply name, percent and colour. The black toner line
                ' uses totalPages as its counter.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeText & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & SourceProg & ResourceStrings.GetString(82438990) & SourceAccess & ResourceStrings.GetString(82438990) & supplyKind & ResourceStrings.GetString(82438990) & Toner & ResourceStrings.GetString(82438990) & RemnantLifePercent & ResourceStrings.GetString(82438990) & Color)


                ' The save runs after the detail line is added. If SaveSupplyLevel throws, the
                ' detail line is already recorded but later supplies are unaffected.
                SaveSupplyLevel(_deviceName, _deviceSerial, dateTimeText, printerDescription, printerOid, location, Toner, Color, SourceProg, totalPages, SourceAccess, RemnantLifePercent)

            Catch ex As Exception

            End Try


            ' The cyan toner block follows the same steps as the black one but reports colorPages
            ' as its counter.
            Try

                SourceProg = String.Empty
                SourceAccess = String.Empty
                supplyKind = String.Empty
                Toner = String.Empty
                RemnantLifePercent = Nothing
                Color = String.Empty

                SourceProg = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442279))
                SourceAccess = _dh.Spl_Serial_Doc
                supplyKind = ResourceStrings.GetString(82392178)
                Toner = _dh.Toner


                ' The cyan percentage uses the same level/max*100 formula. A zero maximum again
                ' drops the whole cyan entry.
                RemnantLifePercent = CInt(QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82442715)) / QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82442745)) * 100)

                Color = _dh.Color_Cyan

                ' colorPages goes in the counter position here and in the matching save call
                ' below.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeText & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82438990) & colorPages & ResourceStrings.GetString(82438990) & SourceProg & ResourceStrings.GetString(82438990) & SourceAccess & ResourceStrings.GetString(82438990) & supplyKind & ResourceStrings.GetString(82438990) & Toner & ResourceStrings.GetString(82438990) & RemnantLifePercent & ResourceStrings.GetString(82438990) & Color)

                SaveSupplyLevel(_deviceName, _deviceSerial, dateTimeText, printerDescription, printerOid, location, Toner, Color, SourceProg, colorPages, SourceAccess, RemnantLifePercent)

            Catch ex As Exception

            End Try

            ' The magenta toner block follows the same pattern as cyan, including the colorPages
            ' counter.
            Try

                SourceProg = String.Empty
                SourceAccess = String.Empty
                supplyKind = String.Empty
                Toner = String.Empty
                RemnantLifePercent = Nothing
                Color = String.Empty

                SourceProg = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82437954))
                SourceAccess = _dh.Spl_Serial_Doc
                supplyKind = ResourceStrings.GetString(82392178)
                Toner = _dh.Toner

                ' For example, a level of 1500 and a maximum of 6000 give 25.
                RemnantLifePercent = CInt(QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82437894)) / QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82437924)) * 100)
                Color = _dh.Color_Magenta

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeText & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82438990) & colorPages & ResourceStrings.GetString(82438990) & SourceProg & ResourceStrings.GetString(82438990) & SourceAccess & ResourceStrings.GetString(82438990) & supplyKind & ResourceStrings.GetString(82438990) & Toner & ResourceStrings.GetString(82438990) & RemnantLifePercent & ResourceStrings.GetString(82438990) & Color)


                SaveSupplyLevel(_deviceName, _deviceSerial, dateTimeText, printerDescription, printerOid, location, Toner, Color, SourceProg, colorPages, SourceAccess, RemnantLifePercent)
            Catch ex As Exception

            End Try

            ' The yellow toner block follows the same pattern as cyan and magenta, with colorPages
            ' as the counter.
            Try

                SourceProg = String.Empty
                SourceAccess = String.Empty
                supplyKind = String.Empty
                Toner = String.Empty
                RemnantLifePercent = Nothing
                Color = String.Empty

                SourceProg = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442932))
                SourceAccess = _dh.Spl_Serial_Doc
                supplyKind = ResourceStrings.GetString(82392178)
                Toner = _dh.Toner

                ' An Integer overflow in the helper or a zero maximum throws here and is swallowed
                ' by the empty Catch below.
                RemnantLifePercent = CInt(QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82442856)) / QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82442902)) * 100)
                Color = _dh.Color_Yellow

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeText & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82438990) & colorPages & ResourceStrings.GetString(82438990) & SourceProg & ResourceStrings.GetString(82438990) & SourceAccess & ResourceStrings.GetString(82438990) & supplyKind & ResourceStrings.GetString(82438990) & Toner & ResourceStrings.GetString(82438990) & RemnantLifePercent & ResourceStrings.GetString(82438990) & Color)


                SaveSupplyLevel(_deviceName, _deviceSerial, dateTimeText, printerDescription, printerOid, location, Toner, Color, SourceProg, colorPages, SourceAccess, RemnantLifePercent)
            Catch ex As Exception

            End Try


            '********** DRUM
            Try

                ' The drum blocks reuse the same fields but set Toner to the drum member instead
                ' of the toner member.
                SourceProg = String.Empty
                SourceAccess = String.Empty
                supplyKind = String.Empty
                Toner = String.Empty
                RemnantLifePercent = Nothing
                Color = String.Empty

                SourceProg = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442826))
                SourceAccess = _dh.Spl_Serial_Doc
                supplyKind = ResourceStrings.GetString(82392178)
                Toner = _dh.Drum_Photoconductor


                ' The black drum percentage uses the same level/max*100 formula as the toners.
                RemnantLifePercent = CInt(QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82443236)) / QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82442754)) * 100)

                Color = _dh.Color_Black

                ' Like black toner, the black drum is paired with totalPages, while the three
                ' colour drums below use colorPages.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeText & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & SourceProg & ResourceStrings.GetString(82438990) & SourceAccess & ResourceStrings.GetString(82438990) & supplyKind & ResourceStrings.GetString(82438990) & Toner & ResourceStrings.GetString(82438990) & RemnantLifePercent & ResourceStrings.GetString(82438990) & Color)


                SaveSupplyLevel(_deviceName, _deviceSerial, dateTimeText, printerDescription, printerOid, location, Toner, Color, SourceProg, totalPages, SourceAccess, RemnantLifePercent)

            Catch ex As Exception

            End Try

            ' The cyan drum block has the same structure as the black drum block, with colorPages
            ' as its counter.
            Try

                SourceProg = String.Empty
                SourceAccess = String.Empty
                supplyKind = String.Empty
                Toner = String.Empty
                RemnantLifePercent = Nothing
                Color = String.Empty

                SourceProg = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82443206))
                SourceAccess = _dh.Spl_Serial_Doc
                supplyKind = ResourceStrings.GetString(82392178)
                Toner = _dh.Drum_Photoconductor

                ' A reading such as 45000 of 50000 gives 90.
                RemnantLifePercent = CInt(QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82443088)) / QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82443134)) * 100)

                Color = _dh.Color_Cyan

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeText & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82438990) & colorPages & ResourceStrings.GetString(82438990) & SourceProg & ResourceStrings.GetString(82438990) & SourceAccess & ResourceStrings.GetString(82438990) & supplyKind & ResourceStrings.GetString(82438990) & Toner & ResourceStrings.GetString(82438990) & RemnantLifePercent & ResourceStrings.GetString(82438990) & Color)


                SaveSupplyLevel(_deviceName, _deviceSerial, dateTimeText, printerDescription, printerOid, location, Toner, Color, SourceProg, colorPages, SourceAccess, RemnantLifePercent)

            Catch ex As Exception

            End Try

            ' The magenta drum block follows the same pattern as the cyan drum.
            Try

                SourceProg = String.Empty
                SourceAccess = String.Empty
                supplyKind = String.Empty
                Toner = String.Empty
                RemnantLifePercent = Nothing
                Color = String.Empty

                SourceProg = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82443058))
                SourceAccess = _dh.Spl_Serial_Doc
                supplyKind = ResourceStrings.GetString(82392178)
                Toner = _dh.Drum_Photoconductor


                ' The magenta drum percentage uses the same formula and is dropped on a zero
                ' maximum.
                RemnantLifePercent = CInt(QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82443468)) / QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82443498)) * 100)

                Color = _dh.Color_Magenta

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeText & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82438990) & colorPages & ResourceStrings.GetString(82438990) & SourceProg & ResourceStrings.GetString(82438990) & SourceAccess & ResourceStrings.GetString(82438990) & supplyKind & ResourceStrings.GetString(82438990) & Toner & ResourceStrings.GetString(82438990) & RemnantLifePercent & ResourceStrings.GetString(82438990) & Color)

                SaveSupplyLevel(_deviceName, _deviceSerial, dateTimeText, printerDescription, printerOid, location, Toner, Color, SourceProg, colorPages, SourceAccess, RemnantLifePercent)
            Catch ex As Exception

            End Try

            ' The yellow drum block follows the same pattern and is the last of the colour-paired
            ' entries.
            Try

                SourceProg = String.Empty
                SourceAccess = String.Empty
                supplyKind = String.Empty
                Toner = String.Empty
                RemnantLifePercent = Nothing
                Color = String.Empty

                SourceProg = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82443438))
                SourceAccess = _dh.Spl_Serial_Doc
                supplyKind = ResourceStrings.GetString(82392178)
                Toner = _dh.Drum_Photoconductor

                ' The yellow drum percentage uses the same level/max*100 formula.
                RemnantLifePercent = CInt(QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82443320)) / QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82443366)) * 100)

                Color = _dh.Color_Yellow

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeText & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82438990) & colorPages & ResourceStrings.GetString(82438990) & SourceProg & ResourceStrings.GetString(82438990) & SourceAccess & ResourceStrings.GetString(82438990) & supplyKind & ResourceStrings.GetString(82438990) & Toner & ResourceStrings.GetString(82438990) & RemnantLifePercent & ResourceStrings.GetString(82438990) & Color)

                SaveSupplyLevel(_deviceName, _deviceSerial, dateTimeText, printerDescription, printerOid, location, Toner, Color, SourceProg, colorPages, SourceAccess, RemnantLifePercent)
            Catch ex As Exception

            End Try

            ' The belt and fuser blocks use an inverted formula and carry the Color_Na colour
            ' member instead of a toner colour.
            Try

                SourceProg = String.Empty
                SourceAccess = String.Empty
                supplyKind = String.Empty
                Toner = String.Empty
                RemnantLifePercent = Nothing
                Color = String.Empty

                SourceProg = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82443290))
                SourceAccess = _dh.Spl_Serial_Doc
                supplyKind = ResourceStrings.GetString(82392178)
                Toner = _dh.Belt

                ' Division and multiplication bind tighter than subtraction, so this is 100 minus
                ' (used / max * 100). For example, 30000 used of 120000 gives 100 - 25 = 75. A
                ' zero maximum throws in CInt and skips the belt entry.
                RemnantLifePercent = CInt(100 - QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82443700)) / QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82443730)) * 100)

                Color = _dh.Color_Na

                ' The belt line uses totalPages as its counter, the same as the black supplies.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeText & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & SourceProg & ResourceStrings.GetString(82438990) & SourceAccess & ResourceStrings.GetString(82438990) & supplyKind & ResourceStrings.GetString(82438990) & Toner & ResourceStrings.GetString(82438990) & RemnantLifePercent & ResourceStrings.GetString(82438990) & Color)

                SaveSupplyLevel(_deviceName, _deviceSerial, dateTimeText, printerDescription, printerOid, location, Toner, Color, SourceProg, totalPages, SourceAccess, RemnantLifePercent)
            Catch ex As Exception

            End Try

            ' The fuser block mirrors the belt block, with the fuser member as the supply name.
            Try

                SourceProg = String.Empty
                SourceAccess = String.Empty
                supplyKind = String.Empty
                Toner = String.Empty
                RemnantLifePercent = Nothing
                Color = String.Empty

                SourceProg = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82443670))
                SourceAccess = _dh.Spl_Serial_Doc
                supplyKind = ResourceStrings.GetString(82392178)
                Toner = _dh.Fuser

                ' This uses the same inverted formula as the belt. For example, 10000 of 200000
                ' gives 100 - 5 = 95.
                RemnantLifePercent = CInt(100 - QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82443557)) / QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82443584)) * 100)

                Color = _dh.Color_Na

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeText & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & SourceProg & ResourceStrings.GetString(82438990) & SourceAccess & ResourceStrings.GetString(82438990) & supplyKind & ResourceStrings.GetString(82438990) & Toner & ResourceStrings.GetString(82438990) & RemnantLifePercent & ResourceStrings.GetString(82438990) & Color)

                ' The fuser save is the last supply write. Anything after this point runs even if
                ' every supply block failed.
                SaveSupplyLevel(_deviceName, _deviceSerial, dateTimeText, printerDescription, printerOid, location, Toner, Color, SourceProg, totalPages, SourceAccess, RemnantLifePercent)
            Catch ex As Exception

            End Try

            ' These two calls are outside any inner Try. An SnmpException here goes to the outer
            ' Catch, and any other exception leaves the method. Either way the XML write and the
            ' inventory save are skipped.
            Alertas = GetDeviceAlerts(ipAddress, community, version)
            ' The event query receives location, device identity and totalPages, so it relies on
            ' the counters read earlier in this poll.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, version, location, _deviceName, _deviceSerial, totalPages)

            ' Both saves share one Try. If WriteXMLData throws, SaveInventoryReport is not called for
            ' this device.
            Try
                WriteXMLData(ipAddress, community, version, printerOid, printerDescription, location, dateText)
                ' The inventory save gathers the identity, status, counter and hex-decoded values
                ' read above together with the two resource constants loaded at the start.
                SaveInventoryReport(_deviceName, _deviceSerial, dateText, printerOid, printerDescription, location, counterText, printerModel, deviceStatus, HP_Toner_Name, HP_Sub_Area, ipAddress, HP_Serial_Doc, HP_Name, V3cv)
            Catch ex As Exception
                ' A failure writes a five-line block to _errorLog: a separator, a timestamped
                ' message, the device address, the exception text and a closing separator.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError is called only after all five lines have been added to _errorLog.
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' Only SnmpException is caught here, and it is written to the trace log with its
            ' message. Other exception types raised outside the inner Try blocks reach the caller.
            _logger.TraceLog(ResourceStrings.GetString(82426317), ResourceStrings.GetString(82339216) & ex.Message)
        End Try
    End Sub
#End Region

End Class
