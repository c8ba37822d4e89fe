' Polls one printer with a single SNMP Get of sixteen OIDs and turns the reply into page-count
' report lines, a detail line, a supply-level record, alerts, events and an inventory record. The
' version text chooses both the agent version and the packet type. The Get goes to UDP port 161.
' Reply values are read by position, so the order in which OIDs are added fixes the index each
' value is read from. _reportLines and _detailLines are refilled on each call, while _errorLog
' gathers message blocks, each followed by GravaLogError. Inner Try blocks keep a failure in one
' later step from stopping the rest, and the outer handler catches only SnmpException.
Imports SnmpSharpNet

Partial Public Class GetData

#Region "getInfo"

    ''' <summary>
    ''' Snmp_Version is upper-cased and trimmed before matching, so surrounding spaces and letter
    ''' case do not affect which case is chosen.
    ''' </summary>
    Private Sub PollDevice103(ByVal IP_Address As String, ByVal Community As String, ByVal Snmp_Version As String, ByVal debug As Boolean)

        'Criacao dos objetos principais
        Try
            ' Declared as Object so it can hold any of the three packet types and then the Request
            ' result, whose Pdu member is resolved at run time. If no version case matches, it
            ' stays Nothing until Request assigns it, and agpParams keeps whatever version its
            ' constructor set.
            Dim pkSnmp As Object

            ' Definição da string de comunidade SNMP
            Dim OctetStringCommunity As New OctetString(Community)

            ' Define a versão da community a ser utilizada e envia o octetstring do passo anterior
            Dim agpParams As New AgentParameters(OctetStringCommunity)

            ' These two values are never added to the request; they are only passed on to
            ' SaveInventoryReport at the end.
            Dim strOID1 As String = ResourceStrings.GetString(82439336)
            Dim strOID2 As String = ResourceStrings.GetString(82437233)

            'Monta DateTime
            Dim CoverDateTime As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' CoverDateTime goes into the report, detail and CSV lines, while EventDateTime is
            ' only passed to SaveSupplyLevel. Each comes from its own DateTime.Now call.
            Dim EventDateTime As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Limpa coleções para receber novos valores
            _reportLines.Clear()
            ' _errorLog is not cleared here, so its entries build up across polls while the two
            ' line collections start empty on each call.
            _detailLines.Clear()

            ' Definição da versão do protocolo SNMP
            Select Case Snmp_Version.ToUpper.Trim
                ' The cases are checked in order, and the first match sets both the agent version
                ' and the packet object.
                Case ResourceStrings.GetString(82414588)
                    agpParams.Version = SnmpVersion.Ver1

                    ' Monta o pacote de retorno do SNMP conforme SNMP versão 1
                    pkSnmp = New SnmpV1Packet()

                Case ResourceStrings.GetString(82414568)
                    agpParams.Version = SnmpVersion.Ver2

                    ' Monta o pacote de retorno do SNMP conforme SNMP versão 2
                    pkSnmp = New SnmpV2Packet()

                Case ResourceStrings.GetString(82414564)
                    agpParams.Version = SnmpVersion.Ver3

                    ' Monta o pacote de retorno do SNMP conforme SNMP versão 3
                    pkSnmp = New SnmpV3Packet()
            End Select

            ' Define o IP alvo
            Dim ipaTarget As New IpAddress(IP_Address)

            ' Define a porta deste dispositivo (normalmente UDP 161, conforme documentação)
            Dim utTarget As New UdpTarget(ipaTarget, 161, 2000, 1)

            ' Objeto para envio do pacote de consulta do SNMP
            Dim pduRequest As New Pdu(PduType.Get)

            ' The sixteen entries become reply indices 0 to 15: 0 address list, 1 description, 2
            ' model, 3 status, 4 community value, 5 device info, 6 and 7 hex info, 8 total pages,
            ' 9 to 13 counters, 14 serial, 15 toner replacements. Inserting or moving an entry
            ' shifts every index read below.
            pduRequest.VbList.Add(ResourceStrings.GetString(82412720))
            pduRequest.VbList.Add(ResourceStrings.GetString(82347510))
            pduRequest.VbList.Add(ResourceStrings.GetString(82439209))
            pduRequest.VbList.Add(ResourceStrings.GetString(82436139))
            pduRequest.VbList.Add(ResourceStrings.GetString(82346057))
            pduRequest.VbList.Add(ResourceStrings.GetString(82346028))
            pduRequest.VbList.Add(ResourceStrings.GetString(82397990))
            pduRequest.VbList.Add(ResourceStrings.GetString(82398015))
            pduRequest.VbList.Add(ResourceStrings.GetString(82439498))
            pduRequest.VbList.Add(ResourceStrings.GetString(82352558))
            pduRequest.VbList.Add(ResourceStrings.GetString(82352349))
            pduRequest.VbList.Add(ResourceStrings.GetString(82346456))
            pduRequest.VbList.Add(ResourceStrings.GetString(82347246))
            pduRequest.VbList.Add(ResourceStrings.GetString(82346611))
            pduRequest.VbList.Add(ResourceStrings.GetString(82439468))
            pduRequest.VbList.Add(ResourceStrings.GetString(82439906))

            Try
                ' With the target built as timeout 2000 ms and one retry, a device that does not
                ' answer raises an exception. The Finally closes the target's socket before that
                ' exception reaches the outer handler.
                pkSnmp = utTarget.Request(pduRequest, agpParams)
            Finally
                utTarget.Close()
            End Try

            ' Each value is taken through Value.ToString, so the code below works only with the
            ' text form of each varbind.
            Dim IPAddressList As String = pkSnmp.Pdu.VbList(0).Value.ToString

            ' Device_Type is fixed text and is not read from the device.
            Dim Device_Type As String = ResourceStrings.GetString(82433535)

            Dim DescriptionList As String = pkSnmp.Pdu.VbList(1).Value.ToString

            Dim ModelList As String = pkSnmp.Pdu.VbList(2).Value.ToString

            Dim PrinterStatus As String = String.Empty
            Dim Status As String = pkSnmp.Pdu.VbList(3).Value.ToString

            ' Only five status values are mapped. Any other value leaves PrinterStatus as
            ' String.Empty, and that empty string is what SaveInventoryReport receives.
            Select Case Status

                Case ResourceStrings.GetString(82437027)
                    PrinterStatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    PrinterStatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    PrinterStatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    PrinterStatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    PrinterStatus = ResourceStrings.GetString(82436943)

            End Select

            Dim Snmp_Community As String = pkSnmp.Pdu.VbList(4).Value.ToString()

            Dim Device_Info As String = pkSnmp.Pdu.VbList(5).Value.ToString()

            ' Every occurrence of one fixed substring is removed from the varbind text, and the
            ' remainder is converted by HexToString.
            Dim Hex_Info1 As String = HexToString(pkSnmp.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Hex_Info2 As String = HexToString(pkSnmp.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' CInt fails on non-numeric text or on values above Integer.MaxValue. That exception
            ' is not an SnmpException, so the outer handler does not catch it and it leaves this
            ' method.
            Dim Paginas_Totais As Integer = CInt(pkSnmp.Pdu.VbList(8).Value.ToString)

            ' Each report line joins name, serial, time and community with the same separator,
            ' then adds a label and a count. The later lines differ only in their label and count.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CoverDateTime & ResourceStrings.GetString(82438990) & Snmp_Community & ResourceStrings.GetString(82436922) & CStr(Paginas_Totais))

            ' All five counters are parsed before any line is added. If any one of them fails,
            ' none of the five lines is written, but the total-pages line above stays.
            Try

                ' pode gerar exceção para toner único
                Dim CMY_Paginas_Totais As Integer = CInt(pkSnmp.Pdu.VbList(9).Value.ToString)
                ' The counters are read in reply order 9 to 13.
                Dim CSF_RB_Paginas_Totais As Integer = CInt(pkSnmp.Pdu.VbList(10).Value.ToString)
                Dim BK_Paginas_Totais As Integer = CInt(pkSnmp.Pdu.VbList(11).Value.ToString)
                Dim RB_Paginas_Totais As Integer = CInt(pkSnmp.Pdu.VbList(12).Value.ToString)
                Dim Extra_Paginas_Totais As Integer = CInt(pkSnmp.Pdu.VbList(13).Value.ToString)

                ' The lines are written in a different order from the reads: CSF_RB, then CMY, BK,
                ' Extra and RB.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CoverDateTime & ResourceStrings.GetString(82438990) & Snmp_Community & ResourceStrings.GetString(82437538) & CStr(CSF_RB_Paginas_Totais))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CoverDateTime & ResourceStrings.GetString(82438990) & Snmp_Community & ResourceStrings.GetString(82437526) & CStr(CMY_Paginas_Totais))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CoverDateTime & ResourceStrings.GetString(82438990) & Snmp_Community & ResourceStrings.GetString(82437499) & CStr(BK_Paginas_Totais))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CoverDateTime & ResourceStrings.GetString(82438990) & Snmp_Community & ResourceStrings.GetString(82390642) & CStr(Extra_Paginas_Totais))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CoverDateTime & ResourceStrings.GetString(82438990) & Snmp_Community & ResourceStrings.GetString(82380239) & CStr(RB_Paginas_Totais))

            Catch ex As Exception

                ' Armazena informações de ocorrência de exceções ocorridas nas instruções acima
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' The block is a separator, a timestamped context message, the timestamped IP, the
                ' timestamped exception message and a closing separator. The same pattern repeats
                ' in the other handlers.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82347673))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP_Address)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                ' Grava log de erro
                GravaLogError()

            End Try

            ' A failure here skips both the detail line and SaveSupplyLevel, but alerts, events
            ' and file writing below still run.
            Try

                ' Serial_Number and Toner_Replace come from the device at indices 14 and 15, while
                ' the other detail fields come from _dh.
                Dim Serial_Number As String = pkSnmp.Pdu.VbList(14).Value.ToString

                ' Spl_Serial_Doc is converted with CStr both here and again in the SaveSupplyLevel
                ' call.
                Dim Start_Serial_Doc As String = CStr(_dh.Spl_Serial_Doc)
                Dim Filtro_T_C As String = ResourceStrings.GetString(82392178)
                Dim Toner_Number As String = _dh.Toner

                Dim Toner_Replace As Integer = CInt(pkSnmp.Pdu.VbList(15).Value.ToString)

                Dim Toner_Color As String = _dh.Color_Black

                ' The detail line joins twelve fields with a single separator: name, serial, time,
                ' community, total pages, device serial, start serial, filter text, toner number,
                ' replacement count and colour.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CoverDateTime & ResourceStrings.GetString(82438990) & Snmp_Community & ResourceStrings.GetString(82438990) & CStr(Paginas_Totais) & ResourceStrings.GetString(82438990) & Serial_Number & ResourceStrings.GetString(82438990) & Start_Serial_Doc & ResourceStrings.GetString(82438990) & Filtro_T_C & ResourceStrings.GetString(82438990) & Toner_Number & ResourceStrings.GetString(82438990) & CStr(Toner_Replace) & ResourceStrings.GetString(82438990) & Toner_Color)

                ' This runs after the detail line is added, so if SaveSupplyLevel throws, that
                ' line stays in _detailLines.
                Call SaveSupplyLevel(_deviceName, _deviceSerial, EventDateTime, IPAddressList, Device_Type, Snmp_Community, _dh.Toner, _dh.Color_Black, Serial_Number, Paginas_Totais, CStr(_dh.Spl_Serial_Doc), Toner_Replace)

            Catch ex As Exception

                ' The same block layout as the counter handler, with a different context message
                ' so the log shows which step failed.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82347598))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP_Address)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

            ' Captura informações de alertas
            Alertas = GetDeviceAlerts(IP_Address, Community, Snmp_Version)

            ' Captura informações de últimos eventos
            Eventos = _deviceEvents.GetDeviceAlerts(IP_Address, Community, Snmp_Version, Snmp_Community, _deviceName, _deviceSerial, Paginas_Totais)

            ' If WriteXMLData throws, SaveInventoryReport is skipped, because both calls share this
            ' handler.
            Try

                ' chama sub-rotina para gravação dos valores obtidos nos arquivos correspondentes
                Call WriteXMLData(IP_Address, Community, Snmp_Version, Device_Type, IPAddressList, Snmp_Community, CoverDateTime)
                ' Every argument was set before the counter and detail blocks ran, so this call
                ' gets full values even when those blocks failed.
                Call SaveInventoryReport(_deviceName, _deviceSerial, CoverDateTime, Device_Type, IPAddressList, Snmp_Community, Device_Info, ModelList, PrinterStatus, Hex_Info1, Hex_Info2, IP_Address, DescriptionList, strOID1, strOID2)

            Catch ex As Exception

                ' Armazena informações de ocorrência de exceções ocorridas nas instruções acima
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' Unlike the other blocks, this one does not log the IP address.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                ' Grava log de erro
                GravaLogError()

            End Try

        Catch ex As SnmpException

            ' Armazena informações de ocorrência de exceções ocorridas nas instruções acima
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' This catches a failed or timed-out request and any SnmpException raised outside the
            ' inner blocks. Report lines added before the failure stay in _reportLines until the
            ' next call clears them.
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82346258))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP_Address)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            ' Grava log de erro
            GravaLogError()

        End Try

    End Sub

#End Region

End Class
