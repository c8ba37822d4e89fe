' Polls one networked device for identity values, usage counters and consumable readings, and
' turns them into report lines and stored records. PollWebStatus reads identity values one query
' at a time through QueryValueText and QueryValueInt, then takes every counter from fixed
' positions in a single web response. PollSnmpStatus fetches eight values with one SNMP Get, then
' makes thirteen separate web requests, one per counter. Both clear the shared _reportLines and
' _detailLines lists before adding lines, and every line uses the same device name, serial,
' timestamp and model prefix. Both finish through WriteXMLData, SaveInventoryReport and the two
' alert lookups that set Alertas and Eventos, and failures in those stages are written to
' _errorLog and flushed through GravaLogError rather than thrown to the caller.
Imports System.Xml.Serialization
Imports System.Data.SqlClient

Imports System.Data.OleDb
Imports System.Net
Imports System.Text.RegularExpressions
Imports System.Text

Imports System.Linq
Imports System.ComponentModel
Imports System.Management
Imports System.Net.Sockets

Imports System.Data.SqlClient.SqlDataReader
Imports System.Data.SqlTypes

Imports System.Threading.Thread

Imports System.Xml.XPath
Imports System.Security.Principal ' Collect Informations about the User logged in
Imports System.Security.AccessControl
Imports System.Net.Mail ' Manipulate Mail 
Imports System.Net.Dns ' Tranlate IP to Nome and vice-versa

Imports System.Data.Common

Imports System.Management.ManagementBaseObject
Imports System.Management.ManagementObjectSearcher
Imports System.Management.ManagementObjectCollection
Imports System.Management.ManagementObject
Imports System.Management.PropertyData

Imports TorneRo.Resources

Imports SnmpSharpNet

