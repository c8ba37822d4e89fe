' Reads a printer's identity, page counters and supply levels over SNMP and turns them into report
' lines, detail lines and saved records. The three reader routines follow one sequence. They clear
' the class's shared _reportLines and _detailLines buffers, then query identity values and
' counters and append one delimited line per counter. Each supply goes through RecordDeviceDetail,
' alerts are fetched, and the results are handed to WriteXMLData and SaveInventoryReport.
' QuerySupply makes one three-value SNMP Get for a supply, turns the level into a percentage and
' appends a detail line before saving it. DetectDeviceFamily reads one identifying value,
' normalises it by substring match and dispatches to a family-specific routine.
Imports System.Data.SqlClient
Imports System.Management
Imports Microsoft.Win32
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports TorneRo.Resources
Imports System.Management.Instrumentation
Imports SnmpSharpNet

Partial Public Class GetData

#Region "DADOS DE SAIDA"

#End Region

#Region "GetData.Object"

#End Region

#Region "READ.MONO.STATUS"

    ''' <summary>
    ''' Collects one monochrome device's identity, six counter figures and five supply readings. The
    ''' resource string used as the TraceLog source here is also stored as routineName, so log
    ''' entries and every record produced by this call carry the same routine label.
    ''' </summary>
    Private Sub ReadMonoStatus(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal flag As Boolean)
        Try
            ' The second TraceLog argument is a step message. All three readers share the same
            ' step messages and differ only in the source string.
            _logger.TraceLog(ResourceStrings.GetString(82428303), ResourceStrings.GetString(82379739))
            ' DeviceHomolog is a class member. All three readers set it to the same resource value
            ' before any query is sent.
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' Both buffers are emptied before anything is read, so lines from a previously read
            ' device never mix with this one. If an SnmpException stops the routine later, the
            ' buffers hold only this device's partial lines.
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82428303), ResourceStrings.GetString(82379712))
            Dim serialNumber As String
            Dim blackVolume As Integer
            Dim meterDate As String
            ' defaultText is passed unchanged to every RecordDeviceDetail, WriteXMLData and
            ' SaveInventoryReport call in this routine.
            Dim defaultText As String = ResourceStrings.GetString(82433345)
            Dim routineName As String = ResourceStrings.GetString(82428303)
            ' This is the serial number reported by the device, which is separate from the
            ' _deviceSerial field. Each report line carries both, _deviceSerial in the second
            ' field and this value in the fourth.
            serialNumber = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82390088))
            Dim supplyDate, printerStatus As String
            Dim model As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439233))
            Dim description As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))
            ' Every occurrence of one resource string is removed from the queried text before
            ' HexToString converts it. The value on the next line goes through the same two steps.
            Dim displayName As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim macName As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim emptyText As String = String.Empty
            ' meterDate stamps the counter lines and both output calls, while supplyDate goes to
            ' each supply record. They use different format strings and come from two separate
            ' reads of DateTime.Now.
            meterDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            supplyDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' constPath and constFileName are only forwarded, as the last two arguments of
            ' SaveInventoryReport.
            Dim constPath As String = ResourceStrings.GetString(82439336)
            Dim constFileName As String = ResourceStrings.GetString(82437233)
            _logger.TraceLog(ResourceStrings.GetString(82428303), ResourceStrings.GetString(82379703))
            ' blackVolume is the only counter used beyond the report lines: it also fills both
            ' volume positions of every supply call and is passed to the event query.
            blackVolume = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439498))
            Dim counter2 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82345083))
            Dim counter3 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82345044))
            Dim counter4 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342468))
            ' Two separate queries are added into one reported figure, so 1200 from the first and
            ' 300 from the second are reported as 1500. ReadMonoStatusAlt differs from this
            ' routine only in this pair of queries and in its routine label.
            Dim counterSum As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82343364)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82343313))
            Dim counter6 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342111))
            _logger.TraceLog(ResourceStrings.GetString(82428303), ResourceStrings.GetString(82379679))
            printerStatus = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))

            If (printerStatus = ResourceStrings.GetString(82437027)) OrElse (printerStatus = ResourceStrings.GetString(82437019)) OrElse (printerStatus = ResourceStrings.GetString(82437011)) OrElse (printerStatus = ResourceStrings.GetString(82437003)) Then
                'Do Nothing
            ElseIf (printerStatus = ResourceStrings.GetString(82436995)) Then

            End If

            'Adding Printer Meters to the SNMPTable
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + meterDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82436922) + CStr(blackVolume))
            ' Every report line has the same shape. Device name, _deviceSerial, meterDate and the
            ' device serial are joined by one separator resource string, followed by a second
            ' resource string that labels the counter and then the counter's value. A counter2 of
            ' 840 therefore ends its line with that label directly followed by 840.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + meterDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82437526) + CStr(counter2))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + meterDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82437538) + CStr(counter3))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + meterDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82397900) + CStr(counter4))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + meterDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82437485) + CStr(counterSum))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + meterDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82390642) + CStr(counter6))

            'Coleta as Informações de Suprimentos
            _logger.TraceLog(ResourceStrings.GetString(82428303), ResourceStrings.GetString(82379655))
            ' Each call names one supply by three resource-string keys, which line up with
            ' QuerySupply's nameOid, capacityOid and levelOid, then gives a supply type and colour
            ' from _dh. blackVolume fills both volume positions, so the colour of a supply cannot
            ' change which count is recorded.
            RecordDeviceDetail(ipAddress, community, snmpVersion, supplyDate, blackVolume, blackVolume, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, routineName, defaultText, _deviceSerial, serialNumber)
            RecordDeviceDetail(ipAddress, community, snmpVersion, supplyDate, blackVolume, blackVolume, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, routineName, defaultText, _deviceSerial, serialNumber)
            ' The five calls cover toner, waste toner, drum, developer and fuser. Waste toner and
            ' fuser are tagged _dh.Color_Na and the other three _dh.Color_Black.
            RecordDeviceDetail(ipAddress, community, snmpVersion, supplyDate, blackVolume, blackVolume, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Drum_Photoconductor, _dh.Color_Black, routineName, defaultText, _deviceSerial, serialNumber)
            RecordDeviceDetail(ipAddress, community, snmpVersion, supplyDate, blackVolume, blackVolume, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Developer, _dh.Color_Black, routineName, defaultText, _deviceSerial, serialNumber)
            RecordDeviceDetail(ipAddress, community, snmpVersion, supplyDate, blackVolume, blackVolume, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Fuser, _dh.Color_Na, routineName, defaultText, _deviceSerial, serialNumber)

            'Obter os Alertas da Impressora
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)
            ' Two alert results are stored. Alertas comes from this class's own GetDeviceAlerts.
            ' Eventos comes from the _deviceEvents object, which also receives the serial number,
            ' device name, _deviceSerial and the black counter.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, serialNumber, _deviceName, _deviceSerial, blackVolume)

            'Gravando os arquivos XML
            WriteXMLData(ipAddress, community, snmpVersion, defaultText, routineName, serialNumber, meterDate)

            ' In the display name, the MAC-related value and the model, each comma is replaced by
            ' '#' before they are passed, while description is passed as queried. Empty strings
            ' fill the seventh and ninth positions.
            SaveInventoryReport(_deviceName, _deviceSerial, meterDate, defaultText, routineName, serialNumber, emptyText, description, String.Empty, displayName.Replace(","c, "#"c), macName.Replace(","c, "#"c), ipAddress, model.Replace(","c, "#"c), constPath, constFileName)

        Catch ex As SnmpSharpNet.SnmpException
            ' Only SnmpException is caught, and its message is appended to a logged resource
            ' string. When it fires, every step after the failing query is skipped, including the
            ' supply, alert and file-writing calls. Exceptions of other types reach the caller.
            _logger.TraceLog(ResourceStrings.GetString(82428303), ResourceStrings.GetString(82379631) + ex.Message)
        End Try
    End Sub

#End Region

#Region "READ.MONO.STATUS.ALT"

    ''' <summary>
    ''' Runs the same sequence as ReadMonoStatus and writes the same report-line labels and supply
    ''' calls. It has its own routine label, which is used both as the log source and as
    ''' routineName.
    ''' </summary>
    Private Sub ReadMonoStatusAlt(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal flag As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82428274), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82428274), ResourceStrings.GetString(82379712))
            Dim serialNumber As String
            Dim blackVolume As Integer
            Dim meterDate As String
            Dim defaultText As String = ResourceStrings.GetString(82433345)
            Dim routineName As String = ResourceStrings.GetString(82428274)
            serialNumber = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82390088))
            Dim supplyDate, printerStatus As String
            Dim model As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439233))
            Dim description As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))
            Dim displayName As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim macName As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim emptyText As String = String.Empty
            meterDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            supplyDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim constPath As String = ResourceStrings.GetString(82439336)
            Dim constFileName As String = ResourceStrings.GetString(82437233)
            _logger.TraceLog(ResourceStrings.GetString(82428274), ResourceStrings.GetString(82379703))
            blackVolume = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439498))
            Dim counter2 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82345083))
            Dim counter3 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82345044))
            Dim counter4 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342468))
            ' This is the only counter that differs from ReadMonoStatus. It adds a different pair
            ' of queried values, the same pair that ReadColorStatus sums into sumA, and reports it
            ' under the same label.
            Dim counterSum As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342675)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82343151))
            Dim counter6 As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342111))
            _logger.TraceLog(ResourceStrings.GetString(82428274), ResourceStrings.GetString(82379679))
            printerStatus = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))

            If (printerStatus = ResourceStrings.GetString(82437027)) OrElse (printerStatus = ResourceStrings.GetString(82437019)) OrElse (printerStatus = ResourceStrings.GetString(82437011)) OrElse (printerStatus = ResourceStrings.GetString(82437003)) Then
                'Do Nothing
            ElseIf (printerStatus = ResourceStrings.GetString(82436995)) Then

            End If

            'Adding Printer Meters to the SNMPTable
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + meterDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82436922) + CStr(blackVolume))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + meterDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82437526) + CStr(counter2))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + meterDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82437538) + CStr(counter3))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + meterDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82397900) + CStr(counter4))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + meterDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82437485) + CStr(counterSum))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + meterDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82390642) + CStr(counter6))

            'Coleta as Informações de Suprimentos
            _logger.TraceLog(ResourceStrings.GetString(82428274), ResourceStrings.GetString(82379655))
            ' The supply keys, types and colours are identical to ReadMonoStatus. Only the
            ' routineName carried into each record differs.
            RecordDeviceDetail(ipAddress, community, snmpVersion, supplyDate, blackVolume, blackVolume, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, routineName, defaultText, _deviceSerial, serialNumber)
            RecordDeviceDetail(ipAddress, community, snmpVersion, supplyDate, blackVolume, blackVolume, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, routineName, defaultText, _deviceSerial, serialNumber)
            RecordDeviceDetail(ipAddress, community, snmpVersion, supplyDate, blackVolume, blackVolume, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Drum_Photoconductor, _dh.Color_Black, routineName, defaultText, _deviceSerial, serialNumber)
            RecordDeviceDetail(ipAddress, community, snmpVersion, supplyDate, blackVolume, blackVolume, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Developer, _dh.Color_Black, routineName, defaultText, _deviceSerial, serialNumber)
            RecordDeviceDetail(ipAddress, community, snmpVersion, supplyDate, blackVolume, blackVolume, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Fuser, _dh.Color_Na, routineName, defaultText, _deviceSerial, serialNumber)

            'Obter os Alertas da Impressora
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)
            ' As in the mono routine, the event query receives blackVolume as its counter.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, serialNumber, _deviceName, _deviceSerial, blackVolume)

            'Gravando os arquivos XML
            WriteXMLData(ipAddress, community, snmpVersion, defaultText, routineName, serialNumber, meterDate)

            ' The arguments match ReadMonoStatus position for position, including the comma-to-'#'
            ' replacement on three values.
            SaveInventoryReport(_deviceName, _deviceSerial, meterDate, defaultText, routineName, serialNumber, emptyText, description, String.Empty, displayName.Replace(","c, "#"c), macName.Replace(","c, "#"c), ipAddress, model.Replace(","c, "#"c), constPath, constFileName)

        Catch ex As SnmpSharpNet.SnmpException
            ' On an SnmpException the remaining steps are skipped and only the message is logged
            ' under this routine's source.
            _logger.TraceLog(ResourceStrings.GetString(82428274), ResourceStrings.GetString(82379631) + ex.Message)
        End Try
    End Sub

