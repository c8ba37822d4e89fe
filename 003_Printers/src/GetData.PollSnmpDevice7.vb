Imports System.Management
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Data
Imports SnmpSharpNet
Imports System.Text
Imports System.Globalization

Partial Public Class GetData


    Private Sub PollSnmpDevice7(ByVal _Address As String, _
                                ByVal _comunnity As String, _
                                ByVal _snmp_version As String, _
                                ByVal _Homolog As Boolean)

        Try
            DeviceHomolog = ResourceStrings.GetString(82437252)

            Dim _communityString As New OctetString(_comunnity)

            Dim _param As New AgentParameters(_communityString)

            Dim _enable As String = ResourceStrings.GetString(82443000)

            Dim _slotOn As String = ResourceStrings.GetString(82437233)

            Dim _DateNow As String = Format(Date.Now, ResourceStrings.GetString(82439080))

            _reportLines.Clear()

            Dim SnmpProt As Object

            Select Case _snmp_version.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    _param.Version = SnmpVersion.Ver1
                    SnmpProt = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    _param.Version = SnmpVersion.Ver2
                    SnmpProt = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    _param.Version = SnmpVersion.Ver3
                    SnmpProt = New SnmpV3Packet
            End Select

            ' Construct target
            Dim _IpAddr As New SnmpSharpNet.IpAddress(_Address)

            ' Construct target
            Dim agent__1 As New UdpTarget(CType(_IpAddr, System.Net.IPAddress), 161, 2000, 1)

            ' Make SNMP request
            Dim _pdu As New Pdu(PduType.[Get])

            ' Set Vb's
            _pdu.VbList.Add(ResourceStrings.GetString(82412720))
            _pdu.VbList.Add(ResourceStrings.GetString(82392063))
            _pdu.VbList.Add(ResourceStrings.GetString(82396021))
            _pdu.VbList.Add(ResourceStrings.GetString(82391976))
            _pdu.VbList.Add(ResourceStrings.GetString(82439209))
            _pdu.VbList.Add(ResourceStrings.GetString(82397990))
            _pdu.VbList.Add(ResourceStrings.GetString(82398015))
            _pdu.VbList.Add(ResourceStrings.GetString(82436139))
            _pdu.VbList.Add(ResourceStrings.GetString(82439184))

            Try
                SnmpProt = agent__1.Request(_pdu, _param)
            Finally
                agent__1.Close()
            End Try

            Dim _Level As String = String.Empty

            Select Case SnmpProt.Pdu.VbList(7).Value.ToString()
                Case ResourceStrings.GetString(82437027)
                    _Level = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    _Level = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    _Level = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    _Level = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    _Level = ResourceStrings.GetString(82436943)
            End Select

            ' Tamanho máximo do equipamento
            Dim _maximumCapacity As Integer = CInt(SnmpProt.Pdu.VbList(8).Value.ToString())

            ' Tamanho mínimo do equipamento
            Dim _minimumCapacity As Integer = 0

            ' Referencia a qtde de Paginas impressas
            Dim _printedPages As Integer = 0

            Dim _pctsA As String = ResourceStrings.GetString(82391832)

            Dim _hostId As String = SnmpProt.Pdu.VbList(0).Value.ToString()

            Dim _alertType As String = SnmpProt.Pdu.VbList(1).Value.ToString()

            Dim _alertLevel As String = SnmpProt.Pdu.VbList(2).Value.ToString()

            Dim _hostDescription As String = SnmpProt.Pdu.VbList(3).Value.ToString()

            Dim _alertText As String = SnmpProt.Pdu.VbList(4).Value.ToString()

            Dim _alertCode As String = SnmpProt.Pdu.VbList(5).Value.ToString()

            Dim _alertDescription As String = SnmpProt.Pdu.VbList(6).Value.ToString()

            Dim _tableRead As Boolean = False

            Try

                If Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False) Then

                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))

                End If


                Dim _tablePath As String = ResolveTablePath(_alertType)

                Dim myWebClient As New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, _Address))

                ' Inicio do download das tabelas 
                myWebClient.DownloadFile(
                    ResourceStrings.GetString(82381403) & _Address & ResourceStrings.GetString(82396159), _
                    _tablePath
                    )

                myWebClient.Dispose()


                Dim _strings As ArrayList = New ArrayList()

                _strings.Clear()

                Dim _culture As New CultureInfo(ResourceStrings.GetString(82396114))

                Dim objReader As New StreamReader(
                    _tablePath, _
                    Encoding.GetEncoding(_culture.TextInfo.ANSICodePage)
                    )


                Do While Not objReader.EndOfStream

                    _strings.Add(objReader.ReadLine())

                Loop

                ' Close and clean up the StreamReader
                ' Fecha e limpeza a pasta do streamReader
                objReader.Close()
                objReader.Dispose()

                If (_strings.Count > 1) Then

                    Dim _cpctArray() As String = _strings(1).ToString().Replace(ResourceStrings.GetString(82414433), String.Empty).Split(","c)

                    _printedPages = CInt(_cpctArray(11).Trim())

                    _minimumCapacity = CInt(_cpctArray(10).Trim())

                    _tableRead = True

                    QueryTonerLevels(_Address, _comunnity, _snmp_version, _hostId, _alertType, _maximumCapacity, _minimumCapacity)

                End If


                ' Try/Catch que Tenta remover o arquivo caso seja possível
                Try
                    File.Delete(_tablePath)

                Catch

                End Try

            Catch ex As Exception
                ' Register the error.
                ' Registrar o erro
                _errorLog.Add(ResourceStrings.GetString(82438662))

                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & _Address)

                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)

                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _DateNow & ResourceStrings.GetString(82438990) & _alertType & ResourceStrings.GetString(82436922) & _maximumCapacity)

            If _tableRead Then

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _DateNow & ResourceStrings.GetString(82438990) & _alertType & ResourceStrings.GetString(82443894) & _printedPages)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _DateNow & ResourceStrings.GetString(82438990) & _alertType & ResourceStrings.GetString(82443870) & _minimumCapacity)

            End If

            Alertas = GetDeviceAlerts(_Address, _comunnity, _snmp_version)

            Eventos = _deviceEvents.GetDeviceAlerts(_Address, _comunnity, _snmp_version, _alertType, _deviceName, _deviceSerial, _maximumCapacity)

            Try

                WriteXMLData(_Address, _comunnity, _snmp_version, _pctsA, _hostId, _alertType, _DateNow)

                SaveInventoryReport(_deviceName, _deviceSerial, _DateNow, _pctsA, _hostId, _alertType, _alertLevel, _alertText, _Level, _alertCode, _alertDescription, _Address, _hostDescription, _enable, _slotOn)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))

                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))

                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)

                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

        Catch ex As SnmpSharpNet.SnmpException

            ' SNMP Exception
            _errorLog.Add(ResourceStrings.GetString(82438662))

            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392637))

            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & _Address)

            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)

            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

    End Sub


    Private Function ResolveTablePath(ByVal _name As String) As String

        Dim _prefix As String = Path.GetFullPath(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135))

        Dim _full As String = Path.GetFullPath(_prefix & _name)

        If Not _full.StartsWith(_prefix, StringComparison.OrdinalIgnoreCase) OrElse _
           Not String.Equals(Path.GetDirectoryName(_full), Path.GetDirectoryName(_prefix), StringComparison.OrdinalIgnoreCase) Then
            Throw New ArgumentException()
        End If

        Return _full

    End Function


    Private Sub PollDeviceCounters3(ByVal _Address As String, _
                                    ByVal _comunnity As String, _
                                    ByVal _snmp_version As String, _
                                    ByVal _Homolog As Boolean)

        Try

            DeviceHomolog = ResourceStrings.GetString(82437252)

            Dim _enable As String = ResourceStrings.GetString(82443000)

            Dim _slotOn As String = ResourceStrings.GetString(82437233)

            Dim _DateNow As String = Format(Date.Now, ResourceStrings.GetString(82439080))


            _reportLines.Clear()


            Dim _Level As String = _
                QueryValueText(_Address, _
                               _comunnity, _
                               _snmp_version, _
                               ResourceStrings.GetString(82442432))

            Select Case _Level
                Case ResourceStrings.GetString(82437027)
                    _Level = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    _Level = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    _Level = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    _Level = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    _Level = ResourceStrings.GetString(82436943)
            End Select


            Dim numberOfCol1 As Integer = _
                QueryValueInt(_Address, _
                              _comunnity, _
                              _snmp_version, _
                              ResourceStrings.GetString(82439498))


            Dim numberOfCol2 As Integer = _
                QueryValueInt(_Address, _
                              _comunnity, _
                              _snmp_version, _
                              ResourceStrings.GetString(82392361)) + _
                QueryValueInt(_Address, _
                              _comunnity, _
                              _snmp_version, _
                              ResourceStrings.GetString(82392827))

            Dim numberOfCol3 As Integer = _
                QueryValueInt(_Address, _
                              _comunnity, _
                              _snmp_version, _
                              ResourceStrings.GetString(82392781)) + _
                QueryValueInt(_Address, _
                              _comunnity, _
                              _snmp_version, _
                              ResourceStrings.GetString(82392735))

            Dim Page_Color_One As Integer = _
                QueryValueInt(_Address, _
                              _comunnity, _
                              _snmp_version, _
                              ResourceStrings.GetString(82392361))

            Dim ScanningFaxColorOne As Integer = _
                QueryValueInt(_Address, _
                              _comunnity, _
                              _snmp_version, _
                              ResourceStrings.GetString(82392781))

            Dim ColorOneTotal As Integer = _
                Page_Color_One + ScanningFaxColorOne

            Dim AllColorPages As Integer = _
                numberOfCol3 + numberOfCol2

            Dim _pctsA As String = ResourceStrings.GetString(82391832)

            Dim _Model As String = QueryValueText(_Address, _
                                                  _comunnity, _
                                                  _snmp_version, _
                                                  ResourceStrings.GetString(82386066))

            Dim _serial As String = QueryValueText(_Address, _
                                                   _comunnity, _
                                                   _snmp_version, _
                                                   ResourceStrings.GetString(82390088))

            Dim _pctsB As String = QueryValueText(_Address, _
                                                  _comunnity, _
                                                  _snmp_version, _
                                                  ResourceStrings.GetString(82392673))

            Dim _pctsC As String = QueryValueText(_Address, _
                                                  _comunnity, _
                                                  _snmp_version, _
                                                  ResourceStrings.GetString(82439233))

            Dim _pctsD As String = QueryValueText(_Address, _
                                                  _comunnity, _
                                                  _snmp_version, _
                                                  ResourceStrings.GetString(82442456))

            Dim _pctsE As String = QueryValueText(_Address, _
                                                  _comunnity, _
                                                  _snmp_version, _
                                                  ResourceStrings.GetString(82436163))

            Dim _pctsF As String = QueryValueText(_Address, _
                                                  _comunnity, _
                                                  _snmp_version, _
                                                  ResourceStrings.GetString(82436187))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _DateNow & ResourceStrings.GetString(82438990) & _serial & ResourceStrings.GetString(82436922) & numberOfCol1)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _DateNow & ResourceStrings.GetString(82438990) & _serial & ResourceStrings.GetString(82443894) & numberOfCol2)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _DateNow & ResourceStrings.GetString(82438990) & _serial & ResourceStrings.GetString(82443870) & numberOfCol3)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _DateNow & ResourceStrings.GetString(82438990) & _serial & ResourceStrings.GetString(82380239) & ColorOneTotal)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _DateNow & ResourceStrings.GetString(82438990) & _serial & ResourceStrings.GetString(82380222) & Page_Color_One)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _DateNow & ResourceStrings.GetString(82438990) & _serial & ResourceStrings.GetString(82380196) & ScanningFaxColorOne)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _DateNow & ResourceStrings.GetString(82438990) & _serial & ResourceStrings.GetString(82443833) & AllColorPages)

            QueryInkLevels(_Address, _comunnity, _snmp_version, _Model, _serial, numberOfCol1, numberOfCol3)

            Alertas = GetDeviceAlerts(_Address, _comunnity, _snmp_version)

            Eventos = _deviceEvents.GetDeviceAlerts(_Address, _comunnity, _snmp_version, _serial, _deviceName, _deviceSerial, numberOfCol1)

            Try

                WriteXMLData(_Address, _comunnity, _snmp_version, _pctsA, _Model, _serial, _DateNow)

                SaveInventoryReport(_deviceName, _deviceSerial, _DateNow, _pctsA, _Model, _serial, _pctsB, _pctsD, _Level, _pctsE, _pctsF, _Address, _pctsC, _enable, _slotOn)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))

                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))

                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)

                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

        Catch ex As SnmpSharpNet.SnmpException

            ' SNMP Exception
            _errorLog.Add(ResourceStrings.GetString(82438662))

            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392637))

            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & _Address)

            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)

            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

    End Sub


    Private Sub PollDeviceStatus2(ByVal _Address As String, _
                                  ByVal _comunnity As String, _
                                  ByVal _snmp_version As String, _
                                  ByVal _Homolog As Boolean)


        _logger.TraceLog(ResourceStrings.GetString(82397027), ResourceStrings.GetString(82379739))

        Try

            DeviceHomolog = ResourceStrings.GetString(82437252)

            Dim _enable As String = ResourceStrings.GetString(82439336)

            Dim _slotOn As String = ResourceStrings.GetString(82439333)

            Dim _DateNow As String = Format(Date.Now, ResourceStrings.GetString(82439080))

            _reportLines.Clear()

            Dim _pctsA As String = ResourceStrings.GetString(82391832)

            Dim _Model As String = _
                QueryValueText(_Address, _
                               _comunnity, _
                               _snmp_version, _
                               ResourceStrings.GetString(82386066))

            _logger.TraceLog(ResourceStrings.GetString(82397027), ResourceStrings.GetString(82396346) & _Model)

            Dim _serial As String = _
                QueryValueText(_Address, _
                               _comunnity, _
                               _snmp_version, _
                               ResourceStrings.GetString(82396331))

            _logger.TraceLog(ResourceStrings.GetString(82397027), ResourceStrings.GetString(82440068) & _serial)

            Dim _pctsB As String = String.Empty

            Dim _pctsC As String = _
                QueryValueText(_Address, _
                               _comunnity, _
                               _snmp_version, _
                               ResourceStrings.GetString(82439233))

            _logger.TraceLog(ResourceStrings.GetString(82397027), ResourceStrings.GetString(82396292) & _pctsC)

            Dim _pctsD As String = _
                QueryValueText(_Address, _
                               _comunnity, _
                               _snmp_version, _
                               ResourceStrings.GetString(82442456))

            _logger.TraceLog(ResourceStrings.GetString(82397027), ResourceStrings.GetString(82396272) & _pctsD)

            Dim _pctsE As String = _
                QueryValueText(_Address, _
                               _comunnity, _
                               _snmp_version, _
                               ResourceStrings.GetString(82436163))

            _logger.TraceLog(ResourceStrings.GetString(82397027), ResourceStrings.GetString(82396269) & _pctsE)

            Dim _pctsF As String = _
                QueryValueText(_Address, _
                               _comunnity, _
                               _snmp_version, _
                               ResourceStrings.GetString(82436187))

            _logger.TraceLog(ResourceStrings.GetString(82397027), ResourceStrings.GetString(82396251) & _pctsF)

            Dim _Level As String = String.Empty

            Dim _status As String = _
                QueryValueText(_Address, _
                               _comunnity, _
                               _snmp_version, _
                               ResourceStrings.GetString(82442432))

            Select Case _status
                Case ResourceStrings.GetString(82437027)
                    _Level = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    _Level = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    _Level = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    _Level = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    _Level = ResourceStrings.GetString(82436943)
            End Select

            _logger.TraceLog(ResourceStrings.GetString(82397027), ResourceStrings.GetString(82396235) & _Level)

            Dim numberOfCol1 As Integer = _
                QueryValueInt(_Address, _
                              _comunnity, _
                              _snmp_version, _
                              ResourceStrings.GetString(82439498))

            _logger.TraceLog(ResourceStrings.GetString(82397027), ResourceStrings.GetString(82396216) & numberOfCol1)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _DateNow & ResourceStrings.GetString(82438990) & _serial & ResourceStrings.GetString(82436922) & numberOfCol1)

            QueryPrinterStatus(_Address, _comunnity, _snmp_version)

            Alertas = GetDeviceAlerts(_Address, _comunnity, _snmp_version)

            Eventos = _deviceEvents.GetDeviceAlerts(_Address, _comunnity, _snmp_version, _serial, _deviceName, _deviceSerial, numberOfCol1)


            Try

                WriteXMLData(_Address, _comunnity, _snmp_version, _pctsA, _Model, _serial, _DateNow)

                SaveInventoryReport(_deviceName, _deviceSerial, _DateNow, _pctsA, _Model, _serial, _pctsB, _pctsD, _Level, _pctsE, _pctsF, _Address, _pctsC, _enable, _slotOn)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))

                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))

                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)

                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

        Catch ex As SnmpSharpNet.SnmpException

            ' SNMP Exception
            _errorLog.Add(ResourceStrings.GetString(82438662))

            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392637))

            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & _Address)

            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)

            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try


    End Sub


End Class
