' Polls one network device over SNMP with a single Get request, turns the returned values into
' delimited report and supply lines, and hands them to the class's save and alert routines.
' PollSnmpDevice12 first clears the shared _reportLines and _detailLines lists and builds agent
' parameters for the requested SNMP version. It then sends the request and reads the answer by
' position, so the order of the OIDs added to the request fixes the meaning of each response
' index. Counter values go to _reportLines, four supply readings go to _detailLines and
' SaveSupplyLevel, and then alerts, events, XML and inventory data are written. A failure in any
' guarded stage is appended to _errorLog as a framed block and flushed through GravaLogError, and
' the later stages still run.
Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Every output line starts with the instance fields _deviceName and _deviceSerial, so they
    ''' must be set before the call. The host, community and versionName are also passed on to
    ''' QueryValueInt, GetDeviceAlerts and WriteXMLData.
    ''' </summary>
    Private Sub PollSnmpDevice12(ByVal host As String, ByVal community As String, ByVal versionName As String, ByVal enabled As Boolean)
        'Carregar os OIDs necessários para cada impressora
        Dim counterDifference As Integer
        ' Declared outside the Try so the Finally block can close the target whichever path ends
        ' the method.
        Dim target As UdpTarget = Nothing

        Try
            Dim response As Object
            Dim request As Pdu
            Dim deviceId, supplyInfo, supplyExtra, supplyType As String
            Dim supplyLevel As Integer
            Dim supplyColor, readDate As String
            Dim totalCounter As Integer
            Dim supplyNote, deviceInfo, sourceText, statusText, statusCode As String
            Dim agentParams As AgentParameters
            Dim readTimestamp, versionText As String
            Dim partialCounter As Integer

            Dim communityString As OctetString = New OctetString(community)
            agentParams = New AgentParameters(communityString)

            ' These two texts are not used in this method except as the last two arguments of
            ' SaveInventoryReport.
            Dim extraText1 As String = ResourceStrings.GetString(82443000)
            Dim extraText2 As String = ResourceStrings.GetString(82439333)

            ' Two timestamps are taken from the clock with different format strings: readDate goes
            ' into every text line and the inventory report, and readTimestamp goes only into
            ' SaveSupplyLevel.
            readDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            readTimestamp = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' These lists are fields of the class and are cleared here, so after a poll they hold
            ' only this device's lines.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Uppercasing and trimming lets the match ignore letter case and surrounding spaces; a
            ' name that matches none of the three cases leaves agentParams.Version unchanged.
            versionText = versionName.ToUpper.Trim
            Select Case versionText
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet
            End Select

            Dim agentAddress As IpAddress = New IpAddress(host)
            ' Uses SNMP agent port 161, a 2000 millisecond timeout and one retry, following the
            ' SnmpSharpNet UdpTarget constructor order.
            target = New UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)
            ' One Get PDU carries all the OIDs, and the code below reads the answers by index from
            ' VbList(0) onward, so inserting or reordering an Add shifts every later reading.
            request = New Pdu(PduType.Get)
            request.VbList.Add(ResourceStrings.GetString(82412720))
            request.VbList.Add(ResourceStrings.GetString(82347510))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82346057))
            request.VbList.Add(ResourceStrings.GetString(82346028))
            request.VbList.Add(ResourceStrings.GetString(82397990))
            request.VbList.Add(ResourceStrings.GetString(82398015))
            request.VbList.Add(ResourceStrings.GetString(82346648))
            request.VbList.Add(ResourceStrings.GetString(82352847))
            request.VbList.Add(ResourceStrings.GetString(82347468))
            request.VbList.Add(ResourceStrings.GetString(82439468))
            request.VbList.Add(ResourceStrings.GetString(82353677))
            request.VbList.Add(ResourceStrings.GetString(82439774))
            request.VbList.Add(ResourceStrings.GetString(82350096))
            request.VbList.Add(ResourceStrings.GetString(82398913))
            request.VbList.Add(ResourceStrings.GetString(82350570))
            request.VbList.Add(ResourceStrings.GetString(82398882))
            request.VbList.Add(ResourceStrings.GetString(82350532))

            ' The result is held in an Object variable, so Pdu and VbList are resolved late at run
            ' time.
            response = target.Request(request, agentParams)

            deviceInfo = response.Pdu.VbList(0).Value.ToString
            sourceText = ResourceStrings.GetString(82433409)
            Dim deviceField1 As String = response.Pdu.VbList(1).Value.ToString
            Dim deviceField2 As String = response.Pdu.VbList(2).Value.ToString
            statusText = String.Empty
            ' Index 3 is compared as text against five resource codes, and each match picks a
            ' display text; any other value leaves statusText empty.
            statusCode = response.Pdu.VbList(3).Value.ToString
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

            deviceId = response.Pdu.VbList(4).Value.ToString
            Dim deviceField5 As String = response.Pdu.VbList(5).Value.ToString
            ' For indices 6 and 7, every occurrence of one resource string is removed from the
            ' value text before HexToString converts what remains.
            Dim decodedField6 As String = HexToString(response.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedField7 As String = HexToString(response.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' Index 8 is converted straight to Integer outside the inner Try blocks. A conversion
            ' failure here is not an SnmpException, so the outer Catch does not take it and only
            ' the Finally runs.
            totalCounter = CType(response.Pdu.VbList(8).Value.ToString, Integer)
            ' Every report line starts with name, serial, date and device id joined by the same
            ' resource delimiter; the last resource string before the number tags which counter
            ' the line carries.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & CStr(totalCounter))
            Dim pageCounter As Integer
            ' The partial counter and the difference derived from it are optional. If index 9 is
            ' missing or not numeric, the error is logged and the method continues with
            ' counterDifference at 0. For example, a total of 12000 and a partial of 7500 give a
            ' difference of 4500.
            Try
                partialCounter = CType(response.Pdu.VbList(9).Value.ToString, Integer)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443894) & CStr(partialCounter))
                counterDifference = totalCounter - partialCounter
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443870) & CStr(counterDifference))
            Catch ex As Exception
                ' Each error block has the same line before and after it, stamps each middle line
                ' with the readDate format, and is written out at once by GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82350494))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                Me.GravaLogError()
            End Try

            ' Read with a separate QueryValueInt call rather than from the batched response.
            pageCounter = QueryValueInt(host, community, versionName, ResourceStrings.GetString(82354291))

            'Add News values
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82390642) & CStr(pageCounter))


            'Consumiveis


            Try
                ' The four supplies use consecutive index pairs of description then level: 11/12
                ' black, 13/14 cyan, 15/16 magenta and 17/18 yellow. One Try covers all four, so a
                ' failure at any pair skips the remaining pairs while earlier lines and saves stay
                ' in place.
                supplyInfo = response.Pdu.VbList(11).Value.ToString

                supplyExtra = String.Empty
                supplyNote = String.Empty
                supplyType = _dh.Toner

                supplyLevel = CType(response.Pdu.VbList(12).Value.ToString, Integer)
                supplyColor = _dh.Color_Black
                ' Detail lines repeat the report prefix and then add the total counter,
                ' description, two empty fields, type, level and colour, all joined by the same
                ' delimiter.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & CStr(totalCounter) & ResourceStrings.GetString(82438990) & supplyInfo & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyNote & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)

                ' The black supply is saved with totalCounter, while the three colour supplies
                ' below are saved with counterDifference.
                Me.SaveSupplyLevel(_deviceName, _deviceSerial, readTimestamp, deviceInfo, sourceText, deviceId, supplyType, supplyColor, supplyInfo, totalCounter, supplyExtra, supplyLevel)

                supplyInfo = response.Pdu.VbList(13).Value.ToString

                supplyExtra = String.Empty
                supplyNote = String.Empty
                supplyType = _dh.Toner

                supplyLevel = CType(response.Pdu.VbList(14).Value.ToString, Integer)
                supplyColor = _dh.Color_Cyan
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & CStr(totalCounter) & ResourceStrings.GetString(82438990) & supplyInfo & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyNote & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)

                Me.SaveSupplyLevel(_deviceName, _deviceSerial, readTimestamp, deviceInfo, sourceText, deviceId, supplyType, supplyColor, supplyInfo, counterDifference, supplyExtra, supplyLevel)

                supplyInfo = response.Pdu.VbList(15).Value.ToString

                supplyExtra = String.Empty
                supplyNote = String.Empty
                supplyType = _dh.Toner

                supplyLevel = CType(response.Pdu.VbList(16).Value.ToString, Integer)
                supplyColor = _dh.Color_Magenta
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & CStr(totalCounter) & ResourceStrings.GetString(82438990) & supplyInfo & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyNote & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)

                Me.SaveSupplyLevel(_deviceName, _deviceSerial, readTimestamp, deviceInfo, sourceText, deviceId, supplyType, supplyColor, supplyInfo, counterDifference, supplyExtra, supplyLevel)

                supplyInfo = response.Pdu.VbList(17).Value.ToString

                supplyExtra = String.Empty
                supplyNote = String.Empty
                supplyType = _dh.Toner

                supplyLevel = CType(response.Pdu.VbList(18).Value.ToString, Integer)
                supplyColor = _dh.Color_Yellow
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & CStr(totalCounter) & ResourceStrings.GetString(82438990) & supplyInfo & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyNote & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)

                Me.SaveSupplyLevel(_deviceName, _deviceSerial, readTimestamp, deviceInfo, sourceText, deviceId, supplyType, supplyColor, supplyInfo, counterDifference, supplyExtra, supplyLevel)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82350402))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                Me.GravaLogError()
            End Try

            ' These two calls sit outside any inner Try, so an exception from either one skips the
            ' XML and inventory writes that follow.
            Alertas = Me.GetDeviceAlerts(host, community, versionName)
            Eventos = Me._deviceEvents.GetDeviceAlerts(host, community, versionName, deviceId, _deviceName, _deviceSerial, totalCounter)

            Try
                ' WriteXMLData runs first, and if it throws, SaveInventoryReport is skipped for
                ' this poll. The inventory call receives both the raw and the converted device
                ' fields gathered above.
                Me.WriteXMLData(host, community, versionName, sourceText, deviceInfo, deviceId, readDate)
                Me.SaveInventoryReport(_deviceName, _deviceSerial, readDate, sourceText, deviceInfo, deviceId, deviceField5, deviceField2, statusText, decodedField6, decodedField7, host, deviceField1, extraText1, extraText2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                Me.GravaLogError()
            End Try

        Catch ex As SnmpException
            ' Reached for SnmpException from the request or from any stage not covered by an inner
            ' Try; it logs the host and message in the same framed format.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82350840))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            Me.GravaLogError()
        Finally
            ' Runs on success and on every exception path to release the UDP target; the null
            ' check covers exceptions raised before the target is created.
            If target IsNot Nothing Then target.Close()
        End Try
    End Sub
End Class
