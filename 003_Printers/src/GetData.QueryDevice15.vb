' Queries one printer over SNMP with a single GET carrying 25 variables, then turns the reply into
' summary report lines, per-color toner detail lines and supply-level saves, followed by alert,
' event, XML and inventory output. QueryDevice15 picks the SNMP version from the caller's version
' text, sends the request once, and reads every reply value by its position in the request through
' late-bound property calls. Results collect in the class's shared _reportLines, _detailLines and
' _errorLog lists. The first two are cleared at the start of each run, while entries are only ever
' added to _errorLog. The metrics, toner and XML/inventory stages each have their own Try, so a
' failure in one is logged and the later stages still run.
Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData

    '////////////////////////////////////////////////////////////////////////////////////////////
    'BUSCA DADOS DE DASHBOARD
    '////////////////////////////////////////////////////////////////////////////////////////////


#Region "VARIÁVEIS PUBLICAS - GERAIS"

#End Region

#Region "FUNÇÕES PRIVADAS"

    ''' <summary>
    ''' Runs one complete poll of the printer at anIpPrinter, using aCommunity as the SNMP community
    ''' and aVersion to choose the protocol version. Reply values are taken by index from the single
    ''' response. Indices 0 through 24 are used, matching the 25 variables added to the request in
    ''' order, so adding, removing or reordering a VbList.Add line shifts every index read below.
    ''' </summary>
    Private Sub QueryDevice15(ByVal anIpPrinter As String, ByVal aCommunity As String, ByVal aVersion As String, aGeraTonerForce As Boolean)

        ' This outer Try only catches SnmpException. Any other exception raised outside the inner
        ' Try blocks, such as a failed CInt on the alert count, is not handled here and reaches
        ' the caller.
        Try
            ' objparam is used to set Community , timeout setting       
            Dim lparam As AgentParameters = New AgentParameters(New OctetString(aCommunity))
            ' These two resource strings are not sent in the request. They are only passed on to
            ' SaveInventoryReport at the end.
            Dim OIDnumerostring As String = ResourceStrings.GetString(82443000)
            Dim OIDstatusstring As String = ResourceStrings.GetString(82437233)

            ' The clock is formatted twice with two different resource patterns. The first form
            ' goes into report lines, detail lines, XML and inventory output, and the second form
            ' goes only to SaveSupplyLevel.
            Dim DataHoraFormatada As String = Format(Date.Now, ResourceStrings.GetString(82439080)) 'Data hora
            Dim DataHoraFormatadaOID As String = Format(Date.Now, ResourceStrings.GetString(82413824)) 'Data hora

            ' Both lists are shared class state and are emptied here, so lines from a previous
            ' device do not mix into this device's output. _errorLog is not cleared and keeps
            ' growing across calls.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Declared as Object because the three branches assign different packet classes, and
            ' the reply is later read only through CallByName.
            Dim InputPacket As Object

            ' The version text is upper-cased and trimmed before it is compared with three
            ' resource strings. If none match, no packet is created and lparam keeps the version
            ' AgentParameters starts with.
            Select Case aVersion.ToUpper.Trim

                ' Each branch sets the protocol version on lparam, which is what shapes the
                ' request. The packet object created here is replaced by the result of Request
                ' below.
                Case Is = ResourceStrings.GetString(82414588)
                    lparam.Version = SnmpVersion.Ver1
                    InputPacket = New SnmpV1Packet()

                Case Is = ResourceStrings.GetString(82414568)
                    lparam.Version = SnmpVersion.Ver2
                    InputPacket = New SnmpV2Packet()

                Case Is = ResourceStrings.GetString(82414564)
                    lparam.Version = SnmpVersion.Ver3
                    InputPacket = New SnmpV3Packet()

            End Select


            ' Defina o pacote SNMP a enviar. Neste caso, vamos enviar uma solicitação SNMP GET para o valor OID.
            Dim MyPacket As New Pdu(PduType.Get)

            ' Especifique o Endereço IP do Destino e o Número da Porta 161 padrão do SNMP.
            Dim MyTarget As New IpAddress(anIpPrinter)
            ' Sends to UDP port 161 with a 2000 ms timeout and one retry, so an unreachable device
            ' takes a few seconds to fail with an SnmpException.
            Dim MypeeruDP As New UdpTarget(MyTarget, 161, 2000, 1)

            ' Adicione objetos para consultar ao pacote de solicitação.
            MyPacket.VbList.Add(ResourceStrings.GetString(82412720))
            ' The position of each Add matters. The first entry is read back as index 0, this one
            ' as index 1, and so on up to the last entry at index 24.
            MyPacket.VbList.Add(ResourceStrings.GetString(82347510))
            MyPacket.VbList.Add(ResourceStrings.GetString(82439209))
            MyPacket.VbList.Add(ResourceStrings.GetString(82436139))
            MyPacket.VbList.Add(ResourceStrings.GetString(82346057))
            MyPacket.VbList.Add(ResourceStrings.GetString(82346028))
            MyPacket.VbList.Add(ResourceStrings.GetString(82397990))
            MyPacket.VbList.Add(ResourceStrings.GetString(82398015))
            MyPacket.VbList.Add(ResourceStrings.GetString(82346648))
            MyPacket.VbList.Add(ResourceStrings.GetString(82352634))
            MyPacket.VbList.Add(ResourceStrings.GetString(82352596))
            MyPacket.VbList.Add(ResourceStrings.GetString(82352558))
            MyPacket.VbList.Add(ResourceStrings.GetString(82346689))
            MyPacket.VbList.Add(ResourceStrings.GetString(82353327))
            MyPacket.VbList.Add(ResourceStrings.GetString(82352505))
            MyPacket.VbList.Add(ResourceStrings.GetString(82351658))
            MyPacket.VbList.Add(ResourceStrings.GetString(82346378))
            MyPacket.VbList.Add(ResourceStrings.GetString(82351621))
            MyPacket.VbList.Add(ResourceStrings.GetString(82353042))
            MyPacket.VbList.Add(ResourceStrings.GetString(82352092))
            MyPacket.VbList.Add(ResourceStrings.GetString(82353005))
            MyPacket.VbList.Add(ResourceStrings.GetString(82352055))
            MyPacket.VbList.Add(ResourceStrings.GetString(82352964))
            MyPacket.VbList.Add(ResourceStrings.GetString(82353134))
            MyPacket.VbList.Add(ResourceStrings.GetString(82353080))

            ' Envie a solicitação SNMP e obtenha resposta em um objeto SnmpPacket.
            Try
                ' Request returns the reply packet, which overwrites InputPacket. The Finally
                ' block closes the UDP socket even when the request throws, and the exception then
                ' goes on to the outer handler.
                InputPacket = MypeeruDP.Request(MyPacket, lparam)
            Finally
                MypeeruDP.Close()
            End Try

            'identifica o modelo do equipamento
            Dim roModelo As String = CallByName(CallByName(CallByName(InputPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' ModeloEqu comes from a resource string, not from the reply. It is passed along with
            ' roModelo to the save and export calls.
            Dim ModeloEqu As String = ResourceStrings.GetString(82433409)
            ' Indices 1, 2 and 3 follow the same pattern and fill NumeroDeSerie, Status and
            ' StatusDesc. All three stay as plain text.
            Dim NumeroDeSerie As String = CallByName(CallByName(CallByName(InputPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim Status As String = CallByName(CallByName(CallByName(InputPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim StatusDesc As String = CallByName(CallByName(CallByName(InputPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim StatusExpand As String = String.Empty

            ' Translates the status text into a longer form by comparing it with five resource
            ' strings. If nothing matches, StatusExpand stays String.Empty, and that empty value
            ' is still passed to SaveInventoryReport.
            Select Case StatusDesc
                Case ResourceStrings.GetString(82437027)
                    StatusExpand = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    StatusExpand = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    StatusExpand = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    StatusExpand = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    StatusExpand = ResourceStrings.GetString(82436943)
            End Select

            ' Indices 4 and 5 give the device name and description. DevName is added to every
            ' report and detail line from here on.
            Dim DevName As String = CallByName(CallByName(CallByName(InputPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim DevDescr As String = CallByName(CallByName(CallByName(InputPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' For indices 6 and 7, every occurrence of one resource substring is removed from the
            ' value text before HexToString converts what is left.
            Dim DevType As String = HexToString(CallByName(CallByName(CallByName(InputPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim SerialNumber As String = HexToString(CallByName(CallByName(CallByName(InputPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Index 8 must be numeric text, or CInt throws. This line sits outside the inner Try
            ' blocks, so a failure here ends the method before any report line is written.
            Dim TotalAlertsNum As Integer = CInt(CallByName(CallByName(CallByName(InputPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            Dim CounterNum As Integer = 0
            ' Every report line has the same layout: device name, serial, timestamp and DevName
            ' joined by the same separator resource string, then a per-metric label resource and
            ' the value. This first line carries the alert count from index 8.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraFormatada & ResourceStrings.GetString(82438990) & DevName & ResourceStrings.GetString(82436922) & CStr(TotalAlertsNum))

            ' Reads indices 9 to 14, 23 and 24 as integers. If any conversion or sum fails, the
            ' lines already added stay in _reportLines, the rest of the block is skipped, and
            ' processing goes on to the toner stage.
            Try
                ' Index 9 is read into byteCount, which is reported on its own and also used in
                ' the TotalBytes sum below.
                Dim byteCount As Integer = CInt(CallByName(CallByName(CallByName(InputPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraFormatada & ResourceStrings.GetString(82438990) & DevName & ResourceStrings.GetString(82443894) & CStr(byteCount))

                'VirtualBytes
                CounterNum = CInt(CallByName(CallByName(CallByName(InputPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                ' CounterNum is declared outside this Try with a starting value of 0. If this
                ' block fails before index 10 is read, the toner lines and saves below use 0 for
                ' it.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraFormatada & ResourceStrings.GetString(82438990) & DevName & ResourceStrings.GetString(82443870) & CStr(CounterNum))

                'WorkingSetSize
                Dim WorkingSetSize = CInt(CallByName(CallByName(CallByName(InputPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraFormatada & ResourceStrings.GetString(82438990) & DevName & ResourceStrings.GetString(82437526) & CStr(WorkingSetSize))

                'VirtualMemorySize
                Dim VirtualMemorySize = CInt(CallByName(CallByName(CallByName(InputPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraFormatada & ResourceStrings.GetString(82438990) & DevName & ResourceStrings.GetString(82437538) & CStr(VirtualMemorySize))

                ' Integer sum of indices 9 and 10. For example, 1000 and 250 give 1250. A sum
                ' above Integer.MaxValue throws OverflowException, which is caught below and stops
                ' the remaining metric lines.
                Dim TotalBytes As Integer = byteCount + CounterNum
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraFormatada & ResourceStrings.GetString(82438990) & DevName & ResourceStrings.GetString(82443833) & CStr(TotalBytes))

                'ProcessorTimePercent
                Dim ProcessorTimePercent = CInt(CallByName(CallByName(CallByName(InputPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraFormatada & ResourceStrings.GetString(82438990) & DevName & ResourceStrings.GetString(82437499) & CStr(ProcessorTimePercent))

                'PrivateBytes
                Dim PrivateBytes = CInt(CallByName(CallByName(CallByName(InputPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraFormatada & ResourceStrings.GetString(82438990) & DevName & ResourceStrings.GetString(82390642) & CStr(PrivateBytes))

                'Memory Usage
                Dim MemoryUsage = CInt(CallByName(CallByName(CallByName(InputPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 23), ResourceStrings.GetString(82414521), CallType.Get).ToString) + CInt(CallByName(CallByName(CallByName(InputPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 24), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraFormatada & ResourceStrings.GetString(82438990) & DevName & ResourceStrings.GetString(82437485) & CStr(MemoryUsage))

            Catch ex As Exception
                ' Each handler writes a block to _errorLog: an opening resource line, then
                ' timestamped lines for the stage message, the device address and the exception
                ' message, then the same resource line again. GravaLogError then writes the log to
                ' a file.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82354425))
                _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & anIpPrinter)
                _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                'Grava erros em arquivo
                GravaLogError()
            End Try

            '----------TONER SUPPLIES MONITORS-----INICIO---------
            Try

                ' The toner stage repeats one pattern four times using index pairs 15/16, 17/18,
                ' 19/20 and 21/22. The first index of each pair is read as text and the second as
                ' an integer level. The machine type, toner text and color name are read from _dh
                ' on each pass.
                Dim AplicadoPor As String = CallByName(CallByName(CallByName(InputPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString
                Dim TipoMaquina As String = CStr(_dh.Spl_Serial_Doc)
                Dim TonerSupplyColorModel As String = ResourceStrings.GetString(82392178)
                Dim TonerEsgotado As String = _dh.Toner
                Dim TonerSizeBlack As Integer = CInt(CallByName(CallByName(CallByName(InputPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                Dim TonerColorBlack As String = _dh.Color_Black

                ' The detail line uses the same separator throughout and adds the count, reply
                ' text, machine type, color-model resource, toner text, level and color name after
                ' the four fields every line starts with.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraFormatada & ResourceStrings.GetString(82438990) & DevName & ResourceStrings.GetString(82438990) & CStr(TotalAlertsNum) & ResourceStrings.GetString(82438990) & AplicadoPor & ResourceStrings.GetString(82438990) & TipoMaquina & ResourceStrings.GetString(82438990) & TonerSupplyColorModel & ResourceStrings.GetString(82438990) & TonerEsgotado & ResourceStrings.GetString(82438990) & CStr(TonerSizeBlack) & ResourceStrings.GetString(82438990) & TonerColorBlack)

                ' Each color is saved right after its detail line is added. If a later color
                ' fails, the colors already saved stay saved, and the remaining colors are
                ' skipped.
                SaveSupplyLevel(_deviceName, _deviceSerial, DataHoraFormatadaOID, roModelo, ModeloEqu, DevName, TonerEsgotado, TonerColorBlack, AplicadoPor, TotalAlertsNum, TipoMaquina, TonerSizeBlack)

                ' The second pass, for cyan, reuses the same local variables. Its values are
                ' re-read from the reply and from _dh before the next line is built.
                AplicadoPor = CallByName(CallByName(CallByName(InputPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString
                TipoMaquina = CStr(_dh.Spl_Serial_Doc)
                TonerSupplyColorModel = ResourceStrings.GetString(82392178)
                TonerEsgotado = _dh.Toner
                Dim TonerSizeCyan As Integer = CInt(CallByName(CallByName(CallByName(InputPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                Dim TonerColorCyan As String = _dh.Color_Cyan

                ' This pass, like the magenta and yellow passes, puts CounterNum (index 10) in the
                ' count field, while the black line before it uses TotalAlertsNum.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraFormatada & ResourceStrings.GetString(82438990) & DevName & ResourceStrings.GetString(82438990) & CStr(CounterNum) & ResourceStrings.GetString(82438990) & AplicadoPor & ResourceStrings.GetString(82438990) & TipoMaquina & ResourceStrings.GetString(82438990) & TonerSupplyColorModel & ResourceStrings.GetString(82438990) & TonerEsgotado & ResourceStrings.GetString(82438990) & CStr(TonerSizeCyan) & ResourceStrings.GetString(82438990) & TonerColorCyan)

                SaveSupplyLevel(_deviceName, _deviceSerial, DataHoraFormatadaOID, roModelo, ModeloEqu, DevName, TonerEsgotado, TonerColorCyan, AplicadoPor, CounterNum, TipoMaquina, TonerSizeCyan)

                ' The magenta pass reads indices 19 and 20 and follows the same steps as the cyan
                ' pass.
                AplicadoPor = CallByName(CallByName(CallByName(InputPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19), ResourceStrings.GetString(82414521), CallType.Get).ToString
                TipoMaquina = CStr(_dh.Spl_Serial_Doc)
                TonerSupplyColorModel = ResourceStrings.GetString(82392178)
                TonerEsgotado = _dh.Toner
                Dim TonerSizeMagenta As Integer = CInt(CallByName(CallByName(CallByName(InputPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 20), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                Dim TonerColorMagenta As String = _dh.Color_Magenta

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraFormatada & ResourceStrings.GetString(82438990) & DevName & ResourceStrings.GetString(82438990) & CStr(CounterNum) & ResourceStrings.GetString(82438990) & AplicadoPor & ResourceStrings.GetString(82438990) & TipoMaquina & ResourceStrings.GetString(82438990) & TonerSupplyColorModel & ResourceStrings.GetString(82438990) & TonerEsgotado & ResourceStrings.GetString(82438990) & CStr(TonerSizeMagenta) & ResourceStrings.GetString(82438990) & TonerColorMagenta)

                SaveSupplyLevel(_deviceName, _deviceSerial, DataHoraFormatadaOID, roModelo, ModeloEqu, DevName, TonerEsgotado, TonerColorMagenta, AplicadoPor, CounterNum, TipoMaquina, TonerSizeMagenta)

                ' The yellow pass reads indices 21 and 22, the last pair in the toner range.
                AplicadoPor = CallByName(CallByName(CallByName(InputPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 21), ResourceStrings.GetString(82414521), CallType.Get).ToString
                TipoMaquina = CStr(_dh.Spl_Serial_Doc)
                TonerSupplyColorModel = ResourceStrings.GetString(82392178)
                TonerEsgotado = _dh.Toner
                Dim TonerSizeYellow As Integer = CInt(CallByName(CallByName(CallByName(InputPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 22), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                Dim TonerColorYellow As String = _dh.Color_Yellow

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHoraFormatada & ResourceStrings.GetString(82438990) & DevName & ResourceStrings.GetString(82438990) & CStr(CounterNum) & ResourceStrings.GetString(82438990) & AplicadoPor & ResourceStrings.GetString(82438990) & TipoMaquina & ResourceStrings.GetString(82438990) & TonerSupplyColorModel & ResourceStrings.GetString(82438990) & TonerEsgotado & ResourceStrings.GetString(82438990) & CStr(TonerSizeYellow) & ResourceStrings.GetString(82438990) & TonerColorYellow)

                SaveSupplyLevel(_deviceName, _deviceSerial, DataHoraFormatadaOID, roModelo, ModeloEqu, DevName, TonerEsgotado, TonerColorYellow, AplicadoPor, CounterNum, TipoMaquina, TonerSizeYellow)

            Catch ex As Exception
                ' The log block here has the same layout as the metrics handler, with a different
                ' stage message.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82353158))
                _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & anIpPrinter)
                _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                'Grava erros em arquivo
                GravaLogError()
            End Try

            '----------TONER SUPPLIES MONITORS-----FIM---------

            Alertas = GetDeviceAlerts(anIpPrinter, aCommunity, aVersion)

            'GET EVENTOS
            Eventos = _deviceEvents.GetDeviceAlerts(anIpPrinter, aCommunity, aVersion, DevName, _deviceName, _deviceSerial, TotalAlertsNum)

            ' The XML export runs before the inventory save. If the export throws,
            ' SaveInventoryReport is skipped for this run.
            Try

                'XML
                WriteXMLData(anIpPrinter, aCommunity, aVersion, ModeloEqu, roModelo, DevName, DataHoraFormatada)

                ' Passes the plain-text reply values, the translated status, the decoded type and
                ' serial, and the two resource strings read at the start.
                SaveInventoryReport(_deviceName, _deviceSerial, DataHoraFormatada, ModeloEqu, roModelo, DevName, DevDescr, Status, StatusExpand, DevType, SerialNumber, anIpPrinter, NumeroDeSerie, OIDnumerostring, OIDstatusstring)

            Catch ex As Exception
                ' Unlike the other handlers, this block does not log the device address, only the
                ' stage message and the exception message.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                'Grava erros em arquivo
                GravaLogError()
            End Try

        Catch ex As SnmpException

            ' Reached for SnmpException, which the SNMP library raises when the request fails. An
            ' exception of this type from a later stage not caught by its own Try also ends up
            ' here.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82356482))
            _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & anIpPrinter)
            _errorLog.Add(Format(Date.Now(), ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            'Grava erros em arquivo
            GravaLogError()

        End Try

    End Sub

#End Region



End Class
