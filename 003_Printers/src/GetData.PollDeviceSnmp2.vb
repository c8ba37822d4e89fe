Imports System.IO
Imports System.Xml
Imports SnmpSharpNet


Partial Public Class GetData

#Region " SNMP "

    Private Sub PollDeviceSnmp2(ByVal device_ip As String, ByVal device_community As String, ByVal device_version As String, ByVal device_getsubs As Boolean)

        _logger.TraceLog(ResourceStrings.GetString(82317813) & device_ip, ResourceStrings.GetString(82358185))

        Try

            Dim vb As String
            Dim strEquipo, Host, strFecha, strFechaInv As String
            Dim Firmware As String
            Dim SN As String
            Dim ExtraInfo1, ExtraInfo2 As String
            Dim TotalPageCount As Integer
            Dim BlackPageCount As Integer
            Dim ColorPageCount As Integer
            Dim ColorPages As Integer
            Dim ScanCount As Integer
            Dim CopiasDuplex As Integer

            'Set up connection information
            Dim input As New OctetString(device_community)
            Dim param As New AgentParameters(input)

            Dim device_model As String = ResourceStrings.GetString(82439336)
            Dim device_sn As String = ResourceStrings.GetString(82437233)

            'Establece la fecha y hora actual
            strFecha = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            strFechaInv = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            'Set the SNMP version
            Select Case device_version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588) '(0)
                    param.Version = SnmpVersion.Ver1
                    Dim Inform As New SnmpV1Packet
                Case ResourceStrings.GetString(82414568) '(1)
                    param.Version = SnmpVersion.Ver2
                    Dim Inform As New SnmpV2Packet
                Case ResourceStrings.GetString(82414564) '(3)
                    param.Version = SnmpVersion.Ver3
                    Dim Inform As New SnmpV3Packet
            End Select

            'Construct target
            Dim agent As New IpAddress(device_ip)
            Dim target As New UdpTarget(CType(agent, System.Net.IPAddress), 161, 2000, 1)

            'Pdu class used for all requests
            Dim pdu As New Pdu(PduType.Get)
            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82368311))
            pdu.VbList.Add(ResourceStrings.GetString(82371372))
            pdu.VbList.Add(ResourceStrings.GetString(82314850))

            'Make SNMP request
            Try
                target.Request(pdu, param)
            Finally
                target.Close()
            End Try

            'Establece el tipo de equipo
            Host = QueryValueText(device_ip, device_community, device_version, ResourceStrings.GetString(82386066))

            strEquipo = ResourceStrings.GetString(82433432)

            ExtraInfo1 = QueryValueText(device_ip, device_community, device_version, ResourceStrings.GetString(82439233))
            ExtraInfo2 = QueryValueText(device_ip, device_community, device_version, ResourceStrings.GetString(82442456))
            Firmware = HexToString(QueryValueText(device_ip, device_community, device_version, ResourceStrings.GetString(82368311)).Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            SN = HexToString(QueryValueText(device_ip, device_community, device_version, ResourceStrings.GetString(82314850)).Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            If SN = ResourceStrings.GetString(82386015) Then : SN = String.Empty : End If


            _logger.TraceLog(ResourceStrings.GetString(82317813) & device_ip, Host)
            _logger.TraceLog(ResourceStrings.GetString(82317813) & device_ip, strEquipo)
            _logger.TraceLog(ResourceStrings.GetString(82317813) & device_ip, ExtraInfo1)
            _logger.TraceLog(ResourceStrings.GetString(82317813) & device_ip, ExtraInfo2)
            _logger.TraceLog(ResourceStrings.GetString(82317813) & device_ip, Firmware)
            _logger.TraceLog(ResourceStrings.GetString(82317813) & device_ip, SN)

            Dim EstadoEquipo As String = String.Empty

            'Store the value of the VarBind in TargetOID
            vb = QueryValueText(device_ip, device_community, device_version, ResourceStrings.GetString(82442432))

            'Set a string with the mapping of the device status
            Select Case vb
                Case ResourceStrings.GetString(82437027) : EstadoEquipo = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019) : EstadoEquipo = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011) : EstadoEquipo = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003) : EstadoEquipo = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995) : EstadoEquipo = ResourceStrings.GetString(82436943)
            End Select

            _logger.TraceLog(ResourceStrings.GetString(82317813) & device_ip, EstadoEquipo)


            Try

                TotalPageCount = 0
                ColorPages = 0
                BlackPageCount = 0
                CopiasDuplex = 0
                ScanCount = 0
                ColorPageCount = 0

                Dim errores As Integer = QueryValueInt(device_ip, device_community, device_version, ResourceStrings.GetString(82439498))

                'Bypass SSL for this device only, on this webclient's own requests
                'Http request as webclient to fetch data about the page count data
                Dim xhttp1 As New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, device_ip))
                Dim queryxml As String = xhttp1.DownloadString(ResourceStrings.GetString(82381403) & device_ip & ResourceStrings.GetString(82375531))
                queryxml = queryxml.ToString.Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82319634)).[Replace](""""c, "'"c)
                _logger.TraceLog(ResourceStrings.GetString(82317813) & device_ip, queryxml)
                _logger.TraceLog(ResourceStrings.GetString(82317813) & device_ip, ResourceStrings.GetString(82319628))

                'Declare an array and add all data obtained
                Dim myarray As New ArrayList
                myarray.Clear()
                myarray.AddRange(queryxml.Split("|"c))

                'Itera cada uno de los elementos xml recibidos
                For Each item In myarray
                    _logger.TraceLog(ResourceStrings.GetString(82317813) & item, queryxml)

                    '-----------------------------Totals
                    If item.ToString.Contains(ResourceStrings.GetString(82321349)) Then
                        TotalPageCount += CInt(item.ToString.Replace(ResourceStrings.GetString(82321349), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)(0).Trim) : End If

                    '-----------------------------Super Blacks
                    If item.ToString.Contains(ResourceStrings.GetString(82321256)) Then
                        BlackPageCount += CInt(item.ToString.Replace(ResourceStrings.GetString(82321256), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)(0).Trim) : End If

                    '-----------------------------Super Colors
                    If item.ToString.Contains(ResourceStrings.GetString(82321180)) Then
                        ColorPageCount += CInt(item.ToString.Replace(ResourceStrings.GetString(82321180), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)(0).Trim) : End If

                    '-----------------------------Color Pages
                    If item.ToString.Contains(ResourceStrings.GetString(82317505)) Then
                        ColorPages += CInt(item.ToString.Replace(ResourceStrings.GetString(82317505), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)(0).Trim) : End If

                    '-----------------------------scan
                    If item.ToString.Contains(ResourceStrings.GetString(82317779)) Then
                        ScanCount += CInt(item.ToString.Replace(ResourceStrings.GetString(82317779), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)(0).Trim) : End If

                    If _deviceName.Equals(ResourceStrings.GetString(82406358)) Then
                        If item.ToString.Contains(ResourceStrings.GetString(82320604)) Then
                            CopiasDuplex += CInt(item.ToString.Replace(ResourceStrings.GetString(82320604), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)(0).Trim) : End If
                    Else
                        If item.ToString.Contains(ResourceStrings.GetString(82317704)) Then
                            CopiasDuplex += CInt(item.ToString.Replace(ResourceStrings.GetString(82317704), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)(0).Trim) : End If
                    End If
                Next

                '-----------------------------------------------------------------------------

                'Set a string with the csv formatted return value
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strFecha & ResourceStrings.GetString(82438990) & Firmware & ResourceStrings.GetString(82436922) & CStr(TotalPageCount))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strFecha & ResourceStrings.GetString(82438990) & Firmware & ResourceStrings.GetString(82437526) & CStr(BlackPageCount))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strFecha & ResourceStrings.GetString(82438990) & Firmware & ResourceStrings.GetString(82437538) & CStr(ColorPages))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strFecha & ResourceStrings.GetString(82438990) & Firmware & ResourceStrings.GetString(82380239) & CStr(ScanCount))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strFecha & ResourceStrings.GetString(82438990) & Firmware & ResourceStrings.GetString(82437485) & CStr(CopiasDuplex))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strFecha & ResourceStrings.GetString(82438990) & Firmware & ResourceStrings.GetString(82381431) & CStr(errores))

                '-------------------------------------Toner Black
                StoreTonerPercent(device_ip, device_community, device_version, strFechaInv, TotalPageCount, 0, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, Host, ResourceStrings.GetString(82433432), _deviceSerial, Firmware)

                '-------------------------------------Document Feeder
                StoreTonerPercent(device_ip, device_community, device_version, strFechaInv, TotalPageCount, 0, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), String.Empty, _dh.Document_Feeder, _dh.Color_Na, Host, ResourceStrings.GetString(82433432), _deviceSerial, Firmware)

                '-------------------------------------Clean Document Feeder Rollers
                StoreTonerPercent(device_ip, device_community, device_version, strFechaInv, TotalPageCount, 0, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), String.Empty, _dh.Clean_Document_Feeder_Rollers, _dh.Color_Na, Host, ResourceStrings.GetString(82433432), _deviceSerial, Firmware)

                'Stwore data in a XML file
                WriteXMLData(device_ip, device_community, device_version, strEquipo, Host, Firmware, strFecha)

                SaveInventoryReport(_deviceName, _deviceSerial, strFecha, strEquipo, Host, Firmware, SN, ExtraInfo2, EstadoEquipo, String.Empty, String.Empty, device_ip, ExtraInfo1, device_model, device_sn)

                Eventos = _deviceEvents.GetDeviceAlerts(device_ip, device_community, device_version, Firmware, _deviceName, _deviceSerial, TotalPageCount)

            Catch exe As Exception
                _logger.TraceLog(ResourceStrings.GetString(82317813) & device_ip, ResourceStrings.GetString(82371497) & exe.Message)
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82317813) & device_ip, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82317813) & device_ip, ex.Message)
        End Try

    End Sub

    Private Sub ReadDeviceXml(ByVal device_ip As String, ByVal device_community As String, ByVal device_version As String, ByVal device_getsubs As Boolean)

        Try

            _logger.TraceLog(ResourceStrings.GetString(82424718), ResourceStrings.GetString(82379739))
            DeviceHomolog = String.Empty

            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82424718), ResourceStrings.GetString(82379712))

            Dim strEquipo As String = ResourceStrings.GetString(82433432)
            Dim Host As String = QueryValueText(device_ip, device_community, device_version, ResourceStrings.GetString(82386066))
            Dim Firmware As String = QueryValueText(device_ip, device_community, device_version, ResourceStrings.GetString(82390088))
            Dim ExtraInfo1 As String = QueryValueText(device_ip, device_community, device_version, ResourceStrings.GetString(82439233))
            Dim ExtraInfo2 As String = QueryValueText(device_ip, device_community, device_version, ResourceStrings.GetString(82442456))
            Dim ExtraInfo3 As String = HexToString(QueryValueText(device_ip, device_community, device_version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim ExtraInfo4 As String = HexToString(QueryValueText(device_ip, device_community, device_version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim SN As String = HexToString(QueryValueText(device_ip, device_community, device_version, ResourceStrings.GetString(82370789)).Replace(ResourceStrings.GetString(82412121), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty))
            Dim strFecha As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim strFechaInv As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim device_model As String = ResourceStrings.GetString(82443000)
            Dim device_sn As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82424718), ResourceStrings.GetString(82379703))
            _logger.TraceLog(ResourceStrings.GetString(82424718), ResourceStrings.GetString(82379679))

            QueryValueText(device_ip, device_community, device_version, ResourceStrings.GetString(82442432))

            _logger.TraceLog(ResourceStrings.GetString(82424718), ResourceStrings.GetString(82379655))


            Try

                Dim TotalPageCount As Integer = QueryValueInt(device_ip, device_community, device_version, ResourceStrings.GetString(82370678))
                Dim PageCount2 As Integer = QueryValueInt(device_ip, device_community, device_version, ResourceStrings.GetString(82372839))
                Dim PageCount3 As Integer = QueryValueInt(device_ip, device_community, device_version, ResourceStrings.GetString(82372784))
                Dim PageCount4 As Integer = QueryValueInt(device_ip, device_community, device_version, ResourceStrings.GetString(82372749))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strFecha & ResourceStrings.GetString(82438990) & Firmware & ResourceStrings.GetString(82436922) & CStr(TotalPageCount))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strFecha & ResourceStrings.GetString(82438990) & Firmware & ResourceStrings.GetString(82443894) & CStr(PageCount2))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strFecha & ResourceStrings.GetString(82438990) & Firmware & ResourceStrings.GetString(82443870) & CStr(PageCount3))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strFecha & ResourceStrings.GetString(82438990) & Firmware & ResourceStrings.GetString(82390642) & CStr(PageCount4))

                Try
                    _logger.TraceLog(ResourceStrings.GetString(82317618) & device_ip, ResourceStrings.GetString(82317591))

                    Dim BlackPageCount As Integer = 0
                    Dim CopiasDuplex As Integer = 0
                    Dim PageCount5 As Integer = 0

                    _logger.TraceLog(ResourceStrings.GetString(82317618) & device_ip, ResourceStrings.GetString(82318063))

                    'Bypass SSL for this device only, on this webclient's own requests
                    'Http request as webclient to fetch data about the page count data
                    Dim xhttp1 As New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, device_ip))
                    Dim queryxml As String = xhttp1.DownloadString(ResourceStrings.GetString(82381403) & device_ip & ResourceStrings.GetString(82370850))
                    xhttp1.Dispose()
                    _logger.TraceLog(ResourceStrings.GetString(82317618) & device_ip, ResourceStrings.GetString(82318031) & queryxml)

                    If Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False) Then
                        Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))
                    End If

                    Dim xmlPath As String = My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & device_ip & ResourceStrings.GetString(82402613) & Format(DateTime.Now, ResourceStrings.GetString(82374233)) & ResourceStrings.GetString(82414409)
                    Try
                    File.WriteAllText(xmlPath, queryxml.Replace(ResourceStrings.GetString(82374220), String.Empty).Replace(ResourceStrings.GetString(82370823), String.Empty))

                    Dim xmlDoc As New XmlDocument()
                    xmlDoc.XmlResolver = Nothing
                    xmlDoc.Load(xmlPath)

                    TotalPageCount = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                    BlackPageCount = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                    Dim CheckValue1 As Integer = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                    Dim CheckValue2 As Integer = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)

                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strFecha & ResourceStrings.GetString(82438990) & Firmware & ResourceStrings.GetString(82437526) & CStr(BlackPageCount))
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strFecha & ResourceStrings.GetString(82438990) & Firmware & ResourceStrings.GetString(82437538) & CStr(TotalPageCount - BlackPageCount))

                    CopiasDuplex = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371112)).SelectSingleNode(ResourceStrings.GetString(82371095)).InnerText)
                    PageCount5 = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371580)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)

                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strFecha & ResourceStrings.GetString(82438990) & Firmware & ResourceStrings.GetString(82437499) & CStr(PageCount5))
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strFecha & ResourceStrings.GetString(82438990) & Firmware & ResourceStrings.GetString(82437485) & CStr(CopiasDuplex))

                    Finally
                        File.Delete(xmlPath)
                    End Try

                Catch exe As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82317618) & device_ip, ResourceStrings.GetString(82318001) & exe.Message)
                End Try

                StoreTonerRatio(device_ip, device_community, device_version, strFechaInv, TotalPageCount, PageCount3, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, Host, strEquipo, _deviceSerial, Firmware)
                StoreTonerRatio(device_ip, device_community, device_version, strFechaInv, TotalPageCount, PageCount3, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), ResourceStrings.GetString(82372912), _dh.Toner, _dh.Color_Cyan, Host, strEquipo, _deviceSerial, Firmware)
                StoreTonerRatio(device_ip, device_community, device_version, strFechaInv, TotalPageCount, PageCount3, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), ResourceStrings.GetString(82373335), _dh.Toner, _dh.Color_Magenta, Host, strEquipo, _deviceSerial, Firmware)
                StoreTonerRatio(device_ip, device_community, device_version, strFechaInv, TotalPageCount, PageCount3, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), ResourceStrings.GetString(82373226), _dh.Toner, _dh.Color_Yellow, Host, strEquipo, _deviceSerial, Firmware)

                Alertas = GetDeviceAlerts(device_ip, device_community, device_version)
                Eventos = _deviceEvents.GetDeviceAlerts(device_ip, device_community, device_version, Firmware, _deviceName, _deviceSerial, TotalPageCount)

                WriteXMLData(device_ip, device_community, device_version, strEquipo, Host, Firmware, strFecha)
                SaveInventoryReport(_deviceName, _deviceSerial, strFecha, strEquipo, Host, Firmware, SN, ExtraInfo2, String.Empty, ExtraInfo3.Replace(","c, "#"c), ExtraInfo4.Replace(","c, "#"c), device_ip, ExtraInfo1.Replace(","c, "#"c), device_model, device_sn)

            Catch exe As Exception
                _logger.TraceLog(ResourceStrings.GetString(82424718), ResourceStrings.GetString(82319531) & exe.Message)
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82424718), ResourceStrings.GetString(82379631) & ex.Message)
        End Try

    End Sub

#End Region

End Class
