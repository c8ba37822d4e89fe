' Polls one printer with QueryValueText and QueryValueInt and turns the readings into report
' lines, consumable samples and an inventory record. Five collectors cover toner devices with
' black, cyan, magenta and yellow, black-only toner devices, and ink-cartridge devices. Each runs
' the same sequence: clear the shared _reportLines list, read identity and counters, append one
' line per counter, record each consumable through the ReadSnmpSample family, call WriteXMLData
' and SaveInventoryReport, then refresh Alertas and Eventos. The _deviceName and _deviceSerial
' fields are only read here, so the caller must set them for the current device first.
Partial Public Class GetData

    ''' <summary>
    ''' Collects the widest counter set of the five collectors. Besides the page counters it reads
    ''' copyCounter, printCounter, blackCounter and the two large counters, and derives two doubled
    ''' totals. It then samples four toner colours plus waste toner. The address, community and
    ''' protocol arguments are forwarded unchanged to every query and sample. At this level only
    ''' SnmpSharpNet.SnmpException is caught, so any other exception raised outside the inner try
    ''' leaves the method.
    ''' </summary>
    Private Sub CollectTonerStatus(ByVal address As String, ByVal community As String, ByVal protocol As String)
        Try
            Dim modelName As String
            Dim readTime As String
            Dim totalPages As Integer
            Dim deviceType As String
            Dim statusText As String
            Dim readDate As String
            Dim statusCode As String
            Dim category As String
            Dim printCounter As Integer
            Dim blackCounter As Integer
            Dim largeColorCounter As Integer
            Dim largeBlackCounter As Integer
            Dim communityString As New SnmpSharpNet.OctetString(community)
            Dim agentParams As New SnmpSharpNet.AgentParameters(communityString)
            ' reportCode and reportGroup are used only by SaveInventoryReport at the end. Both
            ' toner collectors share this pair of keys. The ink collector keeps the same code key
            ' with a different group key, and the black-toner collectors use a different pair
            ' entirely.
            Dim reportCode As String = ResourceStrings.GetString(82443000)
            Dim reportGroup As String = ResourceStrings.GetString(82437233)
            ' readTime and readDate come from two separate reads of Now, each formatted with its
            ' own resource pattern. readTime stamps the report lines, WriteXMLData and the
            ' inventory record, while readDate goes only to the consumable samples. Because Now is
            ' read twice, the two can describe slightly different instants.
            readTime = Format(Now, ResourceStrings.GetString(82439080))
            readDate = Format(Now, ResourceStrings.GetString(82413824))
            ' _reportLines is class-level state shared by all collectors. Clearing it first keeps
            ' a previously polled device's lines out of this device's output. Every line below is
            ' appended before WriteXMLData runs.
            _reportLines.Clear()
            ' deviceType is a fixed resource string chosen by the collector, not a value read from
            ' the device. It flows into every sample call, WriteXMLData and SaveInventoryReport.
            deviceType = ResourceStrings.GetString(82383555)
            ' Every query passes the same address, community and protocol plus a resource-string
            ' key that selects what to read. The text results feed the report lines and the
            ' inventory record.
            modelName = QueryValueText(address, community, protocol, ResourceStrings.GetString(82387172))
            Dim firmware As String = QueryValueText(address, community, protocol, ResourceStrings.GetString(82390491))
            ' firmware, macAddress and deviceDescription are not used in the report lines or
            ' samples; they are only passed to SaveInventoryReport.
            Dim macAddress As String = QueryValueText(address, community, protocol, ResourceStrings.GetString(82439233))
            Dim deviceDescription As String = QueryValueText(address, community, protocol, ResourceStrings.GetString(82442456))
            ' The status code is read as text and mapped through the Select below to statusText. A
            ' code matching none of the five cases leaves statusText as String.Empty, and that is
            ' what SaveInventoryReport receives.
            statusCode = QueryValueText(address, community, protocol, ResourceStrings.GetString(82442432))
            statusText = String.Empty
            ' Cases are tested in order and the first equal string wins. If two case keys ever
            ' resolved to the same text, only the earlier mapping would apply.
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
            ' totalPages becomes the first report line. It is also passed twice to each sample
            ' call and to _deviceEvents.GetDeviceAlerts.
            totalPages = QueryValueInt(address, community, protocol, ResourceStrings.GetString(82387072))
            ' blackPages, colorPages and scanPages are single reads that each become one report
            ' line. The helpers' return values are written as they come, with no range check here.
            Dim blackPages As Integer = QueryValueInt(address, community, protocol, ResourceStrings.GetString(82386978))
            Dim colorPages As Integer = QueryValueInt(address, community, protocol, ResourceStrings.GetString(82387410))
            Dim scanPages As Integer = QueryValueInt(address, community, protocol, ResourceStrings.GetString(82387216))
            ' category is assigned from the same resource key that the sample calls below pass
            ' inline. Changing one without the other would give the samples a different category
            ' from WriteXMLData and SaveInventoryReport.
            category = ResourceStrings.GetString(82390056)
            ' totalCounter uses the same query key as totalPages, and blackCounter the same as
            ' blackPages. Each is therefore a second read of one value, and both copies are
            ' written out under different label keys.
            Dim totalCounter As Integer = QueryValueInt(address, community, protocol, ResourceStrings.GetString(82387072))
            Dim copyCounter As Integer = QueryValueInt(address, community, protocol, ResourceStrings.GetString(82390956))
            printCounter = QueryValueInt(address, community, protocol, ResourceStrings.GetString(82390876))
            blackCounter = QueryValueInt(address, community, protocol, ResourceStrings.GetString(82386978))
            ' The two large counters are queried only in this collector. No other collector reads
            ' them or writes their label keys.
            largeColorCounter = QueryValueInt(address, community, protocol, ResourceStrings.GetString(82393351))
            largeBlackCounter = QueryValueInt(address, community, protocol, ResourceStrings.GetString(82393823))
            ' largeTotal doubles the large colour counter and adds the large black one: 100 and 50
            ' give 100 * 2 + 50 = 250. Visual Basic checks Integer overflow by default, so a
            ' result past Integer.MaxValue raises OverflowException. The SnmpException handler
            ' does not catch that.
            Dim largeTotal As Integer = largeColorCounter * 2 + largeBlackCounter
            ' weightedTotal applies the same rule to printCounter and blackCounter: 300 and 120
            ' give 300 * 2 + 120 = 720. It is subject to the same overflow limit.
            Dim weightedTotal As Integer = printCounter * 2 + blackCounter
            ' Each report line joins device name, serial, readTime and model with one separator
            ' key, then adds a per-counter label string directly before the value. The label key
            ' is what tells the twelve lines apart, so each counter needs its own label.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82436922) & CStr(totalPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82443894) & CStr(blackPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82443870) & CStr(colorPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388777) & CStr(totalCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388490) & CStr(copyCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388976) & CStr(printCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388944) & CStr(blackCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388912) & CStr(largeColorCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388887) & CStr(largeBlackCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388822) & CStr(largeTotal))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388842) & CStr(weightedTotal))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82437485) & CStr(scanPages))
            ' Each consumable is recorded by one call carrying readDate, the page count twice, a
            ' triple of resource keys for that consumable, its kind and colour, and the device
            ' identity. An SnmpException raised inside any of these calls lands in the outer
            ' handler and skips the remaining samples, the save and the alert refresh.
            ReadSnmpSample(address, community, protocol, readDate, totalPages, totalPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            ReadSnmpSample(address, community, protocol, readDate, totalPages, totalPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            ReadSnmpSample(address, community, protocol, readDate, totalPages, totalPages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            ReadSnmpSample(address, community, protocol, readDate, totalPages, totalPages, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            ' Waste toner goes through ReadSnmpSampleDirect rather than ReadSnmpSample, with
            ' _dh.Color_Na as its colour. The black-toner collectors do the same, whereas the ink
            ' collector records its waste through ReadSnmpSample.
            ReadSnmpSampleDirect(address, community, protocol, readDate, totalPages, totalPages, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            ' The write and save steps have their own handler so that a failure there is logged
            ' but the alert refresh below still runs. If WriteXMLData throws, SaveInventoryReport
            ' is skipped for this device.
            Try
                WriteXMLData(address, community, protocol, category, deviceType, modelName, readTime)
                ' In every SaveInventoryReport call in this file, the tenth and eleventh arguments
                ' are String.Empty. The address follows them in twelfth position.
                SaveInventoryReport(_deviceName, _deviceSerial, readTime, category, deviceType, modelName, firmware, deviceDescription, statusText, String.Empty, String.Empty, address, macAddress, reportCode, reportGroup)
            Catch ex As Exception
                ' An error block opens and closes with the same resource line, and each entry
                ' between them is prefixed with the current time in the readTime format. This
                ' inner block logs only ex.Message, not the address. GravaLogError runs once the
                ' block is complete.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' Alertas and Eventos are reached only if no SnmpException occurred earlier. After an
            ' SNMP failure they keep whatever an earlier run assigned. Eventos also receives the
            ' model, device identity and totalPages.
            Alertas = GetDeviceAlerts(address, community, protocol)
            Eventos = _deviceEvents.GetDeviceAlerts(address, community, protocol, modelName, _deviceName, _deviceSerial, totalPages)
        Catch snmpEx As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Follows the CollectTonerStatus flow with its own deviceType key. Only the four page counters
    ''' are written, and no waste-toner sample is taken, so each device gets four report lines and
    ''' four samples.
    ''' </summary>
    Private Sub CollectTonerCounters(ByVal address As String, ByVal community As String, ByVal protocol As String)
        Try
            Dim modelName As String
            Dim totalPages As Integer
            Dim readTime As String
            Dim deviceType As String
            Dim statusText As String
            Dim statusCode As String
            Dim readDate As String
            Dim category As String
            Dim communityString As New SnmpSharpNet.OctetString(community)
            Dim agentParams As New SnmpSharpNet.AgentParameters(communityString)
            Dim reportCode As String = ResourceStrings.GetString(82443000)
            Dim reportGroup As String = ResourceStrings.GetString(82437233)
            readTime = Format(Now, ResourceStrings.GetString(82439080))
            readDate = Format(Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            ' This deviceType key is what distinguishes these samples and saved records from those
            ' of CollectTonerStatus. Both collectors share the same reportCode and reportGroup
            ' keys.
            deviceType = ResourceStrings.GetString(82383530)
            modelName = QueryValueText(address, community, protocol, ResourceStrings.GetString(82387172))
            Dim firmware As String = QueryValueText(address, community, protocol, ResourceStrings.GetString(82390491))
            Dim macAddress As String = QueryValueText(address, community, protocol, ResourceStrings.GetString(82439233))
            Dim deviceDescription As String = QueryValueText(address, community, protocol, ResourceStrings.GetString(82442456))
            ' Status is read and mapped as in CollectTonerStatus. The five case/result key pairs
            ' are repeated in each of the three collectors that hold this Select, so a new status
            ' code must be added to each.
            statusCode = QueryValueText(address, community, protocol, ResourceStrings.GetString(82442432))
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
            totalPages = QueryValueInt(address, community, protocol, ResourceStrings.GetString(82387072))
            Dim blackPages As Integer = QueryValueInt(address, community, protocol, ResourceStrings.GetString(82386978))
            Dim colorPages As Integer = QueryValueInt(address, community, protocol, ResourceStrings.GetString(82387410))
            Dim scanPages As Integer = QueryValueInt(address, community, protocol, ResourceStrings.GetString(82387216))
            category = ResourceStrings.GetString(82390056)
            ' Writes the lines in the order total, black, colour, scan. Each uses the same label
            ' key as the matching counter in CollectTonerStatus.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82436922) & CStr(totalPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82443894) & CStr(blackPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82443870) & CStr(colorPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82437485) & CStr(scanPages))
            ' The four colour samples use the same key triples and colours as CollectTonerStatus,
            ' with ReadSnmpSample throughout. There is no waste-toner call in this collector.
            ReadSnmpSample(address, community, protocol, readDate, totalPages, totalPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            ReadSnmpSample(address, community, protocol, readDate, totalPages, totalPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            ReadSnmpSample(address, community, protocol, readDate, totalPages, totalPages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            ReadSnmpSample(address, community, protocol, readDate, totalPages, totalPages, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            Try
                WriteXMLData(address, community, protocol, category, deviceType, modelName, readTime)
                SaveInventoryReport(_deviceName, _deviceSerial, readTime, category, deviceType, modelName, firmware, deviceDescription, statusText, String.Empty, String.Empty, address, macAddress, reportCode, reportGroup)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' Both alert calls run only when the SNMP reads above succeeded, with totalPages as
            ' the count handed to Eventos.
            Alertas = GetDeviceAlerts(address, community, protocol)
            Eventos = _deviceEvents.GetDeviceAlerts(address, community, protocol, modelName, _deviceName, _deviceSerial, totalPages)
        Catch snmpEx As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Collects from ink devices: it reads identity and a single page count, writes three report
    ''' lines, and records five ink cartridges plus waste ink. Its model-name query key, page-count
    ''' key and reportGroup key all differ from the toner collectors.
    ''' </summary>
    Private Sub CollectInkStatus(ByVal address As String, ByVal community As String, ByVal protocol As String)
        Try
            Dim pageCount As Integer
            Dim modelName As String
            Dim deviceType As String
            Dim readDate As String
            Dim statusText As String
            Dim readTime As String
            Dim statusCode As String
            Dim category As String
            Dim communityString As New SnmpSharpNet.OctetString(community)
            Dim agentParams As New SnmpSharpNet.AgentParameters(communityString)
            Dim reportCode As String = ResourceStrings.GetString(82443000)
            Dim reportGroup As String = ResourceStrings.GetString(82393357)
            readTime = Format(Now, ResourceStrings.GetString(82439080))
            readDate = Format(Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            deviceType = ResourceStrings.GetString(82383497)
            ' modelName uses a query key of its own here. The other four collectors share a single
            ' model key.
            modelName = QueryValueText(address, community, protocol, ResourceStrings.GetString(82387537))
            Dim firmware As String = QueryValueText(address, community, protocol, ResourceStrings.GetString(82390491))
            Dim macAddress As String = QueryValueText(address, community, protocol, ResourceStrings.GetString(82439233))
            Dim deviceDescription As String = QueryValueText(address, community, protocol, ResourceStrings.GetString(82442456))
            ' statusCode is not queried in this collector. It is set to String.Empty before the
            ' Select, so no device status feeds statusText here.
            statusCode = String.Empty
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
            ' pageCount is the only counter read. It is written as the total line and passed twice
            ' to every sample and to _deviceEvents.GetDeviceAlerts.
            pageCount = QueryValueInt(address, community, protocol, ResourceStrings.GetString(82439498))
            category = ResourceStrings.GetString(82390056)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82436922) & CStr(pageCount))
            ' The black and colour lines are written with a literal 0 rather than a queried value.
            ' They keep the label keys the toner collectors use for those counters.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82443894) & CStr(0))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82443870) & CStr(0))
            ' The first five key triples are the same resource keys the toner collectors use, but
            ' they are paired with different colours here. For example, the triple the toner
            ' collectors give cyan is given _dh.Color_Black in the next call. Editing a triple's
            ' resources therefore affects both kinds of device.
            ReadSnmpSample(address, community, protocol, readDate, pageCount, pageCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Ink_Cartridge, _dh.Color_Black_MB1, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            ReadSnmpSample(address, community, protocol, readDate, pageCount, pageCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Ink_Cartridge, _dh.Color_Black, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            ReadSnmpSample(address, community, protocol, readDate, pageCount, pageCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Ink_Cartridge, _dh.Color_Yellow, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            ReadSnmpSample(address, community, protocol, readDate, pageCount, pageCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Ink_Cartridge, _dh.Color_Magenta, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            ' The triple the toner collectors use for waste toner is used here for the cyan
            ' cartridge.
            ReadSnmpSample(address, community, protocol, readDate, pageCount, pageCount, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Ink_Cartridge, _dh.Color_Cyan, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            ' Waste ink uses a key triple found nowhere else in this file, and it goes through
            ' ReadSnmpSample, unlike waste toner.
            ReadSnmpSample(address, community, protocol, readDate, pageCount, pageCount, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Waste_Ink, _dh.Color_Na, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            Try
                WriteXMLData(address, community, protocol, category, deviceType, modelName, readTime)
                SaveInventoryReport(_deviceName, _deviceSerial, readTime, category, deviceType, modelName, firmware, deviceDescription, statusText, String.Empty, String.Empty, address, macAddress, reportCode, reportGroup)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' The alert refresh matches the other collectors, with pageCount as the count passed
            ' to Eventos.
            Alertas = GetDeviceAlerts(address, community, protocol)
            Eventos = _deviceEvents.GetDeviceAlerts(address, community, protocol, modelName, _deviceName, _deviceSerial, pageCount)
        Catch snmpEx As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Collects from black-only toner devices. It reads no firmware, MAC, description or status,
    ''' writes six counter lines, and records one black toner plus the waste toner. It uses its own
    ''' reportCode and reportGroup pair.
    ''' </summary>
    Private Sub CollectBlackTonerStatus(ByVal address As String, ByVal community As String, ByVal protocol As String)
        Try
            Dim modelName As String
            Dim readTime As String
            Dim totalPages As Integer
            Dim deviceType As String
            Dim readDate As String
            Dim category As String
            Dim reportCode As String = ResourceStrings.GetString(82439336)
            Dim reportGroup As String = ResourceStrings.GetString(82439333)
            readTime = Format(Now, ResourceStrings.GetString(82439080))
            readDate = Format(Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            deviceType = ResourceStrings.GetString(82383485)
            ' Only the model and counters are queried, so this collector issues fewer requests
            ' than the colour ones. SaveInventoryReport below receives String.Empty for each field
            ' it does not read.
            modelName = QueryValueText(address, community, protocol, ResourceStrings.GetString(82387172))
            totalPages = QueryValueInt(address, community, protocol, ResourceStrings.GetString(82387072))
            ' totalCounter repeats the totalPages query key. Unlike CollectTonerStatus, there are
            ' no colour or large-format reads and no derived totals.
            Dim totalCounter As Integer = QueryValueInt(address, community, protocol, ResourceStrings.GetString(82387072))
            Dim copyCounter As Integer = QueryValueInt(address, community, protocol, ResourceStrings.GetString(82390956))
            Dim printCounter As Integer = QueryValueInt(address, community, protocol, ResourceStrings.GetString(82390876))
            Dim blackCounter As Integer = QueryValueInt(address, community, protocol, ResourceStrings.GetString(82386978))
            Dim scanPages As Integer = QueryValueInt(address, community, protocol, ResourceStrings.GetString(82387216))
            category = ResourceStrings.GetString(82390056)
            ' Writes six lines, each with the same label key as the matching counter in
            ' CollectTonerStatus.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82436922) & CStr(totalPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388777) & CStr(totalCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388490) & CStr(copyCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388976) & CStr(printCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388944) & CStr(blackCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82437485) & CStr(scanPages))
            ' Black toner is recorded through ReadSnmpSampleRounded rather than ReadSnmpSample.
            ' Waste toner uses the key triple that the colour collectors give cyan.
            ReadSnmpSampleRounded(address, community, protocol, readDate, totalPages, totalPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            ReadSnmpSampleDirect(address, community, protocol, readDate, totalPages, totalPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            Try
                WriteXMLData(address, community, protocol, category, deviceType, modelName, readTime)
                ' The firmware, description, status and MAC slots are String.Empty because none
                ' were read. The address is still passed in its usual position.
                SaveInventoryReport(_deviceName, _deviceSerial, readTime, category, deviceType, modelName, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, address, String.Empty, reportCode, reportGroup)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' Alertas and Eventos are refreshed exactly as in the colour collectors, with
            ' totalPages as the count.
            Alertas = GetDeviceAlerts(address, community, protocol)
            Eventos = _deviceEvents.GetDeviceAlerts(address, community, protocol, modelName, _deviceName, _deviceSerial, totalPages)
        Catch snmpEx As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Matches CollectBlackTonerStatus except for its deviceType key and the source of the second
    ''' counter line.
    ''' </summary>
    Private Sub CollectBlackTonerCounters(ByVal address As String, ByVal community As String, ByVal protocol As String)
        Try
            Dim modelName As String
            Dim readTime As String
            Dim totalPages As Integer
            Dim deviceType As String
            Dim readDate As String
            Dim category As String
            Dim reportCode As String = ResourceStrings.GetString(82439336)
            Dim reportGroup As String = ResourceStrings.GetString(82439333)
            readTime = Format(Now, ResourceStrings.GetString(82439080))
            readDate = Format(Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            deviceType = ResourceStrings.GetString(82383461)
            modelName = QueryValueText(address, community, protocol, ResourceStrings.GetString(82387172))
            totalPages = QueryValueInt(address, community, protocol, ResourceStrings.GetString(82387072))
            ' secondaryCounter comes from its own query key but is written under the label key
            ' that CollectBlackTonerStatus uses for totalCounter. The two collectors therefore
            ' fill that label from different sources.
            Dim secondaryCounter As Integer = QueryValueInt(address, community, protocol, ResourceStrings.GetString(82393577))
            Dim copyCounter As Integer = QueryValueInt(address, community, protocol, ResourceStrings.GetString(82390956))
            Dim printCounter As Integer = QueryValueInt(address, community, protocol, ResourceStrings.GetString(82390876))
            Dim blackCounter As Integer = QueryValueInt(address, community, protocol, ResourceStrings.GetString(82386978))
            Dim scanPages As Integer = QueryValueInt(address, community, protocol, ResourceStrings.GetString(82387216))
            category = ResourceStrings.GetString(82390056)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82436922) & CStr(totalPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388777) & CStr(secondaryCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388490) & CStr(copyCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388976) & CStr(printCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388944) & CStr(blackCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82437485) & CStr(scanPages))
            ' Samples match CollectBlackTonerStatus: ReadSnmpSampleRounded for black toner and
            ' ReadSnmpSampleDirect for waste toner, with the same key triples.
            ReadSnmpSampleRounded(address, community, protocol, readDate, totalPages, totalPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            ReadSnmpSampleDirect(address, community, protocol, readDate, totalPages, totalPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, deviceType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            Try
                WriteXMLData(address, community, protocol, category, deviceType, modelName, readTime)
                ' This is the same save call as in CollectBlackTonerStatus, differing only through
                ' deviceType.
                SaveInventoryReport(_deviceName, _deviceSerial, readTime, category, deviceType, modelName, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, address, String.Empty, reportCode, reportGroup)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            Alertas = GetDeviceAlerts(address, community, protocol)
            Eventos = _deviceEvents.GetDeviceAlerts(address, community, protocol, modelName, _deviceName, _deviceSerial, totalPages)
        Catch snmpEx As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub
End Class
