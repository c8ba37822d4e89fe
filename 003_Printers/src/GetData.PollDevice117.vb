' Polls one printer and records what it finds. An SNMP Get reads six identity values from the
' agent. HTTP requests built from the IP address then read page counters and supply levels. The
' results go into the shared _reportLines and _detailLines lists and are passed to the supply,
' XML, inventory and alert routines. The counter stage, the toner stage and the final save stage
' each have their own Try, so a failure in one writes a framed entry to _errorLog, calls
' GravaLogError and lets the later steps run.
Imports SnmpSharpNet
Imports TorneRo.Resources.Library

Partial Public Class GetData

    Private Sub PollDevice117(ByVal Ip_Address As String, ByVal Comunity As String, ByVal Snmp_Version As String, ByVal PingOn As Boolean)
        ' Declared outside every Try so the counter stage's value reaches the detail line,
        ' SaveSupplyLevel and the event call; it stays 0 if the counter stage fails before
        ' assigning it.
        Dim Print_Contador As Integer
        Try
            Dim response As Object

            Dim SNMPSecurityLevel As String
            Dim SNMPContextName As String

            ' The community text is wrapped as an OctetString because AgentParameters takes it in
            ' that form for the request.
            Dim ocCommunity As New OctetString(Comunity)

            '--------------------------------SET AGENT PARAMETERS-----------------------------------------------------------
            Dim aparam As SnmpSharpNet.AgentParameters
            aparam = New SnmpSharpNet.AgentParameters(ocCommunity)

            ' Security level and context name come from resources, not from the agent, and are
            ' only passed through to SaveInventoryReport.
            SNMPSecurityLevel = ResourceStrings.GetString(82443000)
            SNMPContextName = ResourceStrings.GetString(82437233)

            ' Taken once so every report line, detail line and saved record of this poll carries
            ' the same timestamp; Print_Download_Stamp uses a resource-defined format and goes
            ' only to SaveSupplyLevel.
            Dim Print_Download_Date As String = Format(Date.Now, "dd/MM/yyyy HH:mm:ss")
            Dim Print_Download_Stamp As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Lines left from a previous poll are discarded here, so after this call the lists
            ' hold only this device's lines.
            _reportLines.Clear()
            _detailLines.Clear()

            Dim SNMPVersionName As String
            '--------------------------------SET AGENT PARAMETERS----------Fim-------------------------------------------

            SNMPVersionName = Snmp_Version.ToUpper.Trim

            ' The version text is trimmed and upper-cased first, so " v2 " selects V2; any other
            ' value matches no case and leaves the AgentParameters default version.
            Select Case SNMPVersionName
                Case "V1"
                    aparam.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet()
                Case "V2"
                    aparam.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet()
                Case "V3"
                    aparam.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet()
            End Select

            Dim ByTarget As New SnmpSharpNet.IpAddress(Ip_Address)
            ' constructor
            Dim ocTarget As New UdpTarget(CType(ByTarget, System.Net.IPAddress), 161, 2000, 1)

            ' SNMP packet
            Dim snmpPdu As Pdu
            ' constructor
            snmpPdu = New Pdu(PduType.[Get])

            ' The order of these six adds fixes the VbList indexes read after the request: index 0
            ' feeds SNMPParametersFunction, 1 to 3 the compose values, 4 the serial number and 5
            ' Print_Erp.
            snmpPdu.VbList.Add(ResourceStrings.GetString(82412720))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82391976))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82439209))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82436139))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82368311))
            snmpPdu.VbList.Add(ResourceStrings.GetString(82370789))

            ' Make SNMP request
            Try
                ' Finally closes the socket even when Request throws; an SnmpException then goes
                ' to the outer handler and every later stage is skipped.
                response = ocTarget.Request(snmpPdu, aparam)
            Finally
                ocTarget.Close()
            End Try

            'Monta o Valor de Versão
            Dim SNMPParametersFile() As String
            ' Only the first space-separated token, SNMPParametersFile(0), is used on its own
            ' later; for example "ABC 1.2" gives "ABC". The whole string still goes to the XML,
            ' supply and inventory records.
            Dim SNMPParametersFunction As String = response.Pdu.VbList(0).Value.ToString()
            SNMPParametersFile = SNMPParametersFunction.Split(" "c)

            Dim Compose_Value_1 As String = response.Pdu.VbList(1).Value.ToString()
            Dim Compose_Value_2 As String = response.Pdu.VbList(2).Value.ToString()
            Dim Print_Comunity As String = String.Empty
            Dim Compose_Value_3 As String = response.Pdu.VbList(3).Value.ToString()

            ' Five resource-defined values map to five labels; any other reply leaves
            ' Print_Comunity empty.
            Select Case Compose_Value_3
                Case ResourceStrings.GetString(82437027)
                    Print_Comunity = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Print_Comunity = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Print_Comunity = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Print_Comunity = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Print_Comunity = ResourceStrings.GetString(82436943)
            End Select

            ' The value is taken as hex byte text, and each listed byte sequence is removed
            ' wherever it occurs before HexToString converts the rest. Replace runs left to right,
            ' so the sixteen-byte sequence ending "65 34" goes before its fourteen-byte start,
            ' which would otherwise leave "65 34" behind.
            Dim Print_Serial_Number As String = HexToString(response.Pdu.VbList(4).Value.ToString().Replace("64 65 31 2e 2e 3a 33 36 35 35 34 35 32 31 65 34",
                                    String.Empty).Replace("5a 56 2f", String.Empty).Replace("75 75 69 64 3a 78",
                                    String.Empty).Replace("64 65 31 2e 2e 3a 33 36 35 35 34 35 32 31", String.Empty).Replace("64 65 31 2e 2e 3a 33 36 35 35 34 35 32 38 35 62", String.Empty))
            ' Print_Erp is cleaned by the same removal chain as the serial number, but from VbList
            ' index 5.
            Dim Print_Erp As String = HexToString(response.Pdu.VbList(5).Value.ToString().Replace("64 65 31 2e 2e 3a 33 36 35 35 34 35 32 31 65 34",
                                    String.Empty).Replace("5a 56 2f", String.Empty).Replace("75 75 69 64 3a 78",
                                    String.Empty).Replace("64 65 31 2e 2e 3a 33 36 35 35 34 35 32 31", String.Empty).Replace("64 65 31 2e 2e 3a 33 36 35 35 34 35 32 38 35 62", String.Empty))

            ' If the toner stage fails, these stay empty for SaveInventoryReport.
            Dim Print_Info_1 As String = String.Empty
            Dim Print_Info_2 As String = String.Empty

            '--------------------------------------COLETANDO O CONTADOR-----------------------------------------------------
            Try
                ' Obter os arrays de dados
                Dim Print_Counter_Array() As String = Web_Request(ResourceStrings.GetString(82381403) & Ip_Address & ResourceStrings.GetString(82370850), ResourceStrings.GetString(82316418)).Split(Chr(13))

                ' Extrair valores escalares
                Print_Contador = CInt(Print_Counter_Array(1))
                ' The response is split on carriage returns, so index 1 is its second line. CInt
                ' throws on text that is not a number, which ends this stage. Each report line is
                ' device name, device serial, date and serial number, then a resource-defined
                ' label and the value.
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & Print_Download_Date & ";" & Print_Serial_Number & ResourceStrings.GetString(82436922) & Print_Contador)

                ' Indexes 8 and 9 come from the same first response, so only one request is needed
                ' for three values.
                Dim Counter_Item_8 As Integer = CInt(Print_Counter_Array(8))
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & Print_Download_Date & ";" & Print_Serial_Number & ResourceStrings.GetString(82437526) & Counter_Item_8)

                Dim Counter_Item_9 As Integer = CInt(Print_Counter_Array(9))
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & Print_Download_Date & ";" & Print_Serial_Number & ResourceStrings.GetString(82437499) & Counter_Item_9)

                ' Two more requests differ only in their resource-defined parameter, and each is
                ' read at index 3.
                Dim Counter_Array_1() As String = Web_Request(ResourceStrings.GetString(82381403) & Ip_Address & ResourceStrings.GetString(82370850), ResourceStrings.GetString(82316363)).Split(Chr(13))
                Dim Counter_Part_1 As Integer = CInt(Counter_Array_1(3))

                Dim Counter_Array_2() As String = Web_Request(ResourceStrings.GetString(82381403) & Ip_Address & ResourceStrings.GetString(82370850), ResourceStrings.GetString(82316322)).Split(Chr(13))
                Dim Counter_Part_2 As Integer = CInt(Counter_Array_2(3))

                ' The two parts are summed into one line; for example 120 and 30 are written as
                ' 150.
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & Print_Download_Date & ";" & Print_Serial_Number & ResourceStrings.GetString(82437485) & (Counter_Part_1 + Counter_Part_2))

            Catch ex As Exception
                ' Lines already added to _reportLines before a failure stay there; the same
                ' resource line frames the entry before and after.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & ResourceStrings.GetString(82316789))
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " - " & Ip_Address)
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " - " & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            '--------------------------------------COLETANDO O CONTADOR-------------------Fim-----------------------------

            '--------------------------------------COLETANDO O NIVEL DE TONNER---------------------------------------------
            Try
                ' Six requests share one resource-defined path and differ only in parameter; the
                ' two that follow use a second path.
                Dim Print_Toner() As String = Web_Request(ResourceStrings.GetString(82381403) & Ip_Address & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82371891)).Split(Chr(13))
                Dim Print_Capacidade_Total_Toner() As String = Web_Request(ResourceStrings.GetString(82381403) & Ip_Address & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82373894)).Split(Chr(13))
                Dim Print_Unidade_imagem() As String = Web_Request(ResourceStrings.GetString(82381403) & Ip_Address & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82372336)).Split(Chr(13))
                Dim Print_Toner_Const() As String = Web_Request(ResourceStrings.GetString(82381403) & Ip_Address & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82372291)).Split(Chr(13))
                Dim Print_Nivel_Toner() As String = Web_Request(ResourceStrings.GetString(82381403) & Ip_Address & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82373981)).Split(Chr(13))
                Dim Print_Capacidade_Total_Tambor() As String = Web_Request(ResourceStrings.GetString(82381403) & Ip_Address & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82374046)).Split(Chr(13))

                Dim Print_Info_2_Array() As String = Web_Request(ResourceStrings.GetString(82381403) & Ip_Address & ResourceStrings.GetString(82372236), ResourceStrings.GetString(82372192)).Split(Chr(13))
                Dim Print_Info_1_Array() As String = Web_Request(ResourceStrings.GetString(82381403) & Ip_Address & ResourceStrings.GetString(82372236), ResourceStrings.GetString(82372149)).Split(Chr(13))

                ' Only index 1 of each toner response is used. The detail line is added before
                ' SaveSupplyLevel runs, so it stays in the list even if that call throws.
                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & Print_Download_Date & ";" & Print_Serial_Number & ";" & Print_Contador & ";" & Print_Toner(1) & ";" & Print_Capacidade_Total_Toner(1) & ";" & Print_Unidade_imagem(1) & ";" & _dh.Toner & ";" & Print_Nivel_Toner(1) & ";" & _dh.Color_Black)
                ' CInt on the toner level throws for text that is not a number, and the catch
                ' below then takes over.
                SaveSupplyLevel(_deviceName, _deviceSerial, Print_Download_Stamp, SNMPParametersFunction, ResourceStrings.GetString(82433432), Print_Serial_Number, _dh.Toner, _dh.Color_Black, Print_Toner(1), Print_Contador, Print_Capacidade_Total_Toner(1), CInt(Print_Nivel_Toner(1)))

                ' The last element of each split is taken; a response ending in a carriage return
                ' therefore gives an empty string. Both values are set only after SaveSupplyLevel
                ' succeeds, so any earlier failure leaves them empty for SaveInventoryReport.
                Print_Info_1 = Print_Info_1_Array(Print_Info_1_Array.Count() - 1)
                Print_Info_2 = Print_Info_2_Array(Print_Info_2_Array.Count() - 1)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' This entry has no IP address line, unlike the counter stage's entry.
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & ResourceStrings.GetString(82316701))
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " - " & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            '--------------------------------------COLETANDO O NIVEL DE TONNER----------------------------------Fim-------------

            Alertas = GetDeviceAlerts(Ip_Address, Comunity, Snmp_Version)
            ' Both alert calls run whatever the counter and toner stages did, so Print_Contador
            ' can be 0 here.
            Eventos = _deviceEvents.GetDeviceAlerts(Ip_Address, Comunity, Snmp_Version, Print_Serial_Number, _deviceName, _deviceSerial, Print_Contador)

            Try
                ' WriteXMLData runs first, so if it throws, SaveInventoryReport is skipped for
                ' this device.
                WriteXMLData(Ip_Address, Comunity, Snmp_Version, SNMPParametersFile(0), SNMPParametersFunction, Print_Serial_Number, Print_Download_Date)
                SaveInventoryReport(_deviceName, _deviceSerial, Print_Download_Date, SNMPParametersFile(0), SNMPParametersFunction, Print_Serial_Number, Print_Erp, Compose_Value_2, Print_Comunity, Print_Info_1, Print_Info_2, Ip_Address, Compose_Value_1, SNMPSecurityLevel, SNMPContextName)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " - " & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' Only an SnmpException is caught here, and the device's IP address is logged with it.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & ResourceStrings.GetString(82316610))
            _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " - " & Ip_Address)
            _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " - " & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub
End Class