#End Region

#Region "READ.COLOR.STATUS"

    ''' <summary>
    ''' Collects a colour device's identity, ten counter figures and fourteen supply readings.
    ''' Unlike the mono routines, the TraceLog source and routineName come from different resource
    ''' strings, so log entries and saved records carry different labels.
    ''' </summary>
    Private Sub ReadColorStatus(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal flag As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82430888), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82430888), ResourceStrings.GetString(82379712))
            Dim serialNumber As String
            Dim defaultText As String = ResourceStrings.GetString(82433345)
            Dim routineName As String = ResourceStrings.GetString(82429551)
            serialNumber = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82390088))
            ' Both volumes are kept because every supply call receives both, and the supply's
            ' colour decides which one is recorded.
            Dim colorVolume, blackVolume As Integer
            Dim supplyDate, meterDate, printerStatus As String
            Dim counterA, counterB, counterC As Integer
            Dim model As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439233))
            Dim description As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))
            Dim displayName As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim macName As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim emptyText As String = String.Empty
            meterDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            supplyDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim constPath As String = ResourceStrings.GetString(82439336)
            Dim constFileName As String = ResourceStrings.GetString(82437233)
            _logger.TraceLog(ResourceStrings.GetString(82430888), ResourceStrings.GetString(82379703))
            blackVolume = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439498))
            ' counterA, colorVolume, counterB and counterC each get their own report line and are
            ' also summed into the first line.
            counterA = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82345173))
            colorVolume = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342247))
            counterB = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342558))
            counterC = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342507))
            ' counterD and counterE use the same queries as counter2 and counter3 in the mono
            ' routines and are reported under the same labels.
            Dim counterD As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82345134))
            Dim counterE As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82345044))
            ' sumA adds the same two values that ReadMonoStatusAlt reports as counterSum, under
            ' the same label.
            Dim sumA As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342675)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82343151))
            Dim counterF As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342111))
            ' sumB adds the value the mono routines report as counter4 to one further query, and
            ' it is reported under counter4's label.
            Dim sumB As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82342468)) + QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82343099))
            _logger.TraceLog(ResourceStrings.GetString(82430888), ResourceStrings.GetString(82379679))
            ' The status text is read after all counters have been queried.
            printerStatus = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))

            If (printerStatus = ResourceStrings.GetString(82437027)) OrElse (printerStatus = ResourceStrings.GetString(82437019)) OrElse (printerStatus = ResourceStrings.GetString(82437011)) OrElse (printerStatus = ResourceStrings.GetString(82437003)) Then
                'Do Nothing
            ElseIf (printerStatus = ResourceStrings.GetString(82436995)) Then

            End If

            'Adding Printer Meters to the SNMPTable
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + meterDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82436922) + CStr(colorVolume + counterA + counterB + counterC))
            ' The line before this one reports colorVolume + counterA + counterB + counterC under
            ' the label the mono routines use for blackVolume, so 4000 + 2500 + 300 + 200 is
            ' reported as 7000. blackVolume itself is not on any report line in this routine.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + meterDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82443894) + CStr(counterA))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + meterDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82443870) + CStr(colorVolume))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + meterDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82343060) + CStr(counterB))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + meterDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82343037) + CStr(counterC))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + meterDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82437526) + CStr(counterD))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + meterDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82437538) + CStr(counterE))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + meterDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82397900) + CStr(sumB))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + meterDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82437485) + CStr(sumA))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + meterDate + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82390642) + CStr(counterF))

            'Coleta as Informações de Suprimentos
            _logger.TraceLog(ResourceStrings.GetString(82430888), ResourceStrings.GetString(82379655))
            ' The fourteen calls cover toner, drum and developer for cyan, magenta, yellow and
            ' black, plus waste toner and fuser tagged _dh.Color_Na. The first five key triples
            ' are the same ones the mono routines pass for toner, waste toner, drum, developer and
            ' fuser, and here they are paired with different types and colours.
            RecordDeviceDetail(ipAddress, community, snmpVersion, supplyDate, blackVolume, colorVolume, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, routineName, defaultText, _deviceSerial, serialNumber)
            RecordDeviceDetail(ipAddress, community, snmpVersion, supplyDate, blackVolume, colorVolume, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, routineName, defaultText, _deviceSerial, serialNumber)
            RecordDeviceDetail(ipAddress, community, snmpVersion, supplyDate, blackVolume, colorVolume, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, routineName, defaultText, _deviceSerial, serialNumber)
            RecordDeviceDetail(ipAddress, community, snmpVersion, supplyDate, blackVolume, colorVolume, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, routineName, defaultText, _deviceSerial, serialNumber)
            RecordDeviceDetail(ipAddress, community, snmpVersion, supplyDate, blackVolume, colorVolume, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, routineName, defaultText, _deviceSerial, serialNumber)
            ' The drum and developer calls for cyan, magenta and yellow receive colorVolume when
            ' recorded. Black and Na-tagged supplies receive blackVolume.
            RecordDeviceDetail(ipAddress, community, snmpVersion, supplyDate, blackVolume, colorVolume, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Cyan, routineName, defaultText, _deviceSerial, serialNumber)
            RecordDeviceDetail(ipAddress, community, snmpVersion, supplyDate, blackVolume, colorVolume, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, routineName, defaultText, _deviceSerial, serialNumber)
            RecordDeviceDetail(ipAddress, community, snmpVersion, supplyDate, blackVolume, colorVolume, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Yellow, routineName, defaultText, _deviceSerial, serialNumber)
            RecordDeviceDetail(ipAddress, community, snmpVersion, supplyDate, blackVolume, colorVolume, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Black, routineName, defaultText, _deviceSerial, serialNumber)
            RecordDeviceDetail(ipAddress, community, snmpVersion, supplyDate, blackVolume, colorVolume, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Developer, _dh.Color_Cyan, routineName, defaultText, _deviceSerial, serialNumber)
            RecordDeviceDetail(ipAddress, community, snmpVersion, supplyDate, blackVolume, colorVolume, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.Developer, _dh.Color_Magenta, routineName, defaultText, _deviceSerial, serialNumber)
            RecordDeviceDetail(ipAddress, community, snmpVersion, supplyDate, blackVolume, colorVolume, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), _dh.Developer, _dh.Color_Yellow, routineName, defaultText, _deviceSerial, serialNumber)
            RecordDeviceDetail(ipAddress, community, snmpVersion, supplyDate, blackVolume, colorVolume, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), _dh.Developer, _dh.Color_Black, routineName, defaultText, _deviceSerial, serialNumber)
            RecordDeviceDetail(ipAddress, community, snmpVersion, supplyDate, blackVolume, colorVolume, ResourceStrings.GetString(82410064), ResourceStrings.GetString(82410037), ResourceStrings.GetString(82410006), _dh.Fuser, _dh.Color_Na, routineName, defaultText, _deviceSerial, serialNumber)

            'Obter os Alertas da Impressora
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)
            ' Eventos receives blackVolume, not colorVolume or the combined total reported on the
            ' first line.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, serialNumber, _deviceName, _deviceSerial, blackVolume)

            'Gravando os arquivos XML
            WriteXMLData(ipAddress, community, snmpVersion, defaultText, routineName, serialNumber, meterDate)

            ' The inventory call matches the mono routines except that routineName carries this
            ' routine's separate label.
            SaveInventoryReport(_deviceName, _deviceSerial, meterDate, defaultText, routineName, serialNumber, emptyText, description, String.Empty, displayName.Replace(","c, "#"c), macName.Replace(","c, "#"c), ipAddress, model.Replace(","c, "#"c), constPath, constFileName)

        Catch ex As SnmpSharpNet.SnmpException
            ' Only SnmpException is caught here. Any other exception, including one from a failing
            ' supply record or output call, propagates to the caller.
            _logger.TraceLog(ResourceStrings.GetString(82430888), ResourceStrings.GetString(82379631) + ex.Message)
        End Try
    End Sub

#End Region

#Region "QUERY.SUPPLY"

    ''' <summary>
    ''' Reads one supply with a single SNMP Get of three values, turns the level into a percentage
    ''' and appends an eleven-field detail line before saving through SaveSupplyLevel. The keys are
    ''' added in name, capacity, level order, and the indexed reads below depend on that order.
    ''' </summary>
    Private Sub QuerySupply(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal supplyDate As String, ByVal blackVolume As Integer, ByVal colorVolume As Integer, ByVal nameOid As String, ByVal capacityOid As String, ByVal levelOid As String, ByVal supplyType As String, ByVal color As String, ByVal routineName As String, ByVal defaultText As String, ByVal deviceSerial As String, ByVal serialNumber As String)
        Try
            Dim level As Integer
            Dim packet As Object
            Dim agent As AgentParameters
            Dim request As Pdu
            Dim supplyName As String
            Dim volume As Integer
            Dim versionText, dateText, extraText, typeText, colorText As String
            Dim capacity As Integer
            ' The community string is wrapped for AgentParameters, which carries it and the
            ' protocol version into the request.
            Dim communityText As OctetString = New OctetString(community)
            agent = New AgentParameters(communityText)
            dateText = supplyDate
            ' The version text is upper-cased and trimmed, so version matching ignores case and
            ' surrounding spaces. It is then compared with three resource strings.
            versionText = snmpVersion.ToUpper().Trim()
            Select Case versionText
                Case ResourceStrings.GetString(82414588)
                    agent.Version = SnmpSharpNet.SnmpVersion.Ver1
                    ' The packet objects created in these branches are overwritten by the Request
                    ' result below. What each branch contributes to the request is agent.Version.
                    packet = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agent.Version = SnmpSharpNet.SnmpVersion.Ver2
                    packet = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agent.Version = SnmpSharpNet.SnmpVersion.Ver3
                    packet = New SnmpV3Packet()
            End Select
            ' The address text is parsed by the SNMP library and converted to a
            ' System.Net.IPAddress for UdpTarget.
            Dim address As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(ipAddress)
            ' UdpTarget sends to UDP port 161, the standard SNMP agent port, with a 2000 ms
            ' timeout and one retry.
            Dim target As UdpTarget = New UdpTarget(CType(address, System.Net.IPAddress), 161, 2000, 1)
            request = New Pdu(PduType.Get)
            ' The order in which the keys are added fixes the response indexes: 0 is the name, 1
            ' the capacity and 2 the level.
            request.VbList.Add(nameOid)
            request.VbList.Add(capacityOid)
            request.VbList.Add(levelOid)
            Try
                ' The response is held in an Object variable, so every later read from it is
                ' late-bound through CallByName.
                packet = target.Request(request, agent)
            Finally
                ' Closing in Finally releases the UDP socket whether Request returns or throws.
                target.Close()
            End Try
            ' Or evaluates all three comparisons. Black, black-K2 or Na selects blackVolume, and
            ' any other colour selects colorVolume, so a cyan drum with blackVolume 1500 and
            ' colorVolume 900 records 900.
            If color.Equals(_dh.Color_Black) Or color.Equals(_dh.Color_Black_K2) Or color.Equals(_dh.Color_Na) Then
                volume = blackVolume
            Else
                volume = colorVolume
            End If
            ' supplyName is set before the inner Try so the Catch can always log it. If the first
            ' read fails, it is still empty.
            supplyName = String.Empty
            Try
                ' Three nested late-bound property reads, with index 0 picking the first response
                ' value, which answers nameOid.
                supplyName = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                Dim emptyField As String = String.Empty
                ' extraText and emptyField stay empty, so two of the eleven detail fields are
                ' always blank.
                extraText = String.Empty
                typeText = supplyType
                colorText = color
                ' The level is read from index 2 and the capacity from index 1. If either text is
                ' not numeric, CInt throws and control jumps to the Catch without adding a detail
                ' line.
                level = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                capacity = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                ' Equal readings skip the division. A positive one is a full supply and becomes
                ' 100, so 80 of 80 and 250 of 250 both give 100. 0 of 0 stays 0 instead of
                ' reaching 0/0, and equal negative values pass through unchanged.
                If level.Equals(capacity) Then
                    level = level
                    If level > 0 Then
                        level = 100
                    End If
                Else
                    ' VB's / is floating-point division, and CInt rounds to the nearest integer
                    ' with halves going to even. Level 37 of capacity 80 gives 46.25, recorded as
                    ' 46, and level 1 of 8 gives 12.5, recorded as 12. A capacity of 0 with a
                    ' non-zero level makes the quotient infinite, so CInt throws an
                    ' OverflowException that the Catch below handles.
                    level = CInt(level / capacity * 100)
                End If
                ' The eleven fields, joined by the separator resource string, are _deviceName,
                ' deviceSerial, dateText, serialNumber, volume, supplyName, extraText, emptyField,
                ' typeText, level and colorText. The device name comes from the class field, while
                ' the serial comes from the parameter.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82438990) + CStr(volume) + ResourceStrings.GetString(82438990) + supplyName + ResourceStrings.GetString(82438990) + extraText + ResourceStrings.GetString(82438990) + emptyField + ResourceStrings.GetString(82438990) + typeText + ResourceStrings.GetString(82438990) + CStr(level) + ResourceStrings.GetString(82438990) + colorText)
                ' The detail line is added before the record is saved. If SaveSupplyLevel
                ' throws, the line stays in _detailLines and the Catch below only logs.
                SaveSupplyLevel(_deviceName, deviceSerial, dateText, routineName, defaultText, serialNumber, typeText, colorText, supplyName, volume, extraText, level)
            Catch ex As Exception
                ' The three log entries share one source built from routineName and serialNumber.
                ' They record the supply name with its colour, then the routine with the serial,
                ' then the exception message.
                _logger.TraceLog(ResourceStrings.GetString(82438982) + routineName + ResourceStrings.GetString(82413855) + serialNumber, ResourceStrings.GetString(82438937) + supplyName + ResourceStrings.GetString(82414465) + color)
                _logger.TraceLog(ResourceStrings.GetString(82438982) + routineName + ResourceStrings.GetString(82413855) + serialNumber, ResourceStrings.GetString(82439418) + routineName + ResourceStrings.GetString(82414465) + serialNumber)
                _logger.TraceLog(ResourceStrings.GetString(82438982) + routineName + ResourceStrings.GetString(82413855) + serialNumber, ex.Message)
            End Try
        Catch snmpEx As SnmpSharpNet.SnmpException
            ' This catch is reached only for SnmpExceptions thrown outside the inner Try, such as
            ' from the request. Other exception types from those statements reach the caller.
            _logger.TraceLog(ResourceStrings.GetString(82349908), ResourceStrings.GetString(82439368) + snmpEx.Message)
        End Try
    End Sub

