' Polls one networked printer over SNMP and through its web page, then records counters, supply
' levels and inventory data. A single probe value is read first, and depending on its text the
' device is passed to PollWebStatus instead. Otherwise one SNMP Get carries twenty OIDs, and the
' reply is read by position into identity, status, page count and four supply entries. Counters
' taken from fixed positions in the device's web page override or add to the SNMP data. Results go
' to the class-level _reportLines and _detailLines lists and to SaveSupplyLevel, WriteXMLData,
' SaveInventoryReport and the two alert readers, while only SNMP exceptions are caught at the
' outer level and written to _errorLog.
Option Strict Off
Option Explicit On
Imports SnmpSharpNet
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Imports System.Management
Imports Microsoft.Win32

Imports System.Data.SqlClient

Imports System.ServiceProcess

Partial Public Class GetData

    ''' <summary>
    ''' The version text is trimmed and upper-cased before it is matched. Any exception other than
    ''' an SnmpException that is raised outside the inner Try blocks leaves this method and reaches
    ''' the caller. Examples are a non-numeric page count, or an identity value with no semicolon.
    ''' </summary>
    Private Sub PollDevice63(hostAddress As String, community As String, version As String, flag As Boolean)
        Dim deviceInfo As String
        Dim response As Object
        Dim request As Pdu
        Dim pageCounter As Integer
        Dim supplyCode As String
        Dim supplyDescription As String
        Dim serialNumber As String
        Dim supplyPercent As Integer
        Dim supplyName As String
        Dim supplyColor As String
        Dim timeStamp As String
        Dim dateStamp As String
        Dim supplyUnit As String
        Dim supplyCounter As Integer
        Dim vendorName As String
        Dim statusText As String
        Dim colorCounter As Integer
        Dim webFields() As String
        Dim statusCode As String
        Dim agentParams As AgentParameters
        Dim versionText As String
        Dim idParts() As String
        Dim extraCounter As Integer
        Dim combinedCounter As Integer
        Dim monoCounter As Integer
        Dim snmpError As SnmpSharpNet.SnmpException
        ' The probe runs before the outer Try, so a failure here also reaches the caller. When its
        ' text contains the marker resource string, PollWebStatus handles the device and nothing
        ' below runs.
        Dim responseText As String = QueryValueText(hostAddress, community, version, ResourceStrings.GetString(82412659))

        If responseText.Contains(ResourceStrings.GetString(82407655)) Then
            PollWebStatus(hostAddress, community, version, False)
            Exit Sub
        End If

        Try
            ' The community text is wrapped in an OctetString because AgentParameters is built
            ' from one.
            Dim communityString As OctetString = New OctetString(community)

            agentParams = New AgentParameters(communityString)
            ' These two values are not read again until they are passed unchanged to
            ' SaveInventoryReport at the end.
            Dim extraField1 As String = ResourceStrings.GetString(82443000)
            Dim extraField2 As String = ResourceStrings.GetString(82439333)

            ' dateStamp goes to the report lines, WriteXMLData and SaveInventoryReport, and
            ' timeStamp goes to the detail lines and SaveSupplyLevel. They come from two separate
            ' Date.Now reads.
            dateStamp = Format(Date.Now, ResourceStrings.GetString(82439080))
            timeStamp = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Both lists are class-level state and are cleared on every poll, so they hold only
            ' this device's lines. An SNMP timeout later in the method leaves them empty.
            _reportLines.Clear()
            _detailLines.Clear()

            versionText = version.ToUpper().Trim()
            ' The packet object chosen here is replaced by the return value of target.Request
            ' below, so the version choice takes effect through agentParams.Version. Text that
            ' matches no case leaves the parameters at their default version.
            Select Case versionText
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet
            End Select

            Dim agentAddress As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(hostAddress)
            ' The target uses UDP port 161, a 2000 ms timeout and one retry.
            Dim target As UdpTarget = New UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)

            ' The reply is read by position, so adding, removing or reordering an entry here
            ' shifts every reader below. Position 0 is identity, 1 device info, 2 model, 3 type, 4
            ' status code, 5 page count, and 6 and 7 are hex text. Positions 8 to 19 hold four
            ' supplies in groups of three: description, maximum, level.
            request = New Pdu(PduType.Get)
            request.VbList.Add(ResourceStrings.GetString(82401073))
            request.VbList.Add(ResourceStrings.GetString(82392063))
            request.VbList.Add(ResourceStrings.GetString(82391976))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82439184))
            request.VbList.Add(ResourceStrings.GetString(82436187))
            request.VbList.Add(ResourceStrings.GetString(82436163))
            request.VbList.Add(ResourceStrings.GetString(82410475))
            request.VbList.Add(ResourceStrings.GetString(82410444))
            request.VbList.Add(ResourceStrings.GetString(82410401))
            request.VbList.Add(ResourceStrings.GetString(82410169))
            request.VbList.Add(ResourceStrings.GetString(82410138))
            request.VbList.Add(ResourceStrings.GetString(82410111))
            request.VbList.Add(ResourceStrings.GetString(82410064))
            request.VbList.Add(ResourceStrings.GetString(82410037))
            request.VbList.Add(ResourceStrings.GetString(82410006))
            request.VbList.Add(ResourceStrings.GetString(82410269))
            request.VbList.Add(ResourceStrings.GetString(82410750))
            request.VbList.Add(ResourceStrings.GetString(82410707))

            Try
                ' The Finally closes the target even when Request throws. A timeout surfaces as
                ' the SnmpException handled at the bottom of the method.
                response = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try

            vendorName = ResourceStrings.GetString(82402837)
            ' Each value is read through three chained late-bound property lookups, and the middle
            ' lookup takes the position. Position 0 is split on semicolons into serialNumber and
            ' idSuffix. A value without a semicolon makes idParts(1) throw
            ' IndexOutOfRangeException, which nothing in this method catches.
            idParts = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString().Split(";"c)
            serialNumber = idParts(0)
            Dim idSuffix As String = idParts(1)
            Dim typeText As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim modelText As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            deviceInfo = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' CInt throws InvalidCastException on empty or non-numeric text, and that exception
            ' escapes. This SNMP page count survives only if the web read below fails before it
            ' reaches position 30.
            pageCounter = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            ' Three resource-string substrings are removed before HexToString converts the rest.
            ' Position 7 gets the same cleanup.
            Dim capacityText As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim descriptionText As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            statusText = String.Empty
            statusCode = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' A status code matching none of the five cases leaves statusText empty, and the empty
            ' text is still passed to SaveInventoryReport.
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

            ' The web counters start at zero and the SNMP page count read above is kept unless the
            ' web page supplies its own. Fields are read in order, so a failure partway keeps the
            ' ones already set, and the report lines are only written when every field was read.
            colorCounter = 0
            ' This flag is set only after the last web field is read, and it alone decides whether
            ' the five report lines are written.
            Dim webFieldsRead As Boolean = False
            extraCounter = 0
            combinedCounter = 0
            monoCounter = 0
            Try
                ' The web page is split on carriage returns and read by fixed field position. Any
                ' error here is logged.
                webFields = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & hostAddress & ResourceStrings.GetString(82409849), ResourceStrings.GetString(82407357)), ResourceStrings.GetString(82381822), CallType.Get, ControlChars.Cr), String())
                ' The page count is read first. If the page has fewer than 31 fields, the
                ' exception occurs here and colorCounter stays 0, so the trace branch below runs.
                pageCounter = CInt(webFields(30))
                colorCounter = CInt(webFields(20))
                monoCounter = CInt(webFields(10))
                ' The combined counter is the sum of two fields, for example "120" and "30" give
                ' 150. A page with 65 to 68 fields fails here after page, color and mono are set,
                ' and extra stays 0.
                combinedCounter = CInt(webFields(64)) + CInt(webFields(68))
                extraCounter = CInt(webFields(25))
                webFieldsRead = True
            Catch ex As Exception
                ' The error is logged under deviceInfo, and the method goes on with whatever
                ' counters were set.
                _logger.SPL_Error(deviceInfo, ex.Message)
            End Try

            If webFieldsRead Then
            ' Each line holds device name, serial, date and device info, then a label resource
            ' string and one counter. The five lines come in the order page, mono, color, extra,
            ' combined, joined by the same separator resource string.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateStamp & ResourceStrings.GetString(82438990) & deviceInfo & ResourceStrings.GetString(82436922) & pageCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateStamp & ResourceStrings.GetString(82438990) & deviceInfo & ResourceStrings.GetString(82443894) & monoCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateStamp & ResourceStrings.GetString(82438990) & deviceInfo & ResourceStrings.GetString(82443870) & colorCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateStamp & ResourceStrings.GetString(82438990) & deviceInfo & ResourceStrings.GetString(82390642) & extraCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateStamp & ResourceStrings.GetString(82438990) & deviceInfo & ResourceStrings.GetString(82437485) & combinedCounter)
            End If

            ' This test depends only on colorCounter, not on webFieldsRead. If the page yields
            ' color 500 but then fails at position 10, the XML is written although no report lines
            ' were.
            If colorCounter > 0 Then
                WriteXMLData(hostAddress, community, version, colorCounter, pageCounter, serialNumber, deviceInfo)
                WriteXMLData(hostAddress, community, version, colorCounter, pageCounter, serialNumber, deviceInfo)
                WriteXMLData(hostAddress, community, version, colorCounter, pageCounter, serialNumber, deviceInfo)
            Else
                ' This trace block records serial, host and device info when no color count was
                ' found.
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82409640) & serialNumber)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82409572))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & hostAddress)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & deviceInfo)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            End If

            Try
                Try
                    ' Supply one comes from positions 8 to 10. Each of the four supply blocks has
                    ' its own Try, so one bad supply is logged and the others are still recorded.
                    supplyDescription = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                    ' supplyCode is the text between the first and second colon. "Fuser:ABC:1"
                    ' gives "ABC", and a description with no colon gives one part, so parts(1)
                    ' throws and the code falls back to empty.
                    Dim parts As String() = supplyDescription.Split(":"c)
                    Try
                        supplyCode = parts(1)
                    Catch
                        supplyCode = String.Empty
                    End Try

                    ' The percentage is level / maximum * 100 with floating division, and CInt
                    ' rounds to nearest with ties to even: 45 of 60 gives 75, 1 of 3 gives 33, and
                    ' -3 of 100 gives -3. A maximum of 0 yields infinity or NaN, CInt throws
                    ' OverflowException, and the supply is logged and skipped.
                    supplyPercent = CInt(CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                    supplyUnit = ResourceStrings.GetString(82392178)
                    ' The supply counter is the page counter, from the web page or else the SNMP value at index 5.
                    supplyCounter = pageCounter
                    ' Color and name come from _dh members, and only the name differs between the
                    ' four blocks.
                    supplyColor = _dh.Color_Na
                    supplyName = _dh.Fuser

                    ' The detail line is added before SaveSupplyLevel runs, so a failure inside
                    ' SaveSupplyLevel still leaves the line in _detailLines.
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceInfo & ResourceStrings.GetString(82438990) & pageCounter & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & supplyUnit & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyPercent & ResourceStrings.GetString(82438990) & supplyColor)
                    ' supplyCounter equals pageCounter, so both counter arguments carry the same
                    ' number.
                    SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, serialNumber, vendorName, deviceInfo, supplyName, supplyColor, supplyDescription, pageCounter, supplyCounter, supplyCode, supplyPercent)
                Catch ex As Exception
                    _logger.SPL_Error(deviceInfo, ResourceStrings.GetString(82411351) & ex.Message)
                End Try

                Try
                    ' Supply two follows the same layout: description at 11, maximum at 12, level
                    ' at 13.
                    supplyDescription = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                    Dim parts As String() = supplyDescription.Split(":"c)
                    Try
                        supplyCode = parts(1)
                    Catch
                        supplyCode = String.Empty
                    End Try

                    supplyPercent = CInt(CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                    supplyUnit = ResourceStrings.GetString(82392178)
                    supplyCounter = pageCounter
                    supplyColor = _dh.Color_Na
                    supplyName = _dh.Belt

                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceInfo & ResourceStrings.GetString(82438990) & pageCounter & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & supplyUnit & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyPercent & ResourceStrings.GetString(82438990) & supplyColor)
                    SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, serialNumber, vendorName, deviceInfo, supplyName, supplyColor, supplyDescription, pageCounter, supplyCounter, supplyCode, supplyPercent)
                Catch ex As Exception
                    _logger.SPL_Error(deviceInfo, ResourceStrings.GetString(82411351) & ex.Message)
                End Try

                Try
                    ' Supply three follows the same layout: description at 14, maximum at 15,
                    ' level at 16.
                    supplyDescription = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                    Dim parts As String() = supplyDescription.Split(":"c)
                    Try
                        supplyCode = parts(1)
                    Catch
                        supplyCode = String.Empty
                    End Try

                    supplyPercent = CInt(CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                    supplyUnit = ResourceStrings.GetString(82392178)
                    supplyCounter = pageCounter
                    supplyColor = _dh.Color_Na
                    supplyName = _dh.Belt_Cleaner

                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceInfo & ResourceStrings.GetString(82438990) & pageCounter & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & supplyUnit & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyPercent & ResourceStrings.GetString(82438990) & supplyColor)
                    SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, serialNumber, vendorName, deviceInfo, supplyName, supplyColor, supplyDescription, pageCounter, supplyCounter, supplyCode, supplyPercent)
                Catch ex As Exception
                    _logger.SPL_Error(deviceInfo, ResourceStrings.GetString(82411351) & ex.Message)
                End Try

                Try
                    ' Supply four follows the same layout: description at 17, maximum at 18, level
                    ' at 19.
                    supplyDescription = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                    Dim parts As String() = supplyDescription.Split(":"c)
                    Try
                        supplyCode = parts(1)
                    Catch
                        supplyCode = String.Empty
                    End Try

                    supplyPercent = CInt(CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                    supplyUnit = ResourceStrings.GetString(82392178)
                    supplyCounter = pageCounter
                    supplyColor = _dh.Color_Na
                    supplyName = _dh.Waste_Toner

                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceInfo & ResourceStrings.GetString(82438990) & pageCounter & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & supplyUnit & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyPercent & ResourceStrings.GetString(82438990) & supplyColor)
                    SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, serialNumber, vendorName, deviceInfo, supplyName, supplyColor, supplyDescription, pageCounter, supplyCounter, supplyCode, supplyPercent)
                Catch ex As Exception
                    _logger.SPL_Error(deviceInfo, ResourceStrings.GetString(82411351) & ex.Message)
                End Try
            Catch ex As Exception
                ' This handler uses a different prefix from the per-supply handlers, which already
                ' catch their own errors.
                _logger.SPL_Error(deviceInfo, ResourceStrings.GetString(82409526) & ex.Message)
            End Try

            ' Both alert reads sit outside the inner Try blocks, so a non-SNMP exception from
            ' either one reaches the caller. Eventos receives pageCounter, which holds the web
            ' value when that read got past position 30.
            Alertas = GetDeviceAlerts(hostAddress, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, version, deviceInfo, _deviceName, _deviceSerial, pageCounter)

            Try
                ' A failure in either the XML write or the inventory save is only traced with its
                ' message and is not added to _errorLog. SaveInventoryReport receives identity,
                ' status text, both hex fields, host and the two extra fields.
                WriteXMLData(hostAddress, community, version, vendorName, serialNumber, deviceInfo, dateStamp)
                SaveInventoryReport(_deviceName, _deviceSerial, dateStamp, vendorName, serialNumber, deviceInfo, idSuffix, typeText, statusText, descriptionText, capacityText, hostAddress, modelText, extraField1, extraField2)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82409494) & serialNumber)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & hostAddress)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & deviceInfo)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            End Try
        Catch ex As SnmpSharpNet.SnmpException
            ' The exception is kept so its message can go both to _errorLog and to the trace log.
            ' Five lines are added: a banner, three date-prefixed lines with the host and the
            ' message, and a closing banner.
            snmpError = ex
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpError.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            ' GravaLogError is called only after all five lines are in _errorLog.
            GravaLogError()

            ' The same failure is also traced with the host and the exception message.
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82409914))
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & hostAddress)
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & snmpError.Message)
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
        End Try
    End Sub

End Class
