' Polls one device over SNMP with a single Get request listing 43 identifiers, then turns the
' reply into report lines, per-supply detail lines and saved records. QueryPrinterStatus10 clears
' the shared _reportLines and _detailLines lists, sends the request, reads reply values by integer
' position through late-bound property chains, and adds ten counter lines. Eight independent Try
' blocks follow, four tagged _dh.Toner and four _dh.Drum_Photoconductor. Each derives a percentage
' from a current/maximum pair, adds a detail line and calls SaveSupplyLevel, so one failure is
' logged without stopping the rest. Alerts, events, XML data and an inventory record come last,
' and failures there are recorded in _errorLog before GravaLogError is called.
Imports SnmpSharpNet

Imports System.Management
Imports System.Net.NetworkInformation

Partial Public Class GetData

    ''' <summary>
    ''' aDevice is parsed as the target address and is also passed on to the alert, event, XML and
    ''' inventory steps. aHosCommunity becomes the SNMP community, and aTypeSnmp selects the
    ''' protocol version. The method returns nothing. Its results are the entries appended to
    ''' _reportLines, _detailLines and _errorLog, the members DeviceHomolog, Alertas and Eventos,
    ''' and the SaveSupplyLevel, WriteXMLData and SaveInventoryReport calls.
    ''' </summary>
    Private Sub QueryPrinterStatus10(ByVal aDevice As String, ByVal aHosCommunity As String, ByVal aTypeSnmp As String, _
                               ByVal bLog As Boolean)
        ' Only SnmpException is caught at this level. Other exceptions raised outside the inner
        ' handlers leave the method and reach the caller. Examples are a conversion failure when a
        ' counter value is not numeric, or an index error in the configuration split.
        Try

            ' DeviceHomolog is a member of the class and is set on every call before any network
            ' work, so it holds this value even when the request later fails.
            DeviceHomolog = ResourceStrings.GetString(82437252)

            'These properties are pdu buildup and returned data  
            Dim lPackage As Object 'This will retrieve the actual returned Data

            ' The community text is wrapped in an OctetString. The AgentParameters built from it
            ' carry both the community and the protocol version chosen in the Select Case below.
            Dim ipAddressdata As New SnmpSharpNet.OctetString(aHosCommunity) 'Community
            Dim lParameters As New AgentParameters(ipAddressdata)

            ' DescricaoModelo and lUsage are fixed resource values read once. They are only used
            ' as the last two arguments to SaveInventoryReport.
            Dim DescricaoModelo As String = ResourceStrings.GetString(82443000)
            Dim lUsage As String = ResourceStrings.GetString(82437233)

            ' Two timestamps come from separate reads of the clock in different formats.
            ' strPrintDateTime goes into report lines, the XML data and the inventory record,
            ' while strDtHr goes into detail lines and SaveSupplyLevel. Because the clock is read
            ' twice, the two can disagree if the second read crosses a boundary of its format.
            Dim strPrintDateTime As String = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            Dim strDtHr As String = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))
            ' These three are filled only after the request returns. They then feed every report
            ' line, detail line and save call.
            Dim strDeviceState As String
            Dim cResult As String
            Dim cVersionSnmp As String

            ' Both lists are members of the class and are cleared at the start of every call, so
            ' afterwards they hold only this device's lines. A caller that needs the previous
            ' device's lines must read them before calling again.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The argument is upper-cased and trimmed before matching, so input differing only in
            ' letter case or surrounding spaces picks the same branch. With no Case Else, an
            ' unmatched value leaves lParameters at its default version and lPackage unset.
            ' lPackage is replaced by the reply from target.Request in every case.
            Select Case aTypeSnmp.ToUpper().Trim()
                ' Each branch pairs a version setting on lParameters with an empty packet object
                ' of the matching version.
                Case Is = ResourceStrings.GetString(82414588)
                    lParameters.Version = SnmpVersion.Ver1
                    lPackage = New SnmpV1Packet
                Case Is = ResourceStrings.GetString(82414568)
                    lParameters.Version = SnmpVersion.Ver2
                    lPackage = New SnmpV2Packet
                Case Is = ResourceStrings.GetString(82414564)
                    lParameters.Version = SnmpVersion.Ver3
                    lPackage = New SnmpV3Packet
            End Select

            ' SnmpSharpNet.IpAddress parses aDevice. The UdpTarget sends to UDP port 161 with a
            ' 2000 millisecond timeout and a retry count of 1.
            Dim ip As New SnmpSharpNet.IpAddress(aDevice)
            Dim target As New SnmpSharpNet.UdpTarget(ip, 161, 2000, 1)

            'Make Pdu request
            Dim pdu As New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            ' All 43 identifiers travel in one Get request. Values are later taken from the reply
            ' by integer positions 1 through 42, so any change to the order of these Add calls has
            ' to be kept in step with those positions.
            pdu.VbList.Add(ResourceStrings.GetString(82365051))
            pdu.VbList.Add(ResourceStrings.GetString(82392063))
            pdu.VbList.Add(ResourceStrings.GetString(82392030))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82397990))
            pdu.VbList.Add(ResourceStrings.GetString(82398015))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82401073))
            pdu.VbList.Add(ResourceStrings.GetString(82439184))
            pdu.VbList.Add(ResourceStrings.GetString(82365018))
            pdu.VbList.Add(ResourceStrings.GetString(82364969))
            pdu.VbList.Add(ResourceStrings.GetString(82364932))
            pdu.VbList.Add(ResourceStrings.GetString(82365395))
            pdu.VbList.Add(ResourceStrings.GetString(82365358))
            pdu.VbList.Add(ResourceStrings.GetString(82365308))
            pdu.VbList.Add(ResourceStrings.GetString(82365261))
            pdu.VbList.Add(ResourceStrings.GetString(82365210))
            pdu.VbList.Add(ResourceStrings.GetString(82365675))
            pdu.VbList.Add(ResourceStrings.GetString(82442369))
            pdu.VbList.Add(ResourceStrings.GetString(82442339))
            pdu.VbList.Add(ResourceStrings.GetString(82442309))
            pdu.VbList.Add(ResourceStrings.GetString(82442279))
            pdu.VbList.Add(ResourceStrings.GetString(82442745))
            pdu.VbList.Add(ResourceStrings.GetString(82442715))
            pdu.VbList.Add(ResourceStrings.GetString(82437954))
            pdu.VbList.Add(ResourceStrings.GetString(82437924))
            pdu.VbList.Add(ResourceStrings.GetString(82437894))
            pdu.VbList.Add(ResourceStrings.GetString(82442932))
            pdu.VbList.Add(ResourceStrings.GetString(82442902))
            pdu.VbList.Add(ResourceStrings.GetString(82442856))
            pdu.VbList.Add(ResourceStrings.GetString(82443206))
            pdu.VbList.Add(ResourceStrings.GetString(82443134))
            pdu.VbList.Add(ResourceStrings.GetString(82443088))
            pdu.VbList.Add(ResourceStrings.GetString(82443058))
            pdu.VbList.Add(ResourceStrings.GetString(82443498))
            pdu.VbList.Add(ResourceStrings.GetString(82443468))
            pdu.VbList.Add(ResourceStrings.GetString(82443438))
            pdu.VbList.Add(ResourceStrings.GetString(82443366))
            pdu.VbList.Add(ResourceStrings.GetString(82443320))
            pdu.VbList.Add(ResourceStrings.GetString(82443290))
            pdu.VbList.Add(ResourceStrings.GetString(82443730))
            pdu.VbList.Add(ResourceStrings.GetString(82443700))

            'Make SNMP request
            Try
                ' The request blocks until a reply arrives or the retries run out. Its return
                ' value replaces the packet created in the Select Case, and every later read works
                ' on this reply object.
                lPackage = target.Request(pdu, lParameters)
            Finally
                ' The Finally closes the target even when Request throws. Whatever Request throws
                ' therefore reaches the outer handlers with the socket already released.
                target.Close()
            End Try


            ' cVersionSnmp takes the same resource value that later becomes InstalationDate. It is
            ' passed only to WriteXMLData and SaveInventoryReport.
            cVersionSnmp = ResourceStrings.GetString(82364652)

            ' cResult is a fixed resource value, not something read from the reply. It appears in
            ' every SaveSupplyLevel call, in the key of every supply-block log entry, and in the
            ' XML and inventory calls.
            cResult = ResourceStrings.GetString(82360150)

            ' Each reply value is read through three nested late-bound CallByName property gets.
            ' The first reads a property of lPackage, the second reads an indexed property whose
            ' integer argument picks the entry by position, and the third reads a property of that
            ' entry, which is then converted with ToString. Position 1 becomes strDeviceState.
            ' That value is reused as strBinIndex and appears in every report and detail line.
            strDeviceState = CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' Positions 3 and 4 are kept as text and only go to SaveInventoryReport, in the
            ' thirteenth and eighth argument slots respectively.
            Dim strVersaoAplicacao1 As String = CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim strVersaoMecanica As String = CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' For positions 5 and 6, every occurrence of resource string 82412121 is removed
            ' before HexToString converts the text. Only the converted strings are kept, and they
            ' are used by SaveInventoryReport.
            Dim strSerieMapi As String = HexToString(CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim strNAC As String = HexToString(CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' Position 8 is split on ';', and its second part is split again on ','. Only
            ' strHDD(0) is used, as the seventh argument to SaveInventoryReport. If the first
            ' split yields a single part, strConfiguration(1) throws IndexOutOfRangeException.
            ' That is not an SnmpException, so it leaves the method before any report line is
            ' added.
            Dim strConfiguration() As String = CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString().Split(";"c)
            Dim strHDD() As String = strConfiguration(1).Split(","c)

            ' Assigning the ToString result to an Integer relies on implicit string-to-number
            ' conversion. Text such as "85" becomes 85, while empty or non-numeric text throws
            ' InvalidCastException, which the SnmpException handler does not catch. The same holds
            ' for the counters at positions 10 through 18 below.
            Dim tBateria As Integer = CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' Positions 10 to 17 come in pairs, read into tVAIntNTotal and tVAIntNMono for N from
            ' 1 to 4. Position 18 fills tVAInt5Total alone. These nine values plus tBateria each
            ' produce one report line.
            Dim tVAInt1Total As Integer = CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim tVAInt1Mono As Integer = CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            Dim tVAInt2Total As Integer = CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim tVAInt2Mono As Integer = CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            Dim tVAInt3Total As Integer = CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim tVAInt3Mono As Integer = CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            Dim tVAInt4Total As Integer = CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim tVAInt4Mono As Integer = CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            Dim tVAInt5Total As Integer = CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            Dim strTrayEntry_0 As String = CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString()


            ' Every report line has the same prefix: _deviceName, _deviceSerial, strPrintDateTime
            ' and strDeviceState, joined by resource string 82438990. After the prefix comes a
            ' label resource specific to the line, then the value converted with CStr. Ten lines
            ' are added in a fixed order: tBateria, then the total and mono counters for groups 1
            ' to 4, then tVAInt5Total.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + strPrintDateTime + ResourceStrings.GetString(82438990) + strDeviceState + ResourceStrings.GetString(82436922) + CStr(tBateria))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + strPrintDateTime + ResourceStrings.GetString(82438990) + strDeviceState + ResourceStrings.GetString(82443894) + CStr(tVAInt1Total))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + strPrintDateTime + ResourceStrings.GetString(82438990) + strDeviceState + ResourceStrings.GetString(82443870) + CStr(tVAInt1Mono))

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + strPrintDateTime + ResourceStrings.GetString(82438990) + strDeviceState + ResourceStrings.GetString(82380222) + CStr(tVAInt2Total))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + strPrintDateTime + ResourceStrings.GetString(82438990) + strDeviceState + ResourceStrings.GetString(82380196) + CStr(tVAInt2Mono))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + strPrintDateTime + ResourceStrings.GetString(82438990) + strDeviceState + ResourceStrings.GetString(82407848) + CStr(tVAInt3Total))

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + strPrintDateTime + ResourceStrings.GetString(82438990) + strDeviceState + ResourceStrings.GetString(82407824) + CStr(tVAInt3Mono))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + strPrintDateTime + ResourceStrings.GetString(82438990) + strDeviceState + ResourceStrings.GetString(82365624) + CStr(tVAInt4Total))

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + strPrintDateTime + ResourceStrings.GetString(82438990) + strDeviceState + ResourceStrings.GetString(82365601) + CStr(tVAInt4Mono))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + strPrintDateTime + ResourceStrings.GetString(82438990) + strDeviceState + ResourceStrings.GetString(82365579) + CStr(tVAInt5Total))


            ' ----------------------------------------
            ' Supplies
            ' ----------------------------------------

            Try
                ' The supply section runs inside a Try whose Catch is empty. Anything escaping the
                ' inner handlers, including an exception thrown by _logger.TraceLog itself, is
                ' discarded so the alert, event and persistence steps still run. The Toner*
                ' variables are declared once and shared by all eight blocks.
                Dim TonerDescription As String
                Dim TonerSerial As String
                Dim TonerPartNumber As String
                Dim TonerCMYColor As String
                Dim TonerType As String
                Dim TonerLevel As Integer
                Dim TonerReference As String
                Dim strBinIndex As String
                Dim InstalationDate As String

                ' Each block reassigns these variables one at a time. A block that fails partway
                ' therefore leaves a mix of its own values and those of the previous block, and
                ' its catch-block log messages show whatever is present at that moment.
                TonerDescription = String.Empty
                TonerSerial = String.Empty
                TonerPartNumber = String.Empty
                TonerCMYColor = String.Empty
                TonerType = String.Empty
                TonerLevel = 0

                ' TonerReference is the device serial and strBinIndex is the device state.
                ' InstalationDate is a fixed resource value. All three stay the same for every
                ' block.
                TonerReference = _deviceSerial
                strBinIndex = strDeviceState
                InstalationDate = ResourceStrings.GetString(82364652)

                ' Each toner block reads a description text, then a current and a maximum value.
                ' It derives a percentage, appends one detail line and calls SaveSupplyLevel. An
                ' exception anywhere in the block is caught by its own Catch so the remaining
                ' blocks still run, whether it comes from a short split, a non-numeric value or a
                ' zero maximum.
                Try
                    ' Toner is present
                    ' -----------------

                    Dim TonerDescriptionPartNumber() As String = CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19), ResourceStrings.GetString(82414521), CallType.Get).ToString().Trim().Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Split(";"c)

                    ' Position 19 was trimmed, had resource string 82364858 replaced by 82414314,
                    ' and was split on ';'. Part 0 is the description and part 1 the part number.
                    ' Without a ';' in the text, part 1 does not exist, and the
                    ' IndexOutOfRangeException is caught below after TonerDescription has already
                    ' been set.
                    TonerDescription = TonerDescriptionPartNumber(0)
                    TonerSerial = String.Empty
                    TonerPartNumber = TonerDescriptionPartNumber(1)
                    ' This block is tagged _dh.Toner and _dh.Color_Black. The next three repeat
                    ' the pattern with _dh.Color_Yellow, _dh.Color_Magenta and _dh.Color_Cyan.
                    TonerCMYColor = _dh.Toner
                    TonerType = _dh.Color_Black

                    ' The higher position (21) is the current amount and the lower one (20) is the
                    ' maximum. The other toner blocks follow this pattern with 24 over 23, 27 over
                    ' 26 and 30 over 29.
                    Dim CMYWordSize As Integer = CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 21), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                    Dim CMYWordMaxCapacity As Integer = CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 20), ResourceStrings.GetString(82414521), CallType.Get).ToString()


                    ' Using '/' on two Integers yields a Double, so the fraction is not truncated,
                    ' and CInt then rounds half to even. For example, 150 of 400 gives 0.375,
                    ' times 100 is 37.5, and CInt returns 38; 1 of 3 gives 33.33 and returns 33. A
                    ' maximum of 0 gives Infinity or NaN, on which CInt throws OverflowException,
                    ' logged by the Catch. Values are not clamped, so a current above the maximum
                    ' yields more than 100.
                    TonerLevel = CInt((CMYWordSize / CMYWordMaxCapacity) * 100)

                    ' The detail line has eleven fields joined by resource string 82438990. They
                    ' are: name, serial, strDtHr, device state, a counter, description, part
                    ' number, an empty serial, the supply tag, the percentage and the colour tag.
                    ' The counter field is tBateria in this block and in the black drum block, and
                    ' tVAInt1Mono in the other six.
                    _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _
                            TonerReference + ResourceStrings.GetString(82438990) + _
                            strDtHr + ResourceStrings.GetString(82438990) + _
                            strBinIndex + ResourceStrings.GetString(82438990) + _
                            CStr(tBateria) + ResourceStrings.GetString(82438990) + _
                            TonerDescription + ResourceStrings.GetString(82438990) + _
                            TonerPartNumber + ResourceStrings.GetString(82438990) + _
                            TonerSerial + ResourceStrings.GetString(82438990) + _
                            TonerCMYColor + ResourceStrings.GetString(82438990) + _
                            CStr(TonerLevel) + ResourceStrings.GetString(82438990) + _
                            TonerType)

                    ' SaveSupplyLevel receives the detail-line values plus cResult and
                    ' InstalationDate. It runs after the line is added, so if it throws, the
                    ' detail line stays in _detailLines while the exception is still caught below.
                    SaveSupplyLevel(_deviceName, TonerReference, strDtHr, cResult, InstalationDate, strBinIndex, TonerCMYColor, TonerType, TonerDescription, tBateria, TonerPartNumber, TonerLevel)

                Catch ex As Exception
                    ' The three TraceLog calls share one key built from cResult and strBinIndex.
                    ' The first message carries the description and colour tag, the second repeats
                    ' cResult and strBinIndex, and the third is the exception message.
                    _logger.TraceLog(ResourceStrings.GetString(82438982) + cResult + ResourceStrings.GetString(82413855) + strBinIndex, ResourceStrings.GetString(82438937) + TonerDescription + ResourceStrings.GetString(82414465) + TonerType)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) + cResult + ResourceStrings.GetString(82413855) + strBinIndex, ResourceStrings.GetString(82439418) + cResult + ResourceStrings.GetString(82414465) + strBinIndex)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) + cResult + ResourceStrings.GetString(82413855) + strBinIndex, ex.Message)
                End Try

                ' ----------------------------------------
                ' End Toner
                ' ----------------------------------------


                Try
                    ' Toner is present
                    ' -----------------

                    Dim TonerDescriptionPartNumber() As String = CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 22), ResourceStrings.GetString(82414521), CallType.Get).ToString().Trim().Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Split(";"c)

                    ' Same pattern as the block above, using position 22 for the text and 24 over
                    ' 23 for the level, tagged _dh.Color_Yellow.
                    TonerDescription = TonerDescriptionPartNumber(0)
                    TonerSerial = String.Empty
                    TonerPartNumber = TonerDescriptionPartNumber(1)
                    TonerCMYColor = _dh.Toner
                    TonerType = _dh.Color_Yellow

                    Dim CMYWordSize As Integer = CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 24), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                    Dim CMYWordMaxCapacity As Integer = CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 23), ResourceStrings.GetString(82414521), CallType.Get).ToString()


                    ' A current value of 0 gives 0. A reading of 130 against a maximum of 100
                    ' gives 130, since nothing limits the ratio.
                    TonerLevel = CInt((CMYWordSize / CMYWordMaxCapacity) * 100)

                    ' The counter field here is tVAInt1Mono rather than tBateria, and the same
                    ' value is passed to SaveSupplyLevel below.
                    _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _
                            TonerReference + ResourceStrings.GetString(82438990) + _
                            strDtHr + ResourceStrings.GetString(82438990) + _
                            strBinIndex + ResourceStrings.GetString(82438990) + _
                            CStr(tVAInt1Mono) + ResourceStrings.GetString(82438990) + _
                            TonerDescription + ResourceStrings.GetString(82438990) + _
                            TonerPartNumber + ResourceStrings.GetString(82438990) + _
                            TonerSerial + ResourceStrings.GetString(82438990) + _
                            TonerCMYColor + ResourceStrings.GetString(82438990) + _
                            CStr(TonerLevel) + ResourceStrings.GetString(82438990) + _
                            TonerType)

                    SaveSupplyLevel(_deviceName, TonerReference, strDtHr, cResult, InstalationDate, strBinIndex, TonerCMYColor, TonerType, TonerDescription, tVAInt1Mono, TonerPartNumber, TonerLevel)


                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) + cResult + ResourceStrings.GetString(82413855) + strBinIndex, ResourceStrings.GetString(82438937) + TonerDescription + ResourceStrings.GetString(82414465) + TonerType)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) + cResult + ResourceStrings.GetString(82413855) + strBinIndex, ResourceStrings.GetString(82439418) + cResult + ResourceStrings.GetString(82414465) + strBinIndex)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) + cResult + ResourceStrings.GetString(82413855) + strBinIndex, ex.Message)
                End Try

                ' ----------------------------------------
                ' End Toner
                ' ----------------------------------------


                Try
                    ' Toner is present
                    ' -----------------

                    Dim TonerDescriptionPartNumber() As String = CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 25), ResourceStrings.GetString(82414521), CallType.Get).ToString().Trim().Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Split(";"c)

                    ' Magenta toner uses position 25 for the text and 27 over 26 for the level,
                    ' with the same two-part ';' requirement.
                    TonerDescription = TonerDescriptionPartNumber(0)
                    TonerSerial = String.Empty
                    TonerPartNumber = TonerDescriptionPartNumber(1)
                    TonerCMYColor = _dh.Toner
                    TonerType = _dh.Color_Magenta

                    Dim CMYWordSize As Integer = CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 27), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                    Dim CMYWordMaxCapacity As Integer = CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 26), ResourceStrings.GetString(82414521), CallType.Get).ToString()


                    TonerLevel = CInt((CMYWordSize / CMYWordMaxCapacity) * 100)

                    _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _
                            TonerReference + ResourceStrings.GetString(82438990) + _
                            strDtHr + ResourceStrings.GetString(82438990) + _
                            strBinIndex + ResourceStrings.GetString(82438990) + _
                            CStr(tVAInt1Mono) + ResourceStrings.GetString(82438990) + _
                            TonerDescription + ResourceStrings.GetString(82438990) + _
                            TonerPartNumber + ResourceStrings.GetString(82438990) + _
                            TonerSerial + ResourceStrings.GetString(82438990) + _
                            TonerCMYColor + ResourceStrings.GetString(82438990) + _
                            CStr(TonerLevel) + ResourceStrings.GetString(82438990) + _
                            TonerType)

                    SaveSupplyLevel(_deviceName, TonerReference, strDtHr, cResult, InstalationDate, strBinIndex, TonerCMYColor, TonerType, TonerDescription, tVAInt1Mono, TonerPartNumber, TonerLevel)


                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) + cResult + ResourceStrings.GetString(82413855) + strBinIndex, ResourceStrings.GetString(82438937) + TonerDescription + ResourceStrings.GetString(82414465) + TonerType)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) + cResult + ResourceStrings.GetString(82413855) + strBinIndex, ResourceStrings.GetString(82439418) + cResult + ResourceStrings.GetString(82414465) + strBinIndex)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) + cResult + ResourceStrings.GetString(82413855) + strBinIndex, ex.Message)
                End Try

                ' ----------------------------------------
                ' End Toner
                ' ----------------------------------------


                Try
                    ' Toner is present
                    ' -----------------

                    Dim TonerDescriptionPartNumber() As String = CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 28), ResourceStrings.GetString(82414521), CallType.Get).ToString().Trim().Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Split(";"c)

                    ' Cyan toner uses position 28 for the text and 30 over 29 for the level.
                    TonerDescription = TonerDescriptionPartNumber(0)
                    TonerSerial = String.Empty
                    TonerPartNumber = TonerDescriptionPartNumber(1)
                    TonerCMYColor = _dh.Toner
                    TonerType = _dh.Color_Cyan

                    Dim CMYWordSize As Integer = CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 30), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                    Dim CMYWordMaxCapacity As Integer = CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 29), ResourceStrings.GetString(82414521), CallType.Get).ToString()


                    TonerLevel = CInt((CMYWordSize / CMYWordMaxCapacity) * 100)

                    _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _
                            TonerReference + ResourceStrings.GetString(82438990) + _
                            strDtHr + ResourceStrings.GetString(82438990) + _
                            strBinIndex + ResourceStrings.GetString(82438990) + _
                            CStr(tVAInt1Mono) + ResourceStrings.GetString(82438990) + _
                            TonerDescription + ResourceStrings.GetString(82438990) + _
                            TonerPartNumber + ResourceStrings.GetString(82438990) + _
                            TonerSerial + ResourceStrings.GetString(82438990) + _
                            TonerCMYColor + ResourceStrings.GetString(82438990) + _
                            CStr(TonerLevel) + ResourceStrings.GetString(82438990) + _
                            TonerType)

                    SaveSupplyLevel(_deviceName, TonerReference, strDtHr, cResult, InstalationDate, strBinIndex, TonerCMYColor, TonerType, TonerDescription, tVAInt1Mono, TonerPartNumber, TonerLevel)

                Catch ex As Exception
                    ' If position 28 cannot be read at all, TonerDescription still holds the
                    ' magenta description, and that is what this log entry shows.
                    _logger.TraceLog(ResourceStrings.GetString(82438982) + cResult + ResourceStrings.GetString(82413855) + strBinIndex, ResourceStrings.GetString(82438937) + TonerDescription + ResourceStrings.GetString(82414465) + TonerType)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) + cResult + ResourceStrings.GetString(82413855) + strBinIndex, ResourceStrings.GetString(82439418) + cResult + ResourceStrings.GetString(82414465) + strBinIndex)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) + cResult + ResourceStrings.GetString(82413855) + strBinIndex, ex.Message)
                End Try

                ' ----------------------------------------
                ' End Toner
                ' ----------------------------------------


                ' ----------------------------------------
                ' PRINT UNIT
                ' ----------------------------------------

                Try
                    ' The drum blocks take their position text whole as the description, without
                    ' the replace and split. They cannot fail on a missing ';', and they leave the
                    ' part number empty. They are tagged _dh.Drum_Photoconductor with black,
                    ' yellow, magenta and cyan colour tags in turn.
                    TonerDescription = CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 31), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                    TonerSerial = String.Empty
                    TonerPartNumber = String.Empty
                    TonerCMYColor = _dh.Drum_Photoconductor
                    TonerType = _dh.Color_Black

                    ' The level is computed inline from position 33 over position 32, each
                    ' converted explicitly with CInt before dividing. Non-numeric text throws
                    ' InvalidCastException, and a zero maximum makes the outer CInt throw
                    ' OverflowException; both are caught below. For instance, 2500 of 10000 gives
                    ' 0.25 and a level of 25.
                    TonerLevel = CInt((CInt(CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 33), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 32), ResourceStrings.GetString(82414521), CallType.Get).ToString())) * 100)

                    ' The counter field is tBateria here, matching the black toner block, and
                    ' SaveSupplyLevel receives the same value.
                    _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _
                            TonerReference + ResourceStrings.GetString(82438990) + _
                            strDtHr + ResourceStrings.GetString(82438990) + _
                            strBinIndex + ResourceStrings.GetString(82438990) + _
                            CStr(tBateria) + ResourceStrings.GetString(82438990) + _
                            TonerDescription + ResourceStrings.GetString(82438990) + _
                            TonerPartNumber + ResourceStrings.GetString(82438990) + _
                            TonerSerial + ResourceStrings.GetString(82438990) + _
                            TonerCMYColor + ResourceStrings.GetString(82438990) + _
                            CStr(TonerLevel) + ResourceStrings.GetString(82438990) + _
                            TonerType)

                    SaveSupplyLevel(_deviceName, TonerReference, strDtHr, cResult, InstalationDate, strBinIndex, TonerCMYColor, TonerType, TonerDescription, tBateria, TonerPartNumber, TonerLevel)

                Catch ex As Exception
                    ' If position 31 cannot be read, TonerDescription and TonerPartNumber still
                    ' hold the cyan toner values when this entry is logged.
                    _logger.TraceLog(ResourceStrings.GetString(82438982) + cResult + ResourceStrings.GetString(82413855) + strBinIndex, ResourceStrings.GetString(82438937) + TonerDescription + ResourceStrings.GetString(82414465) + TonerType)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) + cResult + ResourceStrings.GetString(82413855) + strBinIndex, ResourceStrings.GetString(82439418) + cResult + ResourceStrings.GetString(82414465) + strBinIndex)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) + cResult + ResourceStrings.GetString(82413855) + strBinIndex, ex.Message)
                End Try


                ' ----------------------------------------
                ' PRINT UNIT
                ' ----------------------------------------

                Try
                    ' Yellow drum uses position 34 for the text and 36 over 35 for the level.
                    TonerDescription = CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 34), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                    TonerSerial = String.Empty
                    TonerPartNumber = String.Empty
                    TonerCMYColor = _dh.Drum_Photoconductor
                    TonerType = _dh.Color_Yellow

                    TonerLevel = CInt((CInt(CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 36), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 35), ResourceStrings.GetString(82414521), CallType.Get).ToString())) * 100)

                    _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _
                            TonerReference + ResourceStrings.GetString(82438990) + _
                            strDtHr + ResourceStrings.GetString(82438990) + _
                            strBinIndex + ResourceStrings.GetString(82438990) + _
                            CStr(tVAInt1Mono) + ResourceStrings.GetString(82438990) + _
                            TonerDescription + ResourceStrings.GetString(82438990) + _
                            TonerPartNumber + ResourceStrings.GetString(82438990) + _
                            TonerSerial + ResourceStrings.GetString(82438990) + _
                            TonerCMYColor + ResourceStrings.GetString(82438990) + _
                            CStr(TonerLevel) + ResourceStrings.GetString(82438990) + _
                            TonerType)

                    SaveSupplyLevel(_deviceName, TonerReference, strDtHr, cResult, InstalationDate, strBinIndex, TonerCMYColor, TonerType, TonerDescription, tVAInt1Mono, TonerPartNumber, TonerLevel)

                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) + cResult + ResourceStrings.GetString(82413855) + strBinIndex, ResourceStrings.GetString(82438937) + TonerDescription + ResourceStrings.GetString(82414465) + TonerType)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) + cResult + ResourceStrings.GetString(82413855) + strBinIndex, ResourceStrings.GetString(82439418) + cResult + ResourceStrings.GetString(82414465) + strBinIndex)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) + cResult + ResourceStrings.GetString(82413855) + strBinIndex, ex.Message)
                End Try

                ' ----------------------------------------
                ' PRINT UNIT
                ' ----------------------------------------

                Try
                    ' Magenta drum uses position 37 for the text and 39 over 38 for the level.
                    TonerDescription = CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 37), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                    TonerSerial = String.Empty
                    TonerPartNumber = String.Empty
                    TonerCMYColor = _dh.Drum_Photoconductor
                    TonerType = _dh.Color_Magenta

                    TonerLevel = CInt((CInt(CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 39), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 38), ResourceStrings.GetString(82414521), CallType.Get).ToString())) * 100)

                    _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _
                            TonerReference + ResourceStrings.GetString(82438990) + _
                            strDtHr + ResourceStrings.GetString(82438990) + _
                            strBinIndex + ResourceStrings.GetString(82438990) + _
                            CStr(tVAInt1Mono) + ResourceStrings.GetString(82438990) + _
                            TonerDescription + ResourceStrings.GetString(82438990) + _
                            TonerPartNumber + ResourceStrings.GetString(82438990) + _
                            TonerSerial + ResourceStrings.GetString(82438990) + _
                            TonerCMYColor + ResourceStrings.GetString(82438990) + _
                            CStr(TonerLevel) + ResourceStrings.GetString(82438990) + _
                            TonerType)

                    SaveSupplyLevel(_deviceName, TonerReference, strDtHr, cResult, InstalationDate, strBinIndex, TonerCMYColor, TonerType, TonerDescription, tVAInt1Mono, TonerPartNumber, TonerLevel)

                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) + cResult + ResourceStrings.GetString(82413855) + strBinIndex, ResourceStrings.GetString(82438937) + TonerDescription + ResourceStrings.GetString(82414465) + TonerType)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) + cResult + ResourceStrings.GetString(82413855) + strBinIndex, ResourceStrings.GetString(82439418) + cResult + ResourceStrings.GetString(82414465) + strBinIndex)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) + cResult + ResourceStrings.GetString(82413855) + strBinIndex, ex.Message)
                End Try

                ' ----------------------------------------
                ' PRINT UNIT
                ' ----------------------------------------

                Try
                    ' Cyan drum uses position 40 for the text and 42 over 41 for the level.
                    ' Position 42 is the highest position read from the reply.
                    TonerDescription = CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 40), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                    TonerSerial = String.Empty
                    TonerPartNumber = String.Empty
                    TonerCMYColor = _dh.Drum_Photoconductor
                    TonerType = _dh.Color_Cyan

                    TonerLevel = CInt((CInt(CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 42), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(lPackage, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 41), ResourceStrings.GetString(82414521), CallType.Get).ToString())) * 100)

                    _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _
                            TonerReference + ResourceStrings.GetString(82438990) + _
                            strDtHr + ResourceStrings.GetString(82438990) + _
                            strBinIndex + ResourceStrings.GetString(82438990) + _
                            CStr(tVAInt1Mono) + ResourceStrings.GetString(82438990) + _
                            TonerDescription + ResourceStrings.GetString(82438990) + _
                            TonerPartNumber + ResourceStrings.GetString(82438990) + _
                            TonerSerial + ResourceStrings.GetString(82438990) + _
                            TonerCMYColor + ResourceStrings.GetString(82438990) + _
                            CStr(TonerLevel) + ResourceStrings.GetString(82438990) + _
                            TonerType)

                    SaveSupplyLevel(_deviceName, TonerReference, strDtHr, cResult, InstalationDate, strBinIndex, TonerCMYColor, TonerType, TonerDescription, tVAInt1Mono, TonerPartNumber, TonerLevel)

                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) + cResult + ResourceStrings.GetString(82413855) + strBinIndex, ResourceStrings.GetString(82438937) + TonerDescription + ResourceStrings.GetString(82414465) + TonerType)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) + cResult + ResourceStrings.GetString(82413855) + strBinIndex, ResourceStrings.GetString(82439418) + cResult + ResourceStrings.GetString(82414465) + strBinIndex)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) + cResult + ResourceStrings.GetString(82413855) + strBinIndex, ex.Message)
                End Try

            Catch
            End Try

            ' Alerts are collected after the supply section no matter how many supply blocks
            ' failed. The result is stored in the Alertas member. This call sits outside every
            ' inner handler, so a non-SNMP exception from it leaves the method.
            Alertas = GetDeviceAlerts(aDevice, aHosCommunity, aTypeSnmp)

            ' The event call gets the same address, community and version text, plus the state,
            ' name, serial and tBateria read above. Its result is stored in Eventos.
            Eventos = _deviceEvents.GetDeviceAlerts(aDevice, aHosCommunity, aTypeSnmp, strDeviceState, _deviceName, _deviceSerial, tBateria)

            ' This handler catches any exception from the two persistence calls, so a failure here
            ' is logged instead of reaching the outer SnmpException handler.
            Try

                ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped and only
                ' the error entries are recorded.
                WriteXMLData(aDevice, aHosCommunity, aTypeSnmp, cVersionSnmp, cResult, strDeviceState, strPrintDateTime)

                ' The inventory record gets strHDD(0), the texts from positions 3 and 4, the
                ' converted values from positions 5 and 6, aDevice, and an empty string as the
                ' ninth argument.
                SaveInventoryReport(_deviceName, _deviceSerial, strPrintDateTime, cVersionSnmp, cResult, strDeviceState, strHDD(0), strVersaoMecanica, String.Empty, strSerieMapi, strNAC, aDevice, strVersaoAplicacao1, DescricaoModelo, lUsage)

            Catch ex As Exception
                ' The block is framed by the same border entry at its start and end. Its middle
                ' entries begin with the current time in the strPrintDateTime format, followed by
                ' a fixed message and then the exception message.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError is called right after the entries are appended, once per failure.
                GravaLogError()
            End Try


        Catch ex As SnmpException
            ' An SnmpException raised anywhere outside the inner handlers lands here. The entries
            ' record a fixed message, aDevice and the exception message. Because both report lists
            ' were cleared at the start, a failed request leaves them empty for this device.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82365114))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + aDevice)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

End Class
