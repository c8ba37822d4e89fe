' Polls one printer over SNMP with a single Get request, turns the returned values into report and
' detail lines, and hands them to the supply, alert, event, XML and inventory writers.
' PollDevice114 first clears the shared _reportLines and _detailLines buffers, then reads thirteen
' varbinds whose positions in the response follow the order they were added. Failures in the
' supply section and in file writing are logged to _errorLog and flushed with GravaLogError
' without stopping the poll. An SnmpException anywhere in the method ends the whole call with the
' same kind of log entry.
Imports System.Xml
Imports System.Text
Imports System.Net.Mail
Imports System.Text.Encoding
Imports System.Resources
Imports System.Management

Imports SnmpSharpNet

Partial Public Class GetData

    'Eventos


#Region "Serviço HTTP"

    'Funcão responsável por obter o status e contadores das impressoras suportadas
    Private Sub PollDevice114(ByVal address As String, ByVal community As String, ByVal Version As String, ByVal flag As Boolean)
        ' The outer handler catches only SnmpException, so other exceptions raised outside the two
        ' inner Try blocks leave this method to the caller.
        Try
            Const sys_desc As String = "1.3.6.1.2.1.43.5.1.1.16.1"
            Const serial_number As String = "1.3.6.1.2.1.43.5.1.1.17.1"
            Const toner_type As String = "1.3.6.1.2.1.43.11.1.1.6"
            Const stat_OID As String = "1.3.6.1.2.1.25.3.2.1.5.1"

            ' result is declared Object, so result.Pdu and its VbList are reached by late binding,
            ' and the packet created in the Select below is replaced by whatever target.Request
            ' returns.
            Dim result As Object
            Dim pduGet As Pdu
            Dim max_cont As Integer
            Dim Sysdesc, Versao, impmodel, fabricante, tipo_limpeza As String
            Dim Serial_Num As String
            Dim Toner_Curr_Percent As Integer

            'Inicio do Trecho de código que Executa a Coleta das Informacoes Principais via SNMP
            'Obtem os contadores principais
            Dim octet As New OctetString(community)
            ' The caller's community string goes into the request parameters, while
            ' CurrentCommunity and CurrentCommunityV3 below are fixed values passed only to
            ' SaveInventoryReport.
            Dim param As New AgentParameters(octet)
            Dim CurrentCommunity As String = "public"
            Dim CurrentCommunityV3 As String = "privwrite"
            ' dt_coleta stamps the report lines; dt_log holds only the date and goes to
            ' SaveSupplyLevel.
            Dim dt_coleta As String = Format(Date.Now, "dd/MM/yyyy HH:mm:ss")
            Dim dt_log As String = Format(Date.Now, "yyyy-MM-dd")
            ' Both buffers are class-level and shared with other members of GetData, so clearing
            ' them here means each poll leaves only this device's lines in them.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Upper-casing and trimming let input such as " snmpv2c " match, and only these three
            ' names set a version and packet type.
            Dim S As String = Version.ToUpper.Trim
            Select Case S
                Case "SNMPV1"
                    param.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case "SNMPV2C"
                    param.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case "SNMPV3"
                    param.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select

            Dim Agent As New IpAddress(address)
            ' The UdpTarget arguments are port 161, a 2000 ms timeout and one retry.
            Dim target As New UdpTarget(Agent, 161, 2000, 1)
            ' Responses are read back by position, so the order of the Add calls below fixes the
            ' VbList index each value is taken from, and inserting or removing an OID shifts every
            ' later index.
            pduGet = New Pdu(PduType.Get)

            pduGet.VbList.Add(sys_desc) 'Descricao
            pduGet.VbList.Add("1.3.6.1.2.1.1.5.0")  'Nome
            pduGet.VbList.Add(serial_number) 'Numero de serie

            pduGet.VbList.Add("1.3.6.1.2.1.2.2.1.6.1")  'MAC BOBINA 
            pduGet.VbList.Add("1.3.6.1.2.1.2.2.1.6.2")  'MAC WIFI

            pduGet.VbList.Add("1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.2.6.0") 'RAM INSTALADA
            pduGet.VbList.Add("1.3.6.1.4.1.11.2.3.9.4.2.1.1.2.1.2.6.0") 'TAMANHO DISCO INSTALADO
            pduGet.VbList.Add("1.3.6.1.4.1.11.2.3.9.4.2.1.1.2.1.3.6.0") 'ESPACO LIVRE NO DISCO
            pduGet.VbList.Add(stat_OID) 'Status

            pduGet.VbList.Add(toner_type & ".2")  'TipodeToner
            pduGet.VbList.Add(toner_type & ".1")  'TonerLimpeza

            pduGet.VbList.Add("1.3.6.1.2.1.43.11.1.1.8.1.3") 'toner level Black
            pduGet.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.3") 'woner current level black
            ' Close runs in Finally so the UDP socket is released even when Request throws, for
            ' example on a timeout.
            Try
                result = target.Request(pduGet, param)
            Finally
                target.Close()
            End Try

            Sysdesc = CStr(result.Pdu.VbList(0).Value.ToString)
            fabricante = ResourceStrings.GetString(82433432)
            Dim nome_equip As String = result.Pdu.VbList(1).Value.ToString
            Dim num_serie As String = result.Pdu.VbList(2).Value.ToString
            Serial_Num = HexToString(result.Pdu.VbList(4).Value.ToString.Replace("00:00:", String.Empty).Replace(" [Hex-STRING]", String.Empty).Replace("[Hex-STRING]", String.Empty).Replace("[HEX]", String.Empty).Replace("00:00::00:", String.Empty))
            Dim memoria As String = result.Pdu.VbList(5).Value.ToString
            Dim disco As String = HexToString(result.Pdu.VbList(6).Value.ToString.Replace("00:00:", String.Empty).Replace(" [Hex-STRING]", String.Empty).Replace("[Hex-STRING]", String.Empty).Replace("[HEX]", String.Empty).Replace("00:00::00:", String.Empty))
            Dim espacolivre As String = HexToString(result.Pdu.VbList(7).Value.ToString.Replace("00:00:", String.Empty).Replace(" [Hex-STRING]", String.Empty).Replace("[Hex-STRING]", String.Empty).Replace("[HEX]", String.Empty).Replace("00:00::00:", String.Empty))
            ' max_cont is parsed from index 8 with CInt outside the inner Try, so a non-numeric
            ' reply is not caught by the SnmpException handler and propagates to the caller.
            max_cont = CInt(result.Pdu.VbList(8).Value.ToString)

            'os toners aparecem em forma de texto possuindo cor e abreviacao
            Dim tipo_toner As String = String.Empty
            ' Any value not listed leaves tipo_toner empty, and that empty string reaches
            ' SaveInventoryReport unchanged.
            Dim Toner As String = (result.Pdu.VbList(9).Value.ToString)
            Select Case Toner
                Case "1"
                    tipo_toner = "Black"
                Case "2"
                    tipo_toner = "Cyan"
                Case "3"
                    tipo_toner = "Magenta"
                Case "4"
                    tipo_toner = "Yellow"
                Case ResourceStrings.GetString(82436995)
                    tipo_toner = ResourceStrings.GetString(82436943)
            End Select

            'Adiciona a descricao da impressora no arraylist
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & dt_coleta & ";" & Serial_Num & ResourceStrings.GetString(82436922) & max_cont)

            Try
                Versao = "SV.20_69-2-1-90-19-  - -1    A0"
                impmodel = result.Pdu.VbList(9).Value.ToString
                tipo_limpeza = result.Pdu.VbList(10).Value.ToString
                ' Index 12 is divided by index 11 as Doubles, scaled by 100 and rounded by CInt,
                ' so 3000 of 6000 gives 50 and 1 of 3 gives 33.33, stored as 33. A zero at index
                ' 11 yields Infinity, CInt throws OverflowException, and the Catch below logs it
                ' before either branch runs.
                Toner_Curr_Percent = CInt(CInt(result.Pdu.VbList(12).Value.ToString) / CInt(result.Pdu.VbList(11).Value.ToString) * 100)

                ' A negative reading is saved and printed as the raw value instead of the computed
                ' percentage, and otherwise both branches send the same fields.
                If CInt(result.Pdu.VbList(12).Value.ToString) < 0 Then
                    Call SaveSupplyLevel(_deviceName, _deviceSerial, dt_log, Sysdesc, ResourceStrings.GetString(82433432), Serial_Num, _dh.Toner, _dh.Color_Black, Versao, max_cont, impmodel, CInt(result.Pdu.VbList(12).Value.ToString))
                    _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & dt_coleta & ";" & Serial_Num & ";" & max_cont & ";" & Versao & ";" & impmodel & ";" & tipo_limpeza & ResourceStrings.GetString(82437433) & CInt(result.Pdu.VbList(12).Value.ToString) & ResourceStrings.GetString(82436911))
                Else
                    Call SaveSupplyLevel(_deviceName, _deviceSerial, dt_log, Sysdesc, ResourceStrings.GetString(82433432), Serial_Num, _dh.Toner, _dh.Color_Black, Versao, max_cont, impmodel, Toner_Curr_Percent)
                    _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & dt_coleta & ";" & Serial_Num & ";" & max_cont & ";" & Versao & ";" & impmodel & ";" & tipo_limpeza & ResourceStrings.GetString(82437433) & Toner_Curr_Percent & ResourceStrings.GetString(82436911))
                End If

            Catch ex As Exception
                ' After logging and flushing, execution continues to the alert, event and file
                ' steps, so one bad supply reading does not stop the rest of the poll.
                _errorLog.Add("-----------------------------------------------------------------")
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " Erro ao coletar Informações Principais!")
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & ResourceStrings.GetString(82413964) & address)
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add("-----------------------------------------------------------------")
                GravaLogError()
            End Try

            'Obter dados de alerta das impressoras
            Alertas = GetDeviceAlerts(address, community, Version)

            'obter dados de evento das impressoras
            Eventos = _deviceEvents.GetDeviceAlerts(address, community, Version, Serial_Num, _deviceName, _deviceSerial, max_cont)

            ' Alerts and events have already been collected here whether or not the supply section
            ' failed. WriteXMLData runs first, so if it throws, SaveInventoryReport is skipped for
            ' this device because both share this Try.
            Try
                Call WriteXMLData(address, community, Version, fabricante, Sysdesc, Serial_Num, dt_coleta)
                Call SaveInventoryReport(_deviceName, _deviceSerial, dt_coleta, fabricante, Sysdesc, Serial_Num, memoria, num_serie, tipo_toner, espacolivre, disco, address, nome_equip, CurrentCommunity, CurrentCommunityV3)
            Catch ex As Exception
                _errorLog.Add("-----------------------------------------------------------------")
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " Erro de Gravacao dos Arquivos XML")
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & ResourceStrings.GetString(82413964) & address)
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add("-----------------------------------------------------------------")
                GravaLogError()
            End Try
        Catch ex As SnmpException
            ' This handler writes the same log layout as the inner handlers: a separator, a
            ' message, the address, the exception text and another separator, after which
            ' GravaLogError writes the entries out.
            _errorLog.Add("-----------------------------------------------------------------")
            _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " Erro de Coleta")
            _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & ResourceStrings.GetString(82413964) & address)
            _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add("-----------------------------------------------------------------")
            GravaLogError()
        End Try
    End Sub

#End Region

End Class
