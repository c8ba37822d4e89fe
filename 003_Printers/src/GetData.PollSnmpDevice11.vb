' Partial GetData members that poll one network printer over SNMP and turn the answers into report
' lines, consumable records, an XML dump and an inventory entry. PollSnmpDevice11 sends one Get
' request that carries six OIDs and reads the replies by position. It then makes further
' single-value queries for page counters and for each consumable. ReadDeviceStatus3 reads every
' value with its own QueryValueText call, then queries toner for four colours and collects alerts
' and events. Both methods begin by clearing the shared _reportLines and _detailLines lists, and
' both read the fields _deviceName and _deviceSerial, which must be set before the call. Output
' failures are logged to _errorLog through an inner handler, and only SnmpException is caught at
' the outer level.
Imports SnmpSharpNet

Imports TorneRo.Resources.Library

Partial Public Class GetData


    Private Sub PollSnmpDevice11(ByVal lp_printIP As String, _
                                 ByVal lp_Comunity As String, _
                                 ByVal lp_Version As String, _
                                 ByVal lp_firstTime As Boolean)
        ' Only SnmpException is caught by this block. An InvalidCastException from CInt below, or
        ' any other exception raised outside the inner Try, leaves the method.
        Try

            ' DeviceHomolog is a shared field: this path sets it to a fixed resource text, while
            ' ReadDeviceStatus3 clears it.
            DeviceHomolog = ResourceStrings.GetString(82437252)
            Dim ln_PrinterStatus As Integer
            Dim ls_ReadStatus As String
            Dim _obj As Object
            Dim desc, ls_Version, ls_HdrProcessDate As String
            Dim t_Pdu As SnmpSharpNet.Pdu
            Dim ls_HdrDevHours, printStatusTxt, sysName As String

            ' SNMP community code
            Dim t_CommCode As New SnmpSharpNet.OctetString(lp_Comunity)

            ' The community string is the only credential placed in the parameters; the Select
            ' Case below sets the version afterwards.
            Dim t_SNMPparam As New SnmpSharpNet.AgentParameters(t_CommCode)

            Dim ls_PrinterName = ResourceStrings.GetString(82439336)
            Dim ls_Printermodel = ResourceStrings.GetString(82439333)

            ' Both timestamps come from Now but use different resource formats. ls_HdrDevHours
            ' stamps every report line, and the error log uses the same format; ls_HdrProcessDate
            ' goes only to the consumable queries.
            ls_HdrDevHours = Format(Now, ResourceStrings.GetString(82439080))
            ls_HdrProcessDate = Format(Now, ResourceStrings.GetString(82413824))

            ' Clear the arraylists
            _reportLines.Clear()
            ' Both lists are shared with the rest of GetData, so they must be cleared before any
            ' Add in this method, or lines from the previous device would remain.
            _detailLines.Clear()

            ' Set SNMP version
            Select Case lp_Version.ToUpper.Trim
                ' The version text is trimmed and upper-cased before matching, so lowercase or
                ' padded input still reaches its case. A value that matches no case leaves Version
                ' as it was when the parameters were constructed.
                Case ResourceStrings.GetString(82414588)
                    t_SNMPparam.Version = SnmpSharpNet.SnmpVersion.Ver1
                    _obj = New SnmpSharpNet.SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    t_SNMPparam.Version = SnmpSharpNet.SnmpVersion.Ver2
                    _obj = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    t_SNMPparam.Version = SnmpSharpNet.SnmpVersion.Ver3
                    _obj = New SnmpSharpNet.SnmpV3Packet
            End Select

            Dim t_ipAdd As New SnmpSharpNet.IpAddress(lp_printIP)
            ' Port 161 is the standard SNMP agent port. The 2000 ms timeout and single retry limit
            ' how long an unresponsive printer can hold up this call.
            Dim t_Target As New SnmpSharpNet.UdpTarget(CType(t_ipAdd, System.Net.IPAddress), 161, 2000, 1)
            t_Pdu = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            ' The six OIDs are added in a fixed order, and the CallByName reads below address the
            ' replies by position 0 through 5. Reordering these lines changes which value lands in
            ' each variable.
            t_Pdu.VbList.Add(ResourceStrings.GetString(82386066))
            t_Pdu.VbList.Add(ResourceStrings.GetString(82439233))
            t_Pdu.VbList.Add(ResourceStrings.GetString(82442456))
            t_Pdu.VbList.Add(ResourceStrings.GetString(82442432))
            t_Pdu.VbList.Add(ResourceStrings.GetString(82439498))
            t_Pdu.VbList.Add(ResourceStrings.GetString(82390088))

            Try
                ' The reply object replaces the packet created by the version match. Finally
                ' closes the target whether the request succeeds or throws, and a thrown
                ' SnmpException then reaches the outer Catch.
                _obj = t_Target.Request(t_Pdu, t_SNMPparam)
            Finally
                t_Target.Close()
            End Try

            ' Late-bound read: three property names held in resources are resolved at run time on
            ' the reply, and the middle one takes an index. Index 0 here selects the entry for the
            ' first OID added above.
            desc = CallByName(CallByName(CallByName(_obj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ls_Version = ResourceStrings.GetString(82408263)

            Dim nameModel = CallByName(CallByName(CallByName(_obj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Dim nameLocation = CallByName(CallByName(CallByName(_obj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Index 4 is the fifth OID in the request.
            Dim sysUpTime = CallByName(CallByName(CallByName(_obj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString  ' UP Time

            '  Print Status
            printStatusTxt = String.Empty
            ' The value at index 3 is matched against five resource texts to choose
            ' printStatusTxt. Any other value leaves printStatusTxt empty, and it is passed on to
            ' SaveInventoryReport either way.
            sysName = CallByName(CallByName(CallByName(_obj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Select Case sysName
                Case ResourceStrings.GetString(82437027)
                    printStatusTxt = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    printStatusTxt = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    printStatusTxt = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    printStatusTxt = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    printStatusTxt = ResourceStrings.GetString(82436943)
            End Select

            ls_ReadStatus = CallByName(CallByName(CallByName(_obj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' Initialize defaults
            Dim copyStatusTxt As String = String.Empty
            Dim coverTrayStatusTxt As String = String.Empty
            Dim printModelStatusTxt As String = String.Empty

            ' CInt needs the reply text at index 4 to be numeric; otherwise it throws
            ' InvalidCastException, which the SnmpException handler does not catch. The number
            ' goes into the first report line and is passed twice to each PollDeviceCounters call.
            ln_PrinterStatus = CInt(CallByName(CallByName(CallByName(_obj, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' Each counter is fetched by its own QueryValueInt request, so three more round trips
            ' to the device follow the combined Get.
            Dim ln_PrinterTotalPagesPB As Integer = QueryValueInt(lp_printIP, lp_Comunity, lp_Version, ResourceStrings.GetString(82408471))
            Dim ln_PrinterTotalPagesColor As Integer = QueryValueInt(lp_printIP, lp_Comunity, lp_Version, ResourceStrings.GetString(82409131))
            Dim ln_ReadTrayPageCout As Integer = QueryValueInt(lp_printIP, lp_Comunity, lp_Version, ResourceStrings.GetString(82409325))

            ' Every report line has the same shape. Device name, serial, timestamp and read status
            ' are joined by the separator resource, then a label resource and the number follow.
            ' For example, a counter of 1500 ends its line with the label followed by 1500.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ls_HdrDevHours + _
                ResourceStrings.GetString(82438990) + ls_ReadStatus + ResourceStrings.GetString(82436922) + CStr(ln_PrinterStatus))

            ' Gather the total pages information
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ls_HdrDevHours + _
                ResourceStrings.GetString(82438990) + ls_ReadStatus + ResourceStrings.GetString(82437526) + CStr(ln_PrinterTotalPagesPB))

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ls_HdrDevHours + _
                ResourceStrings.GetString(82438990) + ls_ReadStatus + ResourceStrings.GetString(82437538) + CStr(ln_PrinterTotalPagesColor))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ls_HdrDevHours + _
                ResourceStrings.GetString(82438990) + ls_ReadStatus + ResourceStrings.GetString(82437485) + CStr(ln_ReadTrayPageCout))

            ' Consumables
            PollDeviceCounters(lp_printIP, lp_Comunity, lp_Version, ls_HdrProcessDate, ln_PrinterStatus, ln_PrinterStatus, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, desc, ls_Version, _deviceSerial, ls_ReadStatus, False)
            ' The eight consumable calls differ in their three OID resources, the component, the
            ' colour and the final flag. Only the toner call above passes False for the flag; the
            ' other seven pass True.
            PollDeviceCounters(lp_printIP, lp_Comunity, lp_Version, ls_HdrProcessDate, ln_PrinterStatus, ln_PrinterStatus, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, desc, ls_Version, _deviceSerial, ls_ReadStatus, True)
            PollDeviceCounters(lp_printIP, lp_Comunity, lp_Version, ls_HdrProcessDate, ln_PrinterStatus, ln_PrinterStatus, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Developing_Unit, _dh.Color_Black, desc, ls_Version, _deviceSerial, ls_ReadStatus, True)
            PollDeviceCounters(lp_printIP, lp_Comunity, lp_Version, ls_HdrProcessDate, ln_PrinterStatus, ln_PrinterStatus, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Developer, _dh.Color_Black, desc, ls_Version, _deviceSerial, ls_ReadStatus, True)
            ' From here on the colour argument is Color_Na instead of Color_Black.
            PollDeviceCounters(lp_printIP, lp_Comunity, lp_Version, ls_HdrProcessDate, ln_PrinterStatus, ln_PrinterStatus, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Fuser, _dh.Color_Na, desc, ls_Version, _deviceSerial, ls_ReadStatus, True)
            PollDeviceCounters(lp_printIP, lp_Comunity, lp_Version, ls_HdrProcessDate, ln_PrinterStatus, ln_PrinterStatus, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Transfer_Roller, _dh.Color_Na, desc, ls_Version, _deviceSerial, ls_ReadStatus, True)
            ' Ozone filter
            PollDeviceCounters(lp_printIP, lp_Comunity, lp_Version, ls_HdrProcessDate, ln_PrinterStatus, ln_PrinterStatus, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), CStr(_dh.Konica_Ozone_Filter), _dh.Color_Na, desc, ls_Version, _deviceSerial, ls_ReadStatus, True)
            PollDeviceCounters(lp_printIP, lp_Comunity, lp_Version, ls_HdrProcessDate, ln_PrinterStatus, ln_PrinterStatus, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Paper_Dust, _dh.Color_Na, desc, ls_Version, _deviceSerial, ls_ReadStatus, True)

            ' Output writing has its own handler, so a failure in WriteXMLData or
            ' SaveInventoryReport is logged and not thrown further. If WriteXMLData throws,
            ' SaveInventoryReport is skipped.
            Try
                WriteXMLData(lp_printIP, lp_Comunity, lp_Version, ls_Version, desc, ls_ReadStatus, ls_HdrDevHours)
                ' copyStatusTxt, coverTrayStatusTxt and printModelStatusTxt are still empty here;
                ' only printStatusTxt can carry a value, set by the status match.
                SaveInventoryReport(_deviceName, _deviceSerial, ls_HdrDevHours, ls_Version, desc, ls_ReadStatus, printModelStatusTxt, nameLocation, printStatusTxt, copyStatusTxt, coverTrayStatusTxt, lp_printIP, nameModel, ls_PrinterName, ls_Printermodel)
            Catch ex As Exception
                ' The error block opens and closes with the same marker line and has timestamped
                ' lines between them; GravaLogError is called only after the whole block is added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException

            ' The SNMP error block also records the printer address, so the failing device can be
            ' identified in the log.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82392920))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + lp_printIP)
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try


    End Sub

    ''' <summary>
    ''' Queries each value with a separate request, builds three page-count lines, queries four
    ''' toner colours, gathers alerts and events, and writes the XML and inventory outputs.
    ''' </summary>
    Private Sub ReadDeviceStatus3(ByVal lp_printIP As String, _
                                  ByVal lp_Comunity As String, _
                                  ByVal lp_Version As String, _
                                  ByVal lp_firstTime As Boolean)

        ' The outer handler only traces an SnmpException through _logger and adds nothing to
        ' _errorLog. Numeric conversion failures below are not caught here.
        Try

            ' The trace messages mark each stage, so a log that stops after a given message shows
            ' where processing ended.
            _logger.TraceLog(ResourceStrings.GetString(82349949), ResourceStrings.GetString(82379739))

            ' Reset here because the homologation text for this path goes to SaveInventoryReport
            ' through ls_deviceHomolog, not through this field.
            DeviceHomolog = String.Empty

            ' Clear the arraylists
            _reportLines.Clear()
            _detailLines.Clear()


            _logger.TraceLog(ResourceStrings.GetString(82349949), ResourceStrings.GetString(82379712))

            Dim ls_PrinterName As String
            Dim ln_PrinterTotalPages As Integer

            ' Model Type
            Dim ls_Version = ResourceStrings.GetString(82408263)

            ' Read from device
            Dim ls_Printermodel = QueryValueText(lp_printIP, lp_Comunity, lp_Version, ResourceStrings.GetString(82412659))
            ' Every QueryValueText call is a separate SNMP request to the same address, so this
            ' method makes far more round trips than PollSnmpDevice11.
            ls_PrinterName = QueryValueText(lp_printIP, lp_Comunity, lp_Version, ResourceStrings.GetString(82390088))
            Dim ls_PrinterTotalPages As Integer
            Dim ls_HdrDevDate, readStatus, ls_HdrProcessDate As String
            Dim t_PageCountsColumns As Integer
            Dim nameModel = QueryValueText(lp_printIP, lp_Comunity, lp_Version, ResourceStrings.GetString(82439233))
            Dim nameLocation = QueryValueText(lp_printIP, lp_Comunity, lp_Version, ResourceStrings.GetString(82442456))
            ' Every occurrence of a resource string is removed from the device text before
            ' HexToString converts it. The result becomes the homolog argument of
            ' SaveInventoryReport.
            Dim ls_deviceHomolog = HexToString(QueryValueText(lp_printIP, lp_Comunity, lp_Version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim ls_deviceDetail = HexToString(QueryValueText(lp_printIP, lp_Comunity, lp_Version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim ls_printLocation = QueryValueText(lp_printIP, lp_Comunity, lp_Version, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)

            Dim ls_SectorPrinter As String = String.Empty

            ls_HdrDevDate = Format(Now, ResourceStrings.GetString(82439080))
            ls_HdrProcessDate = Format(Now, ResourceStrings.GetString(82413824))
            Dim ls_DefaultName = ResourceStrings.GetString(82443000)
            Dim ls_DefaultModel = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82349949), ResourceStrings.GetString(82379703))

            ln_PrinterTotalPages = 0
            ' CType from String to Integer throws InvalidCastException when the reply is not
            ' numeric, including empty text. That exception is not an SnmpException, so it leaves
            ' the method.
            Dim ln_PowerOnCount As Integer = CType(QueryValueText(lp_printIP, lp_Comunity, lp_Version, ResourceStrings.GetString(82409273)), Integer)
            ls_PrinterTotalPages = CType(QueryValueText(lp_printIP, lp_Comunity, lp_Version, ResourceStrings.GetString(82408552)), Integer)
            t_PageCountsColumns = CType(QueryValueText(lp_printIP, lp_Comunity, lp_Version, ResourceStrings.GetString(82409131)), Integer)
            ' The total is the sum of the two counters. For example, 1200 from the first query and
            ' 300 from the second give ln_PrinterTotalPages = 1500.
            ln_PrinterTotalPages = ls_PrinterTotalPages + t_PageCountsColumns

            ' The three lines hold the total, then the second counter, then the first, each after
            ' its own label. ls_PrinterName fills the position that holds the read status in
            ' PollSnmpDevice11.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ls_HdrDevDate + _
                ResourceStrings.GetString(82438990) + ls_PrinterName + ResourceStrings.GetString(82436922) + CStr(ln_PrinterTotalPages))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ls_HdrDevDate + _
                ResourceStrings.GetString(82438990) + ls_PrinterName + ResourceStrings.GetString(82443894) + CStr(t_PageCountsColumns))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ls_HdrDevDate + _
                ResourceStrings.GetString(82438990) + ls_PrinterName + ResourceStrings.GetString(82443870) + CStr(ls_PrinterTotalPages))

            _logger.TraceLog(ResourceStrings.GetString(82434691), ResourceStrings.GetString(82379679))

            readStatus = QueryValueText(lp_printIP, lp_Comunity, lp_Version, ResourceStrings.GetString(82442432))
            Select Case readStatus
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            _logger.TraceLog(ResourceStrings.GetString(82434691), ResourceStrings.GetString(82379655))

            ' Four toner queries, one per colour: cyan, magenta, yellow and black. Each receives
            ' both the summed total and the first counter, so changing the total formula affects
            ' all four.
            QueryCountedSupply(lp_printIP, lp_Comunity, lp_Version, ls_HdrProcessDate, ln_PrinterTotalPages, ls_PrinterTotalPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82443236), _dh.Toner, _dh.Color_Cyan, ls_Printermodel, ls_Version, _deviceSerial, ls_PrinterName)
            QueryCountedSupply(lp_printIP, lp_Comunity, lp_Version, ls_HdrProcessDate, ln_PrinterTotalPages, ls_PrinterTotalPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82443088), _dh.Toner, _dh.Color_Magenta, ls_Printermodel, ls_Version, _deviceSerial, ls_PrinterName)
            QueryCountedSupply(lp_printIP, lp_Comunity, lp_Version, ls_HdrProcessDate, ln_PrinterTotalPages, ls_PrinterTotalPages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82443468), _dh.Toner, _dh.Color_Yellow, ls_Printermodel, ls_Version, _deviceSerial, ls_PrinterName)
            QueryCountedSupply(lp_printIP, lp_Comunity, lp_Version, ls_HdrProcessDate, ln_PrinterTotalPages, ls_PrinterTotalPages, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82443320), _dh.Toner, _dh.Color_Black, ls_Printermodel, ls_Version, _deviceSerial, ls_PrinterName)

            ' Alertas comes from this class's GetDeviceAlerts. Eventos comes from the method of
            ' the same name on _deviceEvents, which also receives the name, serial and total page
            ' count.
            Alertas = GetDeviceAlerts(lp_printIP, lp_Comunity, lp_Version)
            Eventos = _deviceEvents.GetDeviceAlerts(lp_printIP, lp_Comunity, lp_Version, ls_PrinterName, _deviceName, _deviceSerial, ln_PrinterTotalPages)

            Try
                WriteXMLData(lp_printIP, lp_Comunity, lp_Version, ls_Version, ls_Printermodel, ls_PrinterName, ls_HdrDevDate)
                ' Commas become # in the homolog, detail and model texts before saving;
                ' nameLocation and the other values are passed as read. The status argument is
                ' String.Empty, and the two resource defaults fill the name and model positions.
                SaveInventoryReport(_deviceName, _deviceSerial, ls_HdrDevDate, ls_Version, ls_Printermodel, ls_PrinterName, ls_SectorPrinter, nameLocation, String.Empty, ls_deviceHomolog.Replace(","c, "#"c), ls_deviceDetail.Replace(","c, "#"c), lp_printIP, nameModel.Replace(","c, "#"c), ls_DefaultName, ls_DefaultModel)
            Catch ex As Exception
                ' This is the same framed error block as in PollSnmpDevice11, added before
                ' GravaLogError is called.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' Here the SNMP error reaches only the trace log, with its message appended to a
            ' resource text.
            _logger.TraceLog(ResourceStrings.GetString(82430350), ResourceStrings.GetString(82379631) + ex.Message)

        End Try

    End Sub

End Class
