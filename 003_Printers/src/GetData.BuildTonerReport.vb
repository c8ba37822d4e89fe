' Polls one SNMP device and turns its replies into report lines, per-supply samples and a saved
' inventory record, in four variants that differ in how much they read. Each variant clears the
' shared _reportLines list and stamps a time. It then reads the model and counters, through
' QueryValueText/QueryValueInt or, in QuerySnmpStatus, one batched SnmpSharpNet Get, and appends
' one line per counter. Next it either samples toner, waste and drum supplies or hands off to
' QueryPrinterCountersWithFallback. WriteXMLData and SaveInventoryReport run inside an inner Try,
' after which the Alertas and Eventos fields are refreshed from the same device.
Imports SnmpSharpNet

Partial Public Class GetData

#Region " Variables "

#End Region


#Region " GetSnmpInfo New "

    ''' <summary>
    ''' Fullest variant: reads four identity texts and a raw type code plus ten counters, emits
    ''' twelve report lines (including one difference and two weighted sums), then samples four
    ''' toner colours, the waste container and four drum colours.
    ''' </summary>
    Private Sub BuildTonerReport(ByVal ip As String, ByVal community As String, ByVal version As String)

        Try
            Dim deviceModel As String
            Dim totalCount As Integer
            Dim sttm, deviceType, data, typeDescription, rawType, recordKind As String
            Dim subCount, counterD, counterE, counterF, counterG As Integer

            'snmp agents parameters
            Dim commStr As OctetString
            Dim param As AgentParameters
            commStr = New OctetString(community)
            param = New AgentParameters(commStr)

            ' reportCode and reportFlag become the last two arguments of SaveInventoryReport;
            ' BuildSupplyReport uses this same pair, while the other two variants use a different
            ' flag and, in QuerySnmpStatus, a different code.
            Dim reportCode As String = ResourceStrings.GetString(82443000)
            Dim reportFlag As String = ResourceStrings.GetString(82437233)

            ' Two timestamps come from separate DateTime.Now reads with different format keys:
            ' sttm goes into every report line, WriteXMLData and SaveInventoryReport, while data
            ' goes only to the supply sample calls.
            sttm = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            data = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' _reportLines is a class field shared by every variant, so it is emptied first;
            ' otherwise lines from the previous poll would be written again with this device's
            ' record.
            _reportLines.Clear()

            deviceType = ResourceStrings.GetString(82384209)

            ' If any of these queries throws SnmpException, the outer Catch logs it and nothing
            ' further runs: no report lines, samples, save or alert refresh for this poll.
            deviceModel = QueryValueText(ip, community, version, ResourceStrings.GetString(82387172))
            Dim deviceInfo1 As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82390491))
            Dim deviceInfo2 As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82439233))
            Dim deviceInfo3 As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442456))
            rawType = QueryValueText(ip, community, version, ResourceStrings.GetString(82442432))

            ' typeDescription starts empty so that a raw type matching none of the five cases
            ' still passes an empty string, not Nothing, to SaveInventoryReport.
            typeDescription = String.Empty
            Select Case rawType
                Case ResourceStrings.GetString(82437027)
                    typeDescription = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    typeDescription = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    typeDescription = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    typeDescription = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    typeDescription = ResourceStrings.GetString(82436943)
            End Select

            recordKind = ResourceStrings.GetString(82390056)

            ' totalCount is reused beyond its own report line: it is passed twice to every sample
            ' call and to _deviceEvents.GetDeviceAlerts.
            totalCount = QueryValueInt(ip, community, version, ResourceStrings.GetString(82387072))
            subCount = QueryValueInt(ip, community, version, ResourceStrings.GetString(82390916))
            ' Derived rather than queried: with totalCount 1500 and subCount 400, remainingCount
            ' is 1100. No check keeps it non-negative if the device reports subCount above
            ' totalCount.
            Dim remainingCount As Integer = totalCount - subCount
            Dim extraCount As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82387216))
            ' Queried with the same key as totalCount, so it is a second read of that value taken
            ' a moment later, reported under its own label.
            Dim repeatTotal As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82387072))
            Dim counterC As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82390956))
            counterD = QueryValueInt(ip, community, version, ResourceStrings.GetString(82390876))
            counterE = QueryValueInt(ip, community, version, ResourceStrings.GetString(82386978))
            counterF = QueryValueInt(ip, community, version, ResourceStrings.GetString(82393351))
            counterG = QueryValueInt(ip, community, version, ResourceStrings.GetString(82393823))
            ' Each weighted sum counts the first counter twice: with counterF 10 and counterG 5,
            ' weightedFG is 10*2+5 = 25; with counterD 3 and counterE 4, weightedDE is 3*2+4 = 10.
            ' Integer arithmetic overflows only for counters above roughly a billion.
            Dim weightedFG As Integer = counterF * 2 + counterG
            Dim weightedDE As Integer = counterD * 2 + counterE

            ' Every report line has the same shape: device name, serial, sttm and model joined by
            ' one shared separator key, then a per-counter label key and the value. Only the label
            ' key and value change between lines, so line order follows the order of these Add
            ' calls.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sttm & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82436922) & totalCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sttm & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82443894) & subCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sttm & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82443870) & remainingCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sttm & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82388777) & repeatTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sttm & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82388490) & counterC)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sttm & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82388976) & counterD)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sttm & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82388944) & counterE)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sttm & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82388912) & counterF)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sttm & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82388887) & counterG)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sttm & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82388822) & weightedFG)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sttm & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82388842) & weightedDE)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sttm & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437485) & extraCount)

            ' Each sample call gets the same device context plus three keys specific to the supply
            ' and a supply/colour pair from _dh. The four toner colours go through ReadSnmpSample.
            ReadSnmpSample(ip, community, version, data, totalCount, totalCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
            ReadSnmpSample(ip, community, version, data, totalCount, totalCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
            ReadSnmpSample(ip, community, version, data, totalCount, totalCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
            ReadSnmpSample(ip, community, version, data, totalCount, totalCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
            ' Waste toner (with Color_Na) and the four drum colours go through
            ' ReadSnmpSampleDirect instead, with the same argument layout as the ReadSnmpSample
            ' calls above.
            ReadSnmpSampleDirect(ip, community, version, data, totalCount, totalCount, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
            ReadSnmpSampleDirect(ip, community, version, data, totalCount, totalCount, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
            ReadSnmpSampleDirect(ip, community, version, data, totalCount, totalCount, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Cyan, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
            ReadSnmpSampleDirect(ip, community, version, data, totalCount, totalCount, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
            ReadSnmpSampleDirect(ip, community, version, data, totalCount, totalCount, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)

            ' This inner Try catches every exception, so a failed save is logged and the alert
            ' refresh below still runs. If WriteXMLData throws, SaveInventoryReport is skipped for
            ' this poll.
            Try
                ' WriteXMLData and SaveInventoryReport receive the same sttm, recordKind,
                ' deviceType and deviceModel, so the XML data and the inventory record carry
                ' matching identifiers for this poll.
                WriteXMLData(ip, community, version, recordKind, deviceType, deviceModel, sttm)
                ' Arguments are positional: deviceInfo1, deviceInfo3 and typeDescription fill
                ' three consecutive slots, two empty strings follow, and deviceInfo2 comes after
                ' ip. Reordering the queries above does not change this mapping, but editing this
                ' call does.
                SaveInventoryReport(_deviceName, _deviceSerial, sttm, recordKind, deviceType, deviceModel, deviceInfo1, deviceInfo3, typeDescription, String.Empty, String.Empty, ip, deviceInfo2, reportCode, reportFlag)
            Catch ex As Exception
                ' Save failures are written as a block framed by the same marker key on both
                ' sides, with two timestamped entries between them, the second carrying the
                ' exception message; GravaLogError is called after the block is added to
                ' _errorLog.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alertas and Eventos are overwritten on every successful poll; the event lookup also
            ' receives model, name, serial and totalCount, so it depends on the counter read
            ' earlier.
            Alertas = GetDeviceAlerts(ip, community, version)

            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, deviceModel, _deviceName, _deviceSerial, totalCount)

        Catch ex As SnmpException
            ' Only SnmpException is handled here; any other exception raised outside the inner Try
            ' leaves this method. Unlike the save-failure block, this entry records the target ip
            ' as well as the message.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub
#End Region

#Region " GetSnmpInfo "

    ''' <summary>
    ''' Minimal poll: model and one total counter, then the black toner through
    ''' QueryPrinterCountersWithFallback. The identity fields passed to SaveInventoryReport are
    ''' left empty.
    ''' </summary>
    Private Sub BuildBasicReport(ByVal ip As String, ByVal community As String, ByVal version As String)

        ' The trace entry is written once before the Try and again inside it, each time with the
        ' same message key and the target ip.
        _logger.TraceLog(ip, ResourceStrings.GetString(82387898))

        Try
            _logger.TraceLog(ip, ResourceStrings.GetString(82387898))

            Dim deviceModel As String
            Dim totalCount As Integer
            Dim sttm, deviceType, recordKind As String
            ' This variant shares reportCode with BuildTonerReport but uses the flag key that
            ' QuerySnmpStatus also uses.
            Dim reportCode As String = ResourceStrings.GetString(82443000)
            Dim reportFlag As String = ResourceStrings.GetString(82439333)

            sttm = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            ' Cleared before any query so a failure below leaves _reportLines empty rather than
            ' holding the previous device's lines.
            _reportLines.Clear()

            _logger.TraceLog(ip, ResourceStrings.GetString(82387898))

            ' deviceType, the model key and the total counter key here all differ from the keys
            ' used by BuildTonerReport, so this variant reads a different set of values.
            deviceType = ResourceStrings.GetString(82384184)
            deviceModel = QueryValueText(ip, community, version, ResourceStrings.GetString(82387537))
            totalCount = QueryValueInt(ip, community, version, ResourceStrings.GetString(82439498))
            recordKind = ResourceStrings.GetString(82390056)

            ' Only the total-count line is produced here; any further counters come from
            ' QueryPrinterCountersWithFallback.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sttm & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82436922) & totalCount)

            ' Supply and counter reading is delegated instead of calling ReadSnmpSample directly;
            ' totalCount is passed in both count positions, as the sample calls elsewhere do.
            QueryPrinterCountersWithFallback(ip, community, version, deviceType, deviceModel, totalCount, totalCount)

            Try
                WriteXMLData(ip, community, version, recordKind, deviceType, deviceModel, sttm)
                SaveInventoryReport(_deviceName, _deviceSerial, sttm, recordKind, deviceType, deviceModel, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, ip, String.Empty, reportCode, reportFlag)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alert refresh runs after the inner Try, so it still happens when WriteXMLData or
            ' SaveInventoryReport fails.
            Alertas = GetDeviceAlerts(ip, community, version)

            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, deviceModel, _deviceName, _deviceSerial, totalCount)

        Catch ex As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

