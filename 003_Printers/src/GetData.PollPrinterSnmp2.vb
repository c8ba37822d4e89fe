' Polls one printer over SNMP and turns the answers into report lines, supply-detail lines and
' saved records. A single Get request carries 33 object identifiers read from resources, and the
' reply is read back by position. More counters come from separate QueryValueInt calls that pass
' the same ip, community and version. Page counters go to _reportLines, each of the four toner
' supplies goes to _detailLines and SaveSupplyLevel, and the device record goes to WriteXMLData
' and SaveInventoryReport after both alert calls. _reportLines and _detailLines are class state
' cleared at the start of every poll, and _errorLog collects failure entries before GravaLogError
' runs.
Imports System.Data.OleDb
Imports System.Net.Mail
Imports System.Data.SqlClient
Imports TorneRo.Resources.Library
Imports SnmpSharpNet
Imports System.Net

Partial Public Class GetData

#Region "Funçoes de pedido de informações"


    ''' <summary>
    ''' Runs one full poll of the device at ip. GetToner is not read in this body, so toner supplies
    ''' are processed on every call whatever its value.
    ''' </summary>
    Private Sub PollPrinterSnmp2(ByVal ip As String, ByVal community As String, ByVal snmpversion As String, ByVal GetToner As Boolean)
        ' The outer handler catches only SnmpException. Any other exception escapes to the caller,
        ' such as a failed CInt on the main counters or a Nothing snmpversion, and leaves
        ' _reportLines holding only what was added before it.
        Try
            'Snmp Variaveis
            Dim DevEstado As String
            Dim dateNow As String
            ' Declared as Object, so result.Pdu below is resolved by late binding at run time. It
            ' first holds the packet chosen by version, then the reply returned by Request.
            Dim result As Object
            Dim request As Pdu
            Dim tonerDescription As String
            Dim tonerSerial As String
            Dim supplyType As String
            Dim tonerPercent As Integer
            Dim tonerColor As String
            Dim DevCounters As Integer
            Dim tonerModel As String
            Dim DevName As String
            Dim DevFamily As String
            Dim DevStatusText As String
            Dim DevCountersCor As Integer
            Dim DevStatusCode As String
            Dim paramsbase As AgentParameters
            Dim dayDate As String
            Dim DevCountersBW As Integer
            Dim DevQueryCounter1 As Integer
            Dim DevQueryCounter2 As Integer
            Dim tonerLevel As Integer
            Dim tonerMax As Integer

            ' The community goes into AgentParameters. It never selects the UDP port,
            ' which is always 161 below.
            Dim communityString As OctetString = New OctetString(community)
            paramsbase = New AgentParameters(communityString)
            ' These credentials come from resources and are passed only to SaveInventoryReport.
            Dim DefaultSystemUsername As String = ResourceStrings.GetString(82443000)
            Dim DefaultSystemPassword As String = ResourceStrings.GetString(82437233)

            'Propiedades de Data
            dateNow = Format(Date.Now, "dd/MM/yyyy HH:mm:ss")
            ' dayDate uses a resource format and goes only to SaveSupplyLevel. dateNow goes to
            ' the report, detail, XML and device calls.
            dayDate = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Both lists are emptied here, before any SNMP traffic. After a completed call they
            ' hold only this device's lines, and after a failure they hold whatever was added up
            ' to that point.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The version text is upper-cased and trimmed, so "v2c " selects the V2C branch. Any
            ' other text matches no Case: Version keeps whatever AgentParameters set, and result
            ' stays Nothing until Request assigns the reply.
            Select Case snmpversion.ToUpper.Trim
                Case "V1"
                    paramsbase.Version = SnmpSharpNet.SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case "V2C"
                    paramsbase.Version = SnmpSharpNet.SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case "V3"
                    paramsbase.Version = SnmpSharpNet.SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select

            'Definicao do target
            Dim target As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(ip)

            'Target
            Dim target_new As UdpTarget = New UdpTarget(CType(target, System.Net.IPAddress), 161, 2000, 1)

            'Criar request SNMP Pdu(Get Request)
            request = New Pdu(PduType.Get)

            ' The order of these 33 Add calls fixes the reply positions read below. Positions 0 to
            ' 7 give identity, status and text fields, 8 to 13 the main counters, 15 to 26 four
            ' groups of description, maximum and level, and 27 to 32 three pairs that are summed.
            ' Inserting or removing an entry here shifts every later index.
            request.VbList.Add(ResourceStrings.GetString(82412720))
            request.VbList.Add(ResourceStrings.GetString(82326636))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82392063))
            request.VbList.Add(ResourceStrings.GetString(82326594))
            request.VbList.Add(ResourceStrings.GetString(82397990))
            request.VbList.Add(ResourceStrings.GetString(82326553))
            request.VbList.Add(ResourceStrings.GetString(82327039))
            request.VbList.Add(ResourceStrings.GetString(82326999))
            request.VbList.Add(ResourceStrings.GetString(82327372))
            request.VbList.Add(ResourceStrings.GetString(82326957))
            request.VbList.Add(ResourceStrings.GetString(82327332))
            request.VbList.Add(ResourceStrings.GetString(82331900))
            request.VbList.Add(ResourceStrings.GetString(82331858))
            request.VbList.Add(ResourceStrings.GetString(82439468))
            request.VbList.Add(ResourceStrings.GetString(82439425))
            request.VbList.Add(ResourceStrings.GetString(82439906))
            request.VbList.Add(ResourceStrings.GetString(82439879))
            request.VbList.Add(ResourceStrings.GetString(82439832))
            request.VbList.Add(ResourceStrings.GetString(82439805))
            request.VbList.Add(ResourceStrings.GetString(82439774))
            request.VbList.Add(ResourceStrings.GetString(82439731))
            request.VbList.Add(ResourceStrings.GetString(82439700))
            request.VbList.Add(ResourceStrings.GetString(82398913))
            request.VbList.Add(ResourceStrings.GetString(82402605))
            request.VbList.Add(ResourceStrings.GetString(82398855))
            request.VbList.Add(ResourceStrings.GetString(82331817))
            request.VbList.Add(ResourceStrings.GetString(82331777))
            request.VbList.Add(ResourceStrings.GetString(82331737))
            request.VbList.Add(ResourceStrings.GetString(82331697))
            request.VbList.Add(ResourceStrings.GetString(82331657))
            request.VbList.Add(ResourceStrings.GetString(82332129))

            ' The target was built for port 161 with a 2000 ms timeout and 1 retry, so a silent
            ' device holds this call through the timed-out attempts. The Finally closes the target
            ' whether Request returns or throws.
            Try
                ' The reply replaces the packet created in the version Select. A library
                ' SnmpException raised here skips all report building and goes straight to the
                ' outer catch.
                result = target_new.Request(request, paramsbase)
            Finally
                target_new.Close()
            End Try

            ' DevName comes from the device reply, while the report and detail lines use the
            ' _deviceName field set outside this method. DevName reaches only SaveSupplyLevel,
            ' WriteXMLData and SaveInventoryReport.
            DevName = result.Pdu.VbList(0).Value.ToString
            ' DevFamily is a fixed resource value and is never read from the device, so every
            ' printer polled here gets the same family.
            DevFamily = ResourceStrings.GetString(82326873)
            Dim DevSerialNumber As String = result.Pdu.VbList(1).Value.ToString
            Dim DevDescription As String = result.Pdu.VbList(2).Value.ToString
            ' Reset first so that a status code matching none of the five Cases below leaves an
            ' empty status text rather than an unassigned one.
            DevStatusText = String.Empty
            DevStatusCode = result.Pdu.VbList(3).Value.ToString
            ' Each Case compares the string form of reply position 3 with a resource string by
            ' exact text. A code that differs only in spacing or case falls through.
            Select Case DevStatusCode
                Case ResourceStrings.GetString(82437027)
                    DevStatusText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    DevStatusText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    DevStatusText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    DevStatusText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    DevStatusText = ResourceStrings.GetString(82436943)
            End Select
            DevEstado = result.Pdu.VbList(4).Value.ToString
            Dim DevLocation As String = result.Pdu.VbList(5).Value.ToString
            ' A resource substring is removed from the printed value before HexToString converts
            ' it. Positions 6 and 7 both pass through this same two-step conversion.
            Dim DevContact As String = HexToString(result.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim DevAssetTag As String = HexToString(result.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' CInt parses the printed value of each counter. Text that is not numeric throws
            ' InvalidCastException, which the outer SnmpException handler does not catch, so the
            ' method exits before any report line is added.
            DevCounters = CInt(result.Pdu.VbList(8).Value.ToString)
            Dim DevCounter9 As Integer = CInt(result.Pdu.VbList(9).Value.ToString)
            Dim DevCounter10 As Integer = CInt(result.Pdu.VbList(10).Value.ToString)
            Dim DevCounter11 As Integer = CInt(result.Pdu.VbList(11).Value.ToString)
            Dim DevCounter12 As Integer = CInt(result.Pdu.VbList(12).Value.ToString)
            Dim DevCounter13 As Integer = CInt(result.Pdu.VbList(13).Value.ToString)
            ' The scan total adds two separately queried values. For example, 120 and 30 give 150.
            Dim DevCountersScan As Integer = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82333306)) + QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82326915))
            ' The colour count is the total less positions 10 and 12. With DevCounters 1000,
            ' position 10 at 300 and position 12 at 50, DevCountersCor is 1000 - 350 = 650.
            DevCountersCor = DevCounters - (DevCounter10 + DevCounter12)
            ' This works out to position 10 plus position 12. In the same example, 1000 - 650 =
            ' 350.
            DevCountersBW = DevCounters - DevCountersCor
            DevQueryCounter1 = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82332384))
            DevQueryCounter2 = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82333139))
            ' A plain difference that is not clamped: 500 and 120 give 380, and a larger second
            ' value gives a negative number.
            Dim DevQueryCounterDiff As Integer = DevQueryCounter1 - DevQueryCounter2

            ' Each report line joins _deviceName, _deviceSerial, dateNow and DevEstado with the
            ' separator resource. A label resource then follows DevEstado directly, with no
            ' separator between them, and the value comes last. All lines in this method share
            ' this layout.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82436922) & CStr(DevCounters))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82443894) & CStr(DevCountersBW))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82443870) & CStr(DevCountersCor))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82437538) & CStr(DevCounter9))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82437526) & CStr(DevCounter11))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82437499) & CStr(DevCounter13))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82437485) & CStr(DevCountersScan))
            ' Because DevCountersBW is DevCounters - DevCountersCor, this sum always equals
            ' DevCounters unless the Integer arithmetic overflows. In the example it is 650 + 350
            ' = 1000.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82443833) & CStr(DevCountersCor + DevCountersBW))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82380239) & CStr(DevQueryCounter1))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82380222) & CStr(DevQueryCounter2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82380196) & CStr(DevQueryCounterDiff))

            ' Integer locals start at 0 in VB. The three sums stay 0 if their Try block fails, but
            ' only the lines inside that block use them.
            Dim extraCounter1, extraCounter2, extraCounter3, extraCounter4, extraCounter5, extraCounter6, extraCounter7, extraCounter8, extraCounter9, extraCounter10, extraCounter11, extraCounter12, extraCounter13, extraCounter14, extraCounter15, extraCounter16, extraCounter17, extraCounter18, extraCounter19, extraCounter20, extraCounter21, extraCounter22, extraCounter23, extraCounter24, extraCounter25, extraCounter26, extraCounter27, extraCounter28, extraCounter29, extraCounter30, extraCounter31, extraCounter32, extraCounter33, sumCounter1, sumCounter2, sumCounter3 As Integer
            ' All three sums are computed before any line is added, so a missing position or a
            ' non-numeric value in 27 to 32 adds none of the three lines. The empty Catch drops
            ' the error without logging it. For example, positions 27 and 28 at 40 and 2 give
            ' sumCounter1 = 42.
            Try
                sumCounter1 = CInt(result.Pdu.VbList(27).Value.ToString) + CInt(result.Pdu.VbList(28).Value.ToString)
                sumCounter2 = CInt(result.Pdu.VbList(29).Value.ToString) + CInt(result.Pdu.VbList(30).Value.ToString)
                sumCounter3 = CInt(result.Pdu.VbList(31).Value.ToString) + CInt(result.Pdu.VbList(32).Value.ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82332089) & CStr(sumCounter1))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82332069) & CStr(sumCounter2))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82332033) & CStr(sumCounter3))
            Catch ex As Exception
            End Try

            ' These 33 queries run for every device, and each result that QueryValueInt returns is
            ' stored. Only the report lines below depend on isSpecialModel.
            extraCounter1 = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82332660))
            extraCounter2 = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82333388))
            extraCounter3 = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82333428))
            extraCounter4 = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82332620))
            extraCounter5 = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82330033))
            extraCounter6 = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82329993))
            extraCounter7 = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82332580))
            extraCounter8 = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82329953))
            extraCounter9 = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82329913))
            extraCounter10 = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82332540))
            extraCounter11 = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82329873))
            extraCounter12 = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82330345))
            extraCounter13 = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82332500))
            extraCounter14 = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82330305))
            extraCounter15 = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82330265))
            extraCounter16 = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82332460))
            extraCounter17 = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82330225))
            extraCounter18 = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82330185))
            extraCounter19 = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82332420))
            extraCounter20 = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82330145))
            extraCounter21 = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82330617))
            extraCounter22 = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82332892))
            extraCounter23 = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82330577))
            extraCounter24 = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82330537))
            extraCounter25 = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82332852))
            extraCounter26 = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82330497))
            extraCounter27 = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82330456))
            extraCounter28 = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82332815))
            extraCounter29 = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82330419))
            extraCounter30 = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82330378))
            extraCounter31 = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82332774))
            extraCounter32 = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82330853))
            extraCounter33 = QueryValueInt(ip, community, snmpversion, ResourceStrings.GetString(82330812))
            ' String.Equals is an ordinal, case-sensitive comparison, so _deviceName must match
            ' the resource text exactly for the extra lines to be added.
            Dim isSpecialModel As Boolean = _deviceName.Equals(ResourceStrings.GetString(82397102))
            If isSpecialModel Then
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82379870) & CStr(extraCounter1))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82380173) & CStr(extraCounter2))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82380147) & CStr(extraCounter3))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82349351) & CStr(extraCounter4))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82330775) & CStr(extraCounter5))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82330749) & CStr(extraCounter6))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82395569) & CStr(extraCounter7))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82330722) & CStr(extraCounter8))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82330696) & CStr(extraCounter9))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82392937) & CStr(extraCounter10))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82330673) & CStr(extraCounter11))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82330663) & CStr(extraCounter12))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82332721) & CStr(extraCounter13))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82330636) & CStr(extraCounter14))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82331127) & CStr(extraCounter15))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82317326) & CStr(extraCounter16))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82323066) & CStr(extraCounter17))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82323089) & CStr(extraCounter18))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82395528) & CStr(extraCounter19))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82331089) & CStr(extraCounter20))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82331064) & CStr(extraCounter21))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82377512) & CStr(extraCounter22))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82323127) & CStr(extraCounter23))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82323146) & CStr(extraCounter24))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82323044) & CStr(extraCounter25))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82322986) & CStr(extraCounter26))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82323020) & CStr(extraCounter27))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82330087) & CStr(extraCounter28))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82331042) & CStr(extraCounter29))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82331020) & CStr(extraCounter30))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82330058) & CStr(extraCounter31))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82330985) & CStr(extraCounter32))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82330963) & CStr(extraCounter33))
            End If

            ' The four supplies are handled in a fixed order in one Try: Color_Cyan,
            ' Color_Magenta, Color_Yellow, then Color_Black. A failure in one supply skips all
            ' later supplies, but lines already added and levels already saved for earlier
            ' supplies remain.
            Try
                tonerDescription = result.Pdu.VbList(15).Value.ToString
                ' The serial comes from _dh, not from the device, so all four supplies in one poll
                ' record the same value.
                tonerSerial = CStr(_dh.Spl_Serial_Doc)
                tonerModel = ResourceStrings.GetString(82392178)
                supplyType = _dh.Toner
                tonerLevel = CInt(result.Pdu.VbList(17).Value.ToString)
                tonerMax = CInt(result.Pdu.VbList(16).Value.ToString)
                ' The percent is level divided by maximum times 100, rounded by CInt with banker's
                ' rounding. Level 37 over maximum 120 gives 30.83, stored as 31, and 1 over 8
                ' gives 12.5, stored as 12. A maximum of 0 produces Infinity or NaN, and CInt then
                ' throws OverflowException, which the Catch below logs. Nothing clamps the result
                ' to the range 0 to 100.
                tonerPercent = CInt(CInt(result.Pdu.VbList(17).Value.ToString) / CInt(result.Pdu.VbList(16).Value.ToString) * 100)
                tonerColor = _dh.Color_Cyan
                ' Detail lines use the separator resource between every field, including after
                ' DevEstado. They carry the total DevCounters rather than a per-colour count.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82438990) & CStr(DevCounters) & ResourceStrings.GetString(82438990) & tonerDescription & ResourceStrings.GetString(82438990) & tonerSerial & ResourceStrings.GetString(82438990) & tonerModel & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(tonerPercent) & ResourceStrings.GetString(82438990) & tonerColor)
                ' SaveSupplyLevel receives dayDate, built from the resource format, rather than
                ' dateNow.
                SaveSupplyLevel(_deviceName, _deviceSerial, dayDate, DevName, DevFamily, DevEstado, supplyType, tonerColor, tonerDescription, DevCountersCor, tonerSerial, tonerPercent)

                ' The second supply uses positions 18 to 20 in the same order: description, then
                ' maximum at 19, then level at 20.
                tonerDescription = result.Pdu.VbList(18).Value.ToString
                tonerSerial = CStr(_dh.Spl_Serial_Doc)
                tonerModel = ResourceStrings.GetString(82392178)
                supplyType = _dh.Toner
                tonerLevel = CInt(result.Pdu.VbList(20).Value.ToString)
                tonerMax = CInt(result.Pdu.VbList(19).Value.ToString)
                tonerPercent = CInt(CInt(result.Pdu.VbList(20).Value.ToString) / CInt(result.Pdu.VbList(19).Value.ToString) * 100)
                tonerColor = _dh.Color_Magenta
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82438990) & CStr(DevCounters) & ResourceStrings.GetString(82438990) & tonerDescription & ResourceStrings.GetString(82438990) & tonerSerial & ResourceStrings.GetString(82438990) & tonerModel & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(tonerPercent) & ResourceStrings.GetString(82438990) & tonerColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dayDate, DevName, DevFamily, DevEstado, supplyType, tonerColor, tonerDescription, DevCountersCor, tonerSerial, tonerPercent)

                ' The third supply reads positions 21 to 23 in that same order.
                tonerDescription = result.Pdu.VbList(21).Value.ToString
                tonerSerial = CStr(_dh.Spl_Serial_Doc)
                tonerModel = ResourceStrings.GetString(82392178)
                supplyType = _dh.Toner
                tonerLevel = CInt(result.Pdu.VbList(23).Value.ToString)
                tonerMax = CInt(result.Pdu.VbList(22).Value.ToString)
                tonerPercent = CInt(CInt(result.Pdu.VbList(23).Value.ToString) / CInt(result.Pdu.VbList(22).Value.ToString) * 100)
                tonerColor = _dh.Color_Yellow
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82438990) & CStr(DevCounters) & ResourceStrings.GetString(82438990) & tonerDescription & ResourceStrings.GetString(82438990) & tonerSerial & ResourceStrings.GetString(82438990) & tonerModel & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(tonerPercent) & ResourceStrings.GetString(82438990) & tonerColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dayDate, DevName, DevFamily, DevEstado, supplyType, tonerColor, tonerDescription, DevCountersCor, tonerSerial, tonerPercent)

                ' The last supply reads positions 24 to 26.
                tonerDescription = result.Pdu.VbList(24).Value.ToString
                tonerSerial = CStr(_dh.Spl_Serial_Doc)
                tonerModel = ResourceStrings.GetString(82392178)
                supplyType = _dh.Toner
                tonerLevel = CInt(result.Pdu.VbList(26).Value.ToString)
                tonerMax = CInt(result.Pdu.VbList(25).Value.ToString)
                tonerPercent = CInt(CInt(result.Pdu.VbList(26).Value.ToString) / CInt(result.Pdu.VbList(25).Value.ToString) * 100)
                tonerColor = _dh.Color_Black
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateNow & ResourceStrings.GetString(82438990) & DevEstado & ResourceStrings.GetString(82438990) & CStr(DevCounters) & ResourceStrings.GetString(82438990) & tonerDescription & ResourceStrings.GetString(82438990) & tonerSerial & ResourceStrings.GetString(82438990) & tonerModel & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(tonerPercent) & ResourceStrings.GetString(82438990) & tonerColor)
                ' Black passes DevCounters to SaveSupplyLevel, while the three colour supplies
                ' pass DevCountersCor.
                SaveSupplyLevel(_deviceName, _deviceSerial, dayDate, DevName, DevFamily, DevEstado, supplyType, tonerColor, tonerDescription, DevCounters, tonerSerial, tonerPercent)
            Catch ex As Exception
                ' Each failure adds a four-line block to _errorLog: a dash line, a timestamped
                ' resource message, the timestamped exception text, and another dash line.
                ' GravaLogError runs once the block is complete.
                _errorLog.Add("---------------------------------")
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & ResourceStrings.GetString(82332013))
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & "---" & ex.Message)
                _errorLog.Add("---------------------------------")
                GravaLogError()
            End Try

            ' Both alert calls run whether or not the toner block succeeded. They are outside the
            ' inner Try blocks, so only an SnmpException from them is caught, by the outer
            ' handler.
            Alertas = GetDeviceAlerts(ip, community, snmpversion)
            ' Unlike the class's own GetDeviceAlerts, this call also receives DevEstado, the
            ' device name and serial fields, and the total counter DevCounters.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, snmpversion, DevEstado, _deviceName, _deviceSerial, DevCounters)

            ' WriteXMLData and SaveInventoryReport share one Try, so if the XML write throws, the
            ' device data is not saved.
            Try
                ' WriteXMLData receives the full timestamp dateNow and the DevFamily and DevName
                ' values resolved above.
                WriteXMLData(ip, community, snmpversion, DevFamily, DevName, DevEstado, dateNow)
                ' Values from reply positions 1, 2 and 5 to 7 reach only this call, together with
                ' the status text mapped from position 3.
                SaveInventoryReport(_deviceName, _deviceSerial, dateNow, DevFamily, DevName, DevEstado, DevLocation, DevDescription, DevStatusText, DevContact, DevAssetTag, ip, DevSerialNumber, DefaultSystemUsername, DefaultSystemPassword)
            Catch ex As Exception
                ' The resource message here differs from the toner block's message, so the log
                ' shows which stage failed. The entry layout is the same.
                _errorLog.Add("---------------------------------")
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & "---" & ex.Message)
                _errorLog.Add("---------------------------------")
                GravaLogError()
            End Try
        Catch ex As SnmpException
            ' SNMP failures also log the polled ip on its own line, so the failing device can be
            ' identified. Nothing is saved for the device after this point.
            _errorLog.Add("---------------------------------")
            _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " - Erro de IP")
            _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & "---" & ip)
            _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & "---" & ex.Message)
            _errorLog.Add("---------------------------------")
            GravaLogError()
        End Try
    End Sub

#End Region

End Class
