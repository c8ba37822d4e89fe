' Each method polls one device over SNMP and turns what it reads into report lines, supply-level
' records, alerts and a saved inventory entry. Text values come from QueryValueText and counters
' from QueryValueInt, all with the same Ip, community and oid. The results go first into
' _reportLines, then to RecordSupplyLevels, then to the two alert collectors, and last to
' WriteXMLData followed by SaveInventoryReport. The methods share instance state: _reportLines and
' _detailLines are cleared on entry, _deviceName and _deviceSerial are read into every line, and
' Alertas and Eventos are overwritten. The two methods run the same steps and differ only in the
' resource key used for TypeData and trace categories, plus the key used when logging an SNMP
' failure.
Imports System.Management
Imports TorneRo.Resources.Library.Snmp
Imports SnmpSharpNet.SnmpPacket
Imports System.Text
Imports TorneRo.Resources.Library
Imports System.Data.SqlClient

Partial Public Class GetData

    ''' <summary>
    ''' Gathers every value first and then emits lines, records and the report, so one call leaves
    ''' the shared lists describing this device only. The Try at the top catches only
    ''' SnmpSharpNet.SnmpException. Any other exception thrown before the inner handler, such as one
    ''' raised inside a query helper, reaches the caller, and _reportLines then keeps whatever lines
    ''' were already added.
    ''' </summary>
    Private Sub ReportPrinterUsage(ByVal Ip As String, ByVal community As String, ByVal oid As String, ByVal Status As Boolean)

        Try

            ' The first argument is also the TypeData value set below, so trace entries and stored
            ' data carry the same category key.
            _logger.TraceLog(ResourceStrings.GetString(82428416), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' Clearing must happen before the Add calls further down; without it, lines from the
            ' previously polled device would be saved together with this one's.
            Me._reportLines.Clear()
            Me._detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82428416), ResourceStrings.GetString(82379712))

#Region "Dados de Entrada"

            Dim Ip_Range, time_getdata As String
            Dim DataVerify As String = ResourceStrings.GetString(82433409)
            Dim TypeData As String = ResourceStrings.GetString(82428416)

            ' The address used in every report line and passed on is the text the device returns
            ' for this query, not the Ip argument used to reach it. SaveInventoryReport receives
            ' both.
            Ip_Range = QueryValueText(Ip, community, oid, ResourceStrings.GetString(82357710))

            Dim Total_Impress, A4_Black_Mono As Integer
            Dim TonerStatus, DataVerifyType, tmpTonerStatus As String

            Dim Model As String = QueryValueText(Ip, community, oid, ResourceStrings.GetString(82439233))

            Dim Tipo As String = QueryValueText(Ip, community, oid, ResourceStrings.GetString(82442456))

            ' Every occurrence of a resource-defined substring is removed from the raw reply
            ' before HexToString converts it; Firmware on the next query is processed the same
            ' way.
            Dim Versao As String = HexToString(QueryValueText(Ip, community, oid, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim Firmware As String = HexToString(QueryValueText(Ip, community, oid, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim Descricao As String = QueryValueText(Ip, community, oid, ResourceStrings.GetString(82357666))

            ' This timestamp is taken once, so all eleven report lines and the XML write share the
            ' same value. The error log further down formats DateTime.Now again and may show a
            ' later time.
            time_getdata = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            ' A second reading of the clock with a different format, used only by the
            ' RecordSupplyLevels calls.
            DataVerifyType = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            Dim unknown As String = ResourceStrings.GetString(82443000)

            Dim fab As String = ResourceStrings.GetString(82437233)

#End Region

            _logger.TraceLog(ResourceStrings.GetString(82428416), ResourceStrings.GetString(82379703))

            ' This counter feeds the first report line, every RecordSupplyLevels call and the
            ' events collector, so it must be read before any of them.
            Total_Impress = QueryValueInt(Ip, community, oid, ResourceStrings.GetString(82346648))

            Dim A4_Black_Color As Integer = QueryValueInt(Ip, community, oid, ResourceStrings.GetString(82352634))

            A4_Black_Mono = QueryValueInt(Ip, community, oid, ResourceStrings.GetString(82352596))

            Dim Tray2_Capacity As Integer = QueryValueInt(Ip, community, oid, ResourceStrings.GetString(82346689))

            Dim Tray1_Capacity As Integer = QueryValueInt(Ip, community, oid, ResourceStrings.GetString(82352558))

            Dim Tray3_Capacity As Integer = QueryValueInt(Ip, community, oid, ResourceStrings.GetString(82352349))

            ' Two separate queries are added together. For example, replies of 150 and 100 give
            ' 250. Under VB's default overflow checking, a sum above Integer.MaxValue raises
            ' OverflowException, which the SNMP handler does not catch.
            Dim Bandeja_Multiproposito2 As Integer = QueryValueInt(Ip, community, oid, ResourceStrings.GetString(82355381)) + QueryValueInt(Ip, community, oid, ResourceStrings.GetString(82355342))

            Dim Cyan_Toner As Integer = QueryValueInt(Ip, community, oid, ResourceStrings.GetString(82352505))

            Dim Magenta_Toner As Integer = QueryValueInt(Ip, community, oid, ResourceStrings.GetString(82355291))

            Dim Yellow_Toner As Integer = QueryValueInt(Ip, community, oid, ResourceStrings.GetString(82355253))

            Dim Page_Waste As Integer = QueryValueInt(Ip, community, oid, ResourceStrings.GetString(82352467))

            _logger.TraceLog(ResourceStrings.GetString(82428416), ResourceStrings.GetString(82379679))

            ' Starting from String.Empty matters because the Select Case below has no Case Else. A
            ' reply that matches none of the five resource strings leaves TonerStatus empty in the
            ' saved report.
            TonerStatus = String.Empty

            tmpTonerStatus = QueryValueText(Ip, community, oid, ResourceStrings.GetString(82442432))
            ' The raw reply is compared as a whole string against five resource values, and each
            ' match maps to its own resource text. Only the first match applies.
            Select Case tmpTonerStatus

                Case ResourceStrings.GetString(82437027)
                    TonerStatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    TonerStatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    TonerStatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    TonerStatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    TonerStatus = ResourceStrings.GetString(82436943)
            End Select

            ' Each of the eleven lines has the same layout: name, separator, serial, separator,
            ' timestamp, separator and address, followed by a per-metric label string and the
            ' value. The & operator turns each Integer into its decimal text, so a count of 1234
            ' ends the line as "1234".
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_getdata & ResourceStrings.GetString(82438990) & Ip_Range & ResourceStrings.GetString(82436922) & Total_Impress)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_getdata & ResourceStrings.GetString(82438990) & Ip_Range & ResourceStrings.GetString(82443870) & A4_Black_Mono)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_getdata & ResourceStrings.GetString(82438990) & Ip_Range & ResourceStrings.GetString(82443894) & A4_Black_Color)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_getdata & ResourceStrings.GetString(82438990) & Ip_Range & ResourceStrings.GetString(82437526) & Tray1_Capacity)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_getdata & ResourceStrings.GetString(82438990) & Ip_Range & ResourceStrings.GetString(82437538) & Tray2_Capacity)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_getdata & ResourceStrings.GetString(82438990) & Ip_Range & ResourceStrings.GetString(82437499) & Tray3_Capacity)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_getdata & ResourceStrings.GetString(82438990) & Ip_Range & ResourceStrings.GetString(82380239) & Cyan_Toner)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_getdata & ResourceStrings.GetString(82438990) & Ip_Range & ResourceStrings.GetString(82380222) & Magenta_Toner)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_getdata & ResourceStrings.GetString(82438990) & Ip_Range & ResourceStrings.GetString(82380196) & Yellow_Toner)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_getdata & ResourceStrings.GetString(82438990) & Ip_Range & ResourceStrings.GetString(82390642) & Page_Waste)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_getdata & ResourceStrings.GetString(82438990) & Ip_Range & ResourceStrings.GetString(82437485) & Bandeja_Multiproposito2)


            ' By this point every SNMP value has been read. The remaining steps reuse those locals
            ' and do not query them again.
            _logger.TraceLog(ResourceStrings.GetString(82428416), ResourceStrings.GetString(82379655))

            ' All five calls share the connection data, the verification timestamp, both page
            ' counters, TypeData, DataVerify, serial and address. Only the three resource strings,
            ' the supply kind and the colour argument vary from call to call.
            RecordSupplyLevels(Ip, community, oid, DataVerifyType, Total_Impress, A4_Black_Mono, ResourceStrings.GetString(82351658), ResourceStrings.GetString(82346378), ResourceStrings.GetString(82346378), _dh.Toner, _dh.Color_Black, TypeData, DataVerify, _deviceSerial, Ip_Range)
            RecordSupplyLevels(Ip, community, oid, DataVerifyType, Total_Impress, A4_Black_Mono, ResourceStrings.GetString(82351621), ResourceStrings.GetString(82353042), ResourceStrings.GetString(82353042), _dh.Toner, _dh.Color_Cyan, TypeData, DataVerify, _deviceSerial, Ip_Range)
            RecordSupplyLevels(Ip, community, oid, DataVerifyType, Total_Impress, A4_Black_Mono, ResourceStrings.GetString(82352092), ResourceStrings.GetString(82353005), ResourceStrings.GetString(82353005), _dh.Toner, _dh.Color_Magenta, TypeData, DataVerify, _deviceSerial, Ip_Range)
            RecordSupplyLevels(Ip, community, oid, DataVerifyType, Total_Impress, A4_Black_Mono, ResourceStrings.GetString(82352055), ResourceStrings.GetString(82352964), ResourceStrings.GetString(82352964), _dh.Toner, _dh.Color_Yellow, TypeData, DataVerify, _deviceSerial, Ip_Range)
            ' Unlike the four calls above, which pass one key twice, this call passes two
            ' different resource keys, together with _dh.Waste_Toner and _dh.Color_Na.
            RecordSupplyLevels(Ip, community, oid, DataVerifyType, Total_Impress, A4_Black_Mono, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, TypeData, DataVerify, _deviceSerial, Ip_Range)

            ' Alertas comes from this class's own GetDeviceAlerts using only the connection data.
            ' Eventos comes from _deviceEvents, which also receives the address, identity and
            ' total counter, so both properties are replaced on every successful poll.
            Me.Alertas = GetDeviceAlerts(Ip, community, oid)
            Me.Eventos = _deviceEvents.GetDeviceAlerts(Ip, community, oid, Ip_Range, _deviceName, _deviceSerial, Total_Impress)

            ' This handler catches any exception from the XML write or the save, so a storage
            ' failure is logged and the method still returns normally. If WriteXMLData throws,
            ' SaveInventoryReport is skipped.
            Try

                ' The XML write runs first; SaveInventoryReport receives the identification fields
                ' read at the start together with the mapped TonerStatus.
                WriteXMLData(Ip, community, oid, DataVerify, TypeData, Ip_Range, time_getdata)
                SaveInventoryReport(_deviceName, _deviceSerial, time_getdata, DataVerify, TypeData, Ip_Range, Descricao, Tipo, TonerStatus, Versao, Firmware, Ip, Model, unknown, fab)
            Catch ex As Exception
                ' The entry is bracketed by the same resource string at its start and end, with
                ' two timestamped lines in between. The second of these carries ex.Message, and
                ' GravaLogError runs after all four are added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' This handler logs under a category key that differs from the one used for the
            ' method's other traces, and it appends ex.Message to a fixed resource text.
            _logger.TraceLog(ResourceStrings.GetString(82426500), ResourceStrings.GetString(82379631) & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Runs the same sequence as ReportPrinterUsage, but a different resource key supplies the
    ''' trace category and TypeData, which in turn reach RecordSupplyLevels, WriteXMLData and
    ''' SaveInventoryReport.
    ''' </summary>
    Private Sub ReportSecondaryUsage(ByVal Ip As String, ByVal community As String, ByVal oid As String, ByVal Status As Boolean)

        ' As in the method above, only SnmpSharpNet.SnmpException is caught here; other exceptions
        ' reach the caller and may leave _reportLines partly filled.
        Try

            _logger.TraceLog(ResourceStrings.GetString(82428919), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' Both shared lists are emptied before any line is added, so output from an earlier
            ' call never mixes with this device's output.
            Me._reportLines.Clear()
            Me._detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82428919), ResourceStrings.GetString(82379712))

