Imports System.Management
Imports System.Data.OleDb
Imports System.Math
Imports System.Text
Imports System.Net
Imports System.Net.Sockets

Imports SnmpSharpNet

Imports TorneRo.Resources
Imports TorneRo.Resources.CommonConstants

Partial Public Class GetData

    Private Sub PollPrinter11(ByVal strPrinterIP As String, ByVal strPrinterCustomerID As String, ByVal strSnmpVersion As String, ByVal isSSLEnabled As Boolean)

        _logger.TraceLog(ResourceStrings.GetString(82326298) & strPrinterIP, ResourceStrings.GetString(82358185))

        Try

            Dim oVar As Object
            Dim strSerialNumber As String
            Dim strHostName As String
            Dim strCurrentDate As String
            Dim strCurrentDateTime As String
            Dim lngCurrentNumberOfPagesPrinted As Int32
            Dim lngPageCounter2 As Int32
            Dim Diameter_ADF As Int32
            Dim Diameter_Flatbed As Int32
            Dim result As Object
            Dim pdu As Pdu
            Dim strPrinterVendor As String
            Dim Diameter As Int32
            Dim strRES As String
            Dim agent As AgentParameters
            Dim strModelTable As String
            Dim Diameter_1 As Int32
            Dim Diameter_2 As Int32
            Dim Diameter_3 As Int32
            Dim Diameter_4 As Int32
            Dim Diameter_5_Current_Minus_Last As Int32
            Dim alHostMemory As ArrayList
            Dim strModel As String
            Dim strFirmware As String
            Dim strPrinterSysOid As String
            Dim Diameter_Total As Int32
            Dim Diameter_Unknown_Size As Int32

            Dim community As OctetString = New OctetString(strPrinterCustomerID)
            agent = New AgentParameters(community)
            Dim strExtraInfo1 As String = ResourceStrings.GetString(82443000)
            Dim strExtraInfo2 As String = ResourceStrings.GetString(82437233)
            strCurrentDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            strCurrentDateTime = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()

            'Extract Data from SNMPv1/V2/V3 Packet
            Select Case strSnmpVersion.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agent.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agent.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agent.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select

            Dim ip As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(strPrinterIP)

            Dim target As UdpTarget = New UdpTarget(CType(ip, System.Net.IPAddress), 161, 2000, 1)
            pdu = New Pdu(PduType.Get)

            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82368311))
            pdu.VbList.Add(ResourceStrings.GetString(82371372))
            pdu.VbList.Add(ResourceStrings.GetString(82314850))

            'Make SNMP request
            Try
                result = target.Request(pdu, agent)
            Finally
                target.Close()
            End Try

            strHostName = result.Pdu.VbList(0).Value.ToString
            strModelTable = ResourceStrings.GetString(82433432)
            strModel = result.Pdu.VbList(1).Value.ToString
            strFirmware = result.Pdu.VbList(2).Value.ToString

            strSerialNumber = HexToString(result.Pdu.VbList(4).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            strPrinterSysOid = HexToString(result.Pdu.VbList(5).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            _logger.TraceLog(ResourceStrings.GetString(82326298) & strPrinterIP, strHostName)
            _logger.TraceLog(ResourceStrings.GetString(82326298) & strPrinterIP, strModelTable)
            _logger.TraceLog(ResourceStrings.GetString(82326298) & strPrinterIP, strModel)
            _logger.TraceLog(ResourceStrings.GetString(82326298) & strPrinterIP, strFirmware)
            _logger.TraceLog(ResourceStrings.GetString(82326298) & strPrinterIP, strSerialNumber)
            _logger.TraceLog(ResourceStrings.GetString(82326298) & strPrinterIP, strPrinterSysOid)

            strPrinterVendor = String.Empty
            Select Case result.Pdu.VbList(3).Value.ToString
                Case ResourceStrings.GetString(82437027)
                    strPrinterVendor = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    strPrinterVendor = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    strPrinterVendor = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    strPrinterVendor = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    strPrinterVendor = ResourceStrings.GetString(82436943)
            End Select

            _logger.TraceLog(ResourceStrings.GetString(82326298) & strPrinterIP, strPrinterVendor)

            Try

                Diameter = 0
                Diameter_1 = 0
                Diameter_2 = 0
                Diameter_3 = 0
                Diameter_4 = 0
                Diameter_5_Current_Minus_Last = 0
                Diameter_Total = 0
                Diameter_ADF = 0
                Diameter_Flatbed = 0
                Diameter_Unknown_Size = 0

                lngCurrentNumberOfPagesPrinted = QueryValueInt(strPrinterIP, strPrinterCustomerID, strSnmpVersion, ResourceStrings.GetString(82439498))
                lngPageCounter2 = QueryValueInt(strPrinterIP, strPrinterCustomerID, strSnmpVersion, ResourceStrings.GetString(82372784))
                Dim lngPageCounter3 As Int32 = QueryValueInt(strPrinterIP, strPrinterCustomerID, strSnmpVersion, ResourceStrings.GetString(82372839))

                Try

                    Dim wcPrinter As WebClient = New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, strPrinterIP))
                    strRES = wcPrinter.DownloadString(ResourceStrings.GetString(82381403) & strPrinterIP & ResourceStrings.GetString(82375531))
                    strRES = strRES.ToString.Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82319634)).Replace(""""c, "'"c)
                    _logger.TraceLog(ResourceStrings.GetString(82326298) & strPrinterIP, strRES)
                    _logger.TraceLog(ResourceStrings.GetString(82326298) & strPrinterIP, ResourceStrings.GetString(82319628))

                    alHostMemory = New ArrayList()
                    alHostMemory.Clear()
                    alHostMemory.AddRange(strRES.Split("|"c))

                    For Each oVar In alHostMemory
                        _logger.TraceLog(ResourceStrings.GetString(82319254) & oVar, strRES)

                        If oVar.ToString.Contains(ResourceStrings.GetString(82321349)) Then
                            Dim astrValue() As String = oVar.ToString.Replace(ResourceStrings.GetString(82321349), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Diameter = Diameter + CInt(astrValue(0).Trim)
                        End If

                        If oVar.ToString.Contains(ResourceStrings.GetString(82317928)) Then
                            Dim astrValue() As String = oVar.ToString.Replace(ResourceStrings.GetString(82317928), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Diameter_2 = Diameter_2 + CInt(astrValue(0).Trim)
                        End If

                        If oVar.ToString.Contains(ResourceStrings.GetString(82317855)) Then
                            Dim astrValue() As String = oVar.ToString.Replace(ResourceStrings.GetString(82317855), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Diameter_1 = Diameter_1 + CInt(astrValue(0).Trim)
                        End If

                        If oVar.ToString.Contains(ResourceStrings.GetString(82321256)) Then
                            Dim astrValue() As String = oVar.ToString.Replace(ResourceStrings.GetString(82321256), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Diameter_4 = Diameter_4 + CInt(astrValue(0).Trim)
                        End If

                        If oVar.ToString.Contains(ResourceStrings.GetString(82321180)) Then
                            Dim astrValue() As String = oVar.ToString.Replace(ResourceStrings.GetString(82321180), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Diameter_Unknown_Size = Diameter_Unknown_Size + CInt(astrValue(0).Trim)
                        End If

                        If oVar.ToString.Contains(ResourceStrings.GetString(82317505)) Then
                            Dim astrValue() As String = oVar.ToString.Replace(ResourceStrings.GetString(82317505), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Diameter_3 = Diameter_3 + CInt(astrValue(0).Trim)
                        End If

                        If oVar.ToString.Contains(ResourceStrings.GetString(82318236)) Then
                            Dim astrValue() As String = oVar.ToString.Replace(ResourceStrings.GetString(82318236), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Diameter_Flatbed = Diameter_Flatbed + CInt(astrValue(0).Trim)
                        End If

                        If oVar.ToString.Contains(ResourceStrings.GetString(82318143)) Then
                            Dim astrValue() As String = oVar.ToString.Replace(ResourceStrings.GetString(82318143), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Diameter_Flatbed = Diameter_Flatbed + CInt(astrValue(0).Trim)
                        End If

                        If oVar.ToString.Contains(ResourceStrings.GetString(82318556)) Then
                            Dim astrValue() As String = oVar.ToString.Replace(ResourceStrings.GetString(82318556), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Diameter_Flatbed = Diameter_Flatbed + CInt(astrValue(0).Trim)
                        End If

                        If oVar.ToString.Contains(ResourceStrings.GetString(82318458)) Then
                            Dim astrValue() As String = oVar.ToString.Replace(ResourceStrings.GetString(82318458), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Diameter_Flatbed = Diameter_Flatbed + CInt(astrValue(0).Trim)
                        End If

                        If oVar.ToString.Contains(ResourceStrings.GetString(82318361)) Then
                            Dim astrValue() As String = oVar.ToString.Replace(ResourceStrings.GetString(82318361), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Diameter_ADF = Diameter_ADF + CInt(astrValue(0).Trim)
                        End If

                        If oVar.ToString.Contains(ResourceStrings.GetString(82318789)) Then
                            Dim astrValue() As String = oVar.ToString.Replace(ResourceStrings.GetString(82318789), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Diameter_ADF = Diameter_ADF + CInt(astrValue(0).Trim)
                        End If

                        If oVar.ToString.Contains(ResourceStrings.GetString(82318703)) Then
                            Dim astrValue() As String = oVar.ToString.Replace(ResourceStrings.GetString(82318703), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Diameter_ADF = Diameter_ADF + CInt(astrValue(0).Trim)
                        End If

                        If oVar.ToString.Contains(ResourceStrings.GetString(82318614)) Then
                            Dim astrValue() As String = oVar.ToString.Replace(ResourceStrings.GetString(82318614), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Diameter_ADF = Diameter_ADF + CInt(astrValue(0).Trim)
                        End If

                        If oVar.ToString.Contains(ResourceStrings.GetString(82320604)) Then
                            Dim astrValue() As String = oVar.ToString.Replace(ResourceStrings.GetString(82320604), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Diameter_5_Current_Minus_Last = Diameter_5_Current_Minus_Last + CInt(astrValue(0).Trim)
                        End If
                    Next

                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82326298) & strPrinterIP, ex.Message)
                End Try

                Diameter_Total = Diameter_ADF + Diameter_Flatbed

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strCurrentDate & ResourceStrings.GetString(82438990) & strSerialNumber & ResourceStrings.GetString(82436922) & Diameter)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strCurrentDate & ResourceStrings.GetString(82438990) & strSerialNumber & ResourceStrings.GetString(82443894) & Diameter_1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strCurrentDate & ResourceStrings.GetString(82438990) & strSerialNumber & ResourceStrings.GetString(82443870) & Diameter_2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strCurrentDate & ResourceStrings.GetString(82438990) & strSerialNumber & ResourceStrings.GetString(82437526) & Diameter_4)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strCurrentDate & ResourceStrings.GetString(82438990) & strSerialNumber & ResourceStrings.GetString(82437538) & Diameter_3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strCurrentDate & ResourceStrings.GetString(82438990) & strSerialNumber & ResourceStrings.GetString(82380239) & Diameter_Total)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strCurrentDate & ResourceStrings.GetString(82438990) & strSerialNumber & ResourceStrings.GetString(82380196) & Diameter_ADF)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strCurrentDate & ResourceStrings.GetString(82438990) & strSerialNumber & ResourceStrings.GetString(82380222) & Diameter_Flatbed)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strCurrentDate & ResourceStrings.GetString(82438990) & strSerialNumber & ResourceStrings.GetString(82437485) & Diameter_5_Current_Minus_Last)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strCurrentDate & ResourceStrings.GetString(82438990) & strSerialNumber & ResourceStrings.GetString(82381431) & lngCurrentNumberOfPagesPrinted)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strCurrentDate & ResourceStrings.GetString(82438990) & strSerialNumber & ResourceStrings.GetString(82319590) & lngPageCounter3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strCurrentDate & ResourceStrings.GetString(82438990) & strSerialNumber & ResourceStrings.GetString(82319553) & lngPageCounter2)

                StoreTonerPercent(strPrinterIP, strPrinterCustomerID, strSnmpVersion, strCurrentDateTime, lngCurrentNumberOfPagesPrinted, lngPageCounter2, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, strHostName, ResourceStrings.GetString(82433432), _deviceSerial, strSerialNumber)
                StoreTonerPercent(strPrinterIP, strPrinterCustomerID, strSnmpVersion, strCurrentDateTime, lngCurrentNumberOfPagesPrinted, lngPageCounter2, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), ResourceStrings.GetString(82372912), _dh.Toner, _dh.Color_Cyan, strHostName, ResourceStrings.GetString(82433432), _deviceSerial, strSerialNumber)
                StoreTonerPercent(strPrinterIP, strPrinterCustomerID, strSnmpVersion, strCurrentDateTime, lngCurrentNumberOfPagesPrinted, lngPageCounter2, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), ResourceStrings.GetString(82373335), _dh.Toner, _dh.Color_Magenta, strHostName, ResourceStrings.GetString(82433432), _deviceSerial, strSerialNumber)
                StoreTonerPercent(strPrinterIP, strPrinterCustomerID, strSnmpVersion, strCurrentDateTime, lngCurrentNumberOfPagesPrinted, lngPageCounter2, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), ResourceStrings.GetString(82373226), _dh.Toner, _dh.Color_Yellow, strHostName, ResourceStrings.GetString(82433432), _deviceSerial, strSerialNumber)
                StoreTonerPercent(strPrinterIP, strPrinterCustomerID, strSnmpVersion, strCurrentDateTime, lngCurrentNumberOfPagesPrinted, lngPageCounter2, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), ResourceStrings.GetString(82319038), _dh.Drum_Photoconductor, _dh.Color_Black, strHostName, ResourceStrings.GetString(82433432), _deviceSerial, strSerialNumber)
                StoreTonerPercent(strPrinterIP, strPrinterCustomerID, strSnmpVersion, strCurrentDateTime, lngCurrentNumberOfPagesPrinted, lngPageCounter2, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), ResourceStrings.GetString(82318976), _dh.Drum_Photoconductor, _dh.Color_Cyan, strHostName, ResourceStrings.GetString(82433432), _deviceSerial, strSerialNumber)
                StoreTonerPercent(strPrinterIP, strPrinterCustomerID, strSnmpVersion, strCurrentDateTime, lngCurrentNumberOfPagesPrinted, lngPageCounter2, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), ResourceStrings.GetString(82318930), _dh.Drum_Photoconductor, _dh.Color_Magenta, strHostName, ResourceStrings.GetString(82433432), _deviceSerial, strSerialNumber)
                StoreTonerPercent(strPrinterIP, strPrinterCustomerID, strSnmpVersion, strCurrentDateTime, lngCurrentNumberOfPagesPrinted, lngPageCounter2, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), ResourceStrings.GetString(82318884), _dh.Drum_Photoconductor, _dh.Color_Yellow, strHostName, ResourceStrings.GetString(82433432), _deviceSerial, strSerialNumber)
                StoreTonerPercent(strPrinterIP, strPrinterCustomerID, strSnmpVersion, strCurrentDateTime, lngCurrentNumberOfPagesPrinted, lngPageCounter2, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), String.Empty, _dh.Developer, _dh.Color_Black, strHostName, ResourceStrings.GetString(82433432), _deviceSerial, strSerialNumber)
                StoreTonerPercent(strPrinterIP, strPrinterCustomerID, strSnmpVersion, strCurrentDateTime, lngCurrentNumberOfPagesPrinted, lngPageCounter2, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), String.Empty, _dh.Developer, _dh.Color_Cyan, strHostName, ResourceStrings.GetString(82433432), _deviceSerial, strSerialNumber)
                StoreTonerPercent(strPrinterIP, strPrinterCustomerID, strSnmpVersion, strCurrentDateTime, lngCurrentNumberOfPagesPrinted, lngPageCounter2, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), String.Empty, _dh.Developer, _dh.Color_Magenta, strHostName, ResourceStrings.GetString(82433432), _deviceSerial, strSerialNumber)
                StoreTonerPercent(strPrinterIP, strPrinterCustomerID, strSnmpVersion, strCurrentDateTime, lngCurrentNumberOfPagesPrinted, lngPageCounter2, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), String.Empty, _dh.Developer, _dh.Color_Yellow, strHostName, ResourceStrings.GetString(82433432), _deviceSerial, strSerialNumber)
                StoreTonerPercent(strPrinterIP, strPrinterCustomerID, strSnmpVersion, strCurrentDateTime, Diameter, 0, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), String.Empty, _dh.Belt, _dh.Color_Na, strHostName, ResourceStrings.GetString(82433432), _deviceSerial, strSerialNumber)
                StoreTonerPercent(strPrinterIP, strPrinterCustomerID, strSnmpVersion, strCurrentDateTime, Diameter, 0, ResourceStrings.GetString(82410370), ResourceStrings.GetString(82410343), ResourceStrings.GetString(82410296), String.Empty, _dh.Fuser, _dh.Color_Na, strHostName, ResourceStrings.GetString(82433432), _deviceSerial, strSerialNumber)

                WriteXMLData(strPrinterIP, strPrinterCustomerID, strSnmpVersion, strModelTable, strHostName, strSerialNumber, strCurrentDate)

                SaveInventoryReport(_deviceName, _deviceSerial, strCurrentDate, strModelTable, strHostName, strSerialNumber, strPrinterSysOid, strFirmware, strPrinterVendor, String.Empty, String.Empty, strPrinterIP, strModel, strExtraInfo1, strExtraInfo2)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82326298) & strPrinterIP, ResourceStrings.GetString(82371497) & ex.Message)
            End Try
        Catch ex As SnmpSharpNet.SnmpException
            'SNMP Exceptions are errors ocurring during the SNMP process
            _logger.TraceLog(ResourceStrings.GetString(82326298) & strPrinterIP, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82326298) & strPrinterIP, ex.Message)
        End Try

    End Sub

End Class
