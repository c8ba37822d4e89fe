' Polls one networked printer with a single SNMP Get request, then combines the reply with counter
' values taken from the device's web page. From these it builds report and detail lines,
' supply-level records, and inventory and XML output. Before filling them, the method clears the
' shared _reportLines and _detailLines lists, so each call holds only the current device's lines.
' Reply values are read by position, so the order of the VbList.Add calls fixes what each index
' means. Supply, output-file and SNMP failures are logged through _errorLog and GravaLogError, and
' any other exception leaves the method.
Imports System.Runtime.CompilerServices
Imports System.IO
Imports System.Text

Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' versionCode is upper-cased and trimmed before matching, so letter case and surrounding
    ''' spaces don't affect which SNMP version is chosen.
    ''' </summary>
    Private Sub QueryDeviceCounters(ByVal address As String, ByVal community As String, ByVal versionCode As String)
        ' DeviceHomolog is replaced near the end only when the whole sequence runs through; if an
        ' SnmpException is caught, it keeps this starting value.
        DeviceHomolog = ResourceStrings.GetString(82437252)

        Try

            Dim communityString As New OctetString(community)
            Dim agentParams As AgentParameters = New AgentParameters(communityString)

            Dim reportField1 As String = ResourceStrings.GetString(82439336)
            Dim reportField2 As String = ResourceStrings.GetString(82437233)

            ' These are two formats of the current time. timeNow goes into report, detail and file
            ' lines; timeStamp goes to SaveSupplyLevel and ProcessCounters.
            Dim timeNow = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            Dim timeStamp = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))

            ' Later steps append to both shared lists, and clearing them first keeps a previous
            ' device's lines out of this one's output.
            _reportLines.Clear()
            _detailLines.Clear()

            Dim snmpPacket As Object
            ' If no case matches, agentParams keeps whatever version AgentParameters sets by
            ' default, and snmpPacket stays Nothing until the request result replaces it.
            Select Case versionCode.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    snmpPacket = New SnmpSharpNet.SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    snmpPacket = New SnmpSharpNet.SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    snmpPacket = New SnmpSharpNet.SnmpV3Packet()
            End Select

            ' The target built next uses SNMP port 161, a 2000 ms timeout and one retry.
            Dim ipAddr As New IpAddress(address)

            ' Construct target
            Dim target As New SnmpSharpNet.UdpTarget(ipAddr, 161, 2000, 1)

            ' A single Get PDU asks for all 22 values at once, and the reply lists them in the
            ' same order: index 0 is the first Add below and index 21 the last. Inserting or
            ' removing an Add shifts every index read further down.
            Dim requestPdu As New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82433742))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439309))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439279))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436187))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439233))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436163))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439498))
            requestPdu.VbList.Add(ResourceStrings.GetString(82437761))
            requestPdu.VbList.Add(ResourceStrings.GetString(82437729))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439468))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436577))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439425))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439906))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439879))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436427))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439832))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439805))
            requestPdu.VbList.Add(ResourceStrings.GetString(82437132))
            requestPdu.VbList.Add(ResourceStrings.GetString(82437614))
            requestPdu.VbList.Add(ResourceStrings.GetString(82437568))


            ' Make SNMP request
            Try
                ' Request replaces snmpPacket with the agent's response. The Finally closes the
                ' UDP target even when the request throws, for example on a timeout, and that
                ' SnmpException then reaches the outer Catch.
                snmpPacket = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            ' Indices 0, 1, 2, 4 and 6 are read as plain text. These reads sit outside the inner
            ' Try blocks, so an exception here leaves the method unless it is an SnmpException.
            Dim sysDescr As String = snmpPacket.Pdu.VbList(0).Value.ToString()
            Dim sysObjectId As String = snmpPacket.Pdu.VbList(1).Value.ToString()
            Dim sysContact As String = snmpPacket.Pdu.VbList(2).Value.ToString()
            Dim sysLocation As String = snmpPacket.Pdu.VbList(4).Value.ToString()
            Dim extraInfo As String = snmpPacket.Pdu.VbList(6).Value.ToString()


            Dim sysName As String = String.Empty
            Dim deviceInfo As String = String.Empty

            ' Lexmark
            Try
                ' Indices 3 and 5 may arrive either as a number or as hex text. CInt succeeds for
                ' numeric text, so "42" gives "42"; otherwise the Catch removes the separator
                ' resource string and decodes the rest with HexToString.
                sysName = CInt(snmpPacket.Pdu.VbList(3).Value.ToString()).ToString
            Catch
                sysName = HexToString(snmpPacket.Pdu.VbList(3).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            End Try
            Try
                deviceInfo = CInt(snmpPacket.Pdu.VbList(5).Value.ToString()).ToString
            Catch
                deviceInfo = HexToString(snmpPacket.Pdu.VbList(5).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            End Try
            ' End Lexmark

            Dim totalCounter As Integer = CInt(snmpPacket.Pdu.VbList(7).Value.ToString)       ' Total Contador
            Dim blackCounter As Integer = CInt(snmpPacket.Pdu.VbList(8).Value.ToString)       ' Contador Atual Preto
            Dim colorCounter As Integer = CInt(snmpPacket.Pdu.VbList(9).Value.ToString)       ' Contador Atual Color
            ' With SNMP values of total 1000, black 600 and color 300, this gives 100. Black, B/W
            ' and total are then overwritten by the web values below, while colorCounter keeps its
            ' SNMP value.
            Dim bwCounter As Integer = totalCounter - (blackCounter + colorCounter)

            ' Sums indices 19, 20 and 21, so 500 + 200 + 50 gives 750. CInt throws on non-numeric
            ' text, and nothing here catches it.
            Dim currentTotal As Integer = CInt(snmpPacket.Pdu.VbList(19).Value.ToString) + CInt(snmpPacket.Pdu.VbList(20).Value.ToString) + CInt(snmpPacket.Pdu.VbList(21).Value.ToString)

            ' The address is formatted into a request template and the response is passed through
            ' TradutorLexmark. MatchCounterValue then pulls each counter out using its own
            ' resource-string key.
            Dim webCounters As String = RequestDadosWeb(String.Format(ResourceStrings.GetString(82437697), address))
            webCounters = TradutorLexmark(webCounters)

            blackCounter = MatchCounterValue(webCounters, ResourceStrings.GetString(82438143))
            bwCounter = MatchCounterValue(webCounters, ResourceStrings.GetString(82438087))
            totalCounter = MatchCounterValue(webCounters, ResourceStrings.GetString(82438030))

            Dim colorDepth As String = String.Empty

            ' Maps index 10 to a colorDepth label; any value outside the five cases leaves
            ' colorDepth empty.
            Select Case snmpPacket.Pdu.VbList(10).Value.ToString()
                Case ResourceStrings.GetString(82437027)
                    colorDepth = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    colorDepth = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    colorDepth = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    colorDepth = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    colorDepth = ResourceStrings.GetString(82436943)
            End Select

            Dim modelName As String = ResourceStrings.GetString(82439669)


            ' All five report lines share one prefix: device name, serial, timeNow and
            ' sysObjectId, joined by the same separator string. They differ only in the label and
            ' counter appended.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeNow & ResourceStrings.GetString(82438990) & sysObjectId & ResourceStrings.GetString(82436922) & totalCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeNow & ResourceStrings.GetString(82438990) & sysObjectId & ResourceStrings.GetString(82437538) & bwCounter)        ' Contador B/W
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeNow & ResourceStrings.GetString(82438990) & sysObjectId & ResourceStrings.GetString(82437526) & blackCounter)      ' Contador Preto
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeNow & ResourceStrings.GetString(82438990) & sysObjectId & ResourceStrings.GetString(82437499) & colorCounter)      ' Contador Colorido
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeNow & ResourceStrings.GetString(82438990) & sysObjectId & ResourceStrings.GetString(82437485) & currentTotal)      ' Total de Contador Atual


            ' Receives the same identity fields and timeNow as the report lines, so the sheet
            ' counters line up with them.
            LexmarkGetCounters_sheets(address, versionCode, community, _deviceName, _deviceSerial, timeNow, sysObjectId)

            Try
                Dim tonerCode As String = String.Empty
                Dim tonerColor As String = String.Empty
                ' The supply section has its own Try, so a bad toner reading is logged and the
                ' method still goes on to write output files and fetch alerts. tonerCode and
                ' tonerColor stay empty here.
                Dim originalToner As String = snmpPacket.Pdu.VbList(11).Value.ToString
                tonerCode = String.Empty

                Dim maxCapacity As Integer = CInt(snmpPacket.Pdu.VbList(13).Value.ToString)
                Dim currentLevel As Integer = CInt(snmpPacket.Pdu.VbList(14).Value.ToString)

                ' The level percent divides currentLevel by maxCapacity as a floating-point value,
                ' multiplies by 100, and CInt rounds the result: 3000 of 10000 gives 30. A
                ' maxCapacity of 0 yields infinity or NaN, so CInt throws OverflowException; the
                ' Catch logs it, and SaveSupplyLevel is skipped.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeNow & ResourceStrings.GetString(82438990) & sysObjectId & ResourceStrings.GetString(82438990) & totalCounter & ResourceStrings.GetString(82438990) & originalToner & ResourceStrings.GetString(82438990) & tonerCode & ResourceStrings.GetString(82438990) & tonerColor & ResourceStrings.GetString(82438990) & _dh.Toner & ResourceStrings.GetString(82438990) & CInt(currentLevel / maxCapacity * 100) & ResourceStrings.GetString(82438990) & _dh.Color_Black)
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, sysDescr, modelName, sysObjectId, _dh.Toner, _dh.Color_Black, originalToner, totalCounter, tonerCode, CInt(currentLevel / maxCapacity * 100))

                ' Equals is an ordinal, case-sensitive comparison, so the extra ProcessCounters
                ' call runs only on an exact device-name match. totalCounter is passed for two
                ' parameters.
                Dim isSpecialDevice As Boolean = _deviceName.Equals(ResourceStrings.GetString(82436890))
                If isSpecialDevice Then
                    ProcessCounters(address, community, versionCode, timeStamp, totalCounter, totalCounter, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Image_Transfer_Kit, _dh.Color_Black, sysDescr, modelName, _deviceSerial, sysObjectId, ResourceStrings.GetString(82436789), String.Empty)
                End If

            Catch ex As Exception
                ' Each log entry is framed by the same separator line before and after.
                ' GravaLogError is then called to persist the collected entries.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82437410))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Output files are written in a Try separate from supply processing, so a failure in
            ' one does not stop the other. Both calls use timeNow rather than timeStamp.
            Try
                ' XML Data File
                WriteXMLData(address, community, versionCode, modelName, sysDescr, sysObjectId, timeNow)

                ' Pagers Data File
                SaveInventoryReport(_deviceName, _deviceSerial, timeNow, modelName, sysDescr, sysObjectId, sysContact, extraInfo, colorDepth, deviceInfo, sysName, address, sysLocation, reportField1, reportField2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alerts and events are fetched last and are reached only if nothing escaped the
            ' earlier steps. The event query receives the web-derived totalCounter.
            Alertas = GetDeviceAlerts(address, community, versionCode)

            Eventos = _deviceEvents.GetDeviceAlerts(address, community, versionCode, sysObjectId, _deviceName, _deviceSerial, totalCounter)

            ' Set only after every step above has run, marking a completed pass for this device.
            DeviceHomolog = ResourceStrings.GetString(82437853)

        Catch ex As SnmpException
            ' Only SnmpException is caught here. The log records the address and the message in
            ' the same framed format as the inner handlers.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82437835))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub


End Class
