' Polls one printer over SNMP at three levels of detail and turns the answers into report lines,
' supply samples, an XML write and an inventory record. Each of the three methods takes the same
' path: it stamps the time, clears the shared _reportLines list, reads identity text and maps the
' status code to status text, reads integer counters, and appends one prefixed line per counter.
' It then calls ReadSnmpSample once per supply, writes XML and the inventory record, and refreshes
' Alertas and Eventos. None of them assigns _deviceName or _deviceSerial, so both must already
' hold the polled device's values. An SnmpException, or any failure while saving, is recorded in
' _errorLog and handed to GravaLogError instead of being rethrown.
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Alertas"

#End Region

    ''' <summary>
    ''' The widest poll: it reads every counter, chooses one of three line layouts by device name,
    ''' and samples toner and drum in four colours plus three single-colour supplies. ipAddr, pComm
    ''' and pVersion are never inspected here; they are passed unchanged to every query helper, to
    ''' ReadSnmpSample, to WriteXMLData and to both alert calls.
    ''' </summary>
    Private Sub WriteFullStatusLog(ByVal ipAddr As String, ByVal pComm As String, ByVal pVersion As String)
        ' Only SnmpException is caught at this level. Any other exception from the query helpers
        ' or from ReadSnmpSample leaves the method. _reportLines then keeps whatever lines were
        ' added before the failure, and Alertas and Eventos are not updated.
        Try
            Dim deviceId, readingTime As String
            Dim pageCount As Integer
            Dim templateName, sampleTime, statusText As String
            Dim counterA, counterB, counterC, counterD As Integer
            Dim statusCode, dataFormat As String
            Dim counterF, counterG, sumCA, sumDB As Integer
            ' reportKind and reportOption are fixed resource values used only by
            ' SaveInventoryReport. reportKind comes from a different key than in the reduced and
            ' minimal polls, which share one key, so the saved record tells the full poll apart
            ' from the other two.
            Dim reportKind As String = ResourceStrings.GetString(82443000)
            Dim reportOption As String = ResourceStrings.GetString(82437233)
            ' readingTime is taken once, before any query. It is reused in every report line, the
            ' XML write and the inventory record, so all output from one poll carries one
            ' timestamp however long the queries take. sampleTime is the same instant in a second
            ' format and goes only to the supply samples.
            readingTime = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            sampleTime = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Cleared first so that lines from a previous poll or another device do not remain;
            ' every line added below belongs to this poll.
            _reportLines.Clear()
            ' Each poll level has its own templateName key. The value goes to every ReadSnmpSample
            ' call, WriteXMLData and SaveInventoryReport, which lets output from the three levels
            ' be told apart.
            templateName = ResourceStrings.GetString(82383967)
            ' deviceId becomes the fourth field of every report line prefix. It is also passed to
            ' the samples, the XML write, the inventory record and Eventos.
            deviceId = QueryValueText(ipAddr, pComm, pVersion, ResourceStrings.GetString(82387172))
            Dim modelName As String = QueryValueText(ipAddr, pComm, pVersion, ResourceStrings.GetString(82390491))
            Dim locationName As String = QueryValueText(ipAddr, pComm, pVersion, ResourceStrings.GetString(82393683))
            Dim description As String = QueryValueText(ipAddr, pComm, pVersion, ResourceStrings.GetString(82442456))
            statusCode = QueryValueText(ipAddr, pComm, pVersion, ResourceStrings.GetString(82442432))
            QueryValueText(ipAddr, pComm, pVersion, ResourceStrings.GetString(82436187))
            QueryValueText(ipAddr, pComm, pVersion, ResourceStrings.GetString(82436163))
            statusText = String.Empty
            ' A status code that matches none of these cases leaves statusText empty, and the
            ' empty string is what SaveInventoryReport receives.
            Select Case statusCode
                ' Select Case compares statusCode with each resource value in order and stops at
                ' the first equal one. Under the default binary Option Compare, the match is
                ' case-sensitive.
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
            ' dataFormat is a fixed resource value, not a queried one; it is handed to
            ' WriteXMLData and SaveInventoryReport.
            dataFormat = ResourceStrings.GetString(82390056)
            ' QueryValueInt reads these counters for every device name. counterA to counterD may
            ' be overwritten further down for one particular name.
            Dim lifeCount As Integer = QueryValueInt(ipAddr, pComm, pVersion, ResourceStrings.GetString(82387596))
            counterA = QueryValueInt(ipAddr, pComm, pVersion, ResourceStrings.GetString(82387831))
            counterB = QueryValueInt(ipAddr, pComm, pVersion, ResourceStrings.GetString(82387746))
            counterC = QueryValueInt(ipAddr, pComm, pVersion, ResourceStrings.GetString(82388767))
            counterD = QueryValueInt(ipAddr, pComm, pVersion, ResourceStrings.GetString(82387789))
            Dim counterE As Integer = QueryValueInt(ipAddr, pComm, pVersion, ResourceStrings.GetString(82394065))
            ' Both weighted sums use the counters as first read, before the name-specific
            ' re-reads. With counterC = 100 and counterD = 30, weightedCD is 230; with counterA =
            ' 50 and counterB = 20, weightedAB is 120. Under VB's default overflow checking, a
            ' result beyond Integer.MaxValue throws OverflowException, which the SnmpException
            ' handler does not catch.
            Dim weightedCD As Integer = counterC * 2 + counterD
            Dim weightedAB As Integer = counterA * 2 + counterB
            pageCount = QueryValueInt(ipAddr, pComm, pVersion, ResourceStrings.GetString(82387596))
            counterF = QueryValueInt(ipAddr, pComm, pVersion, ResourceStrings.GetString(82388094))
            ' sumCD also uses the first reads: counterC = 100 and counterD = 30 give 130. It
            ' appears only in the generic layout.
            Dim sumCD As Integer = counterC + counterD
            counterG = QueryValueInt(ipAddr, pComm, pVersion, ResourceStrings.GetString(82387216))
            ' sumCA and sumDB stay 0 unless the name test below matches. They are written only in
            ' the layout chosen by that same name, so the zeros never reach a report line.
            sumCA = 0
            sumDB = 0
            QueryValueInt(ipAddr, pComm, pVersion, ResourceStrings.GetString(82394039))
            QueryValueInt(ipAddr, pComm, pVersion, ResourceStrings.GetString(82393999))
            ' The name is upper-cased and compared with String.Equals, which is ordinal, so it
            ' matches only if the resource value has no lowercase letters and is otherwise
            ' identical. A Nothing _deviceName throws NullReferenceException here, which escapes
            ' the method. For this name, counterA to counterD are re-read from other keys before
            ' the layout is chosen, so this block must stay ahead of the If below.
            If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82393959)) Then
                counterA = QueryValueInt(ipAddr, pComm, pVersion, ResourceStrings.GetString(82393936))
                counterC = QueryValueInt(ipAddr, pComm, pVersion, ResourceStrings.GetString(82393896))
                ' Pairs two re-read counters: counterC = 40 and counterA = 60 give sumCA = 100.
                sumCA = counterC + counterA
                counterB = QueryValueInt(ipAddr, pComm, pVersion, ResourceStrings.GetString(82386978))
                counterD = QueryValueInt(ipAddr, pComm, pVersion, ResourceStrings.GetString(82387410))
                ' sumDB pairs the other two re-read counters, for example counterD = 25 and
                ' counterB = 15 give 40.
                sumDB = counterD + counterB
            End If
            ' The first test picks a second device name that gets four extra counters. The ElseIf
            ' repeats the name test used for the re-reads above, and Else covers every other name,
            ' including an empty one.
            If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82393292)) Then
                ' These four counters are queried only for this name, so devices with the other
                ' layouts make no requests for them.
                Dim extraCount1 As Integer = QueryValueInt(ipAddr, pComm, pVersion, ResourceStrings.GetString(82393856))
                Dim extraCount2 As Integer = QueryValueInt(ipAddr, pComm, pVersion, ResourceStrings.GetString(82394329))
                Dim extraCount3 As Integer = QueryValueInt(ipAddr, pComm, pVersion, ResourceStrings.GetString(82394302))
                Dim extraCount4 As Integer = QueryValueInt(ipAddr, pComm, pVersion, ResourceStrings.GetString(82394263))
                ' Every report line has the same prefix: _deviceName, _deviceSerial, readingTime
                ' and deviceId, joined by one separator resource. A resource that differs per
                ' counter follows, and the integer is appended as decimal text, so a pageCount of
                ' 12345 ends the line with 12345.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & pageCount)
                ' This layout writes counterA and counterB as first read, because the re-reads
                ' above apply only to the other name.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82394220) & counterF)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82394190) & counterA)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388944) & counterB)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82394151) & extraCount1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82394612) & extraCount2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82394565) & extraCount3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82394517) & extraCount4)
            ElseIf _deviceName.ToUpper().Equals(ResourceStrings.GetString(82393959)) Then
                ' This layout writes the re-read counterA to counterD next to their pair sums, so
                ' its counter values come from different keys than in the other two layouts.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & pageCount)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380239) & sumCA)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380222) & counterA)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380196) & counterC)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82379870) & sumDB)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380173) & counterB)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380147) & counterD)
                ' counterG closes this layout and the generic one but is absent from the first.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437485) & counterG)
            Else
                ' The generic layout has twelve lines, covering every counter read before the name
                ' tests plus the three derived sums. counterE and lifeCount appear only here.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & pageCount)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443894) & counterF)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443870) & sumCD)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388777) & lifeCount)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388976) & counterA)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388944) & counterB)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388912) & counterC)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388887) & counterD)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388490) & counterE)
                ' The weighted values written here come from the first reads; the re-read block
                ' never runs for a name that falls through to this branch.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388822) & weightedCD)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388842) & weightedAB)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437485) & counterG)
            End If
            ' Supplies are sampled only after all report lines are built, one ReadSnmpSample call
            ' per supply. Each call passes three resource values specific to that supply, plus a
            ' component and colour from _dh and the shared sampleTime, pageCount (in two argument
            ' positions), templateName, format, serial and deviceId. An SnmpException in any call
            ' skips the rest, including the save and the alert refresh.
            ReadSnmpSample(ipAddr, pComm, pVersion, sampleTime, pageCount, pageCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, templateName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(ipAddr, pComm, pVersion, sampleTime, pageCount, pageCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, templateName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(ipAddr, pComm, pVersion, sampleTime, pageCount, pageCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, templateName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(ipAddr, pComm, pVersion, sampleTime, pageCount, pageCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, templateName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ' The drum block repeats the toner block's four colours in the same order, each with
            ' its own three resource values.
            ReadSnmpSample(ipAddr, pComm, pVersion, sampleTime, pageCount, pageCount, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, templateName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(ipAddr, pComm, pVersion, sampleTime, pageCount, pageCount, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Cyan, templateName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(ipAddr, pComm, pVersion, sampleTime, pageCount, pageCount, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, templateName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(ipAddr, pComm, pVersion, sampleTime, pageCount, pageCount, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, templateName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ' These three calls pass _dh.Color_Na in place of one of the four colours used above.
            ReadSnmpSample(ipAddr, pComm, pVersion, sampleTime, pageCount, pageCount, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, templateName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(ipAddr, pComm, pVersion, sampleTime, pageCount, pageCount, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Fuser, _dh.Color_Na, templateName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(ipAddr, pComm, pVersion, sampleTime, pageCount, pageCount, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.ADF_Maintenance_Kit, _dh.Color_Na, templateName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ' WriteXMLData and SaveInventoryReport share one handler. If the XML write throws, the
            ' inventory record is not saved; if the save throws, the XML already written stays.
            ' Either way the failure is logged and the method still refreshes Alertas and Eventos.
            Try
                WriteXMLData(ipAddr, pComm, pVersion, dataFormat, templateName, deviceId, readingTime)
                ' modelName, description and locationName are the text values queried at the
                ' start. ipAddr is saved alongside them, and the two String.Empty arguments fill
                ' the positions after statusText.
                SaveInventoryReport(_deviceName, _deviceSerial, readingTime, dataFormat, templateName, deviceId, modelName, description, statusText, String.Empty, String.Empty, ipAddr, locationName, reportKind, reportOption)
            Catch ex As Exception
                ' The entry is framed by the same resource line before and after. The middle lines
                ' use a fresh DateTime.Now rather than readingTime, so they show when the failure
                ' was logged, and the second carries the exception message. GravaLogError is
                ' called only after all four entries are added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' This runs whether or not saving failed, but not after an SnmpException further up.
            ' Alertas is assigned first: if GetDeviceAlerts throws, neither field changes, and if
            ' the _deviceEvents call throws, Alertas is new while Eventos keeps its value from the
            ' previous poll.
            Alertas = GetDeviceAlerts(ipAddr, pComm, pVersion)
            ' Eventos receives the same deviceId, name, serial and pageCount as the report lines,
            ' so events and counters from one poll describe the same reading.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddr, pComm, pVersion, deviceId, _deviceName, _deviceSerial, pageCount)
        Catch snmpEx As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddr)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' The reduced poll has one fixed six-line layout and no name tests, and samples only black
    ''' toner, waste toner and black drum. Its location is read from a different key than in the
    ''' full poll. It shares its reportKind key with the minimal poll.
    ''' </summary>
    Private Sub WriteReducedStatusLog(ByVal ipAddr As String, ByVal pComm As String, ByVal pVersion As String)
        Try
            Dim deviceId, readingTime As String
            Dim pageCount As Integer
            Dim statusText, templateName, statusCode, sampleTime, dataFormat As String
            Dim reportKind As String = ResourceStrings.GetString(82439336)
            Dim reportOption As String = ResourceStrings.GetString(82437233)
            readingTime = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            sampleTime = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            ' This poll's own templateName key marks every sample, the XML write and the inventory
            ' record produced here.
            templateName = ResourceStrings.GetString(82383942)
            deviceId = QueryValueText(ipAddr, pComm, pVersion, ResourceStrings.GetString(82387172))
            Dim modelName As String = QueryValueText(ipAddr, pComm, pVersion, ResourceStrings.GetString(82390491))
            Dim locationName As String = QueryValueText(ipAddr, pComm, pVersion, ResourceStrings.GetString(82394469))
            Dim description As String = QueryValueText(ipAddr, pComm, pVersion, ResourceStrings.GetString(82442456))
            statusCode = QueryValueText(ipAddr, pComm, pVersion, ResourceStrings.GetString(82442432))
            QueryValueText(ipAddr, pComm, pVersion, ResourceStrings.GetString(82436187))
            QueryValueText(ipAddr, pComm, pVersion, ResourceStrings.GetString(82436163))
            statusText = String.Empty
            ' The status mapping is the same as in the full poll and the minimal poll; a change to
            ' the codes or texts has to be made in all three copies to keep their saved status
            ' consistent.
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
            ' The counters here come from different keys than in the full poll, and the
            ' per-counter resources are paired differently. For example, the resource that
            ' precedes counterE in the full poll precedes counterA in this poll.
            pageCount = QueryValueInt(ipAddr, pComm, pVersion, ResourceStrings.GetString(82387072))
            Dim lifeCount As Integer = QueryValueInt(ipAddr, pComm, pVersion, ResourceStrings.GetString(82387072))
            Dim counterA As Integer = QueryValueInt(ipAddr, pComm, pVersion, ResourceStrings.GetString(82390956))
            Dim counterB As Integer = QueryValueInt(ipAddr, pComm, pVersion, ResourceStrings.GetString(82390876))
            Dim counterC As Integer = QueryValueInt(ipAddr, pComm, pVersion, ResourceStrings.GetString(82386978))
            Dim counterD As Integer = QueryValueInt(ipAddr, pComm, pVersion, ResourceStrings.GetString(82387216))
            dataFormat = ResourceStrings.GetString(82390056)
            ' Six lines in fixed order, all with the shared prefix: pageCount, lifeCount, then
            ' counterA to counterD, with counterD placed last after the same resource that
            ' precedes counterG in the full poll.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & pageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388777) & lifeCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388490) & counterA)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388976) & counterB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388944) & counterC)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437485) & counterD)
            ' Three samples in order: black toner, waste toner, black drum. They use the same
            ' sampleTime, pageCount arguments and template as the lines above.
            ReadSnmpSample(ipAddr, pComm, pVersion, sampleTime, pageCount, pageCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, templateName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(ipAddr, pComm, pVersion, sampleTime, pageCount, pageCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, templateName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(ipAddr, pComm, pVersion, sampleTime, pageCount, pageCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Drum_Photoconductor, _dh.Color_Black, templateName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ' As in the full poll, one handler covers both writes, so a failed XML write also
            ' skips the inventory save, and the alert refresh below still runs.
            Try
                WriteXMLData(ipAddr, pComm, pVersion, dataFormat, templateName, deviceId, readingTime)
                SaveInventoryReport(_deviceName, _deviceSerial, readingTime, dataFormat, templateName, deviceId, modelName, description, statusText, String.Empty, String.Empty, ipAddr, locationName, reportKind, reportOption)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' Reached only when every query and sample above returned without an SnmpException.
            ' Either field keeps its earlier value if its call throws.
            Alertas = GetDeviceAlerts(ipAddr, pComm, pVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddr, pComm, pVersion, deviceId, _deviceName, _deviceSerial, pageCount)
        Catch snmpEx As SnmpException
            ' The handler matches the full poll's, including the address line, so failures from
            ' all three levels look the same in _errorLog.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddr)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' The minimal poll matches the reduced poll in its queries, report lines, saving and error
    ''' handling. It differs only in its own templateName key and in sampling black toner and waste
    ''' toner without the drum.
    ''' </summary>
    Private Sub WriteMinimalStatusLog(ByVal ipAddr As String, ByVal pComm As String, ByVal pVersion As String)
        Try
            Dim deviceId, readingTime, statusText As String
            Dim pageCount As Integer
            Dim statusCode, templateName, sampleTime, dataFormat As String
            Dim reportKind As String = ResourceStrings.GetString(82439336)
            Dim reportOption As String = ResourceStrings.GetString(82437233)
            readingTime = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            sampleTime = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            ' The template key is the only identity value that separates this poll's saved output
            ' from the reduced poll's.
            templateName = ResourceStrings.GetString(82383918)
            deviceId = QueryValueText(ipAddr, pComm, pVersion, ResourceStrings.GetString(82387172))
            Dim modelName As String = QueryValueText(ipAddr, pComm, pVersion, ResourceStrings.GetString(82390491))
            Dim locationName As String = QueryValueText(ipAddr, pComm, pVersion, ResourceStrings.GetString(82394469))
            Dim description As String = QueryValueText(ipAddr, pComm, pVersion, ResourceStrings.GetString(82442456))
            statusCode = QueryValueText(ipAddr, pComm, pVersion, ResourceStrings.GetString(82442432))
            QueryValueText(ipAddr, pComm, pVersion, ResourceStrings.GetString(82436187))
            QueryValueText(ipAddr, pComm, pVersion, ResourceStrings.GetString(82436163))
            statusText = String.Empty
            ' This is the same ordered, first-match status mapping as in the other two polls.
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
            ' The counters are read from the same keys as in the reduced poll, so both polls
            ' produce the same six report lines for a given device.
            pageCount = QueryValueInt(ipAddr, pComm, pVersion, ResourceStrings.GetString(82387072))
            Dim lifeCount As Integer = QueryValueInt(ipAddr, pComm, pVersion, ResourceStrings.GetString(82387072))
            Dim counterA As Integer = QueryValueInt(ipAddr, pComm, pVersion, ResourceStrings.GetString(82390956))
            Dim counterB As Integer = QueryValueInt(ipAddr, pComm, pVersion, ResourceStrings.GetString(82390876))
            Dim counterC As Integer = QueryValueInt(ipAddr, pComm, pVersion, ResourceStrings.GetString(82386978))
            Dim counterD As Integer = QueryValueInt(ipAddr, pComm, pVersion, ResourceStrings.GetString(82387216))
            dataFormat = ResourceStrings.GetString(82390056)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & pageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388777) & lifeCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388490) & counterA)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388976) & counterB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388944) & counterC)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437485) & counterD)
            ' Only two supplies are sampled here; the waste toner call passes _dh.Color_Na like
            ' the other single-colour supplies.
            ReadSnmpSample(ipAddr, pComm, pVersion, sampleTime, pageCount, pageCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, templateName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(ipAddr, pComm, pVersion, sampleTime, pageCount, pageCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, templateName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ' The XML write and inventory save again share one handler that logs the failure and
            ' lets the alert refresh go ahead.
            Try
                WriteXMLData(ipAddr, pComm, pVersion, dataFormat, templateName, deviceId, readingTime)
                SaveInventoryReport(_deviceName, _deviceSerial, readingTime, dataFormat, templateName, deviceId, modelName, description, statusText, String.Empty, String.Empty, ipAddr, locationName, reportKind, reportOption)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' The alert refresh runs after saving. An SnmpException from either call lands in the
            ' handler below, after the inventory record has already been saved.
            Alertas = GetDeviceAlerts(ipAddr, pComm, pVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddr, pComm, pVersion, deviceId, _deviceName, _deviceSerial, pageCount)
        Catch snmpEx As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddr)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

End Class
