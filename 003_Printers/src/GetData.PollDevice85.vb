' Polls one printer over SNMP with a single Get request, turns the reply into a summary row and
' per-toner detail rows, and passes them on for storage and reporting. The community and version
' text set up the agent parameters, the fixed OID list goes out in one request to UDP port 161,
' and values are read back by their position in that list. Toner rows go through SaveSupplyLevel
' and into _detailLines, while the summary row goes to _reportLines; both lists are shared class
' fields emptied at the start of each poll. Alerts and events are then gathered before
' WriteXMLData and SaveInventoryReport run, and each failure is added to _errorLog and flushed
' through GravaLogError.
#Region "Imports"

Imports System.Management
Imports SnmpSharpNet
Imports System.ServiceProcess
Imports TorneRo.Resources.Library
#End Region

Partial Public Class GetData

#Region "Private declarations"
#End Region

#Region "Public declarations"
#End Region

#Region "Methods"

    ''' <summary>
    ''' Only SnmpException is caught at this level, so an exception of another type raised outside
    ''' the two inner Try blocks reaches the caller. Examples are a reply with fewer varbinds than
    ''' indexed, or a value that cannot be converted.
    ''' </summary>
    Private Sub PollDevice85(ByVal hostAddress As String, ByVal community As String, ByVal versionText As String, ByVal fullScan As Boolean)
        Try

            Dim request As Pdu
            Dim level As Integer
            Dim model As String
            Dim packet As Object

            Dim supplyDescription As String
            Dim supplyPart As String
            Dim supplyKind As String
            Dim supplyColor As String
            Dim counterValue As Integer
            Dim timeStamp As String
            Dim supplyExtra As String
            Dim protocolText As String
            Dim interfaceType As String
            Dim dateText As String
            Dim printMode As String
            Dim pageCount As Integer
            Dim printModeCode As String

            'Create SNMP parameters object
            Dim agentParams As AgentParameters

            Dim versionKey As String

            'Set SNMP community name
            Dim communityName As OctetString = New OctetString(community)

            'Instantiate agent parameters class
            agentParams = New AgentParameters(communityName)

            'USB Interface Protocol
            Dim usbProtocolOid As String = "1.3.6.1.4.1.11.2.3.9.1.1.7.0"

            'Ethernet Interface Protocol
            Dim ethernetProtocolOid As String = "1.3.6.1.2.1.2.2.1.5.1"

            'Time Tick
            timeStamp = Format(System.DateTime.Now, "dd/MM/yyyy:HH:mm:ss")

            'Data
            dateText = Format(System.DateTime.Now, "yyyy/MM/dd")

            'Limpar listas de dados
            _reportLines.Clear()
            ' Both lists are emptied before any request is sent, so a poll that fails early leaves
            ' them empty rather than holding the previous device's rows.
            _detailLines.Clear()

            'Verificar SNMP Version
            versionKey = versionText.ToUpper().Trim()

            ' The key is trimmed and upper-cased first, so " v2 " matches "V2". Any other text
            ' matches no case, which leaves packet as Nothing and agentParams.Version at whatever
            ' the AgentParameters constructor set. In every case packet is later replaced by the
            ' object Request returns.
            Select Case versionKey
                Case "V1"
                    agentParams.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet()
                Case "V2"
                    agentParams.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet()
                Case "V3"
                    agentParams.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet()
            End Select

            'Carregar endereco IP do servidor
            Dim agentAddress As IpAddress

            agentAddress = New IpAddress(hostAddress)

            Dim target As UdpTarget
            ' Port 161 is the standard SNMP agent port. A 2000 ms timeout with one retry bounds
            ' how long an unresponsive device holds up the poll.
            target = New UdpTarget(agentAddress, 161, 2000, 1)

            'Make a request
            request = New Pdu(PduType.Get)

            'Número de série
            request.VbList.Add("1.3.6.1.2.1.43.5.1.1.17.1") 'Serial Number
            ' Each OID's position in this list, counting the serial-number OID above as 0, is its
            ' index in the reply's VbList, and the reading code depends on it. Inserting or
            ' removing an entry shifts every later index, for example cyan capacity at 17 and cyan
            ' level at 21.
            request.VbList.Add("1.3.6.1.2.1.25.3.5.1.1.1") 'numero de serie
            request.VbList.Add("1.3.6.1.4.1.11.2.3.9.1.1.7.0") 'numero de serie

            'Nome do Equipamento
            request.VbList.Add("1.3.6.1.2.1.1.1.0") ' descricao
            request.VbList.Add("1.3.6.1.2.1.1.5.0") ' sysname

            'IP Address
            request.VbList.Add("1.3.6.1.2.1.4.20.1.1.10.11.11.5")
            request.VbList.Add("1.3.6.1.2.1.4.20.1.1.10.11.11.12")

            'WebServer
            request.VbList.Add("1.3.6.1.2.1.25.1.2.0")
            request.VbList.Add("1.3.6.1.2.1.43.18.1.1.8.1")

            'Posição Cassete, Bandeja 1 ...
            request.VbList.Add("1.3.6.1.4.1.11.2.3.9.4.2.1.1.8.1.16.1") 'html
            request.VbList.Add("1.3.6.1.2.1.25.3.5.1.2.1") 'html

            'Máximo da Bandeja 1
            request.VbList.Add("1.3.6.1.4.1.11.2.3.9.4.2.1.1.8.2.1.2.1") 'bandeja 1
            request.VbList.Add("1.3.6.1.2.1.43.8.2.1.8.1.1") 'bandeja 1

            'Atual Bandeja 1
            request.VbList.Add("1.3.6.1.4.1.11.2.3.9.4.2.1.1.8.2.1.3.1") 'bandeja 1
            request.VbList.Add("1.3.6.1.2.1.43.8.2.1.10.1.1") 'bandeja 1

            ' números de páginas impressas
            request.VbList.Add("1.3.6.1.2.1.43.10.2.1.4.1.1") 'numero de paginas impressas
            request.VbList.Add("1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.2.13.0") 'numero de paginas impressas Pro 3520

            ' información del toner

            'Máximo 1
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.8.1.1") 'ciano
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.8.1.2") 'magenta
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.8.1.3") 'amarelo
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.8.1.4") 'preto

            ' Nivel de toner
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.1") 'ciano
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.2") 'magenta
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.3") 'amarelo
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.4") 'preto
            request.VbList.Add("")

            'Efetuar pedido SNMP
            Try
                ' The socket is closed whether or not Request succeeds. An SnmpException raised
                ' here goes to the outer Catch, so nothing is reported for this device.
                packet = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try

            'Protocolo
            protocolText = packet.Pdu.VbList(0).Value.ToString
            ' The interface type is always "IP", whatever the device answers.
            interfaceType = "IP"

            ' protocolText took index 0, the first OID added. ethernetProtocol and deviceInfo take
            ' indexes 1 and 2, so their meaning follows the order of the OID list rather than
            ' these names.
            Dim ethernetProtocol As String = packet.Pdu.VbList(1).Value.ToString
            Dim deviceInfo As String = packet.Pdu.VbList(2).Value.ToString
            printMode = String.Empty

            ' Index 3 is the fourth OID in the list, and its value is compared as text.
            printModeCode = packet.Pdu.VbList(3).Value.ToString

            ' Only the exact strings "1" to "5" are mapped, for example "3" gives "Cor". Any other
            ' value leaves printMode empty.
            Select Case printModeCode
                Case "1"
                    printMode = "Preto e Branco"
                Case "2"
                    printMode = "Barra"
                Case "3"
                    printMode = "Cor"
                Case "4"
                    printMode = "Foto"
                Case "5"
                    printMode = "Desconhecido"
            End Select

            ' model comes from index 4 and deviceDetails from index 5. Both are read before the
            ' toner Try, so they are set for the alert and report calls.
            model = packet.Pdu.VbList(4).Value.ToString
            Dim deviceDetails As String = packet.Pdu.VbList(5).Value.ToString
            ' CR LF pairs are stripped from indexes 6 and 7 before HexToString sees them.
            Dim hexValue1 As String = HexToString(packet.Pdu.VbList(6).Value.ToString.Replace(Chr(13) + Chr(10), String.Empty))
            Dim hexValue2 As String = HexToString(packet.Pdu.VbList(7).Value.ToString.Replace(Chr(13) + Chr(10), String.Empty))

            ' Neither counter is read from the reply. The summary row and every toner row
            ' therefore carry 0.
            pageCount = 0
            counterValue = 0

            ' The summary row is five fields joined by "$$$":
            ' name$$$serial$$$timestamp$$$model$$$0. _deviceName and _deviceSerial are class
            ' fields that this method does not set.
            _reportLines.Add(_deviceName & "$$$" & _deviceSerial & "$$$" & timeStamp & "$$$" & model & "$$$" & pageCount)

            ' TONERS
            ' CYAN
            Try
                ' A failure in any toner block skips the remaining colours but not the alert and
                ' report steps that follow the Catch.
                supplyDescription = packet.Pdu.VbList(17).Value.ToString
                supplyPart = String.Empty
                supplyExtra = String.Empty
                supplyKind = _dh.Toner
                ' The string is converted implicitly to Integer, so "45" becomes 45. Non-numeric
                ' text raises an exception that the Catch below logs.
                level = packet.Pdu.VbList(21).Value.ToString
                supplyColor = _dh.Color_Cyan

                ' A colour is recorded only for a positive level or exactly -100. A level of 0 or
                ' any other negative value produces no row. The two conditions exclude each other,
                ' so there is at most one row per colour.
                If level > 0 Then
                    SaveSupplyLevel(_deviceName, _deviceSerial, dateText, protocolText, interfaceType, model, supplyKind, supplyColor, supplyDescription, counterValue, supplyPart, level)

                    ' A detail row has eleven "$$$"-separated fields: name, serial, timestamp,
                    ' model, counter, description, part, extra, kind, level, colour.
                    _detailLines.Add(_deviceName & "$$$" & _deviceSerial & "$$$" & timeStamp & "$$$" & model & "$$$" & counterValue & "$$$" & supplyDescription & "$$$" & supplyPart & "$$$" & supplyExtra & "$$$" & supplyKind & "$$$" & level & "$$$" & supplyColor)
                End If

                If level.Equals(-100) Then
                    SaveSupplyLevel(_deviceName, _deviceSerial, dateText, protocolText, interfaceType, model, supplyKind, supplyColor, supplyDescription, counterValue, supplyPart, level)

                    _detailLines.Add(_deviceName & "$$$" & _deviceSerial & "$$$" & timeStamp & "$$$" & model & "$$$" & counterValue & "$$$" & supplyDescription & "$$$" & supplyPart & "$$$" & supplyExtra & "$$$" & supplyKind & "$$$" & level & "$$$" & supplyColor)
                End If

                ' TONERS
                ' MAGENTA
                supplyDescription = packet.Pdu.VbList(18).Value.ToString
                ' Magenta pairs capacity index 18 with level index 22.
                supplyPart = String.Empty
                supplyExtra = String.Empty
                supplyKind = _dh.Toner
                level = packet.Pdu.VbList(22).Value.ToString
                supplyColor = _dh.Color_Magenta

                If level > 0 Then
                    SaveSupplyLevel(_deviceName, _deviceSerial, dateText, protocolText, interfaceType, model, supplyKind, supplyColor, supplyDescription, counterValue, supplyPart, level)

                    _detailLines.Add(_deviceName & "$$$" & _deviceSerial & "$$$" & timeStamp & "$$$" & model & "$$$" & counterValue & "$$$" & supplyDescription & "$$$" & supplyPart & "$$$" & supplyExtra & "$$$" & supplyKind & "$$$" & level & "$$$" & supplyColor)
                End If

                If level.Equals(-100) Then
                    SaveSupplyLevel(_deviceName, _deviceSerial, dateText, protocolText, interfaceType, model, supplyKind, supplyColor, supplyDescription, counterValue, supplyPart, level)

                    _detailLines.Add(_deviceName & "$$$" & _deviceSerial & "$$$" & timeStamp & "$$$" & model & "$$$" & counterValue & "$$$" & supplyDescription & "$$$" & supplyPart & "$$$" & supplyExtra & "$$$" & supplyKind & "$$$" & level & "$$$" & supplyColor)
                End If


                ' TONERS
                ' YELLOW
                supplyDescription = packet.Pdu.VbList(19).Value.ToString
                ' Yellow pairs capacity index 19 with level index 23.
                supplyPart = String.Empty
                supplyExtra = String.Empty
                supplyKind = _dh.Toner
                level = packet.Pdu.VbList(23).Value.ToString
                supplyColor = _dh.Color_Yellow

                If level > 0 Then
                    SaveSupplyLevel(_deviceName, _deviceSerial, dateText, protocolText, interfaceType, model, supplyKind, supplyColor, supplyDescription, counterValue, supplyPart, level)

                    _detailLines.Add(_deviceName & "$$$" & _deviceSerial & "$$$" & timeStamp & "$$$" & model & "$$$" & counterValue & "$$$" & supplyDescription & "$$$" & supplyPart & "$$$" & supplyExtra & "$$$" & supplyKind & "$$$" & level & "$$$" & supplyColor)
                End If

                If level.Equals(-100) Then
                    SaveSupplyLevel(_deviceName, _deviceSerial, dateText, protocolText, interfaceType, model, supplyKind, supplyColor, supplyDescription, counterValue, supplyPart, level)

                    _detailLines.Add(_deviceName & "$$$" & _deviceSerial & "$$$" & timeStamp & "$$$" & model & "$$$" & counterValue & "$$$" & supplyDescription & "$$$" & supplyPart & "$$$" & supplyExtra & "$$$" & supplyKind & "$$$" & level & "$$$" & supplyColor)
                End If

                ' TONERS
                ' BLACK
                supplyDescription = packet.Pdu.VbList(20).Value.ToString
                ' Black pairs capacity index 20 with level index 24. It passes pageCount where the
                ' other colours pass counterValue, and both are 0 here.
                supplyPart = String.Empty
                supplyExtra = String.Empty
                supplyKind = _dh.Toner
                level = packet.Pdu.VbList(24).Value.ToString
                supplyColor = _dh.Color_Black

                If level > 0 Then
                    SaveSupplyLevel(_deviceName, _deviceSerial, dateText, protocolText, interfaceType, model, supplyKind, supplyColor, supplyDescription, pageCount, supplyPart, level)

                    _detailLines.Add(_deviceName & "$$$" & _deviceSerial & "$$$" & timeStamp & "$$$" & model & "$$$" & pageCount & "$$$" & supplyDescription & "$$$" & supplyPart & "$$$" & supplyExtra & "$$$" & supplyKind & "$$$" & level & "$$$" & supplyColor)
                End If

                If level.Equals(-100) Then
                    SaveSupplyLevel(_deviceName, _deviceSerial, dateText, protocolText, interfaceType, model, supplyKind, supplyColor, supplyDescription, pageCount, supplyPart, level)

                    _detailLines.Add(_deviceName & "$$$" & _deviceSerial & "$$$" & timeStamp & "$$$" & model & "$$$" & pageCount & "$$$" & supplyDescription & "$$$" & supplyPart & "$$$" & supplyExtra & "$$$" & supplyKind & "$$$" & level & "$$$" & supplyColor)
                End If


            Catch ex As Exception
                ' Blank lines frame each log entry so that entries stay separate in the log.
                _errorLog.Add("")
                ' "HH" is the 24-hour hour, so 01:05 and 13:05 stay apart.
                _errorLog.Add(Format(System.DateTime.Now, "dd/MM/yyyy:HH:mm:ss") + " -  Error Create_Resume_SNMP_Printer ")
                _errorLog.Add(Format(System.DateTime.Now, "dd/MM/yyyy:HH:mm:ss") + " -  Error: " + hostAddress)
                _errorLog.Add(Format(System.DateTime.Now, "dd/MM/yyyy:HH:mm:ss") + " -  Error: " + ex.Message)
                _errorLog.Add("")

                ' The log is flushed here and execution continues with alert gathering.
                GravaLogError()
            End Try

            'Se existir algum problema no equipamento
            Alertas = GetDeviceAlerts(hostAddress, community, versionText)
            ' These calls run even when the toner block failed, and they receive the pageCount
            ' fixed at 0 above.
            Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, versionText, model, _deviceName, _deviceSerial, pageCount)

            ' A failure in WriteXMLData skips SaveInventoryReport, because both calls share this
            ' Try.
            Try
                'Dados recolhidos do Hardware
                WriteXMLData(hostAddress, community, versionText, interfaceType, protocolText, model, timeStamp)

                'Escrever dados HTML
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, interfaceType, protocolText, model, deviceDetails, deviceInfo, printMode, hexValue1, hexValue2, hostAddress, ethernetProtocol, usbProtocolOid, ethernetProtocolOid)
            Catch ex As Exception
                ' Unlike the other two entries, this one does not record the host address.
                _errorLog.Add("")
                _errorLog.Add(Format(System.DateTime.Now, "dd/MM/yyyy:HH:mm:ss") + " -  Error WriteXMLData ")
                _errorLog.Add(Format(System.DateTime.Now, "dd/MM/yyyy:HH:mm:ss") + " -  Error: " + ex.Message)
                _errorLog.Add("")

                GravaLogError()
            End Try

        Catch ex As SnmpException

            ' This Catch covers the request itself and any SnmpException escaping the later steps.
            _errorLog.Add("")
            _errorLog.Add(Format(System.DateTime.Now, "dd/MM/yyyy:HH:mm:ss") + " -  Error SNMP_Printer_Get ")
            _errorLog.Add(Format(System.DateTime.Now, "dd/MM/yyyy:HH:mm:ss") + " -  Error: " + hostAddress)
            _errorLog.Add(Format(System.DateTime.Now, "dd/MM/yyyy:HH:mm:ss") + " -  Error: " + ex.Message)
            _errorLog.Add("")

            ' After the log is flushed the method returns normally, so the caller cannot tell that
            ' the poll failed.
            GravaLogError()

        End Try

    End Sub

#End Region

End Class
