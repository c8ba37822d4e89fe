' Polls one device over SNMP with a single Get request and turns the response into counter, supply
' and inventory records. PollDevice92 builds agent parameters from the community and version and
' sends one request carrying nineteen entries. It then reads values from the response by position
' through late-bound CallByName chains. Counters go to _reportLines, per-colour toner levels go to
' _detailLines and SaveSupplyLevel, and device identity goes to WriteXMLData and
' SaveInventoryReport after alerts and events are fetched. Each later stage has its own Try, so a
' failure there is logged through _errorLog and GravaLogError while the stages after it still run.
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Declarations"


#End Region

#Region "GetCounters"

    ''' <summary>
    ''' Queries the device at ip and records its counters, toner levels and identity in the class's
    ''' shared buffers and stores. The outer handler catches only SnmpSharpNet.SnmpException. Any
    ''' other exception raised outside the inner Try blocks reaches the caller, such as a Nothing
    ''' snmpversion, a bad ip, or a non-numeric total counter at CInt.
    ''' </summary>
    Private Sub PollDevice92(ByVal ip As String, ByVal readcommunity As String, ByVal snmpversion As String, ByVal deviceweb As Boolean)

        Try
            ' Declared as Object so the CallByName chains below can read whichever packet type
            ' Request returns without a cast.
            Dim result As Object 'Response Pdu version dependent
            Dim req As Pdu       ' Request PDU

            ' SNMP community string
            Dim oCommunity As OctetString

            'Define Agent parameters class
            Dim aparam As AgentParameters

            Dim desco15 As String
            Dim desco16_colorall As String
            Dim desco17 As String
            Dim supplyType As String
            Dim supplyLevel As Integer
            Dim supplyColor As String

            Dim modelo As String
            Dim serialnumber As String
            Dim deviceNumber As String
            Dim infoValue1 As String
            Dim infoValue2 As String
            Dim infoValue3 As String
            Dim hexValue1 As String
            Dim hexValue2 As String
            Dim statusCode As String
            Dim statusText As String

            Dim totalCounter As Integer
            Dim remainingCounter As Integer

            Dim hrefWebPage As String
            Dim ipLocation As String
            Dim lastUpdate As String
            Dim lastscanned As String

            ' The same community string feeds the request here and is passed on to
            ' GetDeviceAlerts, _deviceEvents and WriteXMLData later.
            oCommunity = New OctetString(readcommunity)

            aparam = New AgentParameters(oCommunity)

            hrefWebPage = ResourceStrings.GetString(82443000)
            ipLocation = ResourceStrings.GetString(82439333)
            ' lastscanned keeps date and time and is used in report, detail and inventory rows and
            ' WriteXMLData. lastUpdate keeps only the date and goes to SaveSupplyLevel.
            lastscanned = Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss")
            lastUpdate = Format(DateTime.Now, "dd/MM/yyyy")

            ' These buffers are class fields shared with the rest of GetData, so they are emptied
            ' first and hold only this device's rows once the method finishes.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Trimmed and upper-cased, so " v2 " selects V2. Any other text matches no case: the
            ' version stays at the AgentParameters default and result stays Nothing until Request
            ' overwrites it.
            Select Case snmpversion.ToUpper.Trim
                Case "V1"
                    aparam.Version = SnmpSharpNet.SnmpVersion.Ver1
                    result = New SnmpV1Packet
                Case "V2"
                    aparam.Version = SnmpSharpNet.SnmpVersion.Ver2
                    result = New SnmpV2Packet
                Case "V3"
                    aparam.Version = SnmpSharpNet.SnmpVersion.Ver3
                    result = New SnmpV3Packet
            End Select

            ' Construct target

            Dim ipa As New IpAddress(ip)
            ' SnmpSharpNet UdpTarget with port 161, a 2000 ms timeout and one retry.
            Dim target As New UdpTarget(ipa, 161, 2000, 1)

            req = New Pdu(PduType.Get)

            ' The reads below pick values by index 0 to 18, so the order of these Add calls must
            ' stay in step with those indexes.
            req.VbList.Add(ResourceStrings.GetString(82412720))
            req.VbList.Add(ResourceStrings.GetString(82347510))
            req.VbList.Add(ResourceStrings.GetString(82439209))
            req.VbList.Add(ResourceStrings.GetString(82436139))
            req.VbList.Add(ResourceStrings.GetString(82346057))
            req.VbList.Add(ResourceStrings.GetString(82346028))
            req.VbList.Add(ResourceStrings.GetString(82397990))
            req.VbList.Add(ResourceStrings.GetString(82398015))
            req.VbList.Add(ResourceStrings.GetString(82346648))
            req.VbList.Add(ResourceStrings.GetString(82352847))
            req.VbList.Add(ResourceStrings.GetString(82347468))
            req.VbList.Add(ResourceStrings.GetString(82439468))
            req.VbList.Add(ResourceStrings.GetString(82353677))
            req.VbList.Add(ResourceStrings.GetString(82439774))
            req.VbList.Add(ResourceStrings.GetString(82350096))
            req.VbList.Add(ResourceStrings.GetString(82398913))
            req.VbList.Add(ResourceStrings.GetString(82350570))
            req.VbList.Add(ResourceStrings.GetString(82398882))
            req.VbList.Add(ResourceStrings.GetString(82350532))

            Try
                ' Close runs in Finally, so the socket is released even when Request throws. After
                ' this call, each value is read by taking a named property of result, an indexed
                ' member at the given position, and a property of that, then calling ToString.
                result = target.Request(req, aparam)
            Finally
                target.Close()
            End Try

            'Command response processing

            modelo = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Unlike the other identity fields, the serial number comes from a resource string,
            ' not from the response.
            serialnumber = ResourceStrings.GetString(82433409)

            infoValue1 = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            infoValue2 = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString

            statusText = String.Empty
            ' The status value is compared as text against five resource strings. If none matches,
            ' statusText stays empty and that empty text goes to the inventory report.
            statusCode = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString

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

            deviceNumber = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            infoValue3 = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' A resource-string substring is stripped from the raw text before HexToString
            ' converts it. The same is done for hexValue2.
            hexValue1 = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            hexValue2 = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' CInt throws InvalidCastException on non-numeric text. It is not inside an inner Try,
            ' and the outer handler does not catch it, so it leaves the method before any report
            ' line is written.
            totalCounter = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' Rows are semicolon-separated: device name, device serial, scan time, then the device
            ' number joined to a resource-string label and the counter value.
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & lastscanned & ";" & deviceNumber & ResourceStrings.GetString(82436922) & totalCounter)

            Try

                ' The partial counter and the derived remaining counter are guarded together. If
                ' this read or CInt fails, neither row is added.
                Dim partialCounter As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & lastscanned & ";" & deviceNumber & ResourceStrings.GetString(82443894) & partialCounter)

                ' Example: a total of 1500 and a partial of 400 give a remaining of 1100. If the
                ' Try fails before this line, remainingCounter keeps its default 0, and the three
                ' colour calls below save 0.
                remainingCounter = totalCounter - partialCounter

                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & lastscanned & ";" & deviceNumber & ResourceStrings.GetString(82443870) & remainingCounter)

            Catch ex As Exception
                ' Errors are framed by two "Error" markers, with a timestamp on each detail line,
                ' and GravaLogError is called to persist them.
                _errorLog.Add("Error")
                _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " - At get alternate Color Counters")
                _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " : " & ip)
                _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " : " & ex.Message)
                _errorLog.Add("Error")
                GravaLogError()
            End Try

            ' Toner entries are read in pairs, a text value then a level at the next index: black
            ' 11 and 12, cyan 13 and 14, magenta 15 and 16, yellow 17 and 18. A failure skips the
            ' colours after it but keeps rows already added and saved.
            Try
                ' Black
                desco15 = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString
                desco16_colorall = String.Empty
                desco17 = String.Empty
                ' desco16_colorall and desco17 are cleared for every colour, so the detail row
                ' always carries two empty fields in those positions.
                supplyType = _dh.Toner
                supplyLevel = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Black

                ' Detail rows carry totalCounter for every colour, whatever is passed to
                ' SaveSupplyLevel.
                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & lastscanned & ";" & deviceNumber & ";" & totalCounter & ";" & desco15 & ";" & desco16_colorall & ";" & desco17 & ";" & supplyType & ";" & supplyLevel & ";" & supplyColor)
                ' Black is saved with totalCounter.
                SaveSupplyLevel(_deviceName, _deviceSerial, lastUpdate, modelo, serialnumber, deviceNumber, supplyType, supplyColor, desco15, totalCounter, desco16_colorall, supplyLevel)

                ' Cyan
                desco15 = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString
                desco16_colorall = String.Empty
                desco17 = String.Empty
                supplyType = _dh.Toner
                supplyLevel = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Cyan

                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & lastscanned & ";" & deviceNumber & ";" & totalCounter & ";" & desco15 & ";" & desco16_colorall & ";" & desco17 & ";" & supplyType & ";" & supplyLevel & ";" & supplyColor)

                ' Cyan, and magenta and yellow below, are saved with remainingCounter, which is 0
                ' if the partial counter could not be read.
                SaveSupplyLevel(_deviceName, _deviceSerial, lastUpdate, modelo, serialnumber, deviceNumber, supplyType, supplyColor, desco15, remainingCounter, desco16_colorall, supplyLevel)

                ' Magenta
                desco15 = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString
                desco16_colorall = String.Empty
                desco17 = String.Empty
                supplyType = _dh.Toner
                supplyLevel = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Magenta

                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & lastscanned & ";" & deviceNumber & ";" & totalCounter & ";" & desco15 & ";" & desco16_colorall & ";" & desco17 & ";" & supplyType & ";" & supplyLevel & ";" & supplyColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, lastUpdate, modelo, serialnumber, deviceNumber, supplyType, supplyColor, desco15, remainingCounter, desco16_colorall, supplyLevel)

                ' Yellow
                desco15 = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString
                desco16_colorall = String.Empty
                desco17 = String.Empty
                supplyType = _dh.Toner
                supplyLevel = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Yellow

                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & lastscanned & ";" & deviceNumber & ";" & totalCounter & ";" & desco15 & ";" & desco16_colorall & ";" & desco17 & ";" & supplyType & ";" & supplyLevel & ";" & supplyColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, lastUpdate, modelo, serialnumber, deviceNumber, supplyType, supplyColor, desco15, remainingCounter, desco16_colorall, supplyLevel)

            Catch ex As Exception
                _errorLog.Add("Error")
                _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " - At get Color Counters")
                _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " : " & ip)
                _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " : " & ex.Message)
                _errorLog.Add("Error")
                GravaLogError()
            End Try

            ' Both alert lookups run whether or not the counter and toner blocks succeeded. They
            ' sit outside any inner Try, so only an SnmpException from them is caught here.
            Alertas = GetDeviceAlerts(ip, readcommunity, snmpversion)
            ' The event lookup also gets deviceNumber, the device name and serial, and
            ' totalCounter, so the total counter must already be read when this call runs.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, readcommunity, snmpversion, deviceNumber, _deviceName, _deviceSerial, totalCounter)

            Try
                ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped for this
                ' poll.
                WriteXMLData(ip, readcommunity, snmpversion, serialnumber, modelo, deviceNumber, lastscanned)
                SaveInventoryReport(_deviceName, _deviceSerial, lastscanned, serialnumber, modelo, deviceNumber, infoValue3, infoValue2, statusText, hexValue1, hexValue2, ip, infoValue1, hrefWebPage, ipLocation)

            Catch ex As Exception
                _errorLog.Add("Error")
                ' This entry omits the ip line that the other error entries include.
                _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " - At expanded device info code")
                _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " : " & ex.Message)
                _errorLog.Add("Error")
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' Reached for SNMP failures from Request or from the alert lookups. Report and detail
            ' rows added before the failure remain in the buffers.
            _errorLog.Add("Error")
            _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " - At get Counters error")
            _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " : " & ip)
            _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " : " & ex.Message)
            _errorLog.Add("Error")
            GravaLogError()
        End Try

    End Sub

#End Region


End Class