Partial Public Class GetData


    ''' <summary>
    ''' Web-based poll. Its outer handler catches only SnmpException, so any other exception raised
    ''' before the inner Try (by the identity queries, the regex or the accounting call) leaves the
    ''' method. Inside the inner Try every exception is caught and logged. After a failure there,
    ''' the readings, the XML write, the inventory save and the alert refresh are all skipped for
    ''' this host.
    ''' </summary>
    Private Sub PollWebStatus(ByVal hostAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal flag As Boolean)

        ' Every trace call in the normal flow uses this same prefix-plus-host first argument, so
        ' all entries for one device share it; only the failure traces use a different first
        ' argument.
        _logger.TraceLog(ResourceStrings.GetString(82408059) + hostAddress, ResourceStrings.GetString(82408032) + hostAddress)

        Try

            Dim model As String
            Dim serialNumber As String

            Dim colorCount, blackCount As Integer

            Dim dateText, timeStamp As String

            Dim webLines() As String
            Dim profileName, profileCode As String
            Dim index As Integer

            ' Passed to the accounting call and to SaveInventoryReport. PollSnmpStatus uses a
            ' different resource key here, so the stored origin can differ by route.
            Dim origin As String = ResourceStrings.GetString(82439336)
            Dim manufacturer, extraInfo As String

            Dim deviceCounter As Integer

            ' Used only as a pass-through argument to SaveInventoryReport.
            Dim defaultValue As String = ResourceStrings.GetString(82437233)

            ' timeStamp goes into every report line, the XML write and the inventory save;
            ' dateText goes only to RecordDeviceMetrics.
            timeStamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            dateText = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' These lists are shared fields, so clearing them first drops whatever an earlier poll
            ' left behind; any Add made before this point would be lost.
            _reportLines.Clear()
            _detailLines.Clear()

            manufacturer = ResourceStrings.GetString(82402837)

            ' Each QueryValueText call is a separate query to the host with the same community and
            ' version, so a slow device pays this cost seven times before any counter is read.
            serialNumber = QueryValueText(hostAddress, community, snmpVersion, ResourceStrings.GetString(82402713))
            model = QueryValueText(hostAddress, community, snmpVersion, ResourceStrings.GetString(82390088))


            Dim description As String = QueryValueText(hostAddress, community, snmpVersion, ResourceStrings.GetString(82411047))

            extraInfo = QueryValueText(hostAddress, community, snmpVersion, ResourceStrings.GetString(82439233))

            Dim location As String = QueryValueText(hostAddress, community, snmpVersion, ResourceStrings.GetString(82442456))

            ' Every occurrence of one resource string is removed before HexToString decodes the
            ' remainder. This reads the same identifier as slot 6 of PollSnmpStatus's Get, which
            ' strips two further strings first.
            Dim decodedName As String = HexToString(QueryValueText(hostAddress, community, snmpVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedInfo As String = HexToString(QueryValueText(hostAddress, community, snmpVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' This counter becomes the first report line and is also passed to the events lookup.
            deviceCounter = QueryValueInt(hostAddress, community, snmpVersion, ResourceStrings.GetString(82439498))

            ' Every regex match is removed from model. Only the accounting call below gets a
            ' trimmed copy; report lines, records and saves use this cleaned but untrimmed value.
            model = Regex.Replace(model, ResourceStrings.GetString(82406660), String.Empty)

            ' Runs before the counters are read and outside the inner Try, so a non-SNMP exception
            ' thrown here ends the method with nothing written.
            SamsungDirectAccounting(model.Trim, serialNumber.Trim, extraInfo, hostAddress, origin)

            profileName = String.Empty

            ' Only five codes map to a profile name. Any other reply, including an empty one,
            ' leaves profileName as String.Empty, and that is what SaveInventoryReport receives.
            ' PollSnmpStatus uses the same table, so the two must be kept in step.
            profileCode = QueryValueText(hostAddress, community, snmpVersion, ResourceStrings.GetString(82442432))
            Select Case profileCode

                Case ResourceStrings.GetString(82437027)
                    profileName = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)
                    profileName = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)
                    profileName = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)
                    profileName = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)
                    profileName = ResourceStrings.GetString(82436943)

            End Select


            ' Line layout is name, serial, timestamp and model joined by the same separator,
            ' followed by a label string and the value. A counter of 42 ends the line with the
            ' label and "42".
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82381431) + CStr(deviceCounter))

            Try

                ' CallByName reads a member by name from Web_Request's result, passing
                ' ControlChars.Cr as the argument. The late-bound result is converted to String()
                ' on assignment; a result that cannot be converted throws into the handler below.
                webLines = CallByName(Web_Request(ResourceStrings.GetString(82381403) + hostAddress + ResourceStrings.GetString(82409849), ResourceStrings.GetString(82407357)), ResourceStrings.GetString(82381822), CallType.Get, ControlChars.Cr)


                Dim otherCount, scanTotal, copyCount As Integer

                ' Logging each line with its index makes it possible to check the fixed positions
                ' read below against a given device's response.
                For index = 0 To webLines.Count - 1
                    _logger.TraceLog(ResourceStrings.GetString(82408059) + hostAddress, ResourceStrings.GetString(82387461) + CStr(index) + ResourceStrings.GetString(82407995) + webLines(index))
                Next

                _logger.TraceLog(ResourceStrings.GetString(82408059) + hostAddress, ResourceStrings.GetString(82407976))

                ' Positions 10, 20, 25, 30, 64 and 68 are fixed. Each string converts implicitly
                ' to Integer, so a non-numeric line or a response with fewer than 69 lines throws
                ' into the handler below. At that point only the counter line is in _reportLines.
                otherCount = (webLines(10))

                blackCount = (webLines(20))
                colorCount = (webLines(30))


                ' The scan total is the sum of two positions. For example, "120" at index 64 and
                ' "30" at index 68 give 150.
                scanTotal = CInt(webLines(64)) + CInt(webLines(68))
                copyCount = (webLines(25))

                ' Only the color count is traced; the other counters appear only in the report
                ' lines.
                _logger.TraceLog(ResourceStrings.GetString(82408059) + hostAddress, ResourceStrings.GetString(82407956) + CStr(colorCount))

                ' The five counter lines are added in the order color, black, other, copy, scan.
                ' Each one differs from the others only in its label string and value.
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82436922) + CStr(colorCount))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82443870) + CStr(blackCount))


                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82443894) + CStr(otherCount))


                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82390642) + CStr(copyCount))


                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82437485) + CStr(scanTotal))

                _logger.TraceLog(ResourceStrings.GetString(82408059) + hostAddress, ResourceStrings.GetString(82408438))

                ' Adiciona as informações dos toners

                RecordDeviceMetrics(hostAddress, community, snmpVersion, dateText, colorCount, blackCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82403079), _dh.Toner, _dh.Color_Cyan, serialNumber, ResourceStrings.GetString(82402837), _deviceSerial, model)
                ' Each reading passes four resource strings plus a part value and a color value
                ' taken from _dh. The color and black counts parsed above go to every call, so
                ' those counts must be read before any record is written.
                RecordDeviceMetrics(hostAddress, community, snmpVersion, dateText, colorCount, blackCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), ResourceStrings.GetString(82399337), _dh.Toner, _dh.Color_Magenta, serialNumber, ResourceStrings.GetString(82402837), _deviceSerial, model)
                RecordDeviceMetrics(hostAddress, community, snmpVersion, dateText, colorCount, blackCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), ResourceStrings.GetString(82399707), _dh.Toner, _dh.Color_Yellow, serialNumber, ResourceStrings.GetString(82402837), _deviceSerial, model)
                RecordDeviceMetrics(hostAddress, community, snmpVersion, dateText, colorCount, blackCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), ResourceStrings.GetString(82399565), _dh.Toner, _dh.Color_Black, serialNumber, ResourceStrings.GetString(82402837), _deviceSerial, model)

                ' adiciona o photoConductor
                RecordDeviceMetrics(hostAddress, community, snmpVersion, dateText, colorCount, blackCount, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), ResourceStrings.GetString(82399807), _dh.Drum_Photoconductor, _dh.Color_Cyan, serialNumber, ResourceStrings.GetString(82402837), _deviceSerial, model)
                ' The drum readings follow the same cyan, magenta, yellow, black order as the
                ' toner readings, each with its own fourth resource string.
                RecordDeviceMetrics(hostAddress, community, snmpVersion, dateText, colorCount, blackCount, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), ResourceStrings.GetString(82400161), _dh.Drum_Photoconductor, _dh.Color_Magenta, serialNumber, ResourceStrings.GetString(82402837), _deviceSerial, model)
                RecordDeviceMetrics(hostAddress, community, snmpVersion, dateText, colorCount, blackCount, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), ResourceStrings.GetString(82400019), _dh.Drum_Photoconductor, _dh.Color_Yellow, serialNumber, ResourceStrings.GetString(82402837), _deviceSerial, model)
                RecordDeviceMetrics(hostAddress, community, snmpVersion, dateText, colorCount, blackCount, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), ResourceStrings.GetString(82400389), _dh.Drum_Photoconductor, _dh.Color_Black, serialNumber, ResourceStrings.GetString(82402837), _deviceSerial, model)

                ' All four image-unit readings share the same fourth resource string, unlike the
                ' toner and drum readings.
                RecordDeviceMetrics(hostAddress, community, snmpVersion, dateText, colorCount, blackCount, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), ResourceStrings.GetString(82408406), _dh.Image_Unit, _dh.Color_Cyan, serialNumber, ResourceStrings.GetString(82402837), _deviceSerial, model)
                RecordDeviceMetrics(hostAddress, community, snmpVersion, dateText, colorCount, blackCount, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), ResourceStrings.GetString(82408406), _dh.Image_Unit, _dh.Color_Magenta, serialNumber, ResourceStrings.GetString(82402837), _deviceSerial, model)
                RecordDeviceMetrics(hostAddress, community, snmpVersion, dateText, colorCount, blackCount, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), ResourceStrings.GetString(82408406), _dh.Image_Unit, _dh.Color_Yellow, serialNumber, ResourceStrings.GetString(82402837), _deviceSerial, model)
                RecordDeviceMetrics(hostAddress, community, snmpVersion, dateText, colorCount, blackCount, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), ResourceStrings.GetString(82408406), _dh.Image_Unit, _dh.Color_Black, serialNumber, ResourceStrings.GetString(82402837), _deviceSerial, model)

                ' The fuser and waste-toner readings are the only calls that pass _dh.Color_Na for
                ' the color argument.
                RecordDeviceMetrics(hostAddress, community, snmpVersion, dateText, colorCount, blackCount, ResourceStrings.GetString(82410475), ResourceStrings.GetString(82410444), ResourceStrings.GetString(82410401), ResourceStrings.GetString(82408406), _dh.Fuser, _dh.Color_Na, serialNumber, ResourceStrings.GetString(82402837), _deviceSerial, model)

                RecordDeviceMetrics(hostAddress, community, snmpVersion, dateText, colorCount, blackCount, ResourceStrings.GetString(82410269), ResourceStrings.GetString(82410750), ResourceStrings.GetString(82410707), ResourceStrings.GetString(82408406), _dh.Waste_Toner, _dh.Color_Na, serialNumber, ResourceStrings.GetString(82402837), _deviceSerial, model)

                _logger.TraceLog(ResourceStrings.GetString(82408059) + hostAddress, ResourceStrings.GetString(82408347))

                ' The XML write and inventory save sit inside the inner Try, so they run only when
                ' every counter parsed and every reading was recorded.
                WriteXMLData(hostAddress, community, snmpVersion, manufacturer, serialNumber, model, timeStamp)


                ' The argument order puts decodedInfo before decodedName, matching the call in
                ' PollSnmpStatus.
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, manufacturer, serialNumber, model, description, location, profileName, decodedInfo, decodedName, hostAddress, extraInfo, origin, defaultValue)

                ' Alertas and Eventos are not assigned on the failure path, so after a parse error
                ' they keep whatever they held before this poll.
                Alertas = GetDeviceAlerts(hostAddress, community, snmpVersion)
                Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, snmpVersion, model, _deviceName, _deviceSerial, deviceCounter)

            Catch ex As Exception

                ' This failure is traced and also written to _errorLog through GravaLogError, as
                ' in PollSnmpStatus.
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82381909) + ex.Message)
                ' Each error block has five lines: a separator, a timestamped heading, the host,
                ' the exception message, and a closing separator. GravaLogError is then called to
                ' write it out.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82404860))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + hostAddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

        Catch ex As SnmpException

            ' Reached only by SnmpException raised before the inner Try. It is traced but not
            ' added to _errorLog, unlike the SNMP handler in PollSnmpStatus.
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82411505) + hostAddress + ResourceStrings.GetString(82411457) + ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' SNMP-based poll. One Get request returns eight identity values read by position. The web
    ''' counters have their own handler, so a failure there still lets the alert refresh and the
    ''' inventory save run.
    ''' </summary>
    Private Sub PollSnmpStatus(ByVal hostAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal flag As Boolean)

        Try
            Dim response As Object
            Dim request As SnmpSharpNet.Pdu
            Dim model As String
            Dim timeStamp As String
            Dim profileName As String
            Dim profileCode As String
            Dim agentParams As SnmpSharpNet.AgentParameters
            Dim serialNumber, versionText As String
            Dim blackCount As Integer
            Dim manufacturer As String
            Dim parts() As String
            Dim deviceCounter, colorCount, otherCount As Integer

            ' The community string is carried by AgentParameters and sent with the request.
            Dim communityString As New SnmpSharpNet.OctetString(community)
            agentParams = New SnmpSharpNet.AgentParameters(communityString)
            Dim origin As String = ResourceStrings.GetString(82443000)

            Dim defaultValue As String = ResourceStrings.GetString(82437233)

            timeStamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            _detailLines.Clear()


            ' The version text is upper-cased and trimmed before comparison, so case and
            ' surrounding spaces in the setting do not matter. A value matching none of the three
            ' cases leaves agentParams.Version at whatever the constructor set.
            Select Case snmpVersion.ToUpper.Trim

                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1

                    response = New SnmpSharpNet.SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2

                    response = New SnmpSharpNet.SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3
                    response = New SnmpV3Packet

            End Select

            Dim agentAddress As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(hostAddress)
            ' Targets UDP port 161, the standard SNMP agent port, with a 2000 ms timeout and one
            ' retry.
            Dim target As New SnmpSharpNet.UdpTarget(agentAddress, 161, 2000, 1)

            request = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            ' The order of this list fixes the index of each reply read below: 0 is serial and
            ' description, 1 model, 2 extraInfo, 3 location, 4 profile code, 5 counter, 6 and 7
            ' the hex values. Reordering the list means updating every index.
            request.VbList.Add(ResourceStrings.GetString(82401073))
            request.VbList.Add(ResourceStrings.GetString(82392063))
            request.VbList.Add(ResourceStrings.GetString(82391976))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82439184))
            request.VbList.Add(ResourceStrings.GetString(82436187))
            request.VbList.Add(ResourceStrings.GetString(82436163))

            Try
                ' Finally closes the target even when Request throws. An SnmpException raised here
                ' goes to the handler at the end of the method.
                response = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try

            manufacturer = ResourceStrings.GetString(82402837)

            ' Three late-bound reads by name: a member of the response, then an indexed member
            ' using the binding's position, then a member of that entry. The text is split on ';',
            ' so "ABC123;Office" gives serial "ABC123" and description "Office". Text without ';'
            ' makes parts(1) throw IndexOutOfRangeException, which the SnmpException handler does
            ' not catch.
            parts = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString.Split(";"c)

            serialNumber = parts(0)

            Dim description As String = parts(1)
            Dim location As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Dim extraInfo As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            model = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' The text converts implicitly to Integer; non-numeric text throws
            ' InvalidCastException, which also escapes the SnmpException handler.
            deviceCounter = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' Three resource strings are removed in order before hex decoding, whereas
            ' PollWebStatus removes only the last of them.
            Dim decodedName As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedInfo As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            profileName = String.Empty
            profileCode = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Select Case profileCode

                Case ResourceStrings.GetString(82437027)
                    profileName = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)
                    profileName = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)
                    profileName = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)
                    profileName = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)
                    profileName = ResourceStrings.GetString(82436943)

            End Select

            ' The counter line is added before any web request, so it survives a later counter
            ' failure.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82381431) + CStr(deviceCounter))

            Try

                Dim colorLines() As String

                Dim blackLines() As String
                Dim otherLines() As String
                Dim totalLines() As String
                Dim cyanLines() As String
                Dim magentaLines() As String
                Dim yellowLines() As String
                Dim scanLines1() As String
                Dim scanLines2() As String
                Dim scanLines3() As String
                Dim scanLines4() As String
                Dim scanLines5() As String
                Dim scanLines6() As String

                Try

                    ' Thirteen requests go to the same address, differing only in the second
                    ' argument. All are made before any value is parsed, so one failing request
                    ' leaves only the counter line in _reportLines.
                    colorLines = Web_Request(ResourceStrings.GetString(82381403) + hostAddress + ResourceStrings.GetString(82405877), ResourceStrings.GetString(82404391)).ToString.Split(ControlChars.Cr)
                    blackLines = Web_Request(ResourceStrings.GetString(82381403) + hostAddress + ResourceStrings.GetString(82405877), ResourceStrings.GetString(82411171)).ToString.Split(ControlChars.Cr)
                    otherLines = Web_Request(ResourceStrings.GetString(82381403) + hostAddress + ResourceStrings.GetString(82405877), ResourceStrings.GetString(82411120)).ToString.Split(ControlChars.Cr)
                    totalLines = Web_Request(ResourceStrings.GetString(82381403) + hostAddress + ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405831)).ToString.Split(ControlChars.Cr)
                    cyanLines = Web_Request(ResourceStrings.GetString(82381403) + hostAddress + ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405778)).ToString.Split(ControlChars.Cr)
                    magentaLines = Web_Request(ResourceStrings.GetString(82381403) + hostAddress + ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405742)).ToString.Split(ControlChars.Cr)
                    yellowLines = Web_Request(ResourceStrings.GetString(82381403) + hostAddress + ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405691)).ToString.Split(ControlChars.Cr)
                    scanLines1 = Web_Request(ResourceStrings.GetString(82381403) + hostAddress + ResourceStrings.GetString(82405877), ResourceStrings.GetString(82406105)).ToString.Split(ControlChars.Cr)
                    scanLines2 = Web_Request(ResourceStrings.GetString(82381403) + hostAddress + ResourceStrings.GetString(82405877), ResourceStrings.GetString(82406066)).ToString.Split(ControlChars.Cr)
                    scanLines3 = Web_Request(ResourceStrings.GetString(82381403) + hostAddress + ResourceStrings.GetString(82405877), ResourceStrings.GetString(82406029)).ToString.Split(ControlChars.Cr)
                    scanLines4 = Web_Request(ResourceStrings.GetString(82381403) + hostAddress + ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405988)).ToString.Split(ControlChars.Cr)
                    scanLines5 = Web_Request(ResourceStrings.GetString(82381403) + hostAddress + ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405899)).ToString.Split(ControlChars.Cr)
                    scanLines6 = Web_Request(ResourceStrings.GetString(82381403) + hostAddress + ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405951)).ToString.Split(ControlChars.Cr)


                    ' Each reply is split on CR and element 1 is used. For a reply of "label" CR
                    ' LF "1234" CR LF, element 1 is LF "1234", and Trim removes the LF, leaving
                    ' 1234 to convert implicitly to Integer.
                    colorCount = colorLines(1).Trim

                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82436922) + CStr(colorCount))


                    blackCount = blackLines(1).Trim

                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82443870) + CStr(blackCount))

                    otherCount = otherLines(1).Trim

                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82443894) + CStr(otherCount))

                    ' The sum of the black and other counts; for example, 500 and 20 give 520.
                    Dim sumCount As Integer = blackCount + otherCount

                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82443833) + CStr(sumCount))

                    ' This XML write receives the black and color counts and runs before the
                    ' remaining totals are read. The second WriteXMLData call, after the alert
                    ' lookups, passes manufacturer and timestamp instead.
                    WriteXMLData(hostAddress, community, snmpVersion, blackCount, colorCount, serialNumber, model)

                    Dim totalPrints As Integer = totalLines(1).Trim

                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82437538) + CStr(totalPrints))

                    Dim cyanTotal As Integer = cyanLines(1).Trim
                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82437526) + CStr(cyanTotal))

                    Dim magentaTotal As Integer = magentaLines(1).Trim
                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82437499) + CStr(magentaTotal))

                    Dim yellowTotal As Integer = yellowLines(1).Trim
                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82406371) + CStr(yellowTotal))

                    ' Each of the six scan values is trimmed and converted with CInt, then summed;
                    ' for example, 10, 0, 5, 0, 2 and 3 give 20.
                    Dim scanTotal As Integer = CInt(scanLines1(1).Trim) + CInt(scanLines2(1).Trim) + CInt(scanLines3(1).Trim) + CInt(scanLines4(1).Trim) + CInt(scanLines5(1).Trim) + CInt(scanLines6(1).Trim)

                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + timeStamp + ResourceStrings.GetString(82438990) + model + ResourceStrings.GetString(82437485) + CStr(scanTotal))

                Catch ex As Exception

                    ' Any failure in the requests or parsing stops the remaining counter lines,
                    ' but lines already added stay in place and the poll continues to the alerts
                    ' and save.
                    _errorLog.Add(ResourceStrings.GetString(82438662))
                    _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82404860))
                    _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + hostAddress)
                    _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                    _errorLog.Add(ResourceStrings.GetString(82438662))
                    GravaLogError()

                End Try

            Catch ex As Exception

                ' Only an exception thrown by the inner handler itself, such as one from
                ' GravaLogError, reaches here. Its heading key is the same one the SnmpException
                ' handler uses.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82405043))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + hostAddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            ' Alertas and Eventos are refreshed after the counter stage whether or not it
            ' succeeded. Eventos receives the counter read from slot 5.
            Alertas = GetDeviceAlerts(hostAddress, community, snmpVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, snmpVersion, model, _deviceName, _deviceSerial, deviceCounter)

            Try

                ' The save stage has its own handler with its own heading, so a save failure is
                ' logged separately from counter failures.
                WriteXMLData(hostAddress, community, snmpVersion, manufacturer, serialNumber, model, timeStamp)

                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, manufacturer, serialNumber, model, description, location, profileName, decodedInfo, decodedName, hostAddress, extraInfo, origin, defaultValue)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + hostAddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException

            ' Catches SnmpException raised outside the inner handlers, such as one from the Get
            ' request. It logs with the same heading as the handler after the counter stage, and
            ' unlike PollWebStatus it makes no trace call.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + hostAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub


End Class