#End Region

#Region " GetSnmpInfo (v1/v2/v3) "

    ''' <summary>
    ''' Builds its own SnmpSharpNet Get request for five values instead of one query per value,
    ''' chooses the protocol version from the version argument, and reads the results by position.
    ''' Two further counters are then fetched with QueryValueInt, four report lines are written, and
    ''' the rest follows the same fallback, save and alert steps as BuildBasicReport.
    ''' </summary>
    Private Sub QuerySnmpStatus(ByVal ip As String, ByVal community As String, ByVal version As String)

        Try
            Dim deviceModel As String
            Dim packet As Object
            Dim sttm As String
            Dim request As Pdu
            Dim param As AgentParameters
            Dim totalCount As Integer
            Dim deviceType, versionText, recordKind As String

            'snmp agents parameters
            Dim commStr As OctetString = New OctetString(community)
            param = New AgentParameters(commStr)

            ' reportCode here uses a key that no other variant uses, while reportFlag matches
            ' BuildBasicReport's.
            Dim reportCode As String = ResourceStrings.GetString(82439336)
            Dim reportFlag As String = ResourceStrings.GetString(82439333)

            sttm = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            _reportLines.Clear()

            ' Upper-casing and trimming first means a version argument that differs from a case
            ' label only in letter case or surrounding spaces still selects that branch.
            versionText = version.ToUpper().Trim
            Select Case versionText

                ' Each branch sets the version on the agent parameters and creates a packet of the
                ' matching type; the packet variable is then replaced by the reply from
                ' target.Request.
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet

            End Select

            'Specify target device and SNMP port
            Dim address As IpAddress = New IpAddress(ip)
            ' SnmpSharpNet's UdpTarget arguments are port 161 (the standard SNMP agent port), a
            ' 2000 ms timeout and 1 retry, so an unresponsive device fails after about four
            ' seconds.
            Dim target As UdpTarget = New UdpTarget(CType(address, System.Net.IPAddress), 161, 2000, 1)

            'Create Pdu class 
            request = New Pdu(PduType.Get)

            ' The five keys are added in a fixed order because the reply is read by index below:
            ' positions 1 to 4 become deviceModel, totalCount, counterB and lastValue. Inserting
            ' or reordering an Add shifts every index that follows.
            request.VbList.Add(ResourceStrings.GetString(82386066))
            request.VbList.Add(ResourceStrings.GetString(82387172))
            request.VbList.Add(ResourceStrings.GetString(82387072))
            request.VbList.Add(ResourceStrings.GetString(82387112))
            request.VbList.Add(ResourceStrings.GetString(82387970))

            Try
                ' Close runs in Finally so the UDP socket is released even when Request throws,
                ' for example on timeout; the exception then reaches the outer SnmpException
                ' handler.
                packet = target.Request(request, param)
            Finally
                target.Close()
            End Try

            deviceType = ResourceStrings.GetString(82384163)

            ' packet is declared Object, so Pdu and VbList are resolved by late binding at run
            ' time; misspelled members fail only when this line executes.
            deviceModel = packet.Pdu.VbList(1).Value.ToString
            ' CInt on the text of each value means a non-numeric reply raises a conversion error,
            ' not SnmpException, so the outer Catch does not log it.
            totalCount = CInt(packet.Pdu.VbList(2).Value.ToString)
            Dim counterB As Integer = CInt(packet.Pdu.VbList(3).Value.ToString)
            Dim lastValue As Integer = CInt(packet.Pdu.VbList(4).Value.ToString)

            recordKind = ResourceStrings.GetString(82390056)

            ' These two counters come from separate QueryValueInt calls, not from the batched
            ' reply, using the same version and community as the batch.
            Dim counterD As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82390956))
            Dim counterE As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82393332))

            ' Lines are written in the order total, counterD, counterB, counterE, each with its
            ' own label key; consumers that rely on line position see this order.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sttm & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82436922) & totalCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sttm & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82387880) & counterD)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sttm & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82387344) & counterB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sttm & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82387312) & counterE)

            ' totalCount from the batched reply is passed twice, as in BuildBasicReport.
            QueryPrinterCountersWithFallback(ip, community, version, deviceType, deviceModel, totalCount, totalCount)

            Try
                WriteXMLData(ip, community, version, recordKind, deviceType, deviceModel, sttm)
                SaveInventoryReport(_deviceName, _deviceSerial, sttm, recordKind, deviceType, deviceModel, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, ip, String.Empty, reportCode, reportFlag)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Alertas = GetDeviceAlerts(ip, community, version)

            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, deviceModel, _deviceName, _deviceSerial, totalCount)

        Catch ex As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub
