' Polls one printer over SNMP in a single Get request and turns the reply into counter,
' supply-level and inventory records. PollDevice81 reads the reply's variable bindings strictly by
' position, so the order in which OIDs are added to the request defines what every later index
' means. It fills the shared _reportLines and _detailLines lists and saves each supply through
' SaveSupplyLevel. It then collects alerts and events and writes the XML and inventory output. A
' failure at each stage appends a framed block to _errorLog and calls GravaLogError, and the UDP
' target is closed on every path.
#Region " libs "

Imports System.IO.Ports
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Management
Imports System.Net
Imports System.Text
Imports SnmpSharpNet

#End Region

Partial Public Class GetData

	''' <summary>
	''' The outer handler catches only SnmpException. A non-numeric counter at the CInt conversions,
	''' or a reply with fewer bindings than expected, raises another exception type. That exception
	''' leaves this method for the caller after the Finally block closes the target.
	''' </summary>
	Private Sub PollDevice81(ByVal hostAddress As String, ByVal community As String, ByVal version As String, ByVal colorDevice As Boolean)
		' Declared outside the Try so the Finally block can close it even when a later step fails.
		' It stays Nothing if the failure comes before the target is built.
		Dim target As UdpTarget = Nothing
		Try
			Dim communityName As OctetString = New OctetString(community)
			Dim agentParams As AgentParameters = New AgentParameters(communityName)
			Dim firstLabel As String = ResourceStrings.GetString(82443000)
			Dim secondLabel As String = ResourceStrings.GetString(82439333)
			' timeStamp goes into the report, detail and XML output. dateStamp is only passed
			' to SaveSupplyLevel.
			Dim timeStamp As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
			Dim dateStamp As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
			' Both shared lists are cleared first so they hold only this device's lines once the
			' poll finishes.
			_reportLines.Clear()
			_detailLines.Clear()
			Dim packet As Object
			' Only agentParams.Version carries forward from this Select, because the packet object
			' built here is replaced by the result of target.Request. If the trimmed, upper-cased
			' version matches no case, the parameters keep whatever version they were created
			' with.
			Select Case version.ToUpper().Trim()
				Case ResourceStrings.GetString(82414588)
					agentParams.Version = SnmpVersion.Ver1
					packet = New SnmpV1Packet()
				Case ResourceStrings.GetString(82414568)
					agentParams.Version = SnmpVersion.Ver2
					packet = New SnmpV2Packet()
				Case ResourceStrings.GetString(82414564)
					agentParams.Version = SnmpVersion.Ver3
					packet = New SnmpV3Packet()
			End Select
			Dim agentAddress As New SnmpSharpNet.IpAddress(hostAddress)
			' Uses the standard SNMP agent port 161, a 2000 ms timeout and one retry.
			target = New UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)
			Dim pdu As Pdu = New Pdu(PduType.Get)
			' The nineteen OIDs are added in a fixed order, and the reply is read back by the same
			' positions: 0 to 2 identity values, 3 a supply index, 4 to 10 model and counters,
			' then four type/level pairs at 11 to 18. Inserting or reordering an OID shifts every
			' index read below.
			pdu.VbList.Add(ResourceStrings.GetString(82412720))
			pdu.VbList.Add(ResourceStrings.GetString(82439233))
			pdu.VbList.Add(ResourceStrings.GetString(82439209))
			pdu.VbList.Add(ResourceStrings.GetString(82436139))
			pdu.VbList.Add(ResourceStrings.GetString(82346057))
			pdu.VbList.Add(ResourceStrings.GetString(82346028))
			pdu.VbList.Add(ResourceStrings.GetString(82397990))
			pdu.VbList.Add(ResourceStrings.GetString(82398015))
			pdu.VbList.Add(ResourceStrings.GetString(82346648))
			pdu.VbList.Add(ResourceStrings.GetString(82352847))
			pdu.VbList.Add(ResourceStrings.GetString(82346456))
			pdu.VbList.Add(ResourceStrings.GetString(82346419))
			pdu.VbList.Add(ResourceStrings.GetString(82346378))
			pdu.VbList.Add(ResourceStrings.GetString(82351777))
			pdu.VbList.Add(ResourceStrings.GetString(82353042))
			pdu.VbList.Add(ResourceStrings.GetString(82351736))
			pdu.VbList.Add(ResourceStrings.GetString(82353005))
			pdu.VbList.Add(ResourceStrings.GetString(82351699))
			pdu.VbList.Add(ResourceStrings.GetString(82352964))

			' packet is declared As Object, so the Pdu and VbList accesses below resolve by late
			' binding at run time.
			packet = target.Request(pdu, agentParams)

			Dim descriptionText As String = packet.Pdu.VbList(0).Value.ToString()
			Dim notAvailable As String = ResourceStrings.GetString(82433409)
			Dim secondValue As String = packet.Pdu.VbList(1).Value.ToString()
			Dim hostName As String = packet.Pdu.VbList(2).Value.ToString()
			Dim colorCode As String = String.Empty

			Dim supplyIndex As String = packet.Pdu.VbList(3).Value.ToString()
			' Maps the value at index 3 to a color code. Any value outside the five cases leaves
			' colorCode empty, and it is passed on as-is to SaveInventoryReport.
			Select Case supplyIndex
				Case ResourceStrings.GetString(82437027)
					colorCode = ResourceStrings.GetString(82436987)
				Case ResourceStrings.GetString(82437019)
					colorCode = ResourceStrings.GetString(82436983)
				Case ResourceStrings.GetString(82437011)
					colorCode = ResourceStrings.GetString(82436965)
				Case ResourceStrings.GetString(82437003)
					colorCode = ResourceStrings.GetString(82436958)
				Case ResourceStrings.GetString(82436995)
					colorCode = ResourceStrings.GetString(82436943)
			End Select

			Dim model As String = packet.Pdu.VbList(4).Value.ToString()
			Dim counterText As String = packet.Pdu.VbList(5).Value.ToString()

			' Removes every occurrence of a resource string from the raw value before HexToString
			' decodes it. The same cleanup is applied to index 7.
			Dim decodedFirst As String = HexToString(packet.Pdu.VbList(6).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

			Dim decodedSecond As String = HexToString(packet.Pdu.VbList(7).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

			Dim pageCounter As Integer = CInt(packet.Pdu.VbList(8).Value.ToString())
			' Index 10 feeds the color counter and index 9 the mono counter, the reverse of their
			' order in the request list. The total is their sum: for example, 1200 mono plus 300
			' color gives 1500.
			Dim colorCounter As Integer = CInt(packet.Pdu.VbList(10).Value.ToString())
			Dim monoCounter As Integer = CInt(packet.Pdu.VbList(9).Value.ToString())
			Dim totalCounter As Integer = colorCounter + monoCounter
			' The four report lines share the same name, serial, time and model prefix and differ
			' only in the label and counter appended: page, mono, color and total.
			_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & pageCounter)
			_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443894) & monoCounter)
			_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443870) & colorCounter)
			_reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443833) & totalCounter)
			' The supply block has its own handler. A bad level or missing binding stops the
			' remaining supplies, but lines and saves already made for earlier supplies are kept,
			' and polling continues with alerts and output.
			Try
				Dim supplyType As String = packet.Pdu.VbList(11).Value.ToString()
				Dim partCode As String = String.Empty
				Dim extraInfo As String = String.Empty
				Dim supplyKind As String = _dh.Toner
				Dim level As Integer
				Dim colorName As String

				' Black is reported against the overall page counter, while cyan, magenta and
				' yellow below use the color counter.
				level = CInt(packet.Pdu.VbList(12).Value.ToString())
				colorName = _dh.Color_Black
				' Each detail line carries eleven fields separated by the same resource string.
				' partCode and extraInfo are always empty in this method.
				_detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & pageCounter & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & partCode & ResourceStrings.GetString(82438990) & extraInfo & ResourceStrings.GetString(82438990) & supplyKind & ResourceStrings.GetString(82438990) & level & ResourceStrings.GetString(82438990) & colorName)
				SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, descriptionText, notAvailable, model, supplyKind, colorName, supplyType, pageCounter, partCode, level)

				' Each later supply repeats the pattern with the next type/level pair and resets
				' partCode, extraInfo and supplyKind before use.
				supplyType = packet.Pdu.VbList(13).Value.ToString()
				partCode = String.Empty
				extraInfo = String.Empty
				supplyKind = _dh.Toner
				level = CInt(packet.Pdu.VbList(14).Value.ToString())
				colorName = _dh.Color_Cyan
				_detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & colorCounter & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & partCode & ResourceStrings.GetString(82438990) & extraInfo & ResourceStrings.GetString(82438990) & supplyKind & ResourceStrings.GetString(82438990) & level & ResourceStrings.GetString(82438990) & colorName)
				SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, descriptionText, notAvailable, model, supplyKind, colorName, supplyType, colorCounter, partCode, level)

				supplyType = packet.Pdu.VbList(15).Value.ToString()
				partCode = String.Empty
				extraInfo = String.Empty
				supplyKind = _dh.Toner
				level = CInt(packet.Pdu.VbList(16).Value.ToString())
				colorName = _dh.Color_Magenta
				_detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & colorCounter & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & partCode & ResourceStrings.GetString(82438990) & extraInfo & ResourceStrings.GetString(82438990) & supplyKind & ResourceStrings.GetString(82438990) & level & ResourceStrings.GetString(82438990) & colorName)
				SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, descriptionText, notAvailable, model, supplyKind, colorName, supplyType, colorCounter, partCode, level)

				supplyType = packet.Pdu.VbList(17).Value.ToString()
				partCode = String.Empty
				extraInfo = String.Empty
				supplyKind = _dh.Toner
				level = CInt(packet.Pdu.VbList(18).Value.ToString())
				colorName = _dh.Color_Yellow
				_detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & colorCounter & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & partCode & ResourceStrings.GetString(82438990) & extraInfo & ResourceStrings.GetString(82438990) & supplyKind & ResourceStrings.GetString(82438990) & level & ResourceStrings.GetString(82438990) & colorName)
				SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, descriptionText, notAvailable, model, supplyKind, colorName, supplyType, colorCounter, partCode, level)

			Catch ex As Exception
				' The error block is framed by the same marker line at both ends and records the
				' host and the exception message, each with a timestamp, before GravaLogError is
				' called.
				_errorLog.Add(ResourceStrings.GetString(82438662))
				_errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82351427))
				_errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
				_errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
				_errorLog.Add(ResourceStrings.GetString(82438662))
				GravaLogError()
			End Try

			' Alert and event collection run whether or not the supply block failed. The event
			' call also receives the model and page counter read earlier.
			Alertas = GetDeviceAlerts(hostAddress, community, version)
			Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, version, model, _deviceName, _deviceSerial, pageCounter)

			' WriteXMLData and SaveInventoryReport share one handler. If WriteXMLData throws, SaveInventoryReport is skipped for
			' this device.
			Try
				WriteXMLData(hostAddress, community, version, notAvailable, descriptionText, model, timeStamp)
				SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, notAvailable, descriptionText, model, counterText, hostName, colorCode, decodedFirst, decodedSecond, hostAddress, secondValue, firstLabel, secondLabel)
			Catch ex As Exception
				_errorLog.Add(ResourceStrings.GetString(82438662))
				_errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
				_errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
				_errorLog.Add(ResourceStrings.GetString(82438662))
				GravaLogError()
			End Try

		Catch ex As SnmpException
			' Only SNMP failures reach this handler, and it logs them with the host address and
			' message.
			_errorLog.Add(ResourceStrings.GetString(82438662))
			_errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82351859))
			_errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
			_errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
			_errorLog.Add(ResourceStrings.GetString(82438662))
			GravaLogError()
		Finally
			' Runs on success and on every exception, including those not caught by any handler
			' above.
			If target IsNot Nothing Then target.Close()
		End Try

	End Sub

End Class
