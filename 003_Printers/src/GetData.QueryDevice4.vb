' Polls one printer over SNMP with a single Get request for system, host-resource,
' printer-general, alert and supply objects. It then turns the reply into pipe-separated report
' and detail lines, supply-level records, alerts and events, an XML file and an inventory report.
' Values are read back from the reply by position, so the index used for each VbList read depends
' on the order in which the OIDs are added to the PDU. _reportLines and _detailLines are instance
' state emptied at the start of every call. Failures append framed entries to _errorLog, and
' GravaLogError is called after each one.
Imports SnmpSharpNet
Imports TorneRo.Resources.Library

Partial Public Class GetData

#Region "Variables"

#End Region

#Region "Class Support Routines"

    ''' <summary>
    ''' ThreadValue is parsed as the target IP address, ThreadComunnity becomes the community name
    ''' and ThreadVersion selects the SNMP version. The outer handler catches only SnmpException.
    ''' Any other exception raised outside the three inner Try blocks leaves the method to the
    ''' caller, for example a CInt failure on a non-numeric reply value.
    ''' </summary>
    Private Sub QueryDevice4(ByVal ThreadValue As String, ByVal ThreadComunnity As String, ByVal ThreadVersion As String, ByVal ThreadStart As Boolean)

        Try

            Dim p As Pdu
            Dim packet As Object

            Dim secName As OctetString

            Dim param As AgentParameters

            Dim d As UdpTarget
            Dim a As String
            Dim c As Integer

            Dim bl As String
            Dim c1 As String
            Dim c2 As String

            Dim ip As String
            Dim serial_number As String
            Dim system_description As String

            Dim date_scan As String

            Dim object_family As String

            Dim scan_start As String

            Dim offset As Integer

            ' The community text is wrapped as an OctetString and held by AgentParameters, which
            ' the request below uses for authentication.
            secName = New OctetString(ThreadComunnity)
            param = New AgentParameters(secName)

            ' These two resource strings are used only as the last two arguments of
            ' SaveInventoryReport.
            Dim extra_info_1 As String = ResourceStrings.GetString(82443000)
            Dim extra_info_2 As String = ResourceStrings.GetString(82437233)

            ' scan_start, in the full format, stamps the text lines, while date_scan, in the short
            ' format, goes to SaveSupplyLevel. The two come from separate Date.Now reads.
            scan_start = Format(Date.Now, cdDateFormat)
            date_scan = Format(Date.Now, cdDateShortFormat)

            ' Both lists are fields shared by the class, so they are emptied here to keep lines
            ' from an earlier device out of this device's output.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The version text is upper-cased and trimmed before comparison. If no case matches,
            ' param.Version keeps its default and packet stays Nothing until the result of Request
            ' replaces it.
            Select Case ThreadVersion.ToUpper.Trim
                Case cdSnmpV1
                    param.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case cdSnmpV2
                    param.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case cdSnmpV3
                    param.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet
            End Select

            Dim target As New IpAddress(ThreadValue)

            ' The agent is reached on UDP port 161 with a 2000 ms timeout and one retry. CType
            ' relies on the SnmpSharpNet IpAddress conversion to System.Net.IPAddress.
            d = New UdpTarget(CType(target, System.Net.IPAddress), 161, 2000, 1)

            p = New Pdu(PduType.Get)

            ' The reads below address the reply as VbList(0), VbList(1) and so on, in this Add
            ' order. Inserting, removing or reordering an Add line therefore shifts every index
            ' used later.
            p.VbList.Add(cdOid_sysDescr_0)
            p.VbList.Add(cdOid_sysUpTime_0)
            p.VbList.Add(cdOid_sysContact_0)
            p.VbList.Add(cdOid_sysName_0)
            p.VbList.Add(cdOid_sysLocation_0)
            p.VbList.Add(cdOid_sysServices_0)
            p.VbList.Add(cdOid_hrDeviceDescr_1)
            p.VbList.Add(cdOid_hrDeviceDescr_2)
            p.VbList.Add(cdOid_hrDeviceDescr_3)
            p.VbList.Add(cdOid_prtGeneralSerialNumber_1)
            p.VbList.Add(cdOid_prtGeneralPrinterName_1)
            p.VbList.Add(cdOid_alert_description_1_1)
            p.VbList.Add(cdOid_alert_description_1_2)
            p.VbList.Add(cdOid_prtAlertDescription_1_1_1)
            p.VbList.Add(cdOid_prtAlertDescription_1_1_2)
            p.VbList.Add(cdOid_prtMarkerSuppliesDescription)
            p.VbList.Add(cdOid_prtMarkerSuppliesDescriptionJ)
            p.VbList.Add(cdOid_prtMarkerSuppliesMarkerDescriptionM)
            p.VbList.Add(cdOid_prtMarkerSuppliesMarkerDescriptionJ)

            ' Finally closes the UDP socket whether Request returns or throws. An SnmpException
            ' from Request skips all processing below and goes straight to the outer handler.
            Try
                packet = d.Request(p, param)
            Finally
                d.Close()
            End Try

            ' packet is declared As Object, so .Pdu.VbList is resolved by late binding at run
            ' time.
            system_description = packet.Pdu.VbList(0).Value.ToString
            object_family = cdv_FamilyHewlett
            ip = packet.Pdu.VbList(1).Value.ToString
            serial_number = packet.Pdu.VbList(2).Value.ToString
            bl = String.Empty

            ' If the value matches none of these cases, bl stays String.Empty and is passed on
            ' empty to SaveInventoryReport.
            Select Case packet.Pdu.VbList(3).Value.ToString
                Case cdv_Warning
                    bl = ResourceStrings.GetString(82436987)
                Case cdv_Critical
                    bl = ResourceStrings.GetString(82436983)
                Case cdv_Absent
                    bl = ResourceStrings.GetString(82436965)
                Case cdv_Ignorable
                    bl = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    bl = ResourceStrings.GetString(82436943)
            End Select

            a = packet.Pdu.VbList(4).Value.ToString

            Dim step_01 As String = packet.Pdu.VbList(5).Value.ToString

            ' Each value has cdSpace removed before it goes to HexToString, and the resulting text
            ' is passed to SaveInventoryReport.
            c1 = HexToString(packet.Pdu.VbList(6).Value.ToString.Replace(cdSpace, String.Empty))
            c2 = HexToString(packet.Pdu.VbList(7).Value.ToString.Replace(cdSpace, String.Empty))

            ' c is reused for several things: the first report line, every detail line, the black
            ' supply level, the tray subtraction below and the device events call.
            c = CInt(packet.Pdu.VbList(8).Value.ToString)

            Dim c4 As Integer = CInt(packet.Pdu.VbList(9).Value.ToString)
            Dim c5 As Integer = CInt(packet.Pdu.VbList(10).Value.ToString)

            ' Each report line is the device name, serial, scan time and a joined by pipes,
            ' followed by a label constant and a number.
            _reportLines.Add(_deviceName & cdChar_Pipe & _deviceSerial & cdChar_Pipe & scan_start & cdChar_Pipe & a & cdStr_ObjectName & CStr(c))
            _reportLines.Add(_deviceName & cdChar_Pipe & _deviceSerial & cdChar_Pipe & scan_start & cdChar_Pipe & a & cdStr_OId & CStr(c4))
            _reportLines.Add(_deviceName & cdChar_Pipe & _deviceSerial & cdChar_Pipe & scan_start & cdChar_Pipe & a & cdStr_StatusCondition & CStr(c5))

            Try

                ' The eight QueryValueText results are summed into offset. If any query or CInt
                ' conversion throws, the empty Catch swallows it, neither of the two lines below
                ' is added, and the scan continues.
                offset = CInt(QueryValueText(ThreadValue, ThreadComunnity, ThreadVersion, cdOid_prtInputNextIndex))
                offset += CInt(QueryValueText(ThreadValue, ThreadComunnity, ThreadVersion, cdOid_prtInputDescription))
                offset += CInt(QueryValueText(ThreadValue, ThreadComunnity, ThreadVersion, cdOid_prtInputDescriptionJ))
                offset += CInt(QueryValueText(ThreadValue, ThreadComunnity, ThreadVersion, cdOid_prtInputCapacityUnit))
                offset += CInt(QueryValueText(ThreadValue, ThreadComunnity, ThreadVersion, cdOid_prtInputCapacityUnitJ))
                offset += CInt(QueryValueText(ThreadValue, ThreadComunnity, ThreadVersion, cdOid_prtInputMaxCapacity))
                offset += CInt(QueryValueText(ThreadValue, ThreadComunnity, ThreadVersion, cdOid_prtInputMaxCapacityJ))
                offset += CInt(QueryValueText(ThreadValue, ThreadComunnity, ThreadVersion, ResourceStrings.GetString(82336646)))

                _reportLines.Add(_deviceName & cdChar_Pipe & _deviceSerial & cdChar_Pipe & scan_start & cdChar_Pipe & a & cdStr_Offset & CStr(offset))

                ' The tray value is c minus the summed offset. For example, with c = 12 and offset
                ' = 4, the line records 8.
                Dim value08 As Integer = c - offset

                _reportLines.Add(_deviceName & cdChar_Pipe & _deviceSerial & cdChar_Pipe & scan_start & cdChar_Pipe & a & cdStr_DefaultTray & CStr(value08))

            Catch ex As Exception

            End Try

            ' Four supply entries are built from the description and capacity pairs at VbList
            ' 11/12, 13/14, 15/16 and 17/18. Black passes c as its level, while cyan, magenta and
            ' yellow pass c5. An exception stops the remaining colours, but detail lines and saves
            ' already made stay in place.
            Try

                Dim ik_descricao As String = String.Empty
                ' serial_doc and cartridge are read once from _dh and reused for all four colours.
                Dim serial_doc As String = CStr(_dh.Spl_Serial_Doc)
                Dim serial As String = String.Empty
                Dim cartridge As String = _dh.Ink_Cartridge
                Dim ik_max_capacidade As Integer = 0
                Dim ink_color As String = String.Empty

                ' Pipes are stripped from the description so it cannot add extra fields to the
                ' pipe-separated detail line.
                ik_descricao = packet.Pdu.VbList(11).Value.ToString.Replace(cdChar_Pipe, String.Empty)
                ik_max_capacidade = CInt(packet.Pdu.VbList(12).Value.ToString)

                ink_color = _dh.Color_Black
                serial = String.Empty

                _detailLines.Add(_deviceName & cdChar_Pipe & _deviceSerial & cdChar_Pipe & scan_start & cdChar_Pipe & a & cdChar_Pipe & CStr(c) & cdChar_Pipe & _
                       ik_descricao & cdChar_Pipe & serial_doc & cdChar_Pipe & serial & cdChar_Pipe & cartridge & cdChar_Pipe & CStr(ik_max_capacidade) & cdChar_Pipe & ink_color)

                SaveSupplyLevel(_deviceName, _deviceSerial, date_scan, system_description, object_family, a, _dh.Ink_Cartridge, _dh.Color_Black, ik_descricao, c, serial_doc, ik_max_capacidade)

                ik_descricao = packet.Pdu.VbList(13).Value.ToString.Replace(cdChar_Pipe, String.Empty)
                ik_max_capacidade = CInt(packet.Pdu.VbList(14).Value.ToString)

                ink_color = _dh.Color_Cyan
                serial = String.Empty

                _detailLines.Add(_deviceName & cdChar_Pipe & _deviceSerial & cdChar_Pipe & scan_start & cdChar_Pipe & a & cdChar_Pipe & CStr(c) & cdChar_Pipe & _
                      ik_descricao & cdChar_Pipe & serial_doc & cdChar_Pipe & serial & cdChar_Pipe & cartridge & cdChar_Pipe & CStr(ik_max_capacidade) & cdChar_Pipe & ink_color)

                SaveSupplyLevel(_deviceName, _deviceSerial, date_scan, system_description, object_family, a, _dh.Ink_Cartridge, _dh.Color_Cyan, ik_descricao, c5, serial_doc, ik_max_capacidade)

                ik_descricao = packet.Pdu.VbList(15).Value.ToString.Replace(cdChar_Pipe, String.Empty)
                ik_max_capacidade = CInt(packet.Pdu.VbList(16).Value.ToString)

                ink_color = _dh.Color_Magenta
                serial = String.Empty

                _detailLines.Add(_deviceName & cdChar_Pipe & _deviceSerial & cdChar_Pipe & scan_start & cdChar_Pipe & a & cdChar_Pipe & CStr(c) & cdChar_Pipe & _
                       ik_descricao & cdChar_Pipe & serial_doc & cdChar_Pipe & serial & cdChar_Pipe & cartridge & cdChar_Pipe & CStr(ik_max_capacidade) & cdChar_Pipe & ink_color)

                SaveSupplyLevel(_deviceName, _deviceSerial, date_scan, system_description, object_family, a, _dh.Ink_Cartridge, _dh.Color_Magenta, ik_descricao, c5, serial_doc, ik_max_capacidade)

                ik_descricao = packet.Pdu.VbList(17).Value.ToString.Replace(cdChar_Pipe, String.Empty)
                ik_max_capacidade = CInt(packet.Pdu.VbList(18).Value.ToString)

                ink_color = _dh.Color_Yellow
                serial = String.Empty

                _detailLines.Add(_deviceName & cdChar_Pipe & _deviceSerial & cdChar_Pipe & scan_start & cdChar_Pipe & a & cdChar_Pipe & CStr(c) & cdChar_Pipe & _
                       ik_descricao & cdChar_Pipe & serial_doc & cdChar_Pipe & serial & cdChar_Pipe & cartridge & cdChar_Pipe & CStr(ik_max_capacidade) & cdChar_Pipe & ink_color)

                SaveSupplyLevel(_deviceName, _deviceSerial, date_scan, system_description, object_family, a, _dh.Ink_Cartridge, _dh.Color_Yellow, ik_descricao, c5, serial_doc, ik_max_capacidade)

            Catch ex As Exception

                ' Each error entry is framed by cdStr_lineSix lines and holds a message constant,
                ' the target address and the exception message, each stamped with the current
                ' time.
                _errorLog.Add(cdStr_lineSix)
                _errorLog.Add(Format(Date.Now, cdDateFormat) & Msg396)
                _errorLog.Add(Format(Date.Now, cdDateFormat) & cdStr_lineFifteen & ThreadValue)
                _errorLog.Add(Format(Date.Now, cdDateFormat) & cdStr_lineFifteen & ex.Message)
                _errorLog.Add(cdStr_lineSix)

                GravaLogError()

            End Try

            ' Both alert calls sit outside the inner Try blocks. Only an SnmpException from them
            ' is caught, by the outer handler.
            Alertas = GetDeviceAlerts(ThreadValue, ThreadComunnity, ThreadVersion)

            Eventos = _deviceEvents.GetDeviceAlerts(ThreadValue, ThreadComunnity, ThreadVersion, a, _deviceName, _deviceSerial, c)

            Try

                ' The XML is written first; if it throws, SaveInventoryReport does not run for this
                ' device.
                WriteXMLData(ThreadValue, ThreadComunnity, ThreadVersion, object_family, system_description, a, scan_start)

                ' This call receives most of the values read earlier, including bl, step_01, c1,
                ' c2, ip and serial_number.
                SaveInventoryReport(_deviceName, _deviceSerial, scan_start, object_family, system_description, a, step_01, serial_number, bl, c1, c2, ThreadValue, ip, extra_info_1, extra_info_2)

            Catch ex As Exception

                _errorLog.Add(cdStr_lineSix)
                _errorLog.Add(Format(Date.Now, cdDateFormat) & Msg1214)
                _errorLog.Add(Format(Date.Now, cdDateFormat) & cdStr_lineFifteen & ThreadValue)
                _errorLog.Add(Format(Date.Now, cdDateFormat) & cdStr_lineFifteen & ex.Message)
                _errorLog.Add(cdStr_lineSix)

                GravaLogError()

            End Try

        Catch ex As SnmpException

            ' This entry uses the same framing as the inner handlers but reports Msg418, which
            ' marks a failure raised as SnmpException anywhere in the method.
            _errorLog.Add(cdStr_lineSix)
            _errorLog.Add(Format(Date.Now, cdDateFormat) & Msg418)
            _errorLog.Add(Format(Date.Now, cdDateFormat) & cdStr_lineFifteen & ThreadValue)
            _errorLog.Add(Format(Date.Now, cdDateFormat) & cdStr_lineFifteen & ex.Message)
            _errorLog.Add(cdStr_lineSix)

            GravaLogError()

        End Try

    End Sub

#End Region

End Class
