Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates

Partial Public Class GetData

#Region "Private Methods"

    Private Sub GetDeviceInk_New_1(tempMask As String, tempCommunity As String, tempSnmp As String, tempSocket As Boolean)
        Try
            Dim oidcommunity As New SnmpSharpNet.OctetString(tempCommunity)
            Dim aparamenters As New SnmpSharpNet.AgentParameters(oidcommunity)
            Dim strDefault1 As String = ResourceStrings.GetString(82443000)
            Dim strDefault2 As String = ResourceStrings.GetString(82437233)
            Dim formatDate As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim samplingDate As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim ReturnSNMP As Object
            _reportLines.Clear()
            _detailLines.Clear()
            Select Case tempSnmp.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    aparamenters.Version = SnmpSharpNet.SnmpVersion.Ver1
                    ReturnSNMP = New SnmpSharpNet.SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    aparamenters.Version = SnmpSharpNet.SnmpVersion.Ver2
                    ReturnSNMP = New SnmpSharpNet.SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    aparamenters.Version = SnmpSharpNet.SnmpVersion.Ver3
                    ReturnSNMP = New SnmpSharpNet.SnmpV3Packet()
            End Select
            Dim iplocalBulk As New SnmpSharpNet.IpAddress(tempMask)
            Dim targetBulk As New SnmpSharpNet.UdpTarget(CType(iplocalBulk, System.Net.IPAddress), 161, 2000, 1)
            Dim pdu As SnmpSharpNet.Pdu = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
            pdu.VbList.Add(ResourceStrings.GetString(82386066))
            pdu.VbList.Add(ResourceStrings.GetString(82439233))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82331539))
            pdu.VbList.Add(ResourceStrings.GetString(82337553))
            pdu.VbList.Add(ResourceStrings.GetString(82397990))
            pdu.VbList.Add(ResourceStrings.GetString(82398015))
            pdu.VbList.Add(ResourceStrings.GetString(82439498))
            pdu.VbList.Add(ResourceStrings.GetString(82331421))
            pdu.VbList.Add(ResourceStrings.GetString(82335991))
            pdu.VbList.Add(ResourceStrings.GetString(82442369))
            pdu.VbList.Add(ResourceStrings.GetString(82442309))
            pdu.VbList.Add(ResourceStrings.GetString(82442279))
            pdu.VbList.Add(ResourceStrings.GetString(82442715))
            pdu.VbList.Add(ResourceStrings.GetString(82437954))
            pdu.VbList.Add(ResourceStrings.GetString(82437894))
            pdu.VbList.Add(ResourceStrings.GetString(82442932))
            pdu.VbList.Add(ResourceStrings.GetString(82442856))
            Try
                ReturnSNMP = targetBulk.Request(pdu, aparamenters)
            Finally
                targetBulk.Close()
            End Try
            Dim DescInk1 As String = CallByName(CallByName(CallByName(ReturnSNMP, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim deviceType As String = ResourceStrings.GetString(82433320)
            Dim DescInk2 As String = CallByName(CallByName(CallByName(ReturnSNMP, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim DescInk3 As String = CallByName(CallByName(CallByName(ReturnSNMP, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim serialDoc As String = String.Empty
            Dim sideSupply As String = CallByName(CallByName(CallByName(ReturnSNMP, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Select Case sideSupply
                Case ResourceStrings.GetString(82437027)
                    serialDoc = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    serialDoc = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    serialDoc = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    serialDoc = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    serialDoc = ResourceStrings.GetString(82436943)
            End Select

            Dim NameInk As String = CallByName(CallByName(CallByName(ReturnSNMP, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim DescInk4 As String = CallByName(CallByName(CallByName(ReturnSNMP, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim ValueHexLevel As String = HexToString(CallByName(CallByName(CallByName(ReturnSNMP, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim ValueHexCapacity As String = HexToString(CallByName(CallByName(CallByName(ReturnSNMP, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim quantityLevel As Integer = CInt(CallByName(CallByName(CallByName(ReturnSNMP, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim quantityCapacity As Integer = CInt(CallByName(CallByName(CallByName(ReturnSNMP, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim porcentValue As Integer = CInt(CallByName(CallByName(CallByName(ReturnSNMP, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82436922) & quantityLevel)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82443894) & quantityCapacity)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82443870) & porcentValue)

            Try
                Dim counterTotal1 As Integer = QueryValueInt(tempMask, tempCommunity, tempSnmp, ResourceStrings.GetString(82336593))
                Dim counterPart1 As Integer = QueryValueInt(tempMask, tempCommunity, tempSnmp, ResourceStrings.GetString(82336552))
                Dim counterDiff1 As Integer = counterTotal1 - counterPart1
                Dim counterTotal2 As Integer = QueryValueInt(tempMask, tempCommunity, tempSnmp, ResourceStrings.GetString(82336515))
                Dim counterPart2 As Integer = QueryValueInt(tempMask, tempCommunity, tempSnmp, ResourceStrings.GetString(82336986))
                Dim counterDiff2 As Integer = counterTotal2 - counterPart2
                Dim counterTotal3 As Integer = QueryValueInt(tempMask, tempCommunity, tempSnmp, ResourceStrings.GetString(82336949))
                Dim counterPart3 As Integer = QueryValueInt(tempMask, tempCommunity, tempSnmp, ResourceStrings.GetString(82336908))
                Dim counterDiff3 As Integer = counterTotal3 - counterPart3
                Dim counterTotal4 As Integer = QueryValueInt(tempMask, tempCommunity, tempSnmp, ResourceStrings.GetString(82336871))
                Dim counterPart4 As Integer = QueryValueInt(tempMask, tempCommunity, tempSnmp, ResourceStrings.GetString(82336830))
                Dim counterDiff4 As Integer = counterTotal4 - counterPart4
                Dim counterTotal5 As Integer = QueryValueInt(tempMask, tempCommunity, tempSnmp, ResourceStrings.GetString(82336777))
                Dim counterPart5 As Integer = QueryValueInt(tempMask, tempCommunity, tempSnmp, ResourceStrings.GetString(82337248))
                Dim counterDiff5 As Integer = counterTotal5 - counterPart5
                Dim counterTotal6 As Integer = QueryValueInt(tempMask, tempCommunity, tempSnmp, ResourceStrings.GetString(82337211))
                Dim counterPart6 As Integer = QueryValueInt(tempMask, tempCommunity, tempSnmp, ResourceStrings.GetString(82337170))
                Dim counterDiff6 As Integer = counterTotal6 - counterPart6
                Dim counterTotal7 As Integer = QueryValueInt(tempMask, tempCommunity, tempSnmp, ResourceStrings.GetString(82337133))
                Dim counterPart7 As Integer = QueryValueInt(tempMask, tempCommunity, tempSnmp, ResourceStrings.GetString(82337092))
                Dim counterDiff7 As Integer = counterTotal7 - counterPart7
                Dim counterTotal8 As Integer = QueryValueInt(tempMask, tempCommunity, tempSnmp, ResourceStrings.GetString(82337055))
                Dim counterPart8 As Integer = QueryValueInt(tempMask, tempCommunity, tempSnmp, ResourceStrings.GetString(82337526))
                Dim counterDiff8 As Integer = counterTotal8 - counterPart8
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82380239) & counterTotal1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82380222) & counterDiff1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82380196) & counterPart1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82379870) & counterTotal2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82380173) & counterDiff2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82380147) & counterPart2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82392937) & counterTotal3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82330673) & counterDiff3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82330663) & counterPart3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82337453) & counterTotal4)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82337413) & counterDiff4)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82337436) & counterPart4)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82349351) & counterTotal5)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82330775) & counterDiff5)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82330749) & counterPart5)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82395569) & counterTotal6)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82330722) & counterDiff6)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82330696) & counterPart6)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82337387) & counterTotal7)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82337343) & counterDiff7)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82337360) & counterPart7)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82401323) & counterTotal8)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82337285) & counterDiff8)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82337307) & counterPart8)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & tempMask)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

