Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Declarations"

#End Region

#Region "SNMPv3"

    Private Sub PollPrinter60(ByVal printerIp As String, ByVal securGroup As String, ByVal versionSNMP As String, ByVal parallelConn As Boolean)

        Dim counterLife As Integer
        Dim serialNumb As String
        Dim dateTimeNow As String
        Dim varbind As Pdu
        Dim result As Object
        Dim httpValue As String
        Dim httpsValue As String
        Dim sysInf As String
        Dim tonGeneric As String
        Dim model As String
        Dim aparam1 As AgentParameters
        Dim nameToDiplay As String
        Dim counterArray1() As String
        Dim counterArray2() As String
        Dim counterArray3() As String
        Dim counterArray4() As String
        Dim counterArray5() As String
        Dim counterArray6() As String
        Dim secureCounterArray1() As String
        Dim secureCounterArray2() As String
        Dim secureCounterArray3() As String
        Dim secureCounterArray4() As String
        Dim secureCounterArray5() As String
        Dim secureCounterArray6() As String
        Dim ArrayversionFW() As String
        Dim connect As Boolean
        Dim counterPart1 As Integer
        Dim counterPart2 As Integer
        Dim counterPart3 As Integer
        Dim secureCounterPart1 As Integer
        Dim secureCounterPart2 As Integer
        Dim secureCounterPart3 As Integer
        Dim extraValue1 As Integer
        Dim extraValue2 As Integer
        Dim extraValue3 As Integer
        Dim totalCounter As Integer

        Try

            Dim ostr1 As OctetString = New OctetString(securGroup)
            aparam1 = New AgentParameters(ostr1)

            Dim oidSysDescr As String = ResourceStrings.GetString(82439336)
            Dim oidSysFil As String = ResourceStrings.GetString(82437233)

            dateTimeNow = Format(DateTime.Now(), ResourceStrings.GetString(82439080))
            nameToDiplay = Format(DateTime.Now(), ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            _detailLines.Clear()

            Select Case versionSNMP.ToUpper().Trim
                Case ResourceStrings.GetString(82414588)
                    aparam1.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    aparam1.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    aparam1.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet
            End Select

            ' Construct target
            Dim ipPrinter As New SnmpSharpNet.IpAddress(printerIp)
            Dim peer As New UdpTarget(CType(ipPrinter, System.Net.IPAddress), 161, 2000, 1)

            ' Pdu class used for all requests
            varbind = New Pdu(PduType.Get)

            varbind.VbList.Add(ResourceStrings.GetString(82412720))
            varbind.VbList.Add(ResourceStrings.GetString(82391976))
            varbind.VbList.Add(ResourceStrings.GetString(82439209))
            varbind.VbList.Add(ResourceStrings.GetString(82436139))
            varbind.VbList.Add(ResourceStrings.GetString(82368311))
            varbind.VbList.Add(ResourceStrings.GetString(82370789))
            varbind.VbList.Add(ResourceStrings.GetString(82436187))
            varbind.VbList.Add(ResourceStrings.GetString(82436163))
            varbind.VbList.Add(ResourceStrings.GetString(82439468))
            varbind.VbList.Add(ResourceStrings.GetString(82439879))
            varbind.VbList.Add(ResourceStrings.GetString(82439774))

            Try
                result = peer.Request(varbind, aparam1)
            Finally
                peer.Close()
            End Try

            sysInf = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ArrayversionFW = sysInf.Split(" "c)
            Dim snmpValue1 As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim snmpValue2 As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            tonGeneric = String.Empty
            model = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            Select Case model
                Case ResourceStrings.GetString(82437027)
                    tonGeneric = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)
                    tonGeneric = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)
                    tonGeneric = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)
                    tonGeneric = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)
                    tonGeneric = ResourceStrings.GetString(82436943)

            End Select

            serialNumb = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedValue5 As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedValue7 As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedValue6 As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            connect = False

            Try

                counterArray1 = CType(CallByName(Web_Request(ResourceStrings.GetString(82389888) & printerIp & ResourceStrings.GetString(82375531), ResourceStrings.GetString(82376466)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())
                httpValue = counterArray1(1).Replace(ResourceStrings.GetString(82438990), String.Empty)
                counterArray1 = httpValue.Split("."c)
                counterPart1 = CInt(counterArray1(0))

                counterArray2 = CType(CallByName(Web_Request(ResourceStrings.GetString(82389888) & printerIp & ResourceStrings.GetString(82375531), ResourceStrings.GetString(82315443)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())
                httpValue = counterArray2(1).Replace(ResourceStrings.GetString(82438990), String.Empty)
                counterArray2 = httpValue.Split("."c)
                counterPart2 = CInt(counterArray2(0))

                counterArray3 = CType(CallByName(Web_Request(ResourceStrings.GetString(82389888) & printerIp & ResourceStrings.GetString(82375531), ResourceStrings.GetString(82315345)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())
                httpValue = counterArray3(1).Replace(ResourceStrings.GetString(82438990), String.Empty)
                counterArray3 = httpValue.Split("."c)
                counterPart3 = CInt(counterArray3(0))

                counterArray4 = CType(CallByName(Web_Request(ResourceStrings.GetString(82389888) & printerIp & ResourceStrings.GetString(82375531), ResourceStrings.GetString(82376446)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())
                httpValue = counterArray4(1).Replace(ResourceStrings.GetString(82438990), String.Empty)
                counterArray4 = httpValue.Split("."c)
                extraValue1 = CInt(counterArray4(0))

                counterArray5 = CType(CallByName(Web_Request(ResourceStrings.GetString(82389888) & printerIp & ResourceStrings.GetString(82375531), ResourceStrings.GetString(82376348)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())
                httpValue = counterArray5(1).Replace(ResourceStrings.GetString(82438990), String.Empty)
                counterArray5 = httpValue.Split("."c)
                extraValue2 = CInt(counterArray5(0))

                counterArray6 = CType(CallByName(Web_Request(ResourceStrings.GetString(82389888) & printerIp & ResourceStrings.GetString(82375531), ResourceStrings.GetString(82376250)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())
                httpValue = counterArray6(1).Replace(ResourceStrings.GetString(82438990), String.Empty)
                counterArray6 = httpValue.Split("."c)
                extraValue3 = CInt(counterArray6(0))

                totalCounter = counterPart1 + counterPart2 + counterPart3
                counterLife = totalCounter

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeNow & ResourceStrings.GetString(82438990) & serialNumb & ResourceStrings.GetString(82436922) & counterLife)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeNow & ResourceStrings.GetString(82438990) & serialNumb & ResourceStrings.GetString(82437538) & counterPart1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeNow & ResourceStrings.GetString(82438990) & serialNumb & ResourceStrings.GetString(82437526) & counterPart2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeNow & ResourceStrings.GetString(82438990) & serialNumb & ResourceStrings.GetString(82437499) & counterPart3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeNow & ResourceStrings.GetString(82438990) & serialNumb & ResourceStrings.GetString(82376630) & extraValue1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeNow & ResourceStrings.GetString(82438990) & serialNumb & ResourceStrings.GetString(82376607) & extraValue2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeNow & ResourceStrings.GetString(82438990) & serialNumb & ResourceStrings.GetString(82376580) & extraValue3)

            Catch ex As Exception

                connect = True

            End Try

            If connect.Equals(True) Then

                Try

                    secureCounterArray1 = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & printerIp & ResourceStrings.GetString(82375531), ResourceStrings.GetString(82376466)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())
                    httpsValue = secureCounterArray1(1).Replace(ResourceStrings.GetString(82438990), String.Empty)
                    secureCounterArray1 = httpsValue.Split("."c)
                    secureCounterPart1 = CInt(secureCounterArray1(0))

                    secureCounterArray2 = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & printerIp & ResourceStrings.GetString(82375531), ResourceStrings.GetString(82315443)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())
                    httpsValue = secureCounterArray2(1).Replace(ResourceStrings.GetString(82438990), String.Empty)
                    secureCounterArray2 = httpsValue.Split("."c)
                    secureCounterPart2 = CInt(secureCounterArray2(0))

                    secureCounterArray3 = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & printerIp & ResourceStrings.GetString(82375531), ResourceStrings.GetString(82315345)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())
                    httpsValue = secureCounterArray3(1).Replace(ResourceStrings.GetString(82438990), String.Empty)
                    secureCounterArray3 = httpsValue.Split("."c)
                    secureCounterPart3 = CInt(secureCounterArray3(0))

                    secureCounterArray4 = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & printerIp & ResourceStrings.GetString(82375531), ResourceStrings.GetString(82376446)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())
                    httpsValue = secureCounterArray4(1).Replace(ResourceStrings.GetString(82438990), String.Empty)
                    secureCounterArray4 = httpsValue.Split("."c)
                    Dim secureExtraValue1 As Integer = CInt(secureCounterArray4(0))

                    secureCounterArray5 = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & printerIp & ResourceStrings.GetString(82375531), ResourceStrings.GetString(82376348)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())
                    httpsValue = secureCounterArray5(1).Replace(ResourceStrings.GetString(82438990), String.Empty)
                    secureCounterArray5 = httpsValue.Split("."c)
                    Dim secureExtraValue2 As Integer = CInt(secureCounterArray5(0))

                    secureCounterArray6 = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & printerIp & ResourceStrings.GetString(82375531), ResourceStrings.GetString(82376250)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())
                    httpsValue = secureCounterArray6(1).Replace(ResourceStrings.GetString(82438990), String.Empty)
                    secureCounterArray6 = httpsValue.Split("."c)
                    Dim secureExtraValue3 As Integer = CInt(secureCounterArray6(0))

                    Dim secureTotalCounter As Integer = secureCounterPart1 + secureCounterPart2 + secureCounterPart3
                    counterLife = secureTotalCounter

                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeNow & ResourceStrings.GetString(82438990) & serialNumb & ResourceStrings.GetString(82436922) & counterLife)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeNow & ResourceStrings.GetString(82438990) & serialNumb & ResourceStrings.GetString(82437538) & secureCounterPart1)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeNow & ResourceStrings.GetString(82438990) & serialNumb & ResourceStrings.GetString(82437526) & secureCounterPart2)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeNow & ResourceStrings.GetString(82438990) & serialNumb & ResourceStrings.GetString(82437499) & secureCounterPart3)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeNow & ResourceStrings.GetString(82438990) & serialNumb & ResourceStrings.GetString(82376630) & secureExtraValue1)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeNow & ResourceStrings.GetString(82438990) & serialNumb & ResourceStrings.GetString(82376607) & secureExtraValue2)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateTimeNow & ResourceStrings.GetString(82438990) & serialNumb & ResourceStrings.GetString(82376580) & secureExtraValue3)

                    connect = False

                Catch ex As Exception

                    connect = True

                    _errorLog.Add(ResourceStrings.GetString(82438662))
                    _errorLog.Add(Format(DateTime.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & printerIp)
                    _errorLog.Add(Format(DateTime.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                    _errorLog.Add(ResourceStrings.GetString(82438662))
                    GravaLogError()

                End Try

            End If

            If connect.Equals(False) Then
                StoreTonerPercent(printerIp, securGroup, versionSNMP, nameToDiplay, counterLife, counterLife, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, sysInf, ResourceStrings.GetString(82433432), _deviceSerial, serialNumb)
                StoreTonerPercent(printerIp, securGroup, versionSNMP, nameToDiplay, counterLife, counterLife, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), String.Empty, _dh.Fuser, _dh.Color_Na, sysInf, ResourceStrings.GetString(82433432), _deviceSerial, serialNumb)
                StoreTonerPercent(printerIp, securGroup, versionSNMP, nameToDiplay, counterLife, counterLife, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), String.Empty, _dh.Maintenance_Kit, _dh.Color_Na, sysInf, ResourceStrings.GetString(82433432), _deviceSerial, serialNumb)
            End If

            Alertas = GetDeviceAlerts(printerIp, securGroup, versionSNMP)
            Eventos = _deviceEvents.GetDeviceAlerts(printerIp, securGroup, versionSNMP, serialNumb, _deviceName, _deviceSerial, counterLife)

            Try

                WriteXMLData(printerIp, securGroup, versionSNMP, ArrayversionFW(0), sysInf, serialNumb, dateTimeNow)
                SaveInventoryReport(_deviceName, _deviceSerial, dateTimeNow, ArrayversionFW(0), sysInf, serialNumb, decodedValue5, snmpValue2, tonGeneric, decodedValue7, decodedValue6, printerIp, snmpValue1, oidSysDescr, oidSysFil)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

        Catch ex As SnmpException

            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82315772))
            _errorLog.Add(Format(DateTime.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & printerIp)
            _errorLog.Add(Format(DateTime.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

#End Region

End Class
