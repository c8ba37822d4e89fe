' Polls one network printer with a single SNMP Get request of nineteen variables. Each result is
' read back by its position in the response's variable list and turned into counter report lines,
' one supply detail line and saved row per toner, and a stored inventory record. The lists
' _reportLines and _detailLines are cleared at the start and refilled here, while failures are
' added to _errorLog and written out through GravaLogError. The request must finish before any
' field is read, and each later section has its own handler, so a failure in one section keeps
' what the earlier sections produced.
Imports SnmpSharpNet

Partial Public Class GetData

    ' Variáveis Globais 

    ' Variáveis de Classe 

    ' Leitura via SNMP 
    Private Sub PollDevice21(ByVal ip As String, ByVal comm As String, _
                    ByVal tipo As String, ByVal space As Boolean)

        ' Protecção SNMP 
        Try
            ' Typed as Object so it can hold any of the three packet classes. It is then replaced
            ' by whatever target.Request returns, and every read below goes through late-bound
            ' CallByName on it.
            Dim data As Object
            Dim req As Pdu
            Dim total1 As String
            Dim stx As String
            ' total6 and total3 are set with CInt. CInt raises an exception on text that is not
            ' numeric, and that exception is not an SnmpException.
            Dim total6 As Integer
            Dim total3 As Integer
            Dim vendor As String
            Dim enterpriseId As String

            ' Variáveis para leitura via SNMP 
            Dim ar As AgentParameters
            ' The community string is wrapped as an OctetString because AgentParameters is built
            ' from it. The protocol version is set on ar later, in the Select below.
            Dim OidString As OctetString

            ' Modelo, Marca 
            Dim brand As String
            Dim model As String

            ' Parametrizar a Comunicação 
            OidString = New OctetString(comm)

            ar = New AgentParameters(OidString)

            ' oidDateTime and oidIdImp are not used in the request. They are passed unchanged to
            ' SaveInventoryReport at the end.
            Dim oidDateTime As String = ResourceStrings.GetString(82443000)
            Dim oidIdImp As String = ResourceStrings.GetString(82437233)
            ' stx is the timestamp text put into every report and detail line and passed to
            ' WriteXMLData and SaveInventoryReport. DateTimeScan uses a different format and a
            ' separate Now call, and it only goes to SaveSupplyLevel.
            stx = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))

            Dim DateTimeScan As String = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both lists are emptied before any network call, so a device whose request fails
            ' leaves them empty rather than holding the previous device's lines.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Definir a versão do protocolo 
            Select Case tipo.ToUpper.Trim
                ' tipo is upper-cased and trimmed first, so the resource values it is compared
                ' with must be in that form. If no case matches, ar.Version keeps the
                ' AgentParameters default.
                Case ResourceStrings.GetString(82414588)
                    ar.Version = SnmpVersion.Ver1
                    data = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    ar.Version = SnmpVersion.Ver2
                    data = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    ar.Version = SnmpVersion.Ver3
                    data = New SnmpV3Packet()
            End Select

            ' The IpAddress built from the ip text is cast to System.Net.IPAddress because
            ' UdpTarget takes that type.
            Dim address As IpAddress = New IpAddress(ip)                ' Capturar Endereço IP 
            ' Port 161 is the standard SNMP agent port. The timeout is 2000 milliseconds and there
            ' is 1 retry.
            Dim target As UdpTarget = New UdpTarget(CType(address, System.Net.IPAddress), 161, 2000, 1)  ' Definir o Porto de Comunicação 
            ' The order of the Add calls below fixes the index of each result. Every later read
            ' uses a fixed index, so inserting or moving an Add shifts all the reads after it.
            req = New Pdu(PduType.Get)                                  ' Criar o PDU de leitura 

            ' Definir os parâmetros 
            req.VbList.Add(ResourceStrings.GetString(82386066))
            ' Index map used below: 0 brand, 1 printerName, 2 serialBW, 3 enterpriseId, 4 total1,
            ' 5 serial, 6 and 7 hex-decoded texts, 8 to 10 counters (total6, total5, total3), and
            ' 11 to 18 code and count pairs for the black, cyan, magenta and yellow toners.
            req.VbList.Add(ResourceStrings.GetString(82439233))
            req.VbList.Add(ResourceStrings.GetString(82439209))
            req.VbList.Add(ResourceStrings.GetString(82436139))
            req.VbList.Add(ResourceStrings.GetString(82331539))
            req.VbList.Add(ResourceStrings.GetString(82336500))
            req.VbList.Add(ResourceStrings.GetString(82397990))
            req.VbList.Add(ResourceStrings.GetString(82398015))
            req.VbList.Add(ResourceStrings.GetString(82439498))
            req.VbList.Add(ResourceStrings.GetString(82331421))
            req.VbList.Add(ResourceStrings.GetString(82335991))
            req.VbList.Add(ResourceStrings.GetString(82442369))
            req.VbList.Add(ResourceStrings.GetString(82442309))
            req.VbList.Add(ResourceStrings.GetString(82442279))
            req.VbList.Add(ResourceStrings.GetString(82442715))
            req.VbList.Add(ResourceStrings.GetString(82437954))
            req.VbList.Add(ResourceStrings.GetString(82437894))
            req.VbList.Add(ResourceStrings.GetString(82442932))
            req.VbList.Add(ResourceStrings.GetString(82442856))
            Try
                ' Request replaces the packet made in the Select. An SnmpException thrown here
                ' goes to the outer handler after the Finally has run.
                data = target.Request(req, ar)
            Finally
                ' The Finally closes the UDP socket whether Request returns or throws.
                target.Close()
            End Try

            ' Every read below follows the same late-bound path on the response. It takes a
            ' property of the packet, then an indexed member at the given position, then a member
            ' of that entry, and converts the result with ToString. Here position 0 is read, the
            ' first variable added to the request.
            brand = CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), _
                    ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' model is a fixed resource value, not a value read from the device.
            model = ResourceStrings.GetString(82433320)

            Dim printerName As String = CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), _
                    ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim serialBW As String = CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), _
                    ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' vendor starts empty, so an enterpriseId that matches none of the cases leaves an
            ' empty vendor in the inventory record.
            vendor = String.Empty
            enterpriseId = CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), _
                    ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' Obter o nome do fabricante 
            Select Case enterpriseId
                ' Exact string comparison against five known identifier values. Each match maps to
                ' its own vendor resource.
                Case ResourceStrings.GetString(82437027)
                    vendor = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    vendor = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    vendor = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    vendor = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    vendor = ResourceStrings.GetString(82436943)
            End Select

            ' total1 comes from position 4. It is part of the key fields of every report line,
            ' detail line and save call.
            total1 = CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), _
                    ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            Dim serial As String = CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), _
                    ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' A resource-defined substring is stripped from the raw text before HexToString
            ' converts it. Positions 6 and 7 are handled the same way.
            Dim decodedText1 As String = HexToString(CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), _
                    ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedText2 As String = HexToString(CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), _
                    ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' Positions 8, 9 and 10 give total6, total5 and total3. If any of them is not numeric,
            ' the exception escapes, because the outer handler catches only SnmpException.
            total6 = CInt(CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), _
                    ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim total5 As Integer = CInt(CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), _
                    ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            total3 = CInt(CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), _
                    ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            ' Preencher a Lista com os dados 
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + stx + ResourceStrings.GetString(82438990) + _
                   total1 + ResourceStrings.GetString(82436922) + CStr(total6))

            ' Each report line joins _deviceName, _deviceSerial, stx and total1 with the same
            ' separator resource, then adds a label resource and one counter. The three lines
            ' differ only in label and counter: total6, total5, total3.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + stx + ResourceStrings.GetString(82438990) + _
                   total1 + ResourceStrings.GetString(82443894) + CStr(total5))

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + stx + ResourceStrings.GetString(82438990) + _
                   total1 + ResourceStrings.GetString(82443870) + CStr(total3))

            Try
                Dim total5A As Integer
                ' Eight more values are fetched one request each through QueryValueText and
                ' summed. If any call or CInt fails, the empty Catch drops the error, and neither
                ' of the two lines below is added. The three earlier report lines stay.
                total5A = CInt(QueryValueText(ip, comm, tipo, ResourceStrings.GetString(82336409)))
                total5A = total5A + CInt(QueryValueText(ip, comm, tipo, ResourceStrings.GetString(82336368)))
                total5A = total5A + CInt(QueryValueText(ip, comm, tipo, ResourceStrings.GetString(82336331)))
                total5A = total5A + CInt(QueryValueText(ip, comm, tipo, ResourceStrings.GetString(82336290)))
                total5A = total5A + CInt(QueryValueText(ip, comm, tipo, ResourceStrings.GetString(82336765)))
                total5A = total5A + CInt(QueryValueText(ip, comm, tipo, ResourceStrings.GetString(82336724)))
                total5A = total5A + CInt(QueryValueText(ip, comm, tipo, ResourceStrings.GetString(82336687)))
                total5A = total5A + CInt(QueryValueText(ip, comm, tipo, ResourceStrings.GetString(82336646)))

                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + stx + ResourceStrings.GetString(82438990) + _
                                  total1 + ResourceStrings.GetString(82390617) + CStr(total5A))

                ' The difference of the two counters, for example total6 = 10000 and total5A =
                ' 2500 gives total6A = 7500.
                Dim total6A As Integer = total6 - total5A
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + stx + ResourceStrings.GetString(82438990) + _
                                  total1 + ResourceStrings.GetString(82390642) + CStr(total6A))
            Catch

            End Try

            ' Preencher a Lista de Toners 
            Try
                Dim code As String
                Dim reg As String
                Dim regL As String
                Dim count As Integer
                Dim type As String
                Dim codTipo As String

                code = String.Empty
                ' reg and codTipo are set once and repeated unchanged in all four toner lines and
                ' saves.
                reg = CStr(_dh.Spl_Serial_Doc)
                regL = String.Empty
                codTipo = _dh.Ink_Cartridge
                count = 0
                type = String.Empty

                ' Load Toner 1 
                code = CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), _
                        ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                count = CInt(CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), _
                        ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                type = _dh.Color_Black
                ' regL is reset to empty for each toner, so the regL field is always empty in the
                ' detail lines.
                regL = String.Empty

                ' Preencher a Lista de Toner 
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + stx + ResourceStrings.GetString(82438990) + _
                   total1 + ResourceStrings.GetString(82438990) + CStr(total6) + ResourceStrings.GetString(82438990) + _
                   code + ResourceStrings.GetString(82438990) + reg + ResourceStrings.GetString(82438990) + regL + ResourceStrings.GetString(82438990) + _
                   codTipo + ResourceStrings.GetString(82438990) + CStr(count) + ResourceStrings.GetString(82438990) + type)

                ' Gravar os dados no DataTable 
                Me.SaveSupplyLevel(_deviceName, _deviceSerial, DateTimeScan, brand, model, total1, _
                      _dh.Ink_Cartridge, _dh.Color_Black, _
                      code, total6, reg, count)

                ' Load Toner 2 
                code = CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), _
                        ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                count = CInt(CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), _
                        ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                ' In the save calls, cyan, magenta and yellow pass total3 as the counter and black
                ' passes total6. Every detail line, however, carries total6.
                type = _dh.Color_Cyan
                regL = String.Empty

                ' Preencher a Lista de Toner 
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + stx + ResourceStrings.GetString(82438990) + _
                   total1 + ResourceStrings.GetString(82438990) + CStr(total6) + ResourceStrings.GetString(82438990) + _
                   code + ResourceStrings.GetString(82438990) + reg + ResourceStrings.GetString(82438990) + regL + ResourceStrings.GetString(82438990) + _
                   codTipo + ResourceStrings.GetString(82438990) + CStr(count) + ResourceStrings.GetString(82438990) + type)

                ' Gravar os dados no DataTable 
                Me.SaveSupplyLevel(_deviceName, _deviceSerial, DateTimeScan, brand, model, total1, _
                      _dh.Ink_Cartridge, _dh.Color_Cyan, _
                      code, total3, reg, count)

                ' Load Toner 3 
                code = CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), _
                        ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                ' Each toner appends its detail line and saves its row before the next toner is
                ' read. If a read or CInt fails here, toners already done keep their lines and
                ' rows, and the remaining toners are skipped.
                count = CInt(CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), _
                        ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                type = _dh.Color_Magenta
                regL = String.Empty

                ' Preencher a Lista de Toner 
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + stx + ResourceStrings.GetString(82438990) + _
                   total1 + ResourceStrings.GetString(82438990) + CStr(total6) + ResourceStrings.GetString(82438990) + _
                   code + ResourceStrings.GetString(82438990) + reg + ResourceStrings.GetString(82438990) + regL + ResourceStrings.GetString(82438990) + _
                   codTipo + ResourceStrings.GetString(82438990) + CStr(count) + ResourceStrings.GetString(82438990) + type)

                ' Gravar os dados no DataTable 
                Me.SaveSupplyLevel(_deviceName, _deviceSerial, DateTimeScan, brand, model, total1, _
                      _dh.Ink_Cartridge, _dh.Color_Magenta, _
                      code, total3, reg, count)

                ' Load Toner 4 
                code = CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), _
                        ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                ' Positions 17 and 18 are the last two variables added to the request.
                count = CInt(CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), _
                        ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                type = _dh.Color_Yellow
                regL = String.Empty

                ' Preencher a Lista de Toner 
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + stx + ResourceStrings.GetString(82438990) + _
                   total1 + ResourceStrings.GetString(82438990) + CStr(total6) + ResourceStrings.GetString(82438990) + _
                   code + ResourceStrings.GetString(82438990) + reg + ResourceStrings.GetString(82438990) + regL + ResourceStrings.GetString(82438990) + _
                   codTipo + ResourceStrings.GetString(82438990) + CStr(count) + ResourceStrings.GetString(82438990) + type)

                ' Gravar os dados no DataTable 
                Me.SaveSupplyLevel(_deviceName, _deviceSerial, DateTimeScan, brand, model, total1, _
                      _dh.Ink_Cartridge, _dh.Color_Yellow, _
                      code, total3, reg, count)

            Catch ex As Exception

                ' Grava no LOG 
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' Each failure entry is framed by separator lines before and after, with a message
                ' resource and then the ip and the exception text. Each of these lines is prefixed
                ' with the current time in the stx format.
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ip)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError is called as soon as this block's entries are added, before the
                ' method goes on to alerts and events.
                GravaLogError()

            End Try

            ' Gravar os Alertas 
            Alertas = Me.GetDeviceAlerts(ip, comm, tipo)

            ' Gravar os Eventos 
            Eventos = _deviceEvents.GetDeviceAlerts(ip, comm, tipo, total1, _deviceName, _deviceSerial, total6)

            ' Alerts and events are read even when the toner block failed. WriteXMLData and
            ' SaveInventoryReport share one handler, so if the XML write throws, the device data is not
            ' saved.
            Try

                ' Gravar o XML 
                Me.WriteXMLData(ip, comm, tipo, model, brand, total1, stx)

                ' The values gathered earlier are passed here as they stand, including a vendor
                ' that may be empty and the two resource values read at the start.
                Me.SaveInventoryReport(_deviceName, _deviceSerial, stx, model, brand, total1, _
                      serial, serialBW, vendor, decodedText1, decodedText2, ip, _
                      printerName, oidDateTime, oidIdImp)

            Catch ex As Exception

                ' Grava no LOG 
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' A different message resource from the toner block's handler is used, so the two
                ' failure points can be told apart in the log.
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ip)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try


        Catch ex As SnmpException

            ' Grava no LOG 
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' This handler catches only SnmpException, mainly from target.Request. By then the
            ' lists have been cleared, so no lines are produced for the device.
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ip)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

End Class
