' Polls one printer over SNMP and turns the answers into report lines, detail lines and saved
' records for the surrounding class. A single Get request carries nineteen variable bindings, and
' the reply is read back by position through late-bound CallByName calls, which is why Option
' Strict is off; the index of each read must match the order in which the bindings were added.
' Further integer readings come from separate QueryValueInt calls. The method first clears the
' shared _reportLines and _detailLines collections and then fills them. It saves supply levels per
' cartridge, gathers alerts and events into class fields, and finally writes the XML data and
' inventory report, with failures in each stage appended to _errorLog and flushed by
' GravaLogError.
Option Strict Off
Option Explicit On

Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' The three strings are passed unchanged to every follow-up query, so QueryValueInt,
    ''' GetDeviceAlerts and WriteXMLData address the same agent with the same community and version.
    ''' Only SnmpException is caught at this outer level. Any other exception raised outside the
    ''' three inner Try blocks, such as a failed CInt conversion of a counter, leaves the method and
    ''' reaches the caller.
    ''' </summary>
    Private Sub QueryPrinterStatus5(ByVal host As String, ByVal community As String, ByVal versionText As String, ByVal verbose As Boolean)
        Try
            Dim deviceId As String
            ' Declared as Object so the reply can be read with CallByName whatever packet class
            ' Request returns; this late binding needs Option Strict Off.
            Dim packet As Object
            Dim pdu As Pdu
            ' counter8 and counter10 are used in the supply block as well as in the report, while
            ' counter9 further down is only reported.
            Dim counter8 As Integer
            Dim counter10 As Integer
            ' Sixteen readings are consumed in pairs, and each pair yields one difference.
            Dim reading1, reading2, reading3, reading4, reading5, reading6, reading7, reading8, reading9, reading10, reading11, reading12, reading13, reading14, reading15, reading16 As Integer

            Dim communityText As New OctetString(community)
            Dim agentParams As New AgentParameters(communityText)
            ' infoText1 and infoText2 are read once here and used only as the last two arguments
            ' of SaveInventoryReport.
            Dim infoText1 As String = ResourceStrings.GetString(82443000)
            Dim infoText2 As String = ResourceStrings.GetString(82437233)
            ' Both stamps are taken once, before any network traffic, so every report and detail
            ' line from this poll shares the same timeStamp even though the queries take time.
            ' dateStamp uses a different format and goes only to SaveSupplyLevel.
            Dim timeStamp As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim dateStamp As String = Format(Date.Now, ResourceStrings.GetString(82413824))
            Dim value0 As String
            Dim tagText As String
            Dim statusText As String
            Dim statusCode As String

            ' Both lists are class-level state. Clearing them here means that after the call they
            ' hold only this device's lines, and lines from a previous poll are dropped even if
            ' this poll fails early.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The input is upper-cased and trimmed before the comparison, so the resource values
            ' must be in that form to match. If no case matches, neither the version nor packet is
            ' set here, and the request goes out with whatever version AgentParameters already
            ' holds.
            Select Case versionText.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet
            End Select

            Dim address As New IpAddress(host)
            ' The arguments are agent port 161, a 2000 millisecond timeout and one retry, in the
            ' order SnmpSharpNet's UdpTarget constructor takes them.
            Dim target As New UdpTarget(address, 161, 2000, 1)

            ' One Get PDU carries all nineteen bindings, so a single round trip returns every
            ' value that the positional reads below need.
            pdu = New Pdu(PduType.Get)

            ' Order matters here: the binding added first is read back as index 0, the next as
            ' index 1, and so on up to index 18. Inserting or removing a binding shifts every
            ' later index in the CallByName reads.
            pdu.VbList.Add(ResourceStrings.GetString(82386066))
            pdu.VbList.Add(ResourceStrings.GetString(82439233))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82331539))
            pdu.VbList.Add(ResourceStrings.GetString(82331496))
            pdu.VbList.Add(ResourceStrings.GetString(82397990))
            pdu.VbList.Add(ResourceStrings.GetString(82398015))
            pdu.VbList.Add(ResourceStrings.GetString(82439498))
            pdu.VbList.Add(ResourceStrings.GetString(82331421))
            pdu.VbList.Add(ResourceStrings.GetString(82335991))
            pdu.VbList.Add(ResourceStrings.GetString(82442369))
            pdu.VbList.Add(ResourceStrings.GetString(82442309))
            pdu.VbList.Add(ResourceStrings.GetString(82442279))
            pdu.VbList.Add(ResourceStrings.GetString(82442715))
            pdu.VbList.Add(ResourceStrings.GetString(82437954))
            pdu.VbList.Add(ResourceStrings.GetString(82437894))
            pdu.VbList.Add(ResourceStrings.GetString(82442932))
            pdu.VbList.Add(ResourceStrings.GetString(82442856))

            ' Request returns the reply packet, which replaces the object assigned in the version
            ' switch. If Request throws, everything below is skipped.
            Try
                packet = target.Request(pdu, agentParams)
            Finally
                ' The Finally closes the UDP target whether or not Request throws, so a failed
                ' poll does not leave it open.
                target.Close()
            End Try

            ' Each read walks three members by name: a member of the packet, an indexed member
            ' taken at the given position, and a member of that item, which is then converted with
            ' ToString. Index 0 becomes value0, which is later passed to SaveSupplyLevel,
            ' WriteXMLData and SaveInventoryReport.
            value0 = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' tagText is a fixed resource value that travels with value0 to every save call and to
            ' WriteXMLData.
            tagText = ResourceStrings.GetString(82433320)

            ' Indexes 1 and 2 are only stored here and passed on to SaveInventoryReport.
            Dim value1 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim value2 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString

            statusText = String.Empty
            ' Index 3 is compared as text, not as a number, so the agent's ToString output must
            ' equal a case value exactly.
            statusCode = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' A code that matches no case leaves statusText empty, and it is passed on empty to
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

            ' Index 4 is the deviceId that appears in every report line, detail line and save call
            ' below, and it is also passed to the event query.
            deviceId = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Index 5 goes only to SaveInventoryReport.
            Dim value5 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' The separator string is stripped from the raw text before HexToString runs, so the
            ' converter receives an unbroken run of characters. Index 7 on the next line gets the
            ' same treatment.
            Dim hexText6 As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim hexText7 As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' CInt throws if the value is not numeric or lies outside Integer range. These three
            ' conversions sit outside the inner Try blocks, so such a failure leaves the method
            ' before any report line is written.
            counter8 = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim counter9 As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            counter10 = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' Each report line is the device name, serial, timestamp and deviceId joined by the
            ' same separator, followed by a label string and the value. counter8, counter9 and
            ' counter10 each get one line, and these lines are written before the readings block
            ' so they survive a failure there.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & counter8)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443894) & counter9)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443870) & counter10)

            ' Every reading is fetched before any line is added. If one query fails, this block
            ' adds none of its lines and the failure is written to the error log. Either all
            ' seventeen lines appear or none do.
            Try
                ' The readings come from separate QueryValueInt calls, each given the same host,
                ' community and version as the main request.
                reading1 = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82336593))
                reading2 = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82336552))
                ' The difference is the first reading minus the second: for reading1 = 1500 and
                ' reading2 = 400, diff1 is 1100. Integer overflow raises OverflowException, which
                ' this block's Catch handles like a failed query.
                Dim diff1 As Integer = reading1 - reading2

                reading3 = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82336515))
                reading4 = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82336986))
                Dim diff2 As Integer = reading3 - reading4

                reading5 = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82336949))
                reading6 = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82336908))
                Dim diff3 As Integer = reading5 - reading6

                reading7 = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82336871))
                reading8 = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82336830))
                Dim diff4 As Integer = reading7 - reading8

                reading9 = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82336777))
                reading10 = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82337248))
                Dim diff5 As Integer = reading9 - reading10

                reading11 = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82337211))
                reading12 = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82337170))
                Dim diff6 As Integer = reading11 - reading12

                reading13 = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82337133))
                reading14 = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82337092))
                Dim diff7 As Integer = reading13 - reading14

                reading15 = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82337055))
                reading16 = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82337526))
                Dim diff8 As Integer = reading15 - reading16

                ' This value is fetched last so that it, too, is in hand before any of the block's
                ' lines are added.
                Dim extraReading As Integer = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82334363))

                ' Each group is written in the order first reading, difference, second reading,
                ' with a separate label string for each of the three lines.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380239) & reading1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380222) & diff1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380196) & reading2)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82379870) & reading3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380173) & diff2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380147) & reading4)


                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82392937) & reading5)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82330673) & diff3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82330663) & reading6)


                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82337453) & reading7)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82337413) & diff4)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82337436) & reading8)


                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82349351) & reading9)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82330775) & diff5)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82330749) & reading10)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82395569) & reading11)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82330722) & diff6)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82330696) & reading12)


                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82337387) & reading13)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82337343) & diff7)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82337360) & reading14)


                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82401323) & reading15)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82337285) & diff8)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82337307) & reading16)


                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437485) & extraReading)

            Catch ex As Exception
                ' The error entry is bracketed by the same marker line before and after it, with
                ' the host and the exception message each prefixed by a fresh timestamp. The later
                ' Catch blocks follow this layout and add one context line after the opening
                ' marker.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
                _errorLog.Add(Format(DateTime.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message())
                _errorLog.Add(ResourceStrings.GetString(82438662))

                ' GravaLogError is called only after the entries are appended, so it sees this
                ' failure.
                GravaLogError()
            End Try

            Try
                ' Unlike the readings block, this one writes as it goes. If a later cartridge
                ' fails, the detail lines and saves already made for earlier ones remain.
                Dim supplyName, serialDoc As String
                Dim extraText, supplyType As String
                Dim level As Integer
                Dim colorName As String

                supplyName = String.Empty
                ' serialDoc and supplyType come from _dh and stay fixed for the four cartridges.
                ' The waste entry puts _dh.Waste_Ink in the type column instead of supplyType.
                serialDoc = CStr(_dh.Spl_Serial_Doc)
                extraText = String.Empty
                supplyType = _dh.Ink_Cartridge
                level = 0
                colorName = String.Empty

                'Cartucho PRETO

                supplyName = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                ' The cartridges use binding pairs 11 and 12, 13 and 14, 15 and 16, and 17 and 18.
                ' The first of each pair gives the name, with every separator string removed so
                ' that the name cannot add fields to the separator-joined detail line. The second
                ' gives the level through CInt.
                level = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                colorName = _dh.Color_Black
                extraText = String.Empty
                ' Each detail line has eleven separator-joined fields: name, serial, timestamp,
                ' deviceId, counter8, supply name, serialDoc, extraText (always empty here), type,
                ' level and colour.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & counter8 & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & extraText & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & level & ResourceStrings.GetString(82438990) & colorName)
                ' The black cartridge passes counter8 to SaveSupplyLevel.
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, value0, tagText, deviceId, _dh.Ink_Cartridge, _dh.Color_Black, supplyName, counter8, serialDoc, level)

                'Cartucho CIANO

                supplyName = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                level = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                colorName = _dh.Color_Cyan
                extraText = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & counter8 & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & extraText & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & level & ResourceStrings.GetString(82438990) & colorName)
                ' The cyan, magenta and yellow saves pass counter10, while their detail lines
                ' still show counter8.
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, value0, tagText, deviceId, _dh.Ink_Cartridge, _dh.Color_Cyan, supplyName, counter10, serialDoc, level)

                'Cartucho MAGENTA

                supplyName = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                level = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                colorName = _dh.Color_Magenta
                extraText = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & counter8 & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & extraText & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & level & ResourceStrings.GetString(82438990) & colorName)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, value0, tagText, deviceId, _dh.Ink_Cartridge, _dh.Color_Magenta, supplyName, counter10, serialDoc, level)

                'Cartucho AMARELO

                supplyName = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                level = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                colorName = _dh.Color_Yellow
                extraText = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & counter8 & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & extraText & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & level & ResourceStrings.GetString(82438990) & colorName)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, value0, tagText, deviceId, _dh.Ink_Cartridge, _dh.Color_Yellow, supplyName, counter10, serialDoc, level)

                'Reservatório Residual

                supplyName = _dh.Waste_Ink
                ' The waste level is queried separately instead of being read from the main reply,
                ' and its name and colour are fixed values from _dh.
                level = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82336463))
                colorName = _dh.Color_Na
                extraText = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & counter8 & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & extraText & ResourceStrings.GetString(82438990) & _dh.Waste_Ink & ResourceStrings.GetString(82438990) & level & ResourceStrings.GetString(82438990) & colorName)
                ' The waste entry passes counter8 to SaveSupplyLevel, as the black cartridge does.
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, value0, tagText, deviceId, _dh.Waste_Ink, _dh.Color_Na, supplyName, counter8, serialDoc, level)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' This extra line after the opening marker records which stage failed.
                _errorLog.Add(Format(DateTime.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(DateTime.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
                _errorLog.Add(Format(DateTime.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message())
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

            ' This call and the next lie outside any inner Try, so only an SnmpException from them
            ' is caught, by the outer handler. Their results go into the class fields Alertas and
            ' Eventos.
            Alertas = Me.GetDeviceAlerts(host, community, versionText)

            ' The event query also receives deviceId, the name, the serial and counter8 along with
            ' the connection settings.
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, versionText, deviceId, _deviceName, _deviceSerial, counter8)

            Try
                ' The XML is written before the status report. If WriteXMLData throws,
                ' SaveInventoryReport is skipped and the failure is logged.
                WriteXMLData(host, community, versionText, tagText, value0, deviceId, timeStamp)
                ' SaveInventoryReport receives the mapped statusText, which may be empty, both
                ' hex-converted strings, the host, and the two info strings fetched at the start.
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, tagText, value0, deviceId, value5, value2, statusText, hexText6, hexText7, host, value1, infoText1, infoText2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
                _errorLog.Add(Format(DateTime.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message())
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' Only an SnmpException thrown outside the three inner blocks reaches here, for
            ' example from the main Request, because the inner blocks catch every exception
            ' themselves. Lines already added to the lists stay in place.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(DateTime.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(DateTime.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message())
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()
        End Try
    End Sub

End Class
