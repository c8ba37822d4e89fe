' Polls one printer over SNMP and turns the answers into report lines, supply readings, alerts,
' events, an XML record and an inventory save. A single GET for eight OIDs gives the identity,
' status and total counter. Separate QueryValueInt calls fill the per-category counters, and
' QueryTonerLevels runs once per supply. Before any lines are added to _reportLines, the method
' clears both _reportLines and _detailLines, so each call discards the lines from the previous
' poll. SnmpException failures are logged by the outer handler; failures in the final XML or
' database step are logged by an inner handler after the SNMP data is already gathered.
Imports TorneRo.Resources.Library

Partial Public Class GetData

#Region "Metodos privados"
    ''' <summary>
    ''' Reads everything it needs from the device at ipAddress using the given community and version
    ''' text. It works through the shared fields _deviceName, _deviceSerial, _dh, _deviceEvents and
    ''' _errorLog, and it returns nothing directly.
    ''' </summary>
    Private Sub QueryPrinterStatus9(ByVal ipAddress As String, ByVal community As String, ByVal version As String, ByVal flag As Boolean)
        'Rotina que executa o SNMP GET.
        'retorna dados para arraylist

        Try
            ' The community is wrapped once and reused for the GET. The later per-value queries
            ' receive the raw community string and build their own requests.
            Dim communityString As New SnmpSharpNet.OctetString(community)
            Dim agentParams As New SnmpSharpNet.AgentParameters(communityString)
            ' These two OIDs are not part of the GET below. They are only passed on to
            ' SaveInventoryReport.
            Dim firstOid As String = ResourceStrings.GetString(82443000)
            Dim secondOid As String = ResourceStrings.GetString(82437233)
            Dim logTime As String 'Date Time
            Dim sampleTime As String
            Dim statusText As String
            Dim statusCode As String
            Dim sourceTag As String

            ' Declaring packet as Object lets the V1, V2 and V3 packet classes share one variable.
            ' It also means its members are read further down through CallByName late binding
            ' rather than typed access.
            Dim packet As Object 'Contém o retorno do SNMP GET

            'Versão fixa como valor 1, ou a versão era usado um valor CONST de 1, com o uso do RFC alterado para V2, 
            'os valores dos OIDs de request foram alterador, os valores a ser requisitados serão alterados dinâmicamente de acordo
            'com a versão que foi pedida na chamada do método.
            logTime = Format(Date.Now(), ResourceStrings.GetString(82439080))
            ' Date.Now is read twice with two formats, so logTime and sampleTime can fall on
            ' different ticks. logTime labels the report lines, the XML write and the save, while
            ' sampleTime goes only to QueryTonerLevels.
            sampleTime = Format(Date.Now(), ResourceStrings.GetString(82413824))
            ' Both lists are shared class state. Clearing them here keeps one device's lines from
            ' mixing with the previous device's when the method is called in a loop.
            _reportLines.Clear()
            _detailLines.Clear()
            ' The version is upper-cased and trimmed before matching, so callers may pass it in
            ' any case or with padding. The packet created in each branch is replaced by the
            ' Request result, so the lasting effect of the match is agentParams.Version.
            Select Case version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1
                    packet = New SnmpSharpNet.SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2
                    packet = New SnmpSharpNet.SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3
                    packet = New SnmpSharpNet.SnmpV3Packet()
            End Select

            'Instanciação do 'target', faz todo o trabalho da chamada.
            Dim agentAddress As New SnmpSharpNet.IpAddress(ipAddress)
            ' The arguments are the standard SNMP agent port 161, a 2000 millisecond timeout and
            ' one retry. An unreachable device therefore fails within a few seconds rather than
            ' blocking the poll.
            Dim target As New SnmpSharpNet.UdpTarget(agentAddress, 161, 2000, 1)


            ' The order of the eight OIDs matters: the response variables are read back by
            ' position 0 to 7 below, and each position maps to the OID added in that slot.
            Dim pdu As New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
            pdu.VbList.Add(ResourceStrings.GetString(82401073))
            pdu.VbList.Add(ResourceStrings.GetString(82392063))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82408234))
            pdu.VbList.Add(ResourceStrings.GetString(82436187))
            pdu.VbList.Add(ResourceStrings.GetString(82436163))

            'Chamada do SNMP GET
            'Resultado gravado no packet
            Try
                ' Request sends the PDU and returns the device's reply, which overwrites the
                ' packet built in the version switch. A timeout or protocol failure surfaces as an
                ' exception caught by the outer handler.
                packet = target.Request(pdu, agentParams)
            Finally
                ' Closing in Finally releases the UDP socket whether Request succeeded or threw.
                target.Close()
            End Try

            ' This tag is passed unchanged to every QueryTonerLevels call, to WriteXMLData and to
            ' SaveInventoryReport.
            sourceTag = ResourceStrings.GetString(82408263)

            ' Each value is read through three late-bound members: the reply's variable list, the
            ' item at a given position, and that item's value, turned to text. Position 0 is the
            ' first OID added to the PDU.
            Dim firstValue As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' This is always empty. It fills a fixed argument position of SaveInventoryReport.
            Dim emptyValue As String = String.Empty
            ' Position 3 is the fourth OID in the request and position 2 is the third. They are
            ' read out of order here, but the slot index is what selects the value.
            Dim fourthValue As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim thirdValue As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim deviceId As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Position 5 carries the total counter. CInt throws if the device returns non-numeric
            ' text, and that exception is not an SnmpException, so the outer handler does not
            ' catch it.
            Dim totalCount As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' Positions 6 and 7 are cleaned of three separator substrings before HexToString
            ' decodes them. Any other character left in the text reaches HexToString as is.
            Dim firstHexText As String = Me.HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim secondHexText As String = Me.HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            statusText = String.Empty
            ' The fifth OID's value is a code that the Select below maps to display text.
            statusCode = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' Five codes are recognised. Any other code, or a missing one, leaves statusText as
            ' the empty string set just above, and that empty text is what gets saved.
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

            ' Each report line uses the same layout: device name, serial, logTime and deviceId
            ' joined by one separator, then a label and a number. This first line carries the
            ' total counter read from the GET.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & logTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & totalCount)

            Dim level1 As Integer = 0
            Dim level2 As Integer = 0
            Dim level3 As Integer = 0
            Dim level4 As Integer = 0
            Dim level5 As Integer = 0
            Dim level6 As Integer = 0
            Dim level7 As Integer = 0
            Dim level8 As Integer = 0
            Dim level9 As Integer = 0
            Dim level10 As Integer = 0
            Dim difference As Integer = 0
            Dim subtotal As Integer = 0
            Dim level11 As Integer = 0
            Dim level12 As Integer = 0

            ' The subtotal is the sum of two separately queried counters. Both queries go back to
            ' the same device with the same community and version.
            subtotal = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82408471)) + QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82409131))

            ' The difference is the total counter minus that subtotal. For example, a total of
            ' 1000 with counters of 300 and 200 gives a subtotal of 500 and a difference of 500.
            ' If the counters exceed the total, the difference goes negative.
            difference = totalCount - subtotal

            ' Each of the twelve level counters comes from its own QueryValueInt call, so a poll
            ' makes at least fourteen extra queries on top of the GET.
            level1 = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82408518))
            level2 = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82348143))
            level3 = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82349066))
            level4 = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82349531))
            level5 = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82348559))
            level6 = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82349020))
            level7 = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82348973))
            level8 = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82349480))
            level9 = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82349433))
            level10 = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82349398))
            level11 = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82409325))
            level12 = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82409273))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & logTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443894) & subtotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & logTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443870) & difference)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & logTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380239) & level1)
            ' These two lines always report zero rather than a queried counter, while keeping
            ' their labels in the report.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & logTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380222) & 0)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & logTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380196) & 0)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & logTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82379870) & level2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & logTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82349351) & level3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & logTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82395569) & level4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & logTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82349334) & level5)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & logTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82349820) & level6)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & logTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82349795) & level7)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & logTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82349782) & level8)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & logTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82349754) & level9)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & logTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82401323) & level10)
            ' level12 is written before level11, so consumers that rely on line order see the
            ' twelfth counter first.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & logTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82390642) & level12)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & logTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437485) & level11)

            ' One call per supply: four toner colours, then waste toner and two staple cartridges.
            ' Each call passes three resource keys along with the supply type and colour from _dh,
            ' plus the total and difference computed above.
            QueryTonerLevels(ipAddress, community, version, sampleTime, totalCount, difference, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, firstValue, sourceTag, _deviceSerial, deviceId)
            QueryTonerLevels(ipAddress, community, version, sampleTime, totalCount, difference, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, firstValue, sourceTag, _deviceSerial, deviceId)
            QueryTonerLevels(ipAddress, community, version, sampleTime, totalCount, difference, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, firstValue, sourceTag, _deviceSerial, deviceId)
            QueryTonerLevels(ipAddress, community, version, sampleTime, totalCount, difference, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, firstValue, sourceTag, _deviceSerial, deviceId)
            ' The non-toner supplies all use _dh.Color_Na as their colour, because a colour does
            ' not apply to them.
            QueryTonerLevels(ipAddress, community, version, sampleTime, totalCount, difference, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Waste_Toner, _dh.Color_Na, firstValue, sourceTag, _deviceSerial, deviceId)
            QueryTonerLevels(ipAddress, community, version, sampleTime, totalCount, difference, ResourceStrings.GetString(82410475), ResourceStrings.GetString(82410444), ResourceStrings.GetString(82410401), _dh.Saddle_Staple_Cartridge1, _dh.Color_Na, firstValue, sourceTag, _deviceSerial, deviceId)
            QueryTonerLevels(ipAddress, community, version, sampleTime, totalCount, difference, ResourceStrings.GetString(82410370), ResourceStrings.GetString(82410343), ResourceStrings.GetString(82410296), _dh.Saddle_Staple_Cartridge2, _dh.Color_Na, firstValue, sourceTag, _deviceSerial, deviceId)

            'Busca de Alertas.
            Alertas = GetDeviceAlerts(ipAddress, community, version)

            'Busca de eventos
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, version, deviceId, _deviceName, _deviceSerial, totalCount)

            'Grava os dados no XML
            Try
                'Grava dados em arquivo XML 
                WriteXMLData(ipAddress, community, version, sourceTag, firstValue, deviceId, logTime)

                'Chamada para a procedure que insere dados nas tabelas do banco de dados 
                SaveInventoryReport(_deviceName, _deviceSerial, logTime, sourceTag, firstValue, deviceId, emptyValue, fourthValue, statusText, secondHexText, firstHexText, ipAddress, thirdValue, firstOid, secondOid)

            Catch writeEx As Exception
                ' A failure here is logged without losing the SNMP results already gathered. If
                ' WriteXMLData throws, SaveInventoryReport is skipped for this poll. Unlike the
                ' outer handler, this catches any exception type.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' Error lines use the same timestamp format as logTime, with the separator line
                ' written before and after the three entries. GravaLogError is called after the
                ' block is complete.
                _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
                _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & writeEx.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException

            ' This handler catches only SnmpException; other exception types raised before the
            ' save step leave the method unhandled. The logged block records the device address
            ' and the message, like the inner handler, but with its own heading text.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

#End Region

End Class