#Region "Dados de Entrada"

            Dim IP_Printer, time_getdata As String
            Dim DataVerify As String = ResourceStrings.GetString(82433409)
            Dim TypeData As String = ResourceStrings.GetString(82428919)

            ' IP_Printer holds the device's own reply to the address query and, not the Ip
            ' argument, fills the address field of every line.
            IP_Printer = QueryValueText(Ip, community, oid, ResourceStrings.GetString(82357710))

            Dim Total_Impress, A4_Black_Mono As Integer
            Dim TonerStatus, DataVerifyType, tmpTonerStatus As String

            Dim Model As String = QueryValueText(Ip, community, oid, ResourceStrings.GetString(82439233))

            Dim Tipo As String = QueryValueText(Ip, community, oid, ResourceStrings.GetString(82442456))

            Dim Versao As String = HexToString(QueryValueText(Ip, community, oid, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim Firmware As String = HexToString(QueryValueText(Ip, community, oid, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim Descricao As String = QueryValueText(Ip, community, oid, ResourceStrings.GetString(82357666))

            time_getdata = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            DataVerifyType = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            Dim unknown As String = ResourceStrings.GetString(82443000)

            Dim fab As String = ResourceStrings.GetString(82437233)

#End Region

            _logger.TraceLog(ResourceStrings.GetString(82428919), ResourceStrings.GetString(82379703))

            Total_Impress = QueryValueInt(Ip, community, oid, ResourceStrings.GetString(82346648))

            Dim A4_Black_Color As Integer = QueryValueInt(Ip, community, oid, ResourceStrings.GetString(82352634))

            A4_Black_Mono = QueryValueInt(Ip, community, oid, ResourceStrings.GetString(82352596))

            Dim Tray2_Capacity As Integer = QueryValueInt(Ip, community, oid, ResourceStrings.GetString(82346689))

            Dim Tray1_Capacity As Integer = QueryValueInt(Ip, community, oid, ResourceStrings.GetString(82352558))

            Dim Tray3_Capacity As Integer = QueryValueInt(Ip, community, oid, ResourceStrings.GetString(82352349))

            ' The value is the sum of two separate integer queries, as in the first method. For
            ' example, 40 and 0 give 40.
            Dim Bandeja_Multiproposito2 As Integer = QueryValueInt(Ip, community, oid, ResourceStrings.GetString(82355381)) + QueryValueInt(Ip, community, oid, ResourceStrings.GetString(82355342))

            Dim Cyan_Toner As Integer = QueryValueInt(Ip, community, oid, ResourceStrings.GetString(82352505))

            Dim Magenta_Toner As Integer = QueryValueInt(Ip, community, oid, ResourceStrings.GetString(82355291))

            Dim Yellow_Toner As Integer = QueryValueInt(Ip, community, oid, ResourceStrings.GetString(82355253))

            Dim Page_Waste As Integer = QueryValueInt(Ip, community, oid, ResourceStrings.GetString(82352467))

            _logger.TraceLog(ResourceStrings.GetString(82428919), ResourceStrings.GetString(82379679))

            ' With no Case Else below, an unmatched status reply leaves this value empty.
            TonerStatus = String.Empty

            tmpTonerStatus = QueryValueText(Ip, community, oid, ResourceStrings.GetString(82442432))
            Select Case tmpTonerStatus

                Case ResourceStrings.GetString(82437027)
                    TonerStatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    TonerStatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    TonerStatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    TonerStatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    TonerStatus = ResourceStrings.GetString(82436943)
            End Select

            ' These are the same eleven lines in the same layout as in ReportPrinterUsage. Only
            ' the address variable and the TypeData used elsewhere differ.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_getdata & ResourceStrings.GetString(82438990) & IP_Printer & ResourceStrings.GetString(82436922) & Total_Impress)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_getdata & ResourceStrings.GetString(82438990) & IP_Printer & ResourceStrings.GetString(82443870) & A4_Black_Mono)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_getdata & ResourceStrings.GetString(82438990) & IP_Printer & ResourceStrings.GetString(82443894) & A4_Black_Color)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_getdata & ResourceStrings.GetString(82438990) & IP_Printer & ResourceStrings.GetString(82437526) & Tray1_Capacity)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_getdata & ResourceStrings.GetString(82438990) & IP_Printer & ResourceStrings.GetString(82437538) & Tray2_Capacity)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_getdata & ResourceStrings.GetString(82438990) & IP_Printer & ResourceStrings.GetString(82437499) & Tray3_Capacity)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_getdata & ResourceStrings.GetString(82438990) & IP_Printer & ResourceStrings.GetString(82380239) & Cyan_Toner)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_getdata & ResourceStrings.GetString(82438990) & IP_Printer & ResourceStrings.GetString(82380222) & Magenta_Toner)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_getdata & ResourceStrings.GetString(82438990) & IP_Printer & ResourceStrings.GetString(82380196) & Yellow_Toner)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_getdata & ResourceStrings.GetString(82438990) & IP_Printer & ResourceStrings.GetString(82390642) & Page_Waste)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_getdata & ResourceStrings.GetString(82438990) & IP_Printer & ResourceStrings.GetString(82437485) & Bandeja_Multiproposito2)


            _logger.TraceLog(ResourceStrings.GetString(82428919), ResourceStrings.GetString(82379655))

            ' Black, cyan, magenta and yellow toner each get one call, and all of them rely on
            ' Total_Impress and A4_Black_Mono having been read above.
            RecordSupplyLevels(Ip, community, oid, DataVerifyType, Total_Impress, A4_Black_Mono, ResourceStrings.GetString(82351658), ResourceStrings.GetString(82346378), ResourceStrings.GetString(82346378), _dh.Toner, _dh.Color_Black, TypeData, DataVerify, _deviceSerial, IP_Printer)
            RecordSupplyLevels(Ip, community, oid, DataVerifyType, Total_Impress, A4_Black_Mono, ResourceStrings.GetString(82351621), ResourceStrings.GetString(82353042), ResourceStrings.GetString(82353042), _dh.Toner, _dh.Color_Cyan, TypeData, DataVerify, _deviceSerial, IP_Printer)
            RecordSupplyLevels(Ip, community, oid, DataVerifyType, Total_Impress, A4_Black_Mono, ResourceStrings.GetString(82352092), ResourceStrings.GetString(82353005), ResourceStrings.GetString(82353005), _dh.Toner, _dh.Color_Magenta, TypeData, DataVerify, _deviceSerial, IP_Printer)
            RecordSupplyLevels(Ip, community, oid, DataVerifyType, Total_Impress, A4_Black_Mono, ResourceStrings.GetString(82352055), ResourceStrings.GetString(82352964), ResourceStrings.GetString(82352964), _dh.Toner, _dh.Color_Yellow, TypeData, DataVerify, _deviceSerial, IP_Printer)
            ' The waste-toner call is the only one that passes two distinct resource keys and
            ' _dh.Color_Na.
            RecordSupplyLevels(Ip, community, oid, DataVerifyType, Total_Impress, A4_Black_Mono, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, TypeData, DataVerify, _deviceSerial, IP_Printer)

            ' Both alert properties are overwritten here. If an SNMP failure occurs earlier, they
            ' keep the values from the previous call.
            Me.Alertas = GetDeviceAlerts(Ip, community, oid)
            Me.Eventos = _deviceEvents.GetDeviceAlerts(Ip, community, oid, IP_Printer, _deviceName, _deviceSerial, Total_Impress)

            ' Because this handler catches every Exception type, a failure in the XML write or the
            ' save never reaches the outer SNMP handler, and the method returns normally after
            ' logging.
            Try

                WriteXMLData(Ip, community, oid, DataVerify, TypeData, IP_Printer, time_getdata)
                SaveInventoryReport(_deviceName, _deviceSerial, time_getdata, DataVerify, TypeData, IP_Printer, Descricao, Tipo, TonerStatus, Versao, Firmware, Ip, Model, unknown, fab)
            Catch ex As Exception
                ' The error entry is built the same way as in the first method, with ex.Message on
                ' the third line, and GravaLogError runs once all four entries are in _errorLog.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' Here the failure is logged under this method's own category key followed by
            ' ex.Message; Alertas, Eventos and the inventory save are skipped.
            _logger.TraceLog(ResourceStrings.GetString(82428919), ResourceStrings.GetString(82379631) & ex.Message)
        End Try

    End Sub
End Class