#Region "Send link"
            Try
                _logger.TraceLog(ResourceStrings.GetString(82430144), ResourceStrings.GetString(82333857))
                Dim webClient As New DeviceWebClient(Function(sender As Object, certificate As X509Certificate, chain As X509Chain, policyErrors As SslPolicyErrors) policyErrors = SslPolicyErrors.None OrElse (TypeOf sender Is HttpWebRequest AndAlso String.Equals(DirectCast(sender, HttpWebRequest).RequestUri.Host, tempMask, StringComparison.OrdinalIgnoreCase)))
                Dim linkContent1 As String = webClient.DownloadString(ResourceStrings.GetString(82389888) & tempMask & ResourceStrings.GetString(82335791))
                linkContent1 = linkContent1.Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82333820))
                Dim listTempLinkSnmp As New ArrayList
                listTempLinkSnmp.Clear()
                listTempLinkSnmp.AddRange(linkContent1.Split("$"c))
                Dim i As Integer = 0
                For Each _item As Object In listTempLinkSnmp
                    _logger.TraceLog(ResourceStrings.GetString(82430144), ResourceStrings.GetString(82334167) & i & ResourceStrings.GetString(82414441) & _item)
                    i += 1
                Next

                Dim sumTonerYellowCyan As Integer = CInt(onlyNumber(CStr(listTempLinkSnmp(221)))) + CInt(onlyNumber(CStr(listTempLinkSnmp(227))))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82437485) & sumTonerYellowCyan)

                Dim sumTonerMagenta As Integer = CInt(onlyNumber(CStr(listTempLinkSnmp(197)))) + CInt(onlyNumber(CStr(listTempLinkSnmp(203))))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82437526) & sumTonerMagenta)

                Dim sumTonerBlack As Integer = CInt(onlyNumber(CStr(listTempLinkSnmp(209)))) + CInt(onlyNumber(CStr(listTempLinkSnmp(215))))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82437499) & sumTonerBlack)

                Dim sumTonerCyan As Integer = quantityLevel - (sumTonerMagenta + sumTonerBlack)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82437538) & sumTonerCyan)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82430144), ResourceStrings.GetString(82407319) & ex.Message)
            End Try
