' Two collectors read one printer over SNMP and fill the shared _reportLines list with one
' delimited line per page or supply counter. Each also hands per-supply reads to QueryTonerLevels.
' CollectSnmpReport fetches identity, status, page count and two hex-encoded strings in a single
' GET request, then reads further counters through QueryValueInt. CollectSupplyReport reads every
' value through separate QueryValueText and QueryValueInt calls. Both map the same five status
' codes to texts, run WriteXMLData and SaveInventoryReport inside an inner Try, and assign Alertas
' and Eventos from the two alert reads. Failures are appended to _errorLog as a bordered block,
' followed by a call to GravaLogError.
Imports SnmpSharpNet

Partial Public Class GetData
#Region "Attributes"

    '

#End Region
#Region "Engine Read Cartridge Info Zebra"
    ''' <summary>
    ''' Reads one device through a single eight-variable GET, then through QueryValueInt and
    ''' QueryTonerLevels calls, and finally writes its XML and inventory record. _deviceName and
    ''' _deviceSerial are read here but never set, so every report line and supply read carries
    ''' whatever values the caller left in them.
    ''' </summary>
    Private Sub CollectSnmpReport(ByVal hostAddress As String,
                        ByVal community As String,
                        ByVal version As String,
                        ByVal flag As Boolean)

        ' A failure here skips every later step for this device, including the XML write,
        ' SaveInventoryReport and both alert reads.
        Try
            Dim model As String
            Dim timestamp As String
            Dim deviceId As String
            Dim totalPages As Integer
            Dim deviceCategory As String
            Dim blackPages As Integer
            Dim readDate As String
            Dim response As Object
            Dim request As Pdu
            Dim statusText As String
            Dim statusCode As String
            Dim agentParams As AgentParameters
            Dim colorPages As Integer
            Dim tonerTotal As Integer
            Dim tonerK4096 As Integer
            Dim tonerCustom1 As Integer
            Dim tonerCustom2 As Integer
            Dim tonerCustom3 As Integer
            Dim drumPages As Integer
            Dim transferBeltPages As Integer
            Dim transferUnitPages As Integer
            Dim fuserPages As Integer
            Dim wastePages As Integer
            Dim wasteTonerPages As Integer
            Dim printedPages As Integer
            '
            Dim communityString = New OctetString(community)
            ' agentParams serves only the single GET request built below. The later QueryValueInt,
            ' QueryTonerLevels and alert calls get the raw community and version strings instead.
            agentParams = New AgentParameters(communityString)
            '
            Dim extraValue1 As String = ResourceStrings.GetString(82443000)
            ' Fixed values for this device family. They are passed as the last two arguments of
            ' SaveInventoryReport.
            Dim extraValue2 As String = ResourceStrings.GetString(82437233)
            '
            timestamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' timestamp and readDate come from two separate DateTime.Now reads with different
            ' formats. timestamp goes into every report line, WriteXMLData and
            ' SaveInventoryReport, while readDate is passed only to QueryTonerLevels.
            readDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            '
            _reportLines.Clear()
            ' Both lists are emptied so this device's lines do not follow an earlier run's.
            ' _detailLines is only cleared in this method and not filled.
            _detailLines.Clear()
            '
            Select Case version.ToUpper.Trim
                ' version is upper-cased and trimmed before matching, so case and surrounding
                ' spaces do not matter. If it matches none of the three cases, agentParams keeps
                ' the version it was constructed with, and response stays unassigned until Request
                ' replaces it.
                Case ResourceStrings.GetString(82414588)
                    '
                    agentParams.Version = SnmpVersion.Ver1
                    '
                    response = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    '
                    agentParams.Version = SnmpVersion.Ver2
                    '
                    response = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    '
                    agentParams.Version = SnmpVersion.Ver3
                    '
                    response = New SnmpV3Packet

            End Select

            Dim agentAddress = New IpAddress(hostAddress)
            ' Port 161 is the standard SNMP agent port. In SnmpSharpNet the 2000 is the timeout in
            ' milliseconds and the 1 is the retry count, so an unresponsive host costs about two
            ' attempts of two seconds each before Request throws.
            Dim target = New UdpTarget(agentAddress,
                                        161,
                                        2000,
                                        1)

            '
            request = New Pdu(PduType.Get)
            '
            request.VbList.Add(ResourceStrings.GetString(82401073))
            ' The order of these adds fixes the response indexes read below: 0 is deviceId, 1
            ' model, 2 sysName, 3 sysDescription, 4 statusCode, 5 totalPages, and 6 and 7 the two
            ' hex-encoded strings. Inserting or reordering an entry shifts every later index.
            ' Indexes 6 and 7 have three separator substrings removed before HexToString decodes
            ' them.
            request.VbList.Add(ResourceStrings.GetString(82392063))
            request.VbList.Add(ResourceStrings.GetString(82391976))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82408234))
            request.VbList.Add(ResourceStrings.GetString(82436187))
            request.VbList.Add(ResourceStrings.GetString(82436163))

            '
            Try
                ' response is declared Object, so VbList and Item below are resolved late-bound
                ' against whatever packet Request returns. totalPages is assigned from the text of
                ' index 5, so a non-numeric value there throws a conversion exception rather than
                ' an SnmpException.
                response = target.Request(request, agentParams)
            Finally
                ' Closing in Finally releases the UDP target whether Request returns or throws. A
                ' thrown exception still continues outward to the handlers below.
                target.Close()
            End Try

            ' deviceCategory is a fixed resource value, the same one CollectSupplyReport uses. It
            ' is passed to every QueryTonerLevels call, to WriteXMLData and to
            ' SaveInventoryReport.
            deviceCategory = ResourceStrings.GetString(82408263)

            '
            deviceId = response.VbList.Item(0).ToString

            'string:serial
            '
            Dim serialText = String.Empty

            'string:description
            '
            Dim sysDescription = response.VbList.Item(3).ToString

            'string:name
            '
            Dim sysName = response.VbList.Item(2).ToString


            '
            model = response.VbList.Item(1).ToString

            'int:total pages
            '
            totalPages = response.VbList.Item(5).ToString

            '
            Dim serialNumber As String
            '
            serialNumber = HexToString(response.VbList.Item(6).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            '
            Dim assetInfo = HexToString(response.VbList.Item(7).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            '
            Dim isPlaceholder = deviceId.Equals(ResourceStrings.GetString(82429426))
            '
            If isPlaceholder Then

                ' When the returned identifier equals one specific resource value, a fixed
                ' replacement identifier is used instead. All later records then carry the
                ' replacement.
                deviceId = ResourceStrings.GetString(82349729)
                '
            End If

            'string:status printer
            '
            statusText = String.Empty
            ' statusCode is the text of the fifth varbind and is compared as a string, so only
            ' exact matches against the five case values produce a status text.
            statusCode = response.VbList.Item(4).ToString

            ' A code outside the five cases leaves statusText empty, and the empty text is passed
            ' to SaveInventoryReport.
            Select Case statusCode

                ' These five code-to-text pairs use the same resource values as the mapping in
                ' CollectSupplyReport, so a change to one mapping has to be mirrored in the other.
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

            '
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & totalPages)

            'int:toner total
            '
            tonerTotal = 0

            'int:toner k4096
            '
            tonerK4096 = 0

            'int:toner custom 1
            '
            tonerCustom1 = 0

            'int:toner custom 2
            '
            tonerCustom2 = 0

            'int:toner custom 3
            '
            tonerCustom3 = 0

            'int:toner drum
            '
            drumPages = 0

            'int:toner transfer belt
            '
            transferBeltPages = 0

            'int:toner transfer unit
            '
            transferUnitPages = 0

            'int:toner fuser
            '
            fuserPages = 0

            'int:toner waste
            '
            wastePages = 0

            'int:total black
            '
            blackPages = 0

            'int: total non black
            '
            colorPages = 0

            wasteTonerPages = 0

            ' Every counter zeroed above is replaced by a QueryValueInt result below. colorPages
            ' is the sum of three separate reads, and blackPages is totalPages minus that sum. For
            ' example, totalPages 10000 with reads of 1200, 900 and 400 gives colorPages 2500 and
            ' blackPages 7500. If the three reads add up to more than totalPages, blackPages goes
            ' negative.
            printedPages = 0

            'toner cmy total
            '
            colorPages = QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82408471)) +
                    QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82409131)) +
                        QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82348271))

            'toner black total
            '
            blackPages = totalPages - colorPages

            'toner total
            '
            tonerTotal = QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82408518))

            '
            'toner k4096
            '
            tonerK4096 = QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82348143))

            '
            'toner custom 1
            '
            tonerCustom1 = QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82349066))

            '
            'toner custom 2
            '
            tonerCustom2 = QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82349531))

            '
            'toner custom 3
            '
            tonerCustom3 = QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82348559))

            '
            'toner drum
            '
            drumPages = QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82349020))

            '
            'toner transfer belt
            '
            transferBeltPages = QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82348973))

            '
            'toner transfer unit
            '
            transferUnitPages = QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82349480))

            '
            'toner fuser
            '
            fuserPages = QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82349433))

            '
            'toner waste
            '
            wastePages = QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82349398))

            ' wasteTonerPages and printedPages are read last of the fifteen QueryValueInt calls.
            ' All of these calls use the same host, community and version as the initial GET.
            wasteTonerPages = QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82409325))

            ' Each report line built next joins _deviceName, _deviceSerial, timestamp and model
            ' with the same separator, then adds a per-counter label and the value. Two of the
            ' lines carry a literal 0 instead of a counter, and printedPages is written before
            ' wasteTonerPages.
            printedPages = QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82409273))

            'int:toner total
            '
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443894) & colorPages)

            'int:toner black
            '
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443870) & blackPages)

            '
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82380239) & tonerTotal)

            '
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82380222) & 0)

            '
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82380196) & 0)

            '
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82379870) & tonerK4096)

            '
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82349351) & tonerCustom1)

            '
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82395569) & tonerCustom2)

            '
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82349334) & tonerCustom3)

            '
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82349820) & drumPages)

            '
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82349795) & transferBeltPages)

            '
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82349782) & transferUnitPages)

            '
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82349754) & fuserPages)

            '
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82401323) & wastePages)
            '
            '
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82390642) & printedPages)

            '
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437485) & wasteTonerPages)

            'Toner:Cyan
            '
            QueryTonerLevels(hostAddress, community, version, readDate, totalPages, blackPages,
                        ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309),
                        _dh.Toner, _dh.Color_Cyan,
                        deviceId, deviceCategory, _deviceSerial, model)

            'Toner:Magenta
            '
            QueryTonerLevels(hostAddress, community, version, readDate, totalPages, blackPages,
                        ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715),
                        _dh.Toner, _dh.Color_Magenta,
                        deviceId, deviceCategory, _deviceSerial, model)

            'Toner:Yellow
            '
            QueryTonerLevels(hostAddress, community, version, readDate, totalPages, blackPages,
                        ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894),
                        _dh.Toner, _dh.Color_Yellow,
                        deviceId, deviceCategory, _deviceSerial, model)

            'Toner:Black
            '
            QueryTonerLevels(hostAddress, community, version, readDate, totalPages, blackPages,
                        ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856),
                        _dh.Toner, _dh.Color_Black,
                        deviceId, deviceCategory, _deviceSerial, model)

            'Image Unit
            '
            QueryTonerLevels(hostAddress, community, version, readDate, totalPages, blackPages,
                        ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236),
                        _dh.Image_Unit, _dh.Color_Cyan,
                        deviceId, deviceCategory, _deviceSerial, model)

            ' Every QueryTonerLevels call gets the same readDate, totalPages, blackPages and
            ' identity fields; only the three resource values, the supply type and the color
            ' differ. The four image-unit reads pair _dh.Image_Unit with the same four color
            ' constants the toner reads use.
            QueryTonerLevels(hostAddress, community, version, readDate, totalPages, blackPages,
                        ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088),
                        _dh.Image_Unit, _dh.Color_Magenta,
                        deviceId, deviceCategory, _deviceSerial, model)

            QueryTonerLevels(hostAddress, community, version, readDate, totalPages, blackPages,
                        ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468),
                        _dh.Image_Unit, _dh.Color_Yellow,
                        deviceId, deviceCategory, _deviceSerial, model)

            QueryTonerLevels(hostAddress, community, version, readDate, totalPages, blackPages,
                        ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320),
                        _dh.Image_Unit, _dh.Color_Black,
                        deviceId, deviceCategory, _deviceSerial, model)

            ' This read and the transfer unit, fuser and waste reads after it pass _dh.Color_Na
            ' rather than a color.
            QueryTonerLevels(hostAddress, community, version, readDate, totalPages, blackPages,
                        ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700),
                        _dh.Konica_Transfer_Belt_Unit, _dh.Color_Na,
                        deviceId, deviceCategory, _deviceSerial, model)

            'Transfer Unit
            '
            QueryTonerLevels(hostAddress, community, version, readDate, totalPages, blackPages,
                        ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557),
                        _dh.Transfer_Unit, _dh.Color_Na,
                        deviceId, deviceCategory, _deviceSerial, model)

            'Fuser
            '
            QueryTonerLevels(hostAddress, community, version, readDate, totalPages, blackPages,
                        ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925),
                        _dh.Fuser, _dh.Color_Na,
                        deviceId, deviceCategory, _deviceSerial, model)
            '
            'waste
            '
            QueryTonerLevels(hostAddress, community, version, readDate, totalPages, blackPages,
                                ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257),
                                _dh.Waste_Toner, _dh.Color_Na,
                                deviceId, deviceCategory, _deviceSerial, model)

            'Gets the Device Alerts
            '
            Alertas = GetDeviceAlerts(hostAddress, community, version)
            '
            Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, version, model, _deviceName, _deviceSerial, totalPages)
            '
            Try
                '
                WriteXMLData(hostAddress, community, version,
                             deviceCategory, deviceId, model, timestamp)

                ' SaveInventoryReport runs only if WriteXMLData returned without throwing, since
                ' both share this Try. serialText is still the empty string it was set to earlier.
                ' Alertas and Eventos are already assigned at this point, so a failure here leaves
                ' them set.
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, deviceCategory, deviceId, model,
                   serialText, sysDescription, statusText, assetInfo, serialNumber, hostAddress, sysName, extraValue1, extraValue2)
            Catch ex As Exception

                ' Any exception from WriteXMLData or SaveInventoryReport lands here. The handler
                ' logs a bordered block with a header, the host and the message, after which the
                ' method ends normally.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' Each logged line takes its own DateTime.Now, so the times within one block can
                ' differ slightly.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                ' GravaLogError is called after each block is appended to _errorLog.
                GravaLogError()

            End Try

        Catch snmpEx As SnmpException

            ' Only SnmpException reaches this handler. Another exception type raised outside the
            ' inner Try, such as the failed page-count conversion, leaves this method unhandled.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' This header uses a different resource value from the inner handler's header, so the
            ' log tells an SNMP read failure apart from a failure in the XML and save step.
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            ' Any lines already added to _reportLines stay in the list after this handler runs.
            GravaLogError()

        End Try

    End Sub

