' Polls one printer over SNMP and turns its answers into counter report lines, toner records,
' alert lists and saved XML and inventory output. A single Get request fetches eight values, which
' are then read back by position from the response. Further counters come one by one through
' QueryValueInt, and the derived values feed QueryTonerLevels, the two alert queries, WriteXMLData
' and SaveInventoryReport. The shared _reportLines and _detailLines lists are emptied first, so
' after a call they hold only this device's lines. SNMP failures are written to _errorLog and
' flushed with GravaLogError, and the UDP target is closed whether or not the poll succeeds.
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Declarations"

#End Region

#Region "Botoes do meio"

	''' <summary>
	''' ip is the agent address, comunidadename the community string, and versao a version label
	''' that is compared after upper-casing and trimming, so surrounding spaces or lower case still
	''' match.
	''' </summary>
	Private Sub PollPrinter38(ByVal ip As String, ByVal comunidadename As String, ByVal versao As String, ByVal monochrome As Boolean)
		' Declared outside the Try so the Finally block can reach it; it stays Nothing if anything
		' throws before the target is built.
		Dim paraSnmp As UdpTarget = Nothing
		Try
			Dim PPC As Pdu

			Dim SNMPResponseStatus As Object

			Dim VersaoModelo As String

			Dim ObjOS As New OctetString(comunidadename)
			' The community string is wrapped into the agent parameters here, and the protocol
			' version is set on the same object by the Select below.
			Dim ObjAgentParm As New AgentParameters(ObjOS)

			Dim linguagemUS As String = ResourceStrings.GetString(82443000)
			Dim linguagemBR As String = ResourceStrings.GetString(82437233)
			' Both timestamps come from the clock with different formats: DATACONTADOR goes into
			' every report line and the saved reports, while CONTADORPT is handed only to
			' QueryTonerLevels.
			Dim DATACONTADOR As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
			Dim CONTADORPT As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

			' Clearing here keeps lines from an earlier device out of this poll's output.
			_reportLines.Clear()
			_detailLines.Clear()
			' The matched label decides which SNMP version the later Request uses.
			Select Case versao.ToUpper().Trim()
				Case ResourceStrings.GetString(82414588)
					ObjAgentParm.Version = SnmpVersion.Ver1
					SNMPResponseStatus = New SnmpV1Packet
				Case ResourceStrings.GetString(82414568)
					ObjAgentParm.Version = SnmpVersion.Ver2
					SNMPResponseStatus = New SnmpV2Packet
				Case ResourceStrings.GetString(82414564)
					ObjAgentParm.Version = SnmpVersion.Ver3
					SNMPResponseStatus = New SnmpV3Packet
			End Select

			Dim ip1 As New IpAddress(ip)
			' Standard SNMP agent port 161, a 2000 ms timeout and 1 retry, so an unreachable
			' printer fails after about two attempts.
			paraSnmp = New UdpTarget(ip1, 161, 2000, 1)

			'PDU to hold the request values
			PPC = New Pdu(PduType.Get)

			' The order of these eight OIDs fixes the index each answer is read from below: 0
			' feeds MODELOBJETO, 1 STATUS, 2 CONTACTDEVICE, 3 IPDEVICE, 4 IPMODEL, 5
			' VALORCONTADOR, 6 ALERT and 7 DESC. Reordering or inserting an OID shifts all of
			' them.
			PPC.VbList.Add(ResourceStrings.GetString(82401073))
			PPC.VbList.Add(ResourceStrings.GetString(82392063))
			PPC.VbList.Add(ResourceStrings.GetString(82391976))
			PPC.VbList.Add(ResourceStrings.GetString(82439209))
			PPC.VbList.Add(ResourceStrings.GetString(82436139))
			PPC.VbList.Add(ResourceStrings.GetString(82408234))
			PPC.VbList.Add(ResourceStrings.GetString(82436187))
			PPC.VbList.Add(ResourceStrings.GetString(82436163))

			' Blocks until the agent answers or the timeout and retry run out; an SnmpException
			' from here jumps to the outer handler.
			SNMPResponseStatus = paraSnmp.Request(PPC, ObjAgentParm)

			Dim FABRICANTE As String = ResourceStrings.GetString(82408263)
			Dim MODELOBJETO As String
			' Late-bound chain: reads a member of the response, takes the element at the given
			' position from it, then reads that element's value member and converts it to text.
			MODELOBJETO = CallByName(CallByName(CallByName(SNMPResponseStatus, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
			Dim SERIALDEVICE As String = String.Empty
			Dim IPDEVICE As String = CallByName(CallByName(CallByName(SNMPResponseStatus, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
			Dim CONTACTDEVICE As String = CallByName(CallByName(CallByName(SNMPResponseStatus, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
			Dim STATUS As String = CallByName(CallByName(CallByName(SNMPResponseStatus, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
			' The total counter at index 5 is converted to Integer because the color counter is
			' derived from it by subtraction.
			Dim VALORCONTADOR As Integer = CInt(CallByName(CallByName(CallByName(SNMPResponseStatus, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString())
			' Three substrings are removed from the raw text before HexToString converts what
			' remains; DESC below uses the same cleanup.
			Dim ALERT As String = HexToString(CallByName(CallByName(CallByName(SNMPResponseStatus, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
			Dim DESC As String = HexToString(CallByName(CallByName(CallByName(SNMPResponseStatus, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

			VersaoModelo = String.Empty

			Dim IPMODEL As String = CallByName(CallByName(CallByName(SNMPResponseStatus, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()

			' Maps the index 4 answer to a model version; with no match VersaoModelo keeps the
			' empty string set just above.
			Select Case IPMODEL
				Case ResourceStrings.GetString(82437027)
					VersaoModelo = ResourceStrings.GetString(82436987)
				Case ResourceStrings.GetString(82437019)
					VersaoModelo = ResourceStrings.GetString(82436983)
				Case ResourceStrings.GetString(82437011)
					VersaoModelo = ResourceStrings.GetString(82436965)
				Case ResourceStrings.GetString(82437003)
					VersaoModelo = ResourceStrings.GetString(82436958)
				Case ResourceStrings.GetString(82436995)
					VersaoModelo = ResourceStrings.GetString(82436943)
			End Select

			' Each report line is device name, serial, date and status joined by the same
			' separator, then a counter label and its value.
			_reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DATACONTADOR + ResourceStrings.GetString(82438990) + STATUS + ResourceStrings.GetString(82436922) +
			CStr(VALORCONTADOR))

			Dim VALORCONTADORMONO As Integer = 0
			Dim VALORCONTADORCOPY As Integer = 0
			Dim VALORCONTADORPRINT As Integer = 0
			Dim VALORCONTADORCOLOR As Integer = 0
			Dim VALORCONTADORBLACK As Integer = 0
			Dim VALORCONTADORSCAN As Integer = 0
			Dim VALORCONTADORFAX As Integer = 0

			' Every QueryValueInt call sends its own request with the same address, community and
			' version. Worked example: total 10000 with the two black queries returning 6000 and
			' 1500 gives black 7500 and color 10000 − 7500 = 2500.
			VALORCONTADORBLACK = QueryValueInt(ip, comunidadename, versao, ResourceStrings.GetString(82408471)) + QueryValueInt(ip, comunidadename, versao, ResourceStrings.GetString(82409131))
			VALORCONTADORCOLOR = VALORCONTADOR - VALORCONTADORBLACK
			' Copy is the sum of six separate queries and print the sum of two; mono is then print
			' plus copy, computed apart from the black figure.
			VALORCONTADORCOPY = QueryValueInt(ip, comunidadename, versao, ResourceStrings.GetString(82409081)) + QueryValueInt(ip, comunidadename, versao, ResourceStrings.GetString(82408883)) + QueryValueInt(ip, comunidadename, versao, ResourceStrings.GetString(82409047)) + QueryValueInt(ip, comunidadename, versao, ResourceStrings.GetString(82408997)) + QueryValueInt(ip, comunidadename, versao, ResourceStrings.GetString(82409459)) + QueryValueInt(ip, comunidadename, versao, ResourceStrings.GetString(82409409))
			VALORCONTADORPRINT = QueryValueInt(ip, comunidadename, versao, ResourceStrings.GetString(82409375)) + QueryValueInt(ip, comunidadename, versao, ResourceStrings.GetString(82408933))
			VALORCONTADORMONO = VALORCONTADORPRINT + VALORCONTADORCOPY
			VALORCONTADORSCAN = QueryValueInt(ip, comunidadename, versao, ResourceStrings.GetString(82409325))
			VALORCONTADORFAX = QueryValueInt(ip, comunidadename, versao, ResourceStrings.GetString(82409273))

			' These seven lines share the prefix of the total line and differ only in label and
			' value.
			_reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DATACONTADOR + ResourceStrings.GetString(82438990) + STATUS + ResourceStrings.GetString(82443894) + CStr(VALORCONTADORBLACK))
			_reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DATACONTADOR + ResourceStrings.GetString(82438990) + STATUS + ResourceStrings.GetString(82443870) + CStr(VALORCONTADORCOLOR))
			_reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DATACONTADOR + ResourceStrings.GetString(82438990) + STATUS + ResourceStrings.GetString(82380239) + CStr(VALORCONTADORMONO))
			_reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DATACONTADOR + ResourceStrings.GetString(82438990) + STATUS + ResourceStrings.GetString(82380222) + CStr(VALORCONTADORPRINT))
			_reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DATACONTADOR + ResourceStrings.GetString(82438990) + STATUS + ResourceStrings.GetString(82380196) + CStr(VALORCONTADORCOPY))
			_reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DATACONTADOR + ResourceStrings.GetString(82438990) + STATUS + ResourceStrings.GetString(82390642) + CStr(VALORCONTADORFAX))
			_reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DATACONTADOR + ResourceStrings.GetString(82438990) + STATUS + ResourceStrings.GetString(82437485) + CStr(VALORCONTADORSCAN))

			' Each call passes three OIDs, a supply kind and a color together with the total and
			' color counters. The first four cover cyan, magenta, yellow and black toner, and the
			' fifth covers waste toner with Color_Na.
			QueryTonerLevels(ip, comunidadename, versao, CONTADORPT, VALORCONTADOR, VALORCONTADORCOLOR, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, MODELOBJETO, FABRICANTE, _deviceSerial, STATUS)
			QueryTonerLevels(ip, comunidadename, versao, CONTADORPT, VALORCONTADOR, VALORCONTADORCOLOR, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, MODELOBJETO, FABRICANTE, _deviceSerial, STATUS)
			QueryTonerLevels(ip, comunidadename, versao, CONTADORPT, VALORCONTADOR, VALORCONTADORCOLOR, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, MODELOBJETO, FABRICANTE, _deviceSerial, STATUS)
			QueryTonerLevels(ip, comunidadename, versao, CONTADORPT, VALORCONTADOR, VALORCONTADORCOLOR, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, MODELOBJETO, FABRICANTE, _deviceSerial, STATUS)
			QueryTonerLevels(ip, comunidadename, versao, CONTADORPT, VALORCONTADOR, VALORCONTADORCOLOR, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Waste_Toner, _dh.Color_Na, MODELOBJETO, FABRICANTE, _deviceSerial, STATUS)

			' Alertas comes from this class's own query, while Eventos comes from _deviceEvents,
			' which also receives the status, name, serial and total counter.
			Alertas = GetDeviceAlerts(ip, comunidadename, versao)
			Eventos = _deviceEvents.GetDeviceAlerts(ip, comunidadename, versao, STATUS, _deviceName, _deviceSerial, VALORCONTADOR)

			' This inner Try catches any failure while saving, so a write error is logged without
			' discarding the counters and lists already built above. SERIALDEVICE is passed as the
			' empty string set earlier.
			Try
				WriteXMLData(ip, comunidadename, versao, FABRICANTE, MODELOBJETO, STATUS, DATACONTADOR)

				SaveInventoryReport(_deviceName, _deviceSerial, DATACONTADOR, FABRICANTE, MODELOBJETO, STATUS, SERIALDEVICE, IPDEVICE, VersaoModelo, DESC, ALERT, ip, CONTACTDEVICE, linguagemUS, linguagemBR)
			Catch ex4 As Exception
				' Log block layout: a separator line, then timestamped lines with the message, the
				' address and the exception text, and a closing separator before GravaLogError
				' writes it out.
				_errorLog.Add(ResourceStrings.GetString(82438662))
				_errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
				_errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
				_errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex4.Message)
				_errorLog.Add(ResourceStrings.GetString(82438662))

				GravaLogError()
			End Try
		Catch ex As SnmpException

			' Same layout as the save-failure block with a different message. Only SnmpException
			' is caught here; other exceptions leave the method after Finally runs.
			_errorLog.Add(ResourceStrings.GetString(82438662))
			_errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
			_errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
			_errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
			_errorLog.Add(ResourceStrings.GetString(82438662))

			GravaLogError()
		Finally
			' The guard is needed because paraSnmp is still Nothing when a failure occurs before
			' the target is created.
			If paraSnmp IsNot Nothing Then
				paraSnmp.Close()
			End If
		End Try
	End Sub

#End Region


End Class
