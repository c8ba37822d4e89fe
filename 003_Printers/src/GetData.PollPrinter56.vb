' Polls network printers over SNMP and turns the replies into inventory, counter and supply rows
' for the rest of GetData. Each routine opens a UdpTarget on port 161, sends one Get request and
' maps the printer-status value to a labelled text. Both routines rebuild the shared _reportLines
' buffer. Results then go through WriteXMLData and SaveInventoryReport, and the counter routine
' also calls HP_TonerOnly_Black_SNMP. SNMP errors and later save errors are queued in _errorLog
' and written out by GravaLogError.
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Sends one Get request with ten OIDs and reads every value back by its position in the
    ''' response. It writes a report line, a supply line with a percentage, and then the inventory
    ''' and XML records.
    ''' </summary>
    Private Sub PollPrinter56(ByVal strIP As String, ByVal Community As String, ByVal SNMP_Version As String, ByVal Power_On As Boolean)

        Try

            Dim result As Pdu
            Dim responsePacket As Object
            Dim myParam As AgentParameters
            Dim PrinterStatus As String
            Dim Data_Leitura As String
            Dim Hora_Leitura As String
            Dim Total_Porcento As Integer
            Dim Printer_Description As String
            Dim Printer_Name As String
            Dim Contador_Real_01 As Integer
            Dim Consumivel_Uso As String
            Dim Consumivel_Max As Integer
            Dim Consumivel_Remain As Integer

            'Parameters for SNMP Access
            Dim comm As New OctetString(Community)
            ' The community string travels in the AgentParameters; the SNMP version is chosen in
            ' the Select below.
            myParam = New AgentParameters(comm)

            Dim str_Contexto As String = ResourceStrings.GetString(82439336)
            Dim str_Obs As String = "Rotina de Coleta dos Dados."

            ' Date and time are read once, so every row written by this call carries the same
            ' timestamp.
            Data_Leitura = Format(DateTime.Now, gc_FormatoData)
            Hora_Leitura = Format(DateTime.Now, gc_FormatoHora)

            ' Emptied on each poll so the report lines describe only this device; _detailLines is
            ' appended to without being cleared here.
            _reportLines.Clear()

            ' The version text is trimmed and upper-cased before it is compared with the
            ' constants. The packet made here is replaced by whatever target.Request returns.
            Select Case SNMP_Version.ToUpper.Trim

                Case gc_SNMP_V1

                    myParam.Version = SnmpVersion.Ver1
                    responsePacket = New SnmpV1Packet

                Case gc_SNMP_V2

                    myParam.Version = SnmpVersion.Ver2
                    responsePacket = New SnmpV2Packet

                Case gc_SNMP_V3

                    myParam.Version = SnmpVersion.Ver3
                    responsePacket = New SnmpV3Packet

            End Select

            Dim IpAddr As IpAddress = New IpAddress(strIP)
            ' Per the SnmpSharpNet constructor: port 161, a 2000 ms timeout and one retry.
            Dim target As UdpTarget = New UdpTarget(IpAddr, 161, 2000, 1)

            result = New Pdu(PduType.Get)

            ' Responses are read by index in the order of these Add calls: 0 sysDescr, 1
            ' hrDeviceDescr for device 1, 2 sysContact, 3 sysLocation, then 4 to 9 for the
            ' resource OIDs in the order listed.
            result.VbList.Add(".1.3.6.1.2.1.1.1.0") 'Printer Name
            result.VbList.Add(".1.3.6.1.2.1.25.3.2.1.3.1") 'Printer Name
            result.VbList.Add(".1.3.6.1.2.1.1.4.0")  'Contact
            result.VbList.Add(".1.3.6.1.2.1.1.6.0")  'Location
            result.VbList.Add(ResourceStrings.GetString(82442456))
            result.VbList.Add(ResourceStrings.GetString(82370678))
            result.VbList.Add(ResourceStrings.GetString(82442432))
            result.VbList.Add(ResourceStrings.GetString(82442369))
            result.VbList.Add(ResourceStrings.GetString(82442339))
            result.VbList.Add(ResourceStrings.GetString(82442309))

            Try
                ' The Finally block closes the UDP socket even when Request throws, and the
                ' SnmpException still reaches the outer handler.
                responsePacket = target.Request(result, myParam)
            Finally
                target.Close()
            End Try

            PrinterStatus = String.Empty
            ' Index 6 is the seventh OID added. A reply of "3" becomes "3.IN_WARNING", and a value
            ' that matches no case leaves PrinterStatus empty.
            Select Case responsePacket.Pdu.VbList(6).Value.ToString

                Case "1" : PrinterStatus = "1.NOT READY"

                Case "2" : PrinterStatus = "2.READY"

                Case "3" : PrinterStatus = "3.IN_WARNING"

                Case "4" : PrinterStatus = "4.DOWN"

                Case ResourceStrings.GetString(82436995) : PrinterStatus = ResourceStrings.GetString(82436943)

            End Select

            Printer_Description = responsePacket.Pdu.VbList(0).Value.ToString
            Printer_Name = responsePacket.Pdu.VbList(1).Value.ToString
            ' CInt throws on a non-numeric counter. Only SnmpException is caught by the outer
            ' handler, so that error propagates to the caller.
            Contador_Real_01 = CInt(responsePacket.Pdu.VbList(5).Value.ToString)

            ' Fields are joined with the "','" separator. The counter text is taken straight from
            ' index 5 rather than from the converted integer.
            _reportLines.Add(_deviceName & "','" & _deviceSerial & "','" & Data_Leitura & "','" & responsePacket.Pdu.VbList(1).Value.ToString & ResourceStrings.GetString(82436922) & responsePacket.Pdu.VbList(5).Value.ToString)

            Try

                ' Indices 7, 8 and 9 hold the consumable's description, its maximum and its
                ' remaining level.
                Consumivel_Uso = responsePacket.Pdu.VbList(7).Value.ToString
                Consumivel_Max = CInt(responsePacket.Pdu.VbList(8).Value.ToString)
                Consumivel_Remain = CInt(responsePacket.Pdu.VbList(9).Value.ToString)

                Total_Porcento = 0
                ' The percentage is computed only when both values are positive; otherwise it
                ' stays 0. For example, 1750 of 7000 gives 25. CInt rounds to even, so 5 of 200
                ' gives 2.5, which becomes 2.
                If (Consumivel_Max > 0) And (Consumivel_Remain > 0) Then Total_Porcento = CInt(Consumivel_Remain / Consumivel_Max * 100)

                _detailLines.Add(_deviceName & "','" & _deviceSerial & "','" & Hora_Leitura & "','" & Printer_Name & "','" & Contador_Real_01 & "','" & Consumivel_Uso & ResourceStrings.GetString(82370627) & _dh.Toner & "','" & Total_Porcento & "','" & _dh.Color_Black)

                Call SaveSupplyLevel(_deviceName, _deviceSerial, Hora_Leitura, Printer_Description, "SNMP_V2", Printer_Name, _dh.Toner, _dh.Color_Black, Consumivel_Uso, Contador_Real_01, gc_Percent, Total_Porcento)

            Catch ex As Exception

                ' A failure reading or saving the supply data is only traced here, so the
                ' inventory write below still runs.
                Call _logger.TraceLog(Printer_Description & " - " & Printer_Name, "Erro na Coleta dos Dados" & ex.Message)

            End Try

            Try

                ' WriteXMLData runs first, and if it throws, SaveInventoryReport is skipped.
                ' Contact, the index-4 value, status and location are passed in that order.
                Call WriteXMLData(strIP, Community, SNMP_Version, "SNMP_V2", responsePacket.Pdu.VbList(0).Value.ToString, responsePacket.Pdu.VbList(1).Value.ToString, Data_Leitura)
                Call SaveInventoryReport(_deviceName, _deviceSerial, Data_Leitura, "SNMP_V2", responsePacket.Pdu.VbList(0).Value.ToString, responsePacket.Pdu.VbList(1).Value.ToString, responsePacket.Pdu.VbList(2).Value.ToString, responsePacket.Pdu.VbList(4).Value.ToString, PrinterStatus, String.Empty, String.Empty, strIP, responsePacket.Pdu.VbList(3).Value.ToString, str_Contexto, str_Obs)

            Catch ex As Exception

                ' The error block is framed by str_MsgLine separator lines and flushed by
                ' GravaLogError.
                _errorLog.Add(str_MsgLine)
                _errorLog.Add(Format(DateTime.Now, gc_FormatoData) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, gc_FormatoData) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(str_MsgLine)

                Call GravaLogError()

            End Try

        Catch ex As SnmpException

            'Verifica Equipamentos com acesso SNMP Desabilitado
            _errorLog.Add(str_MsgLine)
            _errorLog.Add(Format(DateTime.Now, gc_FormatoData) & " - Favor Verificar se o Acesso SNMP está Habilitado")
            _errorLog.Add(Format(DateTime.Now, gc_FormatoData) & ResourceStrings.GetString(82413964) & strIP)
            _errorLog.Add(Format(DateTime.Now, gc_FormatoData) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(str_MsgLine)

            Call GravaLogError()

        End Try

    End Sub

    ''' <summary>
    ''' Sends a batch Get, then reads each value through its own QueryValueText or QueryValueInt
    ''' request. It writes two counter report lines, may swap in another name OID for some devices,
    ''' and hands off to the black-toner routine and the inventory writers.
    ''' </summary>
    Private Sub PollPrinterCounters4(ByVal strIP As String, ByVal Community As String, ByVal SNMP_Version As String, ByVal Power_On As Boolean)

        Try

            Dim result As Pdu
            Dim responsePacket As SnmpPacket
            Dim myParam As AgentParameters
            Dim PrinterStatus As String
            Dim Data_Leitura As String
            Dim Hora_Leitura As String
            Dim Printer_Description As String
            Dim Printer_Name As String
            Dim Protocolo As String
            Dim Contador_Real_01 As Integer
            Dim Contador_Real_02 As Integer
            Dim strContact As String
            Dim strExtra1 As String
            Dim strExtra2 As String

            'Parameters for SNMP Access
            Dim comm As New OctetString(Community)
            myParam = New AgentParameters(comm)

            Dim str_Contexto As String = ResourceStrings.GetString(82439336)
            Dim str_Obs As String = "Rotina de Coleta dos Dados."

            Data_Leitura = Format(DateTime.Now, gc_FormatoData)
            Hora_Leitura = Format(DateTime.Now, gc_FormatoHora)

            _reportLines.Clear()

            Select Case SNMP_Version.ToUpper.Trim

                Case gc_SNMP_V1

                    myParam.Version = SnmpVersion.Ver1
                    responsePacket = New SnmpV1Packet

                Case gc_SNMP_V2

                    myParam.Version = SnmpVersion.Ver2
                    responsePacket = New SnmpV2Packet

                Case gc_SNMP_V3

                    myParam.Version = SnmpVersion.Ver3
                    responsePacket = New SnmpV3Packet

            End Select

            Dim IpAddr As IpAddress = New IpAddress(strIP)
            Dim target As UdpTarget = New UdpTarget(IpAddr, 161, 2000, 1)

            result = New Pdu(PduType.Get)

            ' The first OID here is also queried below for Printer_Description, and the last two
            ' entries are sysContact and hrDeviceDescr.
            result.VbList.Add(ResourceStrings.GetString(82412720))
            result.VbList.Add(ResourceStrings.GetString(82391976))
            result.VbList.Add(ResourceStrings.GetString(82439209))
            result.VbList.Add(ResourceStrings.GetString(82436139))
            result.VbList.Add(ResourceStrings.GetString(82370581))
            result.VbList.Add(ResourceStrings.GetString(82371058))
            result.VbList.Add(ResourceStrings.GetString(82372839))
            result.VbList.Add(ResourceStrings.GetString(82372749))
            result.VbList.Add(".1.3.6.1.2.1.25.3.2.1.3.1") 'Printer Name
            result.VbList.Add(".1.3.6.1.2.1.1.4.0")  'Contact

            Try
                ' The response is not indexed later in this method; every value used below comes
                ' from a separate query.
                responsePacket = target.Request(result, myParam)
            Finally
                target.Close()
            End Try

            ' Each QueryValueText call is a further round trip to the same device, using the same
            ' community and version.
            Printer_Description = QueryValueText(strIP, Community, SNMP_Version, ResourceStrings.GetString(82412720))
            Protocolo = "SNMP_V2"
            Dim strLocation As String = QueryValueText(strIP, Community, SNMP_Version, ".1.3.6.1.2.1.1.6.0")
            Dim strDeviceInfo As String = QueryValueText(strIP, Community, SNMP_Version, ResourceStrings.GetString(82442456))

            PrinterStatus = String.Empty
            ' Uses the same status key and mapping as PollPrinter56, so unmatched replies leave
            ' the status empty.
            Select Case QueryValueText(strIP, Community, SNMP_Version, ResourceStrings.GetString(82442432))

                Case "1" : PrinterStatus = "1.NOT READY"

                Case "2" : PrinterStatus = "2.READY"

                Case "3" : PrinterStatus = "3.IN_WARNING"

                Case "4" : PrinterStatus = "4.DOWN"

                Case ResourceStrings.GetString(82436995) : PrinterStatus = ResourceStrings.GetString(82436943)

            End Select

            ' Removes every occurrence of a resource-defined substring from the hrDeviceDescr
            ' text.
            Printer_Name = QueryValueText(strIP, Community, SNMP_Version, ".1.3.6.1.2.1.25.3.2.1.3.1").Replace(ResourceStrings.GetString(82412121), String.Empty)

            ' For one specific serial value, the name is taken from an alternative OID instead,
            ' without the substring removal.
            If _deviceSerial.Equals(ResourceStrings.GetString(82393276)) Then
                Printer_Name = QueryValueText(strIP, Community, SNMP_Version, ResourceStrings.GetString(82390088))
            End If

            strContact = QueryValueText(strIP, Community, SNMP_Version, ".1.3.6.1.2.1.1.4.0").Replace(ResourceStrings.GetString(82412121), String.Empty)
            strExtra2 = QueryValueText(strIP, Community, SNMP_Version, ResourceStrings.GetString(82371058))
            strExtra1 = QueryValueText(strIP, Community, SNMP_Version, ResourceStrings.GetString(82370581))
            ' The two counters feed the two report lines below. Only Contador_Real_01 is passed on
            ' to the toner routine.
            Contador_Real_01 = QueryValueInt(strIP, Community, SNMP_Version, ResourceStrings.GetString(82372839))
            Contador_Real_02 = QueryValueInt(strIP, Community, SNMP_Version, ResourceStrings.GetString(82372749))

            ' These lines use the name as it stands now. The device-name overrides below change
            ' only what HP_TonerOnly_Black_SNMP, WriteXMLData and SaveInventoryReport receive.
            _reportLines.Add(_deviceName & "','" & _deviceSerial & "','" & Data_Leitura & "','" & Printer_Name & ResourceStrings.GetString(82436922) & Contador_Real_01)
            _reportLines.Add(_deviceName & "','" & _deviceSerial & "','" & Data_Leitura & "','" & Printer_Name & ResourceStrings.GetString(82390642) & Contador_Real_02)

            ' The name comparison upper-cases _deviceName, so it matches regardless of case. Both
            ' overrides read the same alternative OID with the substring removed.
            If _deviceName.ToUpper.Equals(ResourceStrings.GetString(82382441)) Then
                Printer_Name = QueryValueText(strIP, Community, SNMP_Version, ResourceStrings.GetString(82390088)).Replace(ResourceStrings.GetString(82412121), String.Empty)
            End If

            If _deviceName.ToUpper.Equals(ResourceStrings.GetString(82368003)) Then
                Printer_Name = QueryValueText(strIP, Community, SNMP_Version, ResourceStrings.GetString(82390088)).Replace(ResourceStrings.GetString(82412121), String.Empty)
            End If

            ' The final argument is passed as 0.
            Call HP_TonerOnly_Black_SNMP(strIP, Community, SNMP_Version, _deviceName, _deviceSerial, Printer_Description, Printer_Name, Contador_Real_01, 0)

            Try

                ' As in PollPrinter56, an exception in WriteXMLData skips SaveInventoryReport and
                ' is recorded through _errorLog.
                Call WriteXMLData(strIP, Community, SNMP_Version, Protocolo, Printer_Description, Printer_Name, Data_Leitura)
                Call SaveInventoryReport(_deviceName, _deviceSerial, Data_Leitura, Protocolo, Printer_Description, Printer_Name, strContact, strDeviceInfo, PrinterStatus, strExtra1, strExtra2, strIP, strLocation, str_Contexto, str_Obs)

            Catch ex As Exception

                _errorLog.Add(str_MsgLine)
                _errorLog.Add(Format(DateTime.Now, gc_FormatoData) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, gc_FormatoData) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(str_MsgLine)

                Call GravaLogError()

            End Try

        Catch ex As SnmpException

            ' Logs the device IP and the exception message between separator lines, then flushes
            ' the log with GravaLogError.
            _errorLog.Add(str_MsgLine)
            _errorLog.Add(Format(DateTime.Now, gc_FormatoData) & ResourceStrings.GetString(82391955))
            _errorLog.Add(Format(DateTime.Now, gc_FormatoData) & ResourceStrings.GetString(82413964) & strIP)
            _errorLog.Add(Format(DateTime.Now, gc_FormatoData) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(str_MsgLine)

            Call GravaLogError()

        End Try

    End Sub

End Class
