' Polls one networked printer over SNMP and turns the replies into counter report lines, supply
' readings and an inventory record. Each of the two Subs sends one GET for a fixed list of OIDs
' and reads the reply bindings by position. It then reads further counters through QueryValueInt
' and makes one QueryTonerLevels call per supply. Both Subs clear the shared _reportLines and
' _detailLines first, fill _reportLines, and finish with WriteXMLData followed by
' SaveInventoryReport. Failures go to _errorLog as a framed block of entries, followed by a call
' to GravaLogError.
Imports System.Management
Imports SnmpSharpNet
Imports System.Net
Imports System.Net.Sockets
Imports System.ServiceProcess
Imports System.Data.OleDb

Partial Public Class GetData

#Region " Informações Histórico "

#End Region

#Region " Propriedades Públicas "

#End Region

#Region " Objetos "

#End Region

#Region " Impressões Coloridas "
    '****************************************
    '* Dados da Bizhub Multifuncionais
    '****************************************
    Private Sub PollDeviceSnmp5(ByVal ipAddr As String,
                   ByVal comm As String,
                   ByVal ver As String,
                   ByVal flagprint As Boolean)
        ' Reads identification, status and the main counter in one GET, derives page totals from
        ' separate counter reads, records supply levels and alerts, then saves. Only SnmpException
        ' is caught at this level, so any other exception raised before the inner save block
        ' leaves this Sub unhandled, for example a failed CInt conversion.
        Try
            'Definir um ip address para o target
            Dim communityString As New OctetString(comm)
            ' The same comm and ver are passed on unchanged to QueryValueInt, QueryTonerLevels and
            ' both alert readers below.
            Dim oAgentParam As New AgentParameters(communityString)
            ' Aux1 and Aux2 differ between the two device families and reach SaveInventoryReport
            ' as its last two arguments.
            Dim Aux1 As String = ResourceStrings.GetString(82443000)
            Dim Aux2 As String = ResourceStrings.GetString(82437233)
            ' Both timestamps are taken once, so every report line of this poll carries the same
            ' Disp even though polling takes several round trips. DispHomolog uses a second format
            ' and goes only to QueryTonerLevels.
            Dim Disp As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim DispHomolog As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Clearing the shared collections makes the lines gathered below belong to this device
            ' only. Anything a previous poll left in them is discarded here.
            _reportLines.Clear()
            _detailLines.Clear()

            Dim pktReceive As Object

            ' The version text is upper-cased and trimmed before matching, so letter case and
            ' surrounding spaces in ver do not matter. If ver matches none of the three cases,
            ' oAgentParam keeps the version it was constructed with and the request is still sent.
            Select Case ver.ToUpper.Trim
                ' Criar novo Snmp v1 packet
                Case ResourceStrings.GetString(82414588)
                    oAgentParam.Version = SnmpVersion.Ver1
                    pktReceive = New SnmpV1Packet

                    ' Criar novo Snmp v2 packet
                Case ResourceStrings.GetString(82414568)
                    oAgentParam.Version = SnmpVersion.Ver2
                    pktReceive = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    oAgentParam.Version = SnmpVersion.Ver3
                    pktReceive = New SnmpV3Packet()

            End Select

            ' Throws an exception if this isn't an IP address
            Dim Ip As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(ipAddr)
            ' Port 161 is the SNMP agent port, with a 2000 ms timeout and one retry. The Finally
            ' below closes the target whether or not Request succeeds.
            Dim PrinterTarget As UdpTarget = New UdpTarget(Ip, 161, 2000, 1)
            Dim SnmpPacket As Pdu = New Pdu(PduType.Get)

            ' The order of these eight Adds fixes the reply positions read below: 0 model, 1
            ' indice1, 2 Des, 3 Sn, 4 raw device status, 5 main counter, and 6 and 7 the two
            ' status strings. Reordering or inserting an OID means renumbering every VbList index
            ' that follows.
            SnmpPacket.VbList.Add(ResourceStrings.GetString(82401073))
            SnmpPacket.VbList.Add(ResourceStrings.GetString(82392063))
            SnmpPacket.VbList.Add(ResourceStrings.GetString(82391976))
            SnmpPacket.VbList.Add(ResourceStrings.GetString(82439209))
            SnmpPacket.VbList.Add(ResourceStrings.GetString(82436139))
            SnmpPacket.VbList.Add(ResourceStrings.GetString(82408234))
            SnmpPacket.VbList.Add(ResourceStrings.GetString(82436187))
            SnmpPacket.VbList.Add(ResourceStrings.GetString(82436163))

            ' Enviar o GET request
            Try
                ' pktReceive is declared Object, so every Pdu and VbList access after this line is
                ' late-bound and resolved at run time against whatever Request returns.
                pktReceive = PrinterTarget.Request(SnmpPacket, oAgentParam)
            Finally
                PrinterTarget.Close()
            End Try

            ' Mrc is a fixed resource string, not a device reply, so every device polled by this
            ' Sub records the same value.
            Dim Mrc As String = ResourceStrings.GetString(82408263)
            Dim Mdl As String = pktReceive.Pdu.VbList(0).Value.ToString
            Dim Notes As String = String.Empty
            Dim Sn As String = pktReceive.Pdu.VbList(3).Value.ToString
            Dim Des As String = pktReceive.Pdu.VbList(2).Value.ToString
            Dim indice1 As String = pktReceive.Pdu.VbList(1).Value.ToString
            ' CInt is applied to the text of binding 5, so a non-numeric reply raises
            ' InvalidCastException, which the outer handler does not catch. Cont feeds the first
            ' report line, the Total_Mono calculation and every QueryTonerLevels call.
            Dim Cont As Integer = CInt(pktReceive.Pdu.VbList(5).Value.ToString)
            ' The three substrings are removed before HexToString. Status 1 comes from binding 6
            ' and status 2 from binding 7, and SaveInventoryReport takes them in the order 2 then
            ' 1.
            Dim Hp_Printer_Status_1 As String = HexToString(pktReceive.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Hp_Printer_Status_2 As String = HexToString(pktReceive.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' Device_Status starts empty and stays empty when the raw value of binding 4 matches
            ' none of the five cases. Each matching case replaces the raw code with a resource
            ' text.
            Dim Device_Status As String = String.Empty
            Select Case pktReceive.Pdu.VbList(4).Value.ToString
                Case ResourceStrings.GetString(82437027)
                    Device_Status = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)
                    Device_Status = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)
                    Device_Status = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)
                    Device_Status = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)
                    Device_Status = ResourceStrings.GetString(82436943)

            End Select

            ' Every report line shares one prefix: device name, serial, Disp and indice1 joined by
            ' the same separator, then a label string and a number. This first line carries the
            ' raw counter Cont.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Disp & ResourceStrings.GetString(82438990) & indice1 & ResourceStrings.GetString(82436922) & Cont)

            ' All totals start at zero and are then filled from QueryValueInt, so what that method
            ' returns for an unreadable OID flows straight into these sums.
            Dim Total_Printer As Integer = 0
            Dim Total_Color_Printer As Integer = 0
            Dim Total_Mono_Printer As Integer = 0
            Dim Total_Mono As Integer = 0
            Dim Total_Page As Integer = 0
            Dim Total_Other As Integer = 0
            Dim Total_Extra As Integer = 0

            ' Total_Page is the sum of two counter OIDs, and Total_Mono is what remains of Cont
            ' after subtracting it. Example: Cont 1500 with reads of 400 and 100 gives Total_Page
            ' 500 and Total_Mono 1000. If the two reads exceed Cont, Total_Mono goes negative.
            Total_Page = QueryValueInt(ipAddr, comm, ver, ResourceStrings.GetString(82408471)) + QueryValueInt(ipAddr, comm, ver, ResourceStrings.GetString(82409131))
            Total_Mono = Cont - Total_Page
            ' Six counter OIDs add up to Total_Color_Printer and two more make Total_Mono_Printer.
            ' Total_Printer is their sum, so 300 colour plus 200 mono gives 500.
            Total_Color_Printer = QueryValueInt(ipAddr, comm, ver, ResourceStrings.GetString(82409081)) + QueryValueInt(ipAddr, comm, ver, ResourceStrings.GetString(82408883)) + QueryValueInt(ipAddr, comm, ver, ResourceStrings.GetString(82409047)) + QueryValueInt(ipAddr, comm, ver, ResourceStrings.GetString(82408997)) + QueryValueInt(ipAddr, comm, ver, ResourceStrings.GetString(82409459)) + QueryValueInt(ipAddr, comm, ver, ResourceStrings.GetString(82409409))
            Total_Mono_Printer = QueryValueInt(ipAddr, comm, ver, ResourceStrings.GetString(82409375)) + QueryValueInt(ipAddr, comm, ver, ResourceStrings.GetString(82408933))
            Total_Printer = Total_Mono_Printer + Total_Color_Printer
            ' Total_Other and Total_Extra are single reads with no arithmetic applied.
            Total_Other = QueryValueInt(ipAddr, comm, ver, ResourceStrings.GetString(82409325))
            Total_Extra = QueryValueInt(ipAddr, comm, ver, ResourceStrings.GetString(82409273))

            ' These seven lines follow the Cont line in a fixed order: Total_Page, Total_Mono,
            ' Total_Printer, Total_Mono_Printer, Total_Color_Printer, Total_Extra, Total_Other.
            ' Each one has its own label string.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Disp & ResourceStrings.GetString(82438990) & indice1 & ResourceStrings.GetString(82443894) & Total_Page)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Disp & ResourceStrings.GetString(82438990) & indice1 & ResourceStrings.GetString(82443870) & Total_Mono)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Disp & ResourceStrings.GetString(82438990) & indice1 & ResourceStrings.GetString(82380239) & Total_Printer)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Disp & ResourceStrings.GetString(82438990) & indice1 & ResourceStrings.GetString(82380222) & Total_Mono_Printer)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Disp & ResourceStrings.GetString(82438990) & indice1 & ResourceStrings.GetString(82380196) & Total_Color_Printer)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Disp & ResourceStrings.GetString(82438990) & indice1 & ResourceStrings.GetString(82390642) & Total_Extra)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Disp & ResourceStrings.GetString(82438990) & indice1 & ResourceStrings.GetString(82437485) & Total_Other)

            ' Each call passes three OID strings for one supply, plus its supply type from _dh and
            ' a colour. The four toner colours come first, then the four imaging units, then the
            ' colourless parts. Cont and Total_Mono are passed unchanged to every call.
            QueryTonerLevels(ipAddr, comm, ver, DispHomolog, Cont, Total_Mono, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, Mdl, Mrc, _deviceSerial, indice1)
            QueryTonerLevels(ipAddr, comm, ver, DispHomolog, Cont, Total_Mono, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, Mdl, Mrc, _deviceSerial, indice1)
            QueryTonerLevels(ipAddr, comm, ver, DispHomolog, Cont, Total_Mono, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, Mdl, Mrc, _deviceSerial, indice1)
            QueryTonerLevels(ipAddr, comm, ver, DispHomolog, Cont, Total_Mono, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, Mdl, Mrc, _deviceSerial, indice1)

            ' The Konica_Imaging_Unit member is converted with CStr before being passed, as are
            ' the two Konica filter members below.
            QueryTonerLevels(ipAddr, comm, ver, DispHomolog, Cont, Total_Mono, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), CStr(_dh.Konica_Imaging_Unit), _dh.Color_Cyan, Mdl, Mrc, _deviceSerial, indice1)
            QueryTonerLevels(ipAddr, comm, ver, DispHomolog, Cont, Total_Mono, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), CStr(_dh.Konica_Imaging_Unit), _dh.Color_Magenta, Mdl, Mrc, _deviceSerial, indice1)
            QueryTonerLevels(ipAddr, comm, ver, DispHomolog, Cont, Total_Mono, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), CStr(_dh.Konica_Imaging_Unit), _dh.Color_Yellow, Mdl, Mrc, _deviceSerial, indice1)
            QueryTonerLevels(ipAddr, comm, ver, DispHomolog, Cont, Total_Mono, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), CStr(_dh.Konica_Imaging_Unit), _dh.Color_Black, Mdl, Mrc, _deviceSerial, indice1)

            ' Developer is recorded against black only. Fuser, transfer kit, roller and the two
            ' filters all use Color_Na.
            QueryTonerLevels(ipAddr, comm, ver, DispHomolog, Cont, Total_Mono, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Developer, _dh.Color_Black, Mdl, Mrc, _deviceSerial, indice1)
            QueryTonerLevels(ipAddr, comm, ver, DispHomolog, Cont, Total_Mono, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.Fuser, _dh.Color_Na, Mdl, Mrc, _deviceSerial, indice1)

            QueryTonerLevels(ipAddr, comm, ver, DispHomolog, Cont, Total_Mono, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), _dh.Image_Transfer_Kit, _dh.Color_Na, Mdl, Mrc, _deviceSerial, indice1)
            QueryTonerLevels(ipAddr, comm, ver, DispHomolog, Cont, Total_Mono, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), _dh.Transfer_Roller, _dh.Color_Na, Mdl, Mrc, _deviceSerial, indice1)
            QueryTonerLevels(ipAddr, comm, ver, DispHomolog, Cont, Total_Mono, ResourceStrings.GetString(82410064), ResourceStrings.GetString(82410037), ResourceStrings.GetString(82410006), CStr(_dh.Konica_Ozone_Filter), _dh.Color_Na, Mdl, Mrc, _deviceSerial, indice1)
            QueryTonerLevels(ipAddr, comm, ver, DispHomolog, Cont, Total_Mono, ResourceStrings.GetString(82410475), ResourceStrings.GetString(82410444), ResourceStrings.GetString(82410401), CStr(_dh.Konica_Toner_Filter), _dh.Color_Na, Mdl, Mrc, _deviceSerial, indice1)

            ' Recupera os dados de alertas do device
            Alertas = GetDeviceAlerts(ipAddr, comm, ver)
            ' Alertas comes from this class's GetDeviceAlerts. Eventos comes from the
            ' _deviceEvents object, which also receives indice1, the device name, serial and Cont.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddr, comm, ver, indice1, _deviceName, _deviceSerial, Cont)

            ' Grava os dados em um arquivo XML para posterior
            ' manipulação.
            Try
                ' WriteXMLData runs first, so if it throws, SaveInventoryReport is skipped and the
                ' handler below logs the failure instead.
                WriteXMLData(ipAddr, comm, ver, Mrc, Mdl, indice1, Disp)
                ' Notes is never changed in this Sub, so it always reaches SaveInventoryReport
                ' empty.
                SaveInventoryReport(_deviceName, _deviceSerial, Disp, Mrc, Mdl, indice1, Notes, Sn, Device_Status, Hp_Printer_Status_2, Hp_Printer_Status_1, ipAddr, Des, Aux1, Aux2)

            Catch exC As Exception
                ' Registra os erros para tratamento posterior
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' Each middle entry gets a fresh timestamp in the Disp format, so it can differ
                ' from Disp by the time the poll took. The same delimiter string opens and closes
                ' the block.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddr)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exC.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' Grava o log de erro
                GravaLogError()
            End Try


        Catch ex As SnmpSharpNet.SnmpException
            ' Registra os erros para tratamento posterior
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' This block mirrors the save-failure block above but uses a different heading string,
            ' so a failed SNMP exchange can be told apart from a failed save.
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddr)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' Grava o log de erro
            GravaLogError()
        End Try

    End Sub
    '****************************************
    '* Informações do device
    '****************************************
    Private Sub PollHomologatedDevice(ByVal ipAddr As String,
                   ByVal comm As String,
                   ByVal ver As String,
                   ByVal flagprint As Boolean)
        ' Polls the second device family: one GET for model, description, serial, status and
        ' indice1, then separate black and colour counter reads, with its own set of supplies.
        ' DeviceHomolog is set before any network activity, so it holds this value even when the
        ' poll fails.
        Try
            DeviceHomolog = ResourceStrings.GetString(82437252)
            'Definir um ip address para o target
            Dim communityString As New OctetString(comm)
            Dim oAgentParam As New AgentParameters(communityString)
            ' This family's own Aux pair, which reaches SaveInventoryReport as its last two
            ' arguments.
            Dim Aux1 As String = ResourceStrings.GetString(82439336)
            Dim Aux2 As String = ResourceStrings.GetString(82439333)
            Dim Disp As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim DispHomolog As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            _detailLines.Clear()

            Dim pktReceive As Object

            ' Same version selection as in PollDeviceSnmp5. If ver matches no case, the
            ' constructed version is kept.
            Select Case ver.ToUpper.Trim
                ' Criar novo Snmp v1 packet
                Case ResourceStrings.GetString(82414588)
                    oAgentParam.Version = SnmpVersion.Ver1
                    pktReceive = New SnmpV1Packet

                    ' Criar novo Snmp v2 packet
                Case ResourceStrings.GetString(82414568)
                    oAgentParam.Version = SnmpVersion.Ver2
                    pktReceive = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    oAgentParam.Version = SnmpVersion.Ver3
                    pktReceive = New SnmpV3Packet()

            End Select

            ' Throws an exception if this isn't an IP address
            Dim Ip As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(ipAddr)
            Dim PrinterTarget As UdpTarget = New UdpTarget(Ip, 161, 2000, 1)
            Dim SnmpPacket As Pdu = New Pdu(PduType.Get)

            ' The order of these six Adds fixes the reply positions: 0 model, 1 Des, 2 Sn, 3 raw
            ' status, 5 indice1. Reordering an OID means renumbering the VbList indices below.
            SnmpPacket.VbList.Add(ResourceStrings.GetString(82386066))
            SnmpPacket.VbList.Add(ResourceStrings.GetString(82439233))
            SnmpPacket.VbList.Add(ResourceStrings.GetString(82442456))
            SnmpPacket.VbList.Add(ResourceStrings.GetString(82442432))
            SnmpPacket.VbList.Add(ResourceStrings.GetString(82439498))
            SnmpPacket.VbList.Add(ResourceStrings.GetString(82390088))

            ' Enviar o GET request
            Try
                pktReceive = PrinterTarget.Request(SnmpPacket, oAgentParam)
            Finally
                PrinterTarget.Close()
            End Try

            ' Mrc is the same fixed resource string used by PollDeviceSnmp5.
            Dim Mdl As String = pktReceive.Pdu.VbList(0).Value.ToString
            Dim Mrc As String = ResourceStrings.GetString(82408263)
            Dim Des As String = pktReceive.Pdu.VbList(1).Value.ToString
            Dim Sn As String = pktReceive.Pdu.VbList(2).Value.ToString
            pktReceive.Pdu.VbList(4).Value.ToString()

            Dim Device_Status As String = String.Empty
            ' Same five status mappings as the first Sub, but read from binding 3 here. An
            ' unmatched value leaves Device_Status empty.
            Select Case pktReceive.Pdu.VbList(3).Value.ToString
                Case ResourceStrings.GetString(82437027)
                    Device_Status = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)
                    Device_Status = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)
                    Device_Status = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)
                    Device_Status = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)
                    Device_Status = ResourceStrings.GetString(82436943)

            End Select

            Dim indice1 As String = pktReceive.Pdu.VbList(5).Value.ToString
            ' This family supplies no status strings, so SaveInventoryReport receives empty values
            ' for both.
            Dim Hp_Printer_Status_2 As String = String.Empty
            Dim Hp_Printer_Status_1 As String = String.Empty
            Dim Notes As String = String.Empty

            Dim indice As Integer = 0
            ' Reuses counter OIDs from PollDeviceSnmp5. The pair summed into Total_Page there
            ' becomes separate black and colour counts here. Total_Kit sums the same two OIDs as
            ' Total_Mono_Printer there, and Total_Other reads the same OID.
            Dim Cont_Preto As Integer = QueryValueInt(ipAddr, comm, ver, ResourceStrings.GetString(82408471))
            Dim Cont_Color As Integer = QueryValueInt(ipAddr, comm, ver, ResourceStrings.GetString(82409131))
            Dim Total_Other As Integer = QueryValueInt(ipAddr, comm, ver, ResourceStrings.GetString(82409325))
            Dim Total_Kit As Integer = QueryValueInt(ipAddr, comm, ver, ResourceStrings.GetString(82408933)) + QueryValueInt(ipAddr, comm, ver, ResourceStrings.GetString(82409375))

            ' indice takes the place of the device counter used in the first Sub. For example, 800
            ' black plus 200 colour gives 1000. That value becomes the first report line and both
            ' counter arguments of every QueryTonerLevels call.
            indice = Cont_Preto + Cont_Color

            ' Five lines in the shared prefix format: combined count, black, colour, Total_Kit and
            ' Total_Other. The combined count uses the same label as Cont in the first Sub, and
            ' Total_Kit uses the same label as Total_Printer there.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Disp & ResourceStrings.GetString(82438990) & indice1 & ResourceStrings.GetString(82436922) & indice)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Disp & ResourceStrings.GetString(82438990) & indice1 & ResourceStrings.GetString(82437526) & Cont_Preto)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Disp & ResourceStrings.GetString(82438990) & indice1 & ResourceStrings.GetString(82437538) & Cont_Color)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Disp & ResourceStrings.GetString(82438990) & indice1 & ResourceStrings.GetString(82380239) & Total_Kit)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Disp & ResourceStrings.GetString(82438990) & indice1 & ResourceStrings.GetString(82437485) & Total_Other)

            ' Reuses OID triples from PollDeviceSnmp5 but pairs them with different supply types
            ' and colours, so the same OIDs are recorded differently for each family. indice fills
            ' both counter arguments.
            QueryTonerLevels(ipAddr, comm, ver, DispHomolog, indice, indice, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, Mdl, Mrc, _deviceSerial, indice1)
            QueryTonerLevels(ipAddr, comm, ver, DispHomolog, indice, indice, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, Mdl, Mrc, _deviceSerial, indice1)
            QueryTonerLevels(ipAddr, comm, ver, DispHomolog, indice, indice, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Developer, _dh.Color_Black, Mdl, Mrc, _deviceSerial, indice1)
            QueryTonerLevels(ipAddr, comm, ver, DispHomolog, indice, indice, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Fuser, _dh.Color_Na, Mdl, Mrc, _deviceSerial, indice1)
            QueryTonerLevels(ipAddr, comm, ver, DispHomolog, indice, indice, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), CStr(_dh.Konica_Imaging_Unit), _dh.Color_Na, Mdl, Mrc, _deviceSerial, indice1)
            QueryTonerLevels(ipAddr, comm, ver, DispHomolog, indice, indice, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Transfer_Roller, _dh.Color_Na, Mdl, Mrc, _deviceSerial, indice1)
            QueryTonerLevels(ipAddr, comm, ver, DispHomolog, indice, indice, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), CStr(_dh.Konica_Ozone_Filter), _dh.Color_Na, Mdl, Mrc, _deviceSerial, indice1)
            QueryTonerLevels(ipAddr, comm, ver, DispHomolog, indice, indice, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), CStr(_dh.Konica_Toner_Filter), _dh.Color_Na, Mdl, Mrc, _deviceSerial, indice1)


            Try
                ' Same save order as the first Sub: if WriteXMLData throws, SaveInventoryReport
                ' does not run.
                WriteXMLData(ipAddr, comm, ver, Mrc, Mdl, indice1, Disp)
                SaveInventoryReport(_deviceName, _deviceSerial, Disp, Mrc, Mdl, indice1, Notes, Sn, Device_Status, Hp_Printer_Status_2, Hp_Printer_Status_1, ipAddr, Des, Aux1, Aux2)

            Catch exC As Exception
                ' Registra os erros para tratamento posterior
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' Unlike the SNMP handler below, this block logs the message without ipAddr.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exC.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                ' Grava o log de erro
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' Registra os erros para tratamento posterior
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' Uses a heading string different from the one in PollDeviceSnmp5, so the log shows
            ' which family's poll failed.
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392920))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddr)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' Grava o log de erro
            GravaLogError()
        End Try


    End Sub

#End Region

End Class
