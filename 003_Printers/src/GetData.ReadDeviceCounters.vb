Imports System.IO
Imports System.IO.Ports
Imports System.Management
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml
Imports System.Net
Imports SnmpSharpNet
Imports System.Net.Sockets

Imports TorneRo.Resources.Library
Imports System.ServiceProcess

Partial Public Class GetData

    Private Sub ReadDeviceCounters(XstrDeviceIP As String, XstrSNMPVersion As String, XstrCommunity As String, XblnRedundanceActived As Boolean)

        _logger.TraceLog(ResourceStrings.GetString(82323306) & XstrDeviceIP, ResourceStrings.GetString(82358185))

        Try
            Dim SubItem As Object
            Dim XstrNumSerial As String
            Dim XdteDataExec As String
            Dim XstrJoinStr As String
            Dim XintCounterPrintAll As Integer
            Dim XstrDeviceModel As String
            Dim XstrStatusCode As String
            Dim Mybk As String
            Dim XdteTimeExec As String
            Dim XstrDeviceType As String
            Dim XintCounterPrintColor As Integer
            Dim XintCounterPrintBlack As Integer
            Dim XintCounterCopyAll As Integer
            Dim XintCounterPrintTwoSides As Integer
            Dim XintCounterCopyFull As Integer
            Dim XintCounterCopyTwoSides As Integer
            Dim XintCounterCopyColor As Integer
            Dim BufferArr As ArrayList
            Dim XstrFirmware As String
            Dim XstrMemory As String
            Dim XstrDescription As String
            Dim XintCounterFax As Integer
            Dim XstrReportCode As String = ResourceStrings.GetString(82439336)
            Dim XstrReportFlag As String = ResourceStrings.GetString(82437233)

            XdteDataExec = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            XdteTimeExec = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()

            'Recupera o numero de serie do device
            XstrDeviceModel = QueryValueText(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, ResourceStrings.GetString(82386066))
            XstrDeviceType = ResourceStrings.GetString(82433432)
            XstrFirmware = QueryValueText(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, ResourceStrings.GetString(82439233))
            XstrMemory = QueryValueText(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, ResourceStrings.GetString(82442456))
            XstrNumSerial = HexToString(QueryValueText(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, ResourceStrings.GetString(82368311)).Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            XstrDescription = HexToString(QueryValueText(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, ResourceStrings.GetString(82371372)).Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            _logger.TraceLog(ResourceStrings.GetString(82323306) & XstrDeviceIP, XstrDeviceModel)
            _logger.TraceLog(ResourceStrings.GetString(82323306) & XstrDeviceIP, XstrDeviceType)
            _logger.TraceLog(ResourceStrings.GetString(82323306) & XstrDeviceIP, XstrFirmware)
            _logger.TraceLog(ResourceStrings.GetString(82323306) & XstrDeviceIP, XstrMemory)
            _logger.TraceLog(ResourceStrings.GetString(82323306) & XstrDeviceIP, XstrNumSerial)
            _logger.TraceLog(ResourceStrings.GetString(82323306) & XstrDeviceIP, XstrDescription)

            XstrJoinStr = String.Empty
            XstrStatusCode = QueryValueText(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, ResourceStrings.GetString(82442432))
            Select Case XstrStatusCode
                Case ResourceStrings.GetString(82437027)
                    XstrJoinStr = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    XstrJoinStr = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    XstrJoinStr = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    XstrJoinStr = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    XstrJoinStr = ResourceStrings.GetString(82436943)
            End Select
            _logger.TraceLog(ResourceStrings.GetString(82323306) & XstrDeviceIP, XstrJoinStr)

            Try
                XintCounterPrintAll = 0
                XintCounterPrintColor = 0
                XintCounterPrintBlack = 0
                XintCounterCopyAll = 0
                XintCounterPrintTwoSides = 0
                XintCounterFax = 0
                Dim XintCounterScanner As Integer = QueryValueInt(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, ResourceStrings.GetString(82439498))
                XintCounterCopyFull = 0
                XintCounterCopyTwoSides = 0
                XintCounterCopyColor = 0

                'Consulta a url para pegar o contador atualizado.
                Dim xstrRequest As WebClient = New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, XstrDeviceIP))
                Mybk = xstrRequest.DownloadString(ResourceStrings.GetString(82381403) & XstrDeviceIP & ResourceStrings.GetString(82375531))
                Mybk = Mybk.ToString.Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82319634)).Replace(""""c, "'"c)

                _logger.TraceLog(ResourceStrings.GetString(82323306) & XstrDeviceIP, Mybk)
                _logger.TraceLog(ResourceStrings.GetString(82323306) & XstrDeviceIP, ResourceStrings.GetString(82319628))

                BufferArr = New ArrayList
                BufferArr.Clear()
                BufferArr.AddRange(Mybk.Split("|"c))

                For Each SubItem In BufferArr
                    _logger.TraceLog(ResourceStrings.GetString(82323306) & SubItem, Mybk)

                    If SubItem.ToString.Contains(ResourceStrings.GetString(82321349)) Then
                        Dim XarrTotal() As String = SubItem.ToString.Replace(ResourceStrings.GetString(82321349), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                        XintCounterPrintAll += CInt(XarrTotal(0).Trim)
                    End If

                    If SubItem.ToString.Contains(ResourceStrings.GetString(82321256)) Then
                        Dim XarrBlack() As String = SubItem.ToString.Replace(ResourceStrings.GetString(82321256), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                        XintCounterPrintBlack += CInt(XarrBlack(0).Trim)
                    End If

                    If SubItem.ToString.Contains(ResourceStrings.GetString(82321180)) Then
                        Dim XarrFax() As String = SubItem.ToString.Replace(ResourceStrings.GetString(82321180), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                        XintCounterFax += CInt(XarrFax(0).Trim)
                    End If

                    If SubItem.ToString.Contains(ResourceStrings.GetString(82317505)) Then
                        Dim XarrColor() As String = SubItem.ToString.Replace(ResourceStrings.GetString(82317505), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                        XintCounterPrintColor += CInt(XarrColor(0).Trim)
                    End If

                    If SubItem.ToString.Contains(ResourceStrings.GetString(82317779)) Then
                        Dim XarrTwoSides() As String = SubItem.ToString.Replace(ResourceStrings.GetString(82317779), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                        XintCounterPrintTwoSides += CInt(XarrTwoSides(0).Trim)
                    End If

                    If SubItem.ToString.Contains(ResourceStrings.GetString(82320604)) Then
                        Dim XarrCopyAll() As String = SubItem.ToString.Replace(ResourceStrings.GetString(82320604), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                        XintCounterCopyAll += CInt(XarrCopyAll(0).Trim)
                    End If

                    If _deviceName.Equals(ResourceStrings.GetString(82323284)) Then
                        If SubItem.ToString.Contains(ResourceStrings.GetString(82324062)) Then
                            Dim XarrCopyFull() As String = SubItem.ToString.Replace(ResourceStrings.GetString(82324062), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            XintCounterCopyFull += CInt(XarrCopyFull(0).Trim)
                        End If

                        If SubItem.ToString.Contains(ResourceStrings.GetString(82319168)) Then
                            Dim XarrCopyTwoSides() As String = SubItem.ToString.Replace(ResourceStrings.GetString(82319168), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            XintCounterCopyTwoSides += CInt(XarrCopyTwoSides(0).Trim)
                        End If

                        If SubItem.ToString.Contains(ResourceStrings.GetString(82323265)) Then
                            Dim XarrCopyColor() As String = SubItem.ToString.Replace(ResourceStrings.GetString(82323265), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            XintCounterCopyColor += CInt(XarrCopyColor(0).Trim)
                        End If
                    End If
                Next

                'chama o evento para gravar o total de paginas
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & XdteDataExec & ResourceStrings.GetString(82438990) & XstrNumSerial & ResourceStrings.GetString(82436922) & XintCounterPrintAll)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & XdteDataExec & ResourceStrings.GetString(82438990) & XstrNumSerial & ResourceStrings.GetString(82437526) & XintCounterPrintBlack)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & XdteDataExec & ResourceStrings.GetString(82438990) & XstrNumSerial & ResourceStrings.GetString(82437538) & XintCounterPrintColor)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & XdteDataExec & ResourceStrings.GetString(82438990) & XstrNumSerial & ResourceStrings.GetString(82380239) & XintCounterPrintTwoSides)

                If _deviceName.Equals(ResourceStrings.GetString(82323284)) Then
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & XdteDataExec & ResourceStrings.GetString(82438990) & XstrNumSerial & ResourceStrings.GetString(82379870) & XintCounterCopyFull)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & XdteDataExec & ResourceStrings.GetString(82438990) & XstrNumSerial & ResourceStrings.GetString(82392937) & XintCounterCopyColor)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & XdteDataExec & ResourceStrings.GetString(82438990) & XstrNumSerial & ResourceStrings.GetString(82327784) & XintCounterCopyTwoSides)
                End If

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & XdteDataExec & ResourceStrings.GetString(82438990) & XstrNumSerial & ResourceStrings.GetString(82437485) & XintCounterCopyAll)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & XdteDataExec & ResourceStrings.GetString(82438990) & XstrNumSerial & ResourceStrings.GetString(82381431) & XintCounterScanner)

                'Recupera informacoes sobre toners
                StoreTonerPercent(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, XdteTimeExec, XintCounterPrintAll, 0, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, XstrDeviceModel, ResourceStrings.GetString(82433432), _deviceSerial, XstrNumSerial)
                StoreTonerPercent(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, XdteTimeExec, XintCounterPrintAll, 0, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), String.Empty, _dh.Document_Feeder, _dh.Color_Na, XstrDeviceModel, ResourceStrings.GetString(82433432), _deviceSerial, XstrNumSerial)
                StoreTonerPercent(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, XdteTimeExec, XintCounterPrintAll, 0, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), String.Empty, _dh.Clean_Document_Feeder_Rollers, _dh.Color_Na, XstrDeviceModel, ResourceStrings.GetString(82433432), _deviceSerial, XstrNumSerial)

                WriteXMLData(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, XstrDeviceType, XstrDeviceModel, XstrNumSerial, XdteDataExec)

                'recupera informações sobre o device para enviar ao SIS
                SaveInventoryReport(_deviceName, _deviceSerial, XdteDataExec, XstrDeviceType, XstrDeviceModel, XstrNumSerial, XstrDescription, XstrMemory, XstrJoinStr, String.Empty, String.Empty, XstrDeviceIP, XstrFirmware, XstrReportCode, XstrReportFlag)

                Eventos = _deviceEvents.GetDeviceAlerts(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, XstrNumSerial, _deviceName, _deviceSerial, XintCounterPrintAll)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82323306) & XstrDeviceIP, ResourceStrings.GetString(82371497) & ex.Message)
            End Try

        Catch ex As SnmpSharpNet.SnmpException

            _logger.TraceLog(ResourceStrings.GetString(82323306) & XstrDeviceIP, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82323306) & XstrDeviceIP, ex.Message)

        End Try

    End Sub

    Private Sub ReadDeviceSupplies(XstrDeviceIP As String, XstrSNMPVersion As String, XstrCommunity As String, XblnRedundanceActived As Boolean)

        Try
            _logger.TraceLog(ResourceStrings.GetString(82430381), ResourceStrings.GetString(82379739))

            DeviceHomolog = String.Empty

            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82430381), ResourceStrings.GetString(82379712))

            Dim XstrNumSerial As String
            Dim XstrDeviceType As String = ResourceStrings.GetString(82433432)
            Dim XstrDeviceModel As String = QueryValueText(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, ResourceStrings.GetString(82386066))
            XstrNumSerial = QueryValueText(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, ResourceStrings.GetString(82390088))
            Dim XdteDataExec As String
            Dim XintCounterPrintAll As Integer
            Dim XstrStatusCode As String
            Dim XintCounterColor As Integer
            Dim XdteTimeExec As String
            Dim XstrFirmware As String = QueryValueText(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, ResourceStrings.GetString(82439233))
            Dim XstrMemory As String = QueryValueText(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, ResourceStrings.GetString(82442456))
            Dim XstrExtraInfo1 As String = HexToString(QueryValueText(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim XstrExtraInfo2 As String = HexToString(QueryValueText(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim XstrDescription As String = HexToString(QueryValueText(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, ResourceStrings.GetString(82370789)).Replace(ResourceStrings.GetString(82412121), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty))

            XdteDataExec = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            XdteTimeExec = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            Dim XstrReportCode As String = ResourceStrings.GetString(82443000)
            Dim XstrReportFlag As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82430381), ResourceStrings.GetString(82379703))
            _logger.TraceLog(ResourceStrings.GetString(82430381), ResourceStrings.GetString(82379679))

            XstrStatusCode = QueryValueText(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, ResourceStrings.GetString(82442432))

            _logger.TraceLog(ResourceStrings.GetString(82430381), ResourceStrings.GetString(82379655))

            Try
                XintCounterPrintAll = QueryValueInt(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, ResourceStrings.GetString(82370678))
                Dim XintCounterBlack As Integer = QueryValueInt(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, ResourceStrings.GetString(82372839))
                XintCounterColor = QueryValueInt(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, ResourceStrings.GetString(82372784))
                Dim XintCounterCopy As Integer = QueryValueInt(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, ResourceStrings.GetString(82372749))

                'chama o evento para gravar o total de paginas
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & XdteDataExec & ResourceStrings.GetString(82438990) & XstrNumSerial & ResourceStrings.GetString(82436922) & XintCounterPrintAll)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & XdteDataExec & ResourceStrings.GetString(82438990) & XstrNumSerial & ResourceStrings.GetString(82443894) & XintCounterBlack)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & XdteDataExec & ResourceStrings.GetString(82438990) & XstrNumSerial & ResourceStrings.GetString(82443870) & XintCounterColor)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & XdteDataExec & ResourceStrings.GetString(82438990) & XstrNumSerial & ResourceStrings.GetString(82390642) & XintCounterCopy)

                'Recupera informacoes sobre toners
                StoreTonerPercent(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, XdteTimeExec, XintCounterPrintAll, XintCounterColor, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, XstrDeviceModel, XstrDeviceType, _deviceSerial, XstrNumSerial)
                StoreTonerPercent(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, XdteTimeExec, XintCounterPrintAll, XintCounterColor, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), ResourceStrings.GetString(82372912), _dh.Toner, _dh.Color_Cyan, XstrDeviceModel, XstrDeviceType, _deviceSerial, XstrNumSerial)
                StoreTonerPercent(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, XdteTimeExec, XintCounterPrintAll, XintCounterColor, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), ResourceStrings.GetString(82373335), _dh.Toner, _dh.Color_Magenta, XstrDeviceModel, XstrDeviceType, _deviceSerial, XstrNumSerial)
                StoreTonerPercent(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, XdteTimeExec, XintCounterPrintAll, XintCounterColor, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), ResourceStrings.GetString(82373226), _dh.Toner, _dh.Color_Yellow, XstrDeviceModel, XstrDeviceType, _deviceSerial, XstrNumSerial)

                'Recupero informacao sobre alertas
                Alertas = GetDeviceAlerts(XstrDeviceIP, XstrSNMPVersion, XstrCommunity)
                Eventos = _deviceEvents.GetDeviceAlerts(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, XstrNumSerial, _deviceName, _deviceSerial, XintCounterPrintAll)

                WriteXMLData(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, XstrDeviceType, XstrDeviceModel, XstrNumSerial, XdteDataExec)

                'recupera informações sobre o device para enviar ao SIS
                SaveInventoryReport(_deviceName, _deviceSerial, XdteDataExec, XstrDeviceType, XstrDeviceModel, XstrNumSerial, XstrDescription, XstrMemory, String.Empty, XstrExtraInfo1.Replace(","c, "#"c), XstrExtraInfo2.Replace(","c, "#"c), XstrDeviceIP, XstrFirmware.Replace(","c, "#"c), XstrReportCode, XstrReportFlag)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82430381), ResourceStrings.GetString(82319531) & ex.Message)
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82430381), ResourceStrings.GetString(82379631) & ex.Message)
        End Try

    End Sub

    Private Sub ReadDeviceStatusXml(XstrDeviceIP As String, XstrSNMPVersion As String, XstrCommunity As String, XblnRedundanceActived As Boolean)

        Try
            Dim XstrReportCode As String = ResourceStrings.GetString(82439336)
            Dim XstrReportFlag As String = ResourceStrings.GetString(82439333)
            Dim XdteDataExec As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim XdteTimeExec As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            _detailLines.Clear()

            'Recupera o numero de serie do device
            Dim XstrDeviceType As String = ResourceStrings.GetString(82433432)
            Dim XstrDeviceModel As String = QueryValueText(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, ResourceStrings.GetString(82386066))
            Dim XstrNumSerial As String = QueryValueText(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, ResourceStrings.GetString(82390088))
            Dim XstrDescription As String = String.Empty
            Dim XstrFirmware As String = QueryValueText(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, ResourceStrings.GetString(82439233))
            Dim XstrMemory As String = QueryValueText(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, ResourceStrings.GetString(82442456))
            Dim XstrExtraInfo1 As String = QueryValueText(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, ResourceStrings.GetString(82436163))
            Dim XstrExtraInfo2 As String = QueryValueText(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, ResourceStrings.GetString(82436187))

            Dim XstrJoinStr As String = String.Empty
            Dim XstrStatusCode As String = QueryValueText(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, ResourceStrings.GetString(82442432))
            Select Case XstrStatusCode
                Case ResourceStrings.GetString(82437027)
                    XstrJoinStr = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    XstrJoinStr = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    XstrJoinStr = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    XstrJoinStr = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    XstrJoinStr = ResourceStrings.GetString(82436943)
            End Select

            Dim XintCounterPrintAll As Integer
            Dim XintCounterPrintBlack As Integer
            Dim XintCounterCopyAll As Integer
            Dim XintCounterDuplex As Integer
            XintCounterPrintAll = 0

            Try
                _logger.TraceLog(ResourceStrings.GetString(82320391) & XstrDeviceIP, ResourceStrings.GetString(82317591))

                XintCounterPrintAll = 0
                XintCounterPrintBlack = 0
                XintCounterCopyAll = 0
                XintCounterDuplex = 0

                _logger.TraceLog(ResourceStrings.GetString(82320391) & XstrDeviceIP, ResourceStrings.GetString(82318063))

                'Consulta a url para pegar o contador atualizado.
                Dim xstrRequest As WebClient
                Dim Mybk As String
                xstrRequest = New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, XstrDeviceIP))
                Mybk = xstrRequest.DownloadString(ResourceStrings.GetString(82381403) & XstrDeviceIP & ResourceStrings.GetString(82370850))
                xstrRequest.Dispose()

                _logger.TraceLog(ResourceStrings.GetString(82320391) & XstrDeviceIP, ResourceStrings.GetString(82318031) & Mybk)

                If Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False) Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))
                End If

                Dim XstrFileName As String = My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & XstrDeviceIP & ResourceStrings.GetString(82402613) & Format(DateTime.Now, ResourceStrings.GetString(82374233)) & ResourceStrings.GetString(82414409)
                Try
                File.WriteAllText(XstrFileName, Mybk.Replace(ResourceStrings.GetString(82374220), String.Empty).Replace(ResourceStrings.GetString(82370823), String.Empty))

                Dim XmlDoc As XmlDocument
                XmlDoc = New XmlDocument
                XmlDoc.XmlResolver = Nothing
                XmlDoc.Load(XstrFileName)

                'chama o evento para gravar o total de paginas
                XintCounterPrintAll = CInt(XmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & XdteDataExec & ResourceStrings.GetString(82438990) & XstrNumSerial & ResourceStrings.GetString(82436922) & XintCounterPrintAll)

                XintCounterPrintBlack = CInt(XmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & XdteDataExec & ResourceStrings.GetString(82438990) & XstrNumSerial & ResourceStrings.GetString(82437526) & XintCounterPrintBlack)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & XdteDataExec & ResourceStrings.GetString(82438990) & XstrNumSerial & ResourceStrings.GetString(82437538) & (XintCounterPrintAll - XintCounterPrintBlack))

                XintCounterCopyAll = CInt(XmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371112)).SelectSingleNode(ResourceStrings.GetString(82371095)).InnerText)
                XintCounterDuplex = CInt(XmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371580)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & XdteDataExec & ResourceStrings.GetString(82438990) & XstrNumSerial & ResourceStrings.GetString(82437499) & XintCounterDuplex)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & XdteDataExec & ResourceStrings.GetString(82438990) & XstrNumSerial & ResourceStrings.GetString(82437485) & XintCounterCopyAll)

                Finally
                    File.Delete(XstrFileName)
                End Try

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82320391) & XstrDeviceIP, ResourceStrings.GetString(82371497) & ex.Message)
            End Try

            'Recupera informacoes sobre toners
            Try
                Dim XstrTonerName As String = QueryValueText(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, ResourceStrings.GetString(82442369))
                Dim XintTonerMax As Integer = CInt(QueryValueText(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, ResourceStrings.GetString(82442339)))
                Dim XintTonerLevel As Integer = CInt(QueryValueText(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, ResourceStrings.GetString(82442309)))
                Dim XintTonerPercent As Integer = CInt(XintTonerLevel / XintTonerMax * 100)
                Dim XstrTonerStatus As String = String.Empty
                Dim XstrTonerCode As String = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & XdteTimeExec & ResourceStrings.GetString(82438990) & XstrNumSerial & ResourceStrings.GetString(82438990) & XintCounterPrintAll & ResourceStrings.GetString(82438990) & XstrTonerName & ResourceStrings.GetString(82438990) & XstrTonerStatus & ResourceStrings.GetString(82438990) & XstrTonerCode & ResourceStrings.GetString(82438990) & _dh.Toner & ResourceStrings.GetString(82438990) & XintTonerPercent & ResourceStrings.GetString(82438990) & _dh.Color_Black)

                SaveSupplyLevel(_deviceName, _deviceSerial, XdteTimeExec, XstrDeviceModel, ResourceStrings.GetString(82433432), XstrNumSerial, _dh.Toner, _dh.Color_Black, XstrTonerName, XintCounterPrintAll, XstrTonerStatus, XintTonerPercent)
            Catch ex As Exception
            End Try

            'Recupero informacao sobre alertas
            Alertas = GetDeviceAlerts(XstrDeviceIP, XstrSNMPVersion, XstrCommunity)
            Eventos = _deviceEvents.GetDeviceAlerts(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, XstrNumSerial, _deviceName, _deviceSerial, XintCounterPrintAll)

            Try
                WriteXMLData(XstrDeviceIP, XstrSNMPVersion, XstrCommunity, XstrDeviceType, XstrDeviceModel, XstrNumSerial, XdteDataExec)

                'recupera informações sobre o device para enviar ao SIS
                SaveInventoryReport(_deviceName, _deviceSerial, XdteDataExec, XstrDeviceType, XstrDeviceModel, XstrNumSerial, XstrDescription, XstrMemory, XstrJoinStr, XstrExtraInfo1, XstrExtraInfo2, XstrDeviceIP, XstrFirmware, XstrReportCode, XstrReportFlag)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82398484))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & XstrDeviceIP)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

End Class
