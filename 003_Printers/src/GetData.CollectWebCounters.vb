' Collects page counters and supply levels from one network printer per call, through four
' alternative routines that differ in where they get the page count: a web page read line by line,
' SNMP reads through QueryValueText and QueryValueInt, or a raw SnmpSharpNet Get request. Each
' routine first clears the shared _reportLines buffer. It then adds page-count rows stamped with
' _deviceName, _deviceSerial and a timestamp, and records supply levels. Only after that does it
' call WriteXMLData followed by SaveInventoryReport, and then fill the class-level Alertas and
' Eventos. An SnmpException is caught at each routine's outer level, written as a framed entry to
' _errorLog and followed by GravaLogError; other exceptions that escape the inner Try blocks reach
' the caller. Because the buffers and Alertas and Eventos are shared fields, overlapping calls for
' different devices would mix their rows.
Imports TorneRo.Resources.Library.modGlobal
Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Funções Auxiliares Chamadas pela Funções Start"
    ''' <summary>
    ''' Takes the page count from the device's web page rather than from SNMP and derives a second
    ''' figure from it. It then reads seven supply levels over SNMP, each in its own Try so that one
    ''' failing supply does not stop the others. The parsed count j is reused in every detail row,
    ''' in every SaveSupplyLevel call and in the event read. A page that fails to parse therefore
    ''' leaves all of them at whatever value j last held.
    ''' </summary>
    Private Sub CollectWebCounters(sNetworkAddress As String, sCommunity As String, sSnmpVersion As String)
        Try

            Dim sCallerMethod As String
            Dim sCallerTraceLog As String
            Dim j As Integer
            Dim i As Integer
            Dim sTonerLevelMax As Integer
            Dim sSnmpGetResult As String
            Dim objItem As String
            Dim sTonerSerialNumber As String
            Dim sTonerManufacturerName As String
            Dim nDate As String
            Dim nDateAux As String
            Dim dtDevice As String = ResourceStrings.GetString(82443000)
            Dim dtBarCode As String = ResourceStrings.GetString(82439333)

            ' Both timestamps are taken once, before any network call, so every row and save from
            ' this run carries the same time however long the queries take. nDate goes on report
            ' rows and the inventory save, and nDateAux goes on detail rows and supply saves.
            nDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            nDateAux = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' These buffers are shared fields, and clearing them here throws away anything the
            ' previous device left behind. This is the only collector that clears _detailLines.
            _reportLines.Clear()
            _detailLines.Clear()

            Dim aryPageCountResults() As String

            sCallerMethod = ResourceStrings.GetString(82391399)

            ' This SNMP read happens before the web request. Its value becomes the trace category
            ' for every page line and a field in every row written below.
            sCallerTraceLog = QueryValueText(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82387537))
            j = 0
            ' These zero defaults are what the report rows and SaveSupplyLevel receive when
            ' no page line matches or none converts.
            sTonerLevelMax = 0

            _logger.TraceLog(sCallerMethod, ResourceStrings.GetString(82387898))

            ' The same resource value is passed directly to each SaveSupplyLevel call and, through
            ' sSnmpGetResult, to WriteXMLData and SaveInventoryReport.
            sSnmpGetResult = ResourceStrings.GetString(82390056)
            ' The URL is built as prefix + sNetworkAddress + suffix. The member named by the
            ' resource string is then invoked late-bound on the response, with a carriage return
            ' as its argument. The CType needs a String array back and throws otherwise. Neither
            ' that exception nor a failed request is an SnmpException, so either one leaves this
            ' method uncaught.
            aryPageCountResults = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) + sNetworkAddress + ResourceStrings.GetString(82387510), ResourceStrings.GetString(82387472)), ResourceStrings.GetString(82381822), CallType.Get, ControlChars.Cr), String())
            ' Every line is traced with its index, and the loop does not stop at the first match.
            ' When several lines carry the marker, the last one that converts sets both values. An
            ' empty array skips the loop entirely.
            For i = 0 To aryPageCountResults.Count() - 1
                _logger.TraceLog(sCallerTraceLog, ResourceStrings.GetString(82387461) + CStr(i) + ResourceStrings.GetString(82387955) + aryPageCountResults(i))
                ' Only the page line is lowercased before the test, so the marker matches only
                ' if it is stored in lowercase. The marker is removed from the lowercased line.
                If aryPageCountResults(i).ToLower().Contains(ResourceStrings.GetString(82387936)) Then
                    Try
                        ' CInt throws on text that is not numeric once the marker is removed and
                        ' trimmed. The empty Catch then leaves j and sTonerLevelMax as they were.
                        j = CInt(aryPageCountResults(i).ToLower().Replace(ResourceStrings.GetString(82387936), String.Empty).Trim())
                        ' VB's / on integers gives a Double, so the formula amounts to j / 16
                        ' rounded down. For example, j = 1003 gives 1003 / 8 = 125.375, times 0.5
                        ' = 62.6875, floored to 62.
                        sTonerLevelMax = CType(Math.Floor((j / 8) * 0.5), Int32)
                    Catch ex As Exception
                    End Try
                End If
            Next

            ' The two report rows share the device, serial, nDate and trace fields and differ only
            ' in label and value. j goes under the same label string the other collectors use for
            ' their total-page row, and sTonerLevelMax goes under a label of its own.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + nDate + ResourceStrings.GetString(82438990) + sCallerTraceLog + ResourceStrings.GetString(82436922) + CStr(j))


            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + nDate + ResourceStrings.GetString(82438990) + sCallerTraceLog + ResourceStrings.GetString(82387932) + CStr(sTonerLevelMax))

            ' The seven supply blocks below share one shape and differ only in their three query
            ' keys, colour and supply type. Each block's own Try means a failed query, conversion
            ' or save skips only the rest of that supply. The empty Catch leaves nothing in
            ' _errorLog.
            Try

                'Consumivel Ciano
                objItem = QueryValueText(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82442369))
                ' The serial and barcode summary stay empty in every block, but they still take
                ' their positions in the detail row as empty fields.
                sTonerSerialNumber = String.Empty
                sTonerManufacturerName = _dh.Color_Cyan
                Dim sPriman As String = _dh.Ink_Cartridge
                Dim sTonerLevelPercent As Int32
                Dim sTonerSNBarCodeSummary As String = String.Empty

                Dim intmax As Integer
                Dim intCurrent As Integer

                ' Both readings come back as text and are converted with CType, which throws on
                ' non-numeric text and jumps to this block's Catch.
                intmax = CType(QueryValueText(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82442339)), Int32)
                intCurrent = CType(QueryValueText(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82442309)), Int32)
                ' The / yields a Double, and CType to Int32 rounds to the nearest whole number,
                ' with halves going to the even neighbour. For example, current 37 of max 120
                ' gives 30.83, which becomes 31. A max of 0 yields NaN or Infinity, and converting
                ' that throws, so the supply gets neither a row nor a save. Values outside the
                ' expected range pass through as they are: 150 of 100 gives 150.
                sTonerLevelPercent = CType(intCurrent / intmax * 100, Int32)

                ' The detail row is added before SaveSupplyLevel runs. If the save throws, the row
                ' stays in _detailLines even though the save is lost.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + nDateAux + ResourceStrings.GetString(82438990) + sCallerTraceLog + ResourceStrings.GetString(82438990) + CStr(j) + ResourceStrings.GetString(82438990) + objItem + ResourceStrings.GetString(82438990) + sTonerSerialNumber + ResourceStrings.GetString(82438990) + sTonerSNBarCodeSummary + ResourceStrings.GetString(82438990) + sPriman + ResourceStrings.GetString(82438990) + CStr(sTonerLevelPercent) + ResourceStrings.GetString(82438990) + sTonerManufacturerName)
                ' SaveSupplyLevel receives the web page count j rather than any per-supply
                ' counter, so all seven saves from one run carry the same count.
                SaveSupplyLevel(_deviceName, _deviceSerial, nDateAux, sCallerMethod, ResourceStrings.GetString(82390056), sCallerTraceLog, sPriman, sTonerManufacturerName, objItem, j, sTonerSerialNumber, sTonerLevelPercent)

            Catch ex As Exception
            End Try
            Try

                'Consumivel Magenta
                objItem = QueryValueText(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82442279))
                sTonerSerialNumber = String.Empty
                ' From here the steps match the cyan block; only the three query keys and the
                ' colour change.
                sTonerManufacturerName = _dh.Color_Magenta
                Dim sPriman As String = _dh.Ink_Cartridge
                Dim sTonerLevelPercent As Int32
                Dim sTonerSNBarCodeSummary As String = String.Empty

                Dim intmax As Integer
                Dim intCurrent As Integer

                intmax = CType(QueryValueText(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82442745)), Int32)
                intCurrent = CType(QueryValueText(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82442715)), Int32)
                ' The same rounding and divide-by-zero behaviour as the cyan block applies here.
                sTonerLevelPercent = CType(intCurrent / intmax * 100, Int32)

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + nDateAux + ResourceStrings.GetString(82438990) + sCallerTraceLog + ResourceStrings.GetString(82438990) + CStr(j) + ResourceStrings.GetString(82438990) + objItem + ResourceStrings.GetString(82438990) + sTonerSerialNumber + ResourceStrings.GetString(82438990) + sTonerSNBarCodeSummary + ResourceStrings.GetString(82438990) + sPriman + ResourceStrings.GetString(82438990) + CStr(sTonerLevelPercent) + ResourceStrings.GetString(82438990) + sTonerManufacturerName)
                SaveSupplyLevel(_deviceName, _deviceSerial, nDateAux, sCallerMethod, ResourceStrings.GetString(82390056), sCallerTraceLog, sPriman, sTonerManufacturerName, objItem, j, sTonerSerialNumber, sTonerLevelPercent)

            Catch ex As Exception
            End Try
            Try

                'Consumivel Amarelo
                objItem = QueryValueText(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82437954))
                sTonerSerialNumber = String.Empty
                ' The yellow block follows the cyan pattern with its own three keys.
                sTonerManufacturerName = _dh.Color_Yellow
                Dim sPriman As String = _dh.Ink_Cartridge
                Dim sTonerLevelPercent As Int32
                Dim sTonerSNBarCodeSummary As String = String.Empty

                Dim intmax As Integer
                Dim intCurrent As Integer

                intmax = CType(QueryValueText(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82437924)), Int32)
                intCurrent = CType(QueryValueText(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82437894)), Int32)
                sTonerLevelPercent = CType(intCurrent / intmax * 100, Int32)

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + nDateAux + ResourceStrings.GetString(82438990) + sCallerTraceLog + ResourceStrings.GetString(82438990) + CStr(j) + ResourceStrings.GetString(82438990) + objItem + ResourceStrings.GetString(82438990) + sTonerSerialNumber + ResourceStrings.GetString(82438990) + sTonerSNBarCodeSummary + ResourceStrings.GetString(82438990) + sPriman + ResourceStrings.GetString(82438990) + CStr(sTonerLevelPercent) + ResourceStrings.GetString(82438990) + sTonerManufacturerName)
                SaveSupplyLevel(_deviceName, _deviceSerial, nDateAux, sCallerMethod, ResourceStrings.GetString(82390056), sCallerTraceLog, sPriman, sTonerManufacturerName, objItem, j, sTonerSerialNumber, sTonerLevelPercent)

            Catch ex As Exception
            End Try
            Try

                'Consumivel Preto MB1
                objItem = QueryValueText(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82442932))
                sTonerSerialNumber = String.Empty
                ' MB1 and MB2 both use Ink_Cartridge as their supply type, so only the colour
                ' values tell their rows apart.
                sTonerManufacturerName = _dh.Color_Black_MB1
                Dim sPriman As String = _dh.Ink_Cartridge
                Dim sTonerLevelPercent As Int32
                Dim sTonerSNBarCodeSummary As String = String.Empty

                Dim intmax As Integer
                Dim intCurrent As Integer

                intmax = CType(QueryValueText(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82442902)), Int32)
                intCurrent = CType(QueryValueText(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82442856)), Int32)
                sTonerLevelPercent = CType(intCurrent / intmax * 100, Int32)

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + nDateAux + ResourceStrings.GetString(82438990) + sCallerTraceLog + ResourceStrings.GetString(82438990) + CStr(j) + ResourceStrings.GetString(82438990) + objItem + ResourceStrings.GetString(82438990) + sTonerSerialNumber + ResourceStrings.GetString(82438990) + sTonerSNBarCodeSummary + ResourceStrings.GetString(82438990) + sPriman + ResourceStrings.GetString(82438990) + CStr(sTonerLevelPercent) + ResourceStrings.GetString(82438990) + sTonerManufacturerName)
                SaveSupplyLevel(_deviceName, _deviceSerial, nDateAux, sCallerMethod, ResourceStrings.GetString(82390056), sCallerTraceLog, sPriman, sTonerManufacturerName, objItem, j, sTonerSerialNumber, sTonerLevelPercent)

            Catch ex As Exception
            End Try
            Try

                'Consumivel Preto MB2
                objItem = QueryValueText(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82442826))
                sTonerSerialNumber = String.Empty
                ' This block reads its own three keys; its type is the same as MB1's, and it
                ' differs only by the Color_Black_MB2 value.
                sTonerManufacturerName = _dh.Color_Black_MB2
                Dim sPriman As String = _dh.Ink_Cartridge
                Dim sTonerLevelPercent As Int32
                Dim sTonerSNBarCodeSummary As String = String.Empty

                Dim intmax As Integer
                Dim intCurrent As Integer

                intmax = CType(QueryValueText(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82442754)), Int32)
                intCurrent = CType(QueryValueText(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82443236)), Int32)
                sTonerLevelPercent = CType(intCurrent / intmax * 100, Int32)

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + nDateAux + ResourceStrings.GetString(82438990) + sCallerTraceLog + ResourceStrings.GetString(82438990) + CStr(j) + ResourceStrings.GetString(82438990) + objItem + ResourceStrings.GetString(82438990) + sTonerSerialNumber + ResourceStrings.GetString(82438990) + sTonerSNBarCodeSummary + ResourceStrings.GetString(82438990) + sPriman + ResourceStrings.GetString(82438990) + CStr(sTonerLevelPercent) + ResourceStrings.GetString(82438990) + sTonerManufacturerName)
                SaveSupplyLevel(_deviceName, _deviceSerial, nDateAux, sCallerMethod, ResourceStrings.GetString(82390056), sCallerTraceLog, sPriman, sTonerManufacturerName, objItem, j, sTonerSerialNumber, sTonerLevelPercent)

            Catch ex As Exception
            End Try
            Try

                'Consumivel Preto
                objItem = QueryValueText(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82443206))
                sTonerSerialNumber = String.Empty
                ' The plain black block is the sixth of the seven reads and runs even when the MB1
                ' or MB2 block has failed.
                sTonerManufacturerName = _dh.Color_Black
                Dim sPriman As String = _dh.Ink_Cartridge
                Dim sTonerLevelPercent As Int32
                Dim sTonerSNBarCodeSummary As String = String.Empty

                Dim intmax As Integer
                Dim intCurrent As Integer

                intmax = CType(QueryValueText(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82443134)), Int32)
                intCurrent = CType(QueryValueText(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82443088)), Int32)
                sTonerLevelPercent = CType(intCurrent / intmax * 100, Int32)

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + nDateAux + ResourceStrings.GetString(82438990) + sCallerTraceLog + ResourceStrings.GetString(82438990) + CStr(j) + ResourceStrings.GetString(82438990) + objItem + ResourceStrings.GetString(82438990) + sTonerSerialNumber + ResourceStrings.GetString(82438990) + sTonerSNBarCodeSummary + ResourceStrings.GetString(82438990) + sPriman + ResourceStrings.GetString(82438990) + CStr(sTonerLevelPercent) + ResourceStrings.GetString(82438990) + sTonerManufacturerName)
                SaveSupplyLevel(_deviceName, _deviceSerial, nDateAux, sCallerMethod, ResourceStrings.GetString(82390056), sCallerTraceLog, sPriman, sTonerManufacturerName, objItem, j, sTonerSerialNumber, sTonerLevelPercent)

            Catch ex As Exception
            End Try
            Try

                'Residuo
                objItem = QueryValueText(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82443058))
                sTonerSerialNumber = String.Empty
                ' The waste block is the only one whose supply type is _dh.Waste_Ink and whose
                ' colour is _dh.Color_Na. Its percentage uses the same current-over-max formula as
                ' the ink blocks.
                sTonerManufacturerName = _dh.Color_Na
                Dim sPriman As String = _dh.Waste_Ink
                Dim sTonerLevelPercent As Int32
                Dim sTonerSNBarCodeSummary As String = String.Empty

                Dim intmax As Integer
                Dim intCurrent As Integer

                intmax = CType(QueryValueText(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82443498)), Int32)
                intCurrent = CType(QueryValueText(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82443468)), Int32)
                sTonerLevelPercent = CType(intCurrent / intmax * 100, Int32)

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + nDateAux + ResourceStrings.GetString(82438990) + sCallerTraceLog + ResourceStrings.GetString(82438990) + CStr(j) + ResourceStrings.GetString(82438990) + objItem + ResourceStrings.GetString(82438990) + sTonerSerialNumber + ResourceStrings.GetString(82438990) + sTonerSNBarCodeSummary + ResourceStrings.GetString(82438990) + sPriman + ResourceStrings.GetString(82438990) + CStr(sTonerLevelPercent) + ResourceStrings.GetString(82438990) + sTonerManufacturerName)
                SaveSupplyLevel(_deviceName, _deviceSerial, nDateAux, sCallerMethod, ResourceStrings.GetString(82390056), sCallerTraceLog, sPriman, sTonerManufacturerName, objItem, j, sTonerSerialNumber, sTonerLevelPercent)

            Catch ex As Exception
            End Try


            Try

                ' SaveInventoryReport runs only when WriteXMLData returns without throwing. A
                ' failure in either one is logged here, and execution still continues to the
                ' alert and event reads below.
                WriteXMLData(sNetworkAddress, sCommunity, sSnmpVersion, sSnmpGetResult, sCallerMethod, sCallerTraceLog, nDate)
                ' Where CollectSupplyLevels2 passes nMachine, nManufacture, sServiceStatus and
                ' nSerial, this path passes empty strings, because it reads none of those values.
                SaveInventoryReport(_deviceName, _deviceSerial, nDate, sSnmpGetResult, sCallerMethod, sCallerTraceLog, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, sNetworkAddress, String.Empty, dtDevice, dtBarCode)

            Catch ex As Exception
                ' The entry is framed by the same separator before and after it. Each inner line
                ' is prefixed by a timestamp in nDate's format, taken at the moment of failure.
                ' GravaLogError is called only after all four lines have been appended.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' These run even when the inventory save failed. Alertas and Eventos are overwritten
            ' for each device, and the event read receives j as its page count.
            Alertas = GetDeviceAlerts(sNetworkAddress, sCommunity, sSnmpVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(sNetworkAddress, sCommunity, sSnmpVersion, sCallerTraceLog, _deviceName, _deviceSerial, j)

        Catch ex As SnmpException
            ' Only SnmpException is caught at this level. The entry also records sNetworkAddress,
            ' so the failing device can be identified from the log.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + sNetworkAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Reads identity, status and total pages over SNMP, then hands supply readings to
    ''' ReadSnmpSample and ReadSnmpSampleDirect: four toner colours, one waste unit and four drums.
    ''' Unlike CollectWebCounters, it leaves _detailLines alone, and it fills the machine,
    ''' manufacturer, status and serial slots of the inventory save.
    ''' </summary>
    Private Sub CollectSupplyLevels2(sNetworkAddress As String, sCommunity As String, sSnmpVersion As String)
        Try

            Dim nTotalPages As Integer
            Dim sCallerTraceLog As String
            Dim sCallerMethod As String
            Dim nDateAux As String
            Dim sServiceStatus As String
            Dim sStatusCode As String
            Dim nDate As String
            Dim sSnmpGetResult As String
            Dim devAddress As New OctetString(sCommunity)
            Dim devParam As New AgentParameters(devAddress)
            Dim dtDevice As String = ResourceStrings.GetString(82443000)
            Dim dtBarCode As String = ResourceStrings.GetString(82437233)

            nDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            nDateAux = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            sCallerMethod = ResourceStrings.GetString(82391352)
            ' The key read here is the same one QuerySnmpDevice adds second to its raw Get
            ' request.
            sCallerTraceLog = QueryValueText(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82387172))
            sSnmpGetResult = ResourceStrings.GetString(82390056)

            ' If any of these reads throws, _reportLines has already been cleared and nothing has
            ' been added to it yet.
            Dim nMachine As String = QueryValueText(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82390491))
            Dim nSerial As String = QueryValueText(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82439233))
            Dim nManufacture As String = QueryValueText(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82442456))
            sStatusCode = QueryValueText(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82442432))
            sServiceStatus = String.Empty

            ' A status code that matches none of the five cases leaves sServiceStatus empty,
            ' and that empty value is what SaveInventoryReport stores.
            Select Case sStatusCode
                ' Select Case compares strings exactly under the default Option Compare Binary. A
                ' returned code that differs in case or padding therefore falls through to the
                ' empty default.
                Case ResourceStrings.GetString(82437027)
                    sServiceStatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    sServiceStatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    sServiceStatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    sServiceStatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    sServiceStatus = ResourceStrings.GetString(82436943)
            End Select

            ' The count comes from QueryValueInt rather than from a text conversion. The same
            ' value fills both count arguments of every call below.
            nTotalPages = QueryValueInt(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82439498))

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + nDate + ResourceStrings.GetString(82438990) + sCallerTraceLog + ResourceStrings.GetString(82436922) + CStr(nTotalPages))

            ' Each call passes three query keys, a supply type and a colour. There is no Try
            ' around the individual calls, so an exception escaping one of them skips every later
            ' supply and the inventory save.
            ReadSnmpSample(sNetworkAddress, sCommunity, sSnmpVersion, nDateAux, nTotalPages, nTotalPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, sCallerMethod, ResourceStrings.GetString(82390056), _deviceSerial, sCallerTraceLog)
            ReadSnmpSample(sNetworkAddress, sCommunity, sSnmpVersion, nDateAux, nTotalPages, nTotalPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, sCallerMethod, ResourceStrings.GetString(82390056), _deviceSerial, sCallerTraceLog)
            ReadSnmpSample(sNetworkAddress, sCommunity, sSnmpVersion, nDateAux, nTotalPages, nTotalPages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, sCallerMethod, ResourceStrings.GetString(82390056), _deviceSerial, sCallerTraceLog)
            ReadSnmpSample(sNetworkAddress, sCommunity, sSnmpVersion, nDateAux, nTotalPages, nTotalPages, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, sCallerMethod, ResourceStrings.GetString(82390056), _deviceSerial, sCallerTraceLog)
            ' ReadSnmpSampleDirect takes the same argument list as ReadSnmpSample and is used for
            ' the waste unit and the four drums.
            ReadSnmpSampleDirect(sNetworkAddress, sCommunity, sSnmpVersion, nDateAux, nTotalPages, nTotalPages, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, sCallerMethod, ResourceStrings.GetString(82390056), _deviceSerial, sCallerTraceLog)
            ReadSnmpSampleDirect(sNetworkAddress, sCommunity, sSnmpVersion, nDateAux, nTotalPages, nTotalPages, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, sCallerMethod, ResourceStrings.GetString(82390056), _deviceSerial, sCallerTraceLog)
            ReadSnmpSampleDirect(sNetworkAddress, sCommunity, sSnmpVersion, nDateAux, nTotalPages, nTotalPages, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Cyan, sCallerMethod, ResourceStrings.GetString(82390056), _deviceSerial, sCallerTraceLog)
            ReadSnmpSampleDirect(sNetworkAddress, sCommunity, sSnmpVersion, nDateAux, nTotalPages, nTotalPages, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, sCallerMethod, ResourceStrings.GetString(82390056), _deviceSerial, sCallerTraceLog)
            ReadSnmpSampleDirect(sNetworkAddress, sCommunity, sSnmpVersion, nDateAux, nTotalPages, nTotalPages, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, sCallerMethod, ResourceStrings.GetString(82390056), _deviceSerial, sCallerTraceLog)

            Try

                ' The XML write and the inventory save run only after all nine supply calls have
                ' returned.
                WriteXMLData(sNetworkAddress, sCommunity, sSnmpVersion, sSnmpGetResult, sCallerMethod, sCallerTraceLog, nDate)
                ' Here the save receives the machine, manufacturer, mapped status and serial
                ' values read at the start of the method.
                SaveInventoryReport(_deviceName, _deviceSerial, nDate, sSnmpGetResult, sCallerMethod, sCallerTraceLog, nMachine, nManufacture, sServiceStatus, String.Empty, String.Empty, sNetworkAddress, nSerial, dtDevice, dtBarCode)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' These run even if the inventory save failed. The event read receives the SNMP total
            ' page count.
            Alertas = GetDeviceAlerts(sNetworkAddress, sCommunity, sSnmpVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(sNetworkAddress, sCommunity, sSnmpVersion, sCallerTraceLog, _deviceName, _deviceSerial, nTotalPages)

        Catch ex As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + sNetworkAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Performs the same identity and status reads as CollectSupplyLevels2. The total page count,
    ''' however, comes from a different key, and the per-supply reads are replaced by a single
    ''' QueryPrinterCountersWithFallback call. Only _reportLines is cleared, and one total-page row
    ''' is written.
    ''' </summary>
    Private Sub CollectSnmpCounters(sNetworkAddress As String, sCommunity As String, sSnmpVersion As String)
        Try

            Dim sServiceStatus As String
            Dim sCallerTraceLog As String
            Dim sStatusCode As String
            Dim nTotalPages As Integer
            Dim nDate As String
            Dim sCallerMethod As String
            Dim sSnmpGetResult As String
            Dim devAddress As New OctetString(sCommunity)
            Dim devParam As New AgentParameters(devAddress)
            ' dtDevice uses the same key as QuerySnmpDevice and a different one from the other two
            ' collectors.
            Dim dtDevice As String = ResourceStrings.GetString(82439336)
            Dim dtBarCode As String = ResourceStrings.GetString(82437233)

            nDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            _reportLines.Clear()

            sCallerMethod = ResourceStrings.GetString(82391378)
            sCallerTraceLog = QueryValueText(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82387172))

            Dim nMachine As String = QueryValueText(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82390491))
            Dim nSerial As String = QueryValueText(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82439233))
            Dim nManufacture As String = QueryValueText(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82442456))
            sStatusCode = QueryValueText(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82442432))
            sServiceStatus = String.Empty

            ' This is the same five-way status table as in CollectSupplyLevels2. A code added to
            ' one table should be added to the other, so that both paths store the same status
            ' text.
            Select Case sStatusCode
                Case ResourceStrings.GetString(82437027)
                    sServiceStatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    sServiceStatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    sServiceStatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    sServiceStatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    sServiceStatus = ResourceStrings.GetString(82436943)
            End Select

            ' This key differs from the total-page key that CollectSupplyLevels2 reads.
            nTotalPages = QueryValueInt(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82387072))
            sSnmpGetResult = ResourceStrings.GetString(82390056)

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + nDate + ResourceStrings.GetString(82438990) + sCallerTraceLog + ResourceStrings.GetString(82436922) + CStr(nTotalPages))

            ' Both count arguments receive nTotalPages. The call comes after the total-page row
            ' has been added and before WriteXMLData.
            QueryPrinterCountersWithFallback(sNetworkAddress, sCommunity, sSnmpVersion, sCallerMethod, sCallerTraceLog, nTotalPages, nTotalPages)

            Try

                ' A failure in either of these two calls is logged below, and the alert and event
                ' reads still follow.
                WriteXMLData(sNetworkAddress, sCommunity, sSnmpVersion, sSnmpGetResult, sCallerMethod, sCallerTraceLog, nDate)
                SaveInventoryReport(_deviceName, _deviceSerial, nDate, sSnmpGetResult, sCallerMethod, sCallerTraceLog, nMachine, nManufacture, sServiceStatus, String.Empty, String.Empty, sNetworkAddress, nSerial, dtDevice, dtBarCode)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Alertas = GetDeviceAlerts(sNetworkAddress, sCommunity, sSnmpVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(sNetworkAddress, sCommunity, sSnmpVersion, sCallerTraceLog, _deviceName, _deviceSerial, nTotalPages)

        Catch ex As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + sNetworkAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Sends one raw SNMP Get with two keys through SnmpSharpNet and takes sCallerTraceLog from the
    ''' response. It then reads total and colour page counts with QueryValueInt, adds two report
    ''' rows, and runs the counter fallback and the saves.
    ''' </summary>
    Private Sub QuerySnmpDevice(sNetworkAddress As String, sCommunity As String, sSnmpVersion As String)
        Try

            Dim sCallerTraceLog As String
            Dim devParam As AgentParameters
            Dim objResult As Object
            Dim nDate As String
            Dim nTotalPages As Integer
            Dim requestPdu As Pdu
            Dim sCallerMethod As String
            Dim sVersion As String
            Dim sSnmpGetResult As String
            Dim devAddress As New OctetString(sCommunity)
            devParam = New AgentParameters(devAddress)
            Dim dtDevice As String = ResourceStrings.GetString(82439336)
            Dim dtBarCode As String = ResourceStrings.GetString(82437233)

            nDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            _reportLines.Clear()

            ' Upper-casing and trimming make the match ignore case and surrounding spaces. A
            ' string that matches none of the three cases leaves devParam.Version as it was when
            ' constructed.
            sVersion = sSnmpVersion.ToUpper().Trim()
            Select Case sVersion
                Case ResourceStrings.GetString(82414588)
                    devParam.Version = SnmpVersion.Ver1
                    objResult = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    devParam.Version = SnmpVersion.Ver2
                    objResult = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    devParam.Version = SnmpVersion.Ver3
                    objResult = New SnmpV3Packet()
            End Select

            Dim agentAddress As New IpAddress(sNetworkAddress)
            ' The target uses UDP port 161, a 2000 ms timeout and 1 retry. An unresponsive device
            ' therefore fails only after the timeout and retry are spent, and SnmpSharpNet reports
            ' that failure as an SnmpException, which lands in the outer Catch.
            Dim target As New UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)
            requestPdu = New Pdu(PduType.Get)
            ' The second key added here is the same key the other collectors read into
            ' sCallerTraceLog.
            requestPdu.VbList.Add(ResourceStrings.GetString(82386066))
            requestPdu.VbList.Add(ResourceStrings.GetString(82387172))
            ' Finally closes the socket even when Request throws. The response is already held in
            ' objResult, so closing before it is read is harmless.
            Try
                objResult = target.Request(requestPdu, devParam)
            Finally
                target.Close()
            End Try

            sCallerMethod = ResourceStrings.GetString(82389083)
            ' The late-bound chain walks three members named by resource strings, passing index 1
            ' to the middle one, and calls ToString on the final value. A missing member or a
            ' Nothing anywhere along the chain throws an exception that is not an SnmpException,
            ' so it escapes this method.
            sCallerTraceLog = CallByName(CallByName(CallByName(objResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            nTotalPages = QueryValueInt(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82388216))
            ' The colour page count and its report row appear only in this collector.
            Dim nColorPages As Integer = QueryValueInt(sNetworkAddress, sCommunity, sSnmpVersion, ResourceStrings.GetString(82388190))
            sSnmpGetResult = ResourceStrings.GetString(82390056)

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + nDate + ResourceStrings.GetString(82438990) + sCallerTraceLog + ResourceStrings.GetString(82436922) + CStr(nTotalPages))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + nDate + ResourceStrings.GetString(82438990) + sCallerTraceLog + ResourceStrings.GetString(82437526) + CStr(nColorPages))

            ' As in CollectSnmpCounters, both count arguments receive the total and the call runs
            ' before the saves.
            QueryPrinterCountersWithFallback(sNetworkAddress, sCommunity, sSnmpVersion, sCallerMethod, sCallerTraceLog, nTotalPages, nTotalPages)

            ' Unlike the other collectors, the alert and event reads sit inside this Try. If
            ' WriteXMLData or SaveInventoryReport throws, they are skipped and Alertas and Eventos
            ' keep the values from the previous device.
            Try

                WriteXMLData(sNetworkAddress, sCommunity, sSnmpVersion, sSnmpGetResult, sCallerMethod, sCallerTraceLog, nDate)
                SaveInventoryReport(_deviceName, _deviceSerial, nDate, sSnmpGetResult, sCallerMethod, sCallerTraceLog, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, sNetworkAddress, String.Empty, dtDevice, dtBarCode)

                Alertas = GetDeviceAlerts(sNetworkAddress, sCommunity, sSnmpVersion)
                Eventos = _deviceEvents.GetDeviceAlerts(sNetworkAddress, sCommunity, sSnmpVersion, sCallerTraceLog, _deviceName, _deviceSerial, nTotalPages)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' Only SnmpException is caught here. A failure to parse sNetworkAddress into an
            ' IpAddress, or a failure in the late-bound read, is not caught by this handler.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + sNetworkAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub
#End Region

End Class
