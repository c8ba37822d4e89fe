' Polls one printer over SNMP with a single GET of 23 variables. The reply becomes report lines,
' per-supply detail lines, saved supply levels, alerts, events and an XML and inventory record,
' plus two extra counters read from a web page on the device. The reply is read purely by
' position, so the order of the VbList.Add calls and the indexes read afterwards must stay in
' step. Device identity comes from the shared fields _deviceName and _deviceSerial rather than
' from parameters. After the request succeeds, the counter, web, supply and report stages each
' have their own Try, so a failure in one is logged and the later stages still run.
Partial Public Class GetData


    Private Sub PollSnmpDevice2(ByVal deviceIp As String, ByVal community As String, ByVal versionText As String)
        Try

            ' Declared as Object, so Pdu and VbList on the reply are reached through late binding;
            ' the packet assigned in the Select below is replaced by the reply from
            ' target.Request.
            Dim result As Object
            Dim pdu As SnmpSharpNet.Pdu
            Dim pageCount As Integer
            Dim modelName As String
            Dim defaultText As String
            Dim systemDescription As String
            Dim secondValue As String
            Dim thirdValue As String
            Dim typeText As String
            Dim typeCode As String
            Dim counter1 As Integer
            ' Declared outside the inner Try so the value stays in scope for the supply block; if
            ' the counter block fails before counter2 is assigned, it stays 0 there.
            Dim counter2 As Integer


            Dim communityString As New SnmpSharpNet.OctetString(community)
            Dim parameters As New SnmpSharpNet.AgentParameters(communityString)


            Dim extraText1 As String = ResourceStrings.GetString(82443000)

            Dim extraText2 As String = ResourceStrings.GetString(82437233)
            Dim timestamp As String
            Dim fileTimestamp As String


            ' The two timestamps come from separate Date.Now reads with different format strings:
            ' timestamp goes into report and detail lines and the XML and inventory output, while
            ' fileTimestamp is passed only to SaveSupplyLevel.
            timestamp = Format(Date.Now, ResourceStrings.GetString(82439080))

            fileTimestamp = Format(Date.Now, ResourceStrings.GetString(82413824))


            ' Clearing here leaves the lists holding only this device's lines, so anything from a
            ' previous poll must be taken out before calling again.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Upper-casing and trimming make the match ignore case and surrounding spaces; if no
            ' case matches, parameters.Version keeps whatever AgentParameters set by default.
            Select Case versionText.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    parameters.Version = SnmpSharpNet.SnmpVersion.Ver1
                    result = New SnmpSharpNet.SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    parameters.Version = SnmpSharpNet.SnmpVersion.Ver2
                    result = New SnmpSharpNet.SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    parameters.Version = SnmpSharpNet.SnmpVersion.Ver3
                    result = New SnmpSharpNet.SnmpV3Packet()
            End Select


            Dim address As New SnmpSharpNet.IpAddress(deviceIp)
            ' Port 161, a 2000 ms timeout and one retry.
            Dim target As New SnmpSharpNet.UdpTarget(address, 161, 2000, 1)


            ' One GET carries every identifier, and the reply varbinds are read back by the
            ' position they were added in.
            pdu = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            'to our GET request.

            pdu.VbList.Add(ResourceStrings.GetString(82386066))
            pdu.VbList.Add(ResourceStrings.GetString(82439233))
            pdu.VbList.Add(ResourceStrings.GetString(82442456))

            pdu.VbList.Add(ResourceStrings.GetString(82442432))


            pdu.VbList.Add(ResourceStrings.GetString(82357710))

            pdu.VbList.Add(ResourceStrings.GetString(82357666))

            pdu.VbList.Add(ResourceStrings.GetString(82436163))
            pdu.VbList.Add(ResourceStrings.GetString(82436187))

            ' From here on, index 8 is parsed as the page count, and indexes 9 to 12 and 14 are
            ' read as further counters.
            pdu.VbList.Add(ResourceStrings.GetString(82346648))
            pdu.VbList.Add(ResourceStrings.GetString(82352847))
            pdu.VbList.Add(ResourceStrings.GetString(82352558))
            pdu.VbList.Add(ResourceStrings.GetString(82357638))
            pdu.VbList.Add(ResourceStrings.GetString(82346456))
            pdu.VbList.Add(ResourceStrings.GetString(82346456))
            pdu.VbList.Add(ResourceStrings.GetString(82357546))
            ' Indexes 15 to 22 are read below as four description and level pairs, one per toner
            ' color.
            pdu.VbList.Add(ResourceStrings.GetString(82346419))
            pdu.VbList.Add(ResourceStrings.GetString(82346378))

            pdu.VbList.Add(ResourceStrings.GetString(82351777))
            pdu.VbList.Add(ResourceStrings.GetString(82353042))
            pdu.VbList.Add(ResourceStrings.GetString(82351736))
            pdu.VbList.Add(ResourceStrings.GetString(82353005))
            pdu.VbList.Add(ResourceStrings.GetString(82351699))
            pdu.VbList.Add(ResourceStrings.GetString(82352964))

            ' Close sits in Finally so the UDP target is released even when Request throws.
            Try
                ' A timeout or agent error surfaces as SnmpException and jumps to the final catch,
                ' so no later stage runs for this device and the cleared lists stay empty.
                result = target.Request(pdu, parameters)
            Finally
                target.Close()
            End Try


            systemDescription = result.Pdu.VbList(0).Value.ToString
            ' Unlike the surrounding values, defaultText is a fixed resource string and does not
            ' come from the reply.
            defaultText = ResourceStrings.GetString(82433409)

            secondValue = result.Pdu.VbList(1).Value.ToString
            thirdValue = result.Pdu.VbList(2).Value.ToString


            typeText = String.Empty

            ' An index 3 value not listed in the cases leaves typeText empty, and that empty text
            ' is what the inventory report receives.
            typeCode = result.Pdu.VbList(3).Value.ToString
            Select Case typeCode
                Case ResourceStrings.GetString(82437027)
                    typeText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    typeText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    typeText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    typeText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    typeText = ResourceStrings.GetString(82436943)
            End Select

            modelName = result.Pdu.VbList(4).Value.ToString
            Dim fifthValue As String = result.Pdu.VbList(5).Value.ToString
            ' Indexes 6 and 7 have a resource-defined substring removed before HexToString
            ' converts them.
            Dim hexText1 As String = HexToString(result.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim hexText2 As String = HexToString(result.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' CInt sits outside the inner Try blocks, so non-numeric text throws an
            ' InvalidCastException that the SnmpException handler does not catch; it goes to the
            ' caller and nothing after this line is produced.
            pageCount = CInt(result.Pdu.VbList(8).Value.ToString)

            ' Every report line shares one prefix of device name, serial, timestamp and model
            ' joined by the same separator, followed by a label and value; this first one carries
            ' the page count.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82436922) & CStr(pageCount))

            Try

                ' Assigning the string to an Integer relies on implicit conversion, so non-numeric
                ' text throws here. Lines already added remain, and the counters after the failing
                ' one are skipped.
                counter1 = result.Pdu.VbList(9).Value.ToString
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82443894) & CStr(counter1))

                counter2 = result.Pdu.VbList(10).Value.ToString
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82443870) & CStr(counter2))

                Dim counter3 As Integer = result.Pdu.VbList(11).Value.ToString
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82437526) & CStr(counter3))

                Dim counter4 As Integer = result.Pdu.VbList(12).Value.ToString
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82437538) & CStr(counter4))

                Dim counter5 As Integer = result.Pdu.VbList(14).Value.ToString
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82390642) & CStr(counter5))

            Catch ex As Exception
                ' Each error entry is framed by a separator line at both ends, and each inner line
                ' is stamped with the current time; GravaLogError is called once the block is
                ' queued.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82353988))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceIp)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try


            Try

                ' The page is fetched once with WebClient only to trace its raw content, then
                ' requested again through Web_Request2 for parsing.
                Dim vHtml As Net.WebClient = New Net.WebClient()

                Dim pageText As String = vHtml.DownloadString(ResourceStrings.GetString(82381403) & deviceIp & ResourceStrings.GetString(82346555))

                _logger.TraceLog(ResourceStrings.GetString(82355896), pageText)

                ' The text is split on carriage return only, so each piece may keep a leading line
                ' feed; the Trim calls below strip it before conversion.
                Dim lines As String() = Web_Request2(ResourceStrings.GetString(82381403) & deviceIp & ResourceStrings.GetString(82346555), ResourceStrings.GetString(82346521)).Split(ControlChars.Cr)

                Dim x As Integer

                For x = 0 To lines.Count - 1
                    _logger.TraceLog(ResourceStrings.GetString(82430517), lines(x))
                Next

                ' Line positions 10 and 4 are fixed. With "1234" plus a line feed in lines(10),
                ' Trim gives "1234" and webCounter1 becomes 1234. Fewer than 11 lines, or
                ' non-numeric text there, throws before either line is added. A bad lines(4) still
                ' leaves the first line in place.
                Dim webCounter1 As Integer = lines(10).Trim

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82437499) & CStr(webCounter1))

                Dim webCounter2 As Integer = lines(4).Trim

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82437485) & CStr(webCounter2))


            Catch ex As Exception
                ' Web failures go only to the trace log, keyed by device address, and never reach
                ' _errorLog or GravaLogError.
                _logger.TraceLog(deviceIp, ResourceStrings.GetString(82357169))

                _logger.TraceLog(deviceIp, ex.Message)

            End Try


            Try

                ' Four blocks follow, reading index pairs 15/16, 17/18, 19/20 and 21/22 with
                ' colors cyan, magenta, yellow and black from _dh. Each adds a detail line and
                ' then calls SaveSupplyLevel with the same values. A failure stops the remaining
                ' blocks, but rows already added and saved are kept.
                Dim supplyDescription As String = result.Pdu.VbList(15).Value.ToString
                Dim supplySerial As String = _dh.Spl_Serial_Doc
                Dim supplyNote As String = String.Empty
                Dim supplyType As String = _dh.Toner
                ' The level string is converted implicitly to Integer, so non-numeric text throws
                ' and is caught below.
                Dim supplyLevel As Integer = result.Pdu.VbList(16).Value.ToString
                Dim supplyColor As String = _dh.Color_Cyan

                ' The detail line repeats the report prefix, then the count, description, serial,
                ' empty note, type, level and color, all joined by the same separator.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & CStr(pageCount) & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyNote & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)

                Me.SaveSupplyLevel(_deviceName, _deviceSerial, fileTimestamp, systemDescription, defaultText, modelName, supplyType, supplyColor, supplyDescription, pageCount, supplySerial, supplyLevel)

                supplyDescription = result.Pdu.VbList(17).Value.ToString
                supplySerial = _dh.Spl_Serial_Doc
                supplyNote = String.Empty
                supplyType = _dh.Toner
                supplyLevel = result.Pdu.VbList(18).Value.ToString
                supplyColor = _dh.Color_Magenta

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & CStr(counter2) & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyNote & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)

                Me.SaveSupplyLevel(_deviceName, _deviceSerial, fileTimestamp, systemDescription, defaultText, modelName, supplyType, supplyColor, supplyDescription, counter2, supplySerial, supplyLevel)

                supplyDescription = result.Pdu.VbList(19).Value.ToString
                supplySerial = _dh.Spl_Serial_Doc
                supplyNote = String.Empty
                supplyType = _dh.Toner
                supplyLevel = result.Pdu.VbList(20).Value.ToString
                supplyColor = _dh.Color_Yellow

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & CStr(counter2) & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyNote & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)

                Me.SaveSupplyLevel(_deviceName, _deviceSerial, fileTimestamp, systemDescription, defaultText, modelName, supplyType, supplyColor, supplyDescription, counter2, supplySerial, supplyLevel)

                supplyDescription = result.Pdu.VbList(21).Value.ToString
                supplySerial = _dh.Spl_Serial_Doc
                supplyNote = String.Empty
                supplyType = _dh.Toner
                supplyLevel = result.Pdu.VbList(22).Value.ToString
                supplyColor = _dh.Color_Black

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & CStr(counter2) & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyNote & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)

                Me.SaveSupplyLevel(_deviceName, _deviceSerial, fileTimestamp, systemDescription, defaultText, modelName, supplyType, supplyColor, supplyDescription, counter2, supplySerial, supplyLevel)


            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82350314))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceIp)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

            ' Alerts and events run outside any inner Try, so only an SnmpException from them is
            ' handled, by the final catch; events also receive the model, device identity and page
            ' count.
            Me.Alertas = Me.GetDeviceAlerts(deviceIp, community, versionText)

            Me.Eventos = Me._deviceEvents.GetDeviceAlerts(deviceIp, community, versionText, modelName, _deviceName, _deviceSerial, pageCount)

            Try

                ' The XML data is written before the inventory report, so if WriteXMLData throws,
                ' SaveInventoryReport is skipped for this poll.
                Me.WriteXMLData(deviceIp, community, versionText, defaultText, systemDescription, modelName, timestamp)

                ' The inventory receives reply values by position: index 0 as systemDescription, 1
                ' as secondValue, 2 as thirdValue, 5 as fifthValue, the decoded indexes 6 and 7,
                ' and the type label, along with the address and the two resource texts read at
                ' the start.
                Me.SaveInventoryReport(_deviceName, _deviceSerial, timestamp, defaultText, systemDescription, modelName, fifthValue, thirdValue, typeText, hexText1, hexText2, deviceIp, secondValue, extraText1, extraText2)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' Only SnmpException lands here; other exception types raised outside the inner Try
            ' blocks propagate to the caller.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82350242))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceIp)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

    End Sub


End Class
