' Reads one printer through QueryValueText and QueryValueInt, using the given address, community
' and MIB text, and turns the readings into counter lines in _reportLines, supply lines in
' _detailLines, calls to SaveSupplyLevel, and a final WriteXMLData and SaveInventoryReport.
' ReadPrinterData and ReadPrinterDataOnce run the same queries and writes in the same order. Both
' start by clearing the two shared lists, so after a call they hold only the current device's
' lines. Both use the _deviceName and _deviceSerial fields, which must be set before a call, and
' both set Alertas and Eventos. Failures go to _errorLog as framed blocks followed by
' GravaLogError. Toner and write failures are handled locally so the read goes on, while an
' SnmpException elsewhere ends it.
Imports TorneRo.Resources.Library
Imports System.Data.SqlClient
Imports System.Text
Partial Public Class GetData


    ''' <summary>
    ''' Get Device information
    ''' </summary>
    ''' <param name="strIP">Device IP</param>
    ''' <param name="strCommunity">Device Community</param>
    ''' <remarks></remarks>
    Private Sub ReadPrinterData(ByVal strIP As String, ByVal strCommunity As String, ByVal strPrinterMib As String, ByVal blnOidExists As Boolean)
        ' This outer handler catches only SnmpSharpNet.SnmpException. Any other exception from the
        ' device, counter, alert or event reads leaves the method and goes to the caller. Because
        ' both lists are cleared first, an early exit leaves them empty or holding only the lines
        ' added so far.
        Try
            Dim strSerial_no, strDate, strModel_Small As String
            Dim intPercentage, intColorCount As Integer
            Dim strPrinter_Small, strPart_Small, strType_placeholder, strColor, strBrand, strModel, strDeviceType, dtmToday, strType As String
            Dim intMonoCount As Integer
            ' Version and platform are fixed resource text, not device queries. They are used only
            ' by SaveInventoryReport.
            Dim strVersion As String = ResourceStrings.GetString(82443000)
            Dim strPlatform As String = ResourceStrings.GetString(82437233)
            ' strDate and dtmToday both come from Date.Now, but from two separate reads and
            ' through two different format strings. strDate goes into every report and detail
            ' line, WriteXMLData and SaveInventoryReport, while dtmToday goes only to
            ' SaveSupplyLevel. A call made right at midnight can give them different days.
            strDate = Format(Date.Now, ResourceStrings.GetString(82439080))
            dtmToday = Format(Date.Now, ResourceStrings.GetString(82413824))
            'clear data
            _reportLines.Clear()
            ' Both lists are emptied before the first query, so a failure later on can never leave
            ' lines from the previously read device mixed with this one.
            _detailLines.Clear()
            'information from Device
            strBrand = QueryValueText(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82386066))
            ' strModel is resource text, not a device reading. The same value is passed to every
            ' SaveSupplyLevel call, to WriteXMLData and to SaveInventoryReport.
            strModel = ResourceStrings.GetString(82433515)
            ' The part number and firmware readings are passed only to SaveInventoryReport, so
            ' they reach no report or detail line.
            Dim strPart_no As String = QueryValueText(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82347510))
            Dim strFirmware As String = QueryValueText(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82442456))
            ' This stays empty when the queried type matches none of the five cases below, and
            ' that empty value is what SaveInventoryReport receives.
            strDeviceType = String.Empty
            strType = QueryValueText(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82442432))
            ' The cases are tried top to bottom and the first equal string wins. Each comparison
            ' is an exact string match under the project's Option Compare setting (Binary unless
            ' changed), so a reply that differs in letter case or has trailing spaces matches no
            ' case.
            Select Case strType
                Case ResourceStrings.GetString(82437027)
                    strDeviceType = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    strDeviceType = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    strDeviceType = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    strDeviceType = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    strDeviceType = ResourceStrings.GetString(82436943)
            End Select
            'Serial Number
            strSerial_no = QueryValueText(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82357710))
            ' Description, location and contact are used only by SaveInventoryReport.
            Dim strDescription As String = QueryValueText(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82357666))
            Dim strLocation As String = QueryValueText(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82436163))
            Dim strContact As String = QueryValueText(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82436187))

            'Counters registers
            intMonoCount = QueryValueInt(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82346648))
            ' intTotalCount appears only in the second report line and is not used anywhere else.
            Dim intTotalCount As Integer = QueryValueInt(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82352634))
            intColorCount = QueryValueInt(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82352596))
            Dim intCopyCount As Integer = QueryValueInt(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82352558))
            Dim intPrintCount As Integer = QueryValueInt(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82346689))
            ' The duplex count is the sum of two separate counter reads. For example, 1,500 and
            ' 300 give 1,800. Unless integer overflow checks are turned off for the project, a sum
            ' above Integer.MaxValue (2,147,483,647) raises an OverflowException, which the outer
            ' SnmpException handler does not catch.
            Dim intDuplexCount As Integer = QueryValueInt(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82352429)) + QueryValueInt(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82352391))
            Dim intFaxCount As Integer = QueryValueInt(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82356658))
            Dim intScanCount As Integer = QueryValueInt(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82356620))
            Dim intOtherCount As Integer = QueryValueInt(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82354508))

            ' Each of the nine counter lines is built from the same four fields (device name,
            ' device serial, strDate and the queried serial number) joined by one repeated
            ' resource string. A label string specific to that counter and the count itself
            ' follow. The order of these Adds sets the line order: mono, total, color, copy,
            ' print, other, scan, fax, duplex. This is not the order of the queries above. With
            ' intMonoCount = 1200, the first line ends with its label followed by 1200.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial_no & ResourceStrings.GetString(82436922) & intMonoCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial_no & ResourceStrings.GetString(82443894) & intTotalCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial_no & ResourceStrings.GetString(82443870) & intColorCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial_no & ResourceStrings.GetString(82437526) & intCopyCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial_no & ResourceStrings.GetString(82437538) & intPrintCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial_no & ResourceStrings.GetString(82437499) & intOtherCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial_no & ResourceStrings.GetString(82380239) & intScanCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial_no & ResourceStrings.GetString(82390642) & intFaxCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial_no & ResourceStrings.GetString(82437485) & intDuplexCount)

            'Toners
            Try
                ' Each of the five supply entries below repeats the same steps: read a text value
                ' into strModel_Small, read an integer into intPercentage, add a detail line, then
                ' call SaveSupplyLevel. Any exception in this block is caught below. Entries after
                ' the failing step are then skipped, entries already saved stay saved, and the
                ' method goes on to the alert and event reads.
                strModel_Small = QueryValueText(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82351658))
                ' strPrinter_Small and strPart_Small are only ever set to String.Empty here, so
                ' they give each detail line two empty fields in fixed positions.
                strPrinter_Small = String.Empty
                strPart_Small = String.Empty
                strType_placeholder = _dh.Toner
                intPercentage = QueryValueInt(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82346378))
                strColor = _dh.Color_Black
                ' Each detail line has eleven fields joined by the same repeated resource string
                ' that the report lines use: device name, device serial, strDate, serial number, a
                ' page count, strModel_Small, two empty fields, the supply type, intPercentage and
                ' the color. The black entry alone uses intMonoCount as its page count.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial_no & ResourceStrings.GetString(82438990) & intMonoCount & ResourceStrings.GetString(82438990) & strModel_Small & ResourceStrings.GetString(82438990) & strPrinter_Small & ResourceStrings.GetString(82438990) & strPart_Small & ResourceStrings.GetString(82438990) & strType_placeholder & ResourceStrings.GetString(82438990) & intPercentage & ResourceStrings.GetString(82438990) & strColor)
                ' SaveSupplyLevel is called right after its detail line, so each supply is saved
                ' before the next one is queried. It gets dtmToday rather than strDate, and
                ' intMonoCount for black.
                SaveSupplyLevel(_deviceName, _deviceSerial, dtmToday, strBrand, strModel, strSerial_no, _dh.Toner, _dh.Color_Black, strModel_Small, intMonoCount, CStr(_dh.Spl_Serial_Doc), intPercentage)
                strModel_Small = QueryValueText(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82351621))
                strPrinter_Small = String.Empty
                strPart_Small = String.Empty
                strType_placeholder = _dh.Toner
                intPercentage = QueryValueInt(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82353042))
                strColor = _dh.Color_Cyan
                ' From cyan onward, every entry, including the waste entry, puts intColorCount
                ' into the page-count field.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial_no & ResourceStrings.GetString(82438990) & intColorCount & ResourceStrings.GetString(82438990) & strModel_Small & ResourceStrings.GetString(82438990) & strPrinter_Small & ResourceStrings.GetString(82438990) & strPart_Small & ResourceStrings.GetString(82438990) & strType_placeholder & ResourceStrings.GetString(82438990) & intPercentage & ResourceStrings.GetString(82438990) & strColor)
                ' The color and type passed here match the strColor and strType_placeholder values
                ' written into the detail line above.
                SaveSupplyLevel(_deviceName, _deviceSerial, dtmToday, strBrand, strModel, strSerial_no, _dh.Toner, _dh.Color_Cyan, strModel_Small, intColorCount, CStr(_dh.Spl_Serial_Doc), intPercentage)
                strModel_Small = QueryValueText(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82352092))
                strPrinter_Small = String.Empty
                strPart_Small = String.Empty
                strType_placeholder = _dh.Toner
                intPercentage = QueryValueInt(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82353005))
                strColor = _dh.Color_Magenta
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial_no & ResourceStrings.GetString(82438990) & intColorCount & ResourceStrings.GetString(82438990) & strModel_Small & ResourceStrings.GetString(82438990) & strPrinter_Small & ResourceStrings.GetString(82438990) & strPart_Small & ResourceStrings.GetString(82438990) & strType_placeholder & ResourceStrings.GetString(82438990) & intPercentage & ResourceStrings.GetString(82438990) & strColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dtmToday, strBrand, strModel, strSerial_no, _dh.Toner, _dh.Color_Magenta, strModel_Small, intColorCount, CStr(_dh.Spl_Serial_Doc), intPercentage)
                strModel_Small = QueryValueText(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82352055))
                strPrinter_Small = String.Empty
                strPart_Small = String.Empty
                strType_placeholder = _dh.Toner
                intPercentage = QueryValueInt(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82352964))
                strColor = _dh.Color_Yellow
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial_no & ResourceStrings.GetString(82438990) & intColorCount & ResourceStrings.GetString(82438990) & strModel_Small & ResourceStrings.GetString(82438990) & strPrinter_Small & ResourceStrings.GetString(82438990) & strPart_Small & ResourceStrings.GetString(82438990) & strType_placeholder & ResourceStrings.GetString(82438990) & intPercentage & ResourceStrings.GetString(82438990) & strColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dtmToday, strBrand, strModel, strSerial_no, _dh.Toner, _dh.Color_Yellow, strModel_Small, intColorCount, CStr(_dh.Spl_Serial_Doc), intPercentage)
                strModel_Small = QueryValueText(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82442279))
                strPrinter_Small = String.Empty
                strPart_Small = String.Empty
                ' The waste entry changes the type to Waste_Toner and the color to Color_Na, but
                ' keeps the same field layout and still uses intColorCount.
                strType_placeholder = _dh.Waste_Toner
                intPercentage = QueryValueInt(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82442715))
                strColor = _dh.Color_Na
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial_no & ResourceStrings.GetString(82438990) & intColorCount & ResourceStrings.GetString(82438990) & strModel_Small & ResourceStrings.GetString(82438990) & strPrinter_Small & ResourceStrings.GetString(82438990) & strPart_Small & ResourceStrings.GetString(82438990) & strType_placeholder & ResourceStrings.GetString(82438990) & intPercentage & ResourceStrings.GetString(82438990) & strColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dtmToday, strBrand, strModel, strSerial_no, _dh.Waste_Toner, _dh.Color_Na, strModel_Small, intColorCount, CStr(_dh.Spl_Serial_Doc), intPercentage)
            Catch Ex As Exception
                ' The log block opens and closes with the same resource string. Between them are
                ' three timestamped lines: a fixed message, the device address, and the exception
                ' message, the last two each after the same prefix string. Each line reads
                ' Date.Now again, so its time can differ slightly from strDate. GravaLogError is
                ' called only after all five entries are added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82352806))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & strIP)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            'Ends toners

            'Get Device Alerts
            Alertas = GetDeviceAlerts(strIP, strCommunity, strPrinterMib)
            'Get Device Events
            Eventos = _deviceEvents.GetDeviceAlerts(strIP, strCommunity, strPrinterMib, strSerial_no, _deviceName, _deviceSerial, intMonoCount)

            Try
                ' If WriteXMLData throws, SaveInventoryReport is not called, and both cases are logged
                ' under the same write-error entry. Supply readings saved above are kept.
                WriteXMLData(strIP, strCommunity, strPrinterMib, strModel, strBrand, strSerial_no, strDate)
                SaveInventoryReport(_deviceName, _deviceSerial, strDate, strModel, strBrand, strSerial_no, strDescription, strFirmware, strDeviceType, strLocation, strContact, strIP, strPart_no, strVersion, strPlatform)
            Catch Ex As Exception
                'Error writing the XML
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' Unlike the toner and SNMP blocks, this one does not log the device address. Only
                ' a fixed message and the exception message are timestamped.
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch Ex As SnmpSharpNet.SnmpException
            'Error retrieving the Device data.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' This runs for an SnmpException from the device queries, the counter queries, or the
            ' alert and event reads. SNMP errors inside the toner and write blocks are caught
            ' there, because those blocks catch every Exception. Nothing removes lines here, so
            ' _reportLines may already hold all nine counter lines and _detailLines may hold some
            ' supply lines.
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82352734))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & strIP)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same queries, line building, saves and error handling as ReadPrinterData, in the
    ''' same order and with the same parameters and shared state. It clears and refills _reportLines
    ''' and _detailLines and sets Alertas and Eventos. A change made to only one of the two methods
    ''' makes their output differ.
    ''' </summary>
    Private Sub ReadPrinterDataOnce(ByVal strIP As String, ByVal strCommunity As String, ByVal strPrinterMib As String, ByVal blnOidExists As Boolean)
        ' As in ReadPrinterData, only SnmpException is handled at this level. Other exceptions
        ' raised outside the two inner blocks go to the caller.
        Try
            Dim strSerial_no, strDate, strModel_Small As String
            Dim intPercentage, intColorCount As Integer
            Dim strPrinter_Small, strPart_Small, strType_placeholder, strColor, strBrand, strModel, strDeviceType, dtmToday, strType As String
            Dim intMonoCount As Integer
            ' Version and platform are resource text read before any query, and they reach only
            ' SaveInventoryReport.
            Dim strVersion As String = ResourceStrings.GetString(82443000)
            Dim strPlatform As String = ResourceStrings.GetString(82437233)
            strDate = Format(Date.Now, ResourceStrings.GetString(82439080))
            ' Two separate Date.Now reads are formatted two ways. strDate goes to the line lists
            ' and the final writes, and dtmToday goes to SaveSupplyLevel.
            dtmToday = Format(Date.Now, ResourceStrings.GetString(82413824))
            'clear data
            _reportLines.Clear()
            ' The lists are emptied before the first query, so an SnmpException on the very first
            ' read leaves both empty.
            _detailLines.Clear()
            'information from Device
            strBrand = QueryValueText(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82386066))
            ' This model value is fixed resource text and is not read from the device.
            strModel = ResourceStrings.GetString(82433515)
            Dim strPart_no As String = QueryValueText(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82347510))
            Dim strFirmware As String = QueryValueText(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82442456))
            strDeviceType = String.Empty
            strType = QueryValueText(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82442432))
            ' If the reply equals none of the five case strings, strDeviceType stays empty. If two
            ' case strings were equal, only the first of them could ever match.
            Select Case strType
                Case ResourceStrings.GetString(82437027)
                    strDeviceType = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    strDeviceType = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    strDeviceType = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    strDeviceType = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    strDeviceType = ResourceStrings.GetString(82436943)
            End Select
            'Serial Number
            strSerial_no = QueryValueText(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82357710))
            Dim strDescription As String = QueryValueText(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82357666))
            Dim strLocation As String = QueryValueText(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82436163))
            Dim strContact As String = QueryValueText(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82436187))

            'Counters registers
            intMonoCount = QueryValueInt(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82346648))
            Dim intTotalCount As Integer = QueryValueInt(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82352634))
            intColorCount = QueryValueInt(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82352596))
            Dim intCopyCount As Integer = QueryValueInt(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82352558))
            Dim intPrintCount As Integer = QueryValueInt(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82346689))
            ' Two counter reads are added. For example, 2,147,483,000 plus 1,000 passes
            ' Integer.MaxValue and, with default overflow checking, throws OverflowException,
            ' which leaves the method because only SnmpException is caught.
            Dim intDuplexCount As Integer = QueryValueInt(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82352429)) + QueryValueInt(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82352391))
            Dim intFaxCount As Integer = QueryValueInt(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82356658))
            Dim intScanCount As Integer = QueryValueInt(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82356620))
            Dim intOtherCount As Integer = QueryValueInt(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82354508))

            ' The nine lines share one prefix (name, serial, strDate, queried serial) and differ
            ' only in the label string and the count. If the queried serial number is empty, the
            ' fourth field is empty but the line keeps its shape.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial_no & ResourceStrings.GetString(82436922) & intMonoCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial_no & ResourceStrings.GetString(82443894) & intTotalCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial_no & ResourceStrings.GetString(82443870) & intColorCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial_no & ResourceStrings.GetString(82437526) & intCopyCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial_no & ResourceStrings.GetString(82437538) & intPrintCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial_no & ResourceStrings.GetString(82437499) & intOtherCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial_no & ResourceStrings.GetString(82380239) & intScanCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial_no & ResourceStrings.GetString(82390642) & intFaxCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial_no & ResourceStrings.GetString(82437485) & intDuplexCount)

            'Toners
            Try
                ' An exception at any supply step is caught below. Supplies already passed to
                ' SaveSupplyLevel stay saved, and the rest are skipped.
                strModel_Small = QueryValueText(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82351658))
                strPrinter_Small = String.Empty
                strPart_Small = String.Empty
                strType_placeholder = _dh.Toner
                intPercentage = QueryValueInt(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82346378))
                strColor = _dh.Color_Black
                ' The black entry's detail line carries intMonoCount. The four later entries carry
                ' intColorCount in the same position.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial_no & ResourceStrings.GetString(82438990) & intMonoCount & ResourceStrings.GetString(82438990) & strModel_Small & ResourceStrings.GetString(82438990) & strPrinter_Small & ResourceStrings.GetString(82438990) & strPart_Small & ResourceStrings.GetString(82438990) & strType_placeholder & ResourceStrings.GetString(82438990) & intPercentage & ResourceStrings.GetString(82438990) & strColor)
                ' dtmToday, not strDate, is the date given to SaveSupplyLevel, and the same brand,
                ' model and serial are passed for every supply.
                SaveSupplyLevel(_deviceName, _deviceSerial, dtmToday, strBrand, strModel, strSerial_no, _dh.Toner, _dh.Color_Black, strModel_Small, intMonoCount, CStr(_dh.Spl_Serial_Doc), intPercentage)
                strModel_Small = QueryValueText(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82351621))
                strPrinter_Small = String.Empty
                strPart_Small = String.Empty
                strType_placeholder = _dh.Toner
                ' The percentage is stored as returned by QueryValueInt, with no range check here.
                intPercentage = QueryValueInt(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82353042))
                strColor = _dh.Color_Cyan
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial_no & ResourceStrings.GetString(82438990) & intColorCount & ResourceStrings.GetString(82438990) & strModel_Small & ResourceStrings.GetString(82438990) & strPrinter_Small & ResourceStrings.GetString(82438990) & strPart_Small & ResourceStrings.GetString(82438990) & strType_placeholder & ResourceStrings.GetString(82438990) & intPercentage & ResourceStrings.GetString(82438990) & strColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dtmToday, strBrand, strModel, strSerial_no, _dh.Toner, _dh.Color_Cyan, strModel_Small, intColorCount, CStr(_dh.Spl_Serial_Doc), intPercentage)
                strModel_Small = QueryValueText(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82352092))
                strPrinter_Small = String.Empty
                strPart_Small = String.Empty
                strType_placeholder = _dh.Toner
                intPercentage = QueryValueInt(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82353005))
                strColor = _dh.Color_Magenta
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial_no & ResourceStrings.GetString(82438990) & intColorCount & ResourceStrings.GetString(82438990) & strModel_Small & ResourceStrings.GetString(82438990) & strPrinter_Small & ResourceStrings.GetString(82438990) & strPart_Small & ResourceStrings.GetString(82438990) & strType_placeholder & ResourceStrings.GetString(82438990) & intPercentage & ResourceStrings.GetString(82438990) & strColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dtmToday, strBrand, strModel, strSerial_no, _dh.Toner, _dh.Color_Magenta, strModel_Small, intColorCount, CStr(_dh.Spl_Serial_Doc), intPercentage)
                strModel_Small = QueryValueText(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82352055))
                strPrinter_Small = String.Empty
                strPart_Small = String.Empty
                strType_placeholder = _dh.Toner
                intPercentage = QueryValueInt(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82352964))
                strColor = _dh.Color_Yellow
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial_no & ResourceStrings.GetString(82438990) & intColorCount & ResourceStrings.GetString(82438990) & strModel_Small & ResourceStrings.GetString(82438990) & strPrinter_Small & ResourceStrings.GetString(82438990) & strPart_Small & ResourceStrings.GetString(82438990) & strType_placeholder & ResourceStrings.GetString(82438990) & intPercentage & ResourceStrings.GetString(82438990) & strColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dtmToday, strBrand, strModel, strSerial_no, _dh.Toner, _dh.Color_Yellow, strModel_Small, intColorCount, CStr(_dh.Spl_Serial_Doc), intPercentage)
                ' The waste entry reuses the supply steps with Waste_Toner as its type and
                ' Color_Na as its color.
                strModel_Small = QueryValueText(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82442279))
                strPrinter_Small = String.Empty
                strPart_Small = String.Empty
                strType_placeholder = _dh.Waste_Toner
                intPercentage = QueryValueInt(strIP, strCommunity, strPrinterMib, ResourceStrings.GetString(82442715))
                strColor = _dh.Color_Na
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial_no & ResourceStrings.GetString(82438990) & intColorCount & ResourceStrings.GetString(82438990) & strModel_Small & ResourceStrings.GetString(82438990) & strPrinter_Small & ResourceStrings.GetString(82438990) & strPart_Small & ResourceStrings.GetString(82438990) & strType_placeholder & ResourceStrings.GetString(82438990) & intPercentage & ResourceStrings.GetString(82438990) & strColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dtmToday, strBrand, strModel, strSerial_no, _dh.Waste_Toner, _dh.Color_Na, strModel_Small, intColorCount, CStr(_dh.Spl_Serial_Doc), intPercentage)
            Catch Ex As Exception
                ' The same framed five-entry block as in ReadPrinterData is logged, with the
                ' device address and the exception message, before GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82352806))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & strIP)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            'Ends toners

            'Get Device Alerts
            Alertas = GetDeviceAlerts(strIP, strCommunity, strPrinterMib)
            'Get Device Events
            Eventos = _deviceEvents.GetDeviceAlerts(strIP, strCommunity, strPrinterMib, strSerial_no, _deviceName, _deviceSerial, intMonoCount)

            ' An SnmpException from the alert or event read above skips both writes. A failure in
            ' WriteXMLData also skips SaveInventoryReport.
            Try
                ' WriteXMLData gets the address, community and MIB text in addition to the
                ' readings, and it runs before SaveInventoryReport.
                WriteXMLData(strIP, strCommunity, strPrinterMib, strModel, strBrand, strSerial_no, strDate)
                ' The inventory call gathers the text readings, strDeviceType, the device address
                ' and the resource-text version and platform. strDeviceType may be empty when no
                ' type case matched.
                SaveInventoryReport(_deviceName, _deviceSerial, strDate, strModel, strBrand, strSerial_no, strDescription, strFirmware, strDeviceType, strLocation, strContact, strIP, strPart_no, strVersion, strPlatform)
            Catch Ex As Exception
                'Error writing the XML
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' This write-failure entry logs a fixed message and the exception message but not
                ' the device address.
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch Ex As SnmpSharpNet.SnmpException
            'Error retrieving the Device data.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' Reached only for an SnmpException raised outside the inner blocks. The same framed
            ' block as in the toner handler records the device address and the message.
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82352734))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & strIP)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

End Class
