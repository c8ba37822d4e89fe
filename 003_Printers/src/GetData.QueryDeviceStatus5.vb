' Polls a printer over SNMP and turns its answers into report lines, toner records, alert lists
' and saved files for one device. Each method first sends a single Get for eight fixed varbinds,
' then issues separate QueryValueInt requests for page and sensor counters. It builds lines in the
' shared _reportLines buffer and hands the collected values to QueryTonerLevels, GetDeviceAlerts,
' _deviceEvents, WriteXMLData and SaveInventoryReport, in that order. Both methods use the class
' fields _deviceName, _deviceSerial and _dh, so these must be set before either is called. SNMP
' failures and failures while saving are written to _errorLog instead of being thrown.
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Performs a full poll that reports the page split, black level, drum life, fuser, I/O, jam,
    ''' reset, laser and cover counters before the toner and alert steps. NeedCont is accepted but
    ''' not read in this body. The varbind index used for each value depends on the order of the
    ''' VbList.Add calls inside the Using block.
    ''' </summary>
    Private Sub QueryDeviceCounters2(ByVal DeviceIP As String, ByVal Comunnity As String, ByVal SNMPVersion As String, ByVal NeedCont As Boolean)

        Try

            Dim varData As SnmpSharpNet.Pdu
            Dim packet As Object
            ' The community string is wrapped in an OctetString so AgentParameters can carry it as
            ' the credential for every request built with aparams.
            Dim ip As New OctetString(Comunnity)
            Dim aparams As New AgentParameters(ip)


            ' These two values are fixed resource strings, not read from the device; they go
            ' unchanged to SaveInventoryReport.
            Dim strPublicSupplyContainer As String = ResourceStrings.GetString(82443000)
            Dim strPrintSupplyMarkerClass As String = ResourceStrings.GetString(82437233)
            ' DateTime.Now is read twice with two formats: strDateTime stamps report lines, XML
            ' and the saved report, while strdate goes only to QueryTonerLevels.
            Dim strDateTime As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim strdate As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))


            ' Clearing both shared buffers makes each poll start empty, so lines from an earlier
            ' device are not mixed into this one.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The version text is upper-cased and trimmed before comparison, so " v2c " matches
            ' the same resource value as "V2C". This block mainly sets aparams.Version, because
            ' packet is replaced by the result of Request below. If no case matches, Version stays
            ' as the AgentParameters constructor left it.
            Select Case SNMPVersion.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    aparams.Version = SnmpSharpNet.SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    aparams.Version = SnmpSharpNet.SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    aparams.Version = SnmpSharpNet.SnmpVersion.Ver3
                    packet = New SnmpV3Packet
            End Select


            ' The target is UDP port 161 with a 2000 ms timeout and 1 retry. Using disposes the
            ' target's socket as soon as the single Get returns.
            Using oldip As New UdpTarget(New IpAddress(DeviceIP), 161, 2000, 1)
            varData = New Pdu(PduType.Get)
            ' SNMP returns varbinds in request order, so these eight adds fix the indexes 0 to 7
            ' read after the block; inserting or reordering an OID shifts every VbList(n) read
            ' below.
            varData.VbList.Add(ResourceStrings.GetString(82401073))
            varData.VbList.Add(ResourceStrings.GetString(82392063))
            varData.VbList.Add(ResourceStrings.GetString(82391976))
            varData.VbList.Add(ResourceStrings.GetString(82439209))
            varData.VbList.Add(ResourceStrings.GetString(82436139))
            varData.VbList.Add(ResourceStrings.GetString(82408234))
            varData.VbList.Add(ResourceStrings.GetString(82436187))
            varData.VbList.Add(ResourceStrings.GetString(82436163))

            ' Request blocks until a reply comes or the timeout and retry run out. packet is typed
            ' Object, so the Pdu and VbList accesses below are resolved at run time.
            packet = oldip.Request(varData, aparams)
            End Using

            'write result Datas
            Dim strModel As String = ResourceStrings.GetString(82408263)
            ' Index map from the request order: 0 status, 1 instance, 2 door warning, 3 no-paper
            ' warning, 4 paper code, 5 page count, 6 printer name, 7 description.
            Dim strStatus As String = packet.Pdu.VbList(0).Value.ToString()
            Dim strLowPaperWarning As String = String.Empty
            Dim strNoPaperWarning As String = packet.Pdu.VbList(3).Value.ToString()
            Dim strDoorOpenWarning As String = packet.Pdu.VbList(2).Value.ToString()
            Dim InstanceStr As String = packet.Pdu.VbList(1).Value.ToString()
            ' The varbind text is converted implicitly to Integer. A non-numeric value throws a
            ' cast exception, which the outer Catch does not handle, because it only catches
            ' SnmpException.
            Dim intNumberofPages As Integer = packet.Pdu.VbList(5).Value.ToString()
            ' Three resource-defined substrings are removed from the rendered value before
            ' HexToString decodes what remains; the description on the next line is cleaned the
            ' same way.
            Dim strPrinterName As String = HexToString(packet.Pdu.VbList(6).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim strDescription As String = HexToString(packet.Pdu.VbList(7).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' The paper code at index 4 is matched against five known values, each mapped to its
            ' own text. The first match wins, and a code outside the five leaves StrPaperErrors
            ' empty.
            Dim StrPaperErrors As String = String.Empty
            Dim LowPaperError As String = packet.Pdu.VbList(4).Value.ToString()
            If LowPaperError = ResourceStrings.GetString(82437027) Then
                StrPaperErrors = ResourceStrings.GetString(82436987)
            Else
                If LowPaperError = ResourceStrings.GetString(82437019) Then
                    StrPaperErrors = ResourceStrings.GetString(82436983)
                Else
                    If LowPaperError = ResourceStrings.GetString(82437011) Then
                        StrPaperErrors = ResourceStrings.GetString(82436965)
                    Else
                        If LowPaperError = ResourceStrings.GetString(82437003) Then
                            StrPaperErrors = ResourceStrings.GetString(82436958)
                        Else
                            If LowPaperError = ResourceStrings.GetString(82436995) Then
                                StrPaperErrors = ResourceStrings.GetString(82436943)
                            End If
                        End If
                    End If
                End If
            End If


            ' Every report line has the same layout: device name, serial, timestamp and instance
            ' joined by the same separator, then a label resource and the value. This first line
            ' carries the total page count.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & InstanceStr & ResourceStrings.GetString(82436922) & intNumberofPages)


            ' All counters start at 0 so that a value is defined even before its query result is
            ' assigned.
            Dim Black_Level As Integer = 0
            Dim Imaging_Drum_Remaining_Life As Integer = 0
            Dim intFuserStatus_Heater As Integer = 0
            Dim intFuserStatus_TemperatureControlHeater As Integer = 0
            Dim intPrinterIOError As Integer = 0
            Dim intDejamResetcommand As Integer = 0
            Dim intDejamResetOK As Integer = 0
            Dim intMaterialJam2_SupplyError As Integer = 0
            Dim intExecuteResetOK As Integer = 0
            Dim intLaserError As Integer = 0
            Dim Total_Cyan_Pages As Integer = 0
            Dim Total_Tray_Pages As Integer = 0
            Dim intCoverOpen_FrontCover As Integer = 0
            Dim intCoverOpen_Tray1Hatch As Integer = 0


            ' The tray figure is the sum of two separate counter queries. For example, 300 from
            ' the first and 200 from the second give Total_Tray_Pages = 500.
            Total_Tray_Pages = QueryValueInt(DeviceIP, Comunnity, SNMPVersion, ResourceStrings.GetString(82408471)) + QueryValueInt(DeviceIP, Comunnity, SNMPVersion, ResourceStrings.GetString(82409131))

            ' The remainder is whatever the total counter holds beyond the tray sum. With 1000
            ' total pages and 500 tray pages, Total_Cyan_Pages = 500, and it goes negative if the
            ' tray sum exceeds the total.
            Total_Cyan_Pages = intNumberofPages - Total_Tray_Pages


            ' Each QueryValueInt call takes the device address, community and version again, so
            ' every counter is fetched in its own round trip rather than in the batched Get above.
            Black_Level = QueryValueInt(DeviceIP, Comunnity, SNMPVersion, ResourceStrings.GetString(82408518))
            Imaging_Drum_Remaining_Life = QueryValueInt(DeviceIP, Comunnity, SNMPVersion, ResourceStrings.GetString(82348143))
            intFuserStatus_Heater = QueryValueInt(DeviceIP, Comunnity, SNMPVersion, ResourceStrings.GetString(82349066))
            intFuserStatus_TemperatureControlHeater = QueryValueInt(DeviceIP, Comunnity, SNMPVersion, ResourceStrings.GetString(82349531))
            intPrinterIOError = QueryValueInt(DeviceIP, Comunnity, SNMPVersion, ResourceStrings.GetString(82348559))
            intDejamResetcommand = QueryValueInt(DeviceIP, Comunnity, SNMPVersion, ResourceStrings.GetString(82349020))
            intDejamResetOK = QueryValueInt(DeviceIP, Comunnity, SNMPVersion, ResourceStrings.GetString(82348973))
            intMaterialJam2_SupplyError = QueryValueInt(DeviceIP, Comunnity, SNMPVersion, ResourceStrings.GetString(82349480))
            intExecuteResetOK = QueryValueInt(DeviceIP, Comunnity, SNMPVersion, ResourceStrings.GetString(82349433))
            intLaserError = QueryValueInt(DeviceIP, Comunnity, SNMPVersion, ResourceStrings.GetString(82349398))
            intCoverOpen_FrontCover = QueryValueInt(DeviceIP, Comunnity, SNMPVersion, ResourceStrings.GetString(82409325))
            intCoverOpen_Tray1Hatch = QueryValueInt(DeviceIP, Comunnity, SNMPVersion, ResourceStrings.GetString(82409273))


            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & InstanceStr & ResourceStrings.GetString(82443894) & Total_Tray_Pages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & InstanceStr & ResourceStrings.GetString(82443870) & Total_Cyan_Pages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & InstanceStr & ResourceStrings.GetString(82380239) & Black_Level)
            ' These two lines write the literal value 0 under their labels instead of a queried
            ' counter.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & InstanceStr & ResourceStrings.GetString(82380222) & 0)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & InstanceStr & ResourceStrings.GetString(82380196) & 0)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & InstanceStr & ResourceStrings.GetString(82379870) & Imaging_Drum_Remaining_Life)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & InstanceStr & ResourceStrings.GetString(82349351) & intFuserStatus_Heater)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & InstanceStr & ResourceStrings.GetString(82395569) & intFuserStatus_TemperatureControlHeater)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & InstanceStr & ResourceStrings.GetString(82349334) & intPrinterIOError)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & InstanceStr & ResourceStrings.GetString(82349820) & intDejamResetcommand)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & InstanceStr & ResourceStrings.GetString(82349795) & intDejamResetOK)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & InstanceStr & ResourceStrings.GetString(82349782) & intMaterialJam2_SupplyError)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & InstanceStr & ResourceStrings.GetString(82349754) & intExecuteResetOK)
            ' Tray hatch is reported before front cover, which is the reverse of the order in
            ' which they were queried.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & InstanceStr & ResourceStrings.GetString(82401323) & intLaserError)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & InstanceStr & ResourceStrings.GetString(82390642) & intCoverOpen_Tray1Hatch)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & InstanceStr & ResourceStrings.GetString(82437485) & intCoverOpen_FrontCover)

            ' QueryTonerLevels runs once per supply, each call with its own three resource
            ' strings. Cyan, magenta, yellow and black use _dh.Toner, and the fifth call uses
            ' _dh.Waste_Toner with _dh.Color_Na. All five receive the same page totals, status,
            ' model, serial and instance.
            QueryTonerLevels(DeviceIP, Comunnity, SNMPVersion, strdate, intNumberofPages, Total_Cyan_Pages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, strStatus, strModel, _deviceSerial, InstanceStr)
            QueryTonerLevels(DeviceIP, Comunnity, SNMPVersion, strdate, intNumberofPages, Total_Cyan_Pages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, strStatus, strModel, _deviceSerial, InstanceStr)
            QueryTonerLevels(DeviceIP, Comunnity, SNMPVersion, strdate, intNumberofPages, Total_Cyan_Pages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, strStatus, strModel, _deviceSerial, InstanceStr)
            QueryTonerLevels(DeviceIP, Comunnity, SNMPVersion, strdate, intNumberofPages, Total_Cyan_Pages, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, strStatus, strModel, _deviceSerial, InstanceStr)
            QueryTonerLevels(DeviceIP, Comunnity, SNMPVersion, strdate, intNumberofPages, Total_Cyan_Pages, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), _dh.Waste_Toner, _dh.Color_Na, strStatus, strModel, _deviceSerial, InstanceStr)

            ' Alertas and Eventos are class-level results. The second call also receives the
            ' instance, name, serial and page count so its records can be tied to this device.
            Alertas = GetDeviceAlerts(DeviceIP, Comunnity, SNMPVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(DeviceIP, Comunnity, SNMPVersion, InstanceStr, _deviceName, _deviceSerial, intNumberofPages)

            ' Saving has its own handler, so an XML or report-save error is logged and the method
            ' ends normally without reaching the SNMP handler.
            Try


                WriteXMLData(DeviceIP, Comunnity, SNMPVersion, strModel, strStatus, InstanceStr, strDateTime)
                SaveInventoryReport(_deviceName, _deviceSerial, strDateTime, strModel, strStatus, InstanceStr, strLowPaperWarning, strNoPaperWarning, StrPaperErrors, strDescription, strPrinterName, DeviceIP, strDoorOpenWarning, strPublicSupplyContainer, strPrintSupplyMarkerClass)

            Catch ex As Exception
                ' The log entry is framed by the same separator line above and below, with a
                ' timestamped message, the device IP and the exception text between them;
                ' GravaLogError is then called.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & DeviceIP)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' Only SnmpException is caught here. Other exceptions raised outside the inner Try,
            ' such as a failed Integer conversion, leave this method uncaught.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & DeviceIP)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try


    End Sub

    ''' <summary>
    ''' Performs the shorter poll: the same batched Get, paper mapping, toner, alert and save steps
    ''' as QueryDeviceCounters2, but only the page split, black level and two cover counters are
    ''' queried and reported. NeedCont is not read here either.
    ''' </summary>
    Private Sub QueryDeviceStatus5(ByVal DeviceIP As String, ByVal Comunnity As String, ByVal SNMPVersion As String, ByVal NeedCont As Boolean)

        Try

            Dim varData As SnmpSharpNet.Pdu
            Dim packet As Object
            Dim ip As New OctetString(Comunnity)
            Dim aparams As New AgentParameters(ip)


            Dim strPublicSupplyContainer As String = ResourceStrings.GetString(82443000)
            Dim strPrintSupplyMarkerClass As String = ResourceStrings.GetString(82437233)
            Dim strDateTime As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim strdate As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))


            _reportLines.Clear()
            _detailLines.Clear()

            ' The same version selection as in the full poll. Version strings must match the same
            ' three resource values, or aparams keeps its constructor version.
            Select Case SNMPVersion.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    aparams.Version = SnmpSharpNet.SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    aparams.Version = SnmpSharpNet.SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    aparams.Version = SnmpSharpNet.SnmpVersion.Ver3
                    packet = New SnmpV3Packet
            End Select


            ' The request list is identical to the full poll, so indexes 0 to 7 below have the
            ' same meaning; changing one method's order without the other would make their reports
            ' disagree.
            Using oldip As New UdpTarget(New IpAddress(DeviceIP), 161, 2000, 1)
            varData = New Pdu(PduType.Get)
            varData.VbList.Add(ResourceStrings.GetString(82401073))
            varData.VbList.Add(ResourceStrings.GetString(82392063))
            varData.VbList.Add(ResourceStrings.GetString(82391976))
            varData.VbList.Add(ResourceStrings.GetString(82439209))
            varData.VbList.Add(ResourceStrings.GetString(82436139))
            varData.VbList.Add(ResourceStrings.GetString(82408234))
            varData.VbList.Add(ResourceStrings.GetString(82436187))
            varData.VbList.Add(ResourceStrings.GetString(82436163))

            packet = oldip.Request(varData, aparams)
            End Using

            'write result Datas
            Dim strModel As String = ResourceStrings.GetString(82408263)
            Dim strStatus As String = packet.Pdu.VbList(0).Value.ToString()
            Dim strLowPaperWarning As String = String.Empty
            Dim strNoPaperWarning As String = packet.Pdu.VbList(3).Value.ToString()
            Dim strDoorOpenWarning As String = packet.Pdu.VbList(2).Value.ToString()
            Dim InstanceStr As String = packet.Pdu.VbList(1).Value.ToString()
            ' Implicit String to Integer conversion; a non-numeric page count throws an exception
            ' that the outer Catch will not handle.
            Dim intNumberofPages As Integer = packet.Pdu.VbList(5).Value.ToString()
            Dim strPrinterName As String = HexToString(packet.Pdu.VbList(6).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim strDescription As String = HexToString(packet.Pdu.VbList(7).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))


            ' Same five-way mapping of the paper code as in the full poll; an unknown code yields
            ' an empty string.
            Dim StrPaperErrors As String = String.Empty
            Dim LowPaperError As String = packet.Pdu.VbList(4).Value.ToString()
            If LowPaperError = ResourceStrings.GetString(82437027) Then
                StrPaperErrors = ResourceStrings.GetString(82436987)
            Else
                If LowPaperError = ResourceStrings.GetString(82437019) Then
                    StrPaperErrors = ResourceStrings.GetString(82436983)
                Else
                    If LowPaperError = ResourceStrings.GetString(82437011) Then
                        StrPaperErrors = ResourceStrings.GetString(82436965)
                    Else
                        If LowPaperError = ResourceStrings.GetString(82437003) Then
                            StrPaperErrors = ResourceStrings.GetString(82436958)
                        Else
                            If LowPaperError = ResourceStrings.GetString(82436995) Then
                                StrPaperErrors = ResourceStrings.GetString(82436943)
                            End If
                        End If
                    End If
                End If
            End If


            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & InstanceStr & ResourceStrings.GetString(82436922) & intNumberofPages)


            ' Only five counters are kept in this variant, and each one is reported below.
            Dim Black_Level As Integer = 0
            Dim Total_Cyan_Pages As Integer = 0
            Dim Total_Tray_Pages As Integer = 0
            Dim intCoverOpen_FrontCover As Integer = 0
            Dim intCoverOpen_Tray1Hatch As Integer = 0


            ' Same split as the full poll: two tray counters summed, then subtracted from the
            ' total page count, e.g. 1000 - (300 + 200) = 500.
            Total_Tray_Pages = QueryValueInt(DeviceIP, Comunnity, SNMPVersion, ResourceStrings.GetString(82408471)) + QueryValueInt(DeviceIP, Comunnity, SNMPVersion, ResourceStrings.GetString(82409131))
            Total_Cyan_Pages = intNumberofPages - Total_Tray_Pages


            ' Cover states are read after the black level, each with its own request.
            Black_Level = QueryValueInt(DeviceIP, Comunnity, SNMPVersion, ResourceStrings.GetString(82408518))

            intCoverOpen_FrontCover = QueryValueInt(DeviceIP, Comunnity, SNMPVersion, ResourceStrings.GetString(82409325))
            intCoverOpen_Tray1Hatch = QueryValueInt(DeviceIP, Comunnity, SNMPVersion, ResourceStrings.GetString(82409273))


            ' Five report lines follow, sharing the name, serial, timestamp and instance prefix
            ' used by the page-count line above.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & InstanceStr & ResourceStrings.GetString(82443894) & Total_Tray_Pages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & InstanceStr & ResourceStrings.GetString(82443870) & Total_Cyan_Pages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & InstanceStr & ResourceStrings.GetString(82380239) & Black_Level)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & InstanceStr & ResourceStrings.GetString(82390642) & intCoverOpen_Tray1Hatch)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDateTime & ResourceStrings.GetString(82438990) & InstanceStr & ResourceStrings.GetString(82437485) & intCoverOpen_FrontCover)

            ' The toner and waste-toner calls match the full poll exactly, so both variants
            ' produce the same set of supply records.
            QueryTonerLevels(DeviceIP, Comunnity, SNMPVersion, strdate, intNumberofPages, Total_Cyan_Pages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, strStatus, strModel, _deviceSerial, InstanceStr)
            QueryTonerLevels(DeviceIP, Comunnity, SNMPVersion, strdate, intNumberofPages, Total_Cyan_Pages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, strStatus, strModel, _deviceSerial, InstanceStr)
            QueryTonerLevels(DeviceIP, Comunnity, SNMPVersion, strdate, intNumberofPages, Total_Cyan_Pages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, strStatus, strModel, _deviceSerial, InstanceStr)
            QueryTonerLevels(DeviceIP, Comunnity, SNMPVersion, strdate, intNumberofPages, Total_Cyan_Pages, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, strStatus, strModel, _deviceSerial, InstanceStr)
            QueryTonerLevels(DeviceIP, Comunnity, SNMPVersion, strdate, intNumberofPages, Total_Cyan_Pages, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), _dh.Waste_Toner, _dh.Color_Na, strStatus, strModel, _deviceSerial, InstanceStr)

            ' Alerts and events are gathered after the report lines are built and before anything
            ' is saved.
            Alertas = GetDeviceAlerts(DeviceIP, Comunnity, SNMPVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(DeviceIP, Comunnity, SNMPVersion, InstanceStr, _deviceName, _deviceSerial, intNumberofPages)

            Try


                ' WriteXMLData runs before SaveInventoryReport. If it throws, the inventory report
                ' is not saved for this poll.
                WriteXMLData(DeviceIP, Comunnity, SNMPVersion, strModel, strStatus, InstanceStr, strDateTime)
                SaveInventoryReport(_deviceName, _deviceSerial, strDateTime, strModel, strStatus, InstanceStr, strLowPaperWarning, strNoPaperWarning, StrPaperErrors, strDescription, strPrinterName, DeviceIP, strDoorOpenWarning, strPublicSupplyContainer, strPrintSupplyMarkerClass)

            Catch ex As Exception
                ' Save failures are logged with the same framing and messages as in the full poll,
                ' followed by GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & DeviceIP)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' SNMP failures get a different message resource from save failures, so the log shows
            ' which stage failed.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & DeviceIP)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try


    End Sub


End Class
