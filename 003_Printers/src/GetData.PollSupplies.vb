' Polls a networked printing device over SNMP and turns its counters into report lines for the
' shared GetData state. It then hands those values to the XML writer, the inventory report and the
' alert and event collectors. Each of the three routines follows the same order: clear
' _reportLines, read the device identifier, read counters through QueryValueInt, append one
' delimited line per figure, then persist, then fetch Alertas and Eventos. _deviceName,
' _deviceSerial, _reportLines and _errorLog are class fields shared with the rest of GetData, so a
' routine must run only after the name and serial are set. An SnmpException anywhere in a routine
' aborts it after logging, so nothing is persisted and no alerts are fetched for that device on
' that pass.
Imports System.Text
Imports System.Net
Imports System.Net.Sockets
Imports System.Data.OleDb
Imports System.Xml.XPath
Imports SnmpSharpNet
Imports System.Management
Imports TorneRo.Resources.Library

Partial Public Class GetData

#Region "Variables and events"
#End Region

#Region "Private routines for SNMP monitoring data"
    ''' <summary>
    ''' Polls the full counter set of one device. It picks one of two report layouts from the device
    ''' name, runs the counter fallback query, persists the result and refreshes alerts and events.
    ''' Only SnmpException is caught at this level; anything else thrown, such as an
    ''' OverflowException from the arithmetic below, goes up to the caller.
    ''' </summary>
    Private Sub PollDevice4(ByVal ip As String, ByVal comunitario As String, ByVal dispositivo As String)
        Try
            Dim deviceId As String
            Dim timestamp As String
            Dim agentParams As AgentParameters
            Dim response As Object
            Dim scannedTotal As Integer
            Dim letterColorPages As Integer
            Dim a3Pages As Integer
            Dim a3ColorPages As Integer
            Dim request As Pdu
            Dim snmpVariable As String
            Dim pageCount As Integer
            Dim copyA3 As Integer
            Dim copyColorA3 As Integer
            Dim reportPrints As Integer
            Dim a3Total As Integer
            Dim versionText As String
            Dim copyLetter As Integer
            Dim copyColorLetter As Integer
            Dim reportedTotal As Integer
            Dim naValue As String
            Dim letterTotal As Integer
            Dim community As OctetString
            ' The community string becomes the credential inside AgentParameters, and the SNMP
            ' version is set on the same object by the Select below.
            community = New OctetString(comunitario)
            agentParams = New AgentParameters(community)
            ' These two values are passed only as the last two arguments of SaveInventoryReport.
            Dim auxValue1 As String = ResourceStrings.GetString(82443000)
            Dim auxValue2 As String = ResourceStrings.GetString(82439333)
            ' The timestamp is taken once, so every report line and the persisted record from this
            ' poll carry the same instant. Error-log entries below format DateTime.Now again and
            ' can differ from it.
            timestamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' _reportLines is shared across polls, so lines left from an earlier device are
            ' dropped before this poll adds its own.
            _reportLines.Clear()
            ' Upper-casing and trimming make the version match ignore case and surrounding spaces.
            ' A Nothing dispositivo throws here, before any network traffic.
            versionText = dispositivo.ToUpper.Trim

            ' The matched case decides the protocol version used by the request. If no case
            ' matches, agentParams keeps whatever version AgentParameters starts with.
            Select Case versionText
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet
            End Select

            Dim target As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(ip)

            ' Builds the target for the standard SNMP agent port 161, with a 2000 millisecond
            ' timeout and 1 retry.
            Dim snmpTarget As UdpTarget = New UdpTarget(CType(target, System.Net.IPAddress), 161, 2000, 1)
            ' A single Get PDU carries both object identifiers, so one round trip returns both
            ' values in the response's variable list.
            request = New Pdu(PduType.Get)
            request.VbList.Add(ResourceStrings.GetString(82386066))
            request.VbList.Add(ResourceStrings.GetString(82390088))
            Try
                ' The Finally closes the UDP socket even when Request throws. The exception still
                ' reaches the outer SnmpException handler.
                response = snmpTarget.Request(request, agentParams)
            Finally
                snmpTarget.Close()
            End Try

            ' Each routine in this file loads this value from a different resource key. It is then
            ' passed unchanged to the fallback query, WriteXMLData and SaveInventoryReport.
            snmpVariable = ResourceStrings.GetString(82382934)
            ' Reads the device identifier through a late-bound chain of three members on the
            ' response, passing index 1 to the middle one, and converts the result to text.
            ' Because the binding happens at run time, a response without these members fails here
            ' with an exception that the SnmpException handler does not catch.
            deviceId = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString

            'Get Page Count
            pageCount = QueryValueInt(ip, comunitario, dispositivo, ResourceStrings.GetString(82387072))
            QueryValueInt(ip, comunitario, dispositivo, ResourceStrings.GetString(82390916))
            ' The black copy total is the sum of its two paper-size counters. For example,
            ' copyLetter 50 and copyA3 5 give copyBlackTotal 55. The colour copy total on the
            ' following lines is built the same way.
            copyLetter = QueryValueInt(ip, comunitario, dispositivo, ResourceStrings.GetString(82388650))
            copyA3 = QueryValueInt(ip, comunitario, dispositivo, ResourceStrings.GetString(82388610))
            Dim copyBlackTotal As Integer = copyLetter + copyA3
            copyColorLetter = QueryValueInt(ip, comunitario, dispositivo, ResourceStrings.GetString(82388570))
            copyColorA3 = QueryValueInt(ip, comunitario, dispositivo, ResourceStrings.GetString(82388530))
            Dim copyColorTotal As Integer = copyColorLetter + copyColorA3
            ' This default total of the two A3 copy counters is what reaches
            ' QueryPrinterCountersWithFallback in the standard layout. The double-counter branch
            ' replaces it.
            reportedTotal = copyA3 + copyColorA3
            naValue = ResourceStrings.GetString(82390056)

            Dim faxCount As Integer = QueryValueInt(ip, comunitario, dispositivo, ResourceStrings.GetString(82387216))
            Dim duplexCount As Integer = QueryValueInt(ip, comunitario, dispositivo, ResourceStrings.GetString(82387072))
            reportPrints = QueryValueInt(ip, comunitario, dispositivo, ResourceStrings.GetString(82390956))
            scannedTotal = QueryValueInt(ip, comunitario, dispositivo, ResourceStrings.GetString(82390876))
            letterColorPages = QueryValueInt(ip, comunitario, dispositivo, ResourceStrings.GetString(82386978))
            a3Pages = QueryValueInt(ip, comunitario, dispositivo, ResourceStrings.GetString(82387450))
            a3ColorPages = QueryValueInt(ip, comunitario, dispositivo, ResourceStrings.GetString(82387410))
            ' The plain sums add mono and colour pages once. With scannedTotal 100 and
            ' letterColorPages 30, letterSum is 130. With a3Pages 10 and a3ColorPages 4, a3Sum is
            ' 14.
            Dim letterSum As Integer = scannedTotal + letterColorPages
            Dim a3Sum As Integer = a3Pages + a3ColorPages
            ' These totals count the mono figure twice. Using the same numbers, letterTotal is
            ' 100*2+30 = 230 and a3Total is 10*2+4 = 24. With overflow checking on, a mono count
            ' above 1,073,741,823 makes the doubling throw OverflowException.
            letterTotal = (scannedTotal * 2) + letterColorPages
            a3Total = (a3Pages * 2) + a3ColorPages

            '****************************************************************************************************************
            'Ajuste temporal para parches del contador doble
            Dim isDoubleCounter As Boolean = _deviceName.Equals(ResourceStrings.GetString(82444050)) OrElse _deviceName.Equals(ResourceStrings.GetString(82444046)) OrElse _deviceName.Equals(ResourceStrings.GetString(82444069))
            ' Only devices whose _deviceName equals one of the three listed resource values use
            ' the short eight-line layout. Every other device gets the eighteen-line layout in the
            ' Else branch.
            If isDoubleCounter Then
                ' Each line shares one prefix built from the name, serial, timestamp and device
                ' identifier, joined by the same separator. Only the trailing label and number
                ' change from line to line.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & reportPrints)       '2 impresion de copiado
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388490) & reportPrints)       '2 impresión de informes
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388976) & scannedTotal)       '2 total escaneado
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388944) & letterColorPages)       '2 Pagina Impresas Carta color
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388912) & a3Pages)       '2 Paginas Impresa A3
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388887) & a3ColorPages)        '2 Pagina Impresa A3 color
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388842) & letterTotal)        '2 total página impresa carta y doble carta
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388822) & a3Total)        '2 total página impresa A3
                ' In this layout the A3 total with doubled mono pages becomes the figure handed to
                ' the fallback query, instead of the copy sum set earlier.
                reportedTotal = a3Total
            Else
                ' The standard layout reports the raw counters, the plain sums, the doubled
                ' totals, faxes, and the black and colour copy totals with their parts. That is
                ' eighteen lines, in a fixed order.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & pageCount)        '1 impresiones realizados
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443894) & letterSum)       '1 paginas totales impresas
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443870) & a3Sum)       '1 lector paginas totales
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388777) & duplexCount)       '1 impresiones dobles faces
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388490) & reportPrints)       '1 impresión de informes
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388976) & scannedTotal)       '1 total escaneado
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388944) & letterColorPages)       '1 Pagina Impresas Carta color
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388912) & a3Pages)       '1 Paginas Impresa A3
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388887) & a3ColorPages)        '1 Pagina Impresa A3 color
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388842) & letterTotal)        '1 total página impresa carta y doble carta
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388822) & a3Total)        '1 total página impresa A3
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437485) & faxCount)       '1 faxes
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380239) & copyBlackTotal)       '1 total copiado negro
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380222) & copyLetter)        '1 copiado carta y doble carta
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380196) & copyA3)        '1 copiado carta y doble carta A3
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82379870) & copyColorTotal)       '1 total copiado color
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380173) & copyColorLetter)        '1 copiado color carta y doble a3
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380147) & copyColorA3)        '1 copiado color a3
            End If

            ' Runs after the report lines are built and before anything is persisted. It receives
            ' the same identifier, page count and chosen total that the layout used.
            QueryPrinterCountersWithFallback(ip, comunitario, dispositivo, snmpVariable, deviceId, pageCount, reportedTotal)

            'comienza la escritura en la db
            Try  'Write data to database
                ' The XML write runs first. If it throws, SaveInventoryReport is skipped for this
                ' poll, and the failure is only logged.
                WriteXMLData(ip, comunitario, dispositivo, naValue, snmpVariable, deviceId, timestamp)
                ' Arguments are positional: name, serial, timestamp, naValue, snmpVariable and
                ' deviceId come first, then five empty strings, ip as the twelfth, one more empty
                ' string, and the two auxiliary values last.
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, naValue, snmpVariable, deviceId, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, ip, String.Empty, auxValue1, auxValue2)

            Catch ex As Exception
                ' A persistence failure is written as a framed block: a separator line, a
                ' timestamped message, a timestamped exception message and a closing separator.
                ' GravaLogError is called after that, and polling continues to the alert step.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alerts and events are refreshed even when the write above failed, because that
            ' failure was caught. The event collector also receives the device identifier and
            ' pageCount from this poll.
            Alertas = GetDeviceAlerts(ip, comunitario, dispositivo)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, comunitario, dispositivo, deviceId, _deviceName, _deviceSerial, pageCount)

        Catch ex As SnmpSharpNet.SnmpException
            ' The SNMP failure block adds a timestamped entry with the device ip, so the failing
            ' device can be identified from the log. Whatever lines were already in _reportLines
            ' stay there until the next poll clears them.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Polls page and copy counters plus the levels of toner, waste toner, drum, fuser and
    ''' maintenance supplies, then persists and refreshes alerts like PollDevice4. There is no
    ''' device-name branch here: one six-line layout is used for every device.
    ''' </summary>
    Private Sub PollSupplies(ByVal ip As String, ByVal comunitario As String, ByVal dispositivo As String)
        Try
            Dim deviceId As String
            Dim pageCount As Integer
            Dim snmpVariable As String
            Dim remainingPages As Integer
            Dim dateText As String
            Dim timestamp As String
            Dim agentParams As AgentParameters
            Dim response As Object
            Dim request As Pdu
            Dim versionText As String
            Dim printedPages As Integer
            Dim blackCopies As Integer
            Dim naValue As String
            Dim community As OctetString
            community = New OctetString(comunitario)
            agentParams = New AgentParameters(community)
            Dim auxValue1 As String = ResourceStrings.GetString(82443000)
            Dim auxValue2 As String = ResourceStrings.GetString(82439333)
            timestamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' A second, separately formatted date is taken alongside the timestamp and is passed
            ' only to the supply readings.
            dateText = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            versionText = dispositivo.ToUpper.Trim

            Select Case versionText
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet
            End Select

            Dim target As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(ip)
            ' Same port, timeout and retry settings as PollDevice4. The Finally below closes the
            ' socket the same way.
            Dim snmpTarget As UdpTarget = New UdpTarget(CType(target, System.Net.IPAddress), 161, 2000, 1)
            request = New Pdu(PduType.Get)
            request.VbList.Add(ResourceStrings.GetString(82386066))
            ' The second object identifier differs from the one PollDevice4 requests, while the
            ' identifier is read from the response through the same member chain.
            request.VbList.Add(ResourceStrings.GetString(82387172))
            Try
                response = snmpTarget.Request(request, agentParams)
            Finally
                snmpTarget.Close()
            End Try
            snmpVariable = ResourceStrings.GetString(82382919)
            deviceId = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            pageCount = QueryValueInt(ip, comunitario, dispositivo, ResourceStrings.GetString(82387072))
            printedPages = QueryValueInt(ip, comunitario, dispositivo, ResourceStrings.GetString(82390916))
            ' Derived as the difference of two counters. For example, pageCount 5000 and
            ' printedPages 3200 give remainingPages 1800, and the value goes negative if
            ' printedPages exceeds pageCount.
            remainingPages = pageCount - printedPages
            blackCopies = QueryValueInt(ip, comunitario, dispositivo, ResourceStrings.GetString(82388767))
            ' Computed the same way from the black copy counter. With pageCount 5000 and
            ' blackCopies 4100, otherCopies is 900.
            Dim otherCopies As Integer = pageCount - blackCopies
            Dim faxCount As Integer = QueryValueInt(ip, comunitario, dispositivo, ResourceStrings.GetString(82387648))
            naValue = ResourceStrings.GetString(82390056)

            ' Six lines in a fixed order: page count, printed pages, remaining pages, black
            ' copies, other copies and faxes. Each line uses the same prefix format as
            ' PollDevice4.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & pageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443894) & printedPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443870) & remainingPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82380239) & blackCopies)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82379870) & otherCopies)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437485) & faxCount)

            ' Each supply reading receives three resource keys plus a supply type and colour from
            ' _dh. It also gets dateText, pageCount and remainingPages, so those counters must be
            ' read before these calls. The calls run in order; an SnmpException in any of them
            ' skips the rest and all persistence.
            ReadSnmpSampleRounded(ip, comunitario, dispositivo, dateText, pageCount, remainingPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, snmpVariable, ResourceStrings.GetString(82390056), _deviceSerial, deviceId) 'toner black
            ReadSnmpSampleRounded(ip, comunitario, dispositivo, dateText, pageCount, remainingPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, snmpVariable, ResourceStrings.GetString(82390056), _deviceSerial, deviceId) 'toner cyan
            ReadSnmpSampleRounded(ip, comunitario, dispositivo, dateText, pageCount, remainingPages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, snmpVariable, ResourceStrings.GetString(82390056), _deviceSerial, deviceId) 'toner magenta
            ReadSnmpSampleRounded(ip, comunitario, dispositivo, dateText, pageCount, remainingPages, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, snmpVariable, ResourceStrings.GetString(82390056), _deviceSerial, deviceId) 'toner yellow
            ReadSnmpSampleRounded(ip, comunitario, dispositivo, dateText, pageCount, remainingPages, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, snmpVariable, ResourceStrings.GetString(82390056), _deviceSerial, deviceId) 'waste toner
            ReadSnmpSampleRounded(ip, comunitario, dispositivo, dateText, pageCount, remainingPages, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, snmpVariable, ResourceStrings.GetString(82390056), _deviceSerial, deviceId) 'drum units black
            ReadSnmpSampleRounded(ip, comunitario, dispositivo, dateText, pageCount, remainingPages, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Cyan, snmpVariable, ResourceStrings.GetString(82390056), _deviceSerial, deviceId) 'drum units cyan
            ReadSnmpSampleRounded(ip, comunitario, dispositivo, dateText, pageCount, remainingPages, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, snmpVariable, ResourceStrings.GetString(82390056), _deviceSerial, deviceId) 'drum units magenta
            ReadSnmpSampleRounded(ip, comunitario, dispositivo, dateText, pageCount, remainingPages, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, snmpVariable, ResourceStrings.GetString(82390056), _deviceSerial, deviceId) 'drum units yellow
            ReadSnmpSampleRounded(ip, comunitario, dispositivo, dateText, pageCount, remainingPages, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Fuser, _dh.Color_Na, snmpVariable, ResourceStrings.GetString(82390056), _deviceSerial, deviceId) 'fuser kit
            ReadSnmpSampleRounded(ip, comunitario, dispositivo, dateText, pageCount, remainingPages, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Maintenance_Kit, _dh.Color_Na, snmpVariable, ResourceStrings.GetString(82390056), _deviceSerial, deviceId) 'maintenance kit

            Try  'Write data to database
                ' Same persistence sequence and argument layout as PollDevice4, including the same
                ' two auxiliary values.
                WriteXMLData(ip, comunitario, dispositivo, naValue, snmpVariable, deviceId, timestamp)
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, naValue, snmpVariable, deviceId, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, ip, String.Empty, auxValue1, auxValue2)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Reached after the supply readings and persistence. A persistence failure does not
            ' prevent it, but an SnmpException from any earlier step does.
            Alertas = GetDeviceAlerts(ip, comunitario, dispositivo)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, comunitario, dispositivo, deviceId, _deviceName, _deviceSerial, pageCount)

        Catch ex As SnmpSharpNet.SnmpException
            ' Same framed SNMP failure entry as PollDevice4, with the ip included.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' A lighter poll that records only the page count. It reads the identifier through
    ''' QueryValueText instead of its own Get request, so it does not use the SNMP version switch or
    ''' a UdpTarget of its own. It passes a different first auxiliary value to SaveInventoryReport.
    ''' </summary>
    Private Sub PollPageCount(ByVal ip As String, ByVal comunitario As String, ByVal dispositivo As String)
        Try
            Dim deviceId As String
            Dim pageCount As Integer
            Dim timestamp As String
            Dim snmpVariable As String
            Dim naValue As String
            ' This resource key differs from the one PollDevice4 and PollSupplies pass as the
            ' first auxiliary value to SaveInventoryReport.
            Dim auxValue1 As String = ResourceStrings.GetString(82439336)
            Dim auxValue2 As String = ResourceStrings.GetString(82439333)
            timestamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            _reportLines.Clear()
            ' Loaded from this routine's own resource key, which separates its records from the
            ' other two routines' in the fallback query, the XML write and the inventory report.
            snmpVariable = ResourceStrings.GetString(82382886)
            ' The identifier comes from a text query on the same object identifier that
            ' PollSupplies adds to its Get request.
            deviceId = QueryValueText(ip, comunitario, dispositivo, ResourceStrings.GetString(82387172))
            pageCount = QueryValueInt(ip, comunitario, dispositivo, ResourceStrings.GetString(82387072))
            QueryValueInt(ip, comunitario, dispositivo, ResourceStrings.GetString(82387688))
            QueryValueInt(ip, comunitario, dispositivo, ResourceStrings.GetString(82387648))
            naValue = ResourceStrings.GetString(82390056)
            ' A single report line with the shared prefix and the page count.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & pageCount)

            ' With no separate total here, pageCount fills both counter arguments of the fallback
            ' query.
            QueryPrinterCountersWithFallback(ip, comunitario, dispositivo, snmpVariable, deviceId, pageCount, pageCount)

            Try  'Write data to database
                WriteXMLData(ip, comunitario, dispositivo, naValue, snmpVariable, deviceId, timestamp)
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, naValue, snmpVariable, deviceId, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, ip, String.Empty, auxValue1, auxValue2)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alerts and events follow persistence in the same way as the other two routines,
            ' using this poll's identifier and page count.
            Alertas = GetDeviceAlerts(ip, comunitario, dispositivo)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, comunitario, dispositivo, deviceId, _deviceName, _deviceSerial, pageCount)

        Catch ex As SnmpSharpNet.SnmpException
            ' Same framed SNMP failure entry with the ip. The identifier and counter queries above
            ' all sit inside this handler.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub
#End Region

End Class
