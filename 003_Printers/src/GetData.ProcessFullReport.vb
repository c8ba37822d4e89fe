' Three SNMP report routines read one printer's identity values, counters and supply states, then
' pass the result to storage. Each run takes the same path. It resets the shared _reportLines and
' _detailLines, queries text and integers through QueryValueText and QueryValueInt, and appends
' one formatted row per counter to _reportLines. It then calls PollPrinterStatus once per supply
' and color, fills Alertas and Eventos, and ends with WriteXMLData followed by
' SaveInventoryReport. The routines differ in the counters they read, the rows they write and the
' supplies they poll. An SnmpException stops the rest of a run, while a failure in the two storage
' calls is written to _errorLog and flushed with GravaLogError.
Option Strict Off
Option Explicit On

Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Writes nine counter rows, including three net values, and polls twelve supply entries.
    ''' _deviceName and _deviceSerial must already be set, because both go into every row and the
    ''' name is upper-cased below.
    ''' </summary>
    Private Sub ProcessFullReport(ByVal ipaddress As String, ByVal comunidade As String, ByVal serie As String, ByVal dohomolog As Boolean)
        ' The outer handler catches only SnmpException. Any other exception, such as a Nothing
        ' _deviceName reaching ToUpper, leaves the method to its caller.
        Try

            _logger.TraceLog(ResourceStrings.GetString(82359415), ResourceStrings.GetString(82379739))

            ' DeviceHomolog is set before any query, so it keeps this value even when a later
            ' query fails.
            DeviceHomolog = ResourceStrings.GetString(82437252)

            ' Both lists are cleared first, so a run that stops on an SnmpException leaves only
            ' the rows added before the failure and never rows from an earlier device.
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82359415), ResourceStrings.GetString(82379712))

            Dim retorno As String
            ' modelo and EventoID are fixed per routine. Here EventoID uses the same resource
            ' value as the trace category, and together with retorno they go to every
            ' PollPrinterStatus, WriteXMLData and SaveInventoryReport call of this run.
            Dim modelo As String = ResourceStrings.GetString(82364652)
            Dim EventoID As String = ResourceStrings.GetString(82359415)
            ' retorno is queried once and reused as the fourth field of every report row and as an
            ' argument to each later call, so all output of one run carries the same value.
            retorno = QueryValueText(ipaddress, comunidade, serie, ResourceStrings.GetString(82390088))

            Dim nome_inf As String = QueryValueText(ipaddress, comunidade, serie, ResourceStrings.GetString(82439233))
            Dim serie_inf As String = QueryValueText(ipaddress, comunidade, serie, ResourceStrings.GetString(82442456))
            ' Every occurrence of the string from resource 82412121 is removed from the raw reply
            ' before HexToString converts it. The next line treats tag_epson_ascii the same way.
            Dim nsr_epson_ascii As String = HexToString(QueryValueText(ipaddress, comunidade, serie, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim tag_epson_ascii As String = HexToString(QueryValueText(ipaddress, comunidade, serie, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Commas and semicolons both act as field separators. For example "A,B;C" becomes
            ' {"A","B","C"} and Modelo_SHORT is "B". A reply with no separator leaves
            ' Modelo_SHORT empty.
            Dim modelx As String() = QueryValueText(ipaddress, comunidade, serie, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim Modelo_SHORT As String = If(modelx.Length > 1, modelx(1), String.Empty)
            ' data and dataex come from two separate Date.Now reads with different formats. data
            ' goes into the report rows, the XML and the inventory record, while dataex goes only
            ' to PollPrinterStatus.
            Dim data As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim dataex As String = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' These two values are not read from the device. They are fixed resource strings
            ' passed straight to SaveInventoryReport, and ProcessCounterReport uses different
            ' resource strings for them.
            Dim IP_ATRIBFIXO As String = ResourceStrings.GetString(82443000)
            Dim MAC_ATRIBFIXO As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82359415), ResourceStrings.GetString(82379703))

            'ler contadores
            Dim contadorTotal As Integer = QueryValueInt(ipaddress, comunidade, serie, ResourceStrings.GetString(82365557))
            ' Each counter is its own query, run in sequence. An SnmpException on any of them
            ' skips every later step, including all report rows, because no row is added until
            ' every counter is read.
            Dim contador2 As Integer = QueryValueInt(ipaddress, comunidade, serie, ResourceStrings.GetString(82365784))
            Dim contador3 As Integer = QueryValueInt(ipaddress, comunidade, serie, ResourceStrings.GetString(82365748))
            Dim ajuste1 As Integer = QueryValueInt(ipaddress, comunidade, serie, ResourceStrings.GetString(82366089))
            Dim ajuste2 As Integer = QueryValueInt(ipaddress, comunidade, serie, ResourceStrings.GetString(82366053))
            Dim ajuste3 As Integer = QueryValueInt(ipaddress, comunidade, serie, ResourceStrings.GetString(82366001))
            ' The net values start at 0, so the three net rows below are still written, each with
            ' 0, when the name test fails.
            Dim liquido1 As Integer = 0
            Dim liquido2 As Integer = 0
            Dim liquido3 As Integer = 0

            ' The name is upper-cased and then compared exactly with the resource value, so a
            ' match needs that value to be in upper case. For example, contadorTotal 15000 with
            ' ajuste1 500 gives liquido1 14500. Nothing clamps the result, so 400 with 600 gives
            ' -200.
            If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82362580)) Then
                liquido1 = contadorTotal - ajuste1
                liquido2 = contador2 - ajuste2
                liquido3 = contador3 - ajuste3
            End If

            _logger.TraceLog(ResourceStrings.GetString(82359415), ResourceStrings.GetString(82379679))

            QueryValueText(ipaddress, comunidade, serie, ResourceStrings.GetString(82442432))

            ' Each row joins name, serial, data and retorno with the resource 82438990 string,
            ' then appends a label string and the value through CStr. Rows go in this order:
            ' total, contador3, contador2, the three adjustments, then the three net values.
            ' contador3 comes before contador2.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + retorno + ResourceStrings.GetString(82436922) + CStr(contadorTotal))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + retorno + ResourceStrings.GetString(82443870) + CStr(contador3))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + retorno + ResourceStrings.GetString(82443894) + CStr(contador2))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + retorno + ResourceStrings.GetString(82380239) + CStr(ajuste1))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + retorno + ResourceStrings.GetString(82380222) + CStr(ajuste2))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + retorno + ResourceStrings.GetString(82380196) + CStr(ajuste3))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + retorno + ResourceStrings.GetString(82379870) + CStr(liquido1))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + retorno + ResourceStrings.GetString(82380173) + CStr(liquido2))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + retorno + ResourceStrings.GetString(82380147) + CStr(liquido3))

            _logger.TraceLog(ResourceStrings.GetString(82359415), ResourceStrings.GetString(82379655))

            ' Each call passes three resource keys, a _dh category and a color, together with
            ' contadorTotal and contador3. The twelve calls cover four toner colors, four
            ' image-unit colors, then transfer roller, fuser, waste toner and accumulator belt
            ' with Color_Na. ProcessTonerReport pairs the same key triplets with other categories
            ' and colors, so each triplet here belongs to its own call.
            PollPrinterStatus(ipaddress, comunidade, serie, dataex, contadorTotal, contador3, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, EventoID, modelo, _deviceSerial, retorno)
            PollPrinterStatus(ipaddress, comunidade, serie, dataex, contadorTotal, contador3, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, EventoID, modelo, _deviceSerial, retorno)
            PollPrinterStatus(ipaddress, comunidade, serie, dataex, contadorTotal, contador3, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, EventoID, modelo, _deviceSerial, retorno)
            PollPrinterStatus(ipaddress, comunidade, serie, dataex, contadorTotal, contador3, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, EventoID, modelo, _deviceSerial, retorno)
            PollPrinterStatus(ipaddress, comunidade, serie, dataex, contadorTotal, contador3, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Image_Unit, _dh.Color_Black, EventoID, modelo, _deviceSerial, retorno)
            PollPrinterStatus(ipaddress, comunidade, serie, dataex, contadorTotal, contador3, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Image_Unit, _dh.Color_Cyan, EventoID, modelo, _deviceSerial, retorno)
            PollPrinterStatus(ipaddress, comunidade, serie, dataex, contadorTotal, contador3, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.Image_Unit, _dh.Color_Magenta, EventoID, modelo, _deviceSerial, retorno)
            PollPrinterStatus(ipaddress, comunidade, serie, dataex, contadorTotal, contador3, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), _dh.Image_Unit, _dh.Color_Yellow, EventoID, modelo, _deviceSerial, retorno)
            PollPrinterStatus(ipaddress, comunidade, serie, dataex, contadorTotal, contador3, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Transfer_Roller, _dh.Color_Na, EventoID, modelo, _deviceSerial, retorno)
            PollPrinterStatus(ipaddress, comunidade, serie, dataex, contadorTotal, contador3, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Fuser, _dh.Color_Na, EventoID, modelo, _deviceSerial, retorno)
            PollPrinterStatus(ipaddress, comunidade, serie, dataex, contadorTotal, contador3, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Waste_Toner, _dh.Color_Na, EventoID, modelo, _deviceSerial, retorno)
            PollPrinterStatus(ipaddress, comunidade, serie, dataex, contadorTotal, contador3, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Accumulator_Belt, _dh.Color_Na, EventoID, modelo, _deviceSerial, retorno)

            ' Alertas comes from this class's GetDeviceAlerts using only the connection values.
            ' Eventos comes from _deviceEvents, which also receives retorno, name, serial and the
            ' total counter. Both run after polling and before storage, so a later storage failure
            ' leaves them set.
            Alertas = GetDeviceAlerts(ipaddress, comunidade, serie)
            Eventos = _deviceEvents.GetDeviceAlerts(ipaddress, comunidade, serie, retorno, _deviceName, _deviceSerial, contadorTotal)

            ' Only storage failures are caught here. WriteXMLData runs first, so if it throws,
            ' SaveInventoryReport is skipped for this reading.
            Try
                WriteXMLData(ipaddress, comunidade, serie, modelo, EventoID, retorno, data)
                ' Commas in these three text values become '#' before saving, so "A,B" is stored
                ' as "A#B". serie_inf is passed unchanged. Modelo_SHORT cannot hold a comma,
                ' because commas were turned into split points. The ninth argument is String.Empty
                ' in all three routines.
                SaveInventoryReport(_deviceName, _deviceSerial, data, modelo, EventoID, retorno, Modelo_SHORT, serie_inf, String.Empty, nsr_epson_ascii.Replace(","c, "#"c), tag_epson_ascii.Replace(","c, "#"c), ipaddress, nome_inf.Replace(","c, "#"c), IP_ATRIBFIXO, MAC_ATRIBFIXO)
            Catch ex As Exception
                ' The entry is four lines. The resource 82438662 string goes first and last, with
                ' a timestamped fixed message and a timestamped ex.Message between them.
                ' GravaLogError runs only after all four are added. The timestamps use a fresh
                ' Date.Now in the data format, so they can differ from data.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch exSNMP As SnmpException
            ' The SNMP failure goes only to the trace with its message. Nothing is added to
            ' _errorLog, both storage calls are skipped, and _reportLines keeps whatever rows were
            ' added before the failure.
            _logger.TraceLog(ResourceStrings.GetString(82359415), ResourceStrings.GetString(82379631) + exSNMP.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same path as ProcessFullReport but computes no net values. It adds contador4 and
    ''' a sum of two readings, and polls four toner colors and four drum colors. Its trace category
    ''' comes from resource 82368387 while EventoID comes from 82359377; the other two routines use
    ''' one value for both.
    ''' </summary>
    Private Sub ProcessTonerReport(ByVal ipaddress As String, ByVal comunidade As String, ByVal serie As String, ByVal dohomolog As Boolean)
        Try

            _logger.TraceLog(ResourceStrings.GetString(82368387), ResourceStrings.GetString(82379739))

            DeviceHomolog = ResourceStrings.GetString(82437252)

            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82368387), ResourceStrings.GetString(82379712))

            Dim retorno As String
            Dim modelo As String = ResourceStrings.GetString(82364652)
            ' This EventoID is passed to every PollPrinterStatus call and to both storage calls,
            ' so it marks all output of this routine apart from the other two.
            Dim EventoID As String = ResourceStrings.GetString(82359377)
            retorno = QueryValueText(ipaddress, comunidade, serie, ResourceStrings.GetString(82390088))

            Dim nome_inf As String = QueryValueText(ipaddress, comunidade, serie, ResourceStrings.GetString(82439233))
            Dim serie_inf As String = QueryValueText(ipaddress, comunidade, serie, ResourceStrings.GetString(82442456))
            Dim nsr_epson_ascii As String = HexToString(QueryValueText(ipaddress, comunidade, serie, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim tag_epson_ascii As String = HexToString(QueryValueText(ipaddress, comunidade, serie, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim modelx As String() = QueryValueText(ipaddress, comunidade, serie, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim Modelo_SHORT As String = If(modelx.Length > 1, modelx(1), String.Empty)
            Dim data As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim dataex As String = Format(Date.Now, ResourceStrings.GetString(82413824))
            Dim IP_ATRIBFIXO As String = ResourceStrings.GetString(82443000)
            Dim MAC_ATRIBFIXO As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82368387), ResourceStrings.GetString(82379703))

            Dim contadorTotal As Integer = QueryValueInt(ipaddress, comunidade, serie, ResourceStrings.GetString(82365557))
            Dim contador2 As Integer = QueryValueInt(ipaddress, comunidade, serie, ResourceStrings.GetString(82365784))
            Dim contador3 As Integer = QueryValueInt(ipaddress, comunidade, serie, ResourceStrings.GetString(82365748))
            Dim ajuste1 As Integer = QueryValueInt(ipaddress, comunidade, serie, ResourceStrings.GetString(82366089))
            ' ajuste3 is read before ajuste2, and its row is also written before ajuste2's row,
            ' the reverse of ProcessFullReport.
            Dim ajuste3 As Integer = QueryValueInt(ipaddress, comunidade, serie, ResourceStrings.GetString(82366001))
            Dim ajuste2 As Integer = QueryValueInt(ipaddress, comunidade, serie, ResourceStrings.GetString(82366053))
            Dim contador4 As Integer = QueryValueInt(ipaddress, comunidade, serie, ResourceStrings.GetString(82439498))
            ' The two readings are queried one after the other and added once both return. For
            ' example, 1200 and 300 give 1500, and only the sum is reported.
            Dim somaContadores As Integer = QueryValueInt(ipaddress, comunidade, serie, ResourceStrings.GetString(82369037)) + QueryValueInt(ipaddress, comunidade, serie, ResourceStrings.GetString(82366251))

            _logger.TraceLog(ResourceStrings.GetString(82368387), ResourceStrings.GetString(82379679))

            QueryValueText(ipaddress, comunidade, serie, ResourceStrings.GetString(82442432))

            ' Rows go in this order: total, contador3, contador2, ajuste1, ajuste3, ajuste2,
            ' contador4, then the sum, eight rows in all. Each uses the same prefix as the other
            ' routines.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + retorno + ResourceStrings.GetString(82436922) + CStr(contadorTotal))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + retorno + ResourceStrings.GetString(82443870) + CStr(contador3))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + retorno + ResourceStrings.GetString(82443894) + CStr(contador2))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + retorno + ResourceStrings.GetString(82380239) + CStr(ajuste1))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + retorno + ResourceStrings.GetString(82380196) + CStr(ajuste3))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + retorno + ResourceStrings.GetString(82380222) + CStr(ajuste2))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + retorno + ResourceStrings.GetString(82381431) + CStr(contador4))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + retorno + ResourceStrings.GetString(82437485) + CStr(somaContadores))

            _logger.TraceLog(ResourceStrings.GetString(82368387), ResourceStrings.GetString(82379655))

            ' The toner colors here run Black, Yellow, Magenta, Cyan on the same key triplets that
            ' ProcessFullReport pairs with Cyan, Magenta, Yellow, Black. The four drum calls reuse
            ' the triplets that ProcessFullReport uses for fuser, waste toner, accumulator belt
            ' and black image unit.
            PollPrinterStatus(ipaddress, comunidade, serie, dataex, contadorTotal, contador3, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, EventoID, modelo, _deviceSerial, retorno)
            PollPrinterStatus(ipaddress, comunidade, serie, dataex, contadorTotal, contador3, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Yellow, EventoID, modelo, _deviceSerial, retorno)
            PollPrinterStatus(ipaddress, comunidade, serie, dataex, contadorTotal, contador3, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, EventoID, modelo, _deviceSerial, retorno)
            PollPrinterStatus(ipaddress, comunidade, serie, dataex, contadorTotal, contador3, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Cyan, EventoID, modelo, _deviceSerial, retorno)
            PollPrinterStatus(ipaddress, comunidade, serie, dataex, contadorTotal, contador3, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, EventoID, modelo, _deviceSerial, retorno)
            PollPrinterStatus(ipaddress, comunidade, serie, dataex, contadorTotal, contador3, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Yellow, EventoID, modelo, _deviceSerial, retorno)
            PollPrinterStatus(ipaddress, comunidade, serie, dataex, contadorTotal, contador3, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, EventoID, modelo, _deviceSerial, retorno)
            PollPrinterStatus(ipaddress, comunidade, serie, dataex, contadorTotal, contador3, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Cyan, EventoID, modelo, _deviceSerial, retorno)

            ' Alerts and events are gathered after all polling and before storage, as in the other
            ' two routines.
            Alertas = GetDeviceAlerts(ipaddress, comunidade, serie)
            Eventos = _deviceEvents.GetDeviceAlerts(ipaddress, comunidade, serie, retorno, _deviceName, _deviceSerial, contadorTotal)

            ' Same storage step as ProcessFullReport. If WriteXMLData throws, SaveInventoryReport
            ' is not reached, and the error goes to _errorLog instead of the trace.
            Try
                WriteXMLData(ipaddress, comunidade, serie, modelo, EventoID, retorno, data)
                SaveInventoryReport(_deviceName, _deviceSerial, data, modelo, EventoID, retorno, Modelo_SHORT, serie_inf, String.Empty, nsr_epson_ascii.Replace(","c, "#"c), tag_epson_ascii.Replace(","c, "#"c), ipaddress, nome_inf.Replace(","c, "#"c), IP_ATRIBFIXO, MAC_ATRIBFIXO)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch exSNMP As SnmpException
            ' Only SNMP failures end here. The rows added so far stay in _reportLines, and neither
            ' storage call runs.
            _logger.TraceLog(ResourceStrings.GetString(82368387), ResourceStrings.GetString(82379631) + exSNMP.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Counter-focused report with a toner row and a drum row. It reads values but the total as text
    ''' and converts them with CInt instead of QueryValueInt.
    ''' </summary>
    Private Sub ProcessCounterReport(ByVal ipaddress As String, ByVal comunidade As String, ByVal serie As String, ByVal dohomolog As Boolean)
        Try

            _logger.TraceLog(ResourceStrings.GetString(82359351), ResourceStrings.GetString(82379739))

            ' DeviceHomolog gets the same value as in the other two routines, before any device
            ' query.
            DeviceHomolog = ResourceStrings.GetString(82437252)

            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82359351), ResourceStrings.GetString(82379712))

            Dim retorno As String
            Dim modelo As String = ResourceStrings.GetString(82364652)
            ' EventoID and the trace category share one resource value in this routine.
            Dim EventoID As String = ResourceStrings.GetString(82359351)
            retorno = QueryValueText(ipaddress, comunidade, serie, ResourceStrings.GetString(82390088))

            Dim nome_inf As String = QueryValueText(ipaddress, comunidade, serie, ResourceStrings.GetString(82439233))
            Dim serie_inf As String = QueryValueText(ipaddress, comunidade, serie, ResourceStrings.GetString(82442456))
            Dim nsr_epson_ascii As String = HexToString(QueryValueText(ipaddress, comunidade, serie, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim tag_epson_ascii As String = HexToString(QueryValueText(ipaddress, comunidade, serie, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim modelx As String() = QueryValueText(ipaddress, comunidade, serie, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim Modelo_SHORT As String = If(modelx.Length > 1, modelx(1), String.Empty)
            Dim data As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim dataex As String = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' These fixed values come from different resource strings than in the other two
            ' routines, so this routine's inventory records carry other fixed IP and MAC
            ' attributes.
            Dim IP_ATRIBFIXO As String = ResourceStrings.GetString(82439336)
            Dim MAC_ATRIBFIXO As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82359351), ResourceStrings.GetString(82379703))

            ' QueryValueInt gives 0 on empty or non-numeric text. The trace after each read marks
            ' the last value read successfully.
            Dim contadorTotal As Integer = QueryValueInt(ipaddress, comunidade, serie, ResourceStrings.GetString(82365557))
            _logger.TraceLog(ResourceStrings.GetString(82359351), ResourceStrings.GetString(82368496))
            ' CInt converts the raw reply text, so "1234" becomes 1234. Empty or non-numeric text
            ' raises InvalidCastException. That is not an SnmpException, so it leaves the method
            ' with _reportLines already cleared and no rows added.
            Dim contador5 As Integer = CInt(QueryValueText(ipaddress, comunidade, serie, ResourceStrings.GetString(82365965)))
            _logger.TraceLog(ResourceStrings.GetString(82359351), ResourceStrings.GetString(82368494))
            Dim ajuste1 As Integer = CInt(QueryValueText(ipaddress, comunidade, serie, ResourceStrings.GetString(82366089)))
            _logger.TraceLog(ResourceStrings.GetString(82359351), ResourceStrings.GetString(82368479))
            Dim contador6 As Integer = CInt(QueryValueText(ipaddress, comunidade, serie, ResourceStrings.GetString(82366386)))
            _logger.TraceLog(ResourceStrings.GetString(82359351), ResourceStrings.GetString(82368423))
            ' The operands are evaluated left to right, so if the first conversion throws, the
            ' second query is never sent. For example, replies "800" and "200" give 1000.
            Dim somaContadores As Integer = CInt(QueryValueText(ipaddress, comunidade, serie, ResourceStrings.GetString(82369037))) + CInt(QueryValueText(ipaddress, comunidade, serie, ResourceStrings.GetString(82366251)))
            _logger.TraceLog(ResourceStrings.GetString(82359351), ResourceStrings.GetString(82368405))

            _logger.TraceLog(ResourceStrings.GetString(82359351), ResourceStrings.GetString(82379679))

            QueryValueText(ipaddress, comunidade, serie, ResourceStrings.GetString(82442432))

            ' Writes five rows, in this order: total, contador6, contador5, ajuste1, then the sum.
            ' contador6 comes before contador5, and each has its own label string.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + retorno + ResourceStrings.GetString(82436922) + CStr(contadorTotal))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + retorno + ResourceStrings.GetString(82437526) + CStr(contador6))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + retorno + ResourceStrings.GetString(82437538) + CStr(contador5))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + retorno + ResourceStrings.GetString(82380239) + CStr(ajuste1))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + retorno + ResourceStrings.GetString(82437485) + CStr(somaContadores))

            _logger.TraceLog(ResourceStrings.GetString(82359351), ResourceStrings.GetString(82379655))

            ' No contador3 is read in this routine, so contadorTotal fills both counter arguments.
            ' Only two entries are polled, black toner and black drum. The drum call uses the key
            ' triplet that ProcessFullReport uses for the fuser.
            PollPrinterStatus(ipaddress, comunidade, serie, dataex, contadorTotal, contadorTotal, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, EventoID, modelo, _deviceSerial, retorno)
            PollPrinterStatus(ipaddress, comunidade, serie, dataex, contadorTotal, contadorTotal, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, EventoID, modelo, _deviceSerial, retorno)

            ' Eventos gets contadorTotal as the total counter here too, the one value read through
            ' QueryValueInt in this routine.
            Alertas = GetDeviceAlerts(ipaddress, comunidade, serie)
            Eventos = _deviceEvents.GetDeviceAlerts(ipaddress, comunidade, serie, retorno, _deviceName, _deviceSerial, contadorTotal)

            ' Same storage step and error handling as the other two routines. The inventory record
            ' gets this routine's own fixed IP and MAC values.
            Try
                WriteXMLData(ipaddress, comunidade, serie, modelo, EventoID, retorno, data)
                SaveInventoryReport(_deviceName, _deviceSerial, data, modelo, EventoID, retorno, Modelo_SHORT, serie_inf, String.Empty, nsr_epson_ascii.Replace(","c, "#"c), tag_epson_ascii.Replace(","c, "#"c), ipaddress, nome_inf.Replace(","c, "#"c), IP_ATRIBFIXO, MAC_ATRIBFIXO)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch exSNMP As SnmpException
            ' Only SnmpException is handled. The InvalidCastException that a CInt conversion above
            ' can raise still passes to the caller.
            _logger.TraceLog(ResourceStrings.GetString(82359351), ResourceStrings.GetString(82379631) + exSNMP.Message)
        End Try
    End Sub

End Class
