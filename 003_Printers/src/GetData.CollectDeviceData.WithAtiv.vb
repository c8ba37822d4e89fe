' Polls one printer over SNMP and turns the answers into report rows, supply-level detail rows and
' saved records. A single GET packet carries a fixed, ordered list of object identifiers, and
' every later read picks its value out of the response by position, so the add order and the read
' indices must stay in step. Further counters come from separate QueryValueInt calls. Results go
' into the shared _reportLines and _detailLines lists, which are cleared first, and through
' SaveSupplyLevel, SaveInventoryReport and WriteXMLData. Failures are written to _errorLog and
' flushed with GravaLogError, while the alert lookups fill Alertas and Eventos.
Partial Public Class GetData

#Region "Old"
	''' <summary>
	''' Reads _deviceName, _deviceSerial and _dh from the instance rather than from its parameters,
	''' so those must already describe the device at ipaddress. The outermost handler catches only
	''' SnmpSharpNet.SnmpException, so a conversion failure in the unguarded reads below leaves the
	''' method and reaches the caller.
	''' </summary>
	Private Sub CollectDeviceData(ipaddress As String, community As String, snmpversion As String, ativ As Boolean)

		Try
			' The community string is wrapped once and used for the batched request made directly
			' here. The QueryValueInt calls further down receive the raw community text and the
			' version text instead.
			Dim OctetCommunity As New SnmpSharpNet.OctetString(community)
			Dim agentSnmp As New SnmpSharpNet.AgentParameters(OctetCommunity)
			' hrDeviceDescr and prtGeneralPrinterName are not queried from the device. They hold
			' fixed resource text that goes unchanged into SaveInventoryReport at the end.
			Dim hrDeviceDescr As String = ResourceStrings.GetString(82443000)
			Dim prtGeneralPrinterName As String = ResourceStrings.GetString(82437233)
			' Data is captured once, so every report and detail row from one run carries the same
			' stamp even if the queries below take a while. hora uses a second format and goes
			' only to SaveSupplyLevel.
			Dim Data As String = Format(Date.Now, ResourceStrings.GetString(82439080))
			Dim hora As String = Format(Date.Now, ResourceStrings.GetString(82413824))
			' Both lists are emptied on each call, so after the method returns they hold rows for
			' this device only. Rows already added stay in place if a later step throws.
			_reportLines.Clear()
			_detailLines.Clear()
			Dim result As Object

			' The version text is upper-cased and trimmed before matching, so letter case and
			' surrounding spaces in snmpversion do not affect the match. Only agentSnmp.Version
			' matters afterwards, because the packet object put in result here is replaced by the
			' return value of target.Request. If no case matches, Version keeps whatever
			' AgentParameters set on construction.
			Dim snmp = snmpversion.ToUpper().Trim()
			Select Case snmp
				Case ResourceStrings.GetString(82414588)
					agentSnmp.Version = SnmpSharpNet.SnmpVersion.Ver1
					result = New SnmpSharpNet.SnmpV1Packet
				Case ResourceStrings.GetString(82414568)
					agentSnmp.Version = SnmpSharpNet.SnmpVersion.Ver2
					result = New SnmpSharpNet.SnmpV2Packet
				Case ResourceStrings.GetString(82414564)
					agentSnmp.Version = SnmpSharpNet.SnmpVersion.Ver3
					result = New SnmpSharpNet.SnmpV3Packet

			End Select

			Dim ipAddr As New SnmpSharpNet.IpAddress(ipaddress)
			' Targets UDP port 161, the standard SNMP agent port, with a 2000 ms timeout and a
			' retry count of 1.
			Dim target As New SnmpSharpNet.UdpTarget(ipAddr, 161, 2000, 1)
			' One GET PDU carries the whole batch. SNMP responses keep the request order of
			' variable bindings, and that is what lets the reads below address values by index.
			Dim pdu As New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
			' Pdu class used for all requests
			pdu.VbList.Add(ResourceStrings.GetString(82412720))
			' Position in this list is the index used later. The entries added here, in order,
			' become response indices 0 through 32: 0 to 7 are read as text, 8 to 14 as the
			' integer level and counter values, 15 to 26 as the four supply triples and 27 to 32
			' as the summed counter pairs. Inserting or removing an entry shifts every later
			' index.
			pdu.VbList.Add(ResourceStrings.GetString(82326636))
			pdu.VbList.Add(ResourceStrings.GetString(82439209))
			pdu.VbList.Add(ResourceStrings.GetString(82436139))
			pdu.VbList.Add(ResourceStrings.GetString(82392063))
			pdu.VbList.Add(ResourceStrings.GetString(82326594))
			pdu.VbList.Add(ResourceStrings.GetString(82397990))
			pdu.VbList.Add(ResourceStrings.GetString(82326553))
			pdu.VbList.Add(ResourceStrings.GetString(82327039))
			pdu.VbList.Add(ResourceStrings.GetString(82326999))
			pdu.VbList.Add(ResourceStrings.GetString(82327372))
			pdu.VbList.Add(ResourceStrings.GetString(82326957))
			pdu.VbList.Add(ResourceStrings.GetString(82327332))
			pdu.VbList.Add(ResourceStrings.GetString(82331900))
			pdu.VbList.Add(ResourceStrings.GetString(82331858))
			pdu.VbList.Add(ResourceStrings.GetString(82439468))
			pdu.VbList.Add(ResourceStrings.GetString(82439425))
			pdu.VbList.Add(ResourceStrings.GetString(82439906))
			pdu.VbList.Add(ResourceStrings.GetString(82439879))
			pdu.VbList.Add(ResourceStrings.GetString(82439832))
			pdu.VbList.Add(ResourceStrings.GetString(82439805))
			pdu.VbList.Add(ResourceStrings.GetString(82439774))
			pdu.VbList.Add(ResourceStrings.GetString(82439731))
			pdu.VbList.Add(ResourceStrings.GetString(82439700))
			pdu.VbList.Add(ResourceStrings.GetString(82398913))
			pdu.VbList.Add(ResourceStrings.GetString(82402605))
			pdu.VbList.Add(ResourceStrings.GetString(82398855))
			pdu.VbList.Add(ResourceStrings.GetString(82331817))
			pdu.VbList.Add(ResourceStrings.GetString(82331777))
			pdu.VbList.Add(ResourceStrings.GetString(82331737))
			pdu.VbList.Add(ResourceStrings.GetString(82331697))
			pdu.VbList.Add(ResourceStrings.GetString(82331657))
			pdu.VbList.Add(ResourceStrings.GetString(82332129))


			' Finally closes the UDP target whether or not Request succeeds, so the socket is
			' released before any exception leaves this block.
			Try
				result = target.Request(pdu, agentSnmp)
			Finally
				target.Close()
			End Try

			' Each value is pulled from the response through three chained late-bound property
			' reads whose names come from resources. The middle read is given the binding position
			' as its index argument, and ToString turns whatever object sits there into text.
			' Index 0 here is the first identifier added above.
			Dim sysdesc As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
			' hrDeviceIndex is not read from the device. It is a fixed resource string passed on
			' to SaveSupplyLevel, WriteXMLData and SaveInventoryReport.
			Dim hrDeviceIndex = ResourceStrings.GetString(82326873)
			Dim hrDeviceName = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
			' hrDeviceName and hrDeviceSerial, from indices 1 and 2, are kept apart from the
			' _deviceName and _deviceSerial fields used in row prefixes. They go only to
			' SaveInventoryReport.
			Dim hrDeviceSerial = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString

			Dim statuscounter = String.Empty
			Dim hrDeviceStatus As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString

			' The status text is compared exactly against five resource values. Any other text
			' leaves statuscounter empty, and that empty string is what SaveInventoryReport
			' receives.
			Select Case hrDeviceStatus
				Case ResourceStrings.GetString(82437027)
					statuscounter = ResourceStrings.GetString(82436987)
				Case ResourceStrings.GetString(82437019)
					statuscounter = ResourceStrings.GetString(82436983)
				Case ResourceStrings.GetString(82437011)
					statuscounter = ResourceStrings.GetString(82436965)
				Case ResourceStrings.GetString(82437003)
					statuscounter = ResourceStrings.GetString(82436958)
				Case ResourceStrings.GetString(82436995)
					statuscounter = ResourceStrings.GetString(82436943)
			End Select

			' modelo becomes part of the prefix of every report and detail row and is also handed
			' to _deviceEvents, so its text appears throughout the output.
			Dim modelo As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
			Dim hrDeviceErrors As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
			' A resource substring is removed from the raw text before HexToString, so HexToString
			' only sees the remaining characters. The two decoded texts are used only by
			' SaveInventoryReport.
			Dim prtMarkerSuppliesType As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
			Dim prtMarkerSuppliesDescription As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

			' These seven values are converted with CInt on their text. A non-numeric or
			' out-of-range value raises an exception that the outer SnmpException handler does not
			' catch, so the method ends before any report row is written.
			Dim currentlevel As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
			Dim maximunlevel As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
			Dim powerOnCount As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
			Dim linhas As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString)
			Dim markerCount As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString)
			Dim chars As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString)
			Dim consoleLock As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString)

			' TonerdePretoBW is what remains of currentlevel after subtracting powerOnCount and
			' markerCount, and TonerdeCor is the subtracted part, so the two add back to
			' currentlevel. Example: currentlevel 1000, powerOnCount 200 and markerCount 50 give
			' TonerdePretoBW 750 and TonerdeCor 250.
			Dim TonerdePretoBW = currentlevel - (powerOnCount + markerCount)
			Dim TonerdeCor = currentlevel - TonerdePretoBW

			' These two counters come from separate QueryValueInt requests rather than from the
			' batched PDU. Their difference is reported as TotalCounterBW: for example, 500 and
			' 120 give 380, and the result goes negative if the second exceeds the first.
			Dim TotalCounterBWfromMono = QueryValueInt(ipaddress, community, snmpversion, ResourceStrings.GetString(82332384))
			Dim TotalCounterBWfromColor = QueryValueInt(ipaddress, community, snmpversion, ResourceStrings.GetString(82333139))
			Dim TotalCounterBW = TotalCounterBWfromMono - TotalCounterBWfromColor


			' Every report row starts with device name, serial, Data and modelo joined by the same
			' separator resource, followed by a per-metric resource string and the value. Within
			' one run, that middle string and the value are the only parts that differ between
			' rows.
			_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82436922) & currentlevel)
			_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82443894) & TonerdeCor)
			_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82443870) & TonerdePretoBW)
			_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82437538) & maximunlevel)
			_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82437526) & linhas)
			_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82437499) & chars)
			_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82437485) & consoleLock)
			' This row is TonerdePretoBW plus TonerdeCor, which by the subtraction above equals
			' currentlevel. In the 1000/200/50 example it shows 1000.
			_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82443833) & (TonerdePretoBW + TonerdeCor))
			_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82380239) & TotalCounterBWfromMono)
			_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82380222) & TotalCounterBWfromColor)
			_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82380196) & TotalCounterBW)

			' All three sums are computed before any row is added. If any one of the six
			' conversions fails, the empty Catch drops all three rows without logging, and the
			' method carries on to the QueryValueInt counters.
			Try

				' Indices 27 and 28 are read as integers and summed. For example, 10 and 5 give
				' monocolor 15. The next two lines pair 29 with 30 and 31 with 32 in the same way.
				Dim monocolor As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 27), ResourceStrings.GetString(82414521), CallType.Get).ToString) + CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 28), ResourceStrings.GetString(82414521), CallType.Get).ToString)
				Dim color As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 29), ResourceStrings.GetString(82414521), CallType.Get).ToString) + CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 30), ResourceStrings.GetString(82414521), CallType.Get).ToString)
				Dim monochrome As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 31), ResourceStrings.GetString(82414521), CallType.Get).ToString) + CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 32), ResourceStrings.GetString(82414521), CallType.Get).ToString)

				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82332089) & monocolor)
				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82332069) & color)
				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82332033) & monochrome)

			Catch
			End Try
			' Every counter here is queried whatever the device name, so each of these requests is
			' made even when the rows below are not written.
			Dim totalBW As Integer = QueryValueInt(ipaddress, community, snmpversion, ResourceStrings.GetString(82332660))
			Dim totalCOLOR As Integer = QueryValueInt(ipaddress, community, snmpversion, ResourceStrings.GetString(82333388))
			Dim totalFACE As Integer = QueryValueInt(ipaddress, community, snmpversion, ResourceStrings.GetString(82333428))
			Dim totalVERSO As Integer = QueryValueInt(ipaddress, community, snmpversion, ResourceStrings.GetString(82332620))
			Dim totalPAPEL As Integer = QueryValueInt(ipaddress, community, snmpversion, ResourceStrings.GetString(82330033))
			Dim totalFRENTEVERSO As Integer = QueryValueInt(ipaddress, community, snmpversion, ResourceStrings.GetString(82329993))
			Dim totalUNILADO As Integer = QueryValueInt(ipaddress, community, snmpversion, ResourceStrings.GetString(82332580))

			Dim totalPB_DigHP As Integer = QueryValueInt(ipaddress, community, snmpversion, ResourceStrings.GetString(82329953))
			Dim totalPB_JetHP As Integer = QueryValueInt(ipaddress, community, snmpversion, ResourceStrings.GetString(82329913))

			Dim totalCopiasNeg_DigHP As Integer = QueryValueInt(ipaddress, community, snmpversion, ResourceStrings.GetString(82332540))
			Dim totalImpNeg_DigHP As Integer = QueryValueInt(ipaddress, community, snmpversion, ResourceStrings.GetString(82329873))
			Dim totalCopiasColor_DigHP As Integer = QueryValueInt(ipaddress, community, snmpversion, ResourceStrings.GetString(82330345))
			Dim totalImpColor_DigHP As Integer = QueryValueInt(ipaddress, community, snmpversion, ResourceStrings.GetString(82332500))
			Dim totalFaxesPB_MetroHP As Integer = QueryValueInt(ipaddress, community, snmpversion, ResourceStrings.GetString(82330305))
			Dim totalCopiaScannerPB_MetroHP As Integer = QueryValueInt(ipaddress, community, snmpversion, ResourceStrings.GetString(82330265))
			Dim totalFaxCopiasPB_MetroHP As Integer = QueryValueInt(ipaddress, community, snmpversion, ResourceStrings.GetString(82332460))

			Dim totalCARTA As Integer = QueryValueInt(ipaddress, community, snmpversion, ResourceStrings.GetString(82330225))
			Dim totalOFICIO As Integer = QueryValueInt(ipaddress, community, snmpversion, ResourceStrings.GetString(82330185))
			Dim folhasCarta As Integer = QueryValueInt(ipaddress, community, snmpversion, ResourceStrings.GetString(82332420))
			Dim folhasOficio As Integer = QueryValueInt(ipaddress, community, snmpversion, ResourceStrings.GetString(82330145))
			Dim A4 As Integer = QueryValueInt(ipaddress, community, snmpversion, ResourceStrings.GetString(82330617))
			Dim folhasA4 As Integer = QueryValueInt(ipaddress, community, snmpversion, ResourceStrings.GetString(82332892))
			Dim a3cole As Integer = QueryValueInt(ipaddress, community, snmpversion, ResourceStrings.GetString(82330577))
			Dim maior15 As Integer = QueryValueInt(ipaddress, community, snmpversion, ResourceStrings.GetString(82330537))
			Dim menor15 As Integer = QueryValueInt(ipaddress, community, snmpversion, ResourceStrings.GetString(82332852))
			Dim Outros As Integer = QueryValueInt(ipaddress, community, snmpversion, ResourceStrings.GetString(82330497))
			Dim EspecialB As Integer = QueryValueInt(ipaddress, community, snmpversion, ResourceStrings.GetString(82330456))
			Dim extraCounter1 As Integer = QueryValueInt(ipaddress, community, snmpversion, ResourceStrings.GetString(82332815))
			Dim extraCounter2 As Integer = QueryValueInt(ipaddress, community, snmpversion, ResourceStrings.GetString(82330419))
			Dim extraCounter3 As Integer = QueryValueInt(ipaddress, community, snmpversion, ResourceStrings.GetString(82330378))
			Dim extraCounter4 As Integer = QueryValueInt(ipaddress, community, snmpversion, ResourceStrings.GetString(82332774))
			Dim extraCounter5 As Integer = QueryValueInt(ipaddress, community, snmpversion, ResourceStrings.GetString(82330853))
			Dim extraCounter6 As Integer = QueryValueInt(ipaddress, community, snmpversion, ResourceStrings.GetString(82330812))
			' The queried counters are written only when _deviceName equals this resource string
			' exactly, using case-sensitive String.Equals. They are written one row each, in the
			' order they were queried. For other names the values are fetched and then discarded.
			If _deviceName.Equals(ResourceStrings.GetString(82397102)) Then
				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82379870) & totalBW)
				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82380173) & totalCOLOR)
				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82380147) & totalFACE)
				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82349351) & totalVERSO)
				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82330775) & totalPAPEL)
				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82330749) & totalFRENTEVERSO)
				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82395569) & totalUNILADO)
				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82330722) & totalPB_DigHP)
				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82330696) & totalPB_JetHP)
				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82392937) & totalCopiasNeg_DigHP)
				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82330673) & totalImpNeg_DigHP)
				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82330663) & totalCopiasColor_DigHP)
				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82332721) & totalImpColor_DigHP)

				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82330636) & totalFaxesPB_MetroHP)
				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82331127) & totalCopiaScannerPB_MetroHP)
				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82317326) & totalFaxCopiasPB_MetroHP)
				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82323066) & totalCARTA)

				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82323089) & totalOFICIO)

				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82395528) & folhasCarta)

				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82331089) & folhasOficio)

				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82331064) & A4)

				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82377512) & folhasA4)

				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82323127) & a3cole)

				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82323146) & maior15)

				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82323044) & menor15)

				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82322986) & Outros)

				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82323020) & EspecialB)

				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82330087) & extraCounter1)

				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82331042) & extraCounter2)

				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82331020) & extraCounter3)

				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82330058) & extraCounter4)

				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82330985) & extraCounter5)

				_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82330963) & extraCounter6)

			End If

			' Four blocks follow, one per colour. Each reads a type value, a maximum capacity and
			' a current amount from consecutive indices (15/16/17, 18/19/20, 21/22/23, 24/25/26),
			' then writes one detail row and makes one SaveSupplyLevel call. A failure skips the
			' remaining blocks, but rows and saves already done stay, and after logging the method
			' continues to the alert lookups.
			Try

				Dim tipoentrada As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString
				' Description_Toner, Tipo_Port_Suply and Data_Suply get the same values in all
				' four blocks. Only the indices and the _dh colour property change from block to
				' block.
				Dim Description_Toner As String = CStr(_dh.Spl_Serial_Doc)

				Dim Tipo_Port_Suply As String = ResourceStrings.GetString(82392178)
				Dim Data_Suply As String = _dh.Toner
				Dim Id_Port_supply As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString)
				Dim Max_Capacity As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString)
				' The level is a percentage: the amount at index 17 is divided by the capacity at
				' index 16 as a Double, multiplied by 100, then rounded to Integer on assignment
				' (halves go to even). Example: 30 over 120 gives 0.25, and times 100 that is 25.
				' A capacity of 0 gives an infinite or NaN result whose conversion throws, which
				' lands in the Catch below.
				Dim Nivel_Toner As Integer = (Id_Port_supply / Max_Capacity) * 100
				Dim cor As String = _dh.Color_Cyan
				' Unlike report rows, detail rows put the separator between every field. The field
				' order is name, serial, Data, modelo, currentlevel, type, description, port type,
				' supply data, level percentage and colour.
				_detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82438990) & currentlevel & ResourceStrings.GetString(82438990) & tipoentrada & ResourceStrings.GetString(82438990) & Description_Toner & ResourceStrings.GetString(82438990) & Tipo_Port_Suply & ResourceStrings.GetString(82438990) & Data_Suply & ResourceStrings.GetString(82438990) & Nivel_Toner & ResourceStrings.GetString(82438990) & cor)
				' The cyan, magenta and yellow blocks pass TonerdePretoBW as the tenth argument,
				' between tipoentrada and Description_Toner.
				Call SaveSupplyLevel(_deviceName, _deviceSerial, hora, sysdesc, hrDeviceIndex, modelo, Data_Suply, cor, tipoentrada, TonerdePretoBW, Description_Toner, Nivel_Toner)
				tipoentrada = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString
				Description_Toner = CStr(_dh.Spl_Serial_Doc)

				Tipo_Port_Suply = ResourceStrings.GetString(82392178)
				Data_Suply = _dh.Toner
				Id_Port_supply = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 20), ResourceStrings.GetString(82414521), CallType.Get).ToString)
				Max_Capacity = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19), ResourceStrings.GetString(82414521), CallType.Get).ToString)
				Nivel_Toner = (Id_Port_supply / Max_Capacity) * 100
				cor = _dh.Color_Magenta
				_detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82438990) & currentlevel & ResourceStrings.GetString(82438990) & tipoentrada & ResourceStrings.GetString(82438990) & Description_Toner & ResourceStrings.GetString(82438990) & Tipo_Port_Suply & ResourceStrings.GetString(82438990) & Data_Suply & ResourceStrings.GetString(82438990) & Nivel_Toner & ResourceStrings.GetString(82438990) & cor)
				Call SaveSupplyLevel(_deviceName, _deviceSerial, hora, sysdesc, hrDeviceIndex, modelo, Data_Suply, cor, tipoentrada, TonerdePretoBW, Description_Toner, Nivel_Toner)
				tipoentrada = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 21), ResourceStrings.GetString(82414521), CallType.Get).ToString
				Description_Toner = CStr(_dh.Spl_Serial_Doc)

				Tipo_Port_Suply = ResourceStrings.GetString(82392178)
				Data_Suply = _dh.Toner
				Id_Port_supply = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 23), ResourceStrings.GetString(82414521), CallType.Get).ToString)
				Max_Capacity = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 22), ResourceStrings.GetString(82414521), CallType.Get).ToString)
				Nivel_Toner = (Id_Port_supply / Max_Capacity) * 100
				cor = _dh.Color_Yellow
				_detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82438990) & currentlevel & ResourceStrings.GetString(82438990) & tipoentrada & ResourceStrings.GetString(82438990) & Description_Toner & ResourceStrings.GetString(82438990) & Tipo_Port_Suply & ResourceStrings.GetString(82438990) & Data_Suply & ResourceStrings.GetString(82438990) & Nivel_Toner & ResourceStrings.GetString(82438990) & cor)
				Call SaveSupplyLevel(_deviceName, _deviceSerial, hora, sysdesc, hrDeviceIndex, modelo, Data_Suply, cor, tipoentrada, TonerdePretoBW, Description_Toner, Nivel_Toner)
				tipoentrada = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 24), ResourceStrings.GetString(82414521), CallType.Get).ToString
				Description_Toner = CStr(_dh.Spl_Serial_Doc)

				Tipo_Port_Suply = ResourceStrings.GetString(82392178)
				Data_Suply = _dh.Toner
				Id_Port_supply = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 26), ResourceStrings.GetString(82414521), CallType.Get).ToString)
				Max_Capacity = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 25), ResourceStrings.GetString(82414521), CallType.Get).ToString)
				Nivel_Toner = (Id_Port_supply / Max_Capacity) * 100
				cor = _dh.Color_Black
				_detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & modelo & ResourceStrings.GetString(82438990) & currentlevel & ResourceStrings.GetString(82438990) & tipoentrada & ResourceStrings.GetString(82438990) & Description_Toner & ResourceStrings.GetString(82438990) & Tipo_Port_Suply & ResourceStrings.GetString(82438990) & Data_Suply & ResourceStrings.GetString(82438990) & Nivel_Toner & ResourceStrings.GetString(82438990) & cor)
				' The black block passes currentlevel in the argument position where the three
				' earlier blocks pass TonerdePretoBW.
				Call SaveSupplyLevel(_deviceName, _deviceSerial, hora, sysdesc, hrDeviceIndex, modelo, Data_Suply, cor, tipoentrada, currentlevel, Description_Toner, Nivel_Toner)

			Catch Exception As Exception
				' Each error entry is framed by the same marker resource before and after, with
				' timestamped lines in between. GravaLogError is called right after appending, and
				' the other two handlers follow the same pattern.
				_errorLog.Add(ResourceStrings.GetString(82438662))
				_errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82332013))
				_errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Exception.Message)
				_errorLog.Add(ResourceStrings.GetString(82438662))
				GravaLogError()
			End Try

			' These lookups run even when the supply block failed, because its Catch does not
			' rethrow. GetDeviceAlerts on this class gets only connection data, while the
			' _deviceEvents version also gets modelo, name, serial and currentlevel.
			Alertas = GetDeviceAlerts(ipaddress, community, snmpversion)
			Eventos = _deviceEvents.GetDeviceAlerts(ipaddress, community, snmpversion, modelo, _deviceName, _deviceSerial, currentlevel)

			Try
				' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped for this
				' device, and only the log entry records the failure.
				WriteXMLData(ipaddress, community, snmpversion, hrDeviceIndex, sysdesc, modelo, Data)
				Call SaveInventoryReport(_deviceName, _deviceSerial, Data, hrDeviceIndex, sysdesc, modelo, hrDeviceErrors, hrDeviceSerial, statuscounter, prtMarkerSuppliesType, prtMarkerSuppliesDescription, ipaddress, hrDeviceName, hrDeviceDescr, prtGeneralPrinterName)
			Catch Exception As Exception
				_errorLog.Add(ResourceStrings.GetString(82438662))
				_errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
				_errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Exception.Message)
				_errorLog.Add(ResourceStrings.GetString(82438662))
				GravaLogError()
			End Try

		Catch ex As SnmpSharpNet.SnmpException
			' Only SnmpSharpNet.SnmpException lands here. Unlike the other two handlers, this one
			' also records ipaddress so the failing device can be identified. Any rows already
			' added stay in the lists.
			_errorLog.Add(ResourceStrings.GetString(82438662))
			_errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82332268))
			_errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipaddress)
			_errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
			_errorLog.Add(ResourceStrings.GetString(82438662))
			GravaLogError()
		End Try
	End Sub
#End Region

End Class
