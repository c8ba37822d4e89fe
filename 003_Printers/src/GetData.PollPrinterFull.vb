' Polls a printer over SNMP and turns the answers into text lines and saved records. Three
' variants share one flow. Each clears _reportLines and _detailLines, reads identity and status
' values, and adds counter lines to _reportLines. It then builds one detail line per toner supply
' and passes it to SaveSupplyLevel, fills Alertas and Eventos, and finishes with WriteXMLData
' followed by SaveInventoryReport. The variants differ in model code, version tag, which counters
' are read and summed, and how many toner supplies are read. Logged error paths append a framed
' block to _errorLog and then call GravaLogError.
Imports SnmpSharpNet
Imports System.Text
Imports System.Data.SqlClient
Imports TorneRo.Resources.Library
Imports System.Xml
Imports System.Math

Partial Public Class GetData

    '[ Coleções de leituras

    'Alertas

    'Variaveis do sistema

    Private Sub PollPrinterFull(ByVal ipprt As String, ByVal snmpcm As String, ByVal snmpVer As String, ByVal iPass As Boolean)

        ' Reads a four-colour printer: one status value, five counter lines, and a cyan, magenta,
        ' yellow and black toner entry. Each supply sits in its own Try, so a failure in one still
        ' lets the others, the alert fetch and the XML and inventory step run. The outer Try
        ' catches only SnmpException. Any other exception raised outside the inner blocks leaves
        ' the method to its caller, for example an OverflowException from the total below.
        Try
            ' These are declared without initial values. The per-supply variables are assigned and
            ' used only inside their own Try blocks.
            Dim serialNumber As String
            Dim readingDate As String
            Dim printerStatus As String
            Dim statusValue As Int32
            Dim modelCode As String
            Dim deviceType As String
            Dim readingDay As String
            Dim totalCount As Int32
            Dim countC As Int32
            Dim cyanLevel As Int32
            Dim magentaLevel As Int32
            Dim yellowLevel As Int32
            Dim blackLevel As Int32
            Dim cyanDescription As String
            Dim cyanCode As String
            Dim cyanType As String
            Dim cyanColor As String
            Dim magentaDescription As String
            Dim magentaCode As String
            Dim magentaType As String
            Dim magentaColor As String
            Dim yellowDescription As String
            Dim yellowCode As String
            Dim yellowType As String
            Dim yellowColor As String
            Dim blackDescription As String
            Dim blackCode As String
            Dim blackType As String
            Dim blackColor As String

            ' Both version tags go only to the closing SaveInventoryReport call. This method sends
            ' MDyV03000, while the two single-toner methods below send MDyV02000.
            Dim xmlVersion As String = "MDyV03000"
            Dim baseVersion As String = "MDyV01000"
            ' readingDate (dd/MM/yyyy HH:mm) goes into the text lines and both XML writers.
            ' readingDay (yyyy-MM-dd) goes only to SaveSupplyLevel.
            readingDate = Format(Date.Now, "dd/MM/yyyy HH:mm")
            readingDay = Format(Date.Now, "yyyy-MM-dd")
            ' Both lists are emptied before any reading, so they hold only lines from this call.
            ' Lines left by an earlier poll, including one that stopped part way, are dropped
            ' here.
            Me._reportLines.Clear()
            Me._detailLines.Clear()
            ' The literal model code and device type are passed unchanged to every SaveSupplyLevel
            ' call, to WriteXMLData and to SaveInventoryReport.
            modelCode = "25"
            deviceType = "Printer"
            ' deviceInfo and modelInfo are read once here and used only in the closing
            ' SaveInventoryReport call.
            Dim deviceInfo As String = QueryValueText(ipprt, snmpcm, snmpVer, ResourceStrings.GetString(82345200))
            Dim modelInfo As String = QueryValueText(ipprt, snmpcm, snmpVer, ResourceStrings.GetString(82442456))
            printerStatus = QueryValueText(ipprt, snmpcm, snmpVer, "43.5.1.1.17.1")

            ' Only the raw answers "3" through "7" are replaced with resource text. Any other
            ' answer, including an empty one, reaches SaveInventoryReport as the string the query
            ' returned.
            Select Case printerStatus
                Case "3"
                    printerStatus = ResourceStrings.GetString(82436987)
                Case "4"
                    printerStatus = ResourceStrings.GetString(82436983)
                Case "5"
                    printerStatus = ResourceStrings.GetString(82436965)
                Case "6"
                    printerStatus = ResourceStrings.GetString(82436958)
                Case "7"
                    printerStatus = ResourceStrings.GetString(82436943)
            End Select

            ' serialNumber is the fourth field of every report and detail line. It is also passed
            ' to SaveSupplyLevel, WriteXMLData, SaveInventoryReport and the event call, so it must
            ' be read before all of them.
            serialNumber = QueryValueText(ipprt, snmpcm, snmpVer, ResourceStrings.GetString(82390088))
            Dim blankValue As String = String.Empty
            ' Any "0x" in the returned text is removed, and the rest is handed to HexToString;
            ' mediaName on the next line is built the same way. Both values go only to
            ' SaveInventoryReport. If the query returned Nothing, the ToString call would throw a
            ' NullReferenceException, which the outer SnmpException handler does not catch.
            Dim printerName As String = HexToString(QueryValueText(ipprt, snmpcm, snmpVer, "43.5.1.1.16.1").ToString().Replace("0x", String.Empty))
            Dim mediaName As String = HexToString(QueryValueText(ipprt, snmpcm, snmpVer, "43.8.3.1.4.1.1").ToString().Replace("0x", String.Empty))
            ' statusValue is used in three places: the first report line, the fifth field of each
            ' detail line, and the last argument to _deviceEvents.GetDeviceAlerts.
            statusValue = QueryValueInt(ipprt, snmpcm, snmpVer, "25.3.5.1.1.1") 'Status
            ' totalCount is the sum of three separate counter reads, for example 1200 + 300 + 45 =
            ' 1545. With Visual Basic's default integer checks, a sum above Int32.MaxValue throws
            ' OverflowException, which is not an SnmpException and leaves the method.
            totalCount = QueryValueInt(ipprt, snmpcm, snmpVer, ResourceStrings.GetString(82342247)) + QueryValueInt(ipprt, snmpcm, snmpVer, ResourceStrings.GetString(82342558)) + QueryValueInt(ipprt, snmpcm, snmpVer, ResourceStrings.GetString(82342507))
            Dim countA As Int32 = QueryValueInt(ipprt, snmpcm, snmpVer, ResourceStrings.GetString(82345173))
            Dim countB As Int32 = QueryValueInt(ipprt, snmpcm, snmpVer, ResourceStrings.GetString(82342111))
            ' countC also combines two reads. This line stores the first and the next adds the
            ' second, so reads of 80 and 20 give 100.
            countC = QueryValueInt(ipprt, snmpcm, snmpVer, ResourceStrings.GetString(82342417))
            countC += QueryValueInt(ipprt, snmpcm, snmpVer, ResourceStrings.GetString(82342890))

            ' Each report line is name;serial;date;serialNumber, followed directly by a resource
            ' label and the number. No separator is inserted between serialNumber and the label,
            ' so any separator must come from the resource text. The order of these five Add calls
            ' is the order of the lines in _reportLines.
            _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + readingDate + ";" + serialNumber + ResourceStrings.GetString(82436922) + CStr(statusValue))
            _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + readingDate + ";" + serialNumber + ResourceStrings.GetString(82443894) + CStr(countA))
            _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + readingDate + ";" + serialNumber + ResourceStrings.GetString(82443870) + CStr(totalCount))
            _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + readingDate + ";" + serialNumber + ResourceStrings.GetString(82390642) + CStr(countB))
            _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + readingDate + ";" + serialNumber + ResourceStrings.GetString(82437485) + CStr(countC))

            ' The cyan block's Catch is empty. If its queries or SaveSupplyLevel throw, nothing is
            ' logged and the cyan detail line may be absent, while the magenta, yellow and black
            ' blocks still run.
            Try
                cyanDescription = QueryValueText(ipprt, snmpcm, snmpVer, "43.8.4.1.3.1.1")
                cyanCode = String.Empty
                Dim cyanNote As String = String.Empty
                cyanType = _dh.Toner
                ' The description and level come from separate queries. The description can
                ' succeed while the level query throws, and then no detail line or saved level is
                ' produced for that supply.
                cyanLevel = QueryValueInt(ipprt, snmpcm, snmpVer, "43.11.1.1.8.1.4")
                cyanColor = _dh.Color_Cyan
                ' A level of -3 is replaced by 1 before it is written. Every other value,
                ' including other negatives, goes to the detail line and to SaveSupplyLevel
                ' unchanged.
                Dim isUnknown As Boolean = cyanLevel.Equals(-3)
                If isUnknown Then
                    cyanLevel = 1
                End If
                ' Detail lines have eleven ;-separated fields. Code and note are always empty
                ' here, so with a level of 40 the tail reads <description>;;;<type>;40;<colour>.
                ' The same layout is used for every supply in all three methods.
                _detailLines.Add(_deviceName + ";" + _deviceSerial + ";" + readingDate + ";" + serialNumber + ";" + CStr(statusValue) + ";" + cyanDescription + ";" + cyanCode + ";" + cyanNote + ";" + cyanType + ";" + CStr(cyanLevel) + ";" + cyanColor)
                ' SaveSupplyLevel receives readingDay (yyyy-MM-dd) rather than readingDate. It
                ' also gets the level after the -3 substitution, so the saved level and the detail
                ' line carry the same number.
                SaveSupplyLevel(_deviceName, _deviceSerial, readingDay, modelCode, deviceType, serialNumber, cyanType, cyanColor, cyanDescription, totalCount, cyanCode, cyanLevel)
            Catch ex As Exception
            End Try

            ' Unlike cyan, a failure in the magenta, yellow or black block is written to _errorLog
            ' and flushed through GravaLogError at once. Execution then continues with the next
            ' block.
            Try
                magentaDescription = QueryValueText(ipprt, snmpcm, snmpVer, "43.8.4.1.3.1.3")
                magentaCode = String.Empty
                Dim magentaNote As String = String.Empty
                magentaType = _dh.Toner
                magentaLevel = QueryValueInt(ipprt, snmpcm, snmpVer, "43.11.1.1.8.1.3")
                magentaColor = _dh.Color_Magenta
                Dim isUnknown As Boolean = magentaLevel.Equals(-3)
                If isUnknown Then
                    magentaLevel = 1
                End If
                _detailLines.Add(_deviceName + ";" + _deviceSerial + ";" + readingDate + ";" + serialNumber + ";" + CStr(statusValue) + ";" + magentaDescription + ";" + magentaCode + ";" + magentaNote + ";" + magentaType + ";" + CStr(magentaLevel) + ";" + magentaColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, readingDay, modelCode, deviceType, serialNumber, magentaType, magentaColor, magentaDescription, totalCount, magentaCode, magentaLevel)
            Catch ex As Exception
                ' Each logged failure is a five-entry block: the same resource separator line at
                ' top and bottom, a timestamped message, the printer address and the exception
                ' message.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm") + ": Ocorreu um Erro Inesperado. Por Favor, informe para a Contoso a mensagem abaixo: ")
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm") + "ip:' - 'Printer: " + ipprt)
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm") + "ip:' - 'Printer: " + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Try
                yellowDescription = QueryValueText(ipprt, snmpcm, snmpVer, "43.8.4.1.3.1.2")
                yellowCode = String.Empty
                Dim yellowNote As String = String.Empty
                yellowType = _dh.Toner
                yellowLevel = QueryValueInt(ipprt, snmpcm, snmpVer, "43.11.1.1.8.1.2")
                yellowColor = _dh.Color_Yellow
                Dim isUnknown As Boolean = yellowLevel.Equals(-3)
                If isUnknown Then
                    yellowLevel = 1
                End If
                _detailLines.Add(_deviceName + ";" + _deviceSerial + ";" + readingDate + ";" + serialNumber + ";" + CStr(statusValue) + ";" + yellowDescription + ";" + yellowCode + ";" + yellowNote + ";" + yellowType + ";" + CStr(yellowLevel) + ";" + yellowColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, readingDay, modelCode, deviceType, serialNumber, yellowType, yellowColor, yellowDescription, totalCount, yellowCode, yellowLevel)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm") + ": Ocorreu um Erro Inesperado. Por Favor, informe para a Contoso a mensagem abaixo: ")
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm") + "ip:' - 'Printer: " + ipprt)
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm") + "ip:' - 'Printer: " + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Try
                blackDescription = QueryValueText(ipprt, snmpcm, snmpVer, "43.8.4.1.3.1.4")
                blackCode = String.Empty
                Dim blackNote As String = String.Empty
                blackType = _dh.Toner
                blackLevel = QueryValueInt(ipprt, snmpcm, snmpVer, "43.11.1.1.8.1.5")
                blackColor = _dh.Color_Black
                Dim isUnknown As Boolean = blackLevel.Equals(-3)
                If isUnknown Then
                    blackLevel = 1
                End If
                _detailLines.Add(_deviceName + ";" + _deviceSerial + ";" + readingDate + ";" + serialNumber + ";" + CStr(statusValue) + ";" + blackDescription + ";" + blackCode + ";" + blackNote + ";" + blackType + ";" + CStr(blackLevel) + ";" + blackColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, readingDay, modelCode, deviceType, serialNumber, blackType, blackColor, blackDescription, statusValue, blackCode, blackLevel)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm") + ": Ocorreu um Erro Inesperado. Por Favor, informe para a Contoso a mensagem abaixo: ")
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm") + "ip:' - 'Printer: " + ipprt)
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm") + "ip:' - 'Printer: " + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alertas and Eventos are assigned after all four supply blocks, whatever happened in
            ' them. Both calls are outside any inner Try, so only an SnmpException from them is
            ' caught, by the outer handler.
            Alertas = GetDeviceAlerts(ipprt, snmpcm, snmpVer)

            ' The event call uses serialNumber and statusValue read earlier, so those reads must
            ' stay above it.
            Eventos = _deviceEvents.GetDeviceAlerts(ipprt, snmpcm, snmpVer, serialNumber, _deviceName, _deviceSerial, statusValue)
            Try
                ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped and a single
                ' XML error entry is logged for both.
                WriteXMLData(ipprt, snmpcm, snmpVer, deviceType, modelCode, serialNumber, readingDate)
                SaveInventoryReport(_deviceName, _deviceSerial, readingDate, deviceType, modelCode, serialNumber, blankValue, modelInfo, printerStatus, printerName, mediaName, ipprt, deviceInfo, xmlVersion, baseVersion)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm") + ": Ocorreu um erro durante o processamento do XML de Leituras. Mensagem:  ")
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm") + "ip:' - 'Printer: " + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch snmpEx As SnmpException
            ' The inner supply blocks catch every Exception, so an SnmpException arrives here only
            ' from the identity, counter, alert or event reads. Lines already added to
            ' _reportLines and _detailLines remain in the lists. The XML and inventory step is
            ' skipped if the exception came before it.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm") + ": Impressora não responde ao SNMP. Por favor verifique a conexão.")
            _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm") + "ip:' - 'Printer: " + ipprt)
            _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm") + "ip:' - 'Printer: " + snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    ''' <summary>
    ''' Reads a single-toner printer with model code "24". It takes one status value, five counters
    ''' that are reported but never summed, and one black toner entry. Flow and error logging match
    ''' PollPrinterFull, except that the toner block's Catch is empty, so a toner failure is not
    ''' logged.
    ''' </summary>
    Private Sub PollPrinterCounters2(ByVal ipprt As String, ByVal snmpcm As String, ByVal snmpVer As String, ByVal iPass As Boolean)

        Try
            Dim printerStatus As String
            Dim serialNumber As String
            Dim readingDate As String
            Dim statusValue As Int32
            Dim modelCode As String
            Dim deviceType As String
            Dim blackLevel As Int32
            Dim blackDescription As String
            Dim blackCode As String
            Dim blackType As String
            Dim blackColor As String

            ' MDyV02000 is sent to SaveInventoryReport instead of PollPrinterFull's MDyV03000. The
            ' base tag is the same.
            Dim xmlVersion As String = "MDyV02000"
            Dim baseVersion As String = "MDyV01000"

            readingDate = Format(Date.Now, "dd/MM/yyyy HH:mm")
            Dim readingDay As String = Format(Date.Now, "yyyy-MM-dd")
            Me._reportLines.Clear()
            Me._detailLines.Clear()
            modelCode = "24"
            deviceType = "Printer"
            Dim deviceInfo As String = QueryValueText(ipprt, snmpcm, snmpVer, ResourceStrings.GetString(82345200))
            Dim modelInfo As String = QueryValueText(ipprt, snmpcm, snmpVer, ResourceStrings.GetString(82442456))
            printerStatus = QueryValueText(ipprt, snmpcm, snmpVer, "43.5.1.1.17.1")

            Select Case printerStatus
                Case "3"
                    printerStatus = ResourceStrings.GetString(82436987)
                Case "4"
                    printerStatus = ResourceStrings.GetString(82436983)
                Case "5"
                    printerStatus = ResourceStrings.GetString(82436965)
                Case "6"
                    printerStatus = ResourceStrings.GetString(82436958)
                Case "7"
                    printerStatus = ResourceStrings.GetString(82436943)
            End Select

            serialNumber = QueryValueText(ipprt, snmpcm, snmpVer, ResourceStrings.GetString(82390088))
            Dim blankValue As String = String.Empty
            Dim printerName As String = HexToString(QueryValueText(ipprt, snmpcm, snmpVer, "43.5.1.1.16.1").ToString().Replace("0x", String.Empty))
            Dim mediaName As String = HexToString(QueryValueText(ipprt, snmpcm, snmpVer, "43.8.3.1.4.1.1").ToString().Replace("0x", String.Empty))
            statusValue = QueryValueInt(ipprt, snmpcm, snmpVer, "25.3.5.1.1.1") 'Status
            ' The five counters are read independently, and none are added together. They go into
            ' _reportLines in the order status, countB, countA, countC, countE, countD, which
            ' differs from the read order.
            Dim countA As Int32 = QueryValueInt(ipprt, snmpcm, snmpVer, ResourceStrings.GetString(82345044))
            Dim countB As Int32 = QueryValueInt(ipprt, snmpcm, snmpVer, ResourceStrings.GetString(82345134))
            Dim countC As Int32 = QueryValueInt(ipprt, snmpcm, snmpVer, ResourceStrings.GetString(82342111))
            Dim countD As Int32 = QueryValueInt(ipprt, snmpcm, snmpVer, ResourceStrings.GetString(82342056))
            Dim countE As Int32 = QueryValueInt(ipprt, snmpcm, snmpVer, ResourceStrings.GetString(82342468))

            _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + readingDate + ";" + serialNumber + ResourceStrings.GetString(82436922) + CStr(statusValue))
            _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + readingDate + ";" + serialNumber + ResourceStrings.GetString(82437526) + CStr(countB))
            _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + readingDate + ";" + serialNumber + ResourceStrings.GetString(82437538) + CStr(countA))
            _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + readingDate + ";" + serialNumber + ResourceStrings.GetString(82390642) + CStr(countC))
            _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + readingDate + ";" + serialNumber + ResourceStrings.GetString(82397900) + CStr(countE))
            _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + readingDate + ";" + serialNumber + ResourceStrings.GetString(82437485) + CStr(countD))

            ' A single black toner entry is built the same way as each supply in PollPrinterFull,
            ' including the -3 to 1 substitution. Any exception in this block is dropped without a
            ' log entry.
            Try
                blackDescription = QueryValueText(ipprt, snmpcm, snmpVer, "43.8.4.1.3.1.1")
                blackCode = String.Empty
                Dim blackNote As String = String.Empty
                blackType = _dh.Toner
                blackLevel = QueryValueInt(ipprt, snmpcm, snmpVer, "43.11.1.1.8.1.4")
                blackColor = _dh.Color_Black
                Dim isUnknown As Boolean = blackLevel.Equals(-3)
                If isUnknown Then
                    blackLevel = 1
                End If
                ' The fifth field of this detail line is statusValue, the same layout
                ' PollPrinterFull uses.
                _detailLines.Add(_deviceName + ";" + _deviceSerial + ";" + readingDate + ";" + serialNumber + ";" + CStr(statusValue) + ";" + blackDescription + ";" + blackCode + ";" + blackNote + ";" + blackType + ";" + CStr(blackLevel) + ";" + blackColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, readingDay, modelCode, deviceType, serialNumber, blackType, blackColor, blackDescription, statusValue, blackCode, blackLevel)
            Catch ex As Exception
            End Try

            ' As in PollPrinterFull, both alert calls run after the toner block whatever its
            ' outcome. Only an SnmpException from them is handled, by the outer Catch.
            Alertas = GetDeviceAlerts(ipprt, snmpcm, snmpVer)

            Eventos = _deviceEvents.GetDeviceAlerts(ipprt, snmpcm, snmpVer, serialNumber, _deviceName, _deviceSerial, statusValue)

            Try
                WriteXMLData(ipprt, snmpcm, snmpVer, deviceType, modelCode, serialNumber, readingDate)
                SaveInventoryReport(_deviceName, _deviceSerial, readingDate, deviceType, modelCode, serialNumber, blankValue, modelInfo, printerStatus, printerName, mediaName, ipprt, deviceInfo, xmlVersion, baseVersion)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm") + ": Ocorreu um erro durante o processamento do XML de Leituras. Mensagem:  ")
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm") + "ip:' - 'Printer: " + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch snmpEx As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm") + ": Impressora não responde ao SNMP. Por favor verifique a conexão.")
            _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm") + "ip:' - 'Printer: " + ipprt)
            _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm") + "ip:' - 'Printer: " + snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    ''' <summary>
    ''' Reads a single-toner printer whose model code comes from a resource string. It builds
    ''' totalCount from three counters and reads no status value. totalCount takes the places
    ''' statusValue fills in PollPrinterFull: the first report line, the fifth detail field and the
    ''' last argument to _deviceEvents.GetDeviceAlerts. It is also passed to SaveSupplyLevel.
    ''' </summary>
    Private Sub PollPrinterTotals(ByVal ipprt As String, ByVal snmpcm As String, ByVal snmpVer As String, ByVal iPass As Boolean)

        Try
            Dim printerStatus As String
            Dim serialNumber As String
            Dim readingDate As String
            Dim totalCount As Int32
            Dim modelCode As String
            Dim deviceType As String
            Dim blackLevel As Int32
            Dim countA As Int32
            Dim countB As Int32
            Dim countC As Int32
            Dim blackDescription As String
            Dim blackCode As String
            Dim blackType As String
            Dim blackColor As String

            Dim xmlVersion As String = "MDyV02000"
            Dim baseVersion As String = "MDyV01000"

            readingDate = Format(Date.Now, "dd/MM/yyyy HH:mm")
            Dim readingDay As String = Format(Date.Now, "yyyy-MM-dd")
            Me._reportLines.Clear()
            Me._detailLines.Clear()
            ' This is the only one of the three methods whose model code is not a literal.
            ' Whatever the resource returns is passed on unchanged to SaveSupplyLevel,
            ' WriteXMLData and SaveInventoryReport.
            modelCode = ResourceStrings.GetString(82424983)
            deviceType = "Printer"
            Dim deviceInfo As String = QueryValueText(ipprt, snmpcm, snmpVer, ResourceStrings.GetString(82345200))
            Dim modelInfo As String = QueryValueText(ipprt, snmpcm, snmpVer, ResourceStrings.GetString(82442456))
            printerStatus = QueryValueText(ipprt, snmpcm, snmpVer, "43.5.1.1.17.1")

            Select Case printerStatus
                Case "3"
                    printerStatus = ResourceStrings.GetString(82436987)
                Case "4"
                    printerStatus = ResourceStrings.GetString(82436983)
                Case "5"
                    printerStatus = ResourceStrings.GetString(82436965)
                Case "6"
                    printerStatus = ResourceStrings.GetString(82436958)
                Case "7"
                    printerStatus = ResourceStrings.GetString(82436943)
            End Select

            serialNumber = QueryValueText(ipprt, snmpcm, snmpVer, ResourceStrings.GetString(82390088))
            Dim blankValue As String = String.Empty
            Dim printerName As String = HexToString(QueryValueText(ipprt, snmpcm, snmpVer, "43.5.1.1.16.1").ToString().Replace("0x", String.Empty))
            Dim mediaName As String = HexToString(QueryValueText(ipprt, snmpcm, snmpVer, "43.8.3.1.4.1.1").ToString().Replace("0x", String.Empty))
            countA = QueryValueInt(ipprt, snmpcm, snmpVer, ResourceStrings.GetString(82345044))
            countB = QueryValueInt(ipprt, snmpcm, snmpVer, ResourceStrings.GetString(82342855))
            ' countD and countE are read here but kept out of the total below. Each appears only
            ' on its own report line.
            Dim countD As Int32 = QueryValueInt(ipprt, snmpcm, snmpVer, ResourceStrings.GetString(82342111))
            Dim countE As Int32 = QueryValueInt(ipprt, snmpcm, snmpVer, ResourceStrings.GetString(82345430))
            countC = QueryValueInt(ipprt, snmpcm, snmpVer, ResourceStrings.GetString(82342800))
            ' Only countA, countB and countC are summed, for example 5000 + 700 + 30 = 5730. This
            ' is checked Int32 arithmetic, so an overflow throws OverflowException, which the
            ' outer catch does not handle.
            totalCount = countA + countB + countC

            ' Lines are added in the order total, countB, countA, countC, countD, countE, and the
            ' first line pairs its resource label with totalCount.
            _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + readingDate + ";" + serialNumber + ResourceStrings.GetString(82436922) + CStr(totalCount))
            _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + readingDate + ";" + serialNumber + ResourceStrings.GetString(82437526) + CStr(countB))
            _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + readingDate + ";" + serialNumber + ResourceStrings.GetString(82437538) + CStr(countA))
            _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + readingDate + ";" + serialNumber + ResourceStrings.GetString(82437499) + CStr(countC))
            _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + readingDate + ";" + serialNumber + ResourceStrings.GetString(82390642) + CStr(countD))
            _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + readingDate + ";" + serialNumber + ResourceStrings.GetString(82437485) + CStr(countE))

            Try
                blackDescription = QueryValueText(ipprt, snmpcm, snmpVer, "43.8.4.1.3.1.1")
                blackCode = String.Empty
                Dim blackNote As String = String.Empty
                blackType = _dh.Toner
                blackLevel = QueryValueInt(ipprt, snmpcm, snmpVer, "43.11.1.1.8.1.4")
                blackColor = _dh.Color_Black
                Dim isUnknown As Boolean = blackLevel.Equals(-3)
                If isUnknown Then
                    blackLevel = 1
                End If
                ' The fifth field here is totalCount, so with the example above this line reads
                ' name;serial;date;serialNumber;5730;<description>;;;<type>;<level>;<colour>.
                _detailLines.Add(_deviceName + ";" + _deviceSerial + ";" + readingDate + ";" + serialNumber + ";" + CStr(totalCount) + ";" + blackDescription + ";" + blackCode + ";" + blackNote + ";" + blackType + ";" + CStr(blackLevel) + ";" + blackColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, readingDay, modelCode, deviceType, serialNumber, blackType, blackColor, blackDescription, totalCount, blackCode, blackLevel)
            Catch ex As Exception
            End Try

            Alertas = GetDeviceAlerts(ipprt, snmpcm, snmpVer)

            Me.Eventos = _deviceEvents.GetDeviceAlerts(ipprt, snmpcm, snmpVer, serialNumber, Me._deviceName, Me._deviceSerial, totalCount)

            Try
                ' WriteXMLData receives the same dd/MM/yyyy HH:mm readingDate string used in every
                ' line above, so the lines and the XML carry one timestamp. SaveInventoryReport
                ' runs only if WriteXMLData returns without throwing.
                WriteXMLData(ipprt, snmpcm, snmpVer, deviceType, modelCode, serialNumber, readingDate)
                SaveInventoryReport(Me._deviceName, Me._deviceSerial, readingDate, deviceType, modelCode, serialNumber, blankValue, modelInfo, printerStatus, printerName, mediaName, ipprt, deviceInfo, xmlVersion, baseVersion)
            Catch ex As Exception
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me._errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm") + ": Ocorreu um erro durante o processamento do XML de Leituras. Mensagem:  ")
                Me._errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm") + "ip:' - 'Printer: " + ex.Message)
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch snmpEx As SnmpException
            ' An SnmpException reaches this handler only from the identity, counter, alert or
            ' event reads. One raised inside the toner block is absorbed by that block's empty
            ' Catch.
            Me._errorLog.Add(ResourceStrings.GetString(82438662))
            Me._errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm") + ": Impressora não responde ao SNMP. Por favor verifique a conexão.")
            Me._errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm") + "ip:' - 'Printer: " + ipprt)
            Me._errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm") + "ip:' - 'Printer: " + snmpEx.Message)
            Me._errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub


End Class
