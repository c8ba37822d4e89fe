' Two routines of the partial GetData class poll one device over SNMP and turn its replies into
' counter report lines, supply readings, alerts, events and an inventory record. Each routine
' clears the shared _reportLines and _detailLines lists, reads identity text through
' QueryValueText (hex-encoded fields also pass through HexToString), reads counters through
' QueryValueInt, and then appends counter lines to _reportLines. After that, supply polling goes
' to PollPrinterStatus, alerts come from GetDeviceAlerts and events come from _deviceEvents.
' WriteXMLData and SaveInventoryReport run last, after the lists are filled. CollectCounterData2
' reads more counters and supplies than CollectDeviceData15, and it logs output failures to
' _errorLog instead of ending the run.
Imports System.Text

Imports TorneRo.Resources.Library
Imports SnmpSharpNet
Partial Public Class GetData

#Region "Metodos Obrigatórios"

    ''' <summary>
    ''' Collects one total page counter and polls one supply group. The same resource key serves as
    ''' the trace category and as sModelName, so log entries and the model name share that text.
    ''' </summary>
    Private Sub CollectDeviceData15(ByVal sIP As String, ByVal sCommunity As String, ByVal sVersion As String, ByVal bWalkMode As Boolean)

        Try
            _logger.TraceLog(ResourceStrings.GetString(82361522), ResourceStrings.GetString(82379739))

            ' DeviceHomolog gets the same fixed resource text in both routines.
            DeviceHomolog = ResourceStrings.GetString(82437252)

            ' Both lists are cleared before any Add, so lines from a previously polled device
            ' never mix into this device's report.
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82361522), ResourceStrings.GetString(82379712))

            Dim sSerialNo As String
            Dim sPrinterStatus As String
            Dim iPagesCountTotal As Integer
            Dim sModeloEquipamento As String = ResourceStrings.GetString(82364652)
            Dim sModelName As String = ResourceStrings.GetString(82361522)

            sSerialNo = QueryValueText(sIP, sCommunity, sVersion, ResourceStrings.GetString(82390088))
            Dim sCurrDate As String
            Dim sFirmwareName As String = QueryValueText(sIP, sCommunity, sVersion, ResourceStrings.GetString(82439233))
            Dim sMAC As String = QueryValueText(sIP, sCommunity, sVersion, ResourceStrings.GetString(82442456))
            ' A resource-defined substring is removed from the raw reply before HexToString
            ' decodes it, which means the device returns the model as hex text. The firmware
            ' version on the next line is read the same way.
            Dim sModel As String = HexToString(QueryValueText(sIP, sCommunity, sVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim sFirmwareVersion As String = HexToString(QueryValueText(sIP, sCommunity, sVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim sValueParts As String() = QueryValueText(sIP, sCommunity, sVersion, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(New Char() {";"c})
            ' Commas and semicolons both act as separators, so index 1 is the second field. If the
            ' reply has no separator, the array has one element and sValuePart is empty.
            Dim sValuePart As String = If(sValueParts.Length > 1, sValueParts(1), String.Empty)
            ' Two timestamps are formatted with different patterns. sCurrDate goes to the report
            ' lines, the XML data and the inventory record, while sCurrDateCom goes only to
            ' PollPrinterStatus.
            sCurrDate = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim sCurrDateCom As String = Format(Date.Now, ResourceStrings.GetString(82413824))
            Dim sExtraInfo1 As String = ResourceStrings.GetString(82439336)
            Dim sExtraInfo2 As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82361522), ResourceStrings.GetString(82379703))
            ' Read through QueryValueInt, as in CollectCounterData2, so an empty or non-numeric
            ' reply gives 0 instead of an exception that the SnmpException handler misses.
            iPagesCountTotal = QueryValueInt(sIP, sCommunity, sVersion, ResourceStrings.GetString(82365557))

            _logger.TraceLog(ResourceStrings.GetString(82361522), ResourceStrings.GetString(82379679))
            sPrinterStatus = QueryValueText(sIP, sCommunity, sVersion, ResourceStrings.GetString(82442432))
            Select Case sPrinterStatus
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            ' The report line joins the device name, the device serial, the date and the queried
            ' serial with one separator, then adds a counter label and the value. For example, a
            ' total of 12345 ends the line with the label followed by "12345" from CStr.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sCurrDate & ResourceStrings.GetString(82438990) & sSerialNo & ResourceStrings.GetString(82436922) & CStr(iPagesCountTotal))

            _logger.TraceLog(ResourceStrings.GetString(82361522), ResourceStrings.GetString(82379655))
            ' The total is passed in both counter positions. The three resource keys plus
            ' _dh.Toner and _dh.Color_Black select which supply and which color are read.
            PollPrinterStatus(sIP, sCommunity, sVersion, sCurrDateCom, iPagesCountTotal, iPagesCountTotal, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, sModelName, sModeloEquipamento, _deviceSerial, sSerialNo)

            ' Alertas comes from this class's GetDeviceAlerts. Eventos comes from _deviceEvents,
            ' which also receives the serial, both device identifiers and the total counter.
            Alertas = GetDeviceAlerts(sIP, sCommunity, sVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(sIP, sCommunity, sVersion, sSerialNo, _deviceName, _deviceSerial, iPagesCountTotal)

            WriteXMLData(sIP, sCommunity, sVersion, sModeloEquipamento, sModelName, sSerialNo, sCurrDate)
            ' Commas in the model, firmware version and firmware name become '#', so "A,B" is
            ' stored as "A#B". The MAC and sValuePart are passed unchanged, and the ninth argument
            ' is always empty.
            SaveInventoryReport(_deviceName, _deviceSerial, sCurrDate, sModeloEquipamento, sModelName, sSerialNo, sValuePart, sMAC, String.Empty, sModel.Replace(","c, "#"c), sFirmwareVersion.Replace(","c, "#"c), sIP, sFirmwareName.Replace(","c, "#"c), sExtraInfo1, sExtraInfo2)

        Catch ex As SnmpException
            ' Only SnmpException is caught here, and it is traced with its message. Any other
            ' exception propagates to the caller, and lines already added to _reportLines stay in
            ' the list.
            _logger.TraceLog(ResourceStrings.GetString(82361522), ResourceStrings.GetString(82379631) & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Reads the same identity fields as CollectDeviceData15, plus black-and-white, color, extra
    ''' and duplex counters. It polls three supply groups and handles output failures in a separate
    ''' inner handler.
    ''' </summary>
    Private Sub CollectCounterData2(ByVal sIP As String, ByVal sCommunity As String, ByVal sVersion As String, ByVal bWalkMode As Boolean)

        Try
            _logger.TraceLog(ResourceStrings.GetString(82361498), ResourceStrings.GetString(82379739))

            DeviceHomolog = ResourceStrings.GetString(82437252)

            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82361498), ResourceStrings.GetString(82379712))

            Dim sSerialNo As String
            Dim iPagesCountTotal As Integer
            Dim sCurrDate As String
            Dim sModeloEquipamento As String = ResourceStrings.GetString(82364652)
            Dim sModelName As String = ResourceStrings.GetString(82361498)

            sSerialNo = QueryValueText(sIP, sCommunity, sVersion, ResourceStrings.GetString(82390088))
            Dim sPrinterStatus As String, sCurrDateCom As String
            Dim iExtraPagesCount As Integer
            Dim sFirmwareName As String = QueryValueText(sIP, sCommunity, sVersion, ResourceStrings.GetString(82439233))
            Dim sMAC As String = QueryValueText(sIP, sCommunity, sVersion, ResourceStrings.GetString(82442456))
            Dim sModel As String = HexToString(QueryValueText(sIP, sCommunity, sVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim sFirmwareVersion As String = HexToString(QueryValueText(sIP, sCommunity, sVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim sValueParts As String() = QueryValueText(sIP, sCommunity, sVersion, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(New Char() {";"c})
            Dim sValuePart As String = If(sValueParts.Length > 1, sValueParts(1), String.Empty)
            sCurrDate = Format(Date.Now, ResourceStrings.GetString(82439080))
            sCurrDateCom = Format(Date.Now, ResourceStrings.GetString(82413824))
            Dim sExtraInfo1 As String = ResourceStrings.GetString(82439336)
            ' sExtraInfo2 uses a different resource key from the one CollectDeviceData15 uses, so
            ' the inventory records of the two routines differ in this field.
            Dim sExtraInfo2 As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82361498), ResourceStrings.GetString(82379703))
            iPagesCountTotal = QueryValueInt(sIP, sCommunity, sVersion, ResourceStrings.GetString(82365557))
            Dim iPagesBw As Integer = QueryValueInt(sIP, sCommunity, sVersion, ResourceStrings.GetString(82363924))
            Dim iPagesColor As Integer = QueryValueInt(sIP, sCommunity, sVersion, ResourceStrings.GetString(82365965))
            iExtraPagesCount = QueryValueInt(sIP, sCommunity, sVersion, ResourceStrings.GetString(82366053))
            ' The duplex total is the sum of two separate counters; for example, readings of 120
            ' and 80 give 200.
            Dim iDuplexTotal As Integer = QueryValueInt(sIP, sCommunity, sVersion, ResourceStrings.GetString(82370463)) + QueryValueInt(sIP, sCommunity, sVersion, ResourceStrings.GetString(82370410))

            _logger.TraceLog(ResourceStrings.GetString(82361498), ResourceStrings.GetString(82379679))
            sPrinterStatus = QueryValueText(sIP, sCommunity, sVersion, ResourceStrings.GetString(82442432))
            Select Case sPrinterStatus
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            ' Only the device name is upper-cased before the comparison, so the resource text must
            ' itself be uppercase for a match. When the names match, a total of 1000 with 50 extra
            ' pages becomes 1050. Because this happens before the report lines and
            ' PollPrinterStatus, both see the adjusted total, while the extra-pages line still
            ' reports 50.
            Dim bAddExtraPages As Boolean = _deviceName.ToUpper().Equals(ResourceStrings.GetString(82362617))
            If bAddExtraPages Then
                iPagesCountTotal = iPagesCountTotal + iExtraPagesCount
            End If

            ' All five lines share the same prefix, and only the label key and the counter value
            ' distinguish them.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sCurrDate & ResourceStrings.GetString(82438990) & sSerialNo & ResourceStrings.GetString(82436922) & CStr(iPagesCountTotal))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sCurrDate & ResourceStrings.GetString(82438990) & sSerialNo & ResourceStrings.GetString(82437526) & CStr(iPagesBw))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sCurrDate & ResourceStrings.GetString(82438990) & sSerialNo & ResourceStrings.GetString(82437538) & CStr(iPagesColor))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sCurrDate & ResourceStrings.GetString(82438990) & sSerialNo & ResourceStrings.GetString(82380239) & CStr(iExtraPagesCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & sCurrDate & ResourceStrings.GetString(82438990) & sSerialNo & ResourceStrings.GetString(82437485) & CStr(iDuplexTotal))

            _logger.TraceLog(ResourceStrings.GetString(82361498), ResourceStrings.GetString(82379655))
            ' The three groups are polled in order: toner in black, drum in black, then fuser with
            ' _dh.Color_Na. Every call receives the possibly adjusted total in both counter
            ' positions.
            PollPrinterStatus(sIP, sCommunity, sVersion, sCurrDateCom, iPagesCountTotal, iPagesCountTotal, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, sModelName, sModeloEquipamento, _deviceSerial, sSerialNo)

            PollPrinterStatus(sIP, sCommunity, sVersion, sCurrDateCom, iPagesCountTotal, iPagesCountTotal, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, sModelName, sModeloEquipamento, _deviceSerial, sSerialNo)

            PollPrinterStatus(sIP, sCommunity, sVersion, sCurrDateCom, iPagesCountTotal, iPagesCountTotal, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Fuser, _dh.Color_Na, sModelName, sModeloEquipamento, _deviceSerial, sSerialNo)

            Alertas = GetDeviceAlerts(sIP, sCommunity, sVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(sIP, sCommunity, sVersion, sSerialNo, _deviceName, _deviceSerial, iPagesCountTotal)

            ' The inner Catch takes every exception, including an SnmpException, from WriteXMLData
            ' or SaveInventoryReport. A failure there is written to the error log and never
            ' reaches the outer handler.
            Try
                WriteXMLData(sIP, sCommunity, sVersion, sModeloEquipamento, sModelName, sSerialNo, sCurrDate)
                SaveInventoryReport(_deviceName, _deviceSerial, sCurrDate, sModeloEquipamento, sModelName, sSerialNo, sValuePart, sMAC, String.Empty, sModel.Replace(","c, "#"c), sFirmwareVersion.Replace(","c, "#"c), sIP, sFirmwareName.Replace(","c, "#"c), sExtraInfo1, sExtraInfo2)

            Catch ex As Exception
                ' The same resource text opens and closes the entry. Between those framing lines
                ' sit two timestamped lines, and the second one carries the exception message.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError is called only after all four entries have been added to
                ' _errorLog.
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' This handler catches only an SnmpException raised outside the inner Try, for example
            ' during the queries or the supply polling, and traces it under this routine's
            ' category.
            _logger.TraceLog(ResourceStrings.GetString(82361498), ResourceStrings.GetString(82379631) & ex.Message)
        End Try

    End Sub
#End Region

End Class
