Imports System.Globalization
Imports System.IO
Imports System.Text
Imports SnmpSharpNet

Partial Public Class GetData

#Region " Funções Secundárias "

    ''' <summary>
    ''' Função que executa coleta de dados via SNMP e pelo relatório baixado da impressora
    ''' </summary>
    ''' <param name="ip">IP da Impressora</param>
    ''' <param name="community">Community da Impressora</param>
    ''' <param name="versao">Versão do SNMP</param>
    Private Sub CollectDeviceSnmpData(ByVal ip As String, ByVal community As String, ByVal versao As String, ByVal tempo As Boolean)
        Dim packet As Object
        Dim fileName As String
        Dim requestPdu As Pdu
        Dim dtColeta, dtMinuto, versamsg, statusCode As String
        Dim param As AgentParameters
        Dim lines As ArrayList
        Dim reader As StreamReader
        Dim reportValue8, reportValue9 As Integer
        Dim snmpValue0, versionKey As String
        Dim fields As String()
        Dim snmpValue8, reportValue26 As Integer
        Dim arq1 As String
        Dim communityString As OctetString
        Dim extraText1, extraText2 As String
        Dim address As IpAddress
        Dim target As UdpTarget
        Dim snmpValue2, snmpValue3, snmpValue4, snmpValue5, snmpValue6 As String
        Dim informacao As CultureInfo

        Try
            communityString = New OctetString(community)
            param = New AgentParameters(communityString)

            extraText1 = ResourceStrings.GetString(82443000)
            extraText2 = ResourceStrings.GetString(82437233)

            dtColeta = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            dtMinuto = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            versionKey = versao.ToUpper.Trim
            Select Case versionKey
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet
            End Select

            address = New IpAddress(ip)
            target = New UdpTarget(CType(address, System.Net.IPAddress), 161, 2000, 1)
            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82392063))
            requestPdu.VbList.Add(ResourceStrings.GetString(82396021))
            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397990))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398015))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439184))
            Try
                packet = target.Request(requestPdu, param)
            Finally
                target.Close()
            End Try

            versamsg = String.Empty

            statusCode = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Select Case statusCode

                Case ResourceStrings.GetString(82437027) : versamsg = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019) : versamsg = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011) : versamsg = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003) : versamsg = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995) : versamsg = ResourceStrings.GetString(82436943)

            End Select

            snmpValue8 = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            reportValue8 = 0
            reportValue9 = 0
            reportValue26 = 0
            arq1 = ResourceStrings.GetString(82391832)
            snmpValue0 = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            fileName = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            snmpValue2 = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            snmpValue3 = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            snmpValue4 = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            snmpValue5 = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            snmpValue6 = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Try
                If Not System.IO.Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False) Then
                Else
                    System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))
                End If
                Dim reportPath As String = ReportFilePath87(fileName)
                With New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, ip))
                    .DownloadFile(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82396159), reportPath)
                    .Dispose()
                End With

                lines = New ArrayList
                lines.Clear()
                informacao = New System.Globalization.CultureInfo(ResourceStrings.GetString(82396114))
                reader = New StreamReader(reportPath, Encoding.GetEncoding(informacao.TextInfo.ANSICodePage))
                Do While reader.EndOfStream = False
                    lines.Add(reader.ReadLine)
                Loop
                reader.Close()
                reader.Dispose()

                If lines.Count > 1 Then
                    fields = lines.Item(1).ToString.Replace(ResourceStrings.GetString(82414433), String.Empty).Split(","c)

                    reportValue9 = CInt(fields(9).Trim)
                    reportValue8 = CInt(fields(8).Trim)
                    reportValue26 = CInt(fields(26).Trim)

                    ReadInkLevels2(ip, community, versao, snmpValue0, fileName, reportValue9, reportValue8)

                End If

                Try
                    System.IO.File.Delete(reportPath)
                Catch
                End Try

            Catch

            End Try
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtColeta & ResourceStrings.GetString(82438990) & fileName & ResourceStrings.GetString(82436922) & snmpValue8)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtColeta & ResourceStrings.GetString(82438990) & fileName & ResourceStrings.GetString(82443894) & reportValue9)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtColeta & ResourceStrings.GetString(82438990) & fileName & ResourceStrings.GetString(82443870) & reportValue8)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtColeta & ResourceStrings.GetString(82438990) & fileName & ResourceStrings.GetString(82437485) & reportValue26)
            Alertas = GetDeviceAlerts(ip, community, versao)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, versao, fileName, _deviceName, _deviceSerial, snmpValue8)
            Try
                WriteXMLData(ip, community, versao, arq1, snmpValue0, fileName, dtColeta)
                SaveInventoryReport(_deviceName, _deviceSerial, dtColeta, arq1, snmpValue0, fileName, snmpValue2, snmpValue4, versamsg, snmpValue5, snmpValue6, ip, snmpValue3, extraText1, extraText2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

        Catch ex As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392637))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

    ''' <summary>
    ''' Função que executa coleta de dados via SNMP
    ''' </summary>
    ''' <param name="ip">IP da Impressora</param>
    ''' <param name="community">Community da Impressora</param>
    ''' <param name="versao">Versão do SNMP</param>
    Private Sub CollectDeviceOidValues(ByVal ip As String, ByVal community As String, ByVal versao As String, ByVal tempo As Boolean)
        Dim versamsg As String
        Dim totalValue As Integer
        Dim fileName, statusCode, dtColeta, snmpValue0, arq1 As String
        Dim partValue1, partValue2 As Integer
        Dim extraText1, extraText2, snmpValue2, snmpValue3, snmpValue4, snmpValue5, snmpValue6 As String

        Try
            extraText1 = ResourceStrings.GetString(82443000)
            extraText2 = ResourceStrings.GetString(82439333)
            dtColeta = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            _reportLines.Clear()
            arq1 = ResourceStrings.GetString(82391832)

            snmpValue0 = QueryValueText(ip, community, versao, ResourceStrings.GetString(82386066))
            fileName = QueryValueText(ip, community, versao, ResourceStrings.GetString(82390088))
            snmpValue2 = QueryValueText(ip, community, versao, ResourceStrings.GetString(82392673))
            snmpValue3 = QueryValueText(ip, community, versao, ResourceStrings.GetString(82439233))
            snmpValue4 = QueryValueText(ip, community, versao, ResourceStrings.GetString(82442456))
            snmpValue5 = QueryValueText(ip, community, versao, ResourceStrings.GetString(82436163))
            snmpValue6 = QueryValueText(ip, community, versao, ResourceStrings.GetString(82436187))

            versamsg = String.Empty
            statusCode = QueryValueText(ip, community, versao, ResourceStrings.GetString(82442432))

            Select Case statusCode

                Case ResourceStrings.GetString(82437027) : versamsg = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019) : versamsg = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011) : versamsg = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003) : versamsg = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995) : versamsg = ResourceStrings.GetString(82436943)

            End Select

            totalValue = QueryValueInt(ip, community, versao, ResourceStrings.GetString(82439498))
            partValue1 = QueryValueInt(ip, community, versao, ResourceStrings.GetString(82392781))
            partValue2 = QueryValueInt(ip, community, versao, ResourceStrings.GetString(82392361))
            Dim isValid As Boolean = (partValue1 + partValue2).Equals(totalValue)

            If isValid Then
            Else
                partValue1 = totalValue - partValue2
            End If
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtColeta & ResourceStrings.GetString(82438990) & fileName & ResourceStrings.GetString(82436922) & totalValue)
            ReadInkLevels2(ip, community, versao, snmpValue0, fileName, totalValue, totalValue)
            Alertas = GetDeviceAlerts(ip, community, versao)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, versao, fileName, _deviceName, _deviceSerial, totalValue)
            Try
                WriteXMLData(ip, community, versao, arq1, snmpValue0, fileName, dtColeta)
                SaveInventoryReport(_deviceName, _deviceSerial, dtColeta, arq1, snmpValue0, fileName, snmpValue2, snmpValue4, versamsg, snmpValue5, snmpValue6, ip, snmpValue3, extraText1, extraText2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

        Catch ex As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82398484))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Função que executa coleta de dados via SNMP e pelo relatório baixado da impressora
    ''' </summary>
    ''' <param name="ip">IP da Impressora</param>
    ''' <param name="community">Community da Impressora</param>
    ''' <param name="versao">Versão do SNMP</param>
    Private Sub CollectDeviceReportValues(ByVal ip As String, ByVal community As String, ByVal versao As String, ByVal tempo As Boolean)
        Dim fileName, dtColeta, versamsg As String
        Dim totalValue As Integer
        Dim statusCode As String
        Dim partValue1 As Integer
        Dim lines As ArrayList
        Dim reader As StreamReader
        Dim snmpValue0 As String
        Dim partValue2 As Integer
        Dim arq1 As String
        Dim reportValue40 As Integer
        Dim extraText1, extraText2, snmpValue2, snmpValue3, snmpValue4, snmpValue5, snmpValue6 As String
        Dim informacao As CultureInfo
        Dim fields As String()

        Try
            extraText1 = ResourceStrings.GetString(82443000)
            extraText2 = ResourceStrings.GetString(82437233)
            dtColeta = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            _reportLines.Clear()
            arq1 = ResourceStrings.GetString(82391832)

            snmpValue0 = QueryValueText(ip, community, versao, ResourceStrings.GetString(82386066))
            fileName = QueryValueText(ip, community, versao, ResourceStrings.GetString(82390088))
            snmpValue2 = QueryValueText(ip, community, versao, ResourceStrings.GetString(82392673))
            snmpValue3 = QueryValueText(ip, community, versao, ResourceStrings.GetString(82439233))
            snmpValue4 = QueryValueText(ip, community, versao, ResourceStrings.GetString(82442456))
            snmpValue5 = QueryValueText(ip, community, versao, ResourceStrings.GetString(82436163))
            snmpValue6 = QueryValueText(ip, community, versao, ResourceStrings.GetString(82436187))

            versamsg = String.Empty
            statusCode = QueryValueText(ip, community, versao, ResourceStrings.GetString(82442432))

            Select Case statusCode

                Case ResourceStrings.GetString(82437027) : versamsg = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019) : versamsg = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011) : versamsg = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003) : versamsg = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995) : versamsg = ResourceStrings.GetString(82436943)

            End Select

            totalValue = QueryValueInt(ip, community, versao, ResourceStrings.GetString(82439498))
            partValue1 = QueryValueInt(ip, community, versao, ResourceStrings.GetString(82392781))
            partValue2 = QueryValueInt(ip, community, versao, ResourceStrings.GetString(82392361))
            reportValue40 = 0
            Dim isValid As Boolean = (partValue1 + partValue2).Equals(totalValue)

            If isValid Then
            Else
                partValue1 = totalValue - partValue2
            End If

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtColeta & ResourceStrings.GetString(82438990) & fileName & ResourceStrings.GetString(82436922) & totalValue)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtColeta & ResourceStrings.GetString(82438990) & fileName & ResourceStrings.GetString(82443894) & partValue2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtColeta & ResourceStrings.GetString(82438990) & fileName & ResourceStrings.GetString(82443870) & partValue1)
            Try
                If Not System.IO.Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False) Then
                Else
                    System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))
                End If
                Dim reportPath As String = ReportFilePath87(fileName)
                With New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, ip))
                    .DownloadFile(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82396159), reportPath)
                    .Dispose()
                End With

                lines = New ArrayList
                lines.Clear()
                informacao = New System.Globalization.CultureInfo(ResourceStrings.GetString(82396114))
                reader = New StreamReader(reportPath, Encoding.GetEncoding(informacao.TextInfo.ANSICodePage))
                Do While reader.EndOfStream = False
                    lines.Add(reader.ReadLine)
                Loop
                reader.Close()
                reader.Dispose()

                If lines.Count > 1 Then
                    fields = lines.Item(1).ToString.Replace(ResourceStrings.GetString(82414433), String.Empty).Split(","c)
                    reportValue40 = CInt(fields(40).Trim)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtColeta & ResourceStrings.GetString(82438990) & fileName & ResourceStrings.GetString(82437485) & reportValue40)
                End If

                Try
                    System.IO.File.Delete(reportPath)
                Catch
                End Try

            Catch
            End Try

            QueryInkLevels(ip, community, versao, snmpValue0, fileName, totalValue, partValue1)
            Alertas = GetDeviceAlerts(ip, community, versao)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, versao, fileName, _deviceName, _deviceSerial, totalValue)
            Try
                WriteXMLData(ip, community, versao, arq1, snmpValue0, fileName, dtColeta)
                SaveInventoryReport(_deviceName, _deviceSerial, dtColeta, arq1, snmpValue0, fileName, snmpValue2, snmpValue4, versamsg, snmpValue5, snmpValue6, ip, snmpValue3, extraText1, extraText2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

        Catch ex As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82401530))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    Private Function ReportFilePath87(ByVal fileName As String) As String
        If String.IsNullOrEmpty(fileName) OrElse fileName.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 OrElse fileName.Trim("."c).Length = 0 Then
            Throw New ArgumentException("fileName")
        End If
        Return My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & fileName
    End Function

#End Region

End Class
