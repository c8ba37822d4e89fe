' Gathers one printer's SNMP readings into a report for one of three device kinds: a toner device
' with a status lookup, a mono device, and a colour device whose counter set depends on the device
' name. Each collector first clears the shared _reportLines list, reads text through
' QueryValueText and integers through QueryValueInt, and appends one line per counter built from
' _deviceName, _deviceSerial, a timestamp and sysName. It then passes supply readings to the
' ReadSnmpSample family, writes XML and an inventory record inside an inner handler, and finally
' fills Alertas and Eventos. All three share _reportLines, _errorLog, _deviceName, _deviceSerial
' and _dh, so a call replaces the lines left by any earlier collection.
Imports SnmpSharpNet
Imports TorneRo.Resources.Library

Partial Public Class GetData

    ''' <summary>
    ''' Runs in a fixed order: identity and status text, integer counters, report lines, five supply
    ''' samples, saving, then alerts. An SnmpException from any query outside the inner handler
    ''' skips every later step and goes to the outer handler. Other exception types raised outside
    ''' the inner handler are not caught here and reach the caller.
    ''' </summary>
    Private Sub CollectTonerReport(ByVal ipaddress As String, ByVal sComm As String, ByVal sVersion As String)
        Try
            Dim sysName, InicData As String
            Dim intPageCount As Integer
            Dim modelType, statusText, EndData, statusCode, recordType As String
            ' The four counters are reported one by one and also added in pairs into intSum1 and
            ' intSum2.
            Dim intCounter1, intCounter2, intCounter3, intCounter4 As Integer

            Dim community As SnmpSharpNet.OctetString = New SnmpSharpNet.OctetString(sComm)
            Dim aparam As SnmpSharpNet.AgentParameters = New SnmpSharpNet.AgentParameters(community)

            ' strInfoA and strInfoB are only forwarded as the last two arguments of
            ' SaveInventoryReport. The colour collector uses these same resource entries, while
            ' the mono collector uses different ones.
            Dim strInfoA As String = ResourceStrings.GetString(82443000)
            Dim strInfoB As String = ResourceStrings.GetString(82437233)

            ' InicData stamps every report line and the saved records, while EndData, built with
            ' another format, goes only to the sample readers. Date.Now is read separately for
            ' each, so the two can fall on different seconds.
            InicData = Format(Date.Now, ResourceStrings.GetString(82439080))
            EndData = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' _reportLines is a class field, so it must be emptied before adding, or lines from
            ' the previously collected device would stay in front of this one.
            _reportLines.Clear()

            modelType = ResourceStrings.GetString(82384531)
            ' sysName is read first because it is part of every report line and is passed to each
            ' sample reader and to the event collection.
            sysName = QueryValueText(ipaddress, sComm, sVersion, ResourceStrings.GetString(82387172))
            ' The three description values are used only by SaveInventoryReport, and in the order
            ' descr1, descr3, then much later descr2, not in the order they are queried here.
            Dim descr1 As String = QueryValueText(ipaddress, sComm, sVersion, ResourceStrings.GetString(82390491))
            Dim descr2 As String = QueryValueText(ipaddress, sComm, sVersion, ResourceStrings.GetString(82439233))
            Dim descr3 As String = QueryValueText(ipaddress, sComm, sVersion, ResourceStrings.GetString(82442456))
            statusCode = QueryValueText(ipaddress, sComm, sVersion, ResourceStrings.GetString(82442432))

            ' The status stays empty when the code matches none of the five cases, and the empty
            ' text is then passed on to SaveInventoryReport.
            statusText = String.Empty
            ' Select Case stops at the first matching case, so if two of the compared resource
            ' strings were equal only the earlier mapping would ever apply.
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

            ' intPageCount is the value passed, twice, to every sample reader and to the event
            ' collection, in addition to heading the report lines.
            intPageCount = QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82387072))
            Dim intExtraCount As Integer = QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82387216))
            recordType = ResourceStrings.GetString(82390056)
            ' This queries the same key as intPageCount with a second SNMP request, so the two
            ' reported values can differ if the device counts pages between the reads.
            Dim intPageCount2 As Integer = QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82387072))
            Dim intPageCount3 As Integer = QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82390956))
            intCounter1 = QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82390876))
            intCounter2 = QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82386978))
            intCounter3 = QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82387450))
            intCounter4 = QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82387410))
            ' Pairs the counters for the two summary lines, e.g. counters 1200 and 300 give
            ' intSum1 = 1500, and counters 40 and 60 give intSum2 = 100.
            Dim intSum1 As Integer = intCounter1 + intCounter2
            Dim intSum2 As Integer = intCounter3 + intCounter4

            ' Every line has the same shape: device name, serial, InicData and sysName joined by
            ' the 82438990 separator, then a per-counter label and the integer, which & turns into
            ' text. Ten lines are added here in fixed order, with intExtraCount last.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82436922) & intPageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82443894) & intSum1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82443870) & intSum2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82388777) & intPageCount2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82388490) & intPageCount3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82388976) & intCounter1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82388944) & intCounter2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82388912) & intCounter3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82388887) & intCounter4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82437485) & intExtraCount)

            ' Each supply gets three resource keys, a supply type from _dh and a colour, with
            ' intPageCount passed in two argument positions. The four toner colours use
            ' ReadSnmpSample.
            ReadSnmpSample(ipaddress, sComm, sVersion, EndData, intPageCount, intPageCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, modelType, ResourceStrings.GetString(82390056), _deviceSerial, sysName)
            ReadSnmpSample(ipaddress, sComm, sVersion, EndData, intPageCount, intPageCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, modelType, ResourceStrings.GetString(82390056), _deviceSerial, sysName)
            ReadSnmpSample(ipaddress, sComm, sVersion, EndData, intPageCount, intPageCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, modelType, ResourceStrings.GetString(82390056), _deviceSerial, sysName)
            ReadSnmpSample(ipaddress, sComm, sVersion, EndData, intPageCount, intPageCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, modelType, ResourceStrings.GetString(82390056), _deviceSerial, sysName)
            ' Waste toner goes through ReadSnmpSampleDirect instead of ReadSnmpSample, with
            ' Color_Na as its colour.
            ReadSnmpSampleDirect(ipaddress, sComm, sVersion, EndData, intPageCount, intPageCount, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, modelType, ResourceStrings.GetString(82390056), _deviceSerial, sysName)

            ' Saving has its own handler, so a failure in WriteXMLData or SaveInventoryReport is
            ' logged and alerts are still fetched below. If WriteXMLData throws, SaveInventoryReport
            ' is not run.
            Try
                WriteXMLData(ipaddress, sComm, sVersion, recordType, modelType, sysName, InicData)
                ' The two String.Empty arguments are left blank by all three collectors. Only the
                ' toner and colour collectors fill the description and status positions.
                SaveInventoryReport(_deviceName, _deviceSerial, InicData, recordType, modelType, sysName, descr1, descr3, statusText, String.Empty, String.Empty, ipaddress, descr2, strInfoA, strInfoB)
            Catch ex As Exception
                ' The error block writes a framing line, a timestamped header, a timestamped
                ' message line, a closing framing line, and then calls GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alertas comes from this class's own GetDeviceAlerts, while Eventos comes from the
            ' _deviceEvents object, which also receives sysName, the name, the serial and
            ' intPageCount. These run only when no SnmpException came earlier, and an
            ' SnmpException from either one is caught by the outer handler.
            Alertas = GetDeviceAlerts(ipaddress, sComm, sVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(ipaddress, sComm, sVersion, sysName, _deviceName, _deviceSerial, intPageCount)

        Catch ex As SnmpException
            ' Unlike the saving handler, this one also logs ipaddress. Any lines already added to
            ' _reportLines before the failure remain in the list.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipaddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Reads a single-colour device: no description or status values, six report lines, and three
    ''' supplies (black toner, waste toner and drum), all read through ReadSnmpSampleRounded. The
    ''' outer handler catches only SnmpException, as in the other collectors.
    ''' </summary>
    Private Sub CollectMonoReport(ByVal ipaddress As String, ByVal sComm As String, ByVal sVersion As String)
        Try
            Dim sysName, InicData As String
            Dim intPageCount As Integer
            Dim modelType, EndData, recordType As String

            ' These resource entries differ from the ones the toner and colour collectors pass as
            ' strInfoA and strInfoB.
            Dim strInfoA As String = ResourceStrings.GetString(82439336)
            Dim strInfoB As String = ResourceStrings.GetString(82439333)

            InicData = Format(Date.Now, ResourceStrings.GetString(82439080))
            EndData = Format(Date.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            ' modelType comes from a different resource entry than in the other two collectors and
            ' is passed unchanged to the samples, WriteXMLData and SaveInventoryReport.
            modelType = ResourceStrings.GetString(82384518)
            sysName = QueryValueText(ipaddress, sComm, sVersion, ResourceStrings.GetString(82387172))
            intPageCount = QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82387072))
            ' A second read of the same key as intPageCount, so these two lines can show different
            ' numbers if pages are printed in between.
            Dim intPageCount2 As Integer = QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82387072))
            Dim intPageCount3 As Integer = QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82390956))
            Dim intCounter1 As Integer = QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82390876))
            Dim intCounter2 As Integer = QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82386978))
            Dim intExtraCount As Integer = QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82387216))
            recordType = ResourceStrings.GetString(82390056)

            ' Same line shape as in the toner collector, but there are no summed-pair lines: the
            ' six lines are total, repeated total, page count three, two counters and
            ' intExtraCount.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82436922) & intPageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82388777) & intPageCount2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82388490) & intPageCount3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82388976) & intCounter1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82388944) & intCounter2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82437485) & intExtraCount)

            ' These key triples are the ones the toner collector uses for black, cyan and magenta,
            ' but here they are paired with black toner, waste toner and drum supply types.
            ReadSnmpSampleRounded(ipaddress, sComm, sVersion, EndData, intPageCount, intPageCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, modelType, ResourceStrings.GetString(82390056), _deviceSerial, sysName)
            ReadSnmpSampleRounded(ipaddress, sComm, sVersion, EndData, intPageCount, intPageCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, modelType, ResourceStrings.GetString(82390056), _deviceSerial, sysName)
            ReadSnmpSampleRounded(ipaddress, sComm, sVersion, EndData, intPageCount, intPageCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Drum_Photoconductor, _dh.Color_Black, modelType, ResourceStrings.GetString(82390056), _deviceSerial, sysName)

            Try
                WriteXMLData(ipaddress, sComm, sVersion, recordType, modelType, sysName, InicData)
                ' Only the identity, ipaddress and the two info strings are filled. The
                ' description and status positions get String.Empty, since this collector never
                ' reads them.
                SaveInventoryReport(_deviceName, _deviceSerial, InicData, recordType, modelType, sysName, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, ipaddress, String.Empty, strInfoA, strInfoB)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Reached only if every earlier query and sample read finished without an
            ' SnmpException, as in the toner collector.
            Alertas = GetDeviceAlerts(ipaddress, sComm, sVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(ipaddress, sComm, sVersion, sysName, _deviceName, _deviceSerial, intPageCount)

        Catch ex As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipaddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Handles colour devices: the colour count is derived by subtraction, and a comparison of
    ''' _deviceName with one resource string picks between two counter sets and two layouts of
    ''' report lines. The rest (five supply samples, saving, alerts, error handling) matches the
    ''' toner collector.
    ''' </summary>
    Private Sub CollectColorReport(ByVal ipaddress As String, ByVal sComm As String, ByVal sVersion As String)
        Try
            Dim sysName, InicData As String
            Dim intPageCount As Integer
            Dim modelType, statusText, EndData, statusCode As String
            Dim intCounter1, intCounter2, intCounter3, intCounter4, intMonoCount As Integer
            Dim recordType As String
            Dim intValue1, intValue2, intValue3, intValue4, intPageCount2, intPageCount3, intWeighted1, intWeighted2, intSum1, intPart1, intPart2, intSum2, intPart3, intPart4 As Integer

            Dim community As SnmpSharpNet.OctetString = New SnmpSharpNet.OctetString(sComm)
            Dim aparam As SnmpSharpNet.AgentParameters = New SnmpSharpNet.AgentParameters(community)

            Dim strInfoA As String = ResourceStrings.GetString(82443000)
            Dim strInfoB As String = ResourceStrings.GetString(82437233)

            InicData = Format(Date.Now, ResourceStrings.GetString(82439080))
            EndData = Format(Date.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            ' modelType uses its own resource entry here, distinct from the toner and mono
            ' collectors.
            modelType = ResourceStrings.GetString(82384494)
            sysName = QueryValueText(ipaddress, sComm, sVersion, ResourceStrings.GetString(82387172))
            Dim descr1 As String = QueryValueText(ipaddress, sComm, sVersion, ResourceStrings.GetString(82390491))
            Dim descr2 As String = QueryValueText(ipaddress, sComm, sVersion, ResourceStrings.GetString(82439233))
            Dim descr3 As String = QueryValueText(ipaddress, sComm, sVersion, ResourceStrings.GetString(82442456))
            ' The status mapping below uses the same five code-to-text pairs as the toner
            ' collector.
            statusCode = QueryValueText(ipaddress, sComm, sVersion, ResourceStrings.GetString(82442432))

            statusText = String.Empty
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

            intPageCount = QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82387072))
            intMonoCount = QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82390916))
            ' Colour pages are total minus mono, e.g. 5000 - 3200 = 1800. The two values come from
            ' separate reads and nothing clamps the result, so a mono read above the total gives a
            ' negative count.
            Dim intColorCount As Integer = intPageCount - intMonoCount
            Dim intExtraCount As Integer = QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82387216))
            recordType = ResourceStrings.GetString(82390056)

            ' Every value printed later is assigned in the same branch that prints it, and these
            ' resets make the zero start explicit for the values a branch skips.
            intValue1 = 0
            intValue2 = 0
            intValue3 = 0
            intValue4 = 0
            intPageCount2 = 0
            intPageCount3 = 0
            intCounter1 = 0
            intCounter2 = 0
            intCounter3 = 0
            intCounter4 = 0
            intWeighted1 = 0
            intWeighted2 = 0
            intSum1 = 0
            intPart1 = 0
            intPart2 = 0
            intSum2 = 0
            intPart3 = 0
            intPart4 = 0

            ' String.Equals here is an ordinal, case-sensitive match. A Nothing _deviceName would
            ' raise NullReferenceException, which the outer SnmpException handler does not catch.
            If _deviceName.Equals(ResourceStrings.GetString(82393292)) Then
                intValue1 = QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82394996))
                intValue2 = QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82393397))
                intValue3 = QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82394956))
                intValue4 = QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82393437))
                ' In this branch intCounter1 and intCounter2 are read but never printed. The lines
                ' for this device use intValue1-4 and the sums below.
                intCounter1 = QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82390876))
                intCounter2 = QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82386978))
            Else
                ' Again this queries the same key as intPageCount, a separate read whose value can
                ' differ from the first.
                intPageCount2 = QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82387072))
                intPageCount3 = QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82390956))
                intCounter1 = QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82390876))
                intCounter2 = QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82386978))
                intCounter3 = QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82393351))
                intCounter4 = QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82393823))
                ' Weights the first counter of each pair double, e.g. intCounter3 = 100 and
                ' intCounter4 = 40 give 240, and intCounter1 = 500 with intCounter2 = 200 gives
                ' 1200.
                intWeighted1 = intCounter3 * 2 + intCounter4
                intWeighted2 = intCounter1 * 2 + intCounter2
            End If

            ' Repeats the test at the first branch, so for a given call both blocks run or neither
            ' does. The first key is the one read for intCounter1, and the second is the one the
            ' other branch reads for intCounter3.
            If _deviceName.Equals(ResourceStrings.GetString(82393292)) Then
                ' The sum uses its own two reads, and intPart1 and intPart2 read the same keys
                ' again, so the sum need not equal intPart1 + intPart2 if the device counts
                ' between requests.
                intSum1 = QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82390876)) + QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82393351))
                intPart1 = QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82390876))
                intPart2 = QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82393351))
                ' Same pattern for the second pair, using the keys read for intCounter2 and, in
                ' the other branch, intCounter4.
                intSum2 = QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82386978)) + QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82393823))
                intPart3 = QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82386978))
                intPart4 = QueryValueInt(ipaddress, sComm, sVersion, ResourceStrings.GetString(82393823))
            End If

            ' These three lines come first for every colour device. The mono and colour lines
            ' reuse the labels the toner collector gives to its two paired sums.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82436922) & intPageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82443894) & intMonoCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82443870) & intColorCount)

            ' This branch adds ten lines and the other adds eight, so a report holds 14 or 12
            ' lines once the first three and the final intExtraCount line are counted.
            If _deviceName.Equals(ResourceStrings.GetString(82393292)) Then
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82394916) & intValue1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82394885) & intValue2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82391266) & intValue3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82391236) & intValue4)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82380239) & intSum1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82380222) & intPart1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82380196) & intPart2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82379870) & intSum2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82380173) & intPart3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82380147) & intPart4)
            Else
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82388777) & intPageCount2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82388490) & intPageCount3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82388976) & intCounter1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82388944) & intCounter2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82388912) & intCounter3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82388887) & intCounter4)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82388822) & intWeighted1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82388842) & intWeighted2)
            End If

            ' intExtraCount is added after either branch, so it is the last line in both layouts.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicData & ResourceStrings.GetString(82438990) & sysName & ResourceStrings.GetString(82437485) & intExtraCount)

            ' These five sample calls are the same as in the toner collector, with waste toner
            ' again read through ReadSnmpSampleDirect.
            ReadSnmpSample(ipaddress, sComm, sVersion, EndData, intPageCount, intPageCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, modelType, ResourceStrings.GetString(82390056), _deviceSerial, sysName)
            ReadSnmpSample(ipaddress, sComm, sVersion, EndData, intPageCount, intPageCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, modelType, ResourceStrings.GetString(82390056), _deviceSerial, sysName)
            ReadSnmpSample(ipaddress, sComm, sVersion, EndData, intPageCount, intPageCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, modelType, ResourceStrings.GetString(82390056), _deviceSerial, sysName)
            ReadSnmpSample(ipaddress, sComm, sVersion, EndData, intPageCount, intPageCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, modelType, ResourceStrings.GetString(82390056), _deviceSerial, sysName)
            ReadSnmpSampleDirect(ipaddress, sComm, sVersion, EndData, intPageCount, intPageCount, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, modelType, ResourceStrings.GetString(82390056), _deviceSerial, sysName)

            Try
                ' As in the toner collector, a failure in WriteXMLData skips SaveInventoryReport,
                ' and either failure is logged without stopping the alert queries.
                WriteXMLData(ipaddress, sComm, sVersion, recordType, modelType, sysName, InicData)
                SaveInventoryReport(_deviceName, _deviceSerial, InicData, recordType, modelType, sysName, descr1, descr3, statusText, String.Empty, String.Empty, ipaddress, descr2, strInfoA, strInfoB)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Eventos is given the first intPageCount read, not the colour or mono counts.
            Alertas = GetDeviceAlerts(ipaddress, sComm, sVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(ipaddress, sComm, sVersion, sysName, _deviceName, _deviceSerial, intPageCount)

        Catch ex As SnmpException
            ' Lines already added to _reportLines before an SnmpException stay in the list until
            ' the next collector clears it.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipaddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

End Class
