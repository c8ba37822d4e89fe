' Polls one networked printer over SNMP for its identity, page counters and the levels of its
' toners, photoconductor drums, belt and fuser, then stores what it finds. A single Get request
' with seven variable bindings supplies the description, name, model, status code, serial and two
' hex-encoded fields, which are read back from the response by position. Every other value comes
' from QueryValueText or QueryValueInt, which are given the same address, community and version.
' Counter lines go to _reportLines and per-supply lines to _detailLines, both cleared first, and
' each supply is also passed to SaveSupplyLevel. Alerts and events are fetched next, and
' WriteXMLData and SaveInventoryReport run last.
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' dirIP is parsed into the SNMP target address, com is the community string used for every
    ''' request, and VSNMP picks the protocol version after it is upper-cased and trimmed. The
    ''' method's results are written to the two line lists, the Alertas and Eventos fields, and the
    ''' Save and Write methods. Nothing is returned.
    ''' </summary>
    Private Sub PollPrinter28(ByVal dirIP As String, ByVal com As String, ByVal VSNMP As String, ByVal status As Boolean)
        Try
            ' Every trace call in this method uses the same resource prefix followed by dirIP as
            ' its first argument, so one device's entries can be grouped in the log. The cyan
            ' toner catch is the one place that uses a different prefix.
            _logger.TraceLog(ResourceStrings.GetString(82344573) & dirIP, ResourceStrings.GetString(82339181))
            Dim serialNumber As String
            Dim reportDate As String
            Dim totalPages As Integer
            Dim deviceDescription As String
            Dim deviceType As String
            Dim response As Object
            Dim discoveryDate As String
            Dim requestPdu As Pdu
            Dim colorPages As Integer
            Dim statusText As String
            Dim statusCode As String
            Dim parameters As AgentParameters
            Dim versionText As String

            Dim blackTonerName As String
            Dim blackTonerType As String
            Dim blackTonerPercent As Integer
            Dim blackTonerColor As String
            Dim cyanTonerName As String
            Dim cyanTonerType As String
            Dim cyanTonerPercent As Integer
            Dim cyanTonerColor As String
            Dim magentaTonerName As String
            Dim magentaTonerType As String
            Dim magentaTonerPercent As Integer
            Dim magentaTonerColor As String
            Dim yellowTonerName As String
            Dim yellowTonerType As String
            Dim yellowTonerPercent As Integer
            Dim yellowTonerColor As String
            Dim blackDrumName As String
            Dim blackDrumType As String
            Dim blackDrumPercent As Integer
            Dim blackDrumColor As String
            Dim cyanDrumName As String
            Dim cyanDrumType As String
            Dim cyanDrumPercent As Integer
            Dim cyanDrumColor As String
            Dim magentaDrumName As String
            Dim magentaDrumType As String
            Dim magentaDrumPercent As Integer
            Dim magentaDrumColor As String
            Dim yellowDrumName As String
            Dim yellowDrumType As String
            Dim yellowDrumPercent As Integer
            Dim yellowDrumColor As String
            Dim beltName As String
            Dim beltType As String
            Dim beltPercent As Integer
            Dim beltColor As String
            Dim fuserName As String
            Dim fuserType As String
            Dim fuserPercent As Integer
            Dim fuserColor As String
            Dim deviceName As String
            Dim deviceModel As String
            Dim deviceLocation As String
            Dim decodedInfo1 As String
            Dim decodedInfo2 As String
            Dim monoPages As Integer

            Dim blackTonerInfo As String
            Dim blackTonerNote As String
            Dim cyanTonerInfo As String
            Dim cyanTonerNote As String
            Dim magentaTonerInfo As String
            Dim magentaTonerNote As String
            Dim yellowTonerInfo As String
            Dim yellowTonerNote As String
            Dim blackDrumInfo As String
            Dim blackDrumNote As String
            Dim cyanDrumInfo As String
            Dim cyanDrumNote As String
            Dim magentaDrumInfo As String
            Dim magentaDrumNote As String
            Dim yellowDrumInfo As String
            Dim yellowDrumNote As String
            Dim beltInfo As String
            Dim beltNote As String
            Dim fuserInfo As String
            Dim fuserNote As String

            ' The community string is wrapped as an OctetString because AgentParameters takes that
            ' type. The raw com value is still passed unchanged to every QueryValue helper below.
            Dim communityText As New OctetString(com)
            parameters = New AgentParameters(communityText)
            ' Both texts are fixed resource strings and are not read from the device. They are
            ' used only at the end, as the last two arguments of SaveInventoryReport.
            Dim extraText1 As String = ResourceStrings.GetString(82443000)
            Dim extraText2 As String = ResourceStrings.GetString(82437233)
            ' The two timestamps come from separate DateTime.Now calls in different formats.
            ' reportDate goes into the report and detail lines and SaveInventoryReport, and
            ' discoveryDate goes into SaveSupplyLevel. They can differ if the clock crosses a
            ' boundary between the two calls.
            reportDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            discoveryDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Both lists are fields rather than locals, so they must be cleared here. Otherwise
            ' lines from an earlier poll on this instance would still be present when this
            ' device's lines are added.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Upper-casing and trimming let mixed-case or space-padded input match the three
            ' version cases. The packet object created in the matching case is replaced by the
            ' result of target.Request, so in practice only parameters.Version shapes the request.
            versionText = VSNMP.ToUpper().Trim()
            Select Case versionText
                Case ResourceStrings.GetString(82414588)
                    parameters.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    parameters.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    parameters.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet()
            End Select

            ' The SnmpSharpNet IpAddress is converted to System.Net.IPAddress through CType
            ' because UdpTarget takes the framework type.
            Dim deviceIp As New IpAddress(dirIP)
            ' The target uses port 161 with a 2000 ms timeout and one retry. An unresponsive
            ' printer therefore costs a few seconds here before Request raises an exception.
            Dim target As New UdpTarget(CType(deviceIp, System.Net.IPAddress), 161, 2000, 1)
            ' The order of these seven Add calls fixes the response index of each value. Index 0
            ' is the description, 1 the name, 2 the model, 3 the status code, 4 the serial, and 5
            ' and 6 the hex fields. Inserting or reordering a binding shifts every CallByName
            ' reader below.
            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82386066))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439233))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442456))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442432))
            requestPdu.VbList.Add(ResourceStrings.GetString(82339158))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436163))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436187))
            ' Finally closes the UDP target whether or not Request succeeds. If Request throws an
            ' SnmpException, the outer Catch logs it and none of the later steps run.
            Try
                response = target.Request(requestPdu, parameters)
            Finally
                target.Close()
            End Try
            _logger.TraceLog(ResourceStrings.GetString(82344573) & dirIP, ResourceStrings.GetString(82339106))

            ' Each value is read late-bound with three nested CallByName calls. The first gets a
            ' property of the response, the second gets an indexed property using the binding
            ' position as its argument, and the third gets the value, which is then turned into
            ' text with ToString. Late binding lets the same line read the V1, V2 or V3 packet
            ' that Request returned in the Object variable.
            deviceDescription = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            _logger.TraceLog(ResourceStrings.GetString(82344573) & dirIP, deviceDescription)
            ' deviceType is a fixed resource string, not a value reported by the printer. It is
            ' passed unchanged to every SaveSupplyLevel call, WriteXMLData and
            ' SaveInventoryReport.
            deviceType = ResourceStrings.GetString(82335435)
            _logger.TraceLog(ResourceStrings.GetString(82344573) & dirIP, deviceType)
            deviceName = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            _logger.TraceLog(ResourceStrings.GetString(82344573) & dirIP, deviceName)
            deviceModel = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            _logger.TraceLog(ResourceStrings.GetString(82344573) & dirIP, deviceModel)

            ' statusText starts empty, so a status code that matches none of the five cases below
            ' is logged and saved as an empty string instead of being rejected.
            statusText = String.Empty
            statusCode = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' The status code is compared as text, not as a number. It must therefore equal one of
            ' the five resource strings exactly, including any spacing, to be mapped to its
            ' display text.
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
            _logger.TraceLog(ResourceStrings.GetString(82344573) & dirIP, statusText)

            serialNumber = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            _logger.TraceLog(ResourceStrings.GetString(82344573) & dirIP, serialNumber)
            ' The location is not part of the batched Get. It is fetched with a separate request
            ' through QueryValueText, which takes the same address, community and version.
            deviceLocation = QueryValueText(dirIP, com, VSNMP, ResourceStrings.GetString(82339095))
            _logger.TraceLog(ResourceStrings.GetString(82344573) & dirIP, deviceLocation)
            ' The raw text of binding 5 has every occurrence of one resource string removed before
            ' HexToString turns the remaining hex digits into text. Binding 6 on the next lines
            ' goes through the same steps.
            decodedInfo1 = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            _logger.TraceLog(ResourceStrings.GetString(82344573) & dirIP, decodedInfo1)
            decodedInfo2 = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            _logger.TraceLog(ResourceStrings.GetString(82344573) & dirIP, decodedInfo2)
            ' This trace marks the end of the identity section. Everything after it is counters
            ' and supplies, each fetched with its own query.
            _logger.TraceLog(ResourceStrings.GetString(82344573) & dirIP, ResourceStrings.GetString(82339559))

            'Counters
            monoPages = QueryValueInt(dirIP, com, VSNMP, ResourceStrings.GetString(82338528))
            colorPages = QueryValueInt(dirIP, com, VSNMP, ResourceStrings.GetString(82338483))
            totalPages = colorPages + monoPages
            ' extraCounter is reported on its own and is not added into totalPages.
            Dim extraCounter As Integer = QueryValueInt(dirIP, com, VSNMP, ResourceStrings.GetString(82339739))
            ' Each of the four report lines starts with the same four fields, _deviceName,
            ' _deviceSerial, reportDate and serialNumber, joined by one separator string. A
            ' different resource string labels each counter before its value, in the order total,
            ' mono, colour and extra.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82436922) & totalPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443894) & monoPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443870) & colorPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437485) & extraCounter)

            ' Color Black
            Try
                ' Each supply block resets its six variables before any query. The info and note
                ' values stay empty in every block, so those two columns are always blank in the
                ' detail lines and in SaveSupplyLevel.
                blackTonerName = String.Empty
                blackTonerInfo = String.Empty
                blackTonerNote = String.Empty
                blackTonerType = String.Empty
                blackTonerPercent = 0
                blackTonerColor = String.Empty
                blackTonerType = _dh.Toner
                blackTonerName = QueryValueText(dirIP, com, VSNMP, ResourceStrings.GetString(82442369))
                ' The percentage is the current level divided by the maximum, times 100. VB's /
                ' does floating-point division, and CInt rounds half to even. For example, 37 of
                ' 80 gives 46.25, which becomes 46, and 1 of 8 gives 12.5, which becomes 12. A
                ' zero maximum makes the quotient infinite or NaN, so CInt throws, the Catch logs
                ' the error, and this supply gets no detail line or save.
                blackTonerPercent = CInt(QueryValueInt(dirIP, com, VSNMP, ResourceStrings.GetString(82442309)) / QueryValueInt(dirIP, com, VSNMP, ResourceStrings.GetString(82442339)) * 100)
                blackTonerColor = _dh.Color_Black
                blackTonerNote = String.Empty
                ' Detail lines use a single separator throughout. The field order is device name,
                ' device serial, reportDate, serialNumber, totalPages, supply name, info, note,
                ' type, percent and colour, and every supply block keeps this same order.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & blackTonerName & ResourceStrings.GetString(82438990) & blackTonerInfo & ResourceStrings.GetString(82438990) & blackTonerNote & ResourceStrings.GetString(82438990) & blackTonerType & ResourceStrings.GetString(82438990) & blackTonerPercent & ResourceStrings.GetString(82438990) & blackTonerColor)
                ' SaveSupplyLevel gets discoveryDate, while the detail line gets reportDate. The
                ' black toner passes totalPages as its page count, but the cyan, magenta and
                ' yellow blocks pass colorPages in the same position.
                SaveSupplyLevel(_deviceName, _deviceSerial, discoveryDate, deviceDescription, deviceType, serialNumber, blackTonerType, blackTonerColor, blackTonerName, totalPages, blackTonerInfo, blackTonerPercent)
            Catch ex As Exception
                ' Errors are logged with a block-specific message plus ex.Message, and execution
                ' continues with the next supply. One unreadable supply does not stop the others
                ' from being saved.
                _logger.TraceLog(ResourceStrings.GetString(82344573) & dirIP, ResourceStrings.GetString(82340654) & ex.Message)
            End Try

            ' Color Cyan
            Try
                cyanTonerName = String.Empty
                cyanTonerInfo = String.Empty
                cyanTonerNote = String.Empty
                cyanTonerType = String.Empty
                cyanTonerPercent = 0
                cyanTonerColor = String.Empty
                cyanTonerType = _dh.Toner
                cyanTonerName = QueryValueText(dirIP, com, VSNMP, ResourceStrings.GetString(82442279))
                cyanTonerPercent = CInt(QueryValueInt(dirIP, com, VSNMP, ResourceStrings.GetString(82442715)) / QueryValueInt(dirIP, com, VSNMP, ResourceStrings.GetString(82442745)) * 100)
                cyanTonerColor = _dh.Color_Cyan
                cyanTonerNote = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & cyanTonerName & ResourceStrings.GetString(82438990) & cyanTonerInfo & ResourceStrings.GetString(82438990) & cyanTonerNote & ResourceStrings.GetString(82438990) & cyanTonerType & ResourceStrings.GetString(82438990) & cyanTonerPercent & ResourceStrings.GetString(82438990) & cyanTonerColor)
                ' Colour supplies are saved with colorPages as their page count. Their detail
                ' lines above still carry totalPages.
                SaveSupplyLevel(_deviceName, _deviceSerial, discoveryDate, deviceDescription, deviceType, serialNumber, cyanTonerType, cyanTonerColor, cyanTonerName, colorPages, cyanTonerInfo, cyanTonerPercent)
            Catch ex As Exception
                ' This catch uses a different prefix resource string from the other blocks. Log
                ' entries grouped by the shared prefix will not include cyan toner errors.
                _logger.TraceLog(ResourceStrings.GetString(82344556) & dirIP, ResourceStrings.GetString(82339699) & ex.Message)
            End Try

            ' Color Magenta
            Try
                magentaTonerName = String.Empty
                magentaTonerInfo = String.Empty
                magentaTonerNote = String.Empty
                magentaTonerType = String.Empty
                magentaTonerPercent = 0
                magentaTonerColor = String.Empty
                magentaTonerType = _dh.Toner
                magentaTonerName = QueryValueText(dirIP, com, VSNMP, ResourceStrings.GetString(82437954))
                magentaTonerPercent = CInt(QueryValueInt(dirIP, com, VSNMP, ResourceStrings.GetString(82437894)) / QueryValueInt(dirIP, com, VSNMP, ResourceStrings.GetString(82437924)) * 100)
                magentaTonerColor = _dh.Color_Magenta
                magentaTonerNote = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & magentaTonerName & ResourceStrings.GetString(82438990) & magentaTonerInfo & ResourceStrings.GetString(82438990) & magentaTonerNote & ResourceStrings.GetString(82438990) & magentaTonerType & ResourceStrings.GetString(82438990) & magentaTonerPercent & ResourceStrings.GetString(82438990) & magentaTonerColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, discoveryDate, deviceDescription, deviceType, serialNumber, magentaTonerType, magentaTonerColor, magentaTonerName, colorPages, magentaTonerInfo, magentaTonerPercent)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82344573) & dirIP, ResourceStrings.GetString(82339667) & ex.Message)
            End Try

            ' Color Yellow
            Try
                yellowTonerName = String.Empty
                yellowTonerInfo = String.Empty
                yellowTonerNote = String.Empty
                yellowTonerType = String.Empty
                yellowTonerPercent = 0
                yellowTonerColor = String.Empty
                yellowTonerType = _dh.Toner
                yellowTonerName = QueryValueText(dirIP, com, VSNMP, ResourceStrings.GetString(82442932))
                yellowTonerPercent = CInt(QueryValueInt(dirIP, com, VSNMP, ResourceStrings.GetString(82442856)) / QueryValueInt(dirIP, com, VSNMP, ResourceStrings.GetString(82442902)) * 100)
                yellowTonerColor = _dh.Color_Yellow
                yellowTonerNote = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & yellowTonerName & ResourceStrings.GetString(82438990) & yellowTonerInfo & ResourceStrings.GetString(82438990) & yellowTonerNote & ResourceStrings.GetString(82438990) & yellowTonerType & ResourceStrings.GetString(82438990) & yellowTonerPercent & ResourceStrings.GetString(82438990) & yellowTonerColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, discoveryDate, deviceDescription, deviceType, serialNumber, yellowTonerType, yellowTonerColor, yellowTonerName, colorPages, yellowTonerInfo, yellowTonerPercent)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82344573) & dirIP, ResourceStrings.GetString(82339636) & ex.Message)
            End Try

            ' Black PhotoConductor
            Try
                blackDrumName = String.Empty
                blackDrumInfo = String.Empty
                blackDrumNote = String.Empty
                blackDrumType = String.Empty
                blackDrumPercent = 0
                blackDrumColor = String.Empty
                ' The drum blocks follow the toner pattern but are typed Drum_Photoconductor. The
                ' black drum is saved with totalPages, and the cyan, magenta and yellow drums with
                ' colorPages.
                blackDrumType = _dh.Drum_Photoconductor
                blackDrumName = QueryValueText(dirIP, com, VSNMP, ResourceStrings.GetString(82442826))
                blackDrumPercent = CInt(QueryValueInt(dirIP, com, VSNMP, ResourceStrings.GetString(82443236)) / QueryValueInt(dirIP, com, VSNMP, ResourceStrings.GetString(82442754)) * 100)
                blackDrumColor = _dh.Color_Black
                blackDrumNote = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & blackDrumName & ResourceStrings.GetString(82438990) & blackDrumInfo & ResourceStrings.GetString(82438990) & blackDrumNote & ResourceStrings.GetString(82438990) & blackDrumType & ResourceStrings.GetString(82438990) & blackDrumPercent & ResourceStrings.GetString(82438990) & blackDrumColor)
                ' As with the black toner, the black drum is saved with totalPages rather than
                ' colorPages.
                SaveSupplyLevel(_deviceName, _deviceSerial, discoveryDate, deviceDescription, deviceType, serialNumber, blackDrumType, blackDrumColor, blackDrumName, totalPages, blackDrumInfo, blackDrumPercent)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82344573) & dirIP, ResourceStrings.GetString(82339606) & ex.Message)
            End Try

            ' Color Cyan PhotoConductor
            Try
                cyanDrumName = String.Empty
                cyanDrumInfo = String.Empty
                cyanDrumNote = String.Empty
                cyanDrumType = String.Empty
                cyanDrumPercent = 0
                cyanDrumColor = String.Empty
                cyanDrumType = _dh.Drum_Photoconductor
                cyanDrumName = QueryValueText(dirIP, com, VSNMP, ResourceStrings.GetString(82443206))
                cyanDrumPercent = CInt(QueryValueInt(dirIP, com, VSNMP, ResourceStrings.GetString(82443088)) / QueryValueInt(dirIP, com, VSNMP, ResourceStrings.GetString(82443134)) * 100)
                cyanDrumColor = _dh.Color_Cyan
                cyanDrumNote = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & cyanDrumName & ResourceStrings.GetString(82438990) & cyanDrumInfo & ResourceStrings.GetString(82438990) & cyanDrumNote & ResourceStrings.GetString(82438990) & cyanDrumType & ResourceStrings.GetString(82438990) & cyanDrumPercent & ResourceStrings.GetString(82438990) & cyanDrumColor)
                ' Like the cyan toner, the cyan drum is saved with colorPages while its detail
                ' line carries totalPages.
                SaveSupplyLevel(_deviceName, _deviceSerial, discoveryDate, deviceDescription, deviceType, serialNumber, cyanDrumType, cyanDrumColor, cyanDrumName, colorPages, cyanDrumInfo, cyanDrumPercent)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82344573) & dirIP, ResourceStrings.GetString(82344182) & ex.Message)
            End Try

            ' Color Magenta PhotoConductor
            Try
                magentaDrumName = String.Empty
                magentaDrumInfo = String.Empty
                magentaDrumNote = String.Empty
                magentaDrumType = String.Empty
                magentaDrumPercent = 0
                magentaDrumColor = String.Empty
                magentaDrumType = _dh.Drum_Photoconductor
                magentaDrumName = QueryValueText(dirIP, com, VSNMP, ResourceStrings.GetString(82443058))
                magentaDrumPercent = CInt(QueryValueInt(dirIP, com, VSNMP, ResourceStrings.GetString(82443468)) / QueryValueInt(dirIP, com, VSNMP, ResourceStrings.GetString(82443498)) * 100)
                magentaDrumColor = _dh.Color_Magenta
                magentaDrumNote = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & magentaDrumName & ResourceStrings.GetString(82438990) & magentaDrumInfo & ResourceStrings.GetString(82438990) & magentaDrumNote & ResourceStrings.GetString(82438990) & magentaDrumType & ResourceStrings.GetString(82438990) & magentaDrumPercent & ResourceStrings.GetString(82438990) & magentaDrumColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, discoveryDate, deviceDescription, deviceType, serialNumber, magentaDrumType, magentaDrumColor, magentaDrumName, colorPages, magentaDrumInfo, magentaDrumPercent)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82344573) & dirIP, ResourceStrings.GetString(82344151) & ex.Message)
            End Try

            ' Color Yellow PhotoConductor
            Try
                yellowDrumName = String.Empty
                yellowDrumInfo = String.Empty
                yellowDrumNote = String.Empty
                yellowDrumType = String.Empty
                yellowDrumPercent = 0
                yellowDrumColor = String.Empty
                yellowDrumType = _dh.Drum_Photoconductor
                yellowDrumName = QueryValueText(dirIP, com, VSNMP, ResourceStrings.GetString(82443438))
                yellowDrumPercent = CInt(QueryValueInt(dirIP, com, VSNMP, ResourceStrings.GetString(82443320)) / QueryValueInt(dirIP, com, VSNMP, ResourceStrings.GetString(82443366)) * 100)
                yellowDrumColor = _dh.Color_Yellow
                yellowDrumNote = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & yellowDrumName & ResourceStrings.GetString(82438990) & yellowDrumInfo & ResourceStrings.GetString(82438990) & yellowDrumNote & ResourceStrings.GetString(82438990) & yellowDrumType & ResourceStrings.GetString(82438990) & yellowDrumPercent & ResourceStrings.GetString(82438990) & yellowDrumColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, discoveryDate, deviceDescription, deviceType, serialNumber, yellowDrumType, yellowDrumColor, yellowDrumName, colorPages, yellowDrumInfo, yellowDrumPercent)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82344573) & dirIP, ResourceStrings.GetString(82344105) & ex.Message)
            End Try

            ' Belt
            Try
                beltName = String.Empty
                beltInfo = String.Empty
                beltNote = String.Empty
                beltType = String.Empty
                beltPercent = 0
                beltColor = String.Empty
                ' The belt and fuser have no colour, so they take Color_Na. Both are saved with
                ' totalPages.
                beltType = _dh.Belt
                beltName = QueryValueText(dirIP, com, VSNMP, ResourceStrings.GetString(82443290))
                ' The belt percentage uses the same level-over-maximum formula as the other
                ' supplies. A zero maximum leads to the same throw, log and skip.
                beltPercent = CInt(QueryValueInt(dirIP, com, VSNMP, ResourceStrings.GetString(82443700)) / QueryValueInt(dirIP, com, VSNMP, ResourceStrings.GetString(82443730)) * 100)
                beltColor = _dh.Color_Na
                beltNote = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & beltName & ResourceStrings.GetString(82438990) & beltInfo & ResourceStrings.GetString(82438990) & beltNote & ResourceStrings.GetString(82438990) & beltType & ResourceStrings.GetString(82438990) & beltPercent & ResourceStrings.GetString(82438990) & beltColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, discoveryDate, deviceDescription, deviceType, serialNumber, beltType, beltColor, beltName, totalPages, beltInfo, beltPercent)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82344573) & dirIP, ResourceStrings.GetString(82344072) & ex.Message)
            End Try

            ' Fuser
            Try
                fuserName = String.Empty
                fuserInfo = String.Empty
                fuserNote = String.Empty
                fuserType = String.Empty
                fuserPercent = 0
                fuserColor = String.Empty
                fuserType = _dh.Fuser
                fuserName = QueryValueText(dirIP, com, VSNMP, ResourceStrings.GetString(82443670))
                ' The fuser percentage is computed the same way. For example, a level of 150
                ' against a maximum of 200 gives 75.
                fuserPercent = CInt(QueryValueInt(dirIP, com, VSNMP, ResourceStrings.GetString(82443557)) / QueryValueInt(dirIP, com, VSNMP, ResourceStrings.GetString(82443584)) * 100)
                fuserColor = _dh.Color_Na
                fuserNote = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & fuserName & ResourceStrings.GetString(82438990) & fuserInfo & ResourceStrings.GetString(82438990) & fuserNote & ResourceStrings.GetString(82438990) & fuserType & ResourceStrings.GetString(82438990) & fuserPercent & ResourceStrings.GetString(82438990) & fuserColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, discoveryDate, deviceDescription, deviceType, serialNumber, fuserType, fuserColor, fuserName, totalPages, fuserInfo, fuserPercent)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82344573) & dirIP, ResourceStrings.GetString(82341093) & ex.Message)
            End Try

            ' Alertas and Eventos are assigned here rather than declared as locals. The first
            ' comes from this class's GetDeviceAlerts, and the second from _deviceEvents, which
            ' also receives the serial, device identity and totalPages. These calls have no inner
            ' Try, so only an SnmpException from them is caught, by the outer handler.
            Alertas = GetDeviceAlerts(dirIP, com, VSNMP)
            Eventos = _deviceEvents.GetDeviceAlerts(dirIP, com, VSNMP, serialNumber, _deviceName, _deviceSerial, totalPages)
            ' WriteXMLData and SaveInventoryReport share one Try, so an exception from WriteXMLData
            ' also skips SaveInventoryReport. Both are logged under the same message.
            Try
                ' WriteXMLData receives reportDate, not discoveryDate, along with the type,
                ' description and serial read earlier.
                WriteXMLData(dirIP, com, VSNMP, deviceType, deviceDescription, serialNumber, reportDate)
                ' SaveInventoryReport gathers the identity values. deviceName is the name read
                ' from binding 1, which is separate from the _deviceName field that prefixes every
                ' line.
                SaveInventoryReport(_deviceName, _deviceSerial, reportDate, deviceType, deviceDescription, serialNumber, deviceLocation, deviceModel, statusText, decodedInfo1, decodedInfo2, dirIP, deviceName, extraText1, extraText2)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82344573) & dirIP, ResourceStrings.GetString(82344531) & ex.Message)
            End Try
        Catch ex As SnmpException
            ' Only SnmpException is caught here. Any other exception raised outside the per-supply
            ' and final Try blocks leaves the method to its caller, and the two lists keep
            ' whatever lines were added before the failure.
            _logger.TraceLog(ResourceStrings.GetString(82344573) & dirIP, ResourceStrings.GetString(82344495) & ex.Message)
        End Try
    End Sub
End Class
