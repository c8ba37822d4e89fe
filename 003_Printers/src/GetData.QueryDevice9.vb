' Polls one printer over SNMP and turns its reply into report lines, supply-level records, alerts
' and an inventory record. QueryDevice9 sends one Get request with 23 entries and reads the values
' back by position, while some page counters come from separate QueryValueInt calls. Results flow
' through the shared _reportLines and _detailLines lists, which are emptied at the start of each
' call, and into SaveSupplyLevel, WriteXMLData and SaveInventoryReport. The counters, the colors
' and the final save each have their own Try, so a failure in one is written to _errorLog with
' GravaLogError and the later stages still run. An SnmpException anywhere else ends the method,
' and the Finally block closes the UDP target once it has been built.
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Declaração de Variaveis"

#End Region


    ''' <summary>
    ''' Only SnmpException is caught at this level. Any other exception raised outside the three
    ''' inner Try blocks, such as one from a late-bound read or from either GetDeviceAlerts call,
    ''' reaches the caller after the Finally block has run.
    ''' </summary>
    Private Sub QueryDevice9(
          ByVal ipAddress As String, ByVal communityName As String, ByVal communityVersion As String, ThreadThrowExcetion As Boolean)

        ' Declared before the outer Try and never assigned until the counter block computes it, so
        ' it keeps its default of 0 when that block fails early; the cyan, magenta and yellow
        ' records then carry 0 as their page count.
        Dim PagDiferenca As Integer
        ' Starts as Nothing and sits outside the Try so the Finally block can test it; if an
        ' exception occurs before the target is built, there is nothing to close.
        Dim objTarget As UdpTarget = Nothing

        Try
            Dim objResponse As Pdu
            Dim packet As Object

            Dim esNomeImpressora As String
            Dim esDataHora As String
            Dim esToner As String
            Dim esSerialDoc As String
            Dim esTipoToner As String
            Dim levelToner As Integer
            Dim esCorToner As String
            Dim esTipo As String
            Dim esName As String
            Dim esMarca As String
            Dim esStatus As String
            Dim PagTotalPb As Integer
            Dim esStatusValor As String
            Dim objSnmpAgent As AgentParameters
            Dim esDataHoraInclusao As String
            Dim esVersion As String
            Dim PagSoma As Integer
            Dim PagContadorA As Integer
            Dim PagContadorB As Integer

            ' The community name is wrapped once here for this request, while the QueryValueInt
            ' calls below receive the raw communityName string.
            Dim objOctetString As New OctetString(communityName)
            objSnmpAgent = New AgentParameters(objOctetString)

            ' Fixed resource texts that are read once and passed unchanged to SaveInventoryReport
            ' at the end.
            Dim esCampoA As String = ResourceStrings.GetString(82443000)
            Dim esCampoB As String = ResourceStrings.GetString(82437233)

            ' Two timestamps come from separate Date.Now reads with different formats; esDataHora
            ' goes into every report and detail line and into the XML and inventory calls, while
            ' esDataHoraInclusao is used only by SaveSupplyLevel.
            esDataHora = Format(Date.Now, ResourceStrings.GetString(82439080))
            esDataHoraInclusao = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Emptying both lists here means they hold only this device's lines after the call;
            ' lines from an earlier device are dropped even when a later stage of this call fails.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Upper-casing and trimming makes the version match ignore case and surrounding
            ' spaces. If no case matches, no version is set here and packet stays Nothing, but it
            ' is replaced by the Request reply anyway.
            esVersion = communityVersion.ToUpper().Trim()

            Select Case esVersion
                Case ResourceStrings.GetString(82414588)
                    objSnmpAgent.Version = SnmpVersion.Ver1
                    packet = New SnmpSharpNet.SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    objSnmpAgent.Version = SnmpVersion.Ver2
                    packet = New SnmpSharpNet.SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    objSnmpAgent.Version = SnmpVersion.Ver3
                    packet = New SnmpSharpNet.SnmpV3Packet

            End Select

            Dim objIpAddress As New IpAddress(ipAddress)
            ' The SnmpSharpNet UdpTarget arguments are port 161, a 2000 ms timeout and one retry.
            ' A failed request that raises SnmpException ends the method through the outer catch.
            objTarget = New UdpTarget(objIpAddress, 161, 2000, 1)


            'Obtendo resposta da requisição SNMP das impressoras

            objResponse = New Pdu(PduType.Get)

            ' The reads below pass indexes 0 through 22 that follow this order, so inserting,
            ' removing or reordering an Add shifts what every later index returns. Indexes 8, 9
            ' and 10 are never read from the reply. The ninth entry is the same resource string
            ' that is later passed to QueryValueInt for PagTotalPb.
            objResponse.VbList.Add(ResourceStrings.GetString(82412720))
            objResponse.VbList.Add(ResourceStrings.GetString(82347510))
            objResponse.VbList.Add(ResourceStrings.GetString(82439209))
            objResponse.VbList.Add(ResourceStrings.GetString(82436139))
            objResponse.VbList.Add(ResourceStrings.GetString(82346057))
            objResponse.VbList.Add(ResourceStrings.GetString(82346028))
            objResponse.VbList.Add(ResourceStrings.GetString(82397990))
            objResponse.VbList.Add(ResourceStrings.GetString(82398015))
            objResponse.VbList.Add(ResourceStrings.GetString(82346648))
            objResponse.VbList.Add(ResourceStrings.GetString(82347376))
            objResponse.VbList.Add(ResourceStrings.GetString(82347468))
            objResponse.VbList.Add(ResourceStrings.GetString(82352558))
            objResponse.VbList.Add(ResourceStrings.GetString(82346689))
            objResponse.VbList.Add(ResourceStrings.GetString(82352505))
            objResponse.VbList.Add(ResourceStrings.GetString(82352467))
            objResponse.VbList.Add(ResourceStrings.GetString(82439468))
            objResponse.VbList.Add(ResourceStrings.GetString(82439906))
            objResponse.VbList.Add(ResourceStrings.GetString(82439774))
            objResponse.VbList.Add(ResourceStrings.GetString(82439700))
            objResponse.VbList.Add(ResourceStrings.GetString(82398913))
            objResponse.VbList.Add(ResourceStrings.GetString(82398855))
            objResponse.VbList.Add(ResourceStrings.GetString(82398882))
            objResponse.VbList.Add(ResourceStrings.GetString(82398808))

            ' packet is typed Object, so the reply is read only through CallByName late binding;
            ' the packet object created in the version Select is discarded here.
            packet = objTarget.Request(objResponse, objSnmpAgent)

            ' Each read walks three members by late binding: a member of the reply, then an
            ' indexed member at the given position, then a member of that item, and finally
            ' ToString. A missing member fails only at run time, and because that is not an
            ' SnmpException it reaches the caller. Position 0 gives esName.
            esName = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' The brand is a fixed resource text and is not read from the device.
            esMarca = ResourceStrings.GetString(82433409)
            ' Positions 1 and 2 are used only by SaveInventoryReport.
            Dim esOid As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim esDescription As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            esStatus = String.Empty
            ' Position 3 is mapped to one of five resource texts; any other value leaves esStatus
            ' as the empty string set just above.
            esStatusValor = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            Select Case esStatusValor
                Case ResourceStrings.GetString(82437027)
                    esStatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    esStatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    esStatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    esStatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    esStatus = ResourceStrings.GetString(82436943)
            End Select

            ' Position 4, the printer name, appears in every report and detail line and in both
            ' alert calls, while position 5 goes only to SaveInventoryReport.
            esNomeImpressora = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim esSerial As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' For positions 6 and 7, a resource substring is stripped from the text before
            ' HexToString decodes it. The two results reach SaveInventoryReport as separate
            ' display texts.
            Dim esDisplayText1 As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim esDisplayText2 As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' The total comes from a separate QueryValueInt request, not from the reply, and sits
            ' outside the inner Try, so a failure here skips every later stage. Each report line
            ' joins the device name, serial, timestamp and printer name with the same separator
            ' resource, then adds a label resource and the number.
            PagTotalPb = QueryValueInt(ipAddress, communityName, communityVersion, ResourceStrings.GetString(82346648))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & esDataHora & ResourceStrings.GetString(82438990) & esNomeImpressora & ResourceStrings.GetString(82436922) & CStr(PagTotalPb))

            Try

                ' Three separately queried counters are added together. If any query throws or the
                ' sum overflows Integer, the catch below logs it and skips the difference,
                ' readings 11 to 14 and the extra counters.
                PagSoma = QueryValueInt(ipAddress, communityName, communityVersion, ResourceStrings.GetString(82352847)) + QueryValueInt(ipAddress, communityName, communityVersion, ResourceStrings.GetString(82347246)) + QueryValueInt(ipAddress, communityName, communityVersion, ResourceStrings.GetString(82353327))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & esDataHora & ResourceStrings.GetString(82438990) & esNomeImpressora & ResourceStrings.GetString(82443894) & CStr(PagSoma))

                ' Example: a PagTotalPb of 1000 and counters of 300 + 200 + 100 give a PagSoma of
                ' 600 and a PagDiferenca of 400. The result is negative when the counters exceed
                ' the total.
                PagDiferenca = PagTotalPb - PagSoma
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & esDataHora & ResourceStrings.GetString(82438990) & esNomeImpressora & ResourceStrings.GetString(82443870) & CStr(PagDiferenca))

                ' Positions 11 to 14 go through CInt, so non-numeric text throws. The catch below
                ' handles it, and the rest of this block is skipped.
                Dim leitura11 As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & esDataHora & ResourceStrings.GetString(82438990) & esNomeImpressora & ResourceStrings.GetString(82437526) & CStr(leitura11))

                Dim leitura12 As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & esDataHora & ResourceStrings.GetString(82438990) & esNomeImpressora & ResourceStrings.GetString(82437538) & CStr(leitura12))

                Dim leitura13 As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & esDataHora & ResourceStrings.GetString(82438990) & esNomeImpressora & ResourceStrings.GetString(82380239) & CStr(leitura13))

                Dim leitura14 As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & esDataHora & ResourceStrings.GetString(82438990) & esNomeImpressora & ResourceStrings.GetString(82390642) & CStr(leitura14))

                ' Two more separate queries. Example: A = 150 and B = 50 give a total of 200. The
                ' lines are written as the total, then B, then A.
                PagContadorA = QueryValueInt(ipAddress, communityName, communityVersion, ResourceStrings.GetString(82352429))
                PagContadorB = QueryValueInt(ipAddress, communityName, communityVersion, ResourceStrings.GetString(82353286))
                Dim PagContadorTotal As Integer = PagContadorB + PagContadorA
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & esDataHora & ResourceStrings.GetString(82438990) & esNomeImpressora & ResourceStrings.GetString(82437485) & CStr(PagContadorTotal))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & esDataHora & ResourceStrings.GetString(82438990) & esNomeImpressora & ResourceStrings.GetString(82347720) & CStr(PagContadorB))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & esDataHora & ResourceStrings.GetString(82438990) & esNomeImpressora & ResourceStrings.GetString(82347696) & CStr(PagContadorA))

            Catch ex As Exception

                ' Each log block is a banner, a timestamped stage message, the IP, the exception
                ' message and a closing banner. GravaLogError is then called once for the block.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82353232))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try


            '***********************************************************************************
            '
            ' Atualiza informações da cor da impressora (Toner/Marker e Level) 
            '
            '***********************************************************************************

            Try

                ' Each color uses a pair of positions, toner then level: 15/16 black, 17/18 cyan,
                ' 19/20 magenta, 21/22 yellow. If one color fails, the colors after it are
                ' skipped. Colors already passed to SaveSupplyLevel stay stored.
                esToner = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                ' The black record passes PagTotalPb as its page count, while the other three
                ' colors pass PagDiferenca. esSerialDoc and esTipoToner are re-read from _dh for
                ' every color.
                esSerialDoc = CStr(_dh.Spl_Serial_Doc)
                esTipo = ResourceStrings.GetString(82392178)
                esTipoToner = _dh.Toner
                ' A non-numeric level throws before this color's detail line and SaveSupplyLevel
                ' call, so that color and all later colors are skipped.
                levelToner = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                esCorToner = _dh.Color_Black
                ' The detail line fields, in order, are device name, serial, timestamp, printer
                ' name, page count, toner text, esSerialDoc, esTipo, esTipoToner, level and color,
                ' all joined with the same separator.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & esDataHora & ResourceStrings.GetString(82438990) & esNomeImpressora & ResourceStrings.GetString(82438990) & CStr(PagTotalPb) & ResourceStrings.GetString(82438990) & esToner & ResourceStrings.GetString(82438990) & esSerialDoc & ResourceStrings.GetString(82438990) & esTipo & ResourceStrings.GetString(82438990) & esTipoToner & ResourceStrings.GetString(82438990) & CStr(levelToner) & ResourceStrings.GetString(82438990) & esCorToner)
                ' The supply record uses esDataHoraInclusao, not the esDataHora written in the
                ' detail line.
                SaveSupplyLevel(_deviceName, _deviceSerial, esDataHoraInclusao, esName, esMarca, esNomeImpressora, esTipoToner, esCorToner, esToner, PagTotalPb, esSerialDoc, levelToner)

                esToner = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                esSerialDoc = CStr(_dh.Spl_Serial_Doc)
                esTipo = ResourceStrings.GetString(82392178)
                esTipoToner = _dh.Toner
                levelToner = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                esCorToner = _dh.Color_Cyan
                ' PagDiferenca here is 0 when the counter block failed before computing it.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & esDataHora & ResourceStrings.GetString(82438990) & esNomeImpressora & ResourceStrings.GetString(82438990) & CStr(PagDiferenca) & ResourceStrings.GetString(82438990) & esToner & ResourceStrings.GetString(82438990) & esSerialDoc & ResourceStrings.GetString(82438990) & esTipo & ResourceStrings.GetString(82438990) & esTipoToner & ResourceStrings.GetString(82438990) & CStr(levelToner) & ResourceStrings.GetString(82438990) & esCorToner)
                SaveSupplyLevel(_deviceName, _deviceSerial, esDataHoraInclusao, esName, esMarca, esNomeImpressora, esTipoToner, esCorToner, esToner, PagDiferenca, esSerialDoc, levelToner)

                esToner = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                esSerialDoc = CStr(_dh.Spl_Serial_Doc)
                esTipo = ResourceStrings.GetString(82392178)
                esTipoToner = _dh.Toner
                levelToner = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 20), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                esCorToner = _dh.Color_Magenta
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & esDataHora & ResourceStrings.GetString(82438990) & esNomeImpressora & ResourceStrings.GetString(82438990) & CStr(PagDiferenca) & ResourceStrings.GetString(82438990) & esToner & ResourceStrings.GetString(82438990) & esSerialDoc & ResourceStrings.GetString(82438990) & esTipo & ResourceStrings.GetString(82438990) & esTipoToner & ResourceStrings.GetString(82438990) & CStr(levelToner) & ResourceStrings.GetString(82438990) & esCorToner)
                SaveSupplyLevel(_deviceName, _deviceSerial, esDataHoraInclusao, esName, esMarca, esNomeImpressora, esTipoToner, esCorToner, esToner, PagDiferenca, esSerialDoc, levelToner)

                esToner = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 21), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                esSerialDoc = CStr(_dh.Spl_Serial_Doc)
                esTipo = ResourceStrings.GetString(82392178)
                esTipoToner = _dh.Toner
                levelToner = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 22), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                esCorToner = _dh.Color_Yellow
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & esDataHora & ResourceStrings.GetString(82438990) & esNomeImpressora & ResourceStrings.GetString(82438990) & CStr(PagDiferenca) & ResourceStrings.GetString(82438990) & esToner & ResourceStrings.GetString(82438990) & esSerialDoc & ResourceStrings.GetString(82438990) & esTipo & ResourceStrings.GetString(82438990) & esTipoToner & ResourceStrings.GetString(82438990) & CStr(levelToner) & ResourceStrings.GetString(82438990) & esCorToner)
                SaveSupplyLevel(_deviceName, _deviceSerial, esDataHoraInclusao, esName, esMarca, esNomeImpressora, esTipoToner, esCorToner, esToner, PagDiferenca, esSerialDoc, levelToner)

            Catch ex As Exception

                ' This block has the same shape as the counter log block, with a different stage
                ' message.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82353158))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            ' Both alert calls sit outside any inner Try, and their results are stored in Alertas
            ' and Eventos. The second call also receives the printer name, device name, serial and
            ' PagTotalPb.
            Alertas = GetDeviceAlerts(ipAddress, communityName, communityVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, communityName, communityVersion, esNomeImpressora, _deviceName, _deviceSerial, PagTotalPb)

            Try

                ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped for this
                ' device.
                WriteXMLData(ipAddress, communityName, communityVersion, esMarca, esName, esNomeImpressora, esDataHora)
                ' Receives only the values from positions 1 to 7, the fixed texts and the IP; no
                ' counters or levels reach the inventory record.
                SaveInventoryReport(_deviceName, _deviceSerial, esDataHora, esMarca, esName, esNomeImpressora, esSerial, esDescription, esStatus, esDisplayText1, esDisplayText2, ipAddress, esOid, esCampoA, esCampoB)

            Catch ex As Exception

                ' This log block has no IP entry, so it writes four lines instead of five.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

        Catch oEx As SnmpException

            ' Reached only for SnmpException, including one from QueryValueInt calls made outside
            ' the inner blocks; everything after the failing call is skipped.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82353588))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & oEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        Finally
            ' Runs on every exit path, including exceptions that propagate to the caller, and
            ' closes the target only if it was built.
            If objTarget IsNot Nothing Then objTarget.Close()
        End Try

    End Sub

End Class
