' Polls one networked device for status and counters, and turns the answers into report lines,
' toner data, alerts, events, an XML record and an inventory record. ImportDeviceStatus fetches
' each value with its own QueryValueText or QueryValueInt call. PollSnmpDevice16 sends one SNMP
' Get carrying nine entries, and also reads eight pages from the device's web interface into
' _detailLines. Both methods clear the shared _reportLines buffer first, read the class fields
' _deviceName and _deviceSerial, set Alertas and Eventos, and call WriteXMLData before
' SaveInventoryReport. Failures are appended to _errorLog as framed blocks, which GravaLogError
' then writes out.
Imports SnmpSharpNet

Partial Public Class GetData

#Region " Colector XL1 : Scan DevicesV3 "

    ''' <summary>
    ''' Collects one device's values through the class query helpers, one request per value. It then
    ''' hands them on in a fixed order: report line, StoreTonerPercent, alerts, events, then XML and
    ''' inventory. Only SnmpException is caught at this level, so any other exception from the
    ''' queries or from StoreTonerPercent leaves the method.
    ''' </summary>
    Private Sub ImportDeviceStatus(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal force As Boolean)
        Try
            Dim deviceType As String
            Dim modelName As String
            Dim typeCode As String
            Dim pageCount As Integer
            Dim timestamp As String
            Dim primaryValue As String
            Dim primaryToken As String

            ' These are fixed values passed unchanged to SaveInventoryReport. PollSnmpDevice16
            ' uses the same assetTag resource but a different resource for assetCode.
            Dim assetCode As String = ResourceStrings.GetString(82439336)
            Dim assetTag As String = ResourceStrings.GetString(82439333)

            ' The timestamp is taken once, so the report line, the XML record and the inventory
            ' record all carry the same time. Error log entries call Date.Now again for each line
            ' instead.
            timestamp = Format(Date.Now, ResourceStrings.GetString(82439080))
            ' dateText uses a second format and is only passed to StoreTonerPercent.
            Dim dateText As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Because the buffer is cleared here, after this method runs _reportLines holds only
            ' this device's line.
            _reportLines.Clear()

            ' primaryValue is passed together with primaryToken to StoreTonerPercent, WriteXMLData
            ' and SaveInventoryReport.
            primaryValue = QueryValueText(ip, community, version, ResourceStrings.GetString(82386066))

            ' Here the token is a fixed resource string. PollSnmpDevice16 instead takes it from
            ' the first space-separated word of the queried value.
            primaryToken = ResourceStrings.GetString(82433432)

            Dim secondaryValue As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82439233))
            Dim tertiaryValue As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442456))

            deviceType = String.Empty
            ' The five code-to-type pairs are the same as in PollSnmpDevice16, so a change to the
            ' mapping has to be made in both places.
            typeCode = QueryValueText(ip, community, version, ResourceStrings.GetString(82442432))
            ' A type code that matches no case leaves deviceType empty. That empty value is passed
            ' on to SaveInventoryReport.
            Select Case typeCode
                Case Is = ResourceStrings.GetString(82437027)
                    deviceType = ResourceStrings.GetString(82436987)
                Case Is = ResourceStrings.GetString(82437019)
                    deviceType = ResourceStrings.GetString(82436983)
                Case Is = ResourceStrings.GetString(82437011)
                    deviceType = ResourceStrings.GetString(82436965)
                Case Is = ResourceStrings.GetString(82437003)
                    deviceType = ResourceStrings.GetString(82436958)
                Case Is = ResourceStrings.GetString(82436995)
                    deviceType = ResourceStrings.GetString(82436943)
            End Select

            ' The model name feeds the report line, StoreTonerPercent, the event query, the XML
            ' record and the inventory record.
            modelName = QueryValueText(ip, community, version, ResourceStrings.GetString(82368311))

            ' On this path total1 and total2 stay empty when they reach SaveInventoryReport; only
            ' PollSnmpDevice16 fills them, from the web pages.
            Dim total1 As String = String.Empty
            Dim total2 As String = String.Empty
            ' labelText is read only to be passed to SaveInventoryReport.
            Dim labelText As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82370789))
            ' The counter is read through QueryValueInt, so empty or non-numeric text gives 0.
            pageCount = QueryValueInt(ip, community, version, ResourceStrings.GetString(82370678))

            ' The line joins name, serial, timestamp and model with one separator, then uses
            ' another separator before the counter. When the counter query gives 0, the line ends
            ' with that second separator followed by "0".
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82436922) & pageCount)

            ' pageCount is passed for two separate count arguments. The toner and black colour
            ' codes come from _dh, and one text argument is left empty.
            StoreTonerPercent(ip, community, version, dateText, pageCount, pageCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), String.Empty, _dh.Toner, _dh.Color_Black, primaryValue, primaryToken, _deviceSerial, modelName)

            ' Alertas and Eventos are assigned before the XML step, so a failure in WriteXMLData
            ' or SaveInventoryReport does not clear them.
            Alertas = GetDeviceAlerts(ip, community, version)

            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, modelName, _deviceName, _deviceSerial, pageCount)

            '- Gravação de XML 
            Try
                ' Any exception from these two calls is caught below, so the method returns
                ' normally after logging it.
                WriteXMLData(ip, community, version, primaryToken, primaryValue, modelName, timestamp)
                '-

                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, primaryToken, primaryValue, modelName, labelText, tertiaryValue, deviceType, total1, total2, ip, secondaryValue, assetCode, assetTag)

            Catch ex As Exception
                ' Each error block has four entries: an opening rule line, a time-stamped message,
                ' the time-stamped exception text, and a closing rule line. GravaLogError then
                ' writes the collected entries.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' The SNMP failure block also records the ip, so the failing device can be identified
            ' in the log.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392920))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Gathers the same kind of data as ImportDeviceStatus, but from a single SNMP Get reply, and
    ''' adds two more counters and rows read from web pages. The Get, the report lines, the alerts
    ''' and the XML and inventory step run in that order. Web and XML failures are caught locally,
    ''' while SnmpException is caught at the outer level and any other exception, such as a failed
    ''' CInt conversion, propagates to the caller.
    ''' </summary>
    Private Sub PollSnmpDevice16(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal force As Boolean)
        Try
            Dim packet As Object
            Dim request As Pdu
            Dim modelName As String
            Dim timestamp As String
            Dim deviceType As String
            Dim pageCount As Integer
            Dim typeCode As String
            Dim parameters As AgentParameters
            Dim column1() As String
            Dim column2() As String
            Dim column3() As String
            Dim column4() As String
            Dim column5() As String
            Dim column6() As String
            Dim primaryValue As String
            Dim totalsB() As String
            Dim primaryTokens() As String
            Dim total1 As String
            Dim total2 As String

            ' AgentParameters takes the community as an OctetString rather than a plain String.
            Dim communityString As OctetString = New OctetString(community)
            parameters = New AgentParameters(communityString)
            Dim assetCode As String = ResourceStrings.GetString(82443000)
            Dim assetTag As String = ResourceStrings.GetString(82439333)

            timestamp = Format(Date.Now, ResourceStrings.GetString(82439080))

            ' Both buffers are cleared here, so they only ever hold rows for the device polled
            ' most recently.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The version is upper-cased and trimmed before comparison, so letter case and
            ' surrounding spaces in the setting do not affect which SNMP version is chosen.
            Select Case version.ToUpper.Trim
                Case Is = ResourceStrings.GetString(82414588)
                    parameters.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case Is = ResourceStrings.GetString(82414568)
                    parameters.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case Is = ResourceStrings.GetString(82414564)
                    parameters.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet
            End Select

            Dim agentAddress As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(ip)
            ' The target uses UDP port 161 with a 2000 millisecond timeout and one retry per
            ' request.
            Dim target As UdpTarget = New UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)
            ' Nine entries are added here. The reads below pass positions 0 through 8 in this same
            ' order, so inserting or reordering an entry shifts every value after it.
            request = New Pdu(PduType.Get)
            request.VbList.Add(ResourceStrings.GetString(82412720))
            request.VbList.Add(ResourceStrings.GetString(82391976))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82368311))
            request.VbList.Add(ResourceStrings.GetString(82370789))
            request.VbList.Add(ResourceStrings.GetString(82370678))
            request.VbList.Add(ResourceStrings.GetString(82372839))
            request.VbList.Add(ResourceStrings.GetString(82372784))
            Try
                ' The Finally block releases the target's socket even when Request throws. An
                ' SnmpException still reaches the outer handler.
                packet = target.Request(request, parameters)
            Finally
                target.Close()
            End Try

            ' Late-bound CallByName calls walk a property chain on the reply, with the middle call
            ' taking the position index, and the final value is converted with ToString.
            primaryValue = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' Splitting on a space makes primaryTokens(0) the text before the first space. For
            ' example, "AB 12" gives "AB", and a value with no space gives the whole string.
            primaryTokens = primaryValue.Split(New Char() {" "c})

            Dim secondaryValue As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim tertiaryValue As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' Identifica o Tipo do Dispositivo
            deviceType = String.Empty
            ' Position 3 holds the type code, which goes through the same five-way mapping as in
            ' ImportDeviceStatus.
            typeCode = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Select Case typeCode
                Case Is = ResourceStrings.GetString(82437027)
                    deviceType = ResourceStrings.GetString(82436987)
                Case Is = ResourceStrings.GetString(82437019)
                    deviceType = ResourceStrings.GetString(82436983)
                Case Is = ResourceStrings.GetString(82437011)
                    deviceType = ResourceStrings.GetString(82436965)
                Case Is = ResourceStrings.GetString(82437003)
                    deviceType = ResourceStrings.GetString(82436958)
                Case Is = ResourceStrings.GetString(82436995)
                    deviceType = ResourceStrings.GetString(82436943)
            End Select

            ' Five substrings are removed in sequence from the position 4 text, each Replace
            ' working on the previous result, before HexToString converts what is left.
            modelName = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' The position 5 text gets the same removal and HexToString conversion as the model
            ' name.
            Dim labelText As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' Positions 6 to 8 are converted with CInt. Unlike QueryValueInt, CInt throws on empty
            ' or non-numeric text, and the SnmpException handler does not catch that.
            pageCount = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            Dim secondCount As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            Dim thirdCount As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            total1 = String.Empty
            total2 = String.Empty

            ' Three report lines share the same prefix. They differ only in the separator text
            ' before each of the three counters.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82436922) & pageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82443894) & secondCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82443870) & thirdCount)

            ' Web reads have their own Try. If the printer's web interface fails, the error is
            ' logged and polling goes on, with total1 and total2 left empty for SaveInventoryReport.
            Try
                ' Each page is fetched with Web_Request, using an address built around the ip plus
                ' a second argument, and the returned text is split on carriage returns through a
                ' late-bound call. The six column pages share one path and the two totals pages
                ' share another.
                column1 = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82371891)), ResourceStrings.GetString(82356832), CallType.Method, ControlChars.Cr), String())
                column2 = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82373894)), ResourceStrings.GetString(82356832), CallType.Method, ControlChars.Cr), String())
                column3 = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82372336)), ResourceStrings.GetString(82356832), CallType.Method, ControlChars.Cr), String())
                column4 = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82372291)), ResourceStrings.GetString(82356832), CallType.Method, ControlChars.Cr), String())
                column5 = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82373981)), ResourceStrings.GetString(82356832), CallType.Method, ControlChars.Cr), String())
                column6 = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82374046)), ResourceStrings.GetString(82356832), CallType.Method, ControlChars.Cr), String())
                Dim totalsA() As String = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82372236), ResourceStrings.GetString(82372192)), ResourceStrings.GetString(82356832), CallType.Method, ControlChars.Cr), String())
                totalsB = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82372236), ResourceStrings.GetString(82372149)), ResourceStrings.GetString(82356832), CallType.Method, ControlChars.Cr), String())

                ' Detail rows use elements 1 to 4 of each column array, and element 0 is never
                ' used. If column3 had only four elements, the rows for indices 1 to 3 would be
                ' added and index 4 would throw. The catch below would then leave those three rows
                ' in _detailLines.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & column1(1) & ResourceStrings.GetString(82438990) & column2(1) & ResourceStrings.GetString(82438990) & column3(1) & ResourceStrings.GetString(82438990) & column4(1) & ResourceStrings.GetString(82438990) & column5(1) & ResourceStrings.GetString(82438990) & column6(1))

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & column1(2) & ResourceStrings.GetString(82438990) & column2(2) & ResourceStrings.GetString(82438990) & column3(2) & ResourceStrings.GetString(82438990) & column4(2) & ResourceStrings.GetString(82438990) & column5(2) & ResourceStrings.GetString(82438990) & column6(2))

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & column1(3) & ResourceStrings.GetString(82438990) & column2(3) & ResourceStrings.GetString(82438990) & column3(3) & ResourceStrings.GetString(82438990) & column4(3) & ResourceStrings.GetString(82438990) & column5(3) & ResourceStrings.GetString(82438990) & column6(3))

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & column1(4) & ResourceStrings.GetString(82438990) & column2(4) & ResourceStrings.GetString(82438990) & column3(4) & ResourceStrings.GetString(82438990) & column4(4) & ResourceStrings.GetString(82438990) & column5(4) & ResourceStrings.GetString(82438990) & column6(4))

                ' The totals come from the last element of each split. For example, "a", CR, "b"
                ' gives "b". Text that ends in a carriage return gives an empty last element.
                ' total1 comes from totalsB and total2 from totalsA.
                total1 = totalsB(totalsB.Count - 1)
                total2 = totalsA(totalsA.Count - 1)

            Catch ex As Exception
                ' This block records a web read failure, and the method then goes on to the alerts
                ' and the XML step.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82378725))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alertas and Eventos are set whether or not the web reads succeeded.
            Alertas = GetDeviceAlerts(ip, community, version)

            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, modelName, _deviceName, _deviceSerial, pageCount)

            '- Gravação de XML 
            Try
                ' XML and asset writing share one Try. If WriteXMLData fails, SaveInventoryReport is
                ' skipped, and the error is logged instead of propagating.
                WriteXMLData(ip, community, version, primaryTokens(0), primaryValue, modelName, timestamp)
                '-

                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, primaryTokens(0), primaryValue, modelName, labelText, tertiaryValue, deviceType, total1, total2, ip, secondaryValue, assetCode, assetTag)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' An SNMP failure anywhere in the method skips all later steps, including alerts,
            ' events and the XML and inventory step, and logs the ip with the message.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392920))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

#End Region

End Class
