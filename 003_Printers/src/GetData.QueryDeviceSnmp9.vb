' Queries a networked printer over SNMP with SnmpSharpNet and turns the answers into report lines,
' supply readings, alert and event updates, an XML write and an inventory record. QueryDeviceSnmp9
' sends one Get request carrying eight OIDs and reads the replies by position. BuildCounterReport
' and BuildCounterReportBackup instead fetch each value through QueryValueText and QueryValueInt
' and derive totals from them. All three share the class buffers _reportLines and _detailLines,
' which they clear first, and read _deviceName, _deviceSerial, _dh and _deviceEvents without
' assigning them. SNMP failures go to _errorLog followed by a call to GravaLogError, and output
' failures have their own inner handler.
Imports SnmpSharpNet

Partial Public Class GetData
#Region "Variáveis Internas"
#End Region

    ''' <summary>
    ''' Gathers one device's identity, status and counter in a single SNMP Get, then appends report
    ''' lines, queries four supplies, refreshes Alertas and Eventos, and writes XML and inventory
    ''' output. The outer block handles only SnmpException; any other exception, such as CInt
    ''' failing on a non-numeric counter, propagates to the caller.
    ''' </summary>
    Private Sub QueryDeviceSnmp9(ByVal Ip As String, ByVal Comunidade As String, ByVal Versao As String, ByVal PB As Boolean)
        Try
            Dim result As Object
            Dim Serial As String
            Dim Contador As Integer
            Dim pdu As Pdu
            Dim DataHora As String
            Dim obj_C As String
            Dim Modelo As String
            Dim Estado As String
            Dim CodigoEstado As String
            Dim Param As AgentParameters
            Dim DataAtual As String
            ' The community string is wrapped in an OctetString inside AgentParameters; the
            ' protocol version is set on Param further down.
            Dim OctetString As New SnmpSharpNet.OctetString(Comunidade)
            Param = New AgentParameters(OctetString)
            ' TraySTR uses the same resource id as the two counter-report methods, but TrayMOD
            ' uses a different one; both are only passed through to SaveInventoryReport.
            Dim TraySTR As String = ResourceStrings.GetString(82439336)
            Dim TrayMOD As String = ResourceStrings.GetString(82437233)

            ' Two separate Date.Now readings in different formats: DataHora tags report lines, log
            ' entries and output, while DataAtual goes to the supply queries.
            DataHora = Format(Date.Now, ResourceStrings.GetString(82439080))
            DataAtual = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Both shared buffers are reset so lines from a previously polled device do not carry
            ' over into this one.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Versao is uppercased and trimmed before comparison, so letter case and surrounding
            ' spaces do not affect which protocol version is chosen.
            Select Case Versao.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    Param.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    Param.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    Param.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet
            End Select

            Dim ip_address As New IpAddress(Ip)
            ' UdpTarget arguments are the standard SNMP port 161, a 2000 ms timeout and a single
            ' retry.
            Dim target As New UdpTarget(ip_address, 161, 2000, 1)

            ' One Get PDU carries all eight OIDs, so the device answers them in a single round
            ' trip instead of one request per value.
            pdu = New Pdu(PduType.Get)
            pdu.VbList.Add(ResourceStrings.GetString(82401073))
            pdu.VbList.Add(ResourceStrings.GetString(82392063))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82408234))
            pdu.VbList.Add(ResourceStrings.GetString(82436187))
            pdu.VbList.Add(ResourceStrings.GetString(82436163))

            ' Finally closes the UDP target even when Request throws; an SnmpException then still
            ' reaches the outer handler.
            Try
                result = target.Request(pdu, Param)
            Finally
                target.Close()
            End Try
            obj_C = ResourceStrings.GetString(82408263)
            ' Every value below is read from the response through the same three-step late-bound
            ' CallByName chain, differing only in the index argument; the indices run from 0 to 7,
            ' matching the count of OIDs added to the PDU, and ToString turns each result into
            ' text.
            Modelo = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString

            'Verificações dos registros
            Dim Adicional As String = String.Empty
            Dim MacAddress As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim Nome As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Serial = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' CInt parses the counter text; this one value feeds the first report line, every
            ' QueryStatusSupply call and the event refresh.
            Contador = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' Three resource-defined substrings are stripped from the raw text before HexToString
            ' converts it; the next statement does the same for index 7.
            Dim DataAtivacao As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim InfoExtra As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' Estado stays empty when the status code matches none of the five cases. That empty
            ' value is what SaveInventoryReport receives.
            Estado = String.Empty
            ' Index 4 holds the status code, matched as text against five resource strings below.
            CodigoEstado = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Select Case CodigoEstado
                Case ResourceStrings.GetString(82437027)
                    Estado = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Estado = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Estado = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Estado = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Estado = ResourceStrings.GetString(82436943)
            End Select

            ' Every report line shares one prefix: device name, device serial, DataHora and the
            ' polled Serial joined by the same separator, then a label and a value; this first
            ' line carries Contador.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82436922) & CStr(Contador))

            ' These three counters are outside the batched Get, so each costs its own request
            ' through QueryValueInt.
            Dim Parcial1 As Integer = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82348219))
            Dim Parcial2 As Integer = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82348181))
            Dim Parcial3 As Integer = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82409273))

            ' Lines are written in the order Parcial1, Parcial3, Parcial2, each with its own label
            ' id, so readers of _reportLines see that sequence.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82380239) & CStr(Parcial1))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82390642) & CStr(Parcial3))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82396728) & CStr(Parcial2))

            ' Four supply queries share the device context and pass Contador for two parameters;
            ' they differ in three resource ids, the _dh supply kind and the colour, Color_Cyan
            ' for the toner and Color_Na for the rest.
            QueryStatusSupply(Ip, Comunidade, Versao, DataAtual, Contador, Contador, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, Modelo, obj_C, _deviceSerial, Serial)
            QueryStatusSupply(Ip, Comunidade, Versao, DataAtual, Contador, Contador, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner_Recovery_Box, _dh.Color_Na, Modelo, obj_C, _deviceSerial, Serial)
            QueryStatusSupply(Ip, Comunidade, Versao, DataAtual, Contador, Contador, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Staples, _dh.Color_Na, Modelo, obj_C, _deviceSerial, Serial)
            QueryStatusSupply(Ip, Comunidade, Versao, DataAtual, Contador, Contador, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Staple_Dust, _dh.Color_Na, Modelo, obj_C, _deviceSerial, Serial)

            'UPDATE ALERTAS
            Alertas = GetDeviceAlerts(Ip, Comunidade, Versao)
            ' Here alerts and events are refreshed before the XML and inventory output, whereas
            ' the counter-report methods refresh them afterwards; Eventos also receives the
            ' counter value.
            Eventos = _deviceEvents.GetDeviceAlerts(Ip, Comunidade, Versao, Serial, _deviceName, _deviceSerial, Contador)
            ' Output failures of any exception type are logged and swallowed here, so the method
            ' returns normally after logging them.
            Try
                WriteXMLData(Ip, Comunidade, Versao, obj_C, Modelo, Serial, DataHora)
                SaveInventoryReport(_deviceName, _deviceSerial, DataHora, obj_C, Modelo, Serial, Adicional, MacAddress, Estado, InfoExtra, DataAtivacao, Ip, Nome, TraySTR, TrayMOD)
            Catch ex As Exception
                ' Log block layout: a delimiter line, timestamped header, address and message
                ' lines, a closing delimiter, then GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ip)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch Error_Msg As SnmpException
            ' The SNMP error block uses a different header id from the output-error block, which
            ' keeps the two kinds of failure apart in the log.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ip)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Error_Msg.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Builds the counter report from individual queries instead of one batched Get: identity and
    ''' status through QueryValueText, counters through QueryValueInt, then six report lines, a
    ''' black toner query through QueryTonerLevels, output, and finally alerts and events.
    ''' </summary>
    Private Sub BuildCounterReport(ByVal Ip As String, ByVal Comunidade As String, ByVal Versao As String, ByVal PB As Boolean)
        Try
            Dim Serial As String
            Dim DataHora As String
            Dim Estado As String
            Dim ConsumoTotal As Integer
            Dim CodigoEstado As String
            Dim Modelo As String
            Dim obj_C As String
            Dim Parcial1 As Integer
            Dim Parcial2 As Integer
            Dim Parcial4 As Integer
            Dim TraySTR As String = ResourceStrings.GetString(82439336)
            Dim TrayMOD As String = ResourceStrings.GetString(82439333)

            DataHora = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim DataAtual As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            _detailLines.Clear()

            ' Each QueryValueText call is a separate request to the device; DataAtivacao and
            ' InfoExtra use the same OID resource ids as indices 6 and 7 of the batched request in
            ' QueryDeviceSnmp9, but here their text is kept without HexToString.
            Modelo = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82386066))
            obj_C = ResourceStrings.GetString(82408263)
            Dim Nome As String = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82408655))
            Dim MacAddress As String = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82442456))
            Serial = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82390088))
            Dim DataAtivacao As String = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82436187))
            Dim InfoExtra As String = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82436163))
            Dim Adicional As String = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82349264))

            Estado = String.Empty
            ' Status is decoded with the same five code-to-text pairs as QueryDeviceSnmp9, and an
            ' unmatched code leaves Estado empty.
            CodigoEstado = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82442432))
            Select Case CodigoEstado
                Case ResourceStrings.GetString(82437027)
                    Estado = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Estado = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Estado = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Estado = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Estado = ResourceStrings.GetString(82436943)
            End Select

            ConsumoTotal = 0
            ' Example: Parcial1 1200 and Parcial2 300 give ConsumoTotal 1500; with the two summed
            ' reads at 900 and 400, Parcial4 is 1300 and Diferenca is 200. Integer addition is
            ' overflow-checked in VB by default, so a sum past Int32.MaxValue throws
            ' OverflowException, which the SnmpException handler does not catch.
            Parcial1 = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82408471))
            Parcial2 = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82409131))
            Dim Parcial3 As Integer = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82409325))
            ' Parcial4 adds two separate counter reads, each its own QueryValueInt request.
            Parcial4 = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82408933)) + QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82409375))
            ConsumoTotal = Parcial1 + Parcial2
            ' Diferenca goes negative when Parcial4 exceeds ConsumoTotal, and it is written out as
            ' is.
            Dim Diferenca As Integer = ConsumoTotal - Parcial4

            ' Six lines in fixed order: total, Parcial1, Parcial2, Parcial4, Diferenca, Parcial3;
            ' the label id on the Parcial4 line is the one QueryDeviceSnmp9 uses for its Parcial1.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82436922) & CStr(ConsumoTotal))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82437526) & CStr(Parcial1))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82437538) & CStr(Parcial2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82380239) & CStr(Parcial4))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82379870) & CStr(Diferenca))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82437485) & CStr(Parcial3))

            ' ConsumoTotal fills both counter parameters, as Contador does in QueryDeviceSnmp9,
            ' and the three resource ids match that method's toner query; only the Color_Black
            ' toner is queried.
            QueryTonerLevels(Ip, Comunidade, Versao, DataAtual, ConsumoTotal, ConsumoTotal, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, Modelo, obj_C, _deviceSerial, Serial)
            Try
                WriteXMLData(Ip, Comunidade, Versao, obj_C, Modelo, Serial, DataHora)
                SaveInventoryReport(_deviceName, _deviceSerial, DataHora, obj_C, Modelo, Serial, Adicional, MacAddress, Estado, InfoExtra, DataAtivacao, Ip, Nome, TraySTR, TrayMOD)
            Catch ex As Exception
                ' Unlike QueryDeviceSnmp9, this output-error block logs only the header and the
                ' exception message, with no address line.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            'UPDATE ALERTAS
            Alertas = GetDeviceAlerts(Ip, Comunidade, Versao)
            ' Alerts and events are refreshed after the output step, so they still update when
            ' WriteXMLData or SaveInventoryReport fails, since that failure is swallowed above; an
            ' earlier SnmpException skips them entirely.
            Eventos = _deviceEvents.GetDeviceAlerts(Ip, Comunidade, Versao, Serial, _deviceName, _deviceSerial, ConsumoTotal)
        Catch Error_Msg As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' The header id here differs from the one in QueryDeviceSnmp9's SNMP block, so log
            ' entries show which routine failed.
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392920))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ip)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Error_Msg.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Repeats BuildCounterReport step for step with identical resource ids and calls, so a change
    ''' made to one does not carry over to the other.
    ''' </summary>
    Private Sub BuildCounterReportBackup(ByVal Ip As String, ByVal Comunidade As String, ByVal Versao As String, ByVal PB As Boolean)
        Try
            Dim Serial As String
            Dim DataHora As String
            Dim Estado As String
            Dim ConsumoTotal As Integer
            Dim CodigoEstado As String
            Dim Modelo As String
            Dim obj_C As String
            Dim Parcial1 As Integer
            Dim Parcial2 As Integer
            Dim Parcial4 As Integer
            Dim TraySTR As String = ResourceStrings.GetString(82439336)
            Dim TrayMOD As String = ResourceStrings.GetString(82439333)

            DataHora = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim DataAtual As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            _detailLines.Clear()

            ' As in BuildCounterReport, each value costs one device request, and status, counters
            ' and report lines follow the same order.
            Modelo = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82386066))
            obj_C = ResourceStrings.GetString(82408263)
            Dim Nome As String = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82408655))
            Dim MacAddress As String = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82442456))
            Serial = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82390088))
            Dim DataAtivacao As String = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82436187))
            Dim InfoExtra As String = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82436163))
            Dim Adicional As String = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82349264))

            Estado = String.Empty
            CodigoEstado = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82442432))
            Select Case CodigoEstado
                Case ResourceStrings.GetString(82437027)
                    Estado = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Estado = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Estado = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Estado = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Estado = ResourceStrings.GetString(82436943)
            End Select

            ConsumoTotal = 0
            Parcial1 = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82408471))
            Parcial2 = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82409131))
            Dim Parcial3 As Integer = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82409325))
            ' Parcial4 again sums two separate reads before being subtracted from ConsumoTotal.
            Parcial4 = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82408933)) + QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82409375))
            ConsumoTotal = Parcial1 + Parcial2
            Dim Diferenca As Integer = ConsumoTotal - Parcial4

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82436922) & CStr(ConsumoTotal))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82437526) & CStr(Parcial1))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82437538) & CStr(Parcial2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82380239) & CStr(Parcial4))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82379870) & CStr(Diferenca))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataHora & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82437485) & CStr(Parcial3))

            ' The toner query gets ConsumoTotal for both counter parameters, matching the other
            ' counter-report method.
            QueryTonerLevels(Ip, Comunidade, Versao, DataAtual, ConsumoTotal, ConsumoTotal, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, Modelo, obj_C, _deviceSerial, Serial)
            Try
                WriteXMLData(Ip, Comunidade, Versao, obj_C, Modelo, Serial, DataHora)
                SaveInventoryReport(_deviceName, _deviceSerial, DataHora, obj_C, Modelo, Serial, Adicional, MacAddress, Estado, InfoExtra, DataAtivacao, Ip, Nome, TraySTR, TrayMOD)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            'UPDATE ALERTAS
            Alertas = GetDeviceAlerts(Ip, Comunidade, Versao)
            ' The event refresh receives ConsumoTotal as its counter and runs only if no
            ' SnmpException was thrown earlier.
            Eventos = _deviceEvents.GetDeviceAlerts(Ip, Comunidade, Versao, Serial, _deviceName, _deviceSerial, ConsumoTotal)
        Catch Error_Msg As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' The same header id as BuildCounterReport's SNMP block, so the log does not tell
            ' these two methods apart.
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392920))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ip)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Error_Msg.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

End Class
