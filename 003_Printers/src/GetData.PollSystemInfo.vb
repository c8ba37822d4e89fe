' Polls one printer over SNMP in four variants, each reading its own set of identifiers and page
' counters and turning them into delimited report lines in the shared _reportLines list. Every
' variant runs in the same order: clear _reportLines, read values either from one multi-variable
' Get request or from QueryValueText/QueryValueInt calls, append lines, hand counters to
' QueryPrinterCountersWithFallback, write XML and inventory data, and then refresh Alertas and
' Eventos. Device name and serial come from the shared fields _deviceName and _deviceSerial, so
' these must be set before a poll runs. Failures add bracketed entries to _errorLog and call
' GravaLogError, and only SnmpException is caught at the outer level, so other exceptions reach
' the caller.
Imports System.Management
Imports System.Data.OleDb
Imports System.Text
Imports SnmpSharpNet
Imports System.Security.Cryptography
Imports System.Math


Partial Public Class GetData

    ''' <summary>
    ''' Sends one Get carrying five identifiers to hostAddress, takes the printer name and one page
    ''' counter from the reply, and writes a single report line. deviceKey here is a fixed resource
    ''' string, not a value read from the device.
    ''' </summary>
    Private Sub PollSystemInfo(ByVal hostAddress As String, ByVal community As String, ByVal versionName As String)

        Try

            ' Declared as Object so it can hold whichever packet class the version selects and
            ' then the reply from target.Request; values are read from it late-bound through
            ' CallByName.
            Dim packet As Object
            Dim requestPdu As Pdu
            Dim printerName As String
            Dim agentParams As AgentParameters
            Dim pageCount As Integer
            Dim collectTime, deviceKey, versionText, recordType As String

            ' AgentParameters takes the community as an OctetString, so the plain string is
            ' wrapped first.
            Dim communityString As New OctetString(community)
            agentParams = New AgentParameters(communityString)

            ' collectorCode and collectorGroup are used only by SaveInventoryReport at the end.
            ' PollMemoryStats and PollInterfaceStats pass a different collectorCode, and
            ' PollStatusInfo passes a different collectorGroup.
            Dim collectorCode As String = ResourceStrings.GetString(82439336)

            Dim collectorGroup As String = ResourceStrings.GetString(82439333)

            ' Computed once, so every report line and stored record from this poll has the same
            ' timestamp even when later queries take seconds. Log entries instead format
            ' DateTime.Now at the moment of failure.
            collectTime = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            ' _reportLines is shared by all four polls. Clearing it first leaves only this
            ' device's lines in it, and without the Clear the previous poll's lines would stay in
            ' the list.
            _reportLines.Clear()

            ' Upper-casing and trimming lets values that differ only in case or surrounding spaces
            ' match the version cases. A Nothing versionName throws NullReferenceException here,
            ' which the SnmpException handler does not catch.
            versionText = versionName.ToUpper.Trim()

            ' Sets the protocol version on agentParams. If versionText matches none of the three
            ' resource strings, agentParams keeps whatever version its constructor gave it.
            Select Case versionText
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    packet = New SnmpSharpNet.SnmpV3Packet
            End Select

            Dim targetAddress As New SnmpSharpNet.IpAddress(hostAddress)
            ' SnmpSharpNet target on the standard SNMP agent port 161, with a 2000 ms timeout and
            ' 1 retry, so an unresponsive host blocks this thread for at least two seconds before
            ' the request fails.
            Dim target As New UdpTarget(targetAddress, 161, 2000, 1)

            ' A single Get PDU carrying several variables fetches them all in one round trip. An
            ' SNMP reply keeps the request's variable order, and the positional reads below rely
            ' on that order.
            requestPdu = New Pdu(PduType.Get)

            requestPdu.VbList.Add(ResourceStrings.GetString(82386066)) 'IP do Equipamento
            requestPdu.VbList.Add(ResourceStrings.GetString(82387172)) 'Nome da Impressora
            requestPdu.VbList.Add(ResourceStrings.GetString(82390956)) 'Descricao da Impressora
            requestPdu.VbList.Add(ResourceStrings.GetString(82387112)) 'Serial da Impressora
            requestPdu.VbList.Add(ResourceStrings.GetString(82387072)) 'Número de paginas lifetime

            'Make SNMP request
            Try
                ' The reply replaces the packet object created above. Finally closes the target
                ' even when Request throws, and the exception then continues to the outer handler.
                packet = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            ' A fixed resource string that marks this poll type. It is passed to
            ' QueryPrinterCountersWithFallback, WriteXMLData and SaveInventoryReport.
            deviceKey = ResourceStrings.GetString(82386348)

            ' Reads one value from the reply through three late-bound property gets whose names
            ' come from resource strings. The middle get takes a position argument, and 1 selects
            ' the second variable added to requestPdu.
            printerName = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' Same chain at position 2, converted with CInt. A numeric text such as "12345" gives
            ' 12345, while non-numeric text throws InvalidCastException, which the outer handler
            ' does not catch.
            pageCount = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim serialValue As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim lifetimeValue As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' All four polls use the same resource string as recordType, passed to WriteXMLData
            ' and SaveInventoryReport.
            recordType = ResourceStrings.GetString(82390056)

            ' Line layout: _deviceName, _deviceSerial, collectTime and printerName joined by one
            ' repeated separator resource string, then a per-counter label resource string, then
            ' the number.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectTime & ResourceStrings.GetString(82438990) & printerName & ResourceStrings.GetString(82436922) & pageCount)

            'Adiciona o ultimo contador na tabela de RCF
            Call QueryPrinterCountersWithFallback(hostAddress, community, versionName, deviceKey, printerName, pageCount, pageCount)

            ' A failure while writing the XML data or the collector record is logged, and the poll
            ' goes on to alerts and events. If WriteXMLData throws, SaveInventoryReport does not
            ' run. Report lines and counters already written remain.
            Try
                ' SaveInventoryReport receives String.Empty in the slots this poll does not read.
                ' Only PollStatusInfo fills location, model, colour mode and association there.
                Call WriteXMLData(hostAddress, community, versionName, recordType, deviceKey, printerName, collectTime)
                'adiciona na tabela de coletor
                Call SaveInventoryReport(_deviceName, _deviceSerial, collectTime, recordType, deviceKey, printerName, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, hostAddress, String.Empty, collectorCode, collectorGroup)

            Catch ex As Exception
                ' The same resource string opens and closes the entry block, and the middle
                ' entries carry the current time and ex.Message. GravaLogError is called right
                ' away, and the poll then goes on to alerts.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                Call GravaLogError()
            End Try

            'Procura por alertas
            Alertas = GetDeviceAlerts(hostAddress, community, versionName)

            'Procura por Eventos
            Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, versionName, printerName, _deviceName, _deviceSerial, pageCount)

        Catch ex As SnmpSharpNet.SnmpException

            ' This outer handler also logs hostAddress, so the entry names the failing device.
            ' After it runs, the poll returns without assigning Alertas or Eventos, and they keep
            ' the values from the previous poll.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            Call GravaLogError()

        End Try

    End Sub

    ''' <summary>
    ''' Reads deviceKey and printerName from a two-variable Get, then reads each counter through its
    ''' own QueryValueInt call and derives further counts. It writes six report lines, plus four
    ''' more when _deviceName matches a specific resource string.
    ''' </summary>
    Private Sub PollMemoryStats(ByVal hostAddress As String, ByVal community As String, ByVal versionName As String)

        Try

            Dim printerName, collectTime As String

            Dim packet As Object
            Dim totalPages As Integer

            Dim agentParams As AgentParameters
            Dim requestPdu As Pdu
            Dim deviceKey As String
            Dim colorPages As Integer
            Dim versionText As String

            Dim pbPages, nonPbPages As Integer
            Dim recordType As String

            Dim communityString As New OctetString(community)
            agentParams = New AgentParameters(communityString)

            ' This collectorCode differs from the one PollSystemInfo and PollStatusInfo use, and
            ' the collectorGroup is shared with them.
            Dim collectorCode As String = ResourceStrings.GetString(82443000)

            Dim collectorGroup As String = ResourceStrings.GetString(82439333)

            collectTime = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            _reportLines.Clear()

            versionText = versionName.ToUpper.Trim()

            Select Case versionText
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    packet = New SnmpSharpNet.SnmpV3Packet
            End Select

            Dim targetAddress As New SnmpSharpNet.IpAddress(hostAddress)
            Dim target As New UdpTarget(targetAddress, 161, 2000, 1)

            requestPdu = New Pdu(PduType.Get)

            requestPdu.VbList.Add(ResourceStrings.GetString(82386066)) 'IP do Equipamento
            requestPdu.VbList.Add(ResourceStrings.GetString(82387172)) 'Nome da Impressora

            'Make SNMP request
            Try
                packet = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            ' Unlike the other polls, deviceKey is read from position 0 of the reply, so it
            ' differs per device instead of being a fixed resource string.
            deviceKey = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            printerName = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' From here on, counters are not taken from the packet. Each comes from a separate
            ' QueryValueInt call that receives the same host, community and version.
            totalPages = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82387072)) 'Total de paginas
            pbPages = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82390916)) 'Total de impresso PB laser
            ' With 1000 total and 700 for the second counter, the result is 300. There is no
            ' clamping, so a larger second reading gives a negative count.
            nonPbPages = totalPages - pbPages

            colorPages = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82387870)) 'Total de impresso Cor
            ' For one device name, colorPages is replaced by the sum of the same counter and a
            ' second one, for example 200 + 50 = 250. The query on the line above still runs for
            ' every device.
            If _deviceName.Equals(ResourceStrings.GetString(82444166)) Then
                colorPages = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82387870)) + QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82387831))
            End If
            ' Following the example, this gives 1000 - 250 = 750 for the matching device name and
            ' 1000 - 200 = 800 otherwise.
            Dim monoPages As Integer = totalPages - colorPages
            ' colorPrinted and colorExtra query the same identifiers as the colorPages sum. They
            ' are queried for every device but written only under the device-name test below.
            Dim colorPrinted As Integer = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82387870))
            Dim colorExtra As Integer = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82387831))
            Dim colorScanned As Integer = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82387789))
            Dim monoCopied As Integer = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82387746))
            Dim scanOrCopy As Integer = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82387648))

            recordType = ResourceStrings.GetString(82390056)

            ' Lines are appended in a fixed order, and the conditional pairs are inserted after
            ' the colour line and after the mono line.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectTime & ResourceStrings.GetString(82438990) & printerName & ResourceStrings.GetString(82436922) & totalPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectTime & ResourceStrings.GetString(82438990) & printerName & ResourceStrings.GetString(82443894) & pbPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectTime & ResourceStrings.GetString(82438990) & printerName & ResourceStrings.GetString(82443870) & nonPbPages)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectTime & ResourceStrings.GetString(82438990) & printerName & ResourceStrings.GetString(82380239) & colorPages)

            ' Same device-name test as the colorPages sum, so these two extra lines appear only
            ' when colorPages holds that sum.
            If _deviceName.Equals(ResourceStrings.GetString(82444166)) Then
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectTime & ResourceStrings.GetString(82438990) & printerName & ResourceStrings.GetString(82380196) & colorPrinted)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectTime & ResourceStrings.GetString(82438990) & printerName & ResourceStrings.GetString(82380222) & colorExtra)
            End If
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectTime & ResourceStrings.GetString(82438990) & printerName & ResourceStrings.GetString(82379870) & monoPages)
            If _deviceName.Equals(ResourceStrings.GetString(82444166)) Then
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectTime & ResourceStrings.GetString(82438990) & printerName & ResourceStrings.GetString(82380147) & colorScanned)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectTime & ResourceStrings.GetString(82438990) & printerName & ResourceStrings.GetString(82380173) & monoCopied)
            End If
            ' Appended for every device, whatever the device name.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectTime & ResourceStrings.GetString(82438990) & printerName & ResourceStrings.GetString(82437485) & scanOrCopy)

            'Adiciona o ultimo contador na tabela de RCF
            Call QueryPrinterCountersWithFallback(hostAddress, community, versionName, deviceKey, printerName, totalPages, nonPbPages)

            ' The counter call above received totalPages and nonPbPages as its last two arguments,
            ' while PollSystemInfo passes pageCount for both.
            Try
                Call WriteXMLData(hostAddress, community, versionName, recordType, deviceKey, printerName, collectTime)
                Call SaveInventoryReport(_deviceName, _deviceSerial, collectTime, recordType, deviceKey, printerName, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, hostAddress, String.Empty, collectorCode, collectorGroup)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                Call GravaLogError()
            End Try

            'Procura por alertas
            Alertas = GetDeviceAlerts(hostAddress, community, versionName)

            'Procura por Eventos
            Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, versionName, printerName, _deviceName, _deviceSerial, totalPages)

        Catch ex As SnmpSharpNet.SnmpException

            ' Same outer handling as PollSystemInfo, and Alertas and Eventos stay unassigned when
            ' an SnmpException arrives.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            Call GravaLogError()

        End Try

    End Sub

    ''' <summary>
    ''' Builds no UdpTarget of its own. Every value comes from QueryValueText or QueryValueInt, and
    ''' besides counters it collects location, association, model and a colour mode for the
    ''' inventory record.
    ''' </summary>
    Private Sub PollStatusInfo(ByVal hostAddress As String, ByVal community As String, ByVal versionName As String)

        Try

            Dim printerName, collectTime, colorMode, colorText As String
            Dim totalPages As Integer
            Dim deviceKey, recordType As String

            Dim communityString As New OctetString(community)
            Dim agentParams As New AgentParameters(communityString)

            Dim collectorCode As String = ResourceStrings.GetString(82439336)

            ' This collectorGroup differs from the other three polls, and the collectorCode is
            ' shared with PollSystemInfo.
            Dim collectorGroup As String = ResourceStrings.GetString(82437233)

            collectTime = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            _reportLines.Clear()

            ' Fixed resource string marking this poll type, as in PollSystemInfo but with a
            ' different value.
            deviceKey = ResourceStrings.GetString(82386896)

            ' Text values come back as strings, with no integer conversion, and are used as
            ' returned.
            printerName = QueryValueText(hostAddress, community, versionName, ResourceStrings.GetString(82387172)) 'Nome da Impressora

            Dim location As String = QueryValueText(hostAddress, community, versionName, ResourceStrings.GetString(82390491)) 'Localizacao da Impressora
            Dim association As String = QueryValueText(hostAddress, community, versionName, ResourceStrings.GetString(82439233)) 'Associacao da Impressora
            Dim model As String = QueryValueText(hostAddress, community, versionName, ResourceStrings.GetString(82442456)) 'Modelo da Impressora
            colorText = QueryValueText(hostAddress, community, versionName, ResourceStrings.GetString(82442432)) 'Cor da Impressora

            ' Starts empty, so a colorText that matches none of the cases stores an empty colour
            ' mode in the inventory record.
            colorMode = String.Empty
            ' Maps each of five reported colour values to a stored label by exact comparison
            ' against the resource strings.
            Select Case colorText
                Case ResourceStrings.GetString(82437027)
                    colorMode = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    colorMode = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    colorMode = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    colorMode = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    colorMode = ResourceStrings.GetString(82436943)
            End Select

            ' The total-pages counter here uses a different identifier from the one PollSystemInfo
            ' and PollMemoryStats use.
            totalPages = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82388216)) 'Total de paginas
            Dim scanPages As Integer = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82388190)) 'Total da digitalização
            Dim copyPages As Integer = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82388148)) 'Total da Copia
            Dim scanOrCopy As Integer = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82387648))

            recordType = ResourceStrings.GetString(82390056)

            ' Four lines, one per counter, in the same layout as the other polls.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectTime & ResourceStrings.GetString(82438990) & printerName & ResourceStrings.GetString(82436922) & totalPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectTime & ResourceStrings.GetString(82438990) & printerName & ResourceStrings.GetString(82437526) & scanPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectTime & ResourceStrings.GetString(82438990) & printerName & ResourceStrings.GetString(82437538) & copyPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectTime & ResourceStrings.GetString(82438990) & printerName & ResourceStrings.GetString(82437485) & scanOrCopy)

            'Adiciona o ultimo contador na tabela de RCF
            Call QueryPrinterCountersWithFallback(hostAddress, community, versionName, deviceKey, printerName, totalPages, totalPages)

            ' The counter call above received totalPages for both of its last two counter
            ' arguments.
            Try

                Call WriteXMLData(hostAddress, community, versionName, recordType, deviceKey, printerName, collectTime)
                ' This is the only poll that fills the location, model, colorMode and association
                ' slots of the inventory record.
                Call SaveInventoryReport(_deviceName, _deviceSerial, collectTime, recordType, deviceKey, printerName, location, model, colorMode, String.Empty, String.Empty, hostAddress, association, collectorCode, collectorGroup)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                Call GravaLogError()
            End Try

            'Procura por alertas
            Alertas = GetDeviceAlerts(hostAddress, community, versionName)

            'Procura por Eventos
            Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, versionName, printerName, _deviceName, _deviceSerial, totalPages)

        Catch ex As SnmpSharpNet.SnmpException

            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            Call GravaLogError()

        End Try

    End Sub

    ''' <summary>
    ''' Reads printerName from position 1 of a two-variable Get, then reads counters through
    ''' QueryValueInt, derives mono and copy differences, and writes seven report lines.
    ''' </summary>
    Private Sub PollInterfaceStats(ByVal hostAddress As String, ByVal community As String, ByVal versionName As String)

        Try

            Dim printerName, collectTime As String

            Dim totalPages As Integer

            Dim agentParams As AgentParameters
            Dim packet As Object

            Dim requestPdu As Pdu
            Dim deviceKey As String
            Dim copyPages As Integer
            Dim versionText As String

            Dim colorPages, monoPages, scanPages As Integer
            Dim recordType As String

            Dim communityString As New OctetString(community)
            agentParams = New AgentParameters(communityString)

            Dim collectorCode As String = ResourceStrings.GetString(82443000)

            Dim collectorGroup As String = ResourceStrings.GetString(82439333)

            collectTime = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            _reportLines.Clear()

            versionText = versionName.ToUpper.Trim()

            Select Case versionText
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    packet = New SnmpSharpNet.SnmpV3Packet
            End Select

            Dim targetAddress As New SnmpSharpNet.IpAddress(hostAddress)
            Dim target As New UdpTarget(targetAddress, 161, 2000, 1)

            requestPdu = New Pdu(PduType.Get)

            requestPdu.VbList.Add(ResourceStrings.GetString(82386066)) 'IP do Equipamento
            ' The second identifier differs from the one PollMemoryStats requests, and position 1
            ' of the reply becomes printerName.
            requestPdu.VbList.Add(ResourceStrings.GetString(82390088)) 'Total de Paginas Impressas

            'Make SNMP request
            Try
                packet = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            ' A fixed resource string is used as deviceKey here, unlike PollMemoryStats, which
            ' reads it from the reply.
            deviceKey = ResourceStrings.GetString(82388109)

            printerName = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString

            totalPages = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82387596)) 'Total de Paginas Impressas
            colorPages = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82388094)) 'Total de Paginas Impressas colorida
            ' With 5000 total and 1200 colour, the result is 3800. A colour reading above the
            ' total gives a negative value.
            monoPages = totalPages - colorPages
            copyPages = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82388052)) 'Total de Paginas copiada
            scanPages = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82387831))
            ' With 900 copied and 300 from the scan counter, the result is 600.
            Dim monoCopied As Integer = copyPages - scanPages
            Dim printedPages As Integer = totalPages - copyPages
            Dim scanOrCopy As Integer = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82387648))

            recordType = ResourceStrings.GetString(82390056)

            ' These labels reuse the resource strings from PollMemoryStats with different values.
            ' For example, the label that carries pbPages there carries colorPages here, so
            ' readers of the lines must know which poll produced them.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectTime & ResourceStrings.GetString(82438990) & printerName & ResourceStrings.GetString(82436922) & totalPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectTime & ResourceStrings.GetString(82438990) & printerName & ResourceStrings.GetString(82443894) & colorPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectTime & ResourceStrings.GetString(82438990) & printerName & ResourceStrings.GetString(82443870) & monoPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectTime & ResourceStrings.GetString(82438990) & printerName & ResourceStrings.GetString(82380239) & copyPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectTime & ResourceStrings.GetString(82438990) & printerName & ResourceStrings.GetString(82380222) & scanPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectTime & ResourceStrings.GetString(82438990) & printerName & ResourceStrings.GetString(82380196) & monoCopied)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectTime & ResourceStrings.GetString(82438990) & printerName & ResourceStrings.GetString(82437485) & scanOrCopy)

            'Adiciona o ultimo contador na tabela de RCF
            Call QueryPrinterCountersWithFallback(hostAddress, community, versionName, deviceKey, printerName, totalPages, monoPages)

            ' The counter call above received totalPages and monoPages as its last two arguments.
            Try
                Call WriteXMLData(hostAddress, community, versionName, recordType, deviceKey, printerName, collectTime)
                Call SaveInventoryReport(_deviceName, _deviceSerial, collectTime, recordType, deviceKey, printerName, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, hostAddress, String.Empty, collectorCode, collectorGroup)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                Call GravaLogError()
            End Try

            'Procura por alertas
            Alertas = GetDeviceAlerts(hostAddress, community, versionName)

            'Procura por Eventos
            Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, versionName, printerName, _deviceName, _deviceSerial, totalPages)

        Catch ex As SnmpSharpNet.SnmpException

            ' Same outer handling as the other polls. An SnmpException from the Get or from a
            ' later query ends the poll before the XML, inventory and alert steps.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            Call GravaLogError()

        End Try

    End Sub

End Class
