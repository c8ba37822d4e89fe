Imports SnmpSharpNet
Imports System.Net
Imports System.IO
Imports System.Data
Imports System.Globalization
Imports System.Text

Partial Public Class GetData

    ''' <summary>
    ''' Obtém os dados do dispositivo por consultas SNMP individuais (modelo, série, níveis de toner),
    ''' registra as linhas de relatório, os alertas e os eventos e grava os dados do dispositivo.
    ''' </summary>
    ''' <param name="myip">Endereço IP do dispositivo.</param>
    ''' <param name="comunidade">Comunidade SNMP usada para consulta.</param>
    ''' <param name="versao">Versão do protocolo SNMP.</param>
    ''' <param name="Discovery">Indica se está sendo realizado um processo de descoberta.</param>
    Private Sub CollectDeviceData8(ByVal myip As String, ByVal comunidade As String, ByVal versao As String, ByVal Discovery As Boolean)
        Try

            _logger.TraceLog(ResourceStrings.GetString(82420633), ResourceStrings.GetString(82379739))

            DeviceHomolog = ResourceStrings.GetString(82437252)

            ' Garantir que os arrays sejam limpos
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82420633), ResourceStrings.GetString(82379712))

            Dim SerialHp As String
            Dim LastUpdate As String
            Dim StatusDevice As String
            Dim Marca As String = ResourceStrings.GetString(82391832)
            Dim Modelo As String = QueryValueText(myip, comunidade, versao, ResourceStrings.GetString(82386066))
            SerialHp = QueryValueText(myip, comunidade, versao, ResourceStrings.GetString(82390088))
            Dim TonerCurAdd As Integer
            Dim Campo13 As String = QueryValueText(myip, comunidade, versao, ResourceStrings.GetString(82439233))
            Dim Campo8 As String = QueryValueText(myip, comunidade, versao, ResourceStrings.GetString(82442456))
            Dim Campo10 As String = HexToString(QueryValueText(myip, comunidade, versao, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Campo11 As String = HexToString(QueryValueText(myip, comunidade, versao, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Campo7 As String = QueryValueText(myip, comunidade, versao, ResourceStrings.GetString(82399042))
            LastUpdate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim Campo14 As String = ResourceStrings.GetString(82439336)
            Dim Campo15 As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82420633), ResourceStrings.GetString(82379703))

            TonerCurAdd = QueryValueInt(myip, comunidade, versao, ResourceStrings.GetString(82439498))
            Dim TonerCurK As Integer = QueryValueInt(myip, comunidade, versao, ResourceStrings.GetString(82397317))
            Dim TonerCurC As Integer = QueryValueInt(myip, comunidade, versao, ResourceStrings.GetString(82397360))
            Dim TonerCurNc As Integer = QueryValueInt(myip, comunidade, versao, ResourceStrings.GetString(82397211)) + QueryValueInt(myip, comunidade, versao, ResourceStrings.GetString(82397679))

            _logger.TraceLog(ResourceStrings.GetString(82420633), ResourceStrings.GetString(82379679))

            StatusDevice = QueryValueText(myip, comunidade, versao, ResourceStrings.GetString(82442432))

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + LastUpdate + ResourceStrings.GetString(82438990) + SerialHp + ResourceStrings.GetString(82436922) + CStr(TonerCurAdd))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + LastUpdate + ResourceStrings.GetString(82438990) + SerialHp + ResourceStrings.GetString(82437526) + CStr(TonerCurK))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + LastUpdate + ResourceStrings.GetString(82438990) + SerialHp + ResourceStrings.GetString(82437538) + CStr(TonerCurC))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + LastUpdate + ResourceStrings.GetString(82438990) + SerialHp + ResourceStrings.GetString(82437485) + CStr(TonerCurNc))

            _logger.TraceLog(ResourceStrings.GetString(82420633), ResourceStrings.GetString(82379655))

            QueryPrinterStatus(myip, comunidade, versao)
            Alertas = GetDeviceAlerts(myip, comunidade, versao)
            Eventos = _deviceEvents.GetDeviceAlerts(myip, comunidade, versao, SerialHp, _deviceName, _deviceSerial, TonerCurAdd)

            WriteXMLData(myip, comunidade, versao, Marca, Modelo, SerialHp, LastUpdate)
            SaveInventoryReport(_deviceName, _deviceSerial, LastUpdate, Marca, Modelo, SerialHp, Campo7, Campo8, String.Empty, Campo10.Replace(","c, "#"c), Campo11.Replace(","c, "#"c), myip, Campo13.Replace(","c, "#"c), Campo14, Campo15)

        Catch ex As SnmpSharpNet.SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82420633), ResourceStrings.GetString(82379631) + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Obtém os dados do dispositivo com um único pacote SNMP do tipo 'GET', baixa o arquivo de
    ''' relatório do próprio dispositivo para ler os níveis de toner, registra as linhas de relatório,
    ''' os alertas e os eventos e grava os dados do dispositivo.
    ''' </summary>
    ''' <param name="myip">Endereço IP do dispositivo.</param>
    ''' <param name="comunidade">Comunidade SNMP utilizada para a consulta.</param>
    ''' <param name="versao">Versão do protocolo SNMP.</param>
    ''' <param name="Discovery">Indica se está sendo realizado um processo de descoberta.</param>
    Private Sub QueryDeviceSnmp6(ByVal myip As String, ByVal comunidade As String, ByVal versao As String, ByVal Discovery As Boolean)
        Try

            DeviceHomolog = ResourceStrings.GetString(82437252)

            Dim community As New OctetString(comunidade)
            Dim t As New AgentParameters(community)
            Dim Campo14 As String = ResourceStrings.GetString(82443000)
            Dim Campo15 As String = ResourceStrings.GetString(82437233)
            Dim LastUpdate As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            'Garantir que os arrays sejam limpos
            _reportLines.Clear()

            Dim oNum As Object = Nothing
            Select Case versao.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    t.Version = SnmpVersion.Ver1
                    oNum = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    t.Version = SnmpVersion.Ver2
                    oNum = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    t.Version = SnmpVersion.Ver3
                    oNum = New SnmpV3Packet()
            End Select

            Dim peer As New SnmpSharpNet.IpAddress(myip)
            Dim target As New UdpTarget(peer, 161, 2000, 1)

            Dim pdu As New Pdu(PduType.Get)
            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82392063))
            pdu.VbList.Add(ResourceStrings.GetString(82396021))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82397990))
            pdu.VbList.Add(ResourceStrings.GetString(82398015))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82439184))

            Try
                oNum = target.Request(pdu, t)
            Finally
                target.Close()
            End Try

            Dim StatusText As String = String.Empty
            Dim StatusDevice As String = CallByName(CallByName(CallByName(oNum, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            Select Case StatusDevice
                Case ResourceStrings.GetString(82437027)
                    StatusText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    StatusText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    StatusText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    StatusText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    StatusText = ResourceStrings.GetString(82436943)
            End Select

            Dim TonerMaxK As Integer = CInt(CallByName(CallByName(CallByName(oNum, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim TonerCurK As Integer = 0
            Dim TonerCurAdd As Integer = 0
            Dim TonerCurNc As Integer = 0
            Dim Marca As String = ResourceStrings.GetString(82391832)
            Dim Modelo As String = CallByName(CallByName(CallByName(oNum, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim SerialHp As String = CallByName(CallByName(CallByName(oNum, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim Campo7 As String = CallByName(CallByName(CallByName(oNum, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim Campo13 As String = CallByName(CallByName(CallByName(oNum, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim Campo8 As String = CallByName(CallByName(CallByName(oNum, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim Campo10 As String = CallByName(CallByName(CallByName(oNum, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim Campo11 As String = CallByName(CallByName(CallByName(oNum, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            Try
                If Directory.Exists(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82395651)).Equals(False) Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82395651))
                End If

                Dim reportPath As String = Path.GetFullPath(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82396135) + SerialHp)
                Dim reportDir As String = Path.GetDirectoryName(Path.GetFullPath(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82396135) + "_"))
                If SerialHp.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 OrElse Not String.Equals(Path.GetDirectoryName(reportPath), reportDir, StringComparison.OrdinalIgnoreCase) Then
                    Throw New IOException()
                End If

                Using client As New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, myip))
                    client.DownloadFile(ResourceStrings.GetString(82381403) + myip + ResourceStrings.GetString(82396159), reportPath)
                End Using

                Dim Lines As New ArrayList
                Lines.Clear()
                Dim culture As New CultureInfo(ResourceStrings.GetString(82396114))
                Dim reader As New StreamReader(reportPath, Encoding.GetEncoding(culture.TextInfo.ANSICodePage))
                Do While Not reader.EndOfStream
                    Lines.Add(reader.ReadLine())
                Loop
                reader.Close()
                reader.Dispose()

                If Lines.Count > 1 Then
                    Dim TonerCapacity As String() = Lines(1).ToString().Replace(ResourceStrings.GetString(82414433), String.Empty).Split(New [Char]() {","c})
                    TonerCurAdd = CInt(TonerCapacity(11).Trim())
                    TonerCurK = CInt(TonerCapacity(10).Trim())

                    Try
                        TonerCurNc = CInt(TonerCapacity(70).Trim())
                    Catch
                    End Try

                    QueryTonerLevels(myip, comunidade, versao, Modelo, SerialHp, TonerMaxK, TonerCurK)
                End If

                Try
                    File.Delete(reportPath)
                Catch
                End Try
            Catch
            End Try

            If _deviceName.Equals(ResourceStrings.GetString(82393292)) Then
                If TonerCurK = 0 And TonerCurAdd = 0 Then
                    TonerCurK = QueryValueInt(myip, comunidade, versao, ResourceStrings.GetString(82397317)) + QueryValueInt(myip, comunidade, versao, ResourceStrings.GetString(82396625))
                    TonerCurAdd = TonerMaxK - TonerCurK
                    QueryTonerLevels(myip, comunidade, versao, Modelo, SerialHp, TonerMaxK, TonerCurK)
                End If
            End If

            If _deviceName.Equals(ResourceStrings.GetString(82397177)) Then
                If TonerCurK = 0 And TonerCurAdd = 0 Then
                    TonerCurK = QueryValueInt(myip, comunidade, versao, ResourceStrings.GetString(82397317)) + QueryValueInt(myip, comunidade, versao, ResourceStrings.GetString(82396625)) + QueryValueInt(myip, comunidade, versao, ResourceStrings.GetString(82397174))
                    TonerCurAdd = TonerMaxK - TonerCurK
                    QueryTonerLevels(myip, comunidade, versao, Modelo, SerialHp, TonerMaxK, TonerCurK)
                End If
            End If

            If _deviceName.Equals(ResourceStrings.GetString(82397114)) Then
                If TonerCurK = 0 And TonerCurAdd = 0 Then
                    TonerCurK = QueryValueInt(myip, comunidade, versao, ResourceStrings.GetString(82397317)) + QueryValueInt(myip, comunidade, versao, ResourceStrings.GetString(82396625)) + QueryValueInt(myip, comunidade, versao, ResourceStrings.GetString(82397174))
                    TonerCurAdd = TonerMaxK - TonerCurK
                    QueryTonerLevels(myip, comunidade, versao, Modelo, SerialHp, TonerMaxK, TonerCurK)
                End If
            End If

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + LastUpdate + ResourceStrings.GetString(82438990) + SerialHp + ResourceStrings.GetString(82436922) + CStr(TonerMaxK))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + LastUpdate + ResourceStrings.GetString(82438990) + SerialHp + ResourceStrings.GetString(82443894) + CStr(TonerCurAdd))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + LastUpdate + ResourceStrings.GetString(82438990) + SerialHp + ResourceStrings.GetString(82443870) + CStr(TonerCurK))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + LastUpdate + ResourceStrings.GetString(82438990) + SerialHp + ResourceStrings.GetString(82437485) + CStr(TonerCurNc))

            Alertas = GetDeviceAlerts(myip, comunidade, versao)
            Eventos = _deviceEvents.GetDeviceAlerts(myip, comunidade, versao, SerialHp, _deviceName, _deviceSerial, TonerMaxK)

            Try
                WriteXMLData(myip, comunidade, versao, Marca, Modelo, SerialHp, LastUpdate)
                SaveInventoryReport(_deviceName, _deviceSerial, LastUpdate, Marca, Modelo, SerialHp, Campo7, Campo8, StatusText, Campo10, Campo11, myip, Campo13, Campo14, Campo15)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82392637))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + myip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

End Class
