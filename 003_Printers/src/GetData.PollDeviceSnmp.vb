Imports System.IO
Imports System.Net
Imports System.Xml
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Declarations"

#End Region

    Private Sub PollDeviceSnmp(host As String, comm As String, ver As String, check As Boolean)
        Try
            Dim strIp As New OctetString(comm)
            Dim param As New AgentParameters(strIp)
            Dim data As Object

            Dim Series As String = ResourceStrings.GetString(82439336)
            Dim TonerSupply As String = ResourceStrings.GetString(82439333)
            Dim DateCollection As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim TimeCollection As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            _detailLines.Clear()

            Dim numOfColorVal As String = ver.ToUpper.Trim
            Select Case numOfColorVal
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    data = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    data = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    data = New SnmpV3Packet
            End Select

            Dim target As New SnmpSharpNet.IpAddress(host)

            Dim transport As New UdpTarget(CType(target, System.Net.IPAddress), 161, 2000, 1)
            Dim pkt As Pdu = New Pdu(PduType.[Get])
            pkt.VbList.Add(ResourceStrings.GetString(82386066))
            pkt.VbList.Add(ResourceStrings.GetString(82439233))
            pkt.VbList.Add(ResourceStrings.GetString(82442456))
            pkt.VbList.Add(ResourceStrings.GetString(82442432))
            pkt.VbList.Add(ResourceStrings.GetString(82390088))
            pkt.VbList.Add(ResourceStrings.GetString(82370789))
            pkt.VbList.Add(ResourceStrings.GetString(82436187))
            pkt.VbList.Add(ResourceStrings.GetString(82436163))
            pkt.VbList.Add(ResourceStrings.GetString(82370678))

            Try
                data = transport.Request(pkt, param)
            Finally
                transport.Close()
            End Try

            Dim SysOidValue As String = ResourceStrings.GetString(82426206)
            Dim manufacturerValue As String = ResourceStrings.GetString(82433432)

            Dim HardwareVer As String = CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim FirmwareVersion As String = CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Dim Status As String = String.Empty
            Dim hrStatus As String = CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Select Case hrStatus
                Case ResourceStrings.GetString(82437027)
                    Status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Status = ResourceStrings.GetString(82436943)
            End Select

            Dim SerialNumber As String = CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Dim NivelToner As String = HexToString(CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString. _
                         Replace(ResourceStrings.GetString(82396542), String.Empty). _
                         Replace(ResourceStrings.GetString(82368270), String.Empty). _
                         Replace(ResourceStrings.GetString(82372857), String.Empty). _
                         Replace(ResourceStrings.GetString(82396521), String.Empty). _
                         Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim TonerName As String = HexToString(CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString. _
                        Replace(ResourceStrings.GetString(82396542), String.Empty). _
                        Replace(ResourceStrings.GetString(82368270), String.Empty). _
                        Replace(ResourceStrings.GetString(82372857), String.Empty). _
                        Replace(ResourceStrings.GetString(82396521), String.Empty). _
                        Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim TonerCor As String = HexToString(CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString. _
                        Replace(ResourceStrings.GetString(82396542), String.Empty). _
                        Replace(ResourceStrings.GetString(82368270), String.Empty). _
                        Replace(ResourceStrings.GetString(82372857), String.Empty). _
                        Replace(ResourceStrings.GetString(82396521), String.Empty). _
                        Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim PageCount As Integer = 0

            If _deviceName.Equals(ResourceStrings.GetString(82405448)) Then
                Try
                    Dim client As New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, host))
                    Dim XMLContent As String = client.DownloadString(ResourceStrings.GetString(82381403) & host & ResourceStrings.GetString(82370850))
                    client.Dispose()

                    If Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False) Then
                        Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))
                    End If

                    Dim op_SistemasPath As String = My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & host & ResourceStrings.GetString(82402613) & Format(DateTime.Now, ResourceStrings.GetString(82374233)) & ResourceStrings.GetString(82414409)
                    File.WriteAllText(op_SistemasPath, XMLContent.Replace(ResourceStrings.GetString(82374220), String.Empty).Replace(ResourceStrings.GetString(82370823), String.Empty))

                    Dim XMLDoc As New XmlDocument
                    XMLDoc.XmlResolver = Nothing
                    XMLDoc.Load(op_SistemasPath)

                    PageCount = CInt(XMLDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82319420)).InnerText)

                Catch ex As Exception
                    _errorLog.Add(ResourceStrings.GetString(82438662))
                    _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82319393))
                    _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                    _errorLog.Add(ResourceStrings.GetString(82438662))

                    GravaLogError()
                End Try
            End If

            Dim TotalCount As Integer = CInt(CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateCollection & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82436922) & TotalCount)

            If _deviceName.Equals(ResourceStrings.GetString(82405448)) Then
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateCollection & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82390642) & PageCount)
            End If

            Try
                Dim network As String() = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & host & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82371891)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())
                Dim service As String() = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & host & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82373894)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())
                Dim appletalk As String() = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & host & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82372336)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())
                Dim env1 As String() = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & host & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82372291)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())
                Dim env2 As String() = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & host & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82373981)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())
                Dim toneriu As String() = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & host & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82374046)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateCollection & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82438990) & TotalCount _
                                & ResourceStrings.GetString(82438990) & network(1) _
                                & ResourceStrings.GetString(82438990) & service(1) _
                                & ResourceStrings.GetString(82438990) & appletalk(1) _
                                & ResourceStrings.GetString(82438990) & _dh.Toner _
                                & ResourceStrings.GetString(82438990) & env2(1) _
                                & ResourceStrings.GetString(82438990) & _dh.Color_Black)
                SaveSupplyLevel(_deviceName, _deviceSerial, TimeCollection, SysOidValue, ResourceStrings.GetString(82433432), SerialNumber, _dh.Toner, _dh.Color_Black, network(1), TotalCount, service(1), CInt(env2(1)))
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82319393))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

            Alertas = GetDeviceAlerts(host, comm, ver)
            Eventos = _deviceEvents.GetDeviceAlerts(host, comm, ver, SerialNumber, _deviceName, _deviceSerial, TotalCount)

            Try
                WriteXMLData(host, comm, ver, manufacturerValue, SysOidValue, SerialNumber, DateCollection)
                SaveInventoryReport(_deviceName, _deviceSerial, DateCollection, manufacturerValue, SysOidValue, SerialNumber, NivelToner, FirmwareVersion, Status, TonerName, TonerCor, host, HardwareVer, Series, TonerSupply)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try
        Catch ex As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82319824))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()
        End Try
    End Sub

    Private Sub PollDeviceCountersAndToner(host As String, comm As String, ver As String, check As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82426985), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82426985), ResourceStrings.GetString(82379712))

            Dim SerialNumber As String
            Dim PageCount As Integer
            Dim SysOidValue As String
            Dim Status As String
            Dim ColorCount As Integer
            Dim DateCollection As String
            Dim hrStatus As String
            Dim TimeCollection As String
            Dim manufacturerValue As String = ResourceStrings.GetString(82433432)

            SysOidValue = QueryValueText(host, comm, ver, ResourceStrings.GetString(82386066))
            SerialNumber = QueryValueText(host, comm, ver, ResourceStrings.GetString(82390088))

            Dim MonoCount As Integer
            Dim HardwareVer As String = QueryValueText(host, comm, ver, ResourceStrings.GetString(82439233))
            Dim FirmwareVersion As String = QueryValueText(host, comm, ver, ResourceStrings.GetString(82442456))

            Dim TonerName As String = HexToString(QueryValueText(host, comm, ver, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty).Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82414517), ResourceStrings.GetString(82413855)))
            Dim TonerCor As String = HexToString(QueryValueText(host, comm, ver, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty).Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82414517), ResourceStrings.GetString(82413855)))
            Dim NivelToner As String = HexToString(QueryValueText(host, comm, ver, ResourceStrings.GetString(82370789)).Replace(ResourceStrings.GetString(82412121), String.Empty).Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82414517), ResourceStrings.GetString(82413855)))

            DateCollection = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            TimeCollection = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            Dim Series As String = ResourceStrings.GetString(82443000)
            Dim TonerSupply As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82426985), ResourceStrings.GetString(82379703))
            _logger.TraceLog(ResourceStrings.GetString(82426985), ResourceStrings.GetString(82379679))

            Status = String.Empty
            hrStatus = QueryValueText(host, comm, ver, ResourceStrings.GetString(82442432))
            Select Case hrStatus
                Case ResourceStrings.GetString(82437027)
                    Status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Status = ResourceStrings.GetString(82436943)
            End Select

            _logger.TraceLog(ResourceStrings.GetString(82426985), ResourceStrings.GetString(82379655))

            PageCount = QueryValueInt(host, comm, ver, ResourceStrings.GetString(82370678))
            If PageCount.Equals(0) Then
                PageCount = QueryValueInt(host, comm, ver, ResourceStrings.GetString(82439498))
            End If
            _logger.TraceLog(ResourceStrings.GetString(82426985), ResourceStrings.GetString(82396216) & PageCount)

            ColorCount = QueryValueInt(host, comm, ver, ResourceStrings.GetString(82372784))
            _logger.TraceLog(ResourceStrings.GetString(82426985), ResourceStrings.GetString(82354824) & ColorCount)

            MonoCount = QueryValueInt(host, comm, ver, ResourceStrings.GetString(82372839))
            _logger.TraceLog(ResourceStrings.GetString(82426985), ResourceStrings.GetString(82354854) & MonoCount)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateCollection & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82436922) & PageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateCollection & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82443894) & MonoCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateCollection & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82443870) & ColorCount)

            Alertas = GetDeviceAlerts(host, comm, ver)
            Eventos = _deviceEvents.GetDeviceAlerts(host, comm, ver, SerialNumber, _deviceName, _deviceSerial, PageCount)

            _logger.TraceLog(ResourceStrings.GetString(82426985), ResourceStrings.GetString(82319757))

            StoreTonerPercent(host, comm, ver, TimeCollection, PageCount, ColorCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, SysOidValue, ResourceStrings.GetString(82433432), _deviceSerial, SerialNumber)
            StoreTonerPercent(host, comm, ver, TimeCollection, PageCount, ColorCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), ResourceStrings.GetString(82372912), _dh.Toner, _dh.Color_Cyan, SysOidValue, ResourceStrings.GetString(82433432), _deviceSerial, SerialNumber)
            StoreTonerPercent(host, comm, ver, TimeCollection, PageCount, ColorCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), ResourceStrings.GetString(82373335), _dh.Toner, _dh.Color_Magenta, SysOidValue, ResourceStrings.GetString(82433432), _deviceSerial, SerialNumber)
            StoreTonerPercent(host, comm, ver, TimeCollection, PageCount, ColorCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), ResourceStrings.GetString(82373226), _dh.Toner, _dh.Color_Yellow, SysOidValue, ResourceStrings.GetString(82433432), _deviceSerial, SerialNumber)

            Try
                WriteXMLData(host, comm, ver, manufacturerValue, SysOidValue, SerialNumber, DateCollection)
                SaveInventoryReport(_deviceName, _deviceSerial, DateCollection, manufacturerValue, SysOidValue, SerialNumber, NivelToner, FirmwareVersion, Status, TonerName, TonerCor, host, HardwareVer, Series, TonerSupply)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try
        Catch ex As SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82426985), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub
End Class
