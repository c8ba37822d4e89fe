' Polls a networked device over SNMP and records what it reports, with one routine for each kind
' of device. Every routine follows the same sequence. It reads identity text (model, description,
' location, serial, status code) and maps the status code to a status text. It reads page counters
' and fills the shared _reportLines list with one formatted line per counter. It then takes one
' supply reading per consumable through ReadSnmpSample or ReadSnmpSampleDirect, persists the
' result with WriteXMLData and SaveInventoryReport, and finally refreshes Alertas and Eventos.
' Every routine clears _reportLines when it starts, so the list holds only the lines of the latest
' call. An SnmpException anywhere in a routine ends it and is written to _errorLog through
' GravaLogError.
Imports SnmpSharpNet


Partial Public Class GetData

#Region "Impressora"

    ''' <summary>
    ''' Polls a device that has four toner colours, four drums and a waste toner container. Toner
    ''' levels go through ReadSnmpSample, while the drums and waste toner go through
    ''' ReadSnmpSampleDirect. All network reads happen one after another in the order written, so a
    ''' slow or silent host delays every later step.
    ''' </summary>
    Private Sub QueryAllSupplies(ByVal host As String, ByVal community As String, ByVal version As String)
        Try
            Dim communityText As New OctetString(community)
            Dim agentParams As New AgentParameters(communityText)

            ' The group and category names are only used at the very end, where they are passed to
            ' SaveInventoryReport to classify this inventory record.
            Dim groupName As String = ResourceStrings.GetString(82443000)
            Dim categoryName As String = ResourceStrings.GetString(82437233)

            ' DateTime.Now is read twice, once for each format. readDate has minute resolution
            ' with separators and goes into the report lines and the persistence calls. readStamp
            ' is a compact 14-digit value down to the second and is handed to each supply sample.
            ' If a minute boundary falls between the two reads, they can name different minutes.
            Dim readDate As String = Format(DateTime.Now, "yyyy-MM-dd HH:mm")
            Dim readStamp As String = Format(DateTime.Now, "yyyyMMddHHmmss")
            ' Clears the lines left by the previous poll so that this device's counters are not
            ' appended to another device's output.
            _reportLines.Clear()

            ' The device type comes from a resource id that differs in each routine. This is what
            ' tells the three routines' records apart in the sample and persistence calls.
            Dim deviceType As String = ResourceStrings.GetString(82384088)

            ' Each identity value is a separate SNMP text read. The results are kept as returned
            ' and are used later in the report lines, the persistence call and the event query.
            Dim model As String = QueryValueText(host, community, version, ResourceStrings.GetString(82387172))
            Dim description As String = QueryValueText(host, community, version, ResourceStrings.GetString(82390491))
            Dim location As String = QueryValueText(host, community, version, ResourceStrings.GetString(82393683))
            Dim serial As String = QueryValueText(host, community, version, ResourceStrings.GetString(82442456))
            Dim statusCode As String = QueryValueText(host, community, version, ResourceStrings.GetString(82442432))
            QueryValueText(host, community, version, ResourceStrings.GetString(82436187))
            QueryValueText(host, community, version, ResourceStrings.GetString(82436163))

            ' statusText stays empty when statusCode matches none of the five cases, for example
            ' when the device returns an unexpected code or nothing at all. In that case an empty
            ' status is what reaches SaveInventoryReport.
            Dim statusText As String = String.Empty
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

            ' All counters are Integer values read one query at a time. Any counter the device
            ' does not answer for takes whatever QueryValueInt returns in that case.
            Dim totalPages As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82387072))
            Dim colorPages As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82386978))
            Dim monoPages As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82387410))
            Dim scanPages As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82387216))
            Dim recordKind As String = ResourceStrings.GetString(82390056)
            Dim printedPages As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82387072))
            Dim copiedPages As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82390956))
            Dim largeMonoPages As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82390876))
            Dim smallMonoPages As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82386978))
            Dim largeColorPages As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82393351))
            Dim smallColorPages As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82393823))
            ' Converts the large and small format counts into one figure where a large page counts
            ' as two. For example, 100 large and 30 small colour pages give 100 * 2 + 30 = 230.
            ' With default Integer overflow checking, a very large count raises an
            ' OverflowException here, and the SnmpException handler below does not catch it.
            Dim colorEquivalent As Integer = largeColorPages * 2 + smallColorPages
            Dim monoEquivalent As Integer = largeMonoPages * 2 + smallMonoPages

            ' Each line joins device name, device serial, readDate and model with the same
            ' separator resource, then appends a per-counter label resource and the value. The
            ' order of these twelve Add calls fixes the order of lines in _reportLines.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & CStr(totalPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443894) & CStr(colorPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443870) & CStr(monoPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388777) & CStr(printedPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388490) & CStr(copiedPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388976) & CStr(largeMonoPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388944) & CStr(smallMonoPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388912) & CStr(largeColorPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388887) & CStr(smallColorPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388822) & CStr(colorEquivalent))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388842) & CStr(monoEquivalent))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437485) & CStr(scanPages))

            ' The four toner samples run in black, cyan, magenta, yellow order. Each gets its own
            ' triple of resource strings plus the _dh supply kind and colour. totalPages fills
            ' both counter arguments, and each call shares readStamp, deviceType, the record kind,
            ' the device serial and the model.
            ReadSnmpSample(host, community, version, readStamp, totalPages, totalPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ReadSnmpSample(host, community, version, readStamp, totalPages, totalPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ReadSnmpSample(host, community, version, readStamp, totalPages, totalPages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ReadSnmpSample(host, community, version, readStamp, totalPages, totalPages, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ' The drums and the waste toner container use ReadSnmpSampleDirect instead of
            ' ReadSnmpSample, with the same argument layout. Waste toner is tagged _dh.Color_Na
            ' because it has no colour.
            ReadSnmpSampleDirect(host, community, version, readStamp, totalPages, totalPages, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ReadSnmpSampleDirect(host, community, version, readStamp, totalPages, totalPages, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Cyan, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ReadSnmpSampleDirect(host, community, version, readStamp, totalPages, totalPages, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ReadSnmpSampleDirect(host, community, version, readStamp, totalPages, totalPages, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ReadSnmpSampleDirect(host, community, version, readStamp, totalPages, totalPages, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, model)

            ' Persistence has its own handler so that a failure here is logged and polling still
            ' goes on to the alert and event queries. If WriteXMLData throws, SaveInventoryReport
            ' is skipped for this poll.
            Try
                WriteXMLData(host, community, version, recordKind, deviceType, model, readDate)
                ' The arguments include the identity values read above, the mapped statusText, two
                ' empty strings, the host, the location, and the group and category names.
                SaveInventoryReport(_deviceName, _deviceSerial, readDate, recordKind, deviceType, model, description, serial, statusText, String.Empty, String.Empty, host, location, groupName, categoryName)
            Catch ex As Exception
                ' The log entry is framed by blank lines and always carries the same fixed
                ' message, whatever exception type occurred, followed by its Message.
                ' GravaLogError is then called to write it out.
                _errorLog.Add("")
                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm") & "  It is not possible to connect to MySQL")
                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm") & " - " & ex.Message)
                _errorLog.Add("")
                GravaLogError()
            End Try
            ' Runs whether or not persistence succeeded, but not after an SnmpException. Alertas
            ' comes from this class's own GetDeviceAlerts. Eventos comes from _deviceEvents, which
            ' also receives the model, name, serial and totalPages read in this call.
            Alertas = GetDeviceAlerts(host, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, version, model, _deviceName, _deviceSerial, totalPages)

        Catch ex As SnmpSharpNet.SnmpException
            ' Only SnmpException is handled here, and it is logged as the device being offline,
            ' with the host and message on separate timestamped lines. Any other exception type
            ' leaves this method and reaches the caller. Partial work such as report lines already
            ' added is not rolled back.
            _errorLog.Add("")
            _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm") & "  Device is Offline")
            _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm") & " - " & host)
            _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm") & " - " & ex.Message)
            _errorLog.Add("")
            GravaLogError()
        End Try
    End Sub
#End Region

#Region "Printer_TS5000"

    ''' <summary>
    ''' Polls a device with the same identity, status and report-line steps as QueryAllSupplies. The
    ''' differences are that it derives the monochrome count, sends every supply through
    ''' ReadSnmpSample, and adds a fuser reading, for ten supply samples in total.
    ''' </summary>
    Private Sub QueryFuserSupplies(ByVal host As String, ByVal community As String, ByVal version As String)
        Try
            Dim communityText As New OctetString(community)
            Dim agentParams As New AgentParameters(communityText)

            Dim groupName As String = ResourceStrings.GetString(82443000)
            Dim categoryName As String = ResourceStrings.GetString(82437233)

            Dim readDate As String = Format(DateTime.Now, "yyyy-MM-dd HH:mm")
            Dim readStamp As String = Format(DateTime.Now, "yyyyMMddHHmmss")
            _reportLines.Clear()

            ' Uses a device type resource of its own, so records from this routine are tagged
            ' differently from the other two.
            Dim deviceType As String = ResourceStrings.GetString(82384067)

            Dim model As String = QueryValueText(host, community, version, ResourceStrings.GetString(82387172))
            Dim description As String = QueryValueText(host, community, version, ResourceStrings.GetString(82390491))
            Dim location As String = QueryValueText(host, community, version, ResourceStrings.GetString(82393683))
            Dim serial As String = QueryValueText(host, community, version, ResourceStrings.GetString(82442456))
            Dim statusCode As String = QueryValueText(host, community, version, ResourceStrings.GetString(82442432))
            QueryValueText(host, community, version, ResourceStrings.GetString(82436187))
            QueryValueText(host, community, version, ResourceStrings.GetString(82436163))

            Dim statusText As String = String.Empty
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

            Dim totalPages As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82387072))
            ' The colour count here uses a different resource id from the one QueryAllSupplies
            ' uses for its colour counter.
            Dim colorPages As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82390916))
            ' Monochrome pages are computed, not read: total minus colour. For example, 5000 total
            ' and 1200 colour give 3800. If the device reports more colour pages than total pages,
            ' the result is negative and is written to the report as it is.
            Dim monoPages As Integer = totalPages - colorPages
            Dim scanPages As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82387216))
            Dim recordKind As String = ResourceStrings.GetString(82390056)
            Dim printedPages As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82387072))
            Dim copiedPages As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82390956))
            Dim largeMonoPages As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82390876))
            Dim smallMonoPages As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82386978))
            Dim largeColorPages As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82393351))
            Dim smallColorPages As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82393823))
            ' Large pages count double, as in QueryAllSupplies. For example, 40 large and 10 small
            ' monochrome pages give a monoEquivalent of 90.
            Dim colorEquivalent As Integer = largeColorPages * 2 + smallColorPages
            Dim monoEquivalent As Integer = largeMonoPages * 2 + smallMonoPages

            ' Builds the same twelve report lines, in the same order and with the same labels, as
            ' QueryAllSupplies, so downstream consumers see one layout from both routines.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & CStr(totalPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443894) & CStr(colorPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443870) & CStr(monoPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388777) & CStr(printedPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388490) & CStr(copiedPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388976) & CStr(largeMonoPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388944) & CStr(smallMonoPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388912) & CStr(largeColorPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388887) & CStr(smallColorPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388822) & CStr(colorEquivalent))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388842) & CStr(monoEquivalent))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437485) & CStr(scanPages))

            ' The toner samples match QueryAllSupplies exactly, from resource triples to colour
            ' order.
            ReadSnmpSample(host, community, version, readStamp, totalPages, totalPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ReadSnmpSample(host, community, version, readStamp, totalPages, totalPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ReadSnmpSample(host, community, version, readStamp, totalPages, totalPages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ReadSnmpSample(host, community, version, readStamp, totalPages, totalPages, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ' The drum samples reuse the same resource triples as QueryAllSupplies but are taken
            ' through ReadSnmpSample rather than ReadSnmpSampleDirect.
            ReadSnmpSample(host, community, version, readStamp, totalPages, totalPages, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ReadSnmpSample(host, community, version, readStamp, totalPages, totalPages, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Cyan, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ReadSnmpSample(host, community, version, readStamp, totalPages, totalPages, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ReadSnmpSample(host, community, version, readStamp, totalPages, totalPages, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ReadSnmpSample(host, community, version, readStamp, totalPages, totalPages, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ' The fuser reading is what sets this routine apart. It has no colour and so is tagged
            ' _dh.Color_Na.
            ReadSnmpSample(host, community, version, readStamp, totalPages, totalPages, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Fuser, _dh.Color_Na, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, model)

            ' Handled as in QueryAllSupplies: a persistence failure is logged and execution
            ' continues to the alert and event queries.
            Try
                WriteXMLData(host, community, version, recordKind, deviceType, model, readDate)
                SaveInventoryReport(_deviceName, _deviceSerial, readDate, recordKind, deviceType, model, description, serial, statusText, String.Empty, String.Empty, host, location, groupName, categoryName)
            Catch ex As Exception
                _errorLog.Add("")
                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm") & "  It is not possible to connect to MySQL")
                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm") & " - " & ex.Message)
                _errorLog.Add("")
                GravaLogError()
            End Try

            ' Alert and event refresh uses the model and totalPages gathered in this call.
            Alertas = GetDeviceAlerts(host, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, version, model, _deviceName, _deviceSerial, totalPages)

        Catch ex As SnmpSharpNet.SnmpException
            ' An SnmpException from any earlier step lands here and skips everything after it,
            ' including persistence and alerts.
            _errorLog.Add("")
            _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm") & "  Device is Offline")
            _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm") & " - " & host)
            _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm") & " - " & ex.Message)
            _errorLog.Add("")
            GravaLogError()
        End Try
    End Sub
#End Region

#Region "Scanner"

    ''' <summary>
    ''' Polls a device that reports feeder and duplex counters instead of large and small format
    ''' counters. It writes six report lines and takes seven supply samples: four toners, waste
    ''' toner, fuser and an ADF maintenance kit.
    ''' </summary>
    Private Sub QueryAdfMaintenance(ByVal host As String, ByVal community As String, ByVal version As String)
        Try
            Dim communityText As New OctetString(community)
            Dim agentParams As New AgentParameters(communityText)

            Dim groupName As String = ResourceStrings.GetString(82443000)
            Dim categoryName As String = ResourceStrings.GetString(82437233)

            Dim readDate As String = Format(DateTime.Now, "yyyy-MM-dd HH:mm")
            Dim readStamp As String = Format(DateTime.Now, "yyyyMMddHHmmss")
            _reportLines.Clear()

            ' The third device type resource, which keeps these records apart from those of the
            ' other two routines.
            Dim deviceType As String = ResourceStrings.GetString(82384042)

            Dim model As String = QueryValueText(host, community, version, ResourceStrings.GetString(82387172))
            Dim description As String = QueryValueText(host, community, version, ResourceStrings.GetString(82390491))
            ' Location is read from a different resource id than in the other two routines.
            Dim location As String = QueryValueText(host, community, version, ResourceStrings.GetString(82439233))
            Dim serial As String = QueryValueText(host, community, version, ResourceStrings.GetString(82442456))
            ' This routine makes no further text reads after the status code, so the status
            ' mapping follows the serial and status reads directly.
            Dim statusCode As String = QueryValueText(host, community, version, ResourceStrings.GetString(82442432))

            Dim statusText As String = String.Empty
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

            Dim totalPages As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82387072))
            Dim colorPages As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82386978))
            Dim monoPages As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82387410))
            ' The feeder, scan and duplex counters are read in that order. Because each read is a
            ' separate query, a failure on one stops the reads that follow it.
            Dim feederPages As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82393637))
            Dim scanPages As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82387216))
            Dim duplexPages As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82394107))
            Dim recordKind As String = ResourceStrings.GetString(82390056)

            ' Six lines with the same prefix and separator as the other routines. Duplex and
            ' feeder lines sit between the monochrome and scan lines, and the large and small
            ' format lines do not appear.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & CStr(totalPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443894) & CStr(colorPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443870) & CStr(monoPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437538) & CStr(duplexPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437526) & CStr(feederPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437485) & CStr(scanPages))

            ' The four toner samples use the same resource triples and colour order as the other
            ' routines.
            ReadSnmpSample(host, community, version, readStamp, totalPages, totalPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ReadSnmpSample(host, community, version, readStamp, totalPages, totalPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ReadSnmpSample(host, community, version, readStamp, totalPages, totalPages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ReadSnmpSample(host, community, version, readStamp, totalPages, totalPages, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ' The waste toner, fuser and ADF maintenance kit samples carry no colour, so each is
            ' passed _dh.Color_Na.
            ReadSnmpSample(host, community, version, readStamp, totalPages, totalPages, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ReadSnmpSample(host, community, version, readStamp, totalPages, totalPages, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Fuser, _dh.Color_Na, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ReadSnmpSample(host, community, version, readStamp, totalPages, totalPages, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.ADF_Maintenance_Kit, _dh.Color_Na, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, model)

            ' As in the other routines, a failure in WriteXMLData skips SaveInventoryReport. The
            ' failure is logged, and the alerts are still fetched.
            Try
                WriteXMLData(host, community, version, recordKind, deviceType, model, readDate)
                SaveInventoryReport(_deviceName, _deviceSerial, readDate, recordKind, deviceType, model, description, serial, statusText, String.Empty, String.Empty, host, location, groupName, categoryName)
            Catch ex As Exception
                _errorLog.Add("")
                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm") & "  It is not possible to connect to MySQL")
                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm") & " - " & ex.Message)
                _errorLog.Add("")
                GravaLogError()
            End Try

            ' Eventos is given totalPages, the page count read at the start of this poll.
            Alertas = GetDeviceAlerts(host, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, version, model, _deviceName, _deviceSerial, totalPages)

        Catch ex As SnmpSharpNet.SnmpException
            ' The offline entry records the host, so the log shows which device failed to respond.
            _errorLog.Add("")
            _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm") & "  Device is Offline")
            _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm") & " - " & host)
            _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm") & " - " & ex.Message)
            _errorLog.Add("")
            GravaLogError()
        End Try
    End Sub
#End Region

End Class
