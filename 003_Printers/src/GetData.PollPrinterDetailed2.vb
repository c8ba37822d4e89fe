' Polls one printer over SNMP and turns its answers into report rows, consumable readings, alerts
' and saved output, in two variants that share one flow. Each method clears the shared
' _reportLines and _detailLines lists, sends one GET for eight values and reads them back by
' position. It then sums further QueryValueInt readings into page and copy counters and adds one
' row per counter to _reportLines. Next come one QueryTonerLevels call per consumable, then
' Alertas and Eventos are filled, then WriteXMLData and SaveInventoryReport run in that order.
' Failures go to _errorLog as five-line blocks, followed by a call to GravaLogError.
Imports System.IO.Ports
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Management
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports System.Net.Sockets
Imports SnmpSharpNet
Imports System.Net
Partial Public Class GetData

    ''' <summary>
    ''' Builds the full result for the printer at GivenAddress: one eight-value GET, summed
    ''' counters, eleven consumable readings, alerts, events and the two writes. At this level only
    ''' SnmpException is caught, so any other exception, such as a failed integer conversion, leaves
    ''' the method to its caller. GivenVersion must not be Nothing, because it is upper-cased before
    ''' the first request is sent.
    ''' </summary>
    Private Sub PollPrinterDetailed2(ByVal GivenAddress As String, ByVal GivenCommunity As String, ByVal GivenVersion As String, ByVal DataComplete As Boolean)
        Try

            Dim printerState As String
            Dim totalPages As Integer
            Dim deviceLabel, deviceDescription As String
            Dim otherPages As Integer
            ' Declared As Object, so the Pdu and VbList members read below are resolved at run
            ' time against whatever target.Request returns.
            Dim SnmpPacketVersion As Object
            Dim timeText, dateText As String
            Dim requestPdu As Pdu
            Dim statusText, statusCode As String
            Dim parameters As AgentParameters
            ' All counters are Integer, so Visual Basic overflow-checks each sum below and throws
            ' OverflowException, not SnmpException, if a sum passes Integer.MaxValue.
            Dim paletteCount, copyCount, pagesCount As Integer
            Dim copiesAsPages, extraCount, otherCount As Integer

            ' communityString holds the community string, which AgentParameters carries into every
            ' request made with parameters.
            Dim communityString As New SnmpSharpNet.OctetString(GivenCommunity)
            parameters = New SnmpSharpNet.AgentParameters(communityString)

            ' These are fixed resource strings, not values from the device, and they are only
            ' passed on to SaveInventoryReport as its last two arguments.
            Dim NetworkName As String = ResourceStrings.GetString(82443000)
            Dim DescriptionName As String = ResourceStrings.GetString(82437233)

            ' dateText stamps every report row, the XML write and the inventory save, while
            ' timeText goes only to QueryTonerLevels; each comes from its own DateTime.Now read
            ' with its own resource format string.
            dateText = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            timeText = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both lists are shared class state, so clearing them first keeps rows from an earlier
            ' poll out of this device's results.
            _reportLines.Clear()
            _detailLines.Clear()
            ' Matching ignores case and surrounding spaces. There is no Case Else, so a version
            ' string that matches none of the three sets nothing here and leaves SnmpPacketVersion
            ' unassigned until the request returns.
            Select Case GivenVersion.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    ' The request below sends with parameters.Version; the packet object created
                    ' in each branch is replaced by the return value of target.Request.
                    parameters.Version = SnmpVersion.Ver1
                    SnmpPacketVersion = New SnmpSharpNet.SnmpV1Packet()

                Case ResourceStrings.GetString(82414568)
                    parameters.Version = SnmpVersion.Ver2
                    SnmpPacketVersion = New SnmpSharpNet.SnmpV2Packet()

                Case ResourceStrings.GetString(82414564)
                    parameters.Version = SnmpVersion.Ver3
                    SnmpPacketVersion = New SnmpSharpNet.SnmpV3Packet()
            End Select

            Dim ip As New SnmpSharpNet.IpAddress(GivenAddress)
            ' The UdpTarget arguments are the standard SNMP agent port 161, a 2000 ms timeout and
            ' one retry; the CType uses SnmpSharpNet's conversion from its IpAddress to
            ' System.Net.IPAddress.
            Dim target As New UdpTarget(CType(ip, System.Net.IPAddress), 161, 2000, 1)

            ' A single GET carries all eight identifiers, and the reads below index the reply's
            ' VbList in the order of these Add calls: 0 description, 1 printerState, 2 doorState,
            ' 3 serialNumber, 4 statusCode, 5 totalPages, 6 firmware, 7 model. Inserting or
            ' reordering an Add shifts every index below.
            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82401073))
            requestPdu.VbList.Add(ResourceStrings.GetString(82392063))
            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82408234))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436187))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436163))
            Try
                ' The Finally closes the UDP target whether or not Request succeeds, and an
                ' SnmpException thrown by Request still reaches the outer handler after the close.
                SnmpPacketVersion = target.Request(requestPdu, parameters)
            Finally
                target.Close()
            End Try

            'the result is placed in another pdu Result and can be viewed with foreach or for
            deviceLabel = ResourceStrings.GetString(82408263) 'DEVICE
            ' deviceDescription comes from the first binding and deviceLabel is a fixed resource
            ' string; both are passed to every QueryTonerLevels call and to WriteXMLData and
            ' SaveInventoryReport.
            deviceDescription = SnmpPacketVersion.Pdu.VbList(0).Value.ToString

            ' extraInfo is not assigned again, so SaveInventoryReport always receives an empty
            ' string for it.
            Dim extraInfo As String = String.Empty
            ' serialNumber and doorState are only passed on to SaveInventoryReport, whereas
            ' printerState appears in every report row, every consumable call and the events call.
            Dim serialNumber As String = SnmpPacketVersion.Pdu.VbList(3).Value.ToString
            Dim doorState As String = SnmpPacketVersion.Pdu.VbList(2).Value.ToString
            printerState = SnmpPacketVersion.Pdu.VbList(1).Value.ToString

            ' The counter text is converted with CType, so text such as 12345 becomes 12345, while
            ' non-numeric text raises InvalidCastException, which the SnmpException handler does
            ' not catch.
            totalPages = CType(SnmpPacketVersion.Pdu.VbList(5).Value.ToString, Integer)
            ' Three resource-string substrings are removed from the raw value text before
            ' HexToString converts the rest. firmwareText and modelText go through the same
            ' cleanup and are used only by SaveInventoryReport.
            Dim firmwareText As String = HexToString(SnmpPacketVersion.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim modelText As String = HexToString(SnmpPacketVersion.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            statusText = String.Empty
            ' statusCode is compared against five resource strings in turn and the first match
            ' sets statusText; with no match statusText stays empty, and SaveInventoryReport
            ' receives that empty string.
            statusCode = SnmpPacketVersion.Pdu.VbList(4).Value.ToString

            If (statusCode = ResourceStrings.GetString(82437027)) Then
                statusText = ResourceStrings.GetString(82436987)
            ElseIf (statusCode = ResourceStrings.GetString(82437019)) Then
                statusText = ResourceStrings.GetString(82436983)
            ElseIf (statusCode = ResourceStrings.GetString(82437011)) Then
                statusText = ResourceStrings.GetString(82436965)
            ElseIf (statusCode = ResourceStrings.GetString(82437003)) Then
                statusText = ResourceStrings.GetString(82436958)
            ElseIf (statusCode = ResourceStrings.GetString(82436995)) Then
                statusText = ResourceStrings.GetString(82436943)
            End If

            ' Every report row has the same layout: _deviceName, _deviceSerial, dateText and
            ' printerState joined by one shared separator, then a label resource string and the
            ' number. _deviceName and _deviceSerial are class fields read as they stand, not
            ' values from this poll's reply.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & printerState & ResourceStrings.GetString(82436922) & totalPages)

            'RESETA AS VARIÁVEIS
            copiesAsPages = 0
            paletteCount = 0
            copyCount = 0
            otherPages = 0
            pagesCount = 0
            extraCount = 0
            otherCount = 0

            ' BROWSE TOTAL PAGES
            pagesCount = QueryValueInt(GivenAddress, GivenCommunity, GivenVersion, ResourceStrings.GetString(82408471)) + QueryValueInt(GivenAddress, GivenCommunity, GivenVersion, ResourceStrings.GetString(82409131)) + QueryValueInt(GivenAddress, GivenCommunity, GivenVersion, ResourceStrings.GetString(82348271))
            ' pagesCount here is the sum of three readings, and otherPages is what remains of the
            ' total. For example, totalPages 10000 with readings 7000, 2000 and 500 gives
            ' otherPages 500. Nothing clamps it, so readings that add up to more than the total
            ' give a negative value.
            otherPages = totalPages - pagesCount

            'PALETAS
            paletteCount = QueryValueInt(GivenAddress, GivenCommunity, GivenVersion, ResourceStrings.GetString(82409081)) + QueryValueInt(GivenAddress, GivenCommunity, GivenVersion, ResourceStrings.GetString(82408883)) + QueryValueInt(GivenAddress, GivenCommunity, GivenVersion, ResourceStrings.GetString(82409047)) + QueryValueInt(GivenAddress, GivenCommunity, GivenVersion, ResourceStrings.GetString(82408997)) + QueryValueInt(GivenAddress, GivenCommunity, GivenVersion, ResourceStrings.GetString(82409459)) + QueryValueInt(GivenAddress, GivenCommunity, GivenVersion, ResourceStrings.GetString(82409409))

            'COPIAS
            copyCount = QueryValueInt(GivenAddress, GivenCommunity, GivenVersion, ResourceStrings.GetString(82409375)) + QueryValueInt(GivenAddress, GivenCommunity, GivenVersion, ResourceStrings.GetString(82408933))

            'CÓPIAS COMO PÁGINAS;
            copiesAsPages = copyCount + paletteCount
            ' copiesAsPages above adds copyCount, the sum of two readings, to paletteCount, the
            ' sum of six, so 300 and 120 give 420. Every QueryValueInt call uses the same address,
            ' community and version and differs only in its resource key. extraCount adds two
            ' readings here, while otherCount is a single reading.
            extraCount = QueryValueInt(GivenAddress, GivenCommunity, GivenVersion, ResourceStrings.GetString(82409325)) + QueryValueInt(GivenAddress, GivenCommunity, GivenVersion, ResourceStrings.GetString(82348623))
            otherCount = QueryValueInt(GivenAddress, GivenCommunity, GivenVersion, ResourceStrings.GetString(82409273))

            ' The seven counter rows follow the total row in a fixed order: pagesCount,
            ' otherPages, copiesAsPages, copyCount, paletteCount, otherCount, extraCount. Any
            ' reader of _reportLines that works by position depends on this order.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & printerState & ResourceStrings.GetString(82443894) & pagesCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & printerState & ResourceStrings.GetString(82443870) & otherPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & printerState & ResourceStrings.GetString(82380239) & copiesAsPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & printerState & ResourceStrings.GetString(82380222) & copyCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & printerState & ResourceStrings.GetString(82380196) & paletteCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & printerState & ResourceStrings.GetString(82390642) & otherCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & printerState & ResourceStrings.GetString(82437485) & extraCount)

            ' Toner Cyan
            QueryTonerLevels(GivenAddress, GivenCommunity, GivenVersion, timeText, totalPages, otherPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, deviceDescription, deviceLabel, _deviceSerial, printerState)

            ' Toner Magenta
            QueryTonerLevels(GivenAddress, GivenCommunity, GivenVersion, timeText, totalPages, otherPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, deviceDescription, deviceLabel, _deviceSerial, printerState)

            ' Toner Yellow
            QueryTonerLevels(GivenAddress, GivenCommunity, GivenVersion, timeText, totalPages, otherPages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, deviceDescription, deviceLabel, _deviceSerial, printerState)

            ' Toner Black
            QueryTonerLevels(GivenAddress, GivenCommunity, GivenVersion, timeText, totalPages, otherPages, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, deviceDescription, deviceLabel, _deviceSerial, printerState)

            ' Image Unit Cyan
            QueryTonerLevels(GivenAddress, GivenCommunity, GivenVersion, timeText, totalPages, otherPages, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Image_Unit, _dh.Color_Cyan, deviceDescription, deviceLabel, _deviceSerial, printerState)

            ' Image Unit Magenta
            QueryTonerLevels(GivenAddress, GivenCommunity, GivenVersion, timeText, totalPages, otherPages, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Image_Unit, _dh.Color_Magenta, deviceDescription, deviceLabel, _deviceSerial, printerState)

            ' Image Unit Yellow
            QueryTonerLevels(GivenAddress, GivenCommunity, GivenVersion, timeText, totalPages, otherPages, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Image_Unit, _dh.Color_Yellow, deviceDescription, deviceLabel, _deviceSerial, printerState)

            ' Image Unit Black
            QueryTonerLevels(GivenAddress, GivenCommunity, GivenVersion, timeText, totalPages, otherPages, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Image_Unit, _dh.Color_Black, deviceDescription, deviceLabel, _deviceSerial, printerState)

            ' Belt Unit
            QueryTonerLevels(GivenAddress, GivenCommunity, GivenVersion, timeText, totalPages, otherPages, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Konica_Transfer_Belt_Unit, _dh.Color_Na, deviceDescription, deviceLabel, _deviceSerial, printerState)

            ' Transfer Unit
            QueryTonerLevels(GivenAddress, GivenCommunity, GivenVersion, timeText, totalPages, otherPages, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Transfer_Unit, _dh.Color_Na, deviceDescription, deviceLabel, _deviceSerial, printerState)

            'Fuser
            QueryTonerLevels(GivenAddress, GivenCommunity, GivenVersion, timeText, totalPages, otherPages, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.Fuser, _dh.Color_Na, deviceDescription, deviceLabel, _deviceSerial, printerState)

            ' By this point QueryTonerLevels has run for each of the eleven consumables above,
            ' each call taking three resource keys and two values from _dh plus the same
            ' totalPages and otherPages. Alertas is then filled from GetDeviceAlerts for the same
            ' address.
            Alertas = GetDeviceAlerts(GivenAddress, GivenCommunity, GivenVersion)
            ' Besides the connection settings, _deviceEvents.GetDeviceAlerts receives printerState
            ' and totalPages from the first reply and the _deviceName and _deviceSerial fields,
            ' and its result is stored in Eventos.
            Eventos = _deviceEvents.GetDeviceAlerts(GivenAddress, GivenCommunity, GivenVersion, printerState, _deviceName, _deviceSerial, totalPages)

            ' Any exception from writing is caught here and logged under its own header, so a
            ' failed write never reaches the SNMP handler. SaveInventoryReport runs only if
            ' WriteXMLData completed.
            Try
                ' WriteXMLData receives dateText, so the XML carries the same date as the report
                ' rows. SaveInventoryReport then gets the decoded firmware and model text,
                ' doorState, serialNumber and statusText from the first reply.
                WriteXMLData(GivenAddress, GivenCommunity, GivenVersion, deviceLabel, deviceDescription, printerState, dateText)
                SaveInventoryReport(_deviceName, _deviceSerial, dateText, deviceLabel, deviceDescription, printerState, extraInfo, serialNumber, statusText, modelText, firmwareText, GivenAddress, doorState, NetworkName, DescriptionName)
            Catch ex As Exception
                ' The block is a separator, a header for write failures, the address, the
                ' exception message and the separator again, with each middle line prefixed by the
                ' time in the dateText format. The header differs from the one the SNMP handler
                ' uses, so the two failure kinds can be told apart in the log.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & GivenAddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' Handles an SnmpException raised anywhere in the outer Try except the write pair,
            ' whose inner Catch takes every exception type first. The method then returns with
            ' whatever _reportLines already holds.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & GivenAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same flow as PollPrinterDetailed2 with fewer readings. pagesCount sums two
    ''' readings instead of three, extraCount is one reading instead of two, and only the four
    ''' toners go through QueryTonerLevels. The report rows keep the same labels and order, so
    ''' _reportLines has one shape for both methods.
    ''' </summary>
    Private Sub PollPrinterSimple(ByVal GivenAddress As String, ByVal GivenCommunity As String, ByVal GivenVersion As String, ByVal DataComplete As Boolean)
        Try

            Dim printerState As String
            Dim SnmpPacketVersion As Object
            Dim dateText As String
            Dim requestPdu As Pdu
            Dim totalPages As Integer
            Dim deviceLabel, deviceDescription, statusText As String
            Dim otherPages As Integer
            Dim statusCode As String
            Dim parameters As AgentParameters
            Dim timeText As String
            Dim paletteCount, copyCount, pagesCount As Integer
            Dim copiesAsPages, extraCount, otherCount As Integer

            Dim communityString As New SnmpSharpNet.OctetString(GivenCommunity)
            parameters = New SnmpSharpNet.AgentParameters(communityString)

            Dim NetworkName As String = ResourceStrings.GetString(82443000)
            Dim DescriptionName As String = ResourceStrings.GetString(82437233)

            dateText = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            timeText = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            _detailLines.Clear()
            ' The version match works as in the detailed method: case and outer spaces are
            ' ignored, and an unmatched string sets nothing here.
            Select Case GivenVersion.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    parameters.Version = SnmpVersion.Ver1
                    SnmpPacketVersion = New SnmpSharpNet.SnmpV1Packet()

                Case ResourceStrings.GetString(82414568)
                    parameters.Version = SnmpVersion.Ver2
                    SnmpPacketVersion = New SnmpSharpNet.SnmpV2Packet()

                Case ResourceStrings.GetString(82414564)
                    parameters.Version = SnmpVersion.Ver3
                    SnmpPacketVersion = New SnmpSharpNet.SnmpV3Packet()
            End Select

            Dim ip As New SnmpSharpNet.IpAddress(GivenAddress)
            ' The target settings are the same as in the detailed method: port 161, a 2000 ms
            ' timeout and one retry, with the socket closed in the Finally below.
            Dim target As New UdpTarget(CType(ip, System.Net.IPAddress), 161, 2000, 1)

            ' The eight identifiers and their order match the detailed method exactly, so the same
            ' VbList indexes apply to the reads below.
            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82401073))
            requestPdu.VbList.Add(ResourceStrings.GetString(82392063))
            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82408234))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436187))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436163))
            Try
                SnmpPacketVersion = target.Request(requestPdu, parameters)
            Finally
                target.Close()
            End Try

            'the result is placed in another pdu Result and can be viewed with foreach or for
            deviceLabel = ResourceStrings.GetString(82408263) 'DEVICE
            deviceDescription = SnmpPacketVersion.Pdu.VbList(0).Value.ToString

            Dim extraInfo As String = String.Empty
            Dim serialNumber As String = SnmpPacketVersion.Pdu.VbList(3).Value.ToString
            Dim doorState As String = SnmpPacketVersion.Pdu.VbList(2).Value.ToString
            printerState = SnmpPacketVersion.Pdu.VbList(1).Value.ToString

            ' The same conversion rule applies here: non-numeric counter text raises
            ' InvalidCastException outside the SnmpException handler.
            totalPages = CType(SnmpPacketVersion.Pdu.VbList(5).Value.ToString, Integer)
            Dim firmwareText As String = HexToString(SnmpPacketVersion.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim modelText As String = HexToString(SnmpPacketVersion.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            statusText = String.Empty
            statusCode = SnmpPacketVersion.Pdu.VbList(4).Value.ToString

            ' This is the same five-way mapping as in the detailed method, and statusText stays
            ' empty when nothing matches.
            If (statusCode = ResourceStrings.GetString(82437027)) Then
                statusText = ResourceStrings.GetString(82436987)
            ElseIf (statusCode = ResourceStrings.GetString(82437019)) Then
                statusText = ResourceStrings.GetString(82436983)
            ElseIf (statusCode = ResourceStrings.GetString(82437011)) Then
                statusText = ResourceStrings.GetString(82436965)
            ElseIf (statusCode = ResourceStrings.GetString(82437003)) Then
                statusText = ResourceStrings.GetString(82436958)
            ElseIf (statusCode = ResourceStrings.GetString(82436995)) Then
                statusText = ResourceStrings.GetString(82436943)
            End If

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & printerState & ResourceStrings.GetString(82436922) & totalPages)

            'RESETA AS VARIÁVEIS
            copiesAsPages = 0
            paletteCount = 0
            copyCount = 0
            otherPages = 0
            pagesCount = 0
            extraCount = 0
            otherCount = 0

            ' BROWSE TOTAL PAGES
            pagesCount = QueryValueInt(GivenAddress, GivenCommunity, GivenVersion, ResourceStrings.GetString(82408471)) + QueryValueInt(GivenAddress, GivenCommunity, GivenVersion, ResourceStrings.GetString(82409131))
            ' Only two readings are subtracted here, so totalPages 10000 with readings 7000 and
            ' 2000 gives otherPages 1000. The third reading that the detailed method subtracts
            ' stays inside otherPages.
            otherPages = totalPages - pagesCount

            'PALETAS
            paletteCount = QueryValueInt(GivenAddress, GivenCommunity, GivenVersion, ResourceStrings.GetString(82409081)) + QueryValueInt(GivenAddress, GivenCommunity, GivenVersion, ResourceStrings.GetString(82408883)) + QueryValueInt(GivenAddress, GivenCommunity, GivenVersion, ResourceStrings.GetString(82409047)) + QueryValueInt(GivenAddress, GivenCommunity, GivenVersion, ResourceStrings.GetString(82408997)) + QueryValueInt(GivenAddress, GivenCommunity, GivenVersion, ResourceStrings.GetString(82409459)) + QueryValueInt(GivenAddress, GivenCommunity, GivenVersion, ResourceStrings.GetString(82409409))

            'COPIAS
            copyCount = QueryValueInt(GivenAddress, GivenCommunity, GivenVersion, ResourceStrings.GetString(82409375)) + QueryValueInt(GivenAddress, GivenCommunity, GivenVersion, ResourceStrings.GetString(82408933))

            'CÓPIAS COMO PÁGINAS;
            copiesAsPages = copyCount + paletteCount
            ' extraCount takes one reading here where the detailed method adds a second one;
            ' otherCount is the same single reading in both methods.
            extraCount = QueryValueInt(GivenAddress, GivenCommunity, GivenVersion, ResourceStrings.GetString(82409325))
            otherCount = QueryValueInt(GivenAddress, GivenCommunity, GivenVersion, ResourceStrings.GetString(82409273))

            ' These are the same seven rows in the same order as in the detailed method, so
            ' readers of _reportLines see one layout whichever method ran.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & printerState & ResourceStrings.GetString(82443894) & pagesCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & printerState & ResourceStrings.GetString(82443870) & otherPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & printerState & ResourceStrings.GetString(82380239) & copiesAsPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & printerState & ResourceStrings.GetString(82380222) & copyCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & printerState & ResourceStrings.GetString(82380196) & paletteCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & printerState & ResourceStrings.GetString(82390642) & otherCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & printerState & ResourceStrings.GetString(82437485) & extraCount)

            ' Toner Cyan
            QueryTonerLevels(GivenAddress, GivenCommunity, GivenVersion, timeText, totalPages, otherPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, deviceDescription, deviceLabel, _deviceSerial, printerState)

            ' Toner Magenta
            QueryTonerLevels(GivenAddress, GivenCommunity, GivenVersion, timeText, totalPages, otherPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, deviceDescription, deviceLabel, _deviceSerial, printerState)

            ' Toner Yellow
            QueryTonerLevels(GivenAddress, GivenCommunity, GivenVersion, timeText, totalPages, otherPages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, deviceDescription, deviceLabel, _deviceSerial, printerState)

            ' Toner Black
            QueryTonerLevels(GivenAddress, GivenCommunity, GivenVersion, timeText, totalPages, otherPages, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, deviceDescription, deviceLabel, _deviceSerial, printerState)

            ' Only the four toner readings come before this point; image units, belt unit,
            ' transfer unit and fuser are not queried in this method.
            Alertas = GetDeviceAlerts(GivenAddress, GivenCommunity, GivenVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(GivenAddress, GivenCommunity, GivenVersion, printerState, _deviceName, _deviceSerial, totalPages)

            Try
                ' The two writes and their catch-all handler mirror the detailed method, so a
                ' change to the saved fields has to be made in both methods to keep their output
                ' alike.
                WriteXMLData(GivenAddress, GivenCommunity, GivenVersion, deviceLabel, deviceDescription, printerState, dateText)
                SaveInventoryReport(_deviceName, _deviceSerial, dateText, deviceLabel, deviceDescription, printerState, extraInfo, serialNumber, statusText, modelText, firmwareText, GivenAddress, doorState, NetworkName, DescriptionName)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & GivenAddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' This block has the same header as the SnmpException block in the detailed method, so
            ' a log entry does not show which poll variant failed.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & GivenAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

End Class