#End Region

#Region "DETECT.DEVICE.FAMILY"

    ''' <summary>
    ''' Reads one identifying value from the device and routes the device to one of five
    ''' family-specific routines. Version selection, the target settings and the response read work
    ''' the same way as in QuerySupply.
    ''' </summary>
    Private Sub DetectDeviceFamily(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String)
        Try
            Dim familyText As String
            Dim agent As AgentParameters
            Dim packet As Object
            Dim versionText As String
            Dim request As Pdu
            Dim communityText As OctetString = New OctetString(community)
            agent = New AgentParameters(communityText)
            versionText = snmpVersion.ToUpper().Trim()
            Select Case versionText
                Case ResourceStrings.GetString(82414588)
                    agent.Version = SnmpSharpNet.SnmpVersion.Ver1
                    packet = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agent.Version = SnmpSharpNet.SnmpVersion.Ver2
                    packet = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agent.Version = SnmpSharpNet.SnmpVersion.Ver3
                    packet = New SnmpV3Packet()
            End Select
            Dim address As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(ipAddress)
            Dim target As UdpTarget = New UdpTarget(CType(address, System.Net.IPAddress), 161, 2000, 1)
            request = New Pdu(PduType.Get)
            ' Only one key is requested, so the response holds a single value at index 0.
            request.VbList.Add(ResourceStrings.GetString(82386066))
            Try
                packet = target.Request(request, agent)
            Finally
                target.Close()
            End Try
            familyText = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' The raw text is logged before normalisation, so the log keeps the device's full
            ' answer.
            _logger.TraceLog(ResourceStrings.GetString(82343184), familyText)
            ' Each matching check replaces the whole text with its key, and later checks then test
            ' that key. The first matching key therefore wins, unless that key itself contains a
            ' later one. Text containing both the first and third keys becomes the first key, and
            ' the third check then fails.
            If familyText.Contains(ResourceStrings.GetString(82343672)) Then
                familyText = ResourceStrings.GetString(82343672)
            End If
            If familyText.Contains(ResourceStrings.GetString(82343653)) Then
                familyText = ResourceStrings.GetString(82343653)
            End If
            If familyText.Contains(ResourceStrings.GetString(82343616)) Then
                familyText = ResourceStrings.GetString(82343616)
            End If
            ' The first three cases receive normalised text. The last two need the raw value to
            ' equal their key exactly, because no substring check comes before them. Text matching
            ' no case dispatches nothing, and every dispatched routine receives False as its last
            ' argument.
            Select Case familyText
                Case ResourceStrings.GetString(82343672)
                    LogDeviceAlertsStandard(ipAddress, community, snmpVersion, False)
                Case ResourceStrings.GetString(82343653)
                    LogColorDeviceAlerts(ipAddress, community, snmpVersion, False)
                Case ResourceStrings.GetString(82343616)
                    LogDeviceAlertsWithTotals(ipAddress, community, snmpVersion, False)
                Case ResourceStrings.GetString(82343599)
                    RecordPrinterStatus(ipAddress, community, snmpVersion, False)
                Case ResourceStrings.GetString(82343563)
                    RecordTonerLevels(ipAddress, community, snmpVersion, False)
            End Select
        Catch snmpEx As SnmpSharpNet.SnmpException
            ' The stack trace, not the message, is appended to the logged resource string.
            _logger.TraceLog(ResourceStrings.GetString(82343184), ResourceStrings.GetString(82343542) + snmpEx.StackTrace)
        End Try
    End Sub

#End Region

End Class
