' Polls one printer over SNMP with SnmpSharpNet and turns the reply into report lines, toner-level
' records and saved inventory data. A single Get request carries twenty OIDs. The reply's variable
' bindings are then read by position, so every index used later depends on the order of the Add
' calls. Two inner Try blocks isolate the toner section and the XML/inventory save. The outer
' handler catches SNMP errors such as timeouts, and each failure appends entries to _errorLog
' before calling GravaLogError.
Imports SnmpSharpNet

Partial Public Class GetData

#Region "HP Laser Jet XPTO"

    ''' <summary>
    ''' Polls one printer in a single SNMP Get and writes report lines, one detail line and one SaveSupplyLevel
    ''' record per toner colour, then alerts, events and the saved data. Only SnmpException is
    ''' caught at this level; any other exception outside the inner Try blocks leaves the method.
    ''' </summary>
    Private Sub QueryDevice6(ByVal ip As String, _
                    ByVal comunidade As String, ByVal versao As String, ByVal swcriptografia As Boolean)

        Try

            Dim result As Object
            Dim requestPdu As Pdu

            Dim executableName As String
            Dim supplyLevel As Integer

            Dim supplyValue As String, extraInfo1 As String, supplyType As String, supplyColor As String, currentDate As String
            Dim allocationUnits As Integer

            Dim extraInfo2 As String, systemDescription As String, manufacturer As String
            Dim storageType As String

            Dim agentParams As AgentParameters
            Dim timeStamp As String
            Dim freeMemory As Integer

            Dim storageSize As Integer

            Dim communityName As OctetString
            Dim oidSerialNumber As String, oidModel As String
            Dim systemUsers As String, systemProcesses As String
            Dim emptyField As String, storageText As String, storageDescription As String
            Dim memorySize As Integer
            Dim agentIp As IpAddress
            Dim target As UdpTarget

            ' The community string is wrapped once and passed to AgentParameters, which the
            ' request reuses for every OID.
            communityName = New OctetString(comunidade)

            agentParams = New AgentParameters(communityName)

            ' These two strings are only passed on to SaveInventoryReport as OID text. They are
            ' never added to the request, so their values are not read here.
            oidSerialNumber = "1.3.6.1.2.1.43.10.2.1.2.1"                        '' OID Para Retorno do Número de Série da Impressora

            oidModel = "1.3.6.1.2.1.43.5.1.1.16.1"                               '' OID para Retorno do Modelo de Impressora

            ' timeStamp carries the time and goes into every report and detail line. currentDate
            ' is date-only and goes only to SaveSupplyLevel.
            timeStamp = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
            currentDate = Format(Date.Now, "yyyy-MM-dd")

            ' The shared lists are emptied on each call, so after it they hold only the lines of
            ' the device just polled.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Matching ignores case and surrounding spaces, so "v2 " selects V2. Any other text
            ' matches Case Else, which changes nothing. The packet objects created here are
            ' replaced by the value Request returns.
            Select Case versao.ToUpper.Trim
                Case "V1"                                                       '' Se Versão de Protocolo SNMP for 1 usa o codigo abaixo

                    agentParams.Version = SnmpVersion.Ver1

                    result = New SnmpV1Packet()

                Case "V2"                                                       '' Se Versão de Protocolo SNMP for 2c usa o codigo abaixo

                    agentParams.Version = SnmpVersion.Ver2

                    result = New SnmpV2Packet()

                Case "V3"                                                       '' Se Versão de Protocolo SNMP for 3 usa o codigo abaixo

                    agentParams.Version = SnmpVersion.Ver3

                    result = New SnmpV3Packet()

                Case Else

            End Select

            agentIp = New IpAddress(ip)

            ' The target uses UDP port 161, a 2000 ms timeout and one retry. Running out of
            ' retries raises SnmpException, which the outer handler logs as a connection timeout.
            target = New UdpTarget(agentIp, 161, 2000, 1)

            requestPdu = New Pdu(PduType.Get)

            ' Reply entries are read by position: the first Add is VbList(0), the second is
            ' VbList(1), and so on. Inserting, removing or reordering an Add shifts every later
            ' index used below. This includes the toner reads at 12 to 19 and the storage reads at
            ' 6 to 11.
            requestPdu.VbList.Add("1.3.6.1.2.1.1.1.0")       '' Descrição da Sistema
            requestPdu.VbList.Add("1.3.6.1.4.1.11.1.3.1.1")
            requestPdu.VbList.Add("1.3.6.1.2.1.25.1.5.0")    '' Número de Usuários do Sistema
            requestPdu.VbList.Add("1.3.6.1.2.1.25.1.6.0")    '' Número de Processos do Sistema
            requestPdu.VbList.Add("1.3.6.1.2.1.25.4.2.1.2")  '' Nome do Executável
            requestPdu.VbList.Add("1.3.6.1.2.1.25.4.2.1.2")  '' Nome do Executável
            requestPdu.VbList.Add("1.3.6.1.2.1.25.2.3.1.2")  '' Tipo de Armazenamento
            requestPdu.VbList.Add("1.3.6.1.2.1.25.2.3.1.3")  '' Descrição Unidade de Armazenamento
            requestPdu.VbList.Add("1.3.6.1.2.1.25.2.3.1.4")  '' Nº de Alocação das Unidades
            requestPdu.VbList.Add("1.3.6.1.2.1.25.2.3.1.5")  '' Tamanho da Unidade de Armazenamento
            requestPdu.VbList.Add("1.3.6.1.2.1.25.2.3.1.6")  '' Utilização das Unidades de Armazenamento
            requestPdu.VbList.Add("1.3.6.1.2.1.25.2.2.0")      '' Memória RAM Utilizada Pela Impressora
            requestPdu.VbList.Add("1.3.6.1.2.1.25.3.2.1.1")  '' Indice do Dispositivo HR
            requestPdu.VbList.Add("1.3.6.1.2.1.25.3.2.1.2")  '' Tipo de Dispositivo
            requestPdu.VbList.Add("1.3.6.1.2.1.25.3.2.1.3")  '' Descrição do Dispositivo HR
            requestPdu.VbList.Add("2.16.840.1.113669.1.2.6.1.4.0")     '' Contador de Vida-Impressora
            requestPdu.VbList.Add("1.3.6.1.2.1.25.3.5.1.2.1")  '' Status do Dispositivo
            requestPdu.VbList.Add(ResourceStrings.GetString(82437894))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442932))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442856))

            ' Finally closes the socket whether the request succeeds or throws, before any
            ' exception reaches the outer handler.
            Try
                result = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            ' result is declared Object, so .Pdu and its members are resolved at run time by late
            ' binding.
            systemDescription = result.Pdu.VbList(0).Value.ToString   '' Descrição da Sistema
            manufacturer = "HP"                                         '' Fabricante da impressora
            systemUsers = result.Pdu.VbList(2).Value.ToString
            systemProcesses = result.Pdu.VbList(3).Value.ToString
            storageType = String.Empty

            ' The raw value of entry 6 is compared against resource-string pairs. A value that
            ' matches none leaves storageType as the empty string set just above.
            Select Case result.Pdu.VbList(6).Value.ToString

                Case ResourceStrings.GetString(82437027)

                    storageType = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)

                    storageType = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)

                    storageType = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)

                    storageType = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)

                    storageType = ResourceStrings.GetString(82436943)

            End Select

            executableName = result.Pdu.VbList(4).Value.ToString
            emptyField = String.Empty
            ' Before HexToString converts each text, the resource-string substring is removed from
            ' entries 6 and 7.
            storageText = HexToString(result.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            storageDescription = HexToString(result.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' These CInt conversions run outside any inner Try, before any report line is written.
            ' A non-numeric value here ends the method with both lists still empty.
            allocationUnits = CInt(result.Pdu.VbList(8).Value.ToString)     '' Nº de Alocação das Unidades
            storageSize = CInt(result.Pdu.VbList(9).Value.ToString)         '' Tamanho da Unidade de Armazenamento
            ' This is the unused units times the bytes per unit, e.g. (1000 - 600) * 4096.
            freeMemory = (storageSize - CInt(result.Pdu.VbList(10).Value.ToString)) * allocationUnits
            memorySize = CInt(result.Pdu.VbList(11).Value.ToString)

            ' Each report line has the same four tab-separated leading fields (name, serial,
            ' timestamp, executable name), followed by one labelled value.
            _reportLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & timeStamp & vbTab & executableName & vbTab & "Unidade de alocação: " & allocationUnits)
            _reportLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & timeStamp & vbTab & executableName & vbTab & "Unidade de Armazenamento: " & storageSize)
            _reportLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & timeStamp & vbTab & executableName & vbTab & "Memoria Livre: " & freeMemory)
            _reportLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & timeStamp & vbTab & executableName & vbTab & "Descricao do Dispositivo: " & memorySize)
            ' A failure here, such as a missing entry or a non-numeric level in CInt, skips the
            ' remaining colours. Colours already written stay in _detailLines and SaveSupplyLevel.
            Try
                '' Toner Ciano
                supplyValue = result.Pdu.VbList(12).Value.ToString
                ' extraInfo1 and extraInfo2 are reset for each colour, so every detail line
                ' carries empty fields in those two positions.
                extraInfo1 = String.Empty
                extraInfo2 = String.Empty
                supplyType = _dh.Toner
                supplyLevel = CInt(result.Pdu.VbList(13).Value.ToString)
                supplyColor = _dh.Color_Cyan

                ' Only the exact value -3 is rewritten: a reported -3 is stored as 1, while -2 or
                ' any other value passes unchanged.
                If supplyLevel.Equals(-3) Then supplyLevel = 1

                ' Each detail line has eleven tab-separated fields, ending with type, level and
                ' colour. SaveSupplyLevel receives the same level after the -3 rewrite.
                _detailLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & timeStamp & vbTab & executableName & vbTab & allocationUnits & vbTab & supplyValue & vbTab & extraInfo1 & vbTab & extraInfo2 & vbTab & supplyType & vbTab & supplyLevel & vbTab & supplyColor)
                ' The save uses currentDate, not timeStamp, and receives freeMemory computed from
                ' the storage entries.
                SaveSupplyLevel(_deviceName, _deviceSerial, currentDate, systemDescription, manufacturer, executableName, supplyType, supplyColor, supplyValue, freeMemory, extraInfo1, supplyLevel)

                '' Toner Magenta
                supplyValue = result.Pdu.VbList(14).Value.ToString
                extraInfo1 = String.Empty
                extraInfo2 = String.Empty
                supplyType = _dh.Toner
                supplyLevel = CInt(result.Pdu.VbList(15).Value.ToString)
                supplyColor = _dh.Color_Magenta

                ' This is the same -3 to 1 rewrite, applied to the magenta level read from entry
                ' 15.
                If supplyLevel.Equals(-3) Then supplyLevel = 1

                _detailLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & timeStamp & vbTab & executableName & vbTab & allocationUnits & vbTab & supplyValue & vbTab & extraInfo1 & vbTab & extraInfo2 & vbTab & supplyType & vbTab & supplyLevel & vbTab & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, currentDate, systemDescription, manufacturer, executableName, supplyType, supplyColor, supplyValue, freeMemory, extraInfo1, supplyLevel)

                '' Toner Amarelo
                supplyValue = result.Pdu.VbList(16).Value.ToString
                extraInfo1 = String.Empty
                extraInfo2 = String.Empty
                supplyType = _dh.Toner
                supplyLevel = CInt(result.Pdu.VbList(17).Value.ToString)
                supplyColor = _dh.Color_Yellow

                ' This is the same -3 to 1 rewrite, applied to the yellow level read from entry
                ' 17.
                If supplyLevel.Equals(-3) Then supplyLevel = 1

                _detailLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & timeStamp & vbTab & executableName & vbTab & allocationUnits & vbTab & supplyValue & vbTab & extraInfo1 & vbTab & extraInfo2 & vbTab & supplyType & vbTab & supplyLevel & vbTab & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, currentDate, systemDescription, manufacturer, executableName, supplyType, supplyColor, supplyValue, freeMemory, extraInfo1, supplyLevel)

                '' Toner Preto
                supplyValue = result.Pdu.VbList(18).Value.ToString
                extraInfo1 = String.Empty
                extraInfo2 = String.Empty
                supplyType = _dh.Toner
                supplyLevel = CInt(result.Pdu.VbList(19).Value.ToString)
                supplyColor = _dh.Color_Black

                ' This is the same -3 to 1 rewrite, applied to the black level read from entry 19.
                If supplyLevel.Equals(-3) Then supplyLevel = 1

                _detailLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & timeStamp & vbTab & executableName & vbTab & allocationUnits & vbTab & supplyValue & vbTab & extraInfo1 & vbTab & extraInfo2 & vbTab & supplyType & vbTab & supplyLevel & vbTab & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, currentDate, systemDescription, manufacturer, executableName, supplyType, supplyColor, supplyValue, freeMemory, extraInfo1, supplyLevel)

            Catch ex As Exception

                ' The log block is framed by tab entries. Its fixed label is written for any
                ' exception in the toner section, followed by the device address and the exception
                ' message.
                _errorLog.Add(vbTab)
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - Arraylist Vazio")
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - " & ip)
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - " & ex.Message)
                _errorLog.Add(vbTab)

                ' GravaLogError is called at once, so this failure is handed on before the alert
                ' and event queries run.
                GravaLogError()

            End Try

            ' These two queries run whether or not the toner section failed. Any exception they
            ' raise other than SnmpException leaves the method.
            Alertas = GetDeviceAlerts(ip, comunidade, versao)

            ' The event query receives executableName and allocationUnits from the earlier reply,
            ' so it depends on that parse having succeeded.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, comunidade, versao, executableName, _deviceName, _deviceSerial, allocationUnits)

            Try

                ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped and the
                ' single log entry covers both calls.
                WriteXMLData(ip, comunidade, versao, manufacturer, systemDescription, executableName, timeStamp)
                ' emptyField is always the empty string here. The two OID strings are passed as
                ' text, not as values read from the device.
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, manufacturer, systemDescription, executableName, emptyField, systemProcesses, storageType, storageText, storageDescription, ip, _
                       systemUsers, oidSerialNumber, oidModel)

            Catch ex As Exception

                _errorLog.Add(vbTab)
                ' This log block omits the device address, unlike the other two handlers.
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - Erro Salvar Dados no XML")
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - " & ex.Message)
                _errorLog.Add(vbTab)

                GravaLogError()

            End Try

        Catch ex As SnmpException

            ' Request throws SnmpException when it runs out of retries, and an SNMP error anywhere
            ' in the method lands here with the device address logged. Lines already added to
            ' _reportLines or _detailLines are kept.
            _errorLog.Add(vbTab)
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - TimeOut De Conexão")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - " & ip)
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - " & ex.Message)
            _errorLog.Add(vbTab)

            GravaLogError()

        End Try

    End Sub

#End Region

End Class