#End Region

            Try
                Dim descriptionInk As String = String.Empty
                'Specifications Device
                Dim serialToner As String = CStr(_dh.Spl_Serial_Doc)
                Dim modelToner As String = String.Empty
                Dim supplyInk As String = _dh.Ink_Cartridge
                Dim levelInk As Integer = 0
                Dim colorInk As String = String.Empty

                descriptionInk = CallByName(CallByName(CallByName(ReturnSNMP, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                levelInk = CInt(CallByName(CallByName(CallByName(ReturnSNMP, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                colorInk = _dh.Color_Black
                modelToner = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82438990) & quantityLevel & ResourceStrings.GetString(82438990) & descriptionInk & ResourceStrings.GetString(82438990) & serialToner & ResourceStrings.GetString(82438990) & modelToner & ResourceStrings.GetString(82438990) & supplyInk & ResourceStrings.GetString(82438990) & levelInk & ResourceStrings.GetString(82438990) & colorInk)
                SaveSupplyLevel(_deviceName, _deviceSerial, samplingDate, DescInk1, deviceType, NameInk, _dh.Ink_Cartridge, _dh.Color_Black, descriptionInk, quantityLevel, serialToner, levelInk)

                descriptionInk = CallByName(CallByName(CallByName(ReturnSNMP, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                levelInk = CInt(CallByName(CallByName(CallByName(ReturnSNMP, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                colorInk = _dh.Color_Cyan
                modelToner = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82438990) & quantityLevel & ResourceStrings.GetString(82438990) & descriptionInk & ResourceStrings.GetString(82438990) & serialToner & ResourceStrings.GetString(82438990) & modelToner & ResourceStrings.GetString(82438990) & supplyInk & ResourceStrings.GetString(82438990) & levelInk & ResourceStrings.GetString(82438990) & colorInk)
                SaveSupplyLevel(_deviceName, _deviceSerial, samplingDate, DescInk1, deviceType, NameInk, _dh.Ink_Cartridge, _dh.Color_Cyan, descriptionInk, porcentValue, serialToner, levelInk)

                descriptionInk = CallByName(CallByName(CallByName(ReturnSNMP, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                levelInk = CInt(CallByName(CallByName(CallByName(ReturnSNMP, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                colorInk = _dh.Color_Magenta
                modelToner = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82438990) & quantityLevel & ResourceStrings.GetString(82438990) & descriptionInk & ResourceStrings.GetString(82438990) & serialToner & ResourceStrings.GetString(82438990) & modelToner & ResourceStrings.GetString(82438990) & supplyInk & ResourceStrings.GetString(82438990) & levelInk & ResourceStrings.GetString(82438990) & colorInk)
                SaveSupplyLevel(_deviceName, _deviceSerial, samplingDate, DescInk1, deviceType, NameInk, _dh.Ink_Cartridge, _dh.Color_Magenta, descriptionInk, porcentValue, serialToner, levelInk)

                descriptionInk = CallByName(CallByName(CallByName(ReturnSNMP, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                levelInk = CInt(CallByName(CallByName(CallByName(ReturnSNMP, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                colorInk = _dh.Color_Yellow
                modelToner = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82438990) & quantityLevel & ResourceStrings.GetString(82438990) & descriptionInk & ResourceStrings.GetString(82438990) & serialToner & ResourceStrings.GetString(82438990) & modelToner & ResourceStrings.GetString(82438990) & supplyInk & ResourceStrings.GetString(82438990) & levelInk & ResourceStrings.GetString(82438990) & colorInk)
                SaveSupplyLevel(_deviceName, _deviceSerial, samplingDate, DescInk1, deviceType, NameInk, _dh.Ink_Cartridge, _dh.Color_Yellow, descriptionInk, porcentValue, serialToner, levelInk)

                descriptionInk = _dh.Waste_Ink
                levelInk = QueryValueInt(tempMask, tempCommunity, tempSnmp, ResourceStrings.GetString(82336463))
                colorInk = _dh.Color_Na
                modelToner = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & formatDate & ResourceStrings.GetString(82438990) & NameInk & ResourceStrings.GetString(82438990) & quantityLevel & ResourceStrings.GetString(82438990) & descriptionInk & ResourceStrings.GetString(82438990) & serialToner & ResourceStrings.GetString(82438990) & modelToner & ResourceStrings.GetString(82438990) & _dh.Waste_Ink & ResourceStrings.GetString(82438990) & levelInk & ResourceStrings.GetString(82438990) & colorInk)
                SaveSupplyLevel(_deviceName, _deviceSerial, samplingDate, DescInk1, deviceType, NameInk, _dh.Waste_Ink, _dh.Color_Na, descriptionInk, quantityLevel, serialToner, levelInk)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & tempMask)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Create Event
            Alertas = GetDeviceAlerts(tempMask, tempCommunity, tempSnmp)
            Eventos = _deviceEvents.GetDeviceAlerts(tempMask, tempCommunity, tempSnmp, NameInk, _deviceName, _deviceSerial, quantityLevel)

#Region "Send xmlData"
            Try
                WriteXMLData(tempMask _
                             , tempCommunity _
                             , tempSnmp _
                             , deviceType _
                             , DescInk1 _
                             , NameInk _
                             , formatDate)
                SaveInventoryReport(_deviceName _
                             , _deviceSerial _
                             , formatDate _
                             , deviceType _
                             , DescInk1 _
                             , NameInk _
                             , DescInk4 _
                             , DescInk3 _
                             , serialDoc _
                             , ValueHexLevel _
                             , ValueHexCapacity _
                             , tempMask _
                             , DescInk2 _
                             , strDefault1 _
                             , strDefault2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & tempMask)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
#End Region
        Catch ex As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & tempMask)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

#End Region

End Class
