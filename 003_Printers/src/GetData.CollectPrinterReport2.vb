' Both routines poll one printer over SNMP and turn the answers into report lines, a status text
' and saved inventory data. Each routine clears the shared _reportLines and _detailLines buffers
' and sends a single Get request for eight values. It then makes many separate counter queries
' through QueryValueInt and calls the supply and alert helpers. Last, it hands the collected
' values to WriteXMLData and SaveInventoryReport. The routines read _deviceName and _deviceSerial
' but never set them, so those fields must already describe the device at host before either
' routine is called.
Imports System.Net
Imports SnmpSharpNet
Imports System.Data.OleDb
Imports System.Data
Imports System.Management
Imports System.Text

Partial Public Class GetData

#Region "Variables"

#End Region

    ''' <summary>
    ''' Builds the counter and toner report for one host. The first half reads identity and counter
    ''' values from one eight-variable Get. The second half sums further single-value queries into
    ''' derived counts, appends eight lines to _reportLines, and queries four toner colours.
    ''' SnmpException is handled by the outer block, which logs and returns. Other exceptions raised
    ''' before the inner Try, such as a failed CInt, leave the method. The flag parameter is not
    ''' read in this body.
    ''' </summary>
    Private Sub CollectPrinterReport2(ByVal host As String, ByVal community As String, ByVal snmpVersion As String, ByVal flag As Boolean)
        Try
            Dim model As String
            Dim result As Object
            Dim readTime As String
            Dim requestPdu As Pdu
            Dim totalCount As Integer
            Dim manufacturer As String, description As String, statusText As String
            Dim monoCount As Integer
            Dim statusCode As String
            Dim param As AgentParameters
            Dim readDate As String
            Dim groupACount As Integer, groupBCount As Integer, colorCount As Integer
            Dim versionKey As String
            Dim groupTotal As Integer, extraCountA As Integer, extraCountB As Integer
            Dim communityString As New OctetString(community)
            ' The community string is the only credential given to the agent parameters; the
            ' Select below adds the protocol version.
            param = New AgentParameters(communityString)
            ' Passed unchanged to SaveInventoryReport as its last two arguments.
            Dim fixedValue1 As String = ResourceStrings.GetString(82443000)
            Dim fixedValue2 As String = ResourceStrings.GetString(82437233)
            ' readTime is stamped into every report line and passed to both output calls; readDate
            ' is used only by the toner queries.
            readTime = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            readDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Clearing both buffers first means a second call for another host never mixes lines
            ' from the previous device.
            _reportLines.Clear()
            _detailLines.Clear()
            ' Upper-casing and trimming lets the version argument match regardless of case or
            ' surrounding spaces. If no case matches, param.Version keeps its default and result
            ' stays unassigned until the request replaces it.
            versionKey = snmpVersion.ToUpper().Trim()
            Select Case versionKey
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver1
                    ' The packet made here is overwritten by the return value of target.Request,
                    ' so only param.Version carries forward from this Select.
                    result = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select
            Dim snmpAddress As New SnmpSharpNet.IpAddress(host)
            ' SnmpSharpNet UdpTarget arguments: standard SNMP port 161, a 2000 ms timeout and one
            ' retry.
            Dim target As New UdpTarget(CType(snmpAddress, System.Net.IPAddress), 161, 2000, 1)
            ' Eight variables are added in a fixed order, and the CallByName reads below select
            ' them by position. Index 0 is the first Add (description), 1 is model, 2 is value2, 3
            ' is value3, 4 is the status code, 5 is the total count, and 6 and 7 are the hex
            ' values. Inserting or reordering an Add shifts every index that follows.
            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82401073))
            requestPdu.VbList.Add(ResourceStrings.GetString(82392063))
            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82408234))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436187))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436163))
            ' Finally closes the UDP socket even when the request throws, and the exception still
            ' reaches the outer SnmpException handler.
            Try
                result = target.Request(requestPdu, param)
            Finally
                target.Close()
            End Try
            ' The manufacturer comes from a resource string, not from the device reply.
            manufacturer = ResourceStrings.GetString(82408263)
            ' Late-bound navigation through the reply: one property, then the item at the given
            ' index, then a property of that item, converted to text. Because the access is
            ' late-bound, a missing member fails only at run time.
            description = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Deliberately empty; it fills the seventh argument of SaveInventoryReport.
            Dim emptyValue As String = String.Empty
            Dim value3 As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim value2 As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            model = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' CInt must parse the text of variable 5. A non-numeric reply raises
            ' InvalidCastException, which the outer handler does not catch.
            totalCount = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            ' Three substrings are removed before HexToString, so only the remaining characters
            ' are converted. Variables 6 and 7 go through the same steps and are passed to
            ' SaveInventoryReport in reverse order (hexValue7 before hexValue6).
            Dim hexValue6 As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim hexValue7 As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Stays empty when the status code matches none of the five cases below.
            statusText = String.Empty
            ' The raw status text of variable 4 is compared by exact string equality, so a value
            ' with extra spaces or a different format falls through to the empty statusText.
            statusCode = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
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
            ' First report line, in the layout shared by all eight: name, separator, serial,
            ' separator, readTime, separator, model, then a label string and the number. For
            ' example, with the name P1, serial S9 and a total of 1500, the line is
            ' P1<sep>S9<sep><time><sep><model><label>1500.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & CStr(totalCount))
            ' These zero assignments are overwritten before any value is read; each count is set
            ' from fresh queries below.
            groupTotal = 0
            groupACount = 0
            groupBCount = 0
            monoCount = 0
            colorCount = 0
            extraCountA = 0
            extraCountB = 0
            ' Every QueryValueInt call is a separate query against the host, using the same host,
            ' community and version as the first request, which has already been closed. The
            ' colour count is the sum of two counters.
            colorCount = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82408471)) + QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82409131))
            ' Mono is derived, not queried. With a total of 1000 and colour counters of 300 and
            ' 100, colorCount is 400 and monoCount is 600. If the colour counters exceed the
            ' total, the result is negative.
            monoCount = totalCount - colorCount
            ' Group A sums six counters. For example, 10 + 0 + 5 + 0 + 0 + 2 gives 17.
            groupACount = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82409081)) + QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82408883)) + QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82409047)) + QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82408997)) + QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82409459)) + QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82409409))
            groupBCount = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82409375)) + QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82408933))
            ' groupTotal is the sum of the two groups. With group B as 3 + 4 = 7 and group A as
            ' 17, it is 24.
            groupTotal = groupBCount + groupACount
            ' The two extra counters are single queries and are not folded into any total.
            extraCountA = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82409325))
            extraCountB = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82409273))
            ' The remaining seven lines follow the first in a fixed order: colour, mono, group
            ' total, group B, group A, then extra B before extra A. Code that reads _reportLines
            ' by position depends on this order.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443894) & CStr(colorCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443870) & CStr(monoCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82380239) & CStr(groupTotal))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82380222) & CStr(groupBCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82380196) & CStr(groupACount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82390642) & CStr(extraCountB))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437485) & CStr(extraCountA))
            ' One call per toner colour: cyan, magenta, yellow, then black. Each call gets three
            ' resource-string keys for its colour plus the total and mono counts, so supply
            ' figures can be related to page volume.
            QueryTonerLevels(host, community, snmpVersion, readDate, totalCount, monoCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, description, manufacturer, _deviceSerial, model)
            QueryTonerLevels(host, community, snmpVersion, readDate, totalCount, monoCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, description, manufacturer, _deviceSerial, model)
            QueryTonerLevels(host, community, snmpVersion, readDate, totalCount, monoCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, description, manufacturer, _deviceSerial, model)
            QueryTonerLevels(host, community, snmpVersion, readDate, totalCount, monoCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, description, manufacturer, _deviceSerial, model)
            ' Both alert fields are replaced on every call, so after a run they hold only this
            ' host's results.
            Alertas = GetDeviceAlerts(host, community, snmpVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, snmpVersion, model, _deviceName, _deviceSerial, totalCount)
            ' Inner handler, so an output failure is logged with this host while the report lines
            ' and alert fields already built are kept. A failure in WriteXMLData skips
            ' SaveInventoryReport.
            Try
                ' WriteXMLData runs first. SaveInventoryReport receives fifteen positional
                ' arguments whose order must match its parameter list exactly.
                WriteXMLData(host, community, snmpVersion, manufacturer, description, model, readTime)
                SaveInventoryReport(_deviceName, _deviceSerial, readTime, manufacturer, description, model, emptyValue, value3, statusText, hexValue7, hexValue6, host, value2, fixedValue1, fixedValue2)
            Catch ex As Exception
                ' Logged as a block: separator, timestamped message, timestamped host, timestamped
                ' exception text, separator. GravaLogError is then called with those entries in
                ' _errorLog.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException
            ' Same five-entry block as the inner handler but with a different message key. It
            ' covers SnmpException raised anywhere in the outer block, including the initial
            ' request, so nothing after the failing step runs.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same request, decoding and counter steps as CollectPrinterReport2 and produces
    ''' the same eight report lines. The supply phase differs: it calls QueryPercentSupply for four
    ''' colours and then QueryStatusSupply once. The output and error handling are the same. The
    ''' flag parameter is not read here either.
    ''' </summary>
    Private Sub CollectPrinterStatusReport(ByVal host As String, ByVal community As String, ByVal snmpVersion As String, ByVal flag As Boolean)
        Try
            Dim model As String
            Dim totalCount As Integer
            Dim result As Object
            Dim readTime As String
            Dim requestPdu As Pdu
            Dim manufacturer As String, description As String, statusText As String, readDate As String, statusCode As String
            Dim param As AgentParameters
            Dim groupACount As Integer, groupBCount As Integer, colorCount As Integer
            Dim versionKey As String
            Dim groupTotal As Integer, monoCount As Integer, extraCountA As Integer, extraCountB As Integer
            Dim communityString As New OctetString(community)
            param = New AgentParameters(communityString)
            Dim fixedValue1 As String = ResourceStrings.GetString(82443000)
            Dim fixedValue2 As String = ResourceStrings.GetString(82437233)
            readTime = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            readDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            _detailLines.Clear()
            ' The same version matching as the first routine; an unmatched version leaves
            ' param.Version at its default.
            versionKey = snmpVersion.ToUpper().Trim()
            Select Case versionKey
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select
            Dim snmpAddress As New SnmpSharpNet.IpAddress(host)
            ' Same UdpTarget settings: port 161, a 2000 ms timeout and one retry.
            Dim target As New UdpTarget(CType(snmpAddress, System.Net.IPAddress), 161, 2000, 1)
            ' The Add order must stay in step with the indices 0 to 7 read through CallByName
            ' below, exactly as in CollectPrinterReport2.
            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82401073))
            requestPdu.VbList.Add(ResourceStrings.GetString(82392063))
            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82408234))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436187))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436163))
            ' The socket is closed whether or not the request succeeds.
            Try
                result = target.Request(requestPdu, param)
            Finally
                target.Close()
            End Try
            manufacturer = ResourceStrings.GetString(82408263)
            description = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim emptyValue As String = String.Empty
            Dim value3 As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim value2 As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            model = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' As before, a non-numeric variable 5 makes CInt throw an exception that the
            ' SnmpException handler does not catch.
            totalCount = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim hexValue6 As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim hexValue7 As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            statusText = String.Empty
            statusCode = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' An unmatched status code leaves statusText empty, which is then passed to
            ' SaveInventoryReport.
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
            ' Uses the same line layout and separator as the first routine, so the report lines
            ' from both routines have the same shape.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & CStr(totalCount))
            groupTotal = 0
            groupACount = 0
            groupBCount = 0
            monoCount = 0
            colorCount = 0
            extraCountA = 0
            extraCountB = 0
            ' Colour is two queried counters; mono on the next line is the total minus colour. A
            ' total of 800 with colour counters of 200 and 50 gives mono 550.
            colorCount = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82408471)) + QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82409131))
            monoCount = totalCount - colorCount
            ' Six counters make group A and two make group B; their sum is the group total
            ' reported two lines later.
            groupACount = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82409081)) + QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82408883)) + QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82409047)) + QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82408997)) + QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82409459)) + QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82409409))
            groupBCount = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82409375)) + QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82408933))
            groupTotal = groupBCount + groupACount
            extraCountA = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82409325))
            extraCountB = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82409273))
            ' Same fixed order as the first routine: colour, mono, group total, group B, group A,
            ' extra B, extra A.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443894) & CStr(colorCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443870) & CStr(monoCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82380239) & CStr(groupTotal))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82380222) & CStr(groupBCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82380196) & CStr(groupACount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82390642) & CStr(extraCountB))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437485) & CStr(extraCountA))
            ' Unlike QueryTonerLevels in the first routine, totalCount is passed for both count
            ' arguments here, so the mono count is not handed to the supply queries. The third key
            ' for each colour also differs from the first routine.
            QueryPercentSupply(host, community, snmpVersion, readDate, totalCount, totalCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82443236), _dh.Toner, _dh.Color_Cyan, description, manufacturer, _deviceSerial, model)
            QueryPercentSupply(host, community, snmpVersion, readDate, totalCount, totalCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82443088), _dh.Toner, _dh.Color_Magenta, description, manufacturer, _deviceSerial, model)
            QueryPercentSupply(host, community, snmpVersion, readDate, totalCount, totalCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82443468), _dh.Toner, _dh.Color_Yellow, description, manufacturer, _deviceSerial, model)
            QueryPercentSupply(host, community, snmpVersion, readDate, totalCount, totalCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82443320), _dh.Toner, _dh.Color_Black, description, manufacturer, _deviceSerial, model)
            ' A single status query, passed _dh.Color_Cyan, with its own three keys; no other
            ' colour gets a status query in this routine.
            QueryStatusSupply(host, community, snmpVersion, readDate, totalCount, totalCount, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Toner, _dh.Color_Cyan, description, manufacturer, _deviceSerial, model)
            ' Both alert fields are overwritten for this host, as in the first routine.
            Alertas = GetDeviceAlerts(host, community, snmpVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, snmpVersion, model, _deviceName, _deviceSerial, totalCount)
            ' Output failures are logged without discarding the report lines. A WriteXMLData
            ' failure skips SaveInventoryReport.
            Try
                ' If WriteXMLData throws, the handler below logs it and the report lines already
                ' built stay in _reportLines.
                WriteXMLData(host, community, snmpVersion, manufacturer, description, model, readTime)
                SaveInventoryReport(_deviceName, _deviceSerial, readTime, manufacturer, description, model, emptyValue, value3, statusText, hexValue7, hexValue6, host, value2, fixedValue1, fixedValue2)
            Catch ex As Exception
                ' The same five-entry log block followed by GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException
            ' Catches SnmpException from any step before the inner Try, logs the host and message,
            ' and ends the call.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

End Class