#End Region


#Region " GetSnmpInfo Supplies "

    ''' <summary>
    ''' Same flow as BuildTonerReport, with a different deviceType and only three counters besides
    ''' the total, so it writes four report lines instead of twelve; identity reads, type mapping,
    ''' supply sampling and the save call are the same.
    ''' </summary>
    Private Sub BuildSupplyReport(ByVal ip As String, ByVal community As String, ByVal version As String)

        Try
            Dim totalCount As Integer
            Dim deviceModel, deviceType, data, sttm, typeDescription, rawType, recordKind As String

            'snmp agents parameters
            Dim commStr As OctetString
            Dim param As AgentParameters
            commStr = New OctetString(community)
            param = New AgentParameters(commStr)

            Dim reportCode As String = ResourceStrings.GetString(82443000)
            Dim reportFlag As String = ResourceStrings.GetString(82437233)

            sttm = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            data = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            ' deviceType uses its own key, which separates these records from BuildTonerReport's
            ' in the sample, XML and inventory calls.
            deviceType = ResourceStrings.GetString(82384148)

            deviceModel = QueryValueText(ip, community, version, ResourceStrings.GetString(82387172))
            Dim deviceInfo1 As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82390491))
            Dim deviceInfo2 As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82439233))
            Dim deviceInfo3 As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442456))
            rawType = QueryValueText(ip, community, version, ResourceStrings.GetString(82442432))

            typeDescription = String.Empty
            Select Case rawType
                Case ResourceStrings.GetString(82437027)
                    typeDescription = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    typeDescription = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    typeDescription = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    typeDescription = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    typeDescription = ResourceStrings.GetString(82436943)
            End Select

            ' counterA and counterC use the same keys as BuildTonerReport's counterE and
            ' extraCount; counterB uses a key not read elsewhere in this file.
            totalCount = QueryValueInt(ip, community, version, ResourceStrings.GetString(82387072))
            Dim counterA As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82386978))
            Dim counterB As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82387410))
            Dim counterC As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82387216))

            recordKind = ResourceStrings.GetString(82390056)

            ' The label keys for lines two to four match BuildTonerReport's subCount,
            ' remainingCount and extraCount labels, but here they carry counterA, counterB and
            ' counterC.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sttm & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82436922) & totalCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sttm & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82443894) & counterA)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sttm & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82443870) & counterB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sttm & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437485) & counterC)

            ' The nine supply sample calls are identical to BuildTonerReport's except that
            ' deviceType differs.
            ReadSnmpSample(ip, community, version, data, totalCount, totalCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
            ReadSnmpSample(ip, community, version, data, totalCount, totalCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
            ReadSnmpSample(ip, community, version, data, totalCount, totalCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
            ReadSnmpSample(ip, community, version, data, totalCount, totalCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
            ReadSnmpSampleDirect(ip, community, version, data, totalCount, totalCount, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
            ReadSnmpSampleDirect(ip, community, version, data, totalCount, totalCount, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
            ReadSnmpSampleDirect(ip, community, version, data, totalCount, totalCount, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Cyan, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
            ReadSnmpSampleDirect(ip, community, version, data, totalCount, totalCount, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
            ReadSnmpSampleDirect(ip, community, version, data, totalCount, totalCount, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)

            Try
                WriteXMLData(ip, community, version, recordKind, deviceType, deviceModel, sttm)
                ' Identity arguments are in the same positions as in BuildTonerReport, so
                ' deviceInfo2 again follows ip.
                SaveInventoryReport(_deviceName, _deviceSerial, sttm, recordKind, deviceType, deviceModel, deviceInfo1, deviceInfo3, typeDescription, String.Empty, String.Empty, ip, deviceInfo2, reportCode, reportFlag)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' As in the other variants, alerts and events are refreshed only when no SnmpException
            ' occurred earlier in the poll.
            Alertas = GetDeviceAlerts(ip, community, version)

            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, deviceModel, _deviceName, _deviceSerial, totalCount)

        Catch ex As SnmpException
            ' Same logging block as the other variants' SnmpException handlers: marker,
            ' timestamped entries for the failure, the ip and the message, marker, then
            ' GravaLogError.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub
#End Region


End Class
