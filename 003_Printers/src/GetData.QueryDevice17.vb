' Polls one printer over SNMP with a single GET and turns the reply into counter lines. It then
' hands the same device identity and timestamps to the class's alert, component, XML and inventory
' routines. QueryDevice17 builds the request from 19 OIDs held in resources and reads each reply
' value by position through late-bound calls. It writes one line per counter into the shared
' _reportLines list, which it clears first. It then fills Alertas and Eventos, clears the shared
' _detailLines list and calls PollPrinterStatus once per unit, before WriteXMLData and
' SaveInventoryReport run in that order, with failures written as framed blocks into _errorLog and
' flushed through GravaLogError.
Imports TorneRo.Resources.Library
Imports SnmpSharpNet
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Text
Imports System.Data.SqlClient

Partial Public Class GetData


#Region " Declaraçao de Variaveis "

#End Region

    ''' <summary>
    ''' The ip, comm and version arguments drive this device's own request. They are also forwarded
    ''' unchanged to GetDeviceAlerts, the event reader, every PollPrinterStatus call and
    ''' WriteXMLData, so each helper talks to the same agent with the same community. Me._deviceName
    ''' and Me._deviceSerial must already be set before the call, because they head every report
    ''' line and select the model-specific counter adjustments.
    ''' </summary>
    Private Sub QueryDevice17(ByVal ip As String, _
                   ByVal comm As String, _
                   ByVal version As String, _
                   ByVal enablePM As Boolean)

        ' Only SnmpSharpNet.SnmpException is caught here. Any other exception raised before the
        ' inner Try near the end leaves this method and reaches the caller, for example a reply
        ' value that cannot convert to Integer or a status string with too few fields.
        Try

            Dim Leituras, EventosLdv, TotalPaginasSeparadas As String
            ' These counters are Integer although every reply value is read as a string, so the
            ' assignments below rely on implicit conversion. A value that is not a whole number
            ' throws InvalidCastException, and one outside Integer range throws OverflowException,
            ' and neither is handled in this method.
            Dim TotalPaginasImpressas, TotalPaginasEnviadasFax As Integer
            Dim TotalPainelFrontal, PainelFrontal_Copiador As Integer
            ' These eight variables hold reply positions 10 through 17 in declaration order. The
            ' report lines below pair them with labels and sums by position, so a change should
            ' follow the positions and labels rather than the variable names.
            Dim Black_A4, Black_Total_Revestimento, Cyan_A4, Cyan_Total_Revestimento, Magenta_A4, Magenta_Total_Revestimento, Yellow_A4, Yellow_Total_Revestimento As Integer
            ' ValorDescrum is the raw reply at position 6, and ColorDescrum is the resource text
            ' it maps to. Only ColorDescrum reaches SaveInventoryReport.
            Dim ValorDescrum, ColorDescrum As String

            ' The community text from the comm argument goes into AgentParameters, which the
            ' Select below completes with a protocol version before the request is sent.
            Dim community As New OctetString(comm)
            Dim parametros As New AgentParameters(community)

            ' These come from resources, not from the comm and version parameters, and are what
            ' SaveInventoryReport receives.
            Dim SNMP_Comunity As String = ResourceStrings.GetString(82443000)
            Dim SNMP_Version As String = ResourceStrings.GetString(82437233)

            ' The reply is held as Object, so the reads below work through CallByName late binding
            ' whatever concrete packet type the request returns.
            Dim _pdu As Pdu
            Dim packet As Object

            ' Data e Hora do Procedimento da MPS
            EventosLdv = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))

            ' Data e Hora do Processo
            Leituras = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))

            ' The list is cleared before the request is sent. A call that then fails with an SNMP
            ' error leaves _reportLines empty rather than still holding the previous device's
            ' lines.
            Me._reportLines.Clear()

            ' Verificando a versão do SNMP
            Select Case version.ToUpper().Trim
                ' The version text is uppercased and trimmed before comparison, so these resource
                ' values only match if they are themselves uppercase with no surrounding spaces.
                ' There is no Case Else, so an unrecognized version leaves parametros.Version at
                ' the AgentParameters default and the request is still sent.
                Case ResourceStrings.GetString(82414588)
                    parametros.Version = SnmpVersion.Ver1
                    packet = New SnmpSharpNet.SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    parametros.Version = SnmpVersion.Ver2
                    packet = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    parametros.Version = SnmpVersion.Ver3
                    packet = New SnmpSharpNet.SnmpV3Packet
            End Select

            'Definindo IP, PORTA(default 161), TIMEOUT(2 seg) 
            'e RETRIES
            Dim agentIp As New SnmpSharpNet.IpAddress(ip)
            ' Port 161, a 2000 millisecond timeout and one retry are fixed here rather than taken
            ' from the arguments. The library's IpAddress built from the ip text is converted to
            ' System.Net.IPAddress for UdpTarget.
            Dim target As New UdpTarget(CType(agentIp, System.Net.IPAddress), 161, 2000, 1)

            'Instancia um novo Pdu com o tipo especificado
            _pdu = New Pdu(PduType.Get)

            'Adicionando OIDs que serão consultados na impressora.
            _pdu.VbList.Add(ResourceStrings.GetString(82412659))
            ' Nineteen OIDs are added, and the reads below use indices 0 through 18, one per OID.
            ' An SNMP agent answers a GET with its bindings in request order, so inserting or
            ' moving an Add shifts every later index, and the reads and their variables must move
            ' with it.
            _pdu.VbList.Add(ResourceStrings.GetString(82390088))
            _pdu.VbList.Add(ResourceStrings.GetString(82439233))
            _pdu.VbList.Add(ResourceStrings.GetString(82442456))
            _pdu.VbList.Add(ResourceStrings.GetString(82436163))
            _pdu.VbList.Add(ResourceStrings.GetString(82436187))
            _pdu.VbList.Add(ResourceStrings.GetString(82442432))
            _pdu.VbList.Add(ResourceStrings.GetString(82365557))
            _pdu.VbList.Add(ResourceStrings.GetString(82365784))
            _pdu.VbList.Add(ResourceStrings.GetString(82365748))
            _pdu.VbList.Add(ResourceStrings.GetString(82366089))
            _pdu.VbList.Add(ResourceStrings.GetString(82366053))
            _pdu.VbList.Add(ResourceStrings.GetString(82366001))
            _pdu.VbList.Add(ResourceStrings.GetString(82365965))
            _pdu.VbList.Add(ResourceStrings.GetString(82366438))
            _pdu.VbList.Add(ResourceStrings.GetString(82366386))
            _pdu.VbList.Add(ResourceStrings.GetString(82366337))
            _pdu.VbList.Add(ResourceStrings.GetString(82366303))
            ' This is the last OID, position 18, which is read into TotalPaginasEnviadasFax and
            ' written twice in the report.
            _pdu.VbList.Add(ResourceStrings.GetString(82366251))

            ' Fazendo conexao com o equipamento - SNMP
            Try
                ' Request sends the GET and waits for the answer. Its return value replaces
                ' packet, and every read below goes through it. A failure raised as SnmpException
                ' here skips all reporting for this device and lands in the outer Catch.
                packet = target.Request(_pdu, parametros)
            Finally
                ' Closing in Finally releases the UDP target whether Request returns or throws. It
                ' happens before any value is read, so the parsing below works only on the reply
                ' already received.
                target.Close()
            End Try

            ' This text comes from resources, not from the reply. The same resource id is looked
            ' up again as the thirteenth argument of every PollPrinterStatus call, so those calls,
            ' WriteXMLData and SaveInventoryReport all see the same text.
            Dim EnterpriseSpecific As String = ResourceStrings.GetString(82364652)
            ' Each read is three nested CallByName property gets whose member names come from
            ' resources: a member of the packet, an indexed member given the OID position, and the
            ' value, which ToString turns into text. Position 0 is split on semicolons, and
            ' SerialNumber later takes element 1. A value with no semicolon therefore raises
            ' IndexOutOfRangeException, which the SnmpException handler does not catch.
            Dim DeviceStatus As String() = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString().Split(";"c)
            ' This is a fixed resource string, not a device reading. The same value goes to every
            ' PollPrinterStatus call, WriteXMLData and SaveInventoryReport.
            TotalPaginasSeparadas = ResourceStrings.GetString(82360255)
            ' Position 1. ErrorState sits between the timestamp and the label in every report
            ' line. It is also passed to the event reader, every PollPrinterStatus call,
            ' WriteXMLData and SaveInventoryReport.
            Dim ErrorState As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Index 2 is passed on only to SaveInventoryReport.
            Dim variableBindings As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim HrsPowerOffTime As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Positions 4 and 5 have a resource substring stripped before HexToString converts
            ' them. Both results go only to SaveInventoryReport.
            Dim TrayTypes As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim MatrizTrayTypes As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' This is the serial reported by the device. Report lines use Me._deviceSerial
            ' instead, and this value goes only to SaveInventoryReport.
            Dim SerialNumber As String = DeviceStatus(1).Replace(ResourceStrings.GetString(82438990), String.Empty).Replace(ResourceStrings.GetString(82414314), String.Empty).Trim
            ' Position 7. This total is passed to the event reader and to every PollPrinterStatus
            ' call, and it is the starting value of TotalColorPages in the second model check.
            TotalPaginasImpressas = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Positions 8 and 9 can be raised by the first model check below before they are
            ' reported. The report values, and the TotalPainelFrontal passed to PollPrinterStatus,
            ' can therefore differ from the raw reply.
            PainelFrontal_Copiador = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            TotalPainelFrontal = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Positions 10 through 17 fill the eight color variables in the order they were
            ' declared, two per color.
            Black_A4 = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Black_Total_Revestimento = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Cyan_A4 = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Cyan_Total_Revestimento = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Magenta_A4 = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Magenta_Total_Revestimento = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Yellow_A4 = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Yellow_Total_Revestimento = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Position 18 is the last value in the request.
            TotalPaginasEnviadasFax = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' The reset before the lookup makes the no-match case produce an empty string.
            ColorDescrum = String.Empty
            ' Position 6 is read after position 18, but it still comes from the seventh OID in the
            ' request.
            ValorDescrum = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' There is no Case Else, so a value matching none of these leaves ColorDescrum as the
            ' empty string set above, and that empty string goes to SaveInventoryReport.
            Select Case ValorDescrum
                ' Each case compares the raw reply text exactly, case and spaces included, against
                ' a resource value. The first matching case sets ColorDescrum.
                Case ResourceStrings.GetString(82437027)
                    ColorDescrum = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    ColorDescrum = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    ColorDescrum = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    ColorDescrum = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    ColorDescrum = ResourceStrings.GetString(82436943)
            End Select


            ' The device name is uppercased before the comparison, so the resource value must be
            ' uppercase to ever match. Only for this model are two counters raised before any line
            ' is written.
            Dim State As Boolean = Me._deviceName.ToUpper.Equals(ResourceStrings.GetString(82362617))
            If (State = True) Then
                ' For example, a copier reading of 1000 with Black_Total_Revestimento at 250
                ' becomes 1250, and that sum is what the report shows.
                PainelFrontal_Copiador = PainelFrontal_Copiador + Black_Total_Revestimento
                ' For example, 4000 with Cyan_A4 at 600 becomes 4600, and that adjusted total is
                ' also what every PollPrinterStatus call receives.
                TotalPainelFrontal = TotalPainelFrontal + Cyan_A4
            End If

            ' Leituras Gerais
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + EventosLdv + ResourceStrings.GetString(82438990) + ErrorState + ResourceStrings.GetString(82436922) + TotalPaginasImpressas.ToString)
            ' Leituras Gerais
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + EventosLdv + ResourceStrings.GetString(82438990) + ErrorState + ResourceStrings.GetString(82443894) + PainelFrontal_Copiador.ToString)
            ' Leituras Gerais
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + EventosLdv + ResourceStrings.GetString(82438990) + ErrorState + ResourceStrings.GetString(82443870) + TotalPainelFrontal.ToString)
            ' Leituras Gerais
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + EventosLdv + ResourceStrings.GetString(82438990) + ErrorState + ResourceStrings.GetString(82407803) + Cyan_Total_Revestimento.ToString)
            ' Leituras Gerais
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + EventosLdv + ResourceStrings.GetString(82438990) + ErrorState + ResourceStrings.GetString(82407778) + Magenta_A4.ToString)
            ' The sum is done in Integer before ToString. Values of 300 and 120 therefore write
            ' 420, not the joined text 300120.
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + EventosLdv + ResourceStrings.GetString(82438990) + ErrorState + ResourceStrings.GetString(82437538) + (Magenta_A4 + Cyan_Total_Revestimento).ToString)
            ' Leituras Gerais
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + EventosLdv + ResourceStrings.GetString(82438990) + ErrorState + ResourceStrings.GetString(82407848) + Magenta_Total_Revestimento.ToString)
            ' Leituras Gerais
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + EventosLdv + ResourceStrings.GetString(82438990) + ErrorState + ResourceStrings.GetString(82407824) + Yellow_A4.ToString)
            ' Same pattern as the earlier sum line: Yellow_A4 plus Magenta_Total_Revestimento,
            ' positions 16 and 15, added as integers.
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + EventosLdv + ResourceStrings.GetString(82438990) + ErrorState + ResourceStrings.GetString(82437526) + (Yellow_A4 + Magenta_Total_Revestimento).ToString)
            ' Leituras Gerais
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + EventosLdv + ResourceStrings.GetString(82438990) + ErrorState + ResourceStrings.GetString(82380222) + Black_Total_Revestimento.ToString)
            ' Leituras Gerais
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + EventosLdv + ResourceStrings.GetString(82438990) + ErrorState + ResourceStrings.GetString(82380196) + Cyan_A4.ToString)
            ' Leituras Gerais
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + EventosLdv + ResourceStrings.GetString(82438990) + ErrorState + ResourceStrings.GetString(82380239) + Black_A4.ToString)
            ' Leituras Gerais
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + EventosLdv + ResourceStrings.GetString(82438990) + ErrorState + ResourceStrings.GetString(82390642) + Yellow_Total_Revestimento.ToString)
            ' This line and the next write the same position 18 value under two different label
            ' resources.
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + EventosLdv + ResourceStrings.GetString(82438990) + ErrorState + ResourceStrings.GetString(82362614) + TotalPaginasEnviadasFax.ToString)
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + EventosLdv + ResourceStrings.GetString(82438990) + ErrorState + ResourceStrings.GetString(82396728) + TotalPaginasEnviadasFax.ToString)

            ' This is a second model check against a different resource name, again
            ' case-insensitive on the device side. If a name matched both checks, the subtractions
            ' below would cancel the earlier additions and give back the raw position 8 and 9
            ' values.
            State = Me._deviceName.ToUpper.Equals(ResourceStrings.GetString(82362580))
            If (State = True) Then
                Dim TotalColorPages As Integer
                Dim TotalBlackPages As Integer
                Dim TotalFilmPages As Integer
                ' For example, 5000 total pages with Black_A4 at 3200 gives 1800. The subtraction
                ' has no lower bound, so 100 minus 150 is written as -50.
                TotalColorPages = (TotalPaginasImpressas - Black_A4)
                ' For example, a copier reading of 2000 with Black_Total_Revestimento at 700 gives
                ' 1300.
                TotalBlackPages = (PainelFrontal_Copiador - Black_Total_Revestimento)
                ' For example, 900 with Cyan_A4 at 150 gives 750.
                TotalFilmPages = (TotalPainelFrontal - Cyan_A4)

                ' These three lines follow the fifteen common lines, so this model's report holds
                ' eighteen lines in this order.
                Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + EventosLdv + ResourceStrings.GetString(82438990) + ErrorState + ResourceStrings.GetString(82379870) + TotalColorPages.ToString)
                Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + EventosLdv + ResourceStrings.GetString(82438990) + ErrorState + ResourceStrings.GetString(82380173) + TotalBlackPages.ToString)
                Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + EventosLdv + ResourceStrings.GetString(82438990) + ErrorState + ResourceStrings.GetString(82380147) + TotalFilmPages.ToString)
            End If

            ' Executando GetData de Alertas
            Me.Alertas = Me.GetDeviceAlerts(ip, comm, version)

            ' Executando GetData Eventos Máquina.
            Me.Eventos = Me._deviceEvents.GetDeviceAlerts(ip, comm, version, ErrorState, Me._deviceName, Me._deviceSerial, TotalPaginasImpressas)

            ' Leituras dos Componentes
            Me._detailLines.Clear()

            ' Leituras de Unidade dos Componentes ( Toners, Drum Units, Waste Toners, Fuser e Developer )
            Me.PollPrinterStatus(ip, _
                                                  comm, _
                                                  version, _
                                                  Leituras, _
                                                  TotalPaginasImpressas, _
                                                  TotalPainelFrontal, _
                                                  ResourceStrings.GetString(82442369), _
                                                  ResourceStrings.GetString(82442339), _
                                                  ResourceStrings.GetString(82442309), _
                                                  Me._dh.Toner, _
                                                  Me._dh.Color_Black, _
                                                  TotalPaginasSeparadas, _
                                                  ResourceStrings.GetString(82364652), _
                                                  Me._deviceSerial, _
                                                  ErrorState)
            ' Every component call passes the same device context: ip, comm and version, the
            ' Leituras timestamp with its own format resource, the two page totals,
            ' TotalPaginasSeparadas, the EnterpriseSpecific resource, the serial and ErrorState.
            ' Only the three resource ids, the component from Me._dh and the color change between
            ' calls. Toners go black, yellow, magenta, cyan.
            Me.PollPrinterStatus(ip, _
                                                  comm, _
                                                  version, _
                                                  Leituras, _
                                                  TotalPaginasImpressas, _
                                                  TotalPainelFrontal, _
                                                  ResourceStrings.GetString(82442279), _
                                                  ResourceStrings.GetString(82442745), _
                                                  ResourceStrings.GetString(82442715), _
                                                  Me._dh.Toner, _
                                                  Me._dh.Color_Yellow, _
                                                  TotalPaginasSeparadas, _
                                                  ResourceStrings.GetString(82364652), _
                                                  Me._deviceSerial, _
                                                  ErrorState)

            ' Magenta toner, the third of the four toner calls.
            Me.PollPrinterStatus(ip, _
                                                  comm, _
                                                  version, _
                                                  Leituras, _
                                                  TotalPaginasImpressas, _
                                                  TotalPainelFrontal, _
                                                  ResourceStrings.GetString(82437954), _
                                                  ResourceStrings.GetString(82437924), _
                                                  ResourceStrings.GetString(82437894), _
                                                  Me._dh.Toner, _
                                                  Me._dh.Color_Magenta, _
                                                  TotalPaginasSeparadas, _
                                                  ResourceStrings.GetString(82364652), _
                                                  Me._deviceSerial, _
                                                  ErrorState)

            ' Cyan toner closes the toner group. _detailLines was cleared just before the first
            ' call, so what these calls leave there belongs to this device.
            Me.PollPrinterStatus(ip, _
                                                  comm, _
                                                  version, _
                                                  Leituras, _
                                                  TotalPaginasImpressas, _
                                                  TotalPainelFrontal, _
                                                  ResourceStrings.GetString(82442932), _
                                                  ResourceStrings.GetString(82442902), _
                                                  ResourceStrings.GetString(82442856), _
                                                  Me._dh.Toner, _
                                                  Me._dh.Color_Cyan, _
                                                  TotalPaginasSeparadas, _
                                                  ResourceStrings.GetString(82364652), _
                                                  Me._deviceSerial, _
                                                  ErrorState)


            ' Waste toner is passed Color_Na, because it is one unit not tied to a color.
            Me.PollPrinterStatus(ip, _
                                                  comm, _
                                                  version, _
                                                  Leituras, _
                                                  TotalPaginasImpressas, _
                                                  TotalPainelFrontal, _
                                                  ResourceStrings.GetString(82442826), _
                                                  ResourceStrings.GetString(82442754), _
                                                  ResourceStrings.GetString(82443236), _
                                                  Me._dh.Waste_Toner, _
                                                  Me._dh.Color_Na, _
                                                  TotalPaginasSeparadas, _
                                                  ResourceStrings.GetString(82364652), _
                                                  Me._deviceSerial, _
                                                  ErrorState)


            ' Drum units follow in the same black, yellow, magenta, cyan order as the toners.
            Me.PollPrinterStatus(ip, _
                                                  comm, _
                                                  version, _
                                                  Leituras, _
                                                  TotalPaginasImpressas, _
                                                  TotalPainelFrontal, _
                                                  ResourceStrings.GetString(82443206), _
                                                  ResourceStrings.GetString(82443134), _
                                                  ResourceStrings.GetString(82443088), _
                                                  Me._dh.Drum_Photoconductor, _
                                                  Me._dh.Color_Black, _
                                                  TotalPaginasSeparadas, _
                                                  ResourceStrings.GetString(82364652), _
                                                  Me._deviceSerial, _
                                                  ErrorState)

            ' Yellow drum unit.
            Me.PollPrinterStatus(ip, _
                                                  comm, _
                                                  version, _
                                                  Leituras, _
                                                  TotalPaginasImpressas, _
                                                  TotalPainelFrontal, _
                                                  ResourceStrings.GetString(82443058), _
                                                  ResourceStrings.GetString(82443498), _
                                                  ResourceStrings.GetString(82443468), _
                                                  Me._dh.Drum_Photoconductor, _
                                                  Me._dh.Color_Yellow, _
                                                  TotalPaginasSeparadas, _
                                                  ResourceStrings.GetString(82364652), _
                                                  Me._deviceSerial, _
                                                  ErrorState)

            ' Magenta drum unit.
            Me.PollPrinterStatus(ip, _
                                                  comm, _
                                                  version, _
                                                  Leituras, _
                                                  TotalPaginasImpressas, _
                                                  TotalPainelFrontal, _
                                                  ResourceStrings.GetString(82443438), _
                                                  ResourceStrings.GetString(82443366), _
                                                  ResourceStrings.GetString(82443320), _
                                                  Me._dh.Drum_Photoconductor, _
                                                  Me._dh.Color_Magenta, _
                                                  TotalPaginasSeparadas, _
                                                  ResourceStrings.GetString(82364652), _
                                                  Me._deviceSerial, _
                                                  ErrorState)


            ' Cyan drum unit closes the drum group.
            Me.PollPrinterStatus(ip, _
                                                  comm, _
                                                  version, _
                                                  Leituras, _
                                                  TotalPaginasImpressas, _
                                                  TotalPainelFrontal, _
                                                  ResourceStrings.GetString(82443290), _
                                                  ResourceStrings.GetString(82443730), _
                                                  ResourceStrings.GetString(82443700), _
                                                  Me._dh.Drum_Photoconductor, _
                                                  Me._dh.Color_Cyan, _
                                                  TotalPaginasSeparadas, _
                                                  ResourceStrings.GetString(82364652), _
                                                  Me._deviceSerial, _
                                                  ErrorState)


            ' This call and the transfer belt, fuser and belt cleaner calls each cover a single
            ' unit, so each passes Color_Na.
            Me.PollPrinterStatus(ip, _
                                                 comm, _
                                                 version, _
                                                 Leituras, _
                                                 TotalPaginasImpressas, _
                                                 TotalPainelFrontal, _
                                                 ResourceStrings.GetString(82443670), _
                                                 ResourceStrings.GetString(82443584), _
                                                  ResourceStrings.GetString(82443557), Me._dh.Xerox_Second_Bias_Transfer_Roll, _
                                                 Me._dh.Color_Na, _
                                                 TotalPaginasSeparadas, _
                                                 ResourceStrings.GetString(82364652), _
                                                 Me._deviceSerial, _
                                                 ErrorState)

            ' Transfer belt, again with Color_Na.
            Me.PollPrinterStatus(ip, _
                                                 comm, _
                                                 version, _
                                                 Leituras, _
                                                 TotalPaginasImpressas, _
                                                 TotalPainelFrontal, _
                                                 ResourceStrings.GetString(82443526), _
                                                 ResourceStrings.GetString(82443952), _
                                                 ResourceStrings.GetString(82443925), _
                                                  Me._dh.Xerox_Transfer_Belt, _
                                                 Me._dh.Color_Na, _
                                                 TotalPaginasSeparadas, _
                                                 ResourceStrings.GetString(82364652), _
                                                 Me._deviceSerial, _
                                                 ErrorState)

            ' Fuser, a single unit with Color_Na.
            Me.PollPrinterStatus(ip, _
                                                  comm, _
                                                  version, _
                                                  Leituras, _
                                                  TotalPaginasImpressas, _
                                                  TotalPainelFrontal, _
                                                  ResourceStrings.GetString(82400819), _
                                                   ResourceStrings.GetString(82400788), _
                                                   ResourceStrings.GetString(82401257), _
                                                  Me._dh.Fuser, _
                                                  Me._dh.Color_Na, _
                                                  TotalPaginasSeparadas, _
                                                  ResourceStrings.GetString(82364652), _
                                                  Me._deviceSerial, _
                                                  ErrorState)

            ' Developer units use the same black, yellow, magenta, cyan order as the toners and
            ' drums.
            Me.PollPrinterStatus(ip, _
                                                   comm, _
                                                   version, _
                                                   Leituras, _
                                                   TotalPaginasImpressas, _
                                                   TotalPainelFrontal, _
                                                  ResourceStrings.GetString(82410169), _
                                                  ResourceStrings.GetString(82410138), _
                                                  ResourceStrings.GetString(82410111), _
                                                  Me._dh.Developer, _
                                                  Me._dh.Color_Black, _
                                                  TotalPaginasSeparadas, _
                                                  ResourceStrings.GetString(82364652), _
                                                  Me._deviceSerial, _
                                                  ErrorState)

            ' Yellow developer.
            Me.PollPrinterStatus(ip, _
                                                   comm, _
                                                   version, _
                                                   Leituras, _
                                                   TotalPaginasImpressas, _
                                                   TotalPainelFrontal, _
                                                  ResourceStrings.GetString(82410064), _
                                                  ResourceStrings.GetString(82410037), _
                                                  ResourceStrings.GetString(82410006), _
                                                  Me._dh.Developer, _
                                                  Me._dh.Color_Yellow, _
                                                  TotalPaginasSeparadas, _
                                                  ResourceStrings.GetString(82364652), _
                                                  Me._deviceSerial, _
                                                  ErrorState)


            ' Magenta developer.
            Me.PollPrinterStatus(ip, _
                                                   comm, _
                                                   version, _
                                                   Leituras, _
                                                   TotalPaginasImpressas, _
                                                   TotalPainelFrontal, _
                                                  ResourceStrings.GetString(82410475), _
                                                  ResourceStrings.GetString(82410444), _
                                                  ResourceStrings.GetString(82410401), _
                                                  Me._dh.Developer, _
                                                  Me._dh.Color_Magenta, _
                                                  TotalPaginasSeparadas, _
                                                  ResourceStrings.GetString(82364652), _
                                                  Me._deviceSerial, _
                                                  ErrorState)


            ' Cyan developer closes the developer group.
            Me.PollPrinterStatus(ip, _
                                                   comm, _
                                                   version, _
                                                   Leituras, _
                                                   TotalPaginasImpressas, _
                                                   TotalPainelFrontal, _
                                                  ResourceStrings.GetString(82410370), _
                                                  ResourceStrings.GetString(82410343), _
                                                  ResourceStrings.GetString(82410296), _
                                                  Me._dh.Developer, _
                                                  Me._dh.Color_Cyan, _
                                                  TotalPaginasSeparadas, _
                                                  ResourceStrings.GetString(82364652), _
                                                  Me._deviceSerial, _
                                                  ErrorState)


            ' The belt cleaner is the last component call, and it runs before the XML and
            ' inventory steps.
            Me.PollPrinterStatus(ip, _
                                                   comm, _
                                                   version, _
                                                   Leituras, _
                                                   TotalPaginasImpressas, _
                                                   TotalPainelFrontal, _
                                                   ResourceStrings.GetString(82410269), _
                                                   ResourceStrings.GetString(82410750), _
                                                   ResourceStrings.GetString(82410707), Me._dh.Xerox_Transfer_Belt_Cleaner, _
                                                  Me._dh.Color_Na, _
                                                  TotalPaginasSeparadas, _
                                                  ResourceStrings.GetString(82364652), _
                                                  Me._deviceSerial, _
                                                  ErrorState)

            ' This inner Try catches every exception type from the two output steps, logs it and
            ' lets the method return normally. WriteXMLData runs first, so if it throws,
            ' SaveInventoryReport is skipped for this device while _reportLines and _detailLines
            ' stay filled.
            Try
                ' Atualizando tabela auxiliar para atualização automática
                Me.WriteXMLData(ip, comm, version, EnterpriseSpecific, TotalPaginasSeparadas, ErrorState, EventosLdv)

                ' Gerando estatística
                Me.SaveInventoryReport(Me._deviceName, Me._deviceSerial, EventosLdv, EnterpriseSpecific, TotalPaginasSeparadas, _
                                                        ErrorState, SerialNumber, String.Empty, ColorDescrum, _
                                                        TrayTypes, MatrizTrayTypes, ip, variableBindings, SNMP_Comunity, SNMP_Version)

                ' Gravando Log de Erro em caso de problemas no Leitor
            Catch ex As Exception
                ' Each logged failure is a block framed by the same resource line above and below.
                ' The lines between carry a timestamp in the same format as EventosLdv, and
                ' GravaLogError is called once the block is complete.
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me.GravaLogError()
            End Try
            ' Capturando erros de SNMP
        Catch ex As SnmpSharpNet.SnmpException
            ' This handler is reached from anywhere in the outer Try outside the output step,
            ' including a GetDeviceAlerts or PollPrinterStatus call that throws SnmpException. The
            ' block adds the ip before the message, so the log shows which printer failed.
            Me._errorLog.Add(ResourceStrings.GetString(82438662))
            Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82365114))
            Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ip)
            Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            Me._errorLog.Add(ResourceStrings.GetString(82438662))
            Me.GravaLogError()
        End Try
    End Sub

End Class