#End Region
#Region "Engine Read Cartridge Info Konica"
    ''' <summary>
    ''' Reads one device through individual QueryValueText and QueryValueInt calls rather than one
    ''' GET. It appends seven counter lines and runs three supply reads, then writes XML and the
    ''' inventory record and reads alerts. It does not clear _reportLines, so its lines are appended
    ''' to whatever the list already holds.
    ''' </summary>
    Private Sub CollectSupplyReport(ByVal hostAddress As String,
                        ByVal community As String,
                        ByVal version As String,
                        ByVal flag As Boolean)

        ' As in CollectSnmpReport, the outer handler catches only SnmpException; an exception of
        ' any other type leaves the method.
        Try

            Dim model As String
            Dim totalPages As Integer
            Dim timestamp As String
            Dim deviceId As String
            Dim statusText As String
            Dim deviceCategory As String
            Dim statusCode As String
            Dim readDate As String
            Dim colorPages As Integer
            '
            Dim extraValue1 = ResourceStrings.GetString(82439336)
            ' These two fixed values differ from CollectSnmpReport's pair and are passed as the
            ' last two SaveInventoryReport arguments.
            Dim extraValue2 = ResourceStrings.GetString(82439333)
            '
            timestamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' timestamp feeds the report lines, WriteXMLData and SaveInventoryReport, while
            ' readDate goes only to the supply reads.
            readDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            '
            deviceId = QueryValueText(hostAddress, community, version, ResourceStrings.GetString(82386066))
            ' deviceId is read by its own text query above. deviceCategory is the same fixed value
            ' CollectSnmpReport uses.
            deviceCategory = ResourceStrings.GetString(82408263)
            '
            Dim sysName = QueryValueText(hostAddress, community, version, ResourceStrings.GetString(82408655))
            ' sysName and sysDescription come from two separate text queries. The serial and asset
            ' strings below are kept as returned, without the separator stripping and HexToString
            ' decoding that CollectSnmpReport applies.
            Dim sysDescription = QueryValueText(hostAddress, community, version, ResourceStrings.GetString(82442456))
            '
            model = QueryValueText(hostAddress, community, version, ResourceStrings.GetString(82390088))
            '
            Dim serialNumber = QueryValueText(hostAddress, community, version, ResourceStrings.GetString(82436187))
            '
            Dim assetInfo = QueryValueText(hostAddress, community, version, ResourceStrings.GetString(82436163))
            '
            Dim serialText = QueryValueText(hostAddress, community, version, ResourceStrings.GetString(82349264))
            '
            Dim blackTonerPages As Integer
            Dim drumPages As Integer
            Dim wastePages As Integer
            Dim blackPages As Integer
            Dim callPages As Integer

            ' statusText starts empty and stays empty for any status code outside the five cases,
            ' and the empty text is then passed on to SaveInventoryReport.
            statusText = String.Empty

            ' The placeholder test compares against a different resource value than
            ' CollectSnmpReport's, and the replacement identifier differs too.
            Dim isPlaceholder = deviceId.Equals(ResourceStrings.GetString(82429410))
            '
            If isPlaceholder Then

                deviceId = ResourceStrings.GetString(82349704)

            End If

            ' statusCode comes from its own text query rather than from a shared GET response. It
            ' is matched against the same five case values and mapped to the same texts as in
            ' CollectSnmpReport.
            statusCode = QueryValueText(hostAddress, community, version, ResourceStrings.GetString(82442432))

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

            'int:total pages
            '
            totalPages = 0

            'int:toner black pages
            '
            blackTonerPages = QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82408471))

            'int:drum pages
            '
            drumPages = QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82409131))

            'int:waste
            '
            wastePages = QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82409325))

            'int:total_prints_pages
            '
            colorPages = QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82408933)) + QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82409375))
            '
            totalPages = QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82408234))

            'int:total other pages
            '
            blackPages = totalPages - colorPages

            'int:total call pages
            '
            callPages = QueryValueInt(hostAddress, community, version, ResourceStrings.GetString(82348271))

            'int:total pages
            '
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & CType(totalPages, String))
            ' colorPages is the sum of two reads, and blackPages is totalPages minus that sum. For
            ' example, totalPages 8000 with reads of 1500 and 500 gives colorPages 2000 and
            ' blackPages 6000. totalPages is zeroed earlier but is replaced by its query before
            ' any use.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437526) & CType(blackTonerPages, String))
            ' These seven lines use the same five-field layout as CollectSnmpReport's, with CType
            ' converting each counter to text explicitly. Some labels are shared with
            ' CollectSnmpReport's lines.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437538) & CType(drumPages, String))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82380239) & CType(colorPages, String))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82379870) & CType(blackPages, String))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437499) & CType(callPages, String))
            ' The three supply reads that follow pass totalPages in both page-count positions,
            ' whereas CollectSnmpReport passes totalPages and blackPages.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437485) & CType(wastePages, String))
            '
            'Toner:Black
            '
            QueryTonerLevels(hostAddress, community, version, readDate, totalPages, totalPages,
                    ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309),
                    _dh.Toner, _dh.Color_Black,
                    deviceId, deviceCategory, _deviceSerial, model)

            'Drum:Black
            '
            QueryTonerLevels(hostAddress, community, version, readDate, totalPages, totalPages,
                    ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715),
                    _dh.Image_Unit, _dh.Color_Black,
                    deviceId, deviceCategory, _deviceSerial, model)

            'Maintenance Kit
            '
            QueryTonerLevels(hostAddress, community, version, readDate, totalPages, totalPages,
                        ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894),
                        _dh.Maintenance_Kit, _dh.Color_Na,
                        deviceId, deviceCategory, _deviceSerial, model)

            'Write XML
            '
            Try
                '
                WriteXMLData(hostAddress, community, version, deviceCategory, deviceId, model, timestamp)

                ' SaveInventoryReport runs only if WriteXMLData returned without throwing.
                ' serialText here holds the value read from the device rather than an empty
                ' string.
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, deviceCategory,
                   deviceId, model, serialText, sysDescription, statusText, serialNumber, assetInfo, hostAddress, sysName, extraValue1, extraValue2)

            Catch ex As Exception

                ' This handler logs no host address line, unlike the matching handler in
                ' CollectSnmpReport. After it, the method continues to the alert reads.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

            'Gets the Device Alerts
            '
            Alertas = GetDeviceAlerts(hostAddress, community, version)
            '
            Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, version, model, _deviceName, _deviceSerial, totalPages)

        Catch snmpEx As SnmpException

            ' Alerts are read after the XML and save step here, so a failure caught by the inner
            ' handler does not stop them. An SnmpException from the alert reads still lands in
            ' this handler, after WriteXMLData and SaveInventoryReport have already run.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' This header uses yet another resource value, distinct from both headers in
            ' CollectSnmpReport, so the log shows which collector failed.
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392920))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

    End Sub

#End Region
End Class
