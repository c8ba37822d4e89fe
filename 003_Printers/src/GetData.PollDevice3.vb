' Polls one printer for counters and supply levels and hands the results to the class's reporting
' routines. A single SNMP Get carries thirteen OIDs, and the values are read back by position. The
' device's web usage page is then scraped for page counters. Lines built from both sources go into
' the shared _reportLines and _detailLines buffers, and the data is passed on to the save, XML and
' inventory routines. Each later stage has its own Try, so a failed scrape or supply read does not
' stop the next stage; device alerts and events are fetched last.
Imports SnmpSharpNet
Imports System.Net
Partial Public Class GetData

	''' <summary>
	''' SNMP_version is matched after upper-casing and trimming, so " v2" selects version 2. The
	''' community string is used as-is for the agent credentials.
	''' </summary>
	Private Sub PollDevice3(ByVal ip As String, ByVal community As String, ByVal SNMP_version As String)
		' Set before the Try, so the flag keeps this value even when polling fails.
		DeviceHomolog = "SNMP ALL OK"
		Try
			Dim PDUResponse, VB, oid_ As String
			Dim controller, tone As String
			Dim vbX As Integer
			Dim xMonoB, xBW, xColor, xBaixo, xMediumColor, xTransfer As Integer

			Dim snmpPacket As Object

			Dim oCommunity As OctetString = New OctetString(community)

			' Define agent parameters class
			Dim AgentParameter As AgentParameters = New AgentParameters(oCommunity)

			' Neither of these two OID strings is queried here; both are only passed on to
			' SaveInventoryReport.
			Dim aPages_Lifetime_OID As String = "1.3.6.1.2.1.43.10.2.1.4.1.1"
			Dim Ifpagecount As String = "1.3.6.1.2.1.43.11"

			' aDateTime stamps every report and detail line, so all lines from one poll share the
			' same second; oid_ref keeps only the date and goes to SaveSupplyLevel.
			Dim aDateTime As String = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
			Dim oid_ref As String = Format(Date.Now, "yyyy-MM-dd")

			' Clearing both buffers first means the lines added below describe only this poll of
			' this device.
			_reportLines.Clear()
			_detailLines.Clear()

			' Any text other than V1, V2 or V3 matches no case, and AgentParameter keeps the
			' version it was built with.
			Select Case SNMP_version.ToUpper.Trim
				Case "V1"
					AgentParameter.Version = SnmpVersion.Ver1
					snmpPacket = New SnmpV1Packet
				Case "V2"
					AgentParameter.Version = SnmpVersion.Ver2
					snmpPacket = New SnmpV2Packet
				Case "V3"
					AgentParameter.Version = SnmpVersion.Ver3
					snmpPacket = New SnmpV3Packet
			End Select

			Dim oIPAddress As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(ip)
			' Arguments follow SnmpSharpNet's UdpTarget: standard SNMP port 161, 2000 ms timeout,
			' 1 retry.
			Dim oTarget As UdpTarget = New UdpTarget(oIPAddress, 161, 2000, 1)

			Dim oPdu As Pdu = New Pdu(PduType.Get)

			' The reads below pick values by position in VbList, so these OIDs must stay in this
			' order. Inserting or removing one shifts every index from 0 to 12.
			oPdu.VbList.Add("1.3.6.1.2.1.1.5.0")           'model
			' Index 1, read below as controller.
			oPdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.1")
			' Indexes 2 and 3 are read as VB and Black.
			oPdu.VbList.Add("1.3.6.1.2.1.43.10.2.1.10.1.1")
			oPdu.VbList.Add("1.3.6.1.2.1.43.10.2.1.10.1.2")
			' Index 4, read as oid_.
			oPdu.VbList.Add("1.3.6.1.2.1.43.10.2.1.2.1.1")  'Scan Count
			'/Scan Counts (Extended)

			oPdu.VbList.Add("1.3.6.1.4.1.1248.1.2.2.44.1.1.2.1.22.43")  'Total Pages by MonoB
			' Index 6, read as tone.
			oPdu.VbList.Add("1.3.6.1.4.1.1248.1.2.2.44.1.1.2.1.23.43")  'Total Pages by BW
			' Index 7, whose value is mapped to the colorC status text.
			oPdu.VbList.Add("1.3.6.1.4.1.1248.1.2.2.44.1.1.2.1.24.43")  'Total Pages by MonoC
			' Index 8, converted with CInt into vbX.
			oPdu.VbList.Add("1.3.6.1.4.1.1248.1.2.2.44.1.1.2.1.25.43")  'Total Pages by Color


			' Index 9 becomes supplyInfo; index 10 is requested but never read.
			oPdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.9") 'Magenta Level
			oPdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.11") 'Cyan Level
			' Index 11 is the current level and index 12 the maximum, used together for the
			' percentage below.
			oPdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.10") 'Yellow Level
			oPdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.8.1.10") 'Yellow Max Capacity


			'Printer Info
			Try
				' Finally closes the UDP socket even when the request throws; an SnmpException
				' then goes to the outer Catch.
				snmpPacket = oTarget.Request(oPdu, AgentParameter)
			Finally
				oTarget.Close()
			End Try
			' These reads are outside any inner Try, so a short VbList or a non-numeric index 8
			' ends the method with an exception that the outer Catch does not handle.
			PDUResponse = snmpPacket.Pdu.VbList(0).Value.ToString()
			controller = snmpPacket.Pdu.VbList(1).Value.ToString()
			VB = snmpPacket.Pdu.VbList(2).Value.ToString()
			oid_ = snmpPacket.Pdu.VbList(4).Value.ToString()

			tone = snmpPacket.Pdu.VbList(6).Value.ToString()

			Dim Black, Black_M As String
			Black = String.Empty
			Black_M = String.Empty
			' A counter that CInt can convert is kept as its decimal text. Otherwise the raw value
			' has its NUL characters removed and is passed to HexToString.
			Try
				Black = CInt(snmpPacket.Pdu.VbList(3).Value.ToString()).ToString
			Catch ex As Exception
				Black = HexToString(snmpPacket.Pdu.VbList(3).Value.ToString.Replace(ChrW(0), String.Empty))
			End Try

			Try
				Black_M = CInt(snmpPacket.Pdu.VbList(5).Value.ToString()).ToString
			Catch ex As Exception
				Black_M = HexToString(snmpPacket.Pdu.VbList(5).Value.ToString.Replace(ChrW(0), String.Empty))
			End Try

			vbX = CInt(snmpPacket.Pdu.VbList(8).Value.ToString())

			Dim colorC As String = String.Empty
			' Only codes 0, 2, 3, 4 and 5 have text; any other code leaves colorC empty.
			Select Case snmpPacket.Pdu.VbList(7).Value.ToString()
				Case "0"
					colorC = "Off"
				Case "2"
					colorC = "On"
				Case "3"
					colorC = "Print Color"
				Case "4"
					colorC = "Print BW"
				Case "5"
					colorC = "Ready"
			End Select

			Dim strResulHex As String
			' This fixed text is what SaveSupplyLevel, WriteXMLData and SaveInventoryReport
			' receive as strResulHex.
			strResulHex = "Not Implemented"

			' Report fields are separated by §: name, serial, time, controller, then the index 8
			' counter.
			_reportLines.Add(_deviceName & "§" & _deviceSerial & "§" & aDateTime & "§" & controller & "§" & vbX)

			' Gets the same timestamp and controller so its lines line up with the ones above.
			LexmarkGetCounters_sheets(ip, SNMP_version, community, _deviceName, _deviceSerial, aDateTime, controller)

			Try


				' Reset to 0 so that a label missing from the page is reported as 0.
				xBW = 0
				xMediumColor = 0
				xTransfer = 0
				xColor = 0
				xMonoB = 0
				xBaixo = 0

				' The page is split on carriage returns. If the POST reply's second line is empty,
				' the page is fetched again with GET. A reply with fewer than two lines throws,
				' and the Catch below then skips all six counter lines.
				Dim resultado_linhas() As String = Web_Request("http://" & ip & "/hp/device/this.LCDispatcher?nav=hp.Usage", "POST").Split(ControlChars.Cr)
				Dim linha() As String = resultado_linhas
				If (resultado_linhas(1).ToLower.Equals(String.Empty)) Then
					linha = Web_Request("http://" & ip & "/hp/device/this.LCDispatcher?nav=hp.Usage", "GET").Split(ControlChars.Cr)
				End If
					Dim linha_pos As Integer = 0
					' The labels are searched in a chain: each later scan starts at the line where
					' the previous label matched. The labels must therefore appear in this order
					' on the page. A value that fails to parse is logged, and the scan moves on to
					' the next matching line.
					For i As Integer = 0 To linha.Count - 1
						If (linha(i).ToLower.Contains("black pages")) Then
							'Black Level
							linha_pos = i
							Try
								xMonoB = CInt(linha(i + 1).Replace("</TR>", String.Empty).Replace("</td>", String.Empty).Replace("</TD>", String.Empty).Replace(ChrW(0), String.Empty).Replace("<TD ALIGN=CENTER>", String.Empty).Trim)
								Exit For
							Catch ex As Exception
								_logger.TraceLog("Print Data: " & ip, "CATCH-black pages " & ex.Message & ":" & linha(i + 1).Replace("</TR>", String.Empty).Replace("</td>", String.Empty).Replace("</TD>", String.Empty).Replace(ChrW(0), String.Empty).Replace("<TD ALIGN=CENTER>", String.Empty).Trim)
							End Try
						End If
					Next
					For i As Integer = linha_pos To linha.Count - 1
						If (linha(i).ToLower.Contains("laser")) Then
							linha_pos = i
							Try
								xBW = CInt(linha(i + 5).Replace("</TR>", String.Empty).Replace("</td>", String.Empty).Replace("</TD>", String.Empty).Replace(ChrW(0), String.Empty).Replace("<TD ALIGN=CENTER>", String.Empty).Trim)
								Exit For
							Catch ex As Exception
								_logger.TraceLog("Print Data: " & ip, "CATCH-LASER  " & ex.Message & ":" & linha(i + 5).Replace("</TR>", String.Empty).Replace("</td>", String.Empty).Replace("</TD>", String.Empty).Replace(ChrW(0), String.Empty).Replace("<TD ALIGN=CENTER>", String.Empty).Trim)
							End Try
						End If
					Next
					For i As Integer = linha_pos To linha.Count - 1
						If (linha(i).ToLower.Contains("color")) Then
							linha_pos = i
							Try
								xColor = CInt(linha(i + 5).Replace("</TR>", String.Empty).Replace("</td>", String.Empty).Replace("</TD>", String.Empty).Replace(ChrW(0), String.Empty).Replace("<TD ALIGN=CENTER>", String.Empty).Trim)
								Exit For
							Catch ex As Exception
								_logger.TraceLog("Print Data: " & ip, "CATCH-COLOR " & ex.Message & ":" & linha(i + 5).Replace("</TR>", String.Empty).Replace("</td>", String.Empty).Replace("</TD>", String.Empty).Replace(ChrW(0), String.Empty).Replace("<TD ALIGN=CENTER>", String.Empty).Trim)
							End Try
						End If
					Next
					For i As Integer = linha_pos To linha.Count - 1
						If (linha(i).ToLower.Contains("transfer")) Then
							linha_pos = i
							Try
								xTransfer = CInt(linha(i + 5).Replace("</TR>", String.Empty).Replace("</td>", String.Empty).Replace("</TD>", String.Empty).Replace(ChrW(0), String.Empty).Replace("<TD ALIGN=CENTER>", String.Empty).Trim)
								Exit For
							Catch ex As Exception
								_logger.TraceLog("Print Data: " & ip, "CATCH-TRANSFER " & ex.Message & ":" & linha(i + 5).Replace("</TR>", String.Empty).Replace("</td>", String.Empty).Replace("</TD>", String.Empty).Replace(ChrW(0), String.Empty).Replace("<TD ALIGN=CENTER>", String.Empty).Trim)
							End Try
						End If
					Next
					For i As Integer = linha_pos To linha.Count - 1
						If (linha(i).ToLower.Contains("cleaning")) Then
							linha_pos = i
							Try
								xMediumColor = CInt(linha(i + 5).Replace("</TR>", String.Empty).Replace("</td>", String.Empty).Replace("</TD>", String.Empty).Replace(ChrW(0), String.Empty).Replace("<TD ALIGN=CENTER>", String.Empty).Trim)
								Exit For
							Catch ex As Exception
								_logger.TraceLog("Print Data: " & ip, "CATCH-CLEANING " & ex.Message & ":" & linha(i + 5).Replace("</TR>", String.Empty).Replace("</td>", String.Empty).Replace("</TD>", String.Empty).Replace(ChrW(0), String.Empty).Replace("<TD ALIGN=CENTER>", String.Empty).Trim)
							End Try
						End If
					Next
					' This last scan reads one line below the label and does not move linha_pos.
					For i As Integer = linha_pos To linha.Count - 1
						If (linha(i).ToLower.Contains("generical")) Then
							Try
								xBaixo = CInt(linha(i + 1).Replace("</TR>", String.Empty).Replace("</td>", String.Empty).Replace("</TD>", String.Empty).Replace(ChrW(0), String.Empty).Replace("<TD ALIGN=CENTER>", String.Empty).Trim)
								Exit For
							Catch ex As Exception
								_logger.TraceLog("Print Data: " & ip, "CATCH-GENERICAL " & ex.Message & ":" & linha(i + 1).Replace("</TR>", String.Empty).Replace("</td>", String.Empty).Replace("</TD>", String.Empty).Replace(ChrW(0), String.Empty).Replace("<TD ALIGN=CENTER>", String.Empty).Trim)
							End Try
						End If
					Next

				' Each line is name§serial§time§controller§label§count, with the label paired to
				' the variable shown on that line.
				_reportLines.Add(_deviceName & "§" & _deviceSerial & "§" & aDateTime & "§" & controller & "§Black§" & xMonoB)
				_reportLines.Add(_deviceName & "§" & _deviceSerial & "§" & aDateTime & "§" & controller & "§Color§" & xBW)
				_reportLines.Add(_deviceName & "§" & _deviceSerial & "§" & aDateTime & "§" & controller & "§MediumColor§" & xTransfer)
				_reportLines.Add(_deviceName & "§" & _deviceSerial & "§" & aDateTime & "§" & controller & "§TransferKit§" & xColor)
				_reportLines.Add(_deviceName & "§" & _deviceSerial & "§" & aDateTime & "§" & controller & "§Fuser§" & xMediumColor)
				_reportLines.Add(_deviceName & "§" & _deviceSerial & "§" & aDateTime & "§" & controller & "§BW§" & xBaixo)


			Catch ex As Exception
				' Logs the failure; the six counter lines above are then absent from _reportLines
				' for this poll.
				_logger.TraceLog("GetData.vb Line 3236 Catch", "Exception: " & ex.Message)
			End Try


			Try



				Dim Magenta As String = String.Empty
				Dim Magenta_M As String = String.Empty

				Dim supplyInfo As String = snmpPacket.Pdu.VbList(9).Value.ToString()
				Magenta = String.Empty

				' The percentage is mLevel / mTones * 100, rounded by CInt; for example, a level
				' of 45 and a maximum of 300 give 15. A maximum of 0 gives Infinity or NaN, and
				' CInt then throws. That exception is logged below as unsupported OIDs, and no
				' detail line or supply save is made.
				Dim mTones As Integer = CInt(snmpPacket.Pdu.VbList(12).Value.ToString())
				Dim mLevel As Integer = CInt(snmpPacket.Pdu.VbList(11).Value.ToString())

				' Magenta and Magenta_M are always empty here, so those two fields stay blank.
				_detailLines.Add(_deviceName & "§" & _deviceSerial & "§" & _
						aDateTime & "§" & _
						controller & "§" & _
						vbX & "§" & _
						supplyInfo & "§" & _
						Magenta & "§" & _
						Magenta_M & "§" & _
						_dh.Toner & "§" & _
						CInt(mLevel / mTones * 100) & "§" & _
						_dh.Color_Black)

				SaveSupplyLevel(_deviceName, _
				   _deviceSerial, _
					oid_ref, _
					PDUResponse, _
					strResulHex, _
					controller, _
					_dh.Toner, _
					_dh.Color_Black, _
					supplyInfo, _
					vbX, _
					Magenta, _
					CInt(mLevel / mTones * 100))

			Catch ex As Exception
				' The entry is bracketed by blank lines and written out by GravaLogError.
				_errorLog.Add(vbCrLf)
				_errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " printer OIDs unsupported")
				_errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " IP : " & ip)
				_errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " exception : " & ex.Message)
				_errorLog.Add(vbCrLf)
				GravaLogError()
			End Try

			Try
				' A failure in WriteXMLData skips SaveInventoryReport, because both run in the
				' same Try.
				WriteXMLData(ip, community, SNMP_version, strResulHex, PDUResponse, controller, aDateTime)
				SaveInventoryReport(_deviceName, _
										_deviceSerial, _
										aDateTime, _
										strResulHex, _
										PDUResponse, _
										controller, _
										VB, _
										tone, _
										colorC, _
										Black_M, _
										Black, _
										ip, _
										oid_, _
										aPages_Lifetime_OID, _
										Ifpagecount)
			Catch ex As Exception
				_errorLog.Add(vbCrLf)
				_errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " update IP failure")
				_errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " exception : " & ex.Message)
				_errorLog.Add(vbCrLf)
				GravaLogError()
			End Try

			' Reached even when the scraping or supply stages failed, because those failures were
			' caught above.
			Alertas = GetDeviceAlerts(ip, community, SNMP_version)
			Eventos = _deviceEvents.GetDeviceAlerts(ip, community, SNMP_version, controller, _deviceName, _deviceSerial, vbX)

		Catch ex As SnmpException
			_errorLog.Add(vbCrLf)
			_errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " IP failure")
			_errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " IP : " & ip)
			_errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " exception : " & ex.Message)
			_errorLog.Add(vbCrLf)
			GravaLogError()
		End Try

	End Sub

End Class
