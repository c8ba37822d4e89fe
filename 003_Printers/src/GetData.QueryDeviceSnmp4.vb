' Queries a printer over SNMP, turns the readings into semicolon-separated report lines in
' _reportLines, and passes the values to QueryPrinterStatus, WriteXMLData and SaveInventoryReport.
' QueryDeviceSnmp4 sends one GET holding fourteen OIDs and reads the reply by position; it also
' fetches alerts and events. PollDeviceStatus5 reads fewer OIDs, one at a time, through
' QueryValueText and QueryValueInt. Both methods start by clearing the shared _reportLines. Both
' append errors to the shared _errorLog and then call GravaLogError.
Partial Public Class GetData

#Region "Private Variables"

#End Region

#Region "Public Variables"

#End Region

#Region "Methods"

    ''' <summary>
    ''' Método que processa as informações de descoberta dos Dispositivos SNMP
    ''' </summary>
    ''' <param name="deviceAddress">Endereço IP do dispositivo</param>
    ''' <param name="community">Comunidade do Dispositivo</param>
    ''' <param name="snmpVersion">Versão do SNMP Adotado</param>
    Private Sub QueryDeviceSnmp4(ByVal deviceAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal flag As Boolean)

        ' Only SnmpException is caught here. A failed CInt conversion or a missing reply element
        ' raises another exception type, which goes up to the caller.
        Try

            ' packet is an Object, so packet.Pdu is resolved at run time by late binding. The
            ' packet created for each version is replaced by the reply that Request returns.
            Dim packet As Object, request As SnmpSharpNet.Pdu, ticks As String, reportDate As String, statusText As String, statusCode As String

            Dim communityName As New SnmpSharpNet.OctetString(community)
            ' The community and the version chosen below travel together to target.Request through
            ' agentParams.
            Dim agentParams As New SnmpSharpNet.AgentParameters(communityName)

            ' The same pair is passed to SaveInventoryReport from both methods, so keep the two copies in sync.
            Dim primaryGuid As String = "{b28635e6-fdd2-40bd-b418-615ba27d8b89}"
            Dim secondaryGuid As String = "{b3b787ec-c006-4691-80a8-c8bdfff39426}"
            ' The timestamp is taken once, so every report line and the saved record share the
            ' same value.
            reportDate = Format(System.DateTime.Now, "dd/MM/yyyy HH:mm:ss")

            ' Clearing first keeps lines from a previously queried device out of this device's
            ' report.
            _reportLines.Clear()

            ' Normalising the text lets inputs such as " v2 " match the "V2" case.
            Dim version As String = snmpVersion.ToUpper.Trim

            Select Case version

                Case "V1"

                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1
                    packet = New SnmpSharpNet.SnmpV1Packet()

                Case "V2"

                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2
                    packet = New SnmpSharpNet.SnmpV2Packet()

                Case "V3"

                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3
                    packet = New SnmpSharpNet.SnmpV3Packet()

            End Select

            Dim address As New SnmpSharpNet.IpAddress(deviceAddress)
            ' The target uses UDP port 161 with a 2000 ms timeout and 1 retry.
            Dim target As New SnmpSharpNet.UdpTarget(address, 161, 2000, 1)

            ' The reply's VbList keeps the order of the OIDs added below. Index 0 is the first Add
            ' and index 13 is the last, so the reads after the request are purely positional.
            request = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            request.VbList.Add(".1.3.6.1.2.1.1.5.0") 'Nome do Dispositivo
            request.VbList.Add(".1.3.6.1.2.1.1.3.0") 'TICKS TS
            request.VbList.Add(".1.3.6.1.2.1.25.2.3.1.5.1") 'Blocos Memórias
            request.VbList.Add(".1.3.6.1.2.1.1.1.9.1")
            request.VbList.Add(".1.3.6.1.2.3.1.1.1.5.1") 'Total de Páginas Impressas no Dispositivo
            request.VbList.Add(".1.3.6.1.4.1.1347.42.2.1.1.1.6.1.1") 'Unidade de Impressão
            request.VbList.Add(".1.3.6.1.2.1.43.16.5.1.2.1.1") 'Nome do Toner em Uso
            request.VbList.Add(".1.3.6.1.2.1.43.11.1.1.9.1.1") 'Máximo de Toners
            request.VbList.Add(".1.3.6.1.2.1.43.10.2.1.2.1")
            request.VbList.Add(".1.3.6.1.2.1.43.11.1.1.9.1.3") 'Máximo Repositório de Resíduos
            request.VbList.Add(".1.3.6.1.2.1.43.11.1.1.9.1.4") 'Máximo Unidades de Mídia
            request.VbList.Add(".1.3.6.1.2.1.43.11.1.1.9.1.5") 'Máximo de Adesivos
            request.VbList.Add(".1.3.6.1.2.1.43.11.1.1.9.1.6") 'Máximo de Outro Tipo de Consumíveis após Impressão
            request.VbList.Add(".1.3.6.1.2.1.43.11.1.1.8.1.1") 'Mínimo de Toners

            Try
                ' Finally closes the UDP socket even when Request throws. The exception then
                ' reaches the outer SnmpException handler.
                packet = target.Request(request, agentParams) 'Faz a pesquisa na rede pelo dispositivo SNMP
            Finally
                target.Close()
            End Try

            statusText = String.Empty
            ' Index 7 is the eighth OID added (.1.3.6.1.2.1.43.11.1.1.9.1.1). For example, "6"
            ' gives "Imprimindo". Any code that matches no case leaves statusText empty.
            statusCode = packet.Pdu.VbList(7).Value.ToString

            Select Case statusCode

                Case "6"

                    statusText = "Imprimindo"

                Case "5"

                    statusText = "Preparando para Imprimir"

                Case "4"

                    statusText = "Desligando"

                Case "3"

                    statusText = "Deslocando"

                ' The last case compares against a resource string, so its value is not fixed in
                ' this code.
                Case ResourceStrings.GetString(82436995)

                    statusText = ResourceStrings.GetString(82436943)

            End Select

            ' deviceName is the name reported by the device. It feeds WriteXMLData and
            ' SaveInventoryReport, while the report lines use the class fields _deviceName and
            ' _deviceSerial.
            Dim deviceName As String = packet.Pdu.VbList(0).Value.ToString
            ticks = packet.Pdu.VbList(1).Value.ToString
            Dim value2 As String = packet.Pdu.VbList(2).Value.ToString
            Dim value3 As String = packet.Pdu.VbList(3).Value.ToString
            Dim value4 As String = packet.Pdu.VbList(4).Value.ToString
            Dim value5 As String = packet.Pdu.VbList(5).Value.ToString
            Dim value6 As String = packet.Pdu.VbList(6).Value.ToString
            ' Indices 8 to 13 must be numeric text. A value such as "noSuchInstance" makes CInt
            ' throw, and that exception escapes the SnmpException handler.
            Dim pageCount As Integer = CInt(packet.Pdu.VbList(8).Value.ToString)
            Dim value9 As Integer = CInt(packet.Pdu.VbList(9).Value.ToString)
            Dim value10 As Integer = CInt(packet.Pdu.VbList(10).Value.ToString)
            Dim value11 As Integer = CInt(packet.Pdu.VbList(11).Value.ToString)
            Dim value12 As Integer = CInt(packet.Pdu.VbList(12).Value.ToString)
            Dim value13 As Integer = CInt(packet.Pdu.VbList(13).Value.ToString)
            ' The same literal is passed to WriteXMLData and SaveInventoryReport, and
            ' PollDeviceStatus5 uses it too.
            Dim recordCode As String = "65535,0,0"

            'Adiciona informação para log !DISCOVERY
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & reportDate & ";" & ticks & ";" & ",," & pageCount)
            ' Each line has the form name;serial;date;ticks;,,value. With name P1, serial S9,
            ' ticks 1234 and pageCount 500, the line ends "P1;S9;<date>;1234;,,500".
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & reportDate & ";" & ticks & ";" & ",," & value9)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & reportDate & ";" & ticks & ";" & ",," & value10)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & reportDate & ";" & ticks & ";" & ",," & value11)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & reportDate & ";" & ticks & ";" & ",," & value12)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & reportDate & ";" & ticks & ";" & ",," & value13)
            ' The seventh line holds a sum. For example, value12 = 20 and value13 = 10 give
            ' ",,30".
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & reportDate & ";" & ticks & ";" & ",," & (value13 + value12))

            ' This runs after the report lines are built and before anything is saved.
            QueryPrinterStatus(deviceAddress, community, snmpVersion)

            ' Any write or save failure is logged here, so the alert and event queries that follow
            ' still run.
            Try

                'Grava as informações extraídas dos dispositivos SNMP em XMLs
                WriteXMLData(deviceAddress, community, snmpVersion, recordCode, deviceName, ticks, reportDate)
                ' SaveInventoryReport takes its arguments by position: value2, value4, statusText,
                ' value6 and value5 fill fixed slots. Reordering them changes which field each
                ' reading lands in.
                SaveInventoryReport(_deviceName, _deviceSerial, reportDate, recordCode, deviceName, ticks, value2, value4, statusText, value6, value5, deviceAddress, value3, primaryGuid, secondaryGuid)

            Catch ex As Exception

                ' Blank entries bracket each error block in _errorLog before GravaLogError is
                ' called.
                _errorLog.Add("")
                _errorLog.Add(Format(System.DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " Falha na Gravação do XML")
                _errorLog.Add(Format(System.DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " Texto do Erro: " & ex.Message)
                _errorLog.Add("")

                GravaLogError()

            End Try

            'Faz a busca dos Alertas Disparados por Dispositivo
            Alertas = GetDeviceAlerts(deviceAddress, community, snmpVersion)
            'Faz a busca de eventos disparados pelo Dispositivo que por algum motivo não são Alertas
            Eventos = _deviceEvents.GetDeviceAlerts(deviceAddress, community, snmpVersion, ticks, _deviceName, _deviceSerial, pageCount)

        Catch snmpEx As SnmpSharpNet.SnmpException

            ' This handler logs the failing address and the SNMP message. The alert and event
            ' queries are skipped because they come after the failure point.
            _errorLog.Add("")
            _errorLog.Add(Format(System.DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " Device Discovery Error")
            _errorLog.Add(Format(System.DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " Texto do Erro: " & deviceAddress)
            _errorLog.Add(Format(System.DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " Texto do Erro: " & snmpEx.Message)
            _errorLog.Add("")

            GravaLogError()

        End Try

    End Sub

    ''' <summary>
    ''' Método que processa as informações de descoberta dos Dispositivos SNMP
    ''' </summary>
    ''' <param name="deviceAddress">Endereço IP do dispositivo</param>
    ''' <param name="community">Comunidade do Dispositivo</param>
    ''' <param name="snmpVersion">Versão do SNMP Adotado</param>
    Private Sub PollDeviceStatus5(ByVal deviceAddress As String, ByVal community As String, ByVal snmpVersion As String)

        ' As in QueryDeviceSnmp4, only SnmpException is caught at this level.
        Try

            Dim reportDate As String, ticks As String, deviceName As String

            Dim primaryGuid As String = "{b28635e6-fdd2-40bd-b418-615ba27d8b89}"
            Dim secondaryGuid As String = "{b3b787ec-c006-4691-80a8-c8bdfff39426}"

            reportDate = Format(System.DateTime.Now, "dd/MM/yyyy HH:mm:ss")
            _reportLines.Clear()
            ' Each QueryValueText call is a separate query, so one device costs six exchanges
            ' instead of one.
            deviceName = QueryValueText(deviceAddress, community, snmpVersion, ".1.3.6.1.2.1.1.5.0") 'Nome do Dispositivo
            ticks = QueryValueText(deviceAddress, community, snmpVersion, ".1.3.6.1.2.1.1.3.0") 'TICKS TS
            Dim macAddress As String = QueryValueText(deviceAddress, community, snmpVersion, ".1.3.6.1.2.1.2.2.1.6.1")   'MacAddress
            Dim systemInfo As String = QueryValueText(deviceAddress, community, snmpVersion, ".1.3.6.1.2.1.1.1.9.1")
            Dim printerState As String = QueryValueText(deviceAddress, community, snmpVersion, ".1.3.6.1.4.1.1347.42.4.1.1.1")   'Estado da Impressora
            ' This is the same page-count OID that QueryDeviceSnmp4 reads at index 8.
            Dim pageCount As Integer = QueryValueInt(deviceAddress, community, snmpVersion, ".1.3.6.1.2.1.43.10.2.1.2.1")

            'Adiciona informação para log !DISCOVERY
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & reportDate & ";" & ticks & ";" & ",," & pageCount)

            ' The call order matches QueryDeviceSnmp4: status, then XML, then the inventory
            ' record.
            QueryPrinterStatus(deviceAddress, community, snmpVersion)

            Try

                'Grava as informações extraídas dos dispositivos SNMP em XMLs
                WriteXMLData(deviceAddress, community, snmpVersion, "65535,0,0", deviceName, ticks, reportDate)
                ' macAddress and printerState fill the slots that QueryDeviceSnmp4 fills with
                ' value2 and value4. Empty strings stand in for its statusText, value6 and value5.
                SaveInventoryReport(_deviceName, _deviceSerial, reportDate, "65535,0,0", deviceName, ticks, macAddress, printerState, String.Empty, String.Empty, String.Empty, deviceAddress, systemInfo, primaryGuid, secondaryGuid)

            Catch ex As Exception

                ' Only one report line was built here. No alerts or events are fetched after this
                ' block.
                _errorLog.Add("")
                _errorLog.Add(Format(System.DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " Falha na Gravação do XML")
                _errorLog.Add(Format(System.DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " Texto do Erro: " & ex.Message)
                _errorLog.Add("")

                GravaLogError()

            End Try

        Catch snmpEx As SnmpSharpNet.SnmpException

            ' The log text differs from QueryDeviceSnmp4's "Device Discovery Error", so searches
            ' of the log must match both headings.
            _errorLog.Add("")
            _errorLog.Add(Format(System.DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " Erro na Descoberta")
            _errorLog.Add(Format(System.DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " Texto do Erro: " & deviceAddress)
            _errorLog.Add(Format(System.DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " Texto do Erro: " & snmpEx.Message)
            _errorLog.Add("")

            GravaLogError()

        End Try

    End Sub

#End Region

End Class
