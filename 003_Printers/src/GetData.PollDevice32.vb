' Polls one printer over SNMP and turns the replies into counter, supply and inventory records,
' which it hands to the class's save, XML, alert and logging routines. A single Get request
' fetches ten values. Their positions in the reply follow the order they were added, and they feed
' three counter lines in _reportLines and the final inventory save. Ten supply blocks then each
' make their own follow-up queries, append a line to _detailLines and call SaveSupplyLevel. Each
' block is isolated, so a failure skips only that supply. Both line lists are cleared on entry, so
' after a call they hold only this poll's lines.
Imports SnmpSharpNet

Partial Public Class GetData
#Region "Impressora"
    ''' <summary>
    ''' The caller supplies host, community, snmpVersion and detailed. The body never reads
    ''' detailed. It also relies on _deviceName and _deviceSerial already holding the current
    ''' device's values, because every report, detail and save call below embeds them.
    ''' </summary>
    Private Sub PollDevice32(ByVal host As String, ByVal community As String, ByVal snmpVersion As String, ByVal detailed As Boolean)
        ' An entry trace is written before anything can fail, so a poll is visible in the trace
        ' even if it throws on the first request.
        _logger.TraceLog(ResourceStrings.GetString(82426229), ResourceStrings.GetString(82344699))
        Try
            Dim communityString As SnmpSharpNet.OctetString
            Dim agentParams As SnmpSharpNet.AgentParameters
            ' The community text is wrapped once, and the same agentParams serves the main Get
            ' request. The later QueryValueText and QueryValueInt calls receive the raw community
            ' string instead.
            communityString = New SnmpSharpNet.OctetString(community)
            agentParams = New SnmpSharpNet.AgentParameters(communityString)
            ' The two fixed values are read here but used only in the final SaveInventoryReport
            ' call.
            Dim fixedValue1 As String = ResourceStrings.GetString(82443000)
            Dim fixedValue2 As String = ResourceStrings.GetString(82439333)
            ' Both timestamps are taken once, at the start of the poll. Every report line uses
            ' timeStamp and every detail line uses readingTime, so all rows of one poll share the
            ' same moment even though the queries below take time.
            Dim timeStamp As String = Format(Now, ResourceStrings.GetString(82439080))
            Dim readingTime As String = Format(Now, ResourceStrings.GetString(82413824))
            ' Both lists are shared class state. Clearing them here stops lines from a previously
            ' polled device from mixing with this one.
            _reportLines.Clear()
            _detailLines.Clear()
            Dim packet As Object
            Dim statusText, statusCode As String
            Dim pdu As SnmpSharpNet.Pdu
            Dim firstValue, sourceName As String
            Dim target As SnmpSharpNet.UdpTarget
            Dim address As SnmpSharpNet.IpAddress
            Dim versionText As String
            ' The version is upper-cased and trimmed before matching, so letter case and
            ' surrounding spaces in snmpVersion do not change the outcome. If no case matches,
            ' agentParams.Version keeps its constructed value and packet stays Nothing until the
            ' request assigns it.
            versionText = snmpVersion.ToUpper.Trim
            Select Case versionText
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3
                    packet = New SnmpV3Packet
            End Select
            ' The host text is parsed into the library's address type and then converted to
            ' System.Net.IPAddress for the UdpTarget constructor.
            address = New SnmpSharpNet.IpAddress(host)
            ' The target uses the standard SNMP agent port 161, a 2000 ms timeout and 1 retry.
            target = New SnmpSharpNet.UdpTarget(CType(address, System.Net.IPAddress), 161, 2000, 1)
            ' A single Get PDU carries ten variable bindings. The reply lists them in the same
            ' order they are added here, and the VbList(0) to VbList(9) reads below depend on that
            ' order. Inserting, removing or reordering an Add shifts every index that follows it.
            pdu = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82439233))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82335412))
            pdu.VbList.Add(ResourceStrings.GetString(82397990))
            pdu.VbList.Add(ResourceStrings.GetString(82398015))
            pdu.VbList.Add(ResourceStrings.GetString(82340765))
            pdu.VbList.Add(ResourceStrings.GetString(82341743))
            pdu.VbList.Add(ResourceStrings.GetString(82340719))
            Try
                ' Request returns the reply packet and replaces whatever packet was created by the
                ' version switch. Because packet is declared As Object, packet.Pdu.VbList below is
                ' resolved at run time.
                packet = target.Request(pdu, agentParams)
            Finally
                ' The Finally closes the UDP target whether or not the request throws. A failure
                ' that surfaces as SnmpException is then handled by the outer Catch.
                target.Close()
            End Try
            firstValue = packet.Pdu.VbList(0).Value.ToString()
            ' sourceName is a fixed resource string, not a reply value. It is passed together with
            ' firstValue to every save call.
            sourceName = ResourceStrings.GetString(82335435)
            Dim secondValue As String = packet.Pdu.VbList(1).Value.ToString()
            Dim thirdValue As String = packet.Pdu.VbList(2).Value.ToString()
            statusText = String.Empty
            ' The fourth reply value is a status code. Select Case compares it with each resource
            ' string in turn, and the first match picks the status text.
            statusCode = packet.Pdu.VbList(3).Value.ToString()
            ' A status code matching none of the five cases leaves statusText empty, and the
            ' empty value still reaches SaveInventoryReport.
            Select Case statusCode
                Case ResourceStrings.GetString(82437027)
                    statusText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    statusText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    statusText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    statusText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    statusText = ResourceStrings.GetString(82436943)
            End Select

            Dim model As String = packet.Pdu.VbList(4).Value.ToString()      'Model
            Dim network As String = packet.Pdu.VbList(9).Value.ToString()      'Rede
            ' Every occurrence of one resource string is removed from the reply text before
            ' HexToString receives it. The systemDate line below applies the same treatment.
            Dim serialDoc As String = HexToString(packet.Pdu.VbList(5).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))  'Serial Number Doc
            Dim systemDate As String = HexToString(packet.Pdu.VbList(6).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))  'Data e Hora Sistema
            ' total is the sum of the two counters at positions 7 and 8. For example, 1200 and 300
            ' give 1500. CInt throws on text that is not numeric. That exception is not an
            ' SnmpException, so it is not handled by this method's Catch.
            Dim total As Integer = CInt(packet.Pdu.VbList(7).Value.ToString()) + CInt(packet.Pdu.VbList(8).Value.ToString())
            Dim monoCount As Integer = CInt(packet.Pdu.VbList(7).Value.ToString())      'Monocromaticas
            Dim colorCount As Integer = CInt(packet.Pdu.VbList(8).Value.ToString())      'Coloridas
            ' The three report lines share one prefix of name, serial, timeStamp and model, joined
            ' by the same separator string. They differ only in the trailing label and in the
            ' counter appended: total, then monoCount, then colorCount.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82436922) & total)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82443894) & monoCount)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82443870) & colorCount)
            ' Each of the ten supply blocks follows the same pattern. It queries a text value into
            ' herr, fills hser, htip, hcor and hcorh, computes hniv from two integer queries,
            ' appends one detail line and calls SaveSupplyLevel. The empty Catch means a failed
            ' query, a conversion error or a failed save skips only that supply and moves on to
            ' the next block.
            Try
                Dim herr As String = String.Empty
                Dim hser As String = String.Empty
                Dim htip As String = String.Empty
                Dim hcor As String = String.Empty
                Dim hniv As Integer = 0
                Dim hcorh As String = String.Empty
                herr = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82442369))
                hser = _dh.Spl_Serial_Doc
                htip = ResourceStrings.GetString(82392178)
                hcor = _dh.Toner
                ' In Visual Basic, / is floating-point division, so the ratio times 100 is a
                ' Double that is converted to Integer with banker's rounding. For example, 3 / 8 *
                ' 100 = 37.5, which becomes 38. A zero second value gives Infinity or NaN, and the
                ' conversion then throws, so this supply is skipped.
                hniv = (QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82442309)) / QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82442339))) * 100
                hcorh = _dh.Color_Black
                ' The detail line is name, serial, readingTime, model, the counter, herr, hser,
                ' htip, hcor, hniv and hcorh, joined by the separator string. Black toner carries
                ' total, while the colour blocks that follow carry colorCount.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readingTime + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82438990) & total & ResourceStrings.GetString(82438990) + herr + ResourceStrings.GetString(82438990) + hser + ResourceStrings.GetString(82438990) + htip + ResourceStrings.GetString(82438990) + hcor + ResourceStrings.GetString(82438990) & hniv & ResourceStrings.GetString(82438990) + hcorh)
                ' The detail line is added before this call. If SaveSupplyLevel throws, the
                ' line stays in _detailLines. htip goes into the detail line but is not passed
                ' here.
                SaveSupplyLevel(_deviceName, _deviceSerial, readingTime, firstValue, sourceName, model, hcor, hcorh, herr, total, hser, hniv)
            Catch
            End Try
            ' This block repeats the pattern for the cyan toner. It uses its own three query keys
            ' and attaches colorCount instead of total.
            Try
                Dim herr As String = String.Empty
                Dim hser As String = String.Empty
                Dim htip As String = String.Empty
                Dim hcor As String = String.Empty
                Dim hniv As Integer = 0
                Dim hcorh As String = String.Empty
                herr = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82442279))
                hser = _dh.Spl_Serial_Doc
                htip = ResourceStrings.GetString(82392178)
                hcor = _dh.Toner
                hniv = (QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82442715)) / QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82442745))) * 100
                hcorh = _dh.Color_Cyan
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readingTime + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82438990) & colorCount & ResourceStrings.GetString(82438990) + herr + ResourceStrings.GetString(82438990) + hser + ResourceStrings.GetString(82438990) + htip + ResourceStrings.GetString(82438990) + hcor + ResourceStrings.GetString(82438990) & hniv & ResourceStrings.GetString(82438990) + hcorh)
                SaveSupplyLevel(_deviceName, _deviceSerial, readingTime, firstValue, sourceName, model, hcor, hcorh, herr, colorCount, hser, hniv)
            Catch
            End Try
            ' This block repeats the pattern for the magenta toner and attaches colorCount.
            Try
                Dim herr As String = String.Empty
                Dim hser As String = String.Empty
                Dim htip As String = String.Empty
                Dim hcor As String = String.Empty
                Dim hniv As Integer = 0
                Dim hcorh As String = String.Empty
                herr = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82437954))
                hser = _dh.Spl_Serial_Doc
                htip = ResourceStrings.GetString(82392178)
                hcor = _dh.Toner
                hniv = (QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82437894)) / QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82437924))) * 100
                hcorh = _dh.Color_Magenta
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readingTime + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82438990) & colorCount & ResourceStrings.GetString(82438990) + herr + ResourceStrings.GetString(82438990) + hser + ResourceStrings.GetString(82438990) + htip + ResourceStrings.GetString(82438990) + hcor + ResourceStrings.GetString(82438990) & hniv & ResourceStrings.GetString(82438990) + hcorh)
                SaveSupplyLevel(_deviceName, _deviceSerial, readingTime, firstValue, sourceName, model, hcor, hcorh, herr, colorCount, hser, hniv)
            Catch
            End Try
            ' This block repeats the pattern for the yellow toner and attaches colorCount.
            Try
                Dim herr As String = String.Empty
                Dim hser As String = String.Empty
                Dim htip As String = String.Empty
                Dim hcor As String = String.Empty
                Dim hniv As Integer = 0
                Dim hcorh As String = String.Empty
                herr = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82442932))
                hser = _dh.Spl_Serial_Doc
                htip = ResourceStrings.GetString(82392178)
                hcor = _dh.Toner
                hniv = (QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82442856)) / QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82442902))) * 100
                hcorh = _dh.Color_Yellow
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readingTime + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82438990) & colorCount & ResourceStrings.GetString(82438990) + herr + ResourceStrings.GetString(82438990) + hser + ResourceStrings.GetString(82438990) + htip + ResourceStrings.GetString(82438990) + hcor + ResourceStrings.GetString(82438990) & hniv & ResourceStrings.GetString(82438990) + hcorh)
                SaveSupplyLevel(_deviceName, _deviceSerial, readingTime, firstValue, sourceName, model, hcor, hcorh, herr, colorCount, hser, hniv)
            Catch
            End Try
            ' The drum blocks start here. hcor switches to _dh.Drum_Photoconductor while the
            ' percentage formula stays the same. The black drum attaches total, like black toner.
            Try
                Dim herr As String = String.Empty
                Dim hser As String = String.Empty
                Dim htip As String = String.Empty
                Dim hcor As String = String.Empty
                Dim hniv As Integer = 0
                Dim hcorh As String = String.Empty
                herr = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82442826))
                hser = _dh.Spl_Serial_Doc
                htip = ResourceStrings.GetString(82392178)
                hcor = _dh.Drum_Photoconductor
                hniv = (QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82443236)) / QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82442754))) * 100
                hcorh = _dh.Color_Black
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readingTime + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82438990) & total & ResourceStrings.GetString(82438990) + herr + ResourceStrings.GetString(82438990) + hser + ResourceStrings.GetString(82438990) + htip + ResourceStrings.GetString(82438990) + hcor + ResourceStrings.GetString(82438990) & hniv & ResourceStrings.GetString(82438990) + hcorh)
                SaveSupplyLevel(_deviceName, _deviceSerial, readingTime, firstValue, sourceName, model, hcor, hcorh, herr, total, hser, hniv)
            Catch
            End Try
            ' This block repeats the drum pattern for cyan and attaches colorCount.
            Try
                Dim herr As String = String.Empty
                Dim hser As String = String.Empty
                Dim htip As String = String.Empty
                Dim hcor As String = String.Empty
                Dim hniv As Integer = 0
                Dim hcorh As String = String.Empty
                herr = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82443206))
                hser = _dh.Spl_Serial_Doc
                htip = ResourceStrings.GetString(82392178)
                hcor = _dh.Drum_Photoconductor
                hniv = (QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82443088)) / QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82443134))) * 100
                hcorh = _dh.Color_Cyan
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readingTime + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82438990) & colorCount & ResourceStrings.GetString(82438990) + herr + ResourceStrings.GetString(82438990) + hser + ResourceStrings.GetString(82438990) + htip + ResourceStrings.GetString(82438990) + hcor + ResourceStrings.GetString(82438990) & hniv & ResourceStrings.GetString(82438990) + hcorh)
                SaveSupplyLevel(_deviceName, _deviceSerial, readingTime, firstValue, sourceName, model, hcor, hcorh, herr, colorCount, hser, hniv)
            Catch
            End Try
            ' This block repeats the drum pattern for magenta and attaches colorCount.
            Try
                Dim herr As String = String.Empty
                Dim hser As String = String.Empty
                Dim htip As String = String.Empty
                Dim hcor As String = String.Empty
                Dim hniv As Integer = 0
                Dim hcorh As String = String.Empty
                herr = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82443058))
                hser = _dh.Spl_Serial_Doc
                htip = ResourceStrings.GetString(82392178)
                hcor = _dh.Drum_Photoconductor
                hniv = (QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82443468)) / QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82443498))) * 100
                hcorh = _dh.Color_Magenta
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readingTime + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82438990) & colorCount & ResourceStrings.GetString(82438990) + herr + ResourceStrings.GetString(82438990) + hser + ResourceStrings.GetString(82438990) + htip + ResourceStrings.GetString(82438990) + hcor + ResourceStrings.GetString(82438990) & hniv & ResourceStrings.GetString(82438990) + hcorh)
                SaveSupplyLevel(_deviceName, _deviceSerial, readingTime, firstValue, sourceName, model, hcor, hcorh, herr, colorCount, hser, hniv)
            Catch
            End Try
            ' This block repeats the drum pattern for yellow and attaches colorCount.
            Try
                Dim herr As String = String.Empty
                Dim hser As String = String.Empty
                Dim htip As String = String.Empty
                Dim hcor As String = String.Empty
                Dim hniv As Integer = 0
                Dim hcorh As String = String.Empty
                herr = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82443438))
                hser = _dh.Spl_Serial_Doc
                htip = ResourceStrings.GetString(82392178)
                hcor = _dh.Drum_Photoconductor
                hniv = (QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82443320)) / QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82443366))) * 100
                hcorh = _dh.Color_Yellow
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readingTime + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82438990) & colorCount & ResourceStrings.GetString(82438990) + herr + ResourceStrings.GetString(82438990) + hser + ResourceStrings.GetString(82438990) + htip + ResourceStrings.GetString(82438990) + hcor + ResourceStrings.GetString(82438990) & hniv & ResourceStrings.GetString(82438990) + hcorh)
                SaveSupplyLevel(_deviceName, _deviceSerial, readingTime, firstValue, sourceName, model, hcor, hcorh, herr, colorCount, hser, hniv)
            Catch
            End Try
            Try
                Dim herr As String = String.Empty
                Dim hser As String = String.Empty
                Dim htip As String = String.Empty
                Dim hcor As String = String.Empty
                Dim hniv As Integer = 0
                Dim hcorh As String = String.Empty
                herr = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82443290))
                hser = _dh.Spl_Serial_Doc
                htip = ResourceStrings.GetString(82392178)
                hcor = _dh.Belt
                ' The belt level is inverted: the ratio is treated as the used share and
                ' subtracted from 100. For example, 25000 / 100000 gives 100 - 25 = 75. As in the
                ' other blocks, a zero second value makes the conversion throw and skips the belt.
                hniv = 100 - (QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82443700)) / QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82443730))) * 100
                ' The belt and fuser are not tied to a colour, so hcorh takes _dh.Color_Na, and
                ' both blocks attach total.
                hcorh = _dh.Color_Na
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readingTime + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82438990) & total & ResourceStrings.GetString(82438990) + herr + ResourceStrings.GetString(82438990) + hser + ResourceStrings.GetString(82438990) + htip + ResourceStrings.GetString(82438990) + hcor + ResourceStrings.GetString(82438990) & hniv & ResourceStrings.GetString(82438990) + hcorh)
                SaveSupplyLevel(_deviceName, _deviceSerial, readingTime, firstValue, sourceName, model, hcor, hcorh, herr, total, hser, hniv)
            Catch
            End Try
            Try
                Dim herr As String = String.Empty
                Dim hser As String = String.Empty
                Dim htip As String = String.Empty
                Dim hcor As String = String.Empty
                Dim hniv As Integer = 0
                Dim hcorh As String = String.Empty
                herr = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82443670))
                hser = _dh.Spl_Serial_Doc
                htip = ResourceStrings.GetString(82392178)
                hcor = _dh.Fuser
                ' The fuser uses the same inverted formula as the belt. For example, 60000 /
                ' 200000 gives 100 - 30 = 70.
                hniv = 100 - ((QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82443557))) / QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82443584))) * 100
                hcorh = _dh.Color_Na
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readingTime + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82438990) & total & ResourceStrings.GetString(82438990) + herr + ResourceStrings.GetString(82438990) + hser + ResourceStrings.GetString(82438990) + htip + ResourceStrings.GetString(82438990) + hcor + ResourceStrings.GetString(82438990) & hniv & ResourceStrings.GetString(82438990) + hcorh)
                SaveSupplyLevel(_deviceName, _deviceSerial, readingTime, firstValue, sourceName, model, hcor, hcorh, herr, total, hser, hniv)
            Catch
            End Try
            ' Two separate alert sources are stored. The class's own GetDeviceAlerts returns text
            ' for Alertas. The _deviceEvents object returns a DataTable for Eventos and also
            ' receives model, name, serial and total. Neither call sits inside a Try here, so an
            ' exception from them other than SnmpException leaves the method before the XML and
            ' inventory steps run.
            Dim deviceAlerts As String = Me.GetDeviceAlerts(host, community, snmpVersion)
            Me.Alertas = deviceAlerts
            Dim deviceEvents As DataTable = _deviceEvents.GetDeviceAlerts(host, community, snmpVersion, model, _deviceName, _deviceSerial, total)
            Eventos = deviceEvents
            ' XML and billing share one Try. If WriteXMLData throws, SaveInventoryReport is not
            ' called for this poll.
            Try
                ' WriteXMLData receives the reply fields gathered above along with timeStamp, so
                ' the XML and the report lines carry the same moment.
                WriteXMLData(host, community, snmpVersion, sourceName, firstValue, model, timeStamp)
                ' The inventory save takes every earlier derived value: the raw reply fields, the
                ' mapped statusText, the two decoded strings, the host and both fixed values.
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, sourceName, firstValue, model, network, thirdValue, statusText, serialDoc, systemDate, host, secondValue, fixedValue1, fixedValue2)
            Catch ex As Exception
                ' The error entry opens and closes with the same separator string. Between them
                ' are three lines, each prefixed with the current time in the timeStamp format,
                ' holding a message, the host and the exception text. GravaLogError is called
                ' after all five entries have been added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + host)
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch snmpEx As SnmpException
            ' Only SnmpException is handled at this level, and it is recorded through the trace
            ' log rather than _errorLog.
            _logger.TraceLog(ResourceStrings.GetString(82426229), ResourceStrings.GetString(82339216) + snmpEx.Message)
        End Try
    End Sub
#End Region

End Class
