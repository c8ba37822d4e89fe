' Polls one printer over SNMP with a single Get request, turns the replies into page-count and
' paper report lines and four toner supply lines, and hands them to the class's saving, alert and
' XML routines. The method clears the shared _reportLines and _detailLines lists, picks an SNMP
' version from the model text, sends twenty-two OIDs and reads the answers by position, so the
' order of the VbList.Add calls fixes what each index means. Each later stage sits in its own Try,
' so a failure there is logged through _errorLog and GravaLogError and the next stage still runs.
' Once the UDP target is created, Finally closes it.
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Device_IP addresses the agent, Device_Serial is passed to AgentParameters, and Device_Model
    ''' chooses the protocol version; results go to class lists and save routines rather than a
    ''' return value.
    ''' </summary>
    Private Sub PollDevice82(ByVal Device_IP As String, ByVal Device_Serial As String, ByVal Device_Model As String, ByVal bln As Boolean)

        ' Stays 0 unless the color count at index 9 converts, and the cyan, magenta and yellow
        ' lines below use it, so they carry 0 when the first inner block fails that early.
        Dim TotPageMonoCount As Integer
        ' Declared outside the Try so Finally can reach it; it stays Nothing if anything fails
        ' before the target is built.
        Dim Target As UdpTarget = Nothing

        Try

            Dim request As SnmpSharpNet.Pdu
            ' Declared As Object, so the packet members used below are bound late; the packet made
            ' in the Select is replaced by the reply from Target.Request.
            Dim result As Object

            'crete security parameters
            Dim oct As OctetString = New OctetString(Device_Serial)
            ' In SnmpSharpNet this constructor takes the community string, so the serial argument
            ' is what the agent has to accept.
            Dim AP As AgentParameters = New AgentParameters(oct)

            Dim sPageCount As String = ResourceStrings.GetString(82443000)
            Dim sSerial As String = ResourceStrings.GetString(82439333)
            ' Both stamps are taken once, so every report, detail and inventory line from this
            ' poll shares the same time.
            Dim sDateTime As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim sDate As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Cleared before any network call, so a failed poll leaves these lists empty rather
            ' than holding lines from the previous device.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The trimmed, upper-cased model text picks the SNMP version; a model matching none of
            ' the three cases leaves AP.Version unchanged.
            Select Case Device_Model.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    'snmp version
                    AP.Version = SnmpVersion.Ver1
                    'create snmp v1 packet
                    result = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    'snmp version
                    AP.Version = SnmpVersion.Ver2
                    'create snmp v2c packet
                    result = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    'snmp version
                    AP.Version = SnmpVersion.Ver3
                    'create snmp v3 packet
                    result = New SnmpV3Packet()
            End Select

            'create ip address object
            Dim ipa As IpAddress = New IpAddress(Device_IP)
            'create new target
            Target = New UdpTarget(CType(ipa, System.Net.IPAddress), 161, 2000, 1)
            ' The target above sends to UDP port 161 with a 2000 ms timeout and one retry, and
            ' this Get PDU carries every OID in one round trip.
            request = New Pdu(PduType.Get)
            'add oid string
            request.VbList.Add(ResourceStrings.GetString(82412720))
            ' The position of each Add is the index read from the reply, starting at 0 with the
            ' first Add: 0 feeds sUpTime, 1 the description, 2 the serial, 3 the paper code, 4 the
            ' device id, 5, 8 and 9 counts, 6 and 7 hex text, 13 a paper value, and 14 to 21 the
            ' four toner pairs. Inserting or reordering an entry shifts every later index.
            request.VbList.Add(ResourceStrings.GetString(82347510))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82346057))
            request.VbList.Add(ResourceStrings.GetString(82346028))
            request.VbList.Add(ResourceStrings.GetString(82397990))
            request.VbList.Add(ResourceStrings.GetString(82398015))
            request.VbList.Add(ResourceStrings.GetString(82346648))
            request.VbList.Add(ResourceStrings.GetString(82352847))
            request.VbList.Add(ResourceStrings.GetString(82353753))
            request.VbList.Add(ResourceStrings.GetString(82353715))
            request.VbList.Add(ResourceStrings.GetString(82351601))
            request.VbList.Add(ResourceStrings.GetString(82347338))
            request.VbList.Add(ResourceStrings.GetString(82351658))
            request.VbList.Add(ResourceStrings.GetString(82353677))
            request.VbList.Add(ResourceStrings.GetString(82351621))
            request.VbList.Add(ResourceStrings.GetString(82350096))
            request.VbList.Add(ResourceStrings.GetString(82352092))
            request.VbList.Add(ResourceStrings.GetString(82350570))
            request.VbList.Add(ResourceStrings.GetString(82352055))
            request.VbList.Add(ResourceStrings.GetString(82350532))

            ' A timeout or agent error surfaces here as SnmpException and goes to the outer
            ' handler, skipping all parsing.
            result = Target.Request(request, AP)

            Dim sUpTime As String = result.VbList.Item(0).Value.ToString()
            ' The device type is a fixed resource text, not a value read from the device.
            Dim sDeviceType As String = ResourceStrings.GetString(82433409)

            Dim sDeviceDescription As String = result.VbList.Item(1).Value.ToString()
            Dim sDevSerial As String = result.VbList.Item(2).Value.ToString()

            Dim sPaper_A As String = String.Empty
            Dim sPaperCode As String = result.VbList.Item(3).Value.ToString()

            ' A code matching none of the five cases leaves sPaper_A empty, and that empty text is
            ' passed to the inventory report.
            Select Case sPaperCode
                Case ResourceStrings.GetString(82437027)
                    sPaper_A = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    sPaper_A = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    sPaper_A = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    sPaper_A = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    sPaper_A = ResourceStrings.GetString(82436943)
            End Select

            Dim sDeviceId As String = result.VbList.Item(4).Value.ToString()
            Dim sTotPageColorCount As String = result.VbList.Item(5).Value.ToString()

            ' Items 6 and 7 have a resource-defined substring removed before HexToString decodes
            ' the remaining text.
            Dim sImpPapel_A As String = HexToString(result.VbList.Item(6).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim sImpPapel_B As String = HexToString(result.VbList.Item(7).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' This conversion sits outside every inner Try, so a non-numeric value raises an
            ' exception that is not an SnmpException; it passes through Finally to the caller.
            Dim TotPageCount As Integer = CType(result.VbList.Item(8).Value.ToString(), Integer)

            ' Each report line joins the class fields _deviceName and _deviceSerial, the poll time
            ' and the device id with one separator string, then appends a label string and the
            ' value.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDateTime & ResourceStrings.GetString(82438990) & sDeviceId & ResourceStrings.GetString(82436922) & CStr(TotPageCount))

            Try

                Dim TotPageColorCount As Integer = CType(result.VbList.Item(9).Value.ToString(), Integer)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDateTime & ResourceStrings.GetString(82438990) & sDeviceId & ResourceStrings.GetString(82443894) & CStr(TotPageColorCount))

                ' The mono count is the total minus the color count: 1500 total and 400 color give
                ' 1100.
                TotPageMonoCount = TotPageCount - TotPageColorCount

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDateTime & ResourceStrings.GetString(82438990) & sDeviceId & ResourceStrings.GetString(82443870) & CStr(TotPageMonoCount))

                ' Index 13 is converted to Integer despite its name and written under its own
                ' label.
                Dim sPaper_size_x As Integer = CType(result.VbList.Item(13).Value.ToString(), Integer)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDateTime & ResourceStrings.GetString(82438990) & sDeviceId & ResourceStrings.GetString(82380239) & CStr(sPaper_size_x))

                ' QueryValueInt makes a separate query with the same address, serial and model to
                ' fetch one more value.
                Dim PaperHeight As Integer = QueryValueInt(Device_IP, Device_Serial, Device_Model, ResourceStrings.GetString(82353514))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDateTime & ResourceStrings.GetString(82438990) & sDeviceId & ResourceStrings.GetString(82390642) & CStr(PaperHeight))

            Catch ex As Exception

                ' A failure anywhere in this block drops the report lines not yet added, logs a
                ' framed entry with the address and message, and lets the toner block run.
                _errorLog.Add(ResourceStrings.GetString(82396448))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82351525))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Device_IP)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

            Try

                ' The four toner blocks read the index pairs 14/15, 16/17, 18/19 and 20/21 and tag
                ' them black, cyan, magenta and yellow; each writes a detail line and calls
                ' SaveSupplyLevel before the next pair is read.
                Dim sToner_serial_15 As String = result.VbList.Item(14).Value.ToString()
                Dim sToner_serial_1 As String = String.Empty
                Dim sCounter_Name_1 As String = String.Empty
                Dim sKey_1 As String = _dh.Toner

                ' CInt throws on non-numeric text, which skips all four colours, because they
                ' share one Try.
                Dim sColor_Type_15 As Integer = CInt(result.VbList.Item(15).Value.ToString())
                Dim sColor_RGB_15 As String = _dh.Color_Black

                ' The black line carries TotPageCount, while the cyan, magenta and yellow lines
                ' below carry TotPageMonoCount.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDateTime & ResourceStrings.GetString(82438990) & sDeviceId & ResourceStrings.GetString(82438990) & CStr(TotPageCount) & ResourceStrings.GetString(82438990) & sToner_serial_15 & ResourceStrings.GetString(82438990) & sToner_serial_1 & ResourceStrings.GetString(82438990) & sCounter_Name_1 & ResourceStrings.GetString(82438990) & sKey_1 & ResourceStrings.GetString(82438990) & CStr(sColor_Type_15) & ResourceStrings.GetString(82438990) & sColor_RGB_15)

                SaveSupplyLevel(_deviceName, _deviceSerial, sDate, sUpTime, sDeviceType, sDeviceId, sKey_1, sColor_RGB_15, sToner_serial_15, TotPageCount, sToner_serial_1, sColor_Type_15)

                ' If a later pair fails, the colours before it are already saved, so
                ' SaveSupplyLevel may have run for only some cartridges.
                sToner_serial_15 = result.VbList.Item(16).Value.ToString()
                sToner_serial_1 = String.Empty
                sCounter_Name_1 = String.Empty
                sKey_1 = _dh.Toner

                sColor_Type_15 = CInt(result.VbList.Item(17).Value.ToString())
                sColor_RGB_15 = _dh.Color_Cyan

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDateTime & ResourceStrings.GetString(82438990) & sDeviceId & ResourceStrings.GetString(82438990) & CStr(TotPageMonoCount) & ResourceStrings.GetString(82438990) & sToner_serial_15 & ResourceStrings.GetString(82438990) & sToner_serial_1 & ResourceStrings.GetString(82438990) & sCounter_Name_1 & ResourceStrings.GetString(82438990) & sKey_1 & ResourceStrings.GetString(82438990) & CStr(sColor_Type_15) & ResourceStrings.GetString(82438990) & sColor_RGB_15)

                SaveSupplyLevel(_deviceName, _deviceSerial, sDate, sUpTime, sDeviceType, sDeviceId, sKey_1, sColor_RGB_15, sToner_serial_15, TotPageMonoCount, sToner_serial_1, sColor_Type_15)

                sToner_serial_15 = result.VbList.Item(18).Value.ToString()
                sToner_serial_1 = String.Empty
                sCounter_Name_1 = String.Empty
                sKey_1 = _dh.Toner

                sColor_Type_15 = CInt(result.VbList.Item(19).Value.ToString())
                sColor_RGB_15 = _dh.Color_Magenta

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDateTime & ResourceStrings.GetString(82438990) & sDeviceId & ResourceStrings.GetString(82438990) & CStr(TotPageMonoCount) & ResourceStrings.GetString(82438990) & sToner_serial_15 & ResourceStrings.GetString(82438990) & sToner_serial_1 & ResourceStrings.GetString(82438990) & sCounter_Name_1 & ResourceStrings.GetString(82438990) & sKey_1 & ResourceStrings.GetString(82438990) & CStr(sColor_Type_15) & ResourceStrings.GetString(82438990) & sColor_RGB_15)

                SaveSupplyLevel(_deviceName, _deviceSerial, sDate, sUpTime, sDeviceType, sDeviceId, sKey_1, sColor_RGB_15, sToner_serial_15, TotPageMonoCount, sToner_serial_1, sColor_Type_15)

                sToner_serial_15 = result.VbList.Item(20).Value.ToString()
                sToner_serial_1 = String.Empty
                sCounter_Name_1 = String.Empty
                sKey_1 = _dh.Toner

                sColor_Type_15 = CInt(result.VbList.Item(21).Value.ToString())
                sColor_RGB_15 = _dh.Color_Yellow

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sDateTime & ResourceStrings.GetString(82438990) & sDeviceId & ResourceStrings.GetString(82438990) & CStr(TotPageMonoCount) & ResourceStrings.GetString(82438990) & sToner_serial_15 & ResourceStrings.GetString(82438990) & sToner_serial_1 & ResourceStrings.GetString(82438990) & sCounter_Name_1 & ResourceStrings.GetString(82438990) & sKey_1 & ResourceStrings.GetString(82438990) & CStr(sColor_Type_15) & ResourceStrings.GetString(82438990) & sColor_RGB_15)

                SaveSupplyLevel(_deviceName, _deviceSerial, sDate, sUpTime, sDeviceType, sDeviceId, sKey_1, sColor_RGB_15, sToner_serial_15, TotPageMonoCount, sToner_serial_1, sColor_Type_15)

            Catch ex As Exception

                ' Logged like the counter block, with its own message text; XML and inventory
                ' writing still follow.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82351427))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Device_IP)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

            ' Both alert queries run outside any inner Try, so an exception other than
            ' SnmpException reaches the caller; the device-event query also receives the total
            ' page count.
            Alertas = GetDeviceAlerts(Device_IP, Device_Serial, Device_Model)
            Eventos = _deviceEvents.GetDeviceAlerts(Device_IP, Device_Serial, Device_Model, sDeviceId, _deviceName, _deviceSerial, TotPageCount)

            Try

                ' XML and inventory writing share one Try, so if WriteXMLData throws,
                ' SaveInventoryReport is not called.
                WriteXMLData(Device_IP, Device_Serial, Device_Model, sDeviceType, sUpTime, sDeviceId, sDateTime)

                ' Receives the raw color count text from index 5 and the paper and hex texts
                ' decoded above, along with the fixed label strings read at the start.
                SaveInventoryReport(_deviceName, _deviceSerial, sDateTime, sDeviceType, sUpTime, sDeviceId, sTotPageColorCount, sDevSerial, sPaper_A, sImpPapel_A, sImpPapel_B, Device_IP, sDeviceDescription, sPageCount, sSerial)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

        Catch ex As SnmpException

            ' Reached when an SNMP failure escapes the inner handlers, usually from the main
            ' request; nothing more is saved for the device after it.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82351859))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Device_IP)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        Finally

            ' Target is still Nothing when the failure happens before it is built, such as an
            ' address that IpAddress cannot parse.
            If Target IsNot Nothing Then
                Target.Close()
            End If

        End Try

    End Sub

End Class
