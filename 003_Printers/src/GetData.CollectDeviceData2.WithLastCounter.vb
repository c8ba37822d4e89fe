' Reads one printer's identity, page counters and supply levels over SNMP with SnmpSharpNet, then
' turns them into report lines, detail lines, saved supply records, alerts, an XML write and an
' inventory record. The steps run in a fixed order: clear the shared _reportLines and
' _detailLines, query identity and counters, run one block per supply, fetch alerts, then write
' and save. Each supply block swallows its own exceptions, so one failing supply does not stop the
' rest. Failures in the final write and save, and SnmpException failures outside the inner blocks,
' go to _errorLog and are flushed by GravaLogError.
Imports SnmpSharpNet
Imports TorneRo.Resources.Library.Common
Imports TorneRo.Resources.Library

Partial Public Class GetData

    ''' <summary>
    ''' ip, community and version are passed unchanged to every query, alert and write call below,
    ''' so all data in one run comes from the same device and credentials.
    ''' </summary>
    Private Sub CollectDeviceData2(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal lastCounter As Boolean)
        Try
            ' These two resource values are used only at the very end, as the last two arguments
            ' of SaveInventoryReport.
            Dim reportValue1 As String = ResourceStrings.GetString(82443000)
            Dim reportValue2 As String = ResourceStrings.GetString(82437233)

            ' CounterDate is computed once and reused in every report and detail line, in
            ' WriteXMLData and in SaveInventoryReport, so all rows from one run share a stamp even
            ' if the queries take a while. TimeStamp uses a different format and goes only to
            ' SaveSupplyLevel.
            Dim CounterDate As String = Format(Date.Now, ResourceStrings.GetString(82439080))

            Dim TimeStamp As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Both lists are emptied first so they hold only this device's lines. If an
            ' SnmpException escapes partway through, they keep whatever lines were added before
            ' it.
            _reportLines.Clear()
            _detailLines.Clear()

            ' ID_Device and most values below come from device queries, but n_puter on the next
            ' line is fixed resource text, identical for every device.
            Dim ID_Device As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82386066))
            Dim n_puter As String = ResourceStrings.GetString(82326873)
            Dim DeviceModel As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82333059))
            Dim DeviceSerial As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442456))
            ' ID_Prt_Type keeps this empty default unless one of the cases below matches.
            Dim ID_Prt_Type As String = String.Empty
            Dim PrinterType As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442432))
            ' A type reply that matches none of the cases leaves ID_Prt_Type as String.Empty,
            ' and SaveInventoryReport receives it empty.
            Select Case PrinterType
                ' The cases are tried top to bottom and the first equal reply decides the code, so
                ' each reply text maps to exactly one code.
                Case ResourceStrings.GetString(82437027)
                    ID_Prt_Type = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    ID_Prt_Type = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    ID_Prt_Type = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    ID_Prt_Type = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    ID_Prt_Type = ResourceStrings.GetString(82436943)
            End Select

            Dim ID_Supplier As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82390088))
            Dim PrinterBrand As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82329601))
            ' Every occurrence of a resource substring is removed from the raw reply before
            ' HexToString converts it. The next line does the same for a second query.
            Dim decodedText1 As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82436163)).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedText2 As String = HexToString(QueryValueText(ip, community, version, ResourceStrings.GetString(82439233)).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' totPages is the total counter, and the color count below is derived from it.
            Dim totPages As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82327039))
            ' BlackPages is the sum of four separate counter queries, accumulated one by one.
            Dim BlackPages As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82327372))
            BlackPages = BlackPages + QueryValueInt(ip, community, version, ResourceStrings.GetString(82327332))
            BlackPages = BlackPages + QueryValueInt(ip, community, version, ResourceStrings.GetString(82331366))
            BlackPages = BlackPages + QueryValueInt(ip, community, version, ResourceStrings.GetString(82331326))

            ' The color count is whatever the total has beyond the summed counters. For example, a
            ' total of 1000 and counters summing to 600 give 400. If the summed counters exceed
            ' the total, the result is negative and is still reported.
            Dim ColorPages As Integer = (totPages - BlackPages)

            ' extraCounter3, like BlackPages, is a sum, here of three queries.
            Dim extraCounter1 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82326957))
            Dim extraCounter2 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82326999))
            Dim extraCounter3 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82331286))
            extraCounter3 = extraCounter3 + QueryValueInt(ip, community, version, ResourceStrings.GetString(82333306))
            extraCounter3 = extraCounter3 + QueryValueInt(ip, community, version, ResourceStrings.GetString(82326915))

            ' These lines use the _deviceName and _deviceSerial fields, not the DeviceSerial
            ' just queried. That queried value reaches only SaveInventoryReport. Each line differs from
            ' the others only by its separator label and counter.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + CounterDate + ResourceStrings.GetString(82438990) + ID_Supplier + ResourceStrings.GetString(82436922) + CStr(totPages))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + CounterDate + ResourceStrings.GetString(82438990) + ID_Supplier + ResourceStrings.GetString(82443870) + CStr(ColorPages))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + CounterDate + ResourceStrings.GetString(82438990) + ID_Supplier + ResourceStrings.GetString(82443894) + CStr(BlackPages))
            ' The report lists extraCounter2 before extraCounter1, so the output order differs
            ' from the query order above.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + CounterDate + ResourceStrings.GetString(82438990) + ID_Supplier + ResourceStrings.GetString(82437538) + CStr(extraCounter2))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + CounterDate + ResourceStrings.GetString(82438990) + ID_Supplier + ResourceStrings.GetString(82437526) + CStr(extraCounter1))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + CounterDate + ResourceStrings.GetString(82438990) + ID_Supplier + ResourceStrings.GetString(82437485) + CStr(extraCounter3))

            ' Each supply block queries a description, a current value and a maximum, builds one
            ' detail line and saves it. A failure inside a block skips only that supply.
            Try
                ' Tratamento de toner por impressora .
                Dim Descr As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442369))
                Dim Perc1 As String = ""
                Dim Perc2 As String = ""
                Dim Level As String = _dh.Toner

                Dim TonerLevel As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82442309))
                Dim TonerMax As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82442339))
                ' The value is a rounded percentage. For example, 300 of 1200 gives 0.25 * 100 =
                ' 25. A zero maximum makes the floating division infinite or NaN, CInt then
                ' throws, and the empty Catch skips this supply's line and save.
                Dim CurrentToner As Integer = CInt(TonerLevel / TonerMax * 100)
                Dim SensorColor As String = _dh.Color_Cyan

                ' Field order is name, serial, date, supplier, total pages, description, two
                ' percentage fields that are empty here, level, current value and color, all
                ' joined with the same separator as the report lines.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + CounterDate + ResourceStrings.GetString(82438990) + ID_Supplier + ResourceStrings.GetString(82438990) + CStr(totPages) + ResourceStrings.GetString(82438990) + Descr + ResourceStrings.GetString(82438990) + Perc1 + ResourceStrings.GetString(82438990) + Perc2 + ResourceStrings.GetString(82438990) + Level + ResourceStrings.GetString(82438990) + CStr(CurrentToner) + ResourceStrings.GetString(82438990) + SensorColor)
                ' The detail line is added before SaveSupplyLevel runs, so it stays in
                ' _detailLines even if SaveSupplyLevel throws.
                SaveSupplyLevel(_deviceName, _deviceSerial, TimeStamp, ID_Device, n_puter, ID_Supplier, Level, SensorColor, Descr, totPages, Perc1, CurrentToner)

            Catch
            End Try

            Try
                ' This block repeats the previous one with its own queries and color. It has the
                ' same zero-maximum behavior, and its detail line is added only if the percentage
                ' succeeded.
                Dim Descr As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442279))
                Dim Perc1 As String = ""
                Dim Perc2 As String = ""
                Dim Level As String = _dh.Toner

                Dim TonerLevel As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82442715))
                Dim TonerMax As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82442745))
                Dim CurrentToner As Integer = CInt(TonerLevel / TonerMax * 100)
                Dim SensorColor As String = _dh.Color_Magenta

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + CounterDate + ResourceStrings.GetString(82438990) + ID_Supplier + ResourceStrings.GetString(82438990) + CStr(totPages) + ResourceStrings.GetString(82438990) + Descr + ResourceStrings.GetString(82438990) + Perc1 + ResourceStrings.GetString(82438990) + Perc2 + ResourceStrings.GetString(82438990) + Level + ResourceStrings.GetString(82438990) + CStr(CurrentToner) + ResourceStrings.GetString(82438990) + SensorColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, TimeStamp, ID_Device, n_puter, ID_Supplier, Level, SensorColor, Descr, totPages, Perc1, CurrentToner)

            Catch
            End Try

            Try
                ' Same pattern as the previous two blocks, with a different set of queries and
                ' color.
                Dim Descr As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82437954))
                Dim Perc1 As String = ""
                Dim Perc2 As String = ""
                Dim Level As String = _dh.Toner

                Dim TonerLevel As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82437894))
                Dim TonerMax As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82437924))
                Dim CurrentToner As Integer = CInt(TonerLevel / TonerMax * 100)
                Dim SensorColor As String = _dh.Color_Yellow

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + CounterDate + ResourceStrings.GetString(82438990) + ID_Supplier + ResourceStrings.GetString(82438990) + CStr(totPages) + ResourceStrings.GetString(82438990) + Descr + ResourceStrings.GetString(82438990) + Perc1 + ResourceStrings.GetString(82438990) + Perc2 + ResourceStrings.GetString(82438990) + Level + ResourceStrings.GetString(82438990) + CStr(CurrentToner) + ResourceStrings.GetString(82438990) + SensorColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, TimeStamp, ID_Device, n_puter, ID_Supplier, Level, SensorColor, Descr, totPages, Perc1, CurrentToner)

            Catch
            End Try

            Try
                ' Same pattern as the blocks above, for the last color. Its result is saved
                ' through the same SaveSupplyLevel call shape.
                Dim Descr As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442932))
                Dim Perc1 As String = ""
                Dim Perc2 As String = ""
                Dim Level As String = _dh.Toner

                Dim TonerLevel As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82442856))
                Dim TonerMax As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82442902))
                Dim CurrentToner As Integer = CInt(TonerLevel / TonerMax * 100)
                Dim SensorColor As String = _dh.Color_Black

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + CounterDate + ResourceStrings.GetString(82438990) + ID_Supplier + ResourceStrings.GetString(82438990) + CStr(totPages) + ResourceStrings.GetString(82438990) + Descr + ResourceStrings.GetString(82438990) + Perc1 + ResourceStrings.GetString(82438990) + Perc2 + ResourceStrings.GetString(82438990) + Level + ResourceStrings.GetString(82438990) + CStr(CurrentToner) + ResourceStrings.GetString(82438990) + SensorColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, TimeStamp, ID_Device, n_puter, ID_Supplier, Level, SensorColor, Descr, totPages, Perc1, CurrentToner)

            Catch
            End Try

            Try
                ' Waste Toner
                Dim Descr As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442826))
                Dim Perc1 As String = ""
                Dim Perc2 As String = ""
                Dim Level As String = _dh.Waste_Toner

                ' Unlike the blocks above, this value is stored raw with no maximum and no
                ' division, so it cannot hit the zero-maximum case.
                Dim CurrentToner As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82443236))
                Dim SensorColor As String = _dh.Color_Na

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + CounterDate + ResourceStrings.GetString(82438990) + ID_Supplier + ResourceStrings.GetString(82438990) + CStr(totPages) + ResourceStrings.GetString(82438990) + Descr + ResourceStrings.GetString(82438990) + Perc1 + ResourceStrings.GetString(82438990) + Perc2 + ResourceStrings.GetString(82438990) + Level + ResourceStrings.GetString(82438990) + CStr(CurrentToner) + ResourceStrings.GetString(82438990) + SensorColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, TimeStamp, ID_Device, n_puter, ID_Supplier, Level, SensorColor, Descr, totPages, Perc1, CurrentToner)

            Catch
            End Try

            ' ALERTAS
            Alertas = GetDeviceAlerts(ip, community, version)
            ' totPages is passed along with the identity values, so the events call gets the same
            ' counter that the report lines used.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, ID_Supplier, _deviceName, _deviceSerial, totPages)
            Try
                ' Create XML file
                WriteXMLData(ip, community, version, n_puter, ID_Device, ID_Supplier, CounterDate)

                ' Only SaveInventoryReport receives both _deviceSerial and the freshly queried
                ' DeviceSerial. If WriteXMLData throws just before it, this call is skipped.
                SaveInventoryReport(_deviceName, _deviceSerial, CounterDate, n_puter, ID_Device, ID_Supplier, PrinterBrand, DeviceSerial, ID_Prt_Type, decodedText1, decodedText2, ip, DeviceModel, reportValue1, reportValue2)

            Catch ex As Exception

                ' Each logged failure is framed by the same separator line at its start and end,
                ' and its time lines use CounterDate's format with a fresh Date.Now.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError runs only after the whole block is in _errorLog, so it sees the
                ' complete entry.
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' Only SnmpException is handled here. Other exception types raised outside the inner
            ' Try blocks propagate to the caller.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82326791))
            ' The ip line tells which device failed, since the SNMP message alone may not show it.
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ip)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

End Class
