' Polls one device over SNMP, then records what it read as report lines, a supply-level detail
' line, alert data and an inventory report. PollDevice77 sends a single Get request with thirteen
' variable bindings and reads each answer by its position in the response. It then runs three
' guarded stages: counters fetched over HTTP, the supply reading, and the XML and inventory step.
' A failure in one stage is logged and the later stages still run. _reportLines and _detailLines
' are class-level lists shared with the rest of GetData, and this method refills them on each
' call.
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Text
Imports System.Management
Imports TorneRo.Resources.Library

Imports System.Data.OleDb
Imports System.ServiceProcess
Imports System.Net
Imports SnmpSharpNet

Partial Public Class GetData



    ''' <summary>
    ''' Only SnmpException is handled at this level. Other errors raised outside the inner Try
    ''' blocks, such as a failed CInt on the counters, go up to the caller, but the Finally block
    ''' still closes the UDP target first.
    ''' </summary>
    Private Sub PollDevice77(address As String, community As String, version As String, flag As Boolean)
        ' Set to Nothing first so the Finally block can tell whether the target was ever created.
        Dim target As UdpTarget = Nothing
        Try
            Dim response As Object


            Dim requestPdu As Pdu
            Dim macAddress, timeStamp, statusText As String
            Dim totalCount As Integer
            Dim statusCode As String
            Dim agentParams As AgentParameters
            Dim firstValue, fixedText As String
            Dim countA, countB As Integer
            Dim versionText As String

            Dim lines() As String
            Dim lineNumber As Integer

            Dim supplyValue As String
            Dim emptyText As String
            Dim tonerText As String
            Dim levelValue As Integer
            Dim colorText As String

            Dim communityName As New OctetString(community)
            'SNMP community name
            agentParams = New AgentParameters(communityName)
            Dim extraText1 As String = ResourceStrings.GetString(82439336)
            Dim extraText2 As String = ResourceStrings.GetString(82437233)
            ' The time is captured once, so every report and detail line from this poll carries
            ' the same stamp.
            timeStamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' This date format differs from timeStamp and is used only for the SaveSupplyLevel call.
            Dim dateText As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Clearing both shared lists first means that, after the call, they hold only this
            ' device's lines.
            _reportLines.Clear()
            _detailLines.Clear()
            ' Retorna a versao que sera utilizado na pesquisa.
            versionText = version.ToUpper.Trim
            ' The trimmed upper-case version text picks the SNMP version. If it matches none of
            ' the three, agentParams keeps the default version of AgentParameters.
            If versionText = ResourceStrings.GetString(82414588) Then
                agentParams.Version = SnmpVersion.Ver1
                response = New SnmpV1Packet()
            ElseIf versionText = ResourceStrings.GetString(82414568) Then
                agentParams.Version = SnmpVersion.Ver2
                response = New SnmpV2Packet()
            ElseIf versionText = ResourceStrings.GetString(82414564) Then
                agentParams.Version = SnmpVersion.Ver3
                response = New SnmpV3Packet()
            End If




            Dim deviceAddress As New SnmpSharpNet.IpAddress(address)
            ' The SnmpSharpNet UdpTarget is built for agent port 161, with a 2000 ms timeout and
            ' one retry.
            target = New UdpTarget(deviceAddress, 161, 2000, 1)

            ' The response is read by position, so the order of these thirteen Add calls fixes
            ' which index (0 to 12) each value is read from below. Inserting or reordering an
            ' entry shifts every later read.
            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82345987))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346057))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346028))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397990))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398015))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346689))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346419))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346378))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346648))
            requestPdu.VbList.Add(ResourceStrings.GetString(82347246))
            response = target.Request(requestPdu, agentParams)

            ' Each read is a chain of three late-bound property gets on the response: a
            ' collection, an item indexed by position, then that item's value, converted with
            ' ToString. fixedText is a resource string and does not come from the device.
            firstValue = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            fixedText = ResourceStrings.GetString(82433409)
            Dim secondValue As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            Dim thirdValue As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' Stays empty when statusCode matches none of the five known codes, and the empty text
            ' is then passed to SaveInventoryReport.
            statusText = String.Empty


            statusCode = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            If statusCode = ResourceStrings.GetString(82437027) Then
                statusText = ResourceStrings.GetString(82436987)
            ElseIf statusCode = ResourceStrings.GetString(82437019) Then
                statusText = ResourceStrings.GetString(82436983)
            ElseIf statusCode = ResourceStrings.GetString(82437011) Then
                statusText = ResourceStrings.GetString(82436965)
            ElseIf statusCode = ResourceStrings.GetString(82437003) Then
                statusText = ResourceStrings.GetString(82436958)
            ElseIf statusCode = ResourceStrings.GetString(82436995) Then
                statusText = ResourceStrings.GetString(82436943)
            End If

            macAddress = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim sixthValue As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' For positions 6 and 7, one resource substring is stripped from the raw text before
            ' HexToString converts it.
            Dim hexValue1 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim hexValue2 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))


            ' If the address read is empty once that same substring is removed, a separate
            ' single-value query to the device supplies it instead.
            If macAddress.Replace(ResourceStrings.GetString(82412121), String.Empty).Length < 1 Then
                macAddress = QueryValueText(address, community, version, ResourceStrings.GetString(82347193))
            End If
            ' CInt sits outside any inner Try, so a non-numeric value here throws before any
            ' report line is written.
            totalCount = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            countA = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            countB = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString())


            ' This applies only to one specific device name. If the reported total is smaller than
            ' the sum of the two sub-counters, the sum replaces it. For example, totalCount 100
            ' with countA 70 and countB 50 becomes 120. With And, both sides are always evaluated.
            If totalCount < countA + countB And _deviceName.Equals(ResourceStrings.GetString(82348032)) Then
                totalCount = countA + countB
            End If


            ' The three report lines share the prefix name, serial, time and address, joined by
            ' the same separator. Each then has its own label string and count.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & _
                    macAddress & ResourceStrings.GetString(82436922) & totalCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & _
                   macAddress & ResourceStrings.GetString(82437538) & countA)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & _
                 macAddress & ResourceStrings.GetString(82437526) & countB)


            Try

                ' The page text comes back from Web_Request, and a late-bound member called with a
                ' carriage-return argument turns it into the lines array.
                lines = CallByName(Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82346555), ResourceStrings.GetString(82346521)), ResourceStrings.GetString(82381822), CallType.Get, Chr(13))
                lineNumber = 0
                ' Every line is traced with its zero-based index, which makes it possible to check
                ' that indexes 4 and 10 still hold the expected counters.
                For Each line As String In lines
                    _logger.TraceLog(address, lineNumber & ResourceStrings.GetString(82407324) & line)
                    lineNumber = lineNumber + 1
                Next
                ' Both conversions run before either line is added. If the array has fewer than
                ' eleven entries or a value is not numeric, neither HTTP counter line is written
                ' and the Catch logs the error.
                Dim lineValue10 As Integer = CInt(lines(10))
                Dim lineValue4 As Integer = CInt(lines(4))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & _
                      macAddress & ResourceStrings.GetString(82437499) & lineValue10)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & _
                      macAddress & ResourceStrings.GetString(82437485) & lineValue4)

            Catch ex As Exception
                ' Every handler follows the same pattern: a separator, a timestamped stage
                ' message, the timestamped exception text, another separator, then GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82347167))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Try

                ' Positions 9 and 10 hold the single supply reading. If either read fails, both
                ' the detail line and SaveSupplyLevel are skipped, but alerts and the XML step still run.
                supplyValue = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString()


                emptyText = String.Empty
                Dim emptyText2 As String = String.Empty
                ' The toner type and black colour come from _dh rather than the device. The two
                ' empty strings fill fixed columns, so the detail line keeps the same number of
                ' fields.
                tonerText = _dh.Toner
                levelValue = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                colorText = _dh.Color_Black
                ' The detail line uses totalCount after the adjustment above, so it matches the
                ' count written to the report lines.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & _
                       macAddress & ResourceStrings.GetString(82438990) & totalCount & ResourceStrings.GetString(82438990) & supplyValue & ResourceStrings.GetString(82438990) & _
                      emptyText & ResourceStrings.GetString(82438990) & emptyText2 & ResourceStrings.GetString(82438990) & tonerText & ResourceStrings.GetString(82438990) & _
                        levelValue & ResourceStrings.GetString(82438990) & colorText)


                ' SaveSupplyLevel runs only after the detail line is added, so the two either both
                ' happen or both fail.
                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, firstValue, fixedText, macAddress, tonerText, colorText, _
                              supplyValue, totalCount, emptyText, levelValue)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82347065))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alertas
            Alertas = GetDeviceAlerts(address, community, version)
            ' These calls sit outside every inner Try, so any non-SNMP exception from them leaves
            ' the method without writing the XML or the inventory report.
            Eventos = _deviceEvents.GetDeviceAlerts(address, community, version, macAddress, _deviceName, _deviceSerial, totalCount)

            Try

                ' WriteXMLData runs first, so if it throws, SaveInventoryReport is not called and the shared
                ' handler logs the error.
                WriteXMLData(address, community, version, fixedText, firstValue, macAddress, timeStamp)

                ' The inventory report gathers the answers from positions 1, 2, 5, 6 and 7, the
                ' mapped status text, the device address and both extra resource strings.
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, fixedText, firstValue, macAddress, sixthValue, thirdValue, statusText, hexValue1, hexValue2, address, secondValue, extraText1, extraText2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' This handler also records the device address, because an SNMP failure here means
            ' nothing was read from that device.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82346803))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        Finally
            ' The target stays Nothing if building the IpAddress or UdpTarget threw, so Close is
            ' called only on a target that was actually created.
            If target IsNot Nothing Then
                target.Close()
            End If
        End Try


    End Sub

End Class
