' Polls one printer with a single SNMP Get request and turns the reply into supply rows: four
' toner colours, four drum colours, then waste tray, transfer roller, belt and fuser. The method
' builds the agent parameters, sends 28 variables in one request, closes the socket, and then
' reads the reply by fixed positions in VbList. Each reading is added to the shared _detailLines
' list as a sep-joined row and passed to SaveSupplyLevel. Each reading has its own Try, so a
' failing reading is logged and the next one still runs. An SnmpException from the request goes to
' the outer handler, which logs the address and profile and produces no rows.
Imports TorneRo.Resources.Library.GeneralTask
Imports SnmpSharpNet

Partial Public Class GetData

        ''' <summary>
        ''' Reads _deviceName, _deviceSerial and _dh from the instance, so these must already
        ''' describe this printer before the call. s_SNMPname and s_SNMPid label every log line and
        ''' row. i_imp fills the group column only in the yellow, magenta and cyan rows;
        ''' snmp_id_group fills it in the other rows and goes to every SaveSupplyLevel call. Nothing
        ''' is returned: results exist only as added rows and saves.
        ''' </summary>
        Private Sub ReadSupplyLevels(ByVal s_ip As String, ByVal s_Community As String, ByVal s_Varsion As String, ByVal s_SNMPid As String, ByVal s_SNMPname As String, ByVal i_imp As Integer, ByVal snmp_id_group As Integer)
            Try
                Dim n_cerno, n_seriano, n_partijano As String
                Dim bars As Integer
                Dim requestPdu As Pdu
                Dim packet As Object
                Dim getvalue, myvalue As String
                Dim C_Json() As String
                Dim supplyType As String
                ' The community string becomes the OctetString credential in AgentParameters, and
                ' the same object carries the SNMP version chosen below.
                Dim communityOctet As OctetString = New OctetString(s_Community)
                Dim ayar As AgentParameters = New AgentParameters(communityOctet)
                ' The timestamp is taken once, so every row and save from this call carries the
                ' same time, wrapped in whatever comma holds.
                Dim currentDate As String = Format(DateTime.Now, comma & "yyyy-MM-dd HH:mm:ss" & comma)
                ' The version text is upper-cased and trimmed before matching, so " v2 " selects
                ' Ver2. Text that matches no Case leaves ayar.Version unchanged and packet at
                ' Nothing until the request result replaces it.
                Select Case s_Varsion.ToUpper.Trim
                    Case "V1"
                        ayar.Version = SnmpVersion.Ver1
                        packet = New SnmpV1Packet
                    Case "V2"
                        ayar.Version = SnmpVersion.Ver2
                        packet = New SnmpV2Packet
                    Case "V3"
                        ayar.Version = SnmpVersion.Ver3
                        packet = New SnmpV3Packet

                End Select
                Dim uzak As IpAddress = New IpAddress(s_ip)
                ' The target uses port 161, a 2000 ms timeout and 1 retry.
                Dim hedef As UdpTarget = New UdpTarget(uzak, 161, 2000, 1)
                ' All variables go into one Get PDU, so the device is asked once. Reply positions
                ' follow this Add order and every block below depends on it. The toner triplets
                ' are 0-2, 3-5, 6-8 and 9-11, the drum triplets are 12-14, 15-17, 18-20 and 21-23,
                ' and the single readings are 24 to 27. Inserting or reordering an Add shifts
                ' every later index. The OIDs under .1.3.6.1.2.1.43 belong to the standard Printer
                ' MIB.
                requestPdu = New Pdu(PduType.Get)
                requestPdu.VbList.Add(".1.3.6.1.2.1.43.7.1.1.3.1.1")
                requestPdu.VbList.Add(".1.3.6.1.2.1.43.7.1.1.4.1.1")
                requestPdu.VbList.Add(".1.3.6.1.2.1.43.7.1.1.7.1.1")
                requestPdu.VbList.Add(".1.3.6.1.2.1.43.7.1.1.3.1.2")
                requestPdu.VbList.Add(".1.3.6.1.2.1.43.7.1.1.4.1.2")
                requestPdu.VbList.Add(".1.3.6.1.2.1.43.7.1.1.7.1.2")
                requestPdu.VbList.Add(".1.3.6.1.2.1.43.7.1.1.3.1.3")
                requestPdu.VbList.Add(".1.3.6.1.2.1.43.7.1.1.4.1.3")
                requestPdu.VbList.Add(".1.3.6.1.2.1.43.7.1.1.7.1.3")
                requestPdu.VbList.Add(".1.3.6.1.2.1.43.11.1.1.7.1.1")
                requestPdu.VbList.Add(".1.3.6.1.2.1.43.11.1.1.8.1.1")
                requestPdu.VbList.Add(".1.3.6.1.2.1.43.11.1.1.9.1.1")
                requestPdu.VbList.Add(".1.3.6.1.2.1.43.11.1.1.6.1.1")
                requestPdu.VbList.Add(".1.3.6.1.2.1.43.11.1.1.6.1.2")
                requestPdu.VbList.Add(".1.3.6.1.2.1.43.11.1.1.6.1.3")
                requestPdu.VbList.Add(".1.3.6.1.2.1.43.11.1.1.6.1.4")
                requestPdu.VbList.Add(".1.3.6.1.2.1.43.11.1.1.6.1.5")
                requestPdu.VbList.Add(".1.3.6.1.2.1.43.11.1.1.6.1.6")
                requestPdu.VbList.Add(".1.3.6.1.2.1.43.11.1.1.7.1.2")
                requestPdu.VbList.Add(".1.3.6.1.2.1.43.11.1.1.8.1.2")
                requestPdu.VbList.Add(".1.3.6.1.2.1.43.11.1.1.9.1.2")
                requestPdu.VbList.Add(".1.3.6.1.2.1.43.11.1.1.7.1.3")
                requestPdu.VbList.Add(".1.3.6.1.2.1.43.11.1.1.8.1.3")
                requestPdu.VbList.Add(".1.3.6.1.2.1.43.11.1.1.9.1.3")
                requestPdu.VbList.Add(".1.3.6.1.2.1.43.11.1.1.7.1.4")
                requestPdu.VbList.Add(".1.3.6.1.2.1.43.11.1.1.8.1.4")
                requestPdu.VbList.Add(".1.3.6.1.2.1.43.11.1.1.9.1.4")
                requestPdu.VbList.Add(".1.3.6.1.2.1.1.5.0")

                ' The Finally closes the UDP socket whether or not Request throws. If it throws,
                ' the exception skips every block below and goes to the outer Catch. packet is
                ' declared As Object, so .Pdu is resolved at run time.
                Try
                    packet = hedef.Request(requestPdu, ayar)
                Finally
                    hedef.Close()
                End Try
                ' These are reset before the first block so that its Catch logs empty strings.
                ' getvalue holds NoComm and reaches every SaveSupplyLevel call unchanged.
                n_seriano = String.Empty
                n_partijano = String.Empty
                myvalue = String.Empty
                supplyType = String.Empty
                n_cerno = String.Empty
                bars = 0
                getvalue = NoComm
                Try
                    C_Json = packet.Pdu.VbList(0).Value.ToString.Trim.Replace(".	 : ", "").Replace(","c, " "c).Split(";")
                    n_seriano = ""
                    n_partijano = String.Empty
                    myvalue = C_Json(1)
                    supplyType = _dh.Toner
                    n_cerno = _dh.Color_Black
                    ' The division yields a Double, which is rounded half-to-even into the Integer
                    ' bars. With index 2 = 30 and index 1 = 40, bars = 75. With 1 and 8, 12.5
                    ' becomes 12. Non-numeric text makes CInt throw. A divisor of 0 gives infinity
                    ' or NaN, whose conversion to Integer overflows. Either way the block ends in
                    ' Catch without a row.
                    bars = CInt(packet.Pdu.VbList(2).Value.ToString) / CInt(packet.Pdu.VbList(1).Value.ToString) * 100

                    ' The row columns are device name, serial, time, s_SNMPid, then the group
                    ' value (snmp_id_group here), then n_seriano, myvalue, n_partijano,
                    ' supplyType, bars and n_cerno. Every row below keeps this order.
                    _detailLines.Add(_deviceName + sep + _deviceSerial + sep + currentDate + sep + s_SNMPid + sep & snmp_id_group & _
                           sep + n_seriano & sep & myvalue & sep & n_partijano & sep & supplyType & sep & bars & sep & n_cerno)
                    ' The detail line is added first. If SaveSupplyLevel throws, the line stays in
                    ' _detailLines while the Catch still logs the reading as not supported.
                    SaveSupplyLevel(_deviceName, _deviceSerial, currentDate, s_SNMPname, getvalue, s_SNMPid, supplyType, n_cerno, n_seriano, snmp_id_group, myvalue, bars)

                Catch ex As Exception
                    ' Each failed reading writes three trace lines under the key "|" + name +
                    ' comma + id: the n_seriano/n_cerno pair, the name and id again, and the
                    ' exception message. Nothing is rethrown, so the next block still runs.
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, " : Not Supported: " & n_seriano & comma & "Value:" & n_cerno)
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, "Object_Id:" & s_SNMPname & comma & "Value:" & s_SNMPid)
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, ex.Message)
                End Try
                Try
                    ' Yellow toner reads its text at index 3, dividend at 5 and divisor at 4, with
                    ' the same parsing and rounding as the black block.
                    C_Json = packet.Pdu.VbList(3).Value.ToString.Trim.Replace(".	 : ", "").Replace(","c, " "c).Split(";")
                    n_seriano = ""
                    n_partijano = String.Empty
                    myvalue = C_Json(1)
                    supplyType = _dh.Toner
                    ' If parsing above throws, the Catch logs Color_Black, which is still held
                    ' from the previous block.
                    n_cerno = _dh.Color_Yellow
                    bars = CInt(packet.Pdu.VbList(5).Value.ToString) / CInt(packet.Pdu.VbList(4).Value.ToString) * 100

                    ' The group column here holds i_imp, while the SaveSupplyLevel call below
                    ' still receives snmp_id_group.
                    _detailLines.Add(_deviceName + sep + _deviceSerial + sep + currentDate + sep + s_SNMPid + sep & i_imp & _
                           sep + n_seriano & sep & myvalue & sep & n_partijano & sep & supplyType & sep & bars & sep & n_cerno)
                    SaveSupplyLevel(_deviceName, _deviceSerial, currentDate, s_SNMPname, getvalue, s_SNMPid, supplyType, n_cerno, n_seriano, snmp_id_group, myvalue, bars)

                Catch ex As Exception
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, " : Not Supported: " & n_seriano & comma & "Value:" & n_cerno)
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, "Object_Id:" & s_SNMPname & comma & "Value:" & s_SNMPid)
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, ex.Message)
                End Try
                Try
                    ' Magenta toner reads its text at index 6, dividend at 8 and divisor at 7, and
                    ' its row also uses i_imp.
                    C_Json = packet.Pdu.VbList(6).Value.ToString.Trim.Replace(".	 : ", "").Replace(","c, " "c).Split(";")
                    n_seriano = ""
                    n_partijano = String.Empty
                    myvalue = C_Json(1)
                    supplyType = _dh.Toner
                    n_cerno = _dh.Color_Magenta
                    bars = CInt(packet.Pdu.VbList(8).Value.ToString) / CInt(packet.Pdu.VbList(7).Value.ToString) * 100

                    _detailLines.Add(_deviceName + sep + _deviceSerial + sep + currentDate + sep + s_SNMPid + sep & i_imp & _
                           sep + n_seriano & sep & myvalue & sep & n_partijano & sep & supplyType & sep & bars & sep & n_cerno)
                    SaveSupplyLevel(_deviceName, _deviceSerial, currentDate, s_SNMPname, getvalue, s_SNMPid, supplyType, n_cerno, n_seriano, snmp_id_group, myvalue, bars)

                Catch ex As Exception
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, " : Not Supported: " & n_seriano & comma & "Value:" & n_cerno)
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, "Object_Id:" & s_SNMPname & comma & "Value:" & s_SNMPid)
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, ex.Message)
                End Try
                Try
                    ' Cyan toner reads its text at index 9, dividend at 11 and divisor at 10, and
                    ' its row also uses i_imp.
                    C_Json = packet.Pdu.VbList(9).Value.ToString.Trim.Replace(".	 : ", "").Replace(","c, " "c).Split(";")
                    n_seriano = ""
                    n_partijano = String.Empty
                    myvalue = C_Json(1)
                    supplyType = _dh.Toner
                    n_cerno = _dh.Color_Cyan
                    bars = CInt(packet.Pdu.VbList(11).Value.ToString) / CInt(packet.Pdu.VbList(10).Value.ToString) * 100

                    _detailLines.Add(_deviceName + sep + _deviceSerial + sep + currentDate + sep + s_SNMPid + sep & i_imp & _
                           sep + n_seriano & sep & myvalue & sep & n_partijano & sep & supplyType & sep & bars & sep & n_cerno)
                    SaveSupplyLevel(_deviceName, _deviceSerial, currentDate, s_SNMPname, getvalue, s_SNMPid, supplyType, n_cerno, n_seriano, snmp_id_group, myvalue, bars)

                Catch ex As Exception
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, " : Not Supported: " & n_seriano & comma & "Value:" & n_cerno)
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, "Object_Id:" & s_SNMPname & comma & "Value:" & s_SNMPid)
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, ex.Message)
                End Try
                ' Drum readings follow the same text, divisor and dividend pattern as the toner
                ' blocks, with the drum type in supplyType.
                Try
                    ' Black drum reads its text at index 12, dividend at 14 and divisor at 13.
                    C_Json = packet.Pdu.VbList(12).Value.ToString.Trim.Replace(".	 : ", "").Replace(","c, " "c).Split(";")
                    n_seriano = ""
                    n_partijano = String.Empty
                    myvalue = C_Json(1)
                    supplyType = _dh.Drum_Photoconductor
                    n_cerno = _dh.Color_Black
                    bars = CInt(packet.Pdu.VbList(14).Value.ToString) / CInt(packet.Pdu.VbList(13).Value.ToString) * 100

                    ' This row returns to snmp_id_group in the group column, like the black toner
                    ' row.
                    _detailLines.Add(_deviceName + sep + _deviceSerial + sep + currentDate + sep + s_SNMPid + sep & snmp_id_group & _
                           sep + n_seriano & sep & myvalue & sep & n_partijano & sep & supplyType & sep & bars & sep & n_cerno)
                    SaveSupplyLevel(_deviceName, _deviceSerial, currentDate, s_SNMPname, getvalue, s_SNMPid, supplyType, n_cerno, n_seriano, snmp_id_group, myvalue, bars)

                Catch ex As Exception
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, " : Not Supported: " & n_seriano & comma & "Value:" & n_cerno)
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, "Object_Id:" & s_SNMPname & comma & "Value:" & s_SNMPid)
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, ex.Message)
                End Try
                Try
                    ' Yellow drum reads its text at index 15, dividend at 17 and divisor at 16,
                    ' and its row uses i_imp.
                    C_Json = packet.Pdu.VbList(15).Value.ToString.Trim.Replace(".	 : ", "").Replace(","c, " "c).Split(";")
                    n_seriano = ""
                    n_partijano = String.Empty
                    myvalue = C_Json(1)
                    supplyType = _dh.Drum_Photoconductor
                    ' A parse failure above would log the black drum colour left from the previous
                    ' block.
                    n_cerno = _dh.Color_Yellow
                    bars = CInt(packet.Pdu.VbList(17).Value.ToString) / CInt(packet.Pdu.VbList(16).Value.ToString) * 100

                    _detailLines.Add(_deviceName + sep + _deviceSerial + sep + currentDate + sep + s_SNMPid + sep & i_imp & _
                           sep + n_seriano & sep & myvalue & sep & n_partijano & sep & supplyType & sep & bars & sep & n_cerno)
                    SaveSupplyLevel(_deviceName, _deviceSerial, currentDate, s_SNMPname, getvalue, s_SNMPid, supplyType, n_cerno, n_seriano, snmp_id_group, myvalue, bars)

                Catch ex As Exception
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, " : Not Supported: " & n_seriano & comma & "Value:" & n_cerno)
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, "Object_Id:" & s_SNMPname & comma & "Value:" & s_SNMPid)
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, ex.Message)
                End Try
                Try
                    ' Magenta drum reads its text at index 18, dividend at 20 and divisor at 19,
                    ' and its row uses i_imp.
                    C_Json = packet.Pdu.VbList(18).Value.ToString.Trim.Replace(".	 : ", "").Replace(","c, " "c).Split(";")
                    n_seriano = ""
                    n_partijano = String.Empty
                    myvalue = C_Json(1)
                    supplyType = _dh.Drum_Photoconductor
                    n_cerno = _dh.Color_Magenta
                    bars = CInt(packet.Pdu.VbList(20).Value.ToString) / CInt(packet.Pdu.VbList(19).Value.ToString) * 100

                    _detailLines.Add(_deviceName + sep + _deviceSerial + sep + currentDate + sep + s_SNMPid + sep & i_imp & _
                           sep + n_seriano & sep & myvalue & sep & n_partijano & sep & supplyType & sep & bars & sep & n_cerno)
                    SaveSupplyLevel(_deviceName, _deviceSerial, currentDate, s_SNMPname, getvalue, s_SNMPid, supplyType, n_cerno, n_seriano, snmp_id_group, myvalue, bars)

                Catch ex As Exception
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, " : Not Supported: " & n_seriano & comma & "Value:" & n_cerno)
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, "Object_Id:" & s_SNMPname & comma & "Value:" & s_SNMPid)
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, ex.Message)
                End Try
                Try
                    ' Cyan drum reads its text at index 21, dividend at 23 and divisor at 22, and
                    ' its row uses i_imp.
                    C_Json = packet.Pdu.VbList(21).Value.ToString.Trim.Replace(".	 : ", "").Replace(","c, " "c).Split(";")
                    n_seriano = ""
                    n_partijano = String.Empty
                    myvalue = C_Json(1)
                    supplyType = _dh.Drum_Photoconductor
                    n_cerno = _dh.Color_Cyan
                    bars = CInt(packet.Pdu.VbList(23).Value.ToString) / CInt(packet.Pdu.VbList(22).Value.ToString) * 100

                    _detailLines.Add(_deviceName + sep + _deviceSerial + sep + currentDate + sep + s_SNMPid + sep & i_imp & _
                           sep + n_seriano & sep & myvalue & sep & n_partijano & sep & supplyType & sep & bars & sep & n_cerno)
                    SaveSupplyLevel(_deviceName, _deviceSerial, currentDate, s_SNMPname, getvalue, s_SNMPid, supplyType, n_cerno, n_seriano, snmp_id_group, myvalue, bars)

                Catch ex As Exception
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, " : Not Supported: " & n_seriano & comma & "Value:" & n_cerno)
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, "Object_Id:" & s_SNMPname & comma & "Value:" & s_SNMPid)
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, ex.Message)
                End Try

                ' The last four readings do no text parsing and no division: myvalue stays empty
                ' and bars takes one reply entry directly. Every field is assigned before the
                ' value is read, so a failure logs this block's own Color_Na.
                Try
                    n_seriano = ""
                    n_partijano = String.Empty
                    myvalue = ""
                    supplyType = _dh.Xerox_Waste_Tray
                    n_cerno = _dh.Color_Na
                    ' The value's text is converted implicitly to Integer, so "42" gives 42 and
                    ' "42.5" rounds half-to-even to 42. Non-numeric text throws, and the block
                    ' goes to Catch with no row.
                    bars = packet.Pdu.VbList(24).Value.ToString

                    _detailLines.Add(_deviceName + sep + _deviceSerial + sep + currentDate + sep + s_SNMPid + sep & snmp_id_group & _
                           sep + n_seriano & sep & myvalue & sep & n_partijano & sep & supplyType & sep & bars & sep & n_cerno)
                    SaveSupplyLevel(_deviceName, _deviceSerial, currentDate, s_SNMPname, getvalue, s_SNMPid, supplyType, n_cerno, n_seriano, snmp_id_group, myvalue, bars)

                Catch ex As Exception
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, " : Not Supported: " & n_seriano & comma & "Value:" & n_cerno)
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, "Object_Id:" & s_SNMPname & comma & "Value:" & s_SNMPid)
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, ex.Message)
                End Try
                Try
                    n_seriano = ""
                    n_partijano = String.Empty
                    myvalue = ""
                    supplyType = _dh.Transfer_Roller
                    n_cerno = _dh.Color_Na
                    ' The transfer roller uses index 25 with the same direct conversion and
                    ' failure behaviour as the waste tray.
                    bars = packet.Pdu.VbList(25).Value.ToString

                    _detailLines.Add(_deviceName + sep + _deviceSerial + sep + currentDate + sep + s_SNMPid + sep & snmp_id_group & _
                           sep + n_seriano & sep & myvalue & sep & n_partijano & sep & supplyType & sep & bars & sep & n_cerno)
                    SaveSupplyLevel(_deviceName, _deviceSerial, currentDate, s_SNMPname, getvalue, s_SNMPid, supplyType, n_cerno, n_seriano, snmp_id_group, myvalue, bars)

                Catch ex As Exception
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, " : Not Supported: " & n_seriano & comma & "Value:" & n_cerno)
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, "Object_Id:" & s_SNMPname & comma & "Value:" & s_SNMPid)
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, ex.Message)
                End Try
                Try
                    n_seriano = ""
                    n_partijano = String.Empty
                    myvalue = ""
                    supplyType = _dh.Belt
                    n_cerno = _dh.Color_Na
                    ' The belt uses index 26 with the same direct conversion.
                    bars = packet.Pdu.VbList(26).Value.ToString

                    _detailLines.Add(_deviceName + sep + _deviceSerial + sep + currentDate + sep + s_SNMPid + sep & snmp_id_group & _
                           sep + n_seriano & sep & myvalue & sep & n_partijano & sep & supplyType & sep & bars & sep & n_cerno)
                    SaveSupplyLevel(_deviceName, _deviceSerial, currentDate, s_SNMPname, getvalue, s_SNMPid, supplyType, n_cerno, n_seriano, snmp_id_group, myvalue, bars)

                Catch ex As Exception
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, " : Not Supported: " & n_seriano & comma & "Value:" & n_cerno)
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, "Object_Id:" & s_SNMPname & comma & "Value:" & s_SNMPid)
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, ex.Message)
                End Try
                Try
                    n_seriano = ""
                    n_partijano = String.Empty
                    myvalue = ""
                    supplyType = _dh.Fuser
                    n_cerno = _dh.Color_Na
                    ' The fuser uses index 27, which is the variable from the last Add in the
                    ' request list.
                    bars = packet.Pdu.VbList(27).Value.ToString

                    _detailLines.Add(_deviceName + sep + _deviceSerial + sep + currentDate + sep + s_SNMPid + sep & snmp_id_group & _
                           sep + n_seriano & sep & myvalue & sep & n_partijano & sep & supplyType & sep & bars & sep & n_cerno)
                    SaveSupplyLevel(_deviceName, _deviceSerial, currentDate, s_SNMPname, getvalue, s_SNMPid, supplyType, n_cerno, n_seriano, snmp_id_group, myvalue, bars)

                Catch ex As Exception
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, " : Not Supported: " & n_seriano & comma & "Value:" & n_cerno)
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, "Object_Id:" & s_SNMPname & comma & "Value:" & s_SNMPid)
                    _logger.TraceLog("|" & s_SNMPname & comma & s_SNMPid, ex.Message)
                End Try

            Catch ex As SnmpException
                ' Only SnmpException is caught here, which includes one raised by the request
                ' after its retry. It writes five trace lines under ex_, with
                ' ColectingDataFromAllPrinters at the start and end and the address and message
                ' between them. No rows or saves are produced for this device. Exceptions of other
                ' types raised outside the per-reading blocks are not caught here and reach the
                ' caller.
                _logger.TraceLog(ex_, ColectingDataFromAllPrinters)
                _logger.TraceLog(ex_, unreachabeprofiles)
                _logger.TraceLog(ex_, "Ip: " & s_ip)
                _logger.TraceLog(ex_, PROFILENotrecognizednotworking & ex.Message)
                _logger.TraceLog(ex_, ColectingDataFromAllPrinters)
            End Try

        End Sub

End Class
