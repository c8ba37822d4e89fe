' Polls one device over SNMP and turns its answers into report lines, supply-level records and an
' inventory entry. PollPrinter15 sends a single Get request that carries 33 resource-listed OIDs.
' It reads identity values and counters from the response by position, fetches further counters
' through QueryValueInt, and adds one line per value to the shared _reportLines list. It then
' computes a percentage for each of four colour supplies, adding a line to _detailLines and
' calling SaveSupplyLevel for each. Finally it collects alerts and events and calls WriteXMLData
' and SaveInventoryReport. Inner handlers let the counter-pair, supply and writer stages fail
' without stopping later stages, while the outer handler catches only SnmpException and ends the
' poll.
Imports System.Net
Imports System.Data.SqlClient
Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Methods"

    ''' <summary>
    ''' Address must parse as an IP address. Community is the community string for the batched
    ''' request and is passed unchanged, with SNMPVersion, to every QueryValueInt and alert call.
    ''' Only SnmpException is caught at this level. Any other exception raised outside the inner Try
    ''' blocks leaves the method to its caller with no log entry, for example a failed CInt
    ''' conversion or a Nothing SNMPVersion.
    ''' </summary>
    Private Sub PollPrinter15(ByVal Address As String, ByVal Community As String, ByVal SNMPVersion As String, ByVal NWLogin As Boolean)
        Try
            Dim SN, InicioConsulta As String
            Dim Pdu As Object
            Dim Pdu1 As SnmpSharpNet.Pdu
            Dim Alert, SerialDoc, Toner As String
            Dim TonerLevel As Integer
            Dim TonerColor As String
            Dim FIM As Integer
            Dim SupplyType, OIDValue, oid, capa As String
            Dim ContCor As Integer
            Dim Descr As String
            Dim Parms As SnmpSharpNet.AgentParameters
            Dim DT As String
            Dim ContBN, Cont1Copia, Cont2Copia As Integer
            ' The community text is wrapped in an OctetString so that AgentParameters can carry it
            ' with the request; the version is set on Parms afterwards by the Select Case.
            Dim iIPAddrCommunity As SnmpSharpNet.OctetString = New SnmpSharpNet.OctetString(Community)
            Parms = New SnmpSharpNet.AgentParameters(iIPAddrCommunity)
            ' IP and HostName come from fixed resource text, not from Address. They reach only
            ' SaveInventoryReport, which also receives Address itself.
            Dim IP As String = ResourceStrings.GetString(82443000)
            Dim HostName As String = ResourceStrings.GetString(82437233)
            ' InicioConsulta is formatted once and reused in every report and detail line, so all
            ' lines of one poll carry the same start time. DT is formatted separately and goes
            ' only to SaveSupplyLevel.
            InicioConsulta = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            DT = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Both lists are class fields shared across calls. Clearing them first means that
            ' after this call they hold only this device's lines, even when the poll stops
            ' part-way. _errorLog is not cleared here.
            _reportLines.Clear()
            _detailLines.Clear()
            ' The version text is upper-cased and trimmed before matching, so letter case and
            ' surrounding spaces do not matter. Each case sets Parms.Version. Pdu is reassigned to
            ' the packet returned by Target.Request below, and every later read goes to that
            ' response. A text that matches none of the three cases sets nothing here.
            Select Case SNMPVersion.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    Parms.Version = SnmpSharpNet.SnmpVersion.Ver1
                    Pdu = New SnmpSharpNet.SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    Parms.Version = SnmpSharpNet.SnmpVersion.Ver2
                    Pdu = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    Parms.Version = SnmpSharpNet.SnmpVersion.Ver3
                    Pdu = New SnmpSharpNet.SnmpV3Packet
            End Select
            ' The SnmpSharpNet IpAddress is converted to System.Net.IPAddress because the
            ' UdpTarget constructor used here takes the framework type.
            Dim IPAddr As New SnmpSharpNet.IpAddress(Address)
            ' Port 161 is the standard SNMP agent port. The last two arguments are a 2000
            ' millisecond timeout and one retry, so a device that does not answer delays the poll
            ' by at least the two-second timeout.
            Dim Target As New SnmpSharpNet.UdpTarget(CType(IPAddr, System.Net.IPAddress), 161, 2000, 1)
            ' One Get PDU carries all 33 entries added below, so every batched value arrives in a
            ' single response. Later reads pick values out of that response by integer position,
            ' from 0 to 32.
            Pdu1 = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
            Pdu1.VbList.Add(ResourceStrings.GetString(82412720))
            Pdu1.VbList.Add(ResourceStrings.GetString(82326636))
            Pdu1.VbList.Add(ResourceStrings.GetString(82439209))
            Pdu1.VbList.Add(ResourceStrings.GetString(82436139))
            Pdu1.VbList.Add(ResourceStrings.GetString(82392063))
            Pdu1.VbList.Add(ResourceStrings.GetString(82326594))
            Pdu1.VbList.Add(ResourceStrings.GetString(82397990))
            Pdu1.VbList.Add(ResourceStrings.GetString(82326553))
            Pdu1.VbList.Add(ResourceStrings.GetString(82327039))
            Pdu1.VbList.Add(ResourceStrings.GetString(82326999))
            Pdu1.VbList.Add(ResourceStrings.GetString(82327372))
            Pdu1.VbList.Add(ResourceStrings.GetString(82326957))
            Pdu1.VbList.Add(ResourceStrings.GetString(82327332))
            Pdu1.VbList.Add(ResourceStrings.GetString(82331900))
            Pdu1.VbList.Add(ResourceStrings.GetString(82331858))
            Pdu1.VbList.Add(ResourceStrings.GetString(82439468))
            Pdu1.VbList.Add(ResourceStrings.GetString(82439425))
            Pdu1.VbList.Add(ResourceStrings.GetString(82439906))
            Pdu1.VbList.Add(ResourceStrings.GetString(82439879))
            Pdu1.VbList.Add(ResourceStrings.GetString(82439832))
            Pdu1.VbList.Add(ResourceStrings.GetString(82439805))
            Pdu1.VbList.Add(ResourceStrings.GetString(82439774))
            Pdu1.VbList.Add(ResourceStrings.GetString(82439731))
            Pdu1.VbList.Add(ResourceStrings.GetString(82439700))
            Pdu1.VbList.Add(ResourceStrings.GetString(82398913))
            Pdu1.VbList.Add(ResourceStrings.GetString(82402605))
            Pdu1.VbList.Add(ResourceStrings.GetString(82398855))
            Pdu1.VbList.Add(ResourceStrings.GetString(82331817))
            Pdu1.VbList.Add(ResourceStrings.GetString(82331777))
            Pdu1.VbList.Add(ResourceStrings.GetString(82331737))
            Pdu1.VbList.Add(ResourceStrings.GetString(82331697))
            Pdu1.VbList.Add(ResourceStrings.GetString(82331657))
            Pdu1.VbList.Add(ResourceStrings.GetString(82332129))
            ' Request sends Pdu1 with Parms and waits for the reply. The Finally closes the target
            ' whether Request returns or throws. A thrown SnmpException still reaches the outer
            ' handler after the close.
            Try
                Pdu = Target.Request(Pdu1, Parms)
            Finally
                Target.Close()
            End Try
            ' Every batched value is read in the same three late-bound steps: a member of the
            ' response packet, then its element at the given position, then a member of that
            ' element, converted to text with ToString. Because Pdu is typed Object, a wrong
            ' member name or an out-of-range position fails only at run time.
            OIDValue = CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' oid is a fixed resource text, not read from the response. It is passed together with
            ' OIDValue, the value at position 0, to SaveSupplyLevel and both writers.
            oid = ResourceStrings.GetString(82326873)
            ' RESP and Model, at positions 1 and 2, are not used in any calculation. They are
            ' carried unchanged to SaveInventoryReport.
            Dim RESP As String = CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim Model As String = CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' capa starts empty, so a Descr that matches none of the five cases below reaches
            ' SaveInventoryReport as an empty string.
            capa = String.Empty
            Descr = CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Descr must equal one of the five resource texts as a whole for capa to receive the
            ' paired text. There is no partial or pattern match and no default case.
            Select Case Descr
                Case ResourceStrings.GetString(82437027)
                    capa = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    capa = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    capa = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    capa = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    capa = ResourceStrings.GetString(82436943)
            End Select
            ' SN, at position 4, is the fourth field of every report and detail line. It is also
            ' passed to SaveSupplyLevel, both alert calls and both writers.
            SN = CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim LOC As String = CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' For Red and Delv, at positions 6 and 7, every occurrence of one resource text is
            ' removed before the result goes through HexToString. Both values go only to
            ' SaveInventoryReport.
            Dim Red As String = HexToString(CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Delv As String = HexToString(CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Positions 8 to 13 must hold numeric text, because CInt rejects anything else. That
            ' error is not an SnmpException, so it leaves the method unlogged, with _reportLines
            ' still empty since nothing has been added yet.
            FIM = CInt(CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim Ini As Integer = CInt(CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim Uppr As Integer = CInt(CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim Guard As Integer = CInt(CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim Dppr As Integer = CInt(CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim Lj As Integer = CInt(CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            ' Contt is the sum of two QueryValueInt results. Each call takes this poll's address,
            ' community and version plus its own resource key. The sum appears only in its own
            ' report line.
            Dim Contt As Integer = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82333306)) + QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82326915))
            ' FIM is split into two counters. ContCor is what remains after subtracting Uppr and
            ' Dppr, and ContBN is FIM minus ContCor, which equals Uppr + Dppr. For FIM 1000, Uppr
            ' 300 and Dppr 50, ContCor is 650 and ContBN is 350. If Uppr + Dppr exceeds FIM,
            ' ContCor goes negative: FIM 100, Uppr 80 and Dppr 40 give ContCor -20 and ContBN 120.
            ContCor = FIM - (Uppr + Dppr)
            ContBN = FIM - ContCor
            Cont1Copia = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82332384))
            Cont2Copia = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82333139))
            ' ContCopiaDif is a plain difference and keeps its sign. Cont1Copia 500 and Cont2Copia
            ' 120 give 380, while 120 and 500 give -380.
            Dim ContCopiaDif As Integer = Cont1Copia - Cont2Copia
            ' Every report line has the same shape: _deviceName, _deviceSerial, InicioConsulta and
            ' SN joined by one separator resource, then a per-line label resource directly
            ' followed by the value, which & turns into text. These eleven lines are always added
            ' in this order once the reads above have succeeded.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82436922) & FIM)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82443894) & ContBN)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82443870) & ContCor)
            ' Ini, Guard and Lj come straight from positions 9, 11 and 13. Uppr and Dppr get no
            ' lines of their own and appear only through ContBN and ContCor.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82437538) & Ini)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82437526) & Guard)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82437499) & Lj)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82437485) & Contt)
            ' By the split above, ContCor + ContBN always equals FIM, so this line carries the
            ' same number as the first line. With the example figures both print 1000.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82443833) & (ContCor + ContBN))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82380239) & Cont1Copia)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82380222) & Cont2Copia)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82380196) & ContCopiaDif)
            Dim Cont01, Cont02, Cont03, Cont04, Cont05, Cont06, Cont07, Cont08, Cont09, Cont10, Cont11, Cont12, Cont13, Cont14, Cont15, Cont16, Cont17, Cont18, Cont19, Cont20, Cont21, Cont22, Cont23, Cont24, Cont25, Cont26, Cont27, Cont28, Cont29, Cont30, Cont31, Cont32, Cont33, CT, PB, CO As Integer

            ' CT, PB and CO each add two response positions: 27 and 28, 29 and 30, 31 and 32. All
            ' three sums are computed before any line is added, so a conversion failure in any of
            ' them adds none of the three lines. The empty Catch drops the error without logging
            ' it, and the poll continues with the queries below.
            Try
                CT = CInt(CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 27), ResourceStrings.GetString(82414521), CallType.Get).ToString()) + CInt(CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 28), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                PB = CInt(CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 29), ResourceStrings.GetString(82414521), CallType.Get).ToString()) + CInt(CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 30), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                CO = CInt(CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 31), ResourceStrings.GetString(82414521), CallType.Get).ToString()) + CInt(CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 32), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82332089) & CT)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82332069) & PB)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82332033) & CO)
            Catch
            End Try

            ' These 33 QueryValueInt calls run on every poll, whatever the device name. Their
            ' results are added to the report only when the name check below holds.
            Cont01 = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82332660))
            Cont02 = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82333388))
            Cont03 = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82333428))
            Cont04 = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82332620))
            Cont05 = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82330033))
            Cont06 = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82329993))
            Cont07 = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82332580))
            Cont08 = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82329953))
            Cont09 = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82329913))
            Cont10 = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82332540))
            Cont11 = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82329873))
            Cont12 = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82330345))
            Cont13 = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82332500))
            Cont14 = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82330305))
            Cont15 = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82330265))
            Cont16 = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82332460))
            Cont17 = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82330225))
            Cont18 = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82330185))
            Cont19 = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82332420))
            Cont20 = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82330145))
            Cont21 = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82330617))
            Cont22 = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82332892))
            Cont23 = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82330577))
            Cont24 = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82330537))
            Cont25 = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82332852))
            Cont26 = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82330497))
            Cont27 = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82330456))
            Cont28 = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82332815))
            Cont29 = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82330419))
            Cont30 = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82330378))
            Cont31 = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82332774))
            Cont32 = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82330853))
            Cont33 = QueryValueInt(Address, Community, SNMPVersion, ResourceStrings.GetString(82330812))
            ' Only a device whose _deviceName equals this resource text gets the 33 extra report
            ' lines, added in Cont01 to Cont33 order. String.Equals compares exactly and
            ' case-sensitively, so any difference in spelling or case skips all of them.
            If _deviceName.Equals(ResourceStrings.GetString(82397102)) Then
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82379870) & Cont01)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82380173) & Cont02)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82380147) & Cont03)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82349351) & Cont04)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82330775) & Cont05)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82330749) & Cont06)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82395569) & Cont07)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82330722) & Cont08)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82330696) & Cont09)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82392937) & Cont10)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82330673) & Cont11)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82330663) & Cont12)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82332721) & Cont13)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82330636) & Cont14)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82331127) & Cont15)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82317326) & Cont16)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82323066) & Cont17)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82323089) & Cont18)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82395528) & Cont19)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82331089) & Cont20)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82331064) & Cont21)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82377512) & Cont22)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82323127) & Cont23)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82323146) & Cont24)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82323044) & Cont25)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82322986) & Cont26)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82323020) & Cont27)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82330087) & Cont28)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82331042) & Cont29)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82331020) & Cont30)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82330058) & Cont31)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82330985) & Cont32)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82330963) & Cont33)
            End If

            ' The four supplies share one pattern, each with its own triple of response positions
            ' in the order alert, maximum, current: cyan 15 to 17, magenta 18 to 20, yellow 21 to
            ' 23, black 24 to 26. The first failure stops the remaining supplies. Detail lines and
            ' SaveSupplyLevel calls already made for earlier supplies stay in place.
            Try
                ' CurrentLevel and MaxLevel are scoped to this Try. Each supply reassigns them
                ' from its own current and maximum positions.
                Dim CurrentLevel, MaxLevel As Integer
                Alert = CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                ' SerialDoc, SupplyType and Toner are read again for every supply, from _dh and
                ' from one resource key. All four supplies take these fields from the same
                ' sources.
                SerialDoc = CStr(_dh.Spl_Serial_Doc)
                SupplyType = ResourceStrings.GetString(82392178)
                Toner = _dh.Toner
                CurrentLevel = CInt(CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                MaxLevel = CInt(CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                ' The percentage is current divided by maximum, times 100. VB's / divides as
                ' Double, and CInt then rounds half to even. Current 37 of maximum 120 gives
                ' 30.83, which rounds to 31. Current 1 of maximum 40 gives 2.5, which rounds to 2.
                ' A maximum of 0 gives Infinity or NaN, CInt throws OverflowException, and the
                ' Catch below ends the supply stage at that point.
                TonerLevel = CInt(CInt(CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                TonerColor = _dh.Color_Cyan
                ' The detail line extends the report-line prefix with FIM, Alert, SerialDoc,
                ' SupplyType, Toner, TonerLevel and TonerColor: eleven fields joined by the same
                ' separator. It is added before SaveSupplyLevel runs. If that call throws, this
                ' supply's line stays in _detailLines and the later supplies are skipped.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82438990) & FIM & ResourceStrings.GetString(82438990) & Alert & ResourceStrings.GetString(82438990) & SerialDoc & ResourceStrings.GetString(82438990) & SupplyType & ResourceStrings.GetString(82438990) & Toner & ResourceStrings.GetString(82438990) & TonerLevel & ResourceStrings.GetString(82438990) & TonerColor)
                ' The colour supplies pass ContCor as the counter argument to SaveSupplyLevel.
                SaveSupplyLevel(_deviceName, _deviceSerial, DT, OIDValue, oid, SN, Toner, TonerColor, Alert, ContCor, SerialDoc, TonerLevel)
                Alert = CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                SerialDoc = CStr(_dh.Spl_Serial_Doc)
                SupplyType = ResourceStrings.GetString(82392178)
                Toner = _dh.Toner
                CurrentLevel = CInt(CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 20), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                MaxLevel = CInt(CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                TonerLevel = CInt(CInt(CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 20), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                TonerColor = _dh.Color_Magenta
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82438990) & FIM & ResourceStrings.GetString(82438990) & Alert & ResourceStrings.GetString(82438990) & SerialDoc & ResourceStrings.GetString(82438990) & SupplyType & ResourceStrings.GetString(82438990) & Toner & ResourceStrings.GetString(82438990) & TonerLevel & ResourceStrings.GetString(82438990) & TonerColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, DT, OIDValue, oid, SN, Toner, TonerColor, Alert, ContCor, SerialDoc, TonerLevel)
                Alert = CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 21), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                SerialDoc = CStr(_dh.Spl_Serial_Doc)
                SupplyType = ResourceStrings.GetString(82392178)
                Toner = _dh.Toner
                CurrentLevel = CInt(CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 23), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                MaxLevel = CInt(CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 22), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                TonerLevel = CInt(CInt(CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 23), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 22), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                TonerColor = _dh.Color_Yellow
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82438990) & FIM & ResourceStrings.GetString(82438990) & Alert & ResourceStrings.GetString(82438990) & SerialDoc & ResourceStrings.GetString(82438990) & SupplyType & ResourceStrings.GetString(82438990) & Toner & ResourceStrings.GetString(82438990) & TonerLevel & ResourceStrings.GetString(82438990) & TonerColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, DT, OIDValue, oid, SN, Toner, TonerColor, Alert, ContCor, SerialDoc, TonerLevel)
                Alert = CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 24), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                SerialDoc = CStr(_dh.Spl_Serial_Doc)
                SupplyType = ResourceStrings.GetString(82392178)
                Toner = _dh.Toner
                CurrentLevel = CInt(CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 26), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                MaxLevel = CInt(CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 25), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                TonerLevel = CInt(CInt(CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 26), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(Pdu, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 25), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                TonerColor = _dh.Color_Black
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & InicioConsulta & ResourceStrings.GetString(82438990) & SN & ResourceStrings.GetString(82438990) & FIM & ResourceStrings.GetString(82438990) & Alert & ResourceStrings.GetString(82438990) & SerialDoc & ResourceStrings.GetString(82438990) & SupplyType & ResourceStrings.GetString(82438990) & Toner & ResourceStrings.GetString(82438990) & TonerLevel & ResourceStrings.GetString(82438990) & TonerColor)
                ' Black is the only supply that passes FIM as the counter argument to
                ' SaveSupplyLevel. The three colour supplies pass ContCor.
                SaveSupplyLevel(_deviceName, _deviceSerial, DT, OIDValue, oid, SN, Toner, TonerColor, Alert, FIM, SerialDoc, TonerLevel)
            Catch ex As Exception
                ' The log entry is framed by the same resource line before and after. The two
                ' middle lines each start with the current time, formatted like InicioConsulta,
                ' followed by a fixed message and then the exception text. GravaLogError is called
                ' once all four lines are in place, and the poll then continues with alerts and
                ' events.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82332013))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alertas and Eventos are assigned outside any inner Try. An SnmpException from either
            ' call reaches the outer handler. Any other exception leaves the method, and in both
            ' cases WriteXMLData and SaveInventoryReport do not run.
            Alertas = GetDeviceAlerts(Address, Community, SNMPVersion)
            ' Unlike the call above, _deviceEvents.GetDeviceAlerts also receives values read in
            ' this poll: SN, the device name and serial, and FIM.
            Eventos = _deviceEvents.GetDeviceAlerts(Address, Community, SNMPVersion, SN, _deviceName, _deviceSerial, FIM)

            ' WriteXMLData and SaveInventoryReport share one Try, so if the first throws, the second
            ' is skipped for this poll.
            Try
                ' WriteXMLData receives InicioConsulta, so its output carries the same start time
                ' as this poll's report and detail lines.
                WriteXMLData(Address, Community, SNMPVersion, oid, OIDValue, SN, InicioConsulta)
                ' SaveInventoryReport receives the identity values from positions 1 to 7, capa
                ' chosen from Descr, the HexToString results Red and Delv, and both the polled
                ' Address and the resource-based IP and HostName.
                SaveInventoryReport(_deviceName, _deviceSerial, InicioConsulta, oid, OIDValue, SN, LOC, Model, capa, Red, Delv, Address, RESP, IP, HostName)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' The framing matches the supply handler but uses its own message resource, so the
                ' log shows which stage failed.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch errr As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82332268))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Address)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & errr.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

#End Region

End Class
