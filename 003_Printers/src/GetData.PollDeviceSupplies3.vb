' Polls one printer over SNMP and turns the answers into inventory report lines plus saved files.
' Each method sends a single Get request with eight entries and reads the device values from the
' reply by index. It maps one of those values to a printer type. It then sums counters fetched one
' at a time through QueryValueInt and adds eight delimited lines to the shared _reportLines list.
' It then stores alerts and events on the instance and calls WriteXMLData and SaveInventoryReport.
' PollDeviceSupplies3 also calls QueryTonerLevels for sixteen supplies; PollDeviceSupplyCounters
' does not.
Imports SnmpSharpNet

Partial Public Class GetData

#Region "PRIVATE"

    ' Method for v1, v2c, v3 printers
    Private Sub PollDeviceSupplies3(ByVal ip As String, ByVal read As String, ByVal version As String, ByVal ignore As Boolean)
        ' The outer Catch handles only SnmpException. Other failures propagate to the caller
        ' without being logged here, such as CInt rejecting non-numeric text or an exception
        ' thrown inside QueryValueInt or QueryTonerLevels. The ignore parameter is accepted but
        ' never read in this body.
        Try

            ' Assigned a fixed resource string later, not a value read from the device, and
            ' forwarded unchanged to WriteXMLData and SaveInventoryReport.
            Dim serialNumber As String
            ' Parsed from reply index 5. It is written as the first report line and is the base
            ' from which trocar_toner is subtracted.
            Dim totalPrinter As Integer
            Dim result As Object

            Dim informationPrinter As String
            Dim modelo As String
            Dim tipo_impressora As String
            Dim defaultPhoto As String

            ' These counters are each reset to zero and then overwritten by sums of QueryValueInt
            ' results before they are reported.
            Dim toner_total As Integer
            Dim waste_total As Integer
            Dim qtd_item_toner_total As Integer
            Dim total_geral As Integer
            Dim drum_total As Integer

            Dim trocar_toner As Integer
            Dim trocar_tambor As Integer

            Dim communityString As SnmpSharpNet.OctetString
            Dim param As SnmpSharpNet.AgentParameters

            ' The read community wraps the caller's read string. The same AgentParameters object
            ' also carries the SNMP version chosen below.
            communityString = New SnmpSharpNet.OctetString(read)
            param = New SnmpSharpNet.AgentParameters(communityString)

            ' Both values are fixed resource strings and are only passed through to
            ' SaveInventoryReport.
            Dim hostid As String = ResourceStrings.GetString(82443000)
            Dim hostkey As String = ResourceStrings.GetString(82437233)

            ' The date and time are captured once, so every report line and every QueryTonerLevels
            ' call of this poll shares one timestamp, even though the poll issues many requests.
            ' The error-log lines below format DateTime.Now again for each entry.
            Dim data As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim hora As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Inicio das configurações
            _reportLines.Clear()
            ' Both shared lists are cleared so lines from a previously polled device are not
            ' carried into this one; this must run before the first Add to _reportLines.
            _detailLines.Clear()

            ' The input is upper-cased and trimmed before matching. If none of the three resource
            ' values matches, param.Version keeps whatever AgentParameters started with, and
            ' result stays unassigned until the Request call sets it.
            Select Case version.ToUpper().Trim
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver1
                    result = New SnmpSharpNet.SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver2
                    result = New SnmpSharpNet.SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver3
                    result = New SnmpSharpNet.SnmpV3Packet()
            End Select

            Dim snmpAgent As SnmpSharpNet.UdpTarget
            Dim targetIP As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(ip)

            ' SnmpSharpNet UdpTarget arguments: agent port 161, a 2000 ms timeout and one retry,
            ' so a silent device costs up to two timed-out attempts.
            snmpAgent = New SnmpSharpNet.UdpTarget(targetIP, 161, 2000, 1)

            Dim pdu As SnmpSharpNet.Pdu

            ' A single Get carries all eight entries in one round trip; the reads after the
            ' request use indices 0 through 7.
            pdu = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
            pdu.VbList.Add(ResourceStrings.GetString(82401073))
            pdu.VbList.Add(ResourceStrings.GetString(82392063))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82408234))
            pdu.VbList.Add(ResourceStrings.GetString(82436187))
            pdu.VbList.Add(ResourceStrings.GetString(82436163))

            Try
                ' Finally releases the UDP socket whether Request returns or throws. A thrown
                ' SnmpException then reaches the outer Catch with nothing yet added to
                ' _reportLines beyond the clear.
                result = snmpAgent.Request(pdu, param)
            Finally
                snmpAgent.Close()
            End Try

            serialNumber = ResourceStrings.GetString(82408263)
            ' Each device value is read through three nested late-bound CallByName lookups whose
            ' property names come from resource strings. The integer passed to the middle lookup
            ' selects the item, and the final value is turned into text with ToString.
            informationPrinter = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim melhor_modelo As String = String.Empty
            Dim marca As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim modelo_down As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            modelo = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' CInt throws InvalidCastException when the text is not numeric, and that exception is
            ' not caught by this method.
            totalPrinter = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            ' The text at index 6 has three resource substrings stripped before HexToString
            ' converts it; index 7 gets exactly the same treatment for the developer cartridge id.
            Dim id_cartucho As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim id_cartucho_developer As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' tipo_impressora starts empty and stays empty when defaultPhoto matches none of
            ' the five cases. It is then passed to SaveInventoryReport empty.
            tipo_impressora = String.Empty
            ' defaultPhoto comes from index 4. It is compared against five resource values, and
            ' the first matching Case sets tipo_impressora.
            defaultPhoto = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            Select Case defaultPhoto
                Case ResourceStrings.GetString(82437027)
                    tipo_impressora = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    tipo_impressora = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    tipo_impressora = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    tipo_impressora = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    tipo_impressora = ResourceStrings.GetString(82436943)
            End Select

            ' Report line layout: device name, serial and date joined by the same separator
            ' string, then modelo, a label string and the value. With totalPrinter = 12000 the
            ' line ends with that label followed by "12000".
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82436922) & totalPrinter.ToString)
            total_geral = 0
            waste_total = 0
            qtd_item_toner_total = 0
            trocar_toner = 0
            toner_total = 0
            drum_total = 0
            trocar_tambor = 0
            ' Each QueryValueInt call issues its own request with the same ip, community and
            ' version, so this sum and the ones below cost one request per term.
            toner_total = QueryValueInt(ip, read, version, ResourceStrings.GetString(82408471)) + _
                         QueryValueInt(ip, read, version, ResourceStrings.GetString(82409131))

            ' Worked example: totalPrinter 12000 and toner_total 9500 give trocar_toner = 2500.
            ' Nothing clamps the result, so it goes negative when toner_total exceeds
            ' totalPrinter.
            trocar_toner = totalPrinter - toner_total
            ' Six separately queried values are added into waste_total.
            waste_total = QueryValueInt(ip, read, version, ResourceStrings.GetString(82409081)) + _
                          QueryValueInt(ip, read, version, ResourceStrings.GetString(82408883)) + _
                          QueryValueInt(ip, read, version, ResourceStrings.GetString(82409047)) + _
                          QueryValueInt(ip, read, version, ResourceStrings.GetString(82408997)) + _
                          QueryValueInt(ip, read, version, ResourceStrings.GetString(82409459)) + _
                          QueryValueInt(ip, read, version, ResourceStrings.GetString(82409409))

            qtd_item_toner_total = QueryValueInt(ip, read, version, ResourceStrings.GetString(82409375)) + _
                                   QueryValueInt(ip, read, version, ResourceStrings.GetString(82408933))
            ' total_geral depends on the two sums above being assigned first; for example
            ' qtd_item_toner_total 300 plus waste_total 1200 gives 1500.
            total_geral = qtd_item_toner_total + waste_total
            ' drum_total and trocar_tambor are each a single queried value, not a sum.
            drum_total = QueryValueInt(ip, read, version, ResourceStrings.GetString(82409325))
            trocar_tambor = QueryValueInt(ip, read, version, ResourceStrings.GetString(82409273))

            ' The seven lines are added in a fixed order after the total line, each with its own
            ' label string, so the list order is label order: toner_total, trocar_toner,
            ' total_geral, qtd_item_toner_total, waste_total, trocar_tambor, drum_total.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82443894) & toner_total.ToString)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82443870) & trocar_toner.ToString)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82380239) & total_geral.ToString)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82380222) & qtd_item_toner_total.ToString)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82380196) & waste_total.ToString)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82390642) & trocar_tambor.ToString)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82437485) & drum_total.ToString)

            ' QueryTonerLevels is called sixteen times. Each call gets three resource strings and
            ' a pair of _dh members, and every call also receives totalPrinter and trocar_toner.
            ' That is why these calls must follow the computation of trocar_toner.
            QueryTonerLevels(ip, read, version, hora, totalPrinter, trocar_toner, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, informationPrinter, serialNumber, _deviceSerial, modelo)
            QueryTonerLevels(ip, read, version, hora, totalPrinter, trocar_toner, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, informationPrinter, serialNumber, _deviceSerial, modelo)
            QueryTonerLevels(ip, read, version, hora, totalPrinter, trocar_toner, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, informationPrinter, serialNumber, _deviceSerial, modelo)
            QueryTonerLevels(ip, read, version, hora, totalPrinter, trocar_toner, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, informationPrinter, serialNumber, _deviceSerial, modelo)
            ' Same pattern repeated for the four colours with _dh.Drum_Photoconductor instead of
            ' _dh.Toner.
            QueryTonerLevels(ip, read, version, hora, totalPrinter, trocar_toner, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Cyan, informationPrinter, serialNumber, _deviceSerial, modelo)
            QueryTonerLevels(ip, read, version, hora, totalPrinter, trocar_toner, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, informationPrinter, serialNumber, _deviceSerial, modelo)
            QueryTonerLevels(ip, read, version, hora, totalPrinter, trocar_toner, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, informationPrinter, serialNumber, _deviceSerial, modelo)
            QueryTonerLevels(ip, read, version, hora, totalPrinter, trocar_toner, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.Drum_Photoconductor, _dh.Color_Black, informationPrinter, serialNumber, _deviceSerial, modelo)
            ' Four more calls, one per colour, pass _dh.Developer.
            QueryTonerLevels(ip, read, version, hora, totalPrinter, trocar_toner, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Developer, _dh.Color_Cyan, informationPrinter, serialNumber, _deviceSerial, modelo)
            QueryTonerLevels(ip, read, version, hora, totalPrinter, trocar_toner, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Developer, _dh.Color_Magenta, informationPrinter, serialNumber, _deviceSerial, modelo)
            QueryTonerLevels(ip, read, version, hora, totalPrinter, trocar_toner, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Developer, _dh.Color_Yellow, informationPrinter, serialNumber, _deviceSerial, modelo)
            QueryTonerLevels(ip, read, version, hora, totalPrinter, trocar_toner, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), _dh.Developer, _dh.Color_Black, informationPrinter, serialNumber, _deviceSerial, modelo)
            ' The last four calls pass _dh.Color_Na with Fuser, Image_Transfer_Kit,
            ' Transfer_Roller and Konica_Ozone_Filter in turn.
            QueryTonerLevels(ip, read, version, hora, totalPrinter, trocar_toner, ResourceStrings.GetString(82410064), ResourceStrings.GetString(82410037), ResourceStrings.GetString(82410006), _dh.Fuser, _dh.Color_Na, informationPrinter, serialNumber, _deviceSerial, modelo)
            QueryTonerLevels(ip, read, version, hora, totalPrinter, trocar_toner, ResourceStrings.GetString(82410475), ResourceStrings.GetString(82410444), ResourceStrings.GetString(82410401), _dh.Image_Transfer_Kit, _dh.Color_Na, informationPrinter, serialNumber, _deviceSerial, modelo)
            QueryTonerLevels(ip, read, version, hora, totalPrinter, trocar_toner, ResourceStrings.GetString(82410370), ResourceStrings.GetString(82410343), ResourceStrings.GetString(82410296), _dh.Transfer_Roller, _dh.Color_Na, informationPrinter, serialNumber, _deviceSerial, modelo)
            QueryTonerLevels(ip, read, version, hora, totalPrinter, trocar_toner, ResourceStrings.GetString(82410269), ResourceStrings.GetString(82410750), ResourceStrings.GetString(82410707), _dh.Konica_Ozone_Filter, _dh.Color_Na, informationPrinter, serialNumber, _deviceSerial, modelo)

            ' Alertas and Eventos are stored on the instance before the writes below, so they
            ' remain set even when writing fails. Eventos also receives modelo and totalPrinter
            ' from this poll.
            Me.Alertas = GetDeviceAlerts(ip, read, version)
            Me.Eventos = _deviceEvents.GetDeviceAlerts(ip, read, version, modelo, _deviceName, _deviceSerial, totalPrinter)

            ' Failures while writing are caught here, logged and recorded, and the method then
            ' returns normally instead of propagating them.
            Try
                'Grava Arquivo de Texto
                WriteXMLData(ip, read, version, serialNumber, informationPrinter, modelo, data)
                'Grava Informaçoes Basicas
                SaveInventoryReport(_deviceName, _deviceSerial, data, serialNumber, informationPrinter, modelo, melhor_modelo, marca, tipo_impressora, id_cartucho_developer, id_cartucho, ip, modelo_down, hostid, hostkey)
            Catch ex As Exception
                ' Each error entry is five lines: a border string, a timestamped message, the ip,
                ' the exception message and the border again. GravaLogError is called after the
                ' block is complete.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' Same five-line block as the write-failure case, but with a different message string,
            ' for SNMP errors raised anywhere in the outer Try.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()
        End Try


    End Sub

    ' Method for v1, v2c, v3 printers
    Private Sub PollDeviceSupplyCounters(ByVal ip As String, ByVal read As String, ByVal version As String, ByVal ignore As Boolean)
        ' Performs the same request, reads and report lines as PollDeviceSupplies3 but makes no
        ' QueryTonerLevels calls. The local names differ, yet the values computed and the order
        ' they are reported in match the first method term for term. The outer Catch again handles
        ' only SnmpException, and ignore is not read.
        Try
            Dim modelo As String
            Dim result As Object

            Dim info2 As String

            Dim Total As Integer

            ' Like serialNumber in the first method, serie is later set to a fixed resource string
            ' rather than device data.
            Dim serie As String

            Dim tipo_impressora As String
            Dim photo As String

            Dim pdu As SnmpSharpNet.Pdu

            Dim parameters As SnmpSharpNet.AgentParameters
            Dim readComm As SnmpSharpNet.OctetString
            Dim snmpagent As SnmpSharpNet.UdpTarget
            Dim ipTarget As SnmpSharpNet.IpAddress

            readComm = New SnmpSharpNet.OctetString(read)
            parameters = New SnmpSharpNet.AgentParameters(readComm)

            Dim hostid As String = ResourceStrings.GetString(82443000)
            Dim hostkey As String = ResourceStrings.GetString(82437233)

            ' Captured once so every report line of this poll carries the same date; error-log
            ' entries use a fresh timestamp per line.
            Dim data_this As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim hora_this As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Clearing must happen before the first Add below, or lines from an earlier device
            ' would remain in the shared lists.
            _reportLines.Clear()
            _detailLines.Clear()

            ' If none of the three resource values matches, parameters keeps its initial version
            ' and result is only assigned by Request.
            Select Case version.ToUpper().Trim
                Case ResourceStrings.GetString(82414588)
                    parameters.Version = SnmpSharpNet.SnmpVersion.Ver1
                    result = New SnmpSharpNet.SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    parameters.Version = SnmpSharpNet.SnmpVersion.Ver2
                    result = New SnmpSharpNet.SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    parameters.Version = SnmpSharpNet.SnmpVersion.Ver3
                    result = New SnmpSharpNet.SnmpV3Packet()
            End Select

            ipTarget = New SnmpSharpNet.IpAddress(ip)
            ' Port 161, a 2000 ms timeout and one retry, the same as in the first method.
            snmpagent = New SnmpSharpNet.UdpTarget(ipTarget, 161, 2000, 1)
            pdu = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
            pdu.VbList.Add(ResourceStrings.GetString(82401073))
            pdu.VbList.Add(ResourceStrings.GetString(82392063))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82408234))
            pdu.VbList.Add(ResourceStrings.GetString(82436187))
            pdu.VbList.Add(ResourceStrings.GetString(82436163))

            Try
                ' Finally closes the socket on both success and failure; an SnmpException
                ' continues to the outer Catch.
                result = snmpagent.Request(pdu, parameters)
            Finally
                snmpagent.Close()
            End Try

            serie = ResourceStrings.GetString(82408263)
            ' The same late-bound read as in the first method, with the middle lookup's index
            ' choosing the item: 0 info2, 3 marca, 2 modelo_down, 1 modelo, 5 Total, 6 and 7 the
            ' cartridge ids, 4 photo.
            info2 = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim melhor_modelo As String = String.Empty
            Dim marca As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim modelo_down As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            modelo = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' CInt throws on non-numeric text, and that exception is not handled by this method.
            Total = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim id_cartucho As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim id_cartucho_developer As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            tipo_impressora = String.Empty
            photo = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' The same five-way mapping as in the first method; when nothing matches,
            ' tipo_impressora stays empty.
            Select Case photo
                Case ResourceStrings.GetString(82437027)
                    tipo_impressora = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    tipo_impressora = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    tipo_impressora = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    tipo_impressora = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    tipo_impressora = ResourceStrings.GetString(82436943)
            End Select

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_this & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82436922) & Total.ToString)
            Dim nivel_total As Integer
            Dim item_toner_qtd As Integer
            Dim drum_qtd As Integer
            Dim trocar_th As Integer
            Dim trocar_td As Integer
            Dim waste_qtd As Integer
            Dim trocar_ww As Integer

            ' These zero assignments are all overwritten before any value is reported.
            nivel_total = 0
            item_toner_qtd = 0
            drum_qtd = 0
            trocar_td = 0
            trocar_th = 0
            waste_qtd = 0
            trocar_ww = 0

            ' trocar_th is the same two-term sum that the first method calls toner_total.
            trocar_th = QueryValueInt(ip, read, version, ResourceStrings.GetString(82408471)) + _
                           QueryValueInt(ip, read, version, ResourceStrings.GetString(82409131))

            ' With Total 12000 and trocar_th 9500, trocar_td is 2500; it can be negative because
            ' nothing bounds it.
            trocar_td = Total - trocar_th

            ' item_toner_qtd sums the same six queries that the first method stores in
            ' waste_total.
            item_toner_qtd = QueryValueInt(ip, read, version, ResourceStrings.GetString(82409081)) + _
                              QueryValueInt(ip, read, version, ResourceStrings.GetString(82408883)) + _
                              QueryValueInt(ip, read, version, ResourceStrings.GetString(82409047)) + _
                              QueryValueInt(ip, read, version, ResourceStrings.GetString(82408997)) + _
                              QueryValueInt(ip, read, version, ResourceStrings.GetString(82409459)) + _
                              QueryValueInt(ip, read, version, ResourceStrings.GetString(82409409))

            ' drum_qtd sums the two queries that the first method stores in qtd_item_toner_total.
            drum_qtd = QueryValueInt(ip, read, version, ResourceStrings.GetString(82409375)) + _
                        QueryValueInt(ip, read, version, ResourceStrings.GetString(82408933))

            ' nivel_total equals the first method's total_geral; for example drum_qtd 300 plus
            ' item_toner_qtd 1200 gives 1500.
            nivel_total = drum_qtd + item_toner_qtd

            ' waste_qtd holds the single query that the first method calls drum_total, and
            ' trocar_ww holds the one it calls trocar_tambor.
            waste_qtd = QueryValueInt(ip, read, version, ResourceStrings.GetString(82409325))
            trocar_ww = QueryValueInt(ip, read, version, ResourceStrings.GetString(82409273))

            ' Labels and values line up with the first method's seven lines. For example, the
            ' label reported with waste_total there is paired with item_toner_qtd here, so both
            ' methods emit the same report lines for the same device.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_this & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82443894) & trocar_th.ToString)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_this & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82443870) & trocar_td.ToString)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_this & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82380239) & nivel_total.ToString)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_this & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82380222) & drum_qtd.ToString)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_this & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82380196) & item_toner_qtd.ToString)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_this & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82390642) & trocar_ww.ToString)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_this & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82437485) & waste_qtd.ToString)

            ' Set before the writes, so alerts and events survive a failed write.
            Me.Alertas = GetDeviceAlerts(ip, read, version)
            Me.Eventos = _deviceEvents.GetDeviceAlerts(ip, read, version, modelo, _deviceName, _deviceSerial, Total)

            ' A failure in either write is logged through the five-line block and GravaLogError,
            ' and does not propagate.
            Try
                'Grava Arquivo de Texto
                WriteXMLData(ip, read, version, serie, info2, modelo, data_this)
                'Grava Informaçoes Basicas
                SaveInventoryReport(_deviceName, _deviceSerial, data_this, serie, info2, modelo, melhor_modelo, marca, tipo_impressora, id_cartucho_developer, id_cartucho, ip, modelo_down, hostid, hostkey)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' SNMP failures from the request or from any QueryValueInt call end up here, after
            ' which the method returns without writing files.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()
        End Try


    End Sub

#End Region

End Class
