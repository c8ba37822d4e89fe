' Polls one printer over SNMP and turns its identity, status and page counters into report lines.
' It then makes sixteen QueryTonerLevels calls, collects alerts and events, and writes the results
' to XML and to the database. A single Get request fetches eight values, and each value's position
' in that request decides which local variable it becomes; further counters come from separate
' QueryValueInt calls. The method shares class state with the rest of GetData: it clears and
' refills _reportLines and _detailLines, prefixes every report line with _deviceName and
' _deviceSerial, and sends failures to _errorLog, which GravaLogError writes out.
Imports TorneRo.Resources.Library.ResourceManager
Imports TorneRo.Resources.Library
Imports System.Management
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports SnmpSharpNet


Partial Public Class GetData

#Region " Dimensiona objetos Globais "

#End Region


    ''' <summary>
    ''' Runs one complete poll of the device at ipAddress. The community and snmpVersion values are
    ''' reused for every follow-up query, so they must suit the device for the base request and for
    ''' every QueryValueInt, QueryTonerLevels and alert query. The extended flag is accepted but not
    ''' read anywhere in this body.
    ''' </summary>
    Private Sub PollDevice66(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String,
                   ByVal extended As Boolean)

        ' This outer Try catches only SnmpSharpNet.SnmpException. Any other exception raised
        ' before the inner Try, such as a failed CInt or an index missing from the response,
        ' leaves the method and goes to the caller.
        Try

            Dim serialNumber As String
            Dim totalPages As Integer
            Dim manufacturer, description As String
            Dim otherPages As Integer
            Dim dateStamp As String

            ' Declared without a type, so it is late-bound. That is why every value below is read
            ' with CallByName instead of typed member access.
            Dim response
            Dim timeStamp As String
            Dim requestPdu As Pdu
            Dim statusText, statusCode As String

            Dim agentParams As AgentParameters
            Dim groupAPages, groupBPages, mainPages As Integer
            Dim allGroupPages, extraCounter1, extraCounter2 As Integer

            ' One community string, wrapped in AgentParameters, serves the base request; the
            ' version is set on it in the Select below.
            Dim communityString As New OctetString(community)
            agentParams = New AgentParameters(communityString)

            ' fixedValue1 and fixedValue2 pass unchanged into SaveInventoryReport.
            Dim fixedValue1 As String = ResourceStrings.GetString(82443000)

            Dim fixedValue2 As String = ResourceStrings.GetString(82437233)

            ' Both stamps are formatted from the current time with resource-string formats.
            ' timeStamp goes into every report line, the XML and the database row, while dateStamp
            ' goes only to QueryTonerLevels.
            timeStamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            dateStamp = Format(DateTime.Now, ResourceStrings.GetString(82413824))


            ' Both lists are class-level and cleared on entry, so lines from the previous poll
            ' never carry over into this device's output.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The version text is upper-cased and trimmed before comparison, so case and
            ' surrounding spaces do not matter. If no case matches, agentParams keeps its default
            ' version.
            Select Case snmpVersion.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1
                    response = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2
                    response = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3
                    response = New SnmpV3Packet
            End Select


            Dim agentAddress As New SnmpSharpNet.IpAddress(ipAddress)
            ' Targets standard SNMP port 161 with a 2000 ms timeout and 1 retry, so an unreachable
            ' device costs a few seconds before SnmpException is raised.
            Dim target As New UdpTarget(agentAddress, 161, 2000, 1)

            ' The order of these eight Add calls defines the response indexes read below: index 0
            ' is description, 1 serialNumber, 2 responseValue2, 3 responseValue3, 4 statusCode, 5
            ' totalPages, and 6 and 7 are hex-decoded. Reordering or inserting an entry shifts
            ' every one of those reads.
            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82401073))
            requestPdu.VbList.Add(ResourceStrings.GetString(82392063))
            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82408234))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436187))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436163))

            ' Closing in Finally releases the UDP socket even when Request throws, after which the
            ' outer Catch handles the SnmpException.
            Try
                response = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            ' The manufacturer comes from a fixed resource string rather than from the device,
            ' because this routine is specific to one device model.
            manufacturer = ResourceStrings.GetString(82408263)
            ' Each of these reads walks the same three-step late-bound chain from response. The
            ' middle step takes the request index as its argument, and the last value is converted
            ' with ToString.
            description = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get),
                          ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Passed to SaveInventoryReport as a field that is always empty for this device.
            Dim emptyValue As String = String.Empty

            ' Indexes 3 and 2 are stored as text unchanged and reach SaveInventoryReport only.
            Dim responseValue3 As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get),
                          ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim responseValue2 As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get),
                          ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString

            serialNumber = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get),
                          ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' CInt requires the value at index 5 to be numeric text. Any other text throws outside
            ' the inner Try, and that exception is not an SnmpException, so it propagates to the
            ' caller.
            totalPages = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get),
                          ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' Three resource-string substrings are stripped from the raw text first, and
            ' HexToString then decodes what remains. Indexes 6 and 7 go through the same cleanup.
            Dim decodedValue6 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get),
                          ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedValue7 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get),
                          ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Starting empty means an unrecognised status code leaves statusText empty in the
            ' saved row, because no Case below matches.
            statusText = String.Empty

            ' determina o modo operacional
            statusCode = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get),
                          ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' Maps the raw code at index 4 to display text; each code pairs with exactly one text,
            ' and the first match wins.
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

            ' Every report line shares one layout: device name, device serial and timestamp joined
            ' by the same separator, then the polled serial, a label resource, and the number.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) &
                  serialNumber & ResourceStrings.GetString(82436922) & CStr(totalPages))


            ' Resets every counter to zero before the sums below, so a missing assignment can
            ' never carry a value from an earlier statement.
            allGroupPages = 0 : groupAPages = 0 : groupBPages = 0 : otherPages = 0 : mainPages = 0 : extraCounter1 = 0 : extraCounter2 = 0

            ' Each QueryValueInt is a separate query with the same address, community and version.
            ' Two results are added together to form mainPages.
            mainPages = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82408471)) +
                  QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82409131))

            ' For example, totalPages 10000 and mainPages 6000 give otherPages 4000. If the two
            ' queried counters sum above the device total, the result goes negative, because
            ' nothing clamps it.
            otherPages = totalPages - mainPages

            ' groupAPages sums six separately queried counters.
            groupAPages = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82409081)) +
                  QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82408883)) +
                  QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82409047)) +
                  QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82408997)) +
                  QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82409459)) +
                  QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82409409))

            ' groupBPages sums two more counters, and allGroupPages below is simply groupA plus
            ' groupB. For example, 1200 plus 300 gives 1500.
            groupBPages = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82409375)) +
                  QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82408933))

            allGroupPages = groupBPages + groupAPages
            ' The two extra counters are single queries each, and each is reported on its own
            ' line.
            extraCounter1 = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82409325))
            extraCounter2 = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82409273))

            ' The remaining six lines follow the same layout and differ only in label and value.
            ' Their order here sets their order in _reportLines after the total line added above.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) &
                   serialNumber & ResourceStrings.GetString(82443894) & CStr(mainPages))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) &
                  serialNumber & ResourceStrings.GetString(82443870) & CStr(otherPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) &
                  serialNumber & ResourceStrings.GetString(82380239) & CStr(allGroupPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) &
                  serialNumber & ResourceStrings.GetString(82380222) & CStr(groupBPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) &
                  serialNumber & ResourceStrings.GetString(82380196) & CStr(groupAPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) &
                  serialNumber & ResourceStrings.GetString(82390642) & CStr(extraCounter2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) &
                  serialNumber & ResourceStrings.GetString(82437485) & CStr(extraCounter1))

            ' obtem os dados do equipamento
            ' toner
            QueryTonerLevels(ipAddress, community, snmpVersion, dateStamp, totalPages, otherPages, ResourceStrings.GetString(82442369),
               ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, description, manufacturer, _deviceSerial, serialNumber)

            ' Each QueryTonerLevels call passes the same poll context, including dateStamp,
            ' totalPages and otherPages. It also passes three item-specific resource strings, a
            ' _dh category and a _dh colour. The sixteen calls cover four colours each for toner,
            ' drum and developer, and then four single items that use Color_Na.
            QueryTonerLevels(ipAddress, community, snmpVersion, dateStamp, totalPages, otherPages, ResourceStrings.GetString(82442279),
               ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, description, manufacturer, _deviceSerial, serialNumber)

            QueryTonerLevels(ipAddress, community, snmpVersion, dateStamp, totalPages, otherPages, ResourceStrings.GetString(82437954),
               ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, description, manufacturer, _deviceSerial, serialNumber)

            QueryTonerLevels(ipAddress, community, snmpVersion, dateStamp, totalPages, otherPages, ResourceStrings.GetString(82442932),
               ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, description, manufacturer, _deviceSerial, serialNumber)

            ' tambor
            QueryTonerLevels(ipAddress, community, snmpVersion, dateStamp, totalPages, otherPages, ResourceStrings.GetString(82442826),
               ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Cyan, description, manufacturer, _deviceSerial, serialNumber)

            QueryTonerLevels(ipAddress, community, snmpVersion, dateStamp, totalPages, otherPages, ResourceStrings.GetString(82443058),
               ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, description, manufacturer, _deviceSerial, serialNumber)

            QueryTonerLevels(ipAddress, community, snmpVersion, dateStamp, totalPages, otherPages, ResourceStrings.GetString(82443290),
               ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, description, manufacturer, _deviceSerial, serialNumber)

            QueryTonerLevels(ipAddress, community, snmpVersion, dateStamp, totalPages, otherPages, ResourceStrings.GetString(82443526),
               ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.Drum_Photoconductor, _dh.Color_Black, description, manufacturer, _deviceSerial, serialNumber)

            ' revelador
            QueryTonerLevels(ipAddress, community, snmpVersion, dateStamp, totalPages, otherPages, ResourceStrings.GetString(82443206),
               ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Developer, _dh.Color_Cyan, description, manufacturer, _deviceSerial, serialNumber)

            QueryTonerLevels(ipAddress, community, snmpVersion, dateStamp, totalPages, otherPages, ResourceStrings.GetString(82443438),
               ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Developer, _dh.Color_Magenta, description, manufacturer, _deviceSerial, serialNumber)

            QueryTonerLevels(ipAddress, community, snmpVersion, dateStamp, totalPages, otherPages, ResourceStrings.GetString(82443670),
               ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Developer, _dh.Color_Yellow, description, manufacturer, _deviceSerial, serialNumber)

            QueryTonerLevels(ipAddress, community, snmpVersion, dateStamp, totalPages, otherPages, ResourceStrings.GetString(82400819),
               ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), _dh.Developer, _dh.Color_Black, description, manufacturer, _deviceSerial, serialNumber)

            ' fusor
            QueryTonerLevels(ipAddress, community, snmpVersion, dateStamp, totalPages, otherPages, ResourceStrings.GetString(82410064),
               ResourceStrings.GetString(82410037), ResourceStrings.GetString(82410006), _dh.Fuser, _dh.Color_Na, description, manufacturer, _deviceSerial, serialNumber)

            ' kit de transferencia de imagem
            QueryTonerLevels(ipAddress, community, snmpVersion, dateStamp, totalPages, otherPages, ResourceStrings.GetString(82410475),
               ResourceStrings.GetString(82410444), ResourceStrings.GetString(82410401), _dh.Image_Transfer_Kit, _dh.Color_Na, description, manufacturer, _deviceSerial, serialNumber)

            ' rolo de transferencia
            QueryTonerLevels(ipAddress, community, snmpVersion, dateStamp, totalPages, otherPages, ResourceStrings.GetString(82410370),
               ResourceStrings.GetString(82410343), ResourceStrings.GetString(82410296), _dh.Transfer_Roller, _dh.Color_Na, description, manufacturer, _deviceSerial, serialNumber)

            ' filtro de ozônio
            QueryTonerLevels(ipAddress, community, snmpVersion, dateStamp, totalPages, otherPages, ResourceStrings.GetString(82410269), ResourceStrings.GetString(82410750), ResourceStrings.GetString(82410707), CStr(_dh.Konica_Ozone_Filter), _dh.Color_Na, description,
               manufacturer, _deviceSerial, serialNumber)

            ' obtem as alertas do equipamento
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)

            ' Obtem os erros e eventos do equipamento
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, serialNumber, _deviceName, _deviceSerial, totalPages)

            ' inicia a gravação XML
            Try
                ' XML is written before the database. If WriteXMLData throws, SaveInventoryReport is
                ' skipped for this poll, and the failure is logged without leaving the method.
                WriteXMLData(ipAddress, community, snmpVersion, manufacturer, description, serialNumber,
                             timeStamp)

                ' grava os dados no banco de dados
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, manufacturer, description, serialNumber, emptyValue, responseValue3, statusText, decodedValue7, decodedValue6, ipAddress, responseValue2,
                   fixedValue1, fixedValue2)
            Catch ex As Exception


                ' The inner Catch logs a framed block: a separator, a message line, the IP, the
                ' exception text and a closing separator. It then flushes the log through
                ' GravaLogError and returns normally, so the caller never sees XML or database
                ' failures.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try
        Catch ex As SnmpSharpNet.SnmpException
            ' The SNMP failure block uses the same framed layout as the inner Catch with a
            ' different message resource. Because it runs only when the base request or another
            ' SNMP call throws, no report is written for that poll.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            ' Writes out the log immediately, so the failure is recorded even though the method
            ' then returns normally.
            GravaLogError()
        End Try

    End Sub

End Class
