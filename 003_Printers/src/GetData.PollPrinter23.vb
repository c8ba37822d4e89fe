Imports TorneRo.Resources
Imports TorneRo
Imports SnmpSharpNet
Imports System.Net

Partial Public Class GetData

    Private Sub PollPrinter23(ByVal hostAddress As String, ByVal communityName As String, ByVal versionText As String, ByVal flag As Boolean)

        Try 'Try 1
            'CommunityName
            Dim snmpResult As Object
            Dim value0Text As String
            Dim requestPdu As Pdu
            Dim reportTime As String
            Dim totalCount As Integer
            Dim value2Text As String
            Dim secondCount As Integer
            Dim thirdCount As Integer
            Dim hexValue6 As String
            Dim hexValue7 As String
            Dim severityText As String
            Dim stateText As String
            Dim deviceId As String
            Dim alertCode As String
            Dim value1Text As String
            Dim recordTime As String
            Dim value5Text As String
            Dim agentParams As AgentParameters
            Dim versionKey As String
            Dim communityString As OctetString = New OctetString(communityName)
            agentParams = New AgentParameters(communityString)
            Dim extraField1 As String = ResourceStrings.GetString(82443000)
            Dim extraField2 As String = ResourceStrings.GetString(82437233)
            reportTime = Format(Date.Now, ResourceStrings.GetString(82439080))
            recordTime = Format(Date.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            _detailLines.Clear()
            versionKey = versionText.ToUpper.Trim()
            Select Case versionKey
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    snmpResult = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    snmpResult = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    snmpResult = New SnmpV3Packet
            End Select


            Dim agentAddress As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(hostAddress)
            Dim target As UdpTarget = New UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)
            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82386066))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439233))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82331539))
            requestPdu.VbList.Add(ResourceStrings.GetString(82337553))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397990))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398015))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439498))
            requestPdu.VbList.Add(ResourceStrings.GetString(82331421))
            requestPdu.VbList.Add(ResourceStrings.GetString(82335991))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442369))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442309))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442279))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442715))
            requestPdu.VbList.Add(ResourceStrings.GetString(82437954))
            requestPdu.VbList.Add(ResourceStrings.GetString(82437894))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442932))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442856))
            Try
                snmpResult = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try
            value0Text = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            stateText = ResourceStrings.GetString(82433320)
            value1Text = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            value2Text = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            severityText = String.Empty
            alertCode = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Select Case alertCode
                Case ResourceStrings.GetString(82437027)
                    severityText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    severityText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    severityText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    severityText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    severityText = ResourceStrings.GetString(82436943)
            End Select
            deviceId = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            value5Text = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            hexValue6 = HexToString(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            hexValue7 = HexToString(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            totalCount = CInt(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            secondCount = CInt(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            thirdCount = CInt(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())


            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & CStr(totalCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443894) & CStr(secondCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443870) & CStr(thirdCount))

            Dim partSum As Integer
            Try 'Try 2
                partSum = CInt(QueryValueText(hostAddress, communityName, versionText, ResourceStrings.GetString(82336409)))
                partSum = partSum + CInt(QueryValueText(hostAddress, communityName, versionText, ResourceStrings.GetString(82336368)))
                partSum = partSum + CInt(QueryValueText(hostAddress, communityName, versionText, ResourceStrings.GetString(82336331)))
                partSum = partSum + CInt(QueryValueText(hostAddress, communityName, versionText, ResourceStrings.GetString(82336290)))
                partSum = partSum + CInt(QueryValueText(hostAddress, communityName, versionText, ResourceStrings.GetString(82336765)))
                partSum = partSum + CInt(QueryValueText(hostAddress, communityName, versionText, ResourceStrings.GetString(82336724)))
                partSum = partSum + CInt(QueryValueText(hostAddress, communityName, versionText, ResourceStrings.GetString(82336687)))
                partSum = partSum + CInt(QueryValueText(hostAddress, communityName, versionText, ResourceStrings.GetString(82336646)))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82390617) & CStr(partSum))
                Dim remainder As Integer = totalCount - partSum
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82390642) & CStr(remainder))
            Catch
            End Try


            'WEB
            Try 'Try 3
                Dim webPage As String
                _logger.TraceLog(ResourceStrings.GetString(82431341), ResourceStrings.GetString(82333857))
                Dim client As WebClient
                client = New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, hostAddress))
                webPage = client.DownloadString(ResourceStrings.GetString(82389888) & hostAddress & ResourceStrings.GetString(82335791)) 'downloadString
                webPage = webPage.Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82333820))

                Dim webValues As ArrayList
                webValues = New ArrayList
                webValues.Clear()
                webValues.AddRange(webPage.Split("$"c))
                Dim lineIndex As Integer
                lineIndex = 0
                For Each item As Object In webValues
                    _logger.TraceLog(ResourceStrings.GetString(82431341), CStr(ResourceStrings.GetString(82334167) & CStr(lineIndex) & ResourceStrings.GetString(82414441) & item))
                    lineIndex = lineIndex + 1
                Next

                Dim webSum As Integer
                webSum = CInt(onlyNumber(CStr(webValues(221)))) + CInt(onlyNumber(CStr(webValues(227))))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437485) & CStr(webSum))

                Dim firstWebCount As Integer
                firstWebCount = CInt(onlyNumber(CStr(webValues(197)))) + CInt(onlyNumber(CStr(webValues(203))))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437526) & CStr(firstWebCount))

                Dim secondWebCount As Integer
                secondWebCount = CInt(onlyNumber(CStr(webValues(209)))) + CInt(onlyNumber(CStr(webValues(215))))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437499) & CStr(secondWebCount))

                Dim webRemainder As Integer
                webRemainder = totalCount - (firstWebCount + secondWebCount)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437538) & CStr(webRemainder))
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82431341), ResourceStrings.GetString(82407319) & ex.Message)
            End Try

            Try 'Try 4
                Dim supplyName As String
                Dim serialDoc As String
                Dim supplyNote As String
                Dim supplyType As String
                Dim supplyLevel As Integer
                Dim supplyColor As String
                supplyName = String.Empty
                serialDoc = CStr(_dh.Spl_Serial_Doc)
                supplyNote = String.Empty
                supplyType = _dh.Ink_Cartridge
                supplyLevel = 0
                supplyColor = String.Empty

                'BK
                supplyName = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                supplyLevel = CInt(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                supplyColor = _dh.Color_Black
                supplyNote = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & CStr(totalCount) & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & supplyNote & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, recordTime, value0Text, stateText, deviceId, _dh.Ink_Cartridge, _dh.Color_Black, supplyName, totalCount, serialDoc, supplyLevel)

                'C
                supplyName = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                supplyLevel = CInt(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                supplyColor = _dh.Color_Cyan
                supplyNote = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & CStr(totalCount) & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & supplyNote & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, recordTime, value0Text, stateText, deviceId, _dh.Ink_Cartridge, _dh.Color_Cyan, supplyName, thirdCount, serialDoc, supplyLevel)

                'M
                supplyName = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                supplyLevel = CInt(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                supplyColor = _dh.Color_Magenta
                supplyNote = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & CStr(totalCount) & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & supplyNote & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, recordTime, value0Text, stateText, deviceId, _dh.Ink_Cartridge, _dh.Color_Magenta, supplyName, thirdCount, serialDoc, supplyLevel)

                'Y
                supplyName = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                supplyLevel = CInt(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                supplyColor = _dh.Color_Yellow
                supplyNote = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & CStr(totalCount) & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & supplyNote & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, recordTime, value0Text, stateText, deviceId, _dh.Ink_Cartridge, _dh.Color_Yellow, supplyName, thirdCount, serialDoc, supplyLevel)

                If _deviceName.Equals(ResourceStrings.GetString(82334146)) Then
                    'waste ink
                    supplyName = _dh.Maintenance_Kit
                    supplyLevel = QueryValueInt(hostAddress, communityName, versionText, ResourceStrings.GetString(82336463))
                    supplyColor = _dh.Color_Na
                    supplyNote = String.Empty
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportTime & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & CStr(totalCount) & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & supplyNote & ResourceStrings.GetString(82438990) & _dh.Maintenance_Kit & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                    SaveSupplyLevel(_deviceName, _deviceSerial, recordTime, value0Text, stateText, deviceId, _dh.Waste_Ink, _dh.Color_Na, supplyName, totalCount, serialDoc, supplyLevel)
                End If
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            Alertas = GetDeviceAlerts(hostAddress, communityName, versionText)
            Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, communityName, versionText, deviceId, _deviceName, _deviceSerial, totalCount)

            Try 'Try 5
                WriteXMLData(hostAddress, communityName, versionText, stateText, value0Text, deviceId, reportTime)
                SaveInventoryReport(_deviceName, _deviceSerial, reportTime, stateText, value0Text, deviceId, value5Text, value2Text, severityText, hexValue6, hexValue7, hostAddress, value1Text, extraField1, extraField2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

End Class
