Imports SnmpSharpNet

Partial Public Class GetData


    Private Sub ReadPrinterStatus2(ByVal hostname As String, ByVal community As String, ByVal version As String, ByVal debugMode As Boolean)
        Try

            Dim Serial_Doc As String
            Dim dt As String
            Dim objReport As Object
            Dim requestPdu As Pdu
            Dim supplyName As String
            Dim InkLevel As Integer
            Dim TotalPaginas As Integer
            Dim Spl_Serial_Doc As String
            Dim ColorLight As String
            Dim Ink_Color As String
            Dim pageParts As ArrayList
            Dim dataPosition As String
            Dim deviceType As String
            Dim printerStatus As String
            Dim dataConsumable As String
            Dim statusCode As String
            Dim param As AgentParameters
            Dim colorPages As Integer
            Dim Ink_Cartridge As String
            Dim Suprimento As String
            Dim pageContent As String
            Dim partIndex As Integer
            Dim totalA, partA, totalB, partB, totalC, partC, totalD, partD As Integer
            Dim totalE, partE, totalF, partF, totalG, partG, totalH, partH As Integer
            Dim webCounter2, webCounter3 As Integer

            Dim p As OctetString = New OctetString(community)
            param = New AgentParameters(p)
            Dim fixedValue1 As String = ResourceStrings.GetString(82443000)
            Dim fixedValue2 As String = ResourceStrings.GetString(82437233)

            dt = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            dataConsumable = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            _detailLines.Clear()

            'Verify the Type Version
            Suprimento = version.ToUpper.Trim
            Select Case Suprimento
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    objReport = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    objReport = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    objReport = New SnmpV3Packet
            End Select

            ' Make a SNMP request
            Dim target As IpAddress = New IpAddress(hostname)
            Dim h As UdpTarget = New UdpTarget(target, 161, 2000, 1)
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
                objReport = h.Request(requestPdu, param)
            Finally
                h.Close()
            End Try

            dataPosition = objReport.Pdu.VbList(0).Value.ToString()
            deviceType = ResourceStrings.GetString(82433320)
            Dim hp_serial As String = objReport.Pdu.VbList(1).Value.ToString()
            Dim systemInfo As String = objReport.Pdu.VbList(2).Value.ToString()
            printerStatus = String.Empty
            statusCode = objReport.Pdu.VbList(3).Value.ToString()

            Select Case statusCode
                Case ResourceStrings.GetString(82437027)
                    printerStatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    printerStatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    printerStatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    printerStatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    printerStatus = ResourceStrings.GetString(82436943)
            End Select

            Serial_Doc = objReport.Pdu.VbList(4).Value.ToString()
            Dim deviceModel As String = objReport.Pdu.VbList(5).Value.ToString()
            Dim decodedField1 As String = HexToString(objReport.Pdu.VbList(6).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedField2 As String = HexToString(objReport.Pdu.VbList(7).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            TotalPaginas = CInt(objReport.Pdu.VbList(8).Value.ToString())
            Dim monoPages As Integer = CInt(objReport.Pdu.VbList(9).Value.ToString())
            colorPages = CInt(objReport.Pdu.VbList(10).Value.ToString())

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82436922) & TotalPaginas)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82443894) & monoPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82443870) & colorPages)

            Try
                totalA = QueryValueInt(hostname, community, version, ResourceStrings.GetString(82336593))
                partA = QueryValueInt(hostname, community, version, ResourceStrings.GetString(82336552))
                Dim diffA As Integer = totalA - partA
                totalB = QueryValueInt(hostname, community, version, ResourceStrings.GetString(82336515))
                partB = QueryValueInt(hostname, community, version, ResourceStrings.GetString(82336986))
                Dim diffB As Integer = totalB - partB
                totalC = QueryValueInt(hostname, community, version, ResourceStrings.GetString(82336949))
                partC = QueryValueInt(hostname, community, version, ResourceStrings.GetString(82336908))
                Dim diffC As Integer = totalC - partC
                totalD = QueryValueInt(hostname, community, version, ResourceStrings.GetString(82336871))
                partD = QueryValueInt(hostname, community, version, ResourceStrings.GetString(82336830))
                Dim diffD As Integer = totalD - partD
                totalE = QueryValueInt(hostname, community, version, ResourceStrings.GetString(82336777))
                partE = QueryValueInt(hostname, community, version, ResourceStrings.GetString(82337248))
                Dim diffE As Integer = totalE - partE
                totalF = QueryValueInt(hostname, community, version, ResourceStrings.GetString(82337211))
                partF = QueryValueInt(hostname, community, version, ResourceStrings.GetString(82337170))
                Dim diffF As Integer = totalF - partF
                totalG = QueryValueInt(hostname, community, version, ResourceStrings.GetString(82337133))
                partG = QueryValueInt(hostname, community, version, ResourceStrings.GetString(82337092))
                Dim diffG As Integer = totalG - partG
                totalH = QueryValueInt(hostname, community, version, ResourceStrings.GetString(82337055))
                partH = QueryValueInt(hostname, community, version, ResourceStrings.GetString(82337526))
                Dim diffH As Integer = totalH - partH

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82380239) & totalA)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82380222) & diffA)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82380196) & partA)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82379870) & totalB)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82380173) & diffB)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82380147) & partB)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82392937) & totalC)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82330673) & diffC)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82330663) & partC)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82337453) & totalD)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82337413) & diffD)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82337436) & partD)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82349351) & totalE)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82330775) & diffE)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82330749) & partE)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82395569) & totalF)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82330722) & diffF)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82330696) & partF)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82337387) & totalG)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82337343) & diffG)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82337360) & partG)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82401323) & totalH)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82337285) & diffH)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82337307) & partH)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82425632), hostname & ResourceStrings.GetString(82413964) & ex.Message)
            End Try

            Try
                _logger.TraceLog(ResourceStrings.GetString(82425632), ResourceStrings.GetString(82333857))
                Dim client As System.Net.WebClient = New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, hostname))
                pageContent = client.DownloadString(ResourceStrings.GetString(82389888) & hostname & ResourceStrings.GetString(82334207))
                pageContent = pageContent.Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82333820))
                pageParts = New ArrayList()
                pageParts.Clear()
                pageParts.AddRange(pageContent.Split("$"c))
                partIndex = 0
                Dim webCounter1, webRemainder As Integer

                For Each part As Object In pageParts
                    _logger.TraceLog(ResourceStrings.GetString(82425632), CStr(ResourceStrings.GetString(82334167) & partIndex & ResourceStrings.GetString(82414441) & part))
                    partIndex = partIndex + 1
                Next

                webCounter1 = CInt(onlyNumber(CStr(pageParts(221)))) + CInt(onlyNumber(CStr(pageParts(227))))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82437485) & webCounter1)
                webCounter2 = CInt(onlyNumber(CStr(pageParts(197)))) + CInt(onlyNumber(CStr(pageParts(203))))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82437526) & webCounter2)
                webCounter3 = CInt(onlyNumber(CStr(pageParts(209)))) + CInt(onlyNumber(CStr(pageParts(215))))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82437499) & webCounter3)
                webRemainder = TotalPaginas - (webCounter2 + webCounter3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82437538) & webRemainder)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82425632), ResourceStrings.GetString(82407319) & ex.Message)
            End Try

            Try
                supplyName = String.Empty
                Spl_Serial_Doc = CStr(_dh.Spl_Serial_Doc)
                ColorLight = String.Empty
                Ink_Cartridge = _dh.Ink_Cartridge
                InkLevel = 0
                Ink_Color = String.Empty

                supplyName = objReport.Pdu.VbList(11).Value.ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                InkLevel = CInt(objReport.Pdu.VbList(12).Value.ToString())
                Ink_Color = _dh.Color_Black
                ColorLight = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82438990) & TotalPaginas & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & Spl_Serial_Doc & ResourceStrings.GetString(82438990) & ColorLight & ResourceStrings.GetString(82438990) & Ink_Cartridge & ResourceStrings.GetString(82438990) & InkLevel & ResourceStrings.GetString(82438990) & Ink_Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, dataConsumable, dataPosition, deviceType, Serial_Doc, _dh.Ink_Cartridge, _dh.Color_Black, supplyName, TotalPaginas, Spl_Serial_Doc, InkLevel)

                supplyName = objReport.Pdu.VbList(13).Value.ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                InkLevel = CInt(objReport.Pdu.VbList(14).Value.ToString())
                Ink_Color = _dh.Color_Cyan
                ColorLight = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82438990) & TotalPaginas & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & Spl_Serial_Doc & ResourceStrings.GetString(82438990) & ColorLight & ResourceStrings.GetString(82438990) & Ink_Cartridge & ResourceStrings.GetString(82438990) & InkLevel & ResourceStrings.GetString(82438990) & Ink_Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, dataConsumable, dataPosition, deviceType, Serial_Doc, _dh.Ink_Cartridge, _dh.Color_Cyan, supplyName, colorPages, Spl_Serial_Doc, InkLevel)

                supplyName = objReport.Pdu.VbList(15).Value.ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                InkLevel = CInt(objReport.Pdu.VbList(16).Value.ToString())
                Ink_Color = _dh.Color_Magenta
                ColorLight = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82438990) & TotalPaginas & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & Spl_Serial_Doc & ResourceStrings.GetString(82438990) & ColorLight & ResourceStrings.GetString(82438990) & Ink_Cartridge & ResourceStrings.GetString(82438990) & InkLevel & ResourceStrings.GetString(82438990) & Ink_Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, dataConsumable, dataPosition, deviceType, Serial_Doc, _dh.Ink_Cartridge, _dh.Color_Magenta, supplyName, colorPages, Spl_Serial_Doc, InkLevel)

                supplyName = objReport.Pdu.VbList(17).Value.ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                InkLevel = CInt(objReport.Pdu.VbList(18).Value.ToString())
                Ink_Color = _dh.Color_Yellow
                ColorLight = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82438990) & TotalPaginas & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & Spl_Serial_Doc & ResourceStrings.GetString(82438990) & ColorLight & ResourceStrings.GetString(82438990) & Ink_Cartridge & ResourceStrings.GetString(82438990) & InkLevel & ResourceStrings.GetString(82438990) & Ink_Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, dataConsumable, dataPosition, deviceType, Serial_Doc, _dh.Ink_Cartridge, _dh.Color_Yellow, supplyName, colorPages, Spl_Serial_Doc, InkLevel)

                If _deviceName.Equals(ResourceStrings.GetString(82334146)) Then
                    supplyName = _dh.Maintenance_Kit
                    InkLevel = QueryValueInt(hostname, community, version, ResourceStrings.GetString(82336463))
                    Ink_Color = _dh.Color_Na
                    ColorLight = String.Empty
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & Serial_Doc & ResourceStrings.GetString(82438990) & TotalPaginas & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & Spl_Serial_Doc & ResourceStrings.GetString(82438990) & ColorLight & ResourceStrings.GetString(82438990) & _dh.Maintenance_Kit & ResourceStrings.GetString(82438990) & InkLevel & ResourceStrings.GetString(82438990) & Ink_Color)
                    SaveSupplyLevel(_deviceName, _deviceSerial, dataConsumable, dataPosition, deviceType, Serial_Doc, _dh.Waste_Ink, _dh.Color_Na, supplyName, TotalPaginas, Spl_Serial_Doc, InkLevel)
                End If

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostname)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                Call GravaLogError()
            End Try

            Alertas = GetDeviceAlerts(hostname, community, version)

            Eventos = _deviceEvents.GetDeviceAlerts(hostname, community, version, Serial_Doc, _deviceName, _deviceSerial, TotalPaginas)
            Try

                WriteXMLData(hostname, community, version, deviceType, dataPosition, Serial_Doc, dt)
                SaveInventoryReport(_deviceName, _deviceSerial, dt, deviceType, dataPosition, Serial_Doc, deviceModel, systemInfo, printerStatus, decodedField1, decodedField2, hostname, hp_serial, fixedValue1, fixedValue2)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostname)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                Call GravaLogError()
            End Try

        Catch ex As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostname)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            Call GravaLogError()
        End Try

    End Sub

End Class
