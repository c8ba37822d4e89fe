' Reads one printer's identity, page counters and supply levels through the QueryValueText and
' QueryValueInt helpers, which take the IP address, community and model plus a resource key, and
' turns the readings into text lines and saved records. Control runs in a fixed order: clear the
' two line lists, read the header values, build the counter lines in _reportLines, run the
' sheet-counter helper, then read each of eight supplies in its own Try block that adds to
' _detailLines and calls SaveSupplyLevel. After the supplies come the XML and inventory writes,
' and last the alert and event reads. An SnmpException outside the inner blocks stops the run and
' goes to _errorLog. Any other exception raised outside the inner blocks is not caught here and
' reaches the caller.
Imports SnmpSharpNet
Imports System.Management
Imports System.ServiceProcess

Partial Public Class GetData


    ''' <summary>
    ''' ipAddress, community and model are passed unchanged to every query. The device name and
    ''' serial used in the output lines come from the instance fields _deviceName and _deviceSerial,
    ''' not from the values queried here.
    ''' </summary>
    Private Sub CollectPrinterData(ByVal ipAddress As String, ByVal community As String, ByVal model As String)
        ' Declared outside the Try and assigned only when the device-name test below passes.
        ' Otherwise it keeps the Integer default 0, but it is then never written either, because
        ' the report line that uses it checks the same condition.
        Dim imageCount As Integer
        ' Set before the Try, so this field is assigned even when the SNMP read fails at once.
        DeviceHomolog = ResourceStrings.GetString(82437252)
        Try
            Dim supplyType, description, life, supplyColor, location, lifeRemain As String
            Dim remaining, totalCapacity, totalCounter As Integer
            Dim fileStamp, serialNumber, firmware, readDate As String
            Dim colorCounter As Integer
            Dim fuserType, fuserTypeRaw As String
            Dim blackCopyCounter, imageUnitPercent, blackTonerPercent, imagingKitPercent, cyanTonerPercent, fuserPercent, transferPercent, magentaTonerPercent, wasteTonerPercent, yellowTonerPercent As Integer
            ' unknownValue and modelLabel are not used in any query. They are only handed to
            ' SaveInventoryReport at the end.
            Dim unknownValue As String = ResourceStrings.GetString(82443000)
            Dim modelLabel As String = ResourceStrings.GetString(82437233)
            ' readDate stamps the counter lines and the inventory report, while fileStamp stamps
            ' the supply detail lines and the SaveSupplyLevel calls. Each comes from its own
            ' DateTime.Now call with its own format, so the two can differ by the time between the
            ' calls.
            readDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            fileStamp = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both lists are emptied at the start of each call, so after the call they hold only
            ' the lines for this printer.
            _reportLines.Clear()
            _detailLines.Clear()

            ' These header reads sit outside the inner Try blocks. An SnmpException here skips
            ' everything up to the outer Catch, including the counter lines, supplies, reports,
            ' alerts and events.
            serialNumber = QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82433742))
            location = QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82439309))
            Dim duplex As String = QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82439279))
            Dim deviceName As String = QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82439233))
            Dim interfaceName As String = QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82442456))
            Dim printerState As String = String.Empty
            Dim printerStatus As String = String.Empty
            ' The total counter is reused later as a column in every supply detail line and in
            ' each SaveSupplyLevel call. It is also passed to the event reader.
            totalCounter = QueryValueInt(ipAddress, community, model, ResourceStrings.GetString(82444192))
            blackCopyCounter = QueryValueInt(ipAddress, community, model, ResourceStrings.GetString(82440652))
            ' Derived rather than queried: for example, a total of 12000 and a copy count of 3000
            ' give 9000. If the copy count is larger than the total, the result is negative and is
            ' written as it is.
            Dim blackCounter As Integer = totalCounter - blackCopyCounter

            ' The extra image counter is only queried for one device name. The same comparison is
            ' repeated before the matching report line is added, so the two tests must be changed
            ' together.
            Dim readImageCount As Boolean = Me._deviceName.Equals(ResourceStrings.GetString(82379918))
            If readImageCount Then
                imageCount = QueryValueInt(ipAddress, community, model, ResourceStrings.GetString(82379896))
            End If

            ' Sums three separately queried counters. For example, readings of 100, 200 and 300
            ' give 600. A failed read raises an exception rather than adding zero, unless
            ' QueryValueInt itself returns a default.
            colorCounter = 0
            colorCounter += QueryValueInt(ipAddress, community, model, ResourceStrings.GetString(82380028))
            colorCounter += QueryValueInt(ipAddress, community, model, ResourceStrings.GetString(82379986))
            colorCounter += QueryValueInt(ipAddress, community, model, ResourceStrings.GetString(82379944))

            fuserType = String.Empty
            ' The raw fuser reading is matched against five resource strings and replaced by the
            ' paired label. Any other value, including an empty reading, leaves fuserType as
            ' String.Empty when it reaches SaveInventoryReport.
            fuserTypeRaw = QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82442432))
            Select Case fuserTypeRaw
                Case ResourceStrings.GetString(82437027)
                    fuserType = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    fuserType = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    fuserType = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    fuserType = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    fuserType = ResourceStrings.GetString(82436943)
            End Select

            ' firmware is not read from the device. It is a fixed resource value that is passed to
            ' every SaveSupplyLevel call, the XML write and the inventory report.
            firmware = ResourceStrings.GetString(82439669)
            ' Each counter line has the same prefix: name, serial, readDate and location joined by
            ' one separator string. A per-counter label string and the number follow. Any change
            ' to the prefix layout must be made in all five counter lines.
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82436922) & totalCounter)
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82443894) & blackCounter)
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82443870) & blackCopyCounter)
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82437485) & colorCounter)

            ' This repeats the test used before querying imageCount. Because both tests read the
            ' same field and nothing assigns it in between, the line is only added when imageCount
            ' was actually read.
            Dim addImageCount As Boolean = Me._deviceName.Equals(ResourceStrings.GetString(82379918))
            If addImageCount Then _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82379870) & imageCount)

            ' Runs after the counter lines are built and before the supplies are read. It receives
            ' readDate and location, so its output shares the time stamp of the counter lines.
            LexmarkGetCounters_sheets(ipAddress, model, community, Me._deviceName, Me._deviceSerial, readDate, location)

            description = String.Empty : life = String.Empty : lifeRemain = String.Empty : remaining = 0 : totalCapacity = 0 : supplyType = String.Empty : supplyColor = String.Empty
            Try
                ' Each supply block resets every working variable first, so a value from the
                ' previous supply cannot reach this supply's detail line or save call when a query
                ' here throws partway through.
                description = String.Empty : life = String.Empty : lifeRemain = String.Empty : remaining = 0 : totalCapacity = 0 : supplyType = String.Empty : supplyColor = String.Empty
                ' The supply type and colour are set before any query. If a later step throws, the
                ' Catch message still names the supply that failed instead of empty text.
                supplyType = _dh.Image_Unit : supplyColor = _dh.Color_Black
                description = QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82436107))
                life = QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82436577))
                lifeRemain = QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82440610))
                ' Capacity and remaining amount are read as text and converted with CInt.
                ' Non-numeric text throws an InvalidCastException, which the block's Catch logs,
                ' and this supply then gets neither a detail line nor a save.
                totalCapacity = CInt(QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82436551)))
                remaining = CInt(QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82436508)))
                ' The integer "/" gives a Double, so the percentage keeps its fraction until CInt
                ' rounds it. For example, 3500 of 10000 gives 35. CInt rounds halves to even, so
                ' 25 of 1000 is 2.5 and becomes 2. A capacity of 0 gives infinity or NaN, CInt
                ' throws OverflowException, and the Catch logs it.
                imageUnitPercent = CInt(remaining / totalCapacity * 100)
                ' A detail line has eleven fields joined by the same separator: name, serial,
                ' fileStamp, location, total counter, description, life, remaining life, supply
                ' type, percentage and colour. Every supply block builds the same field order,
                ' which anything reading _detailLines relies on.
                _detailLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & fileStamp & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82438990) & totalCounter & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82438990) & life & ResourceStrings.GetString(82438990) & lifeRemain & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & imageUnitPercent & ResourceStrings.GetString(82438990) & supplyColor)
                ' The detail line is added before the reading is saved. If SaveSupplyLevel
                ' throws, the detail line is kept even though the save failed.
                SaveSupplyLevel(Me._deviceName, Me._deviceSerial, fileStamp, serialNumber, firmware, location, supplyType, supplyColor, description, totalCounter, life, imageUnitPercent)
            Catch ex As Exception
                ' The log entry carries the IP address, the supply type and colour set at the top
                ' of the block, and the exception message. The Catch swallows the error, so the
                ' next supply block still runs.
                _logger.TraceLog(ResourceStrings.GetString(82381862) & ipAddress, ResourceStrings.GetString(82381838) & supplyType & ResourceStrings.GetString(82412121) & supplyColor & ResourceStrings.GetString(82415561) & ex.Message)
            End Try

            Try
                ' This block follows the same pattern as the first one but with its own set of
                ' keys. Only the supply type, colour, keys and the percentage variable differ from
                ' block to block.
                description = String.Empty : life = String.Empty : lifeRemain = String.Empty : remaining = 0 : totalCapacity = 0 : supplyType = String.Empty : supplyColor = String.Empty
                supplyType = _dh.Toner : supplyColor = _dh.Color_Black
                description = QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82436469))
                life = QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82436427))
                lifeRemain = QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82440568))
                totalCapacity = CInt(QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82436385)))
                remaining = CInt(QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82436358)))
                blackTonerPercent = CInt(remaining / totalCapacity * 100)
                _detailLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & fileStamp & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82438990) & totalCounter & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82438990) & life & ResourceStrings.GetString(82438990) & lifeRemain & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & blackTonerPercent & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(Me._deviceName, Me._deviceSerial, fileStamp, serialNumber, firmware, location, supplyType, supplyColor, description, totalCounter, life, blackTonerPercent)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82381862) & ipAddress, ResourceStrings.GetString(82381838) & supplyType & ResourceStrings.GetString(82412121) & supplyColor & ResourceStrings.GetString(82415561) & ex.Message)
            End Try

            Try
                description = String.Empty : life = String.Empty : lifeRemain = String.Empty : remaining = 0 : totalCapacity = 0 : supplyType = String.Empty : supplyColor = String.Empty
                supplyType = _dh.ColorImagingKit : supplyColor = _dh.Color_Na
                description = QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82436831))
                life = QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82436789))
                lifeRemain = QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82440542))
                totalCapacity = CInt(QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82436747)))
                remaining = CInt(QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82436704)))
                imagingKitPercent = CInt(remaining / totalCapacity * 100)
                _detailLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & fileStamp & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82438990) & totalCounter & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82438990) & life & ResourceStrings.GetString(82438990) & lifeRemain & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & imagingKitPercent & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(Me._deviceName, Me._deviceSerial, fileStamp, serialNumber, firmware, location, supplyType, supplyColor, description, totalCounter, life, imagingKitPercent)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82381862) & ipAddress, ResourceStrings.GetString(82381838) & supplyType & ResourceStrings.GetString(82412121) & supplyColor & ResourceStrings.GetString(82415561) & ex.Message)
            End Try

            Try
                description = String.Empty : life = String.Empty : lifeRemain = String.Empty : remaining = 0 : totalCapacity = 0 : supplyType = String.Empty : supplyColor = String.Empty
                supplyType = _dh.Toner : supplyColor = _dh.Color_Cyan
                description = QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82436665))
                life = QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82436639))
                lifeRemain = QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82440500))
                totalCapacity = CInt(QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82437109)))
                remaining = CInt(QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82437066)))
                cyanTonerPercent = CInt(remaining / totalCapacity * 100)
                ' Here the colour column uses _dh.Color_Cyan directly rather than supplyColor. The
                ' two hold the same value because supplyColor was set from _dh.Color_Cyan at the
                ' top of this block.
                _detailLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & fileStamp & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82438990) & totalCounter & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82438990) & life & ResourceStrings.GetString(82438990) & lifeRemain & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & cyanTonerPercent & ResourceStrings.GetString(82438990) & _dh.Color_Cyan)
                SaveSupplyLevel(Me._deviceName, Me._deviceSerial, fileStamp, serialNumber, firmware, location, supplyType, supplyColor, description, totalCounter, life, cyanTonerPercent)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82381862) & ipAddress, ResourceStrings.GetString(82381838) & supplyType & ResourceStrings.GetString(82412121) & supplyColor & ResourceStrings.GetString(82415561) & ex.Message)
            End Try

            Try
                description = String.Empty : life = String.Empty : lifeRemain = String.Empty : remaining = 0 : totalCapacity = 0 : supplyType = String.Empty : supplyColor = String.Empty
                supplyType = _dh.Fuser : supplyColor = _dh.Color_Na
                description = QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82440458))
                life = QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82442796))
                lifeRemain = QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82440928))
                totalCapacity = CInt(QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82440902)))
                remaining = CInt(QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82440863)))
                ' The same rounding and zero-capacity behaviour as the image-unit block applies.
                ' The fuser percentage is only stored in fuserPercent and the detail line; it does
                ' not affect the fuserType label sent to the inventory report.
                fuserPercent = CInt(remaining / totalCapacity * 100)
                _detailLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & fileStamp & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82438990) & totalCounter & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82438990) & life & ResourceStrings.GetString(82438990) & lifeRemain & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & fuserPercent & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(Me._deviceName, Me._deviceSerial, fileStamp, serialNumber, firmware, location, supplyType, supplyColor, description, totalCounter, life, fuserPercent)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82381862) & ipAddress, ResourceStrings.GetString(82381838) & supplyType & ResourceStrings.GetString(82412121) & supplyColor & ResourceStrings.GetString(82415561) & ex.Message)
            End Try

            Try
                description = String.Empty : life = String.Empty : lifeRemain = String.Empty : remaining = 0 : totalCapacity = 0 : supplyType = String.Empty : supplyColor = String.Empty
                supplyType = _dh.TransferModule : supplyColor = _dh.Color_Na
                description = QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82440820))
                life = QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82443160))
                lifeRemain = QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82440778))
                totalCapacity = CInt(QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82440736)))
                remaining = CInt(QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82441209)))
                transferPercent = CInt(remaining / totalCapacity * 100)
                _detailLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & fileStamp & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82438990) & totalCounter & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82438990) & life & ResourceStrings.GetString(82438990) & lifeRemain & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & transferPercent & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(Me._deviceName, Me._deviceSerial, fileStamp, serialNumber, firmware, location, supplyType, supplyColor, description, totalCounter, life, transferPercent)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82381862) & ipAddress, ResourceStrings.GetString(82381838) & supplyType & ResourceStrings.GetString(82412121) & supplyColor & ResourceStrings.GetString(82415561) & ex.Message)
            End Try

            Try
                description = String.Empty : life = String.Empty : lifeRemain = String.Empty : remaining = 0 : totalCapacity = 0 : supplyType = String.Empty : supplyColor = String.Empty
                supplyType = _dh.Toner : supplyColor = _dh.Color_Magenta
                description = QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82441182))
                life = QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82443028))
                lifeRemain = QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82441140))
                totalCapacity = CInt(QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82441098)))
                remaining = CInt(QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82441059)))
                magentaTonerPercent = CInt(remaining / totalCapacity * 100)
                _detailLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & fileStamp & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82438990) & totalCounter & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82438990) & life & ResourceStrings.GetString(82438990) & lifeRemain & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & magentaTonerPercent & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(Me._deviceName, Me._deviceSerial, fileStamp, serialNumber, firmware, location, supplyType, supplyColor, description, totalCounter, life, magentaTonerPercent)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82381862) & ipAddress, ResourceStrings.GetString(82381838) & supplyType & ResourceStrings.GetString(82412121) & supplyColor & ResourceStrings.GetString(82415561) & ex.Message)
            End Try

            Try
                description = String.Empty : life = String.Empty : lifeRemain = String.Empty : remaining = 0 : totalCapacity = 0 : supplyType = String.Empty : supplyColor = String.Empty
                supplyType = _dh.Waste_Toner : supplyColor = _dh.Color_Na
                description = QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82441016))
                life = QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82443392))
                lifeRemain = QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82440990))
                totalCapacity = CInt(QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82441460)))
                remaining = CInt(QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82441421)))
                ' For the waste-toner supply the same formula is used, remaining divided by
                ' capacity. For example, 800 of 1000 gives 80.
                wasteTonerPercent = CInt(remaining / totalCapacity * 100)
                _detailLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & fileStamp & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82438990) & totalCounter & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82438990) & life & ResourceStrings.GetString(82438990) & lifeRemain & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & wasteTonerPercent & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(Me._deviceName, Me._deviceSerial, fileStamp, serialNumber, firmware, location, supplyType, supplyColor, description, totalCounter, life, wasteTonerPercent)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82381862) & ipAddress, ResourceStrings.GetString(82381838) & supplyType & ResourceStrings.GetString(82412121) & supplyColor & ResourceStrings.GetString(82415561) & ex.Message)
            End Try

            Try
                description = String.Empty : life = String.Empty : lifeRemain = String.Empty : remaining = 0 : totalCapacity = 0 : supplyType = String.Empty : supplyColor = String.Empty
                supplyType = _dh.Toner : supplyColor = _dh.Color_Yellow
                description = QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82441378))
                life = QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82443772))
                lifeRemain = QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82441336))
                totalCapacity = CInt(QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82441310)))
                remaining = CInt(QueryValueText(ipAddress, community, model, ResourceStrings.GetString(82441271)))
                yellowTonerPercent = CInt(remaining / totalCapacity * 100)
                _detailLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & fileStamp & ResourceStrings.GetString(82438990) & location & ResourceStrings.GetString(82438990) & totalCounter & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82438990) & life & ResourceStrings.GetString(82438990) & lifeRemain & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & yellowTonerPercent & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(Me._deviceName, Me._deviceSerial, fileStamp, serialNumber, firmware, location, supplyType, supplyColor, description, totalCounter, life, yellowTonerPercent)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82381862) & ipAddress, ResourceStrings.GetString(82381838) & supplyType & ResourceStrings.GetString(82412121) & supplyColor & ResourceStrings.GetString(82415561) & ex.Message)
            End Try

            ' The XML write and the device report share one Try. If WriteXMLData throws,
            ' SaveInventoryReport is skipped, but the alerts and events below are still read.
            Try
                ' The XML write receives readDate rather than fileStamp, so it matches the time
                ' stamp of the counter lines and the inventory report.
                WriteXMLData(ipAddress, community, model, firmware, serialNumber, location, readDate)
                ' printerStatus and printerState were set to String.Empty at the start and are not
                ' changed afterwards, so the report always receives empty text for them.
                SaveInventoryReport(Me._deviceName, Me._deviceSerial, readDate, firmware, serialNumber, location, duplex, interfaceName, fuserType, printerStatus, printerState, ipAddress, deviceName, unknownValue, modelLabel)
            Catch ex As Exception
                ' The error block is framed by the same marker string before and after. The
                ' time-stamped lines use the readDate format, but they take a fresh DateTime.Now.
                ' All four lines are added to _errorLog before GravaLogError is called.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' These two reads run after the reports, whether or not the report Try failed. They
            ' are only skipped when an exception escapes earlier in the method.
            Alertas = GetDeviceAlerts(ipAddress, community, model)
            ' The event reader gets the location, name, serial and total counter already read
            ' above, so it does not query them again here.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, model, location, _deviceName, _deviceSerial, totalCounter)
        Catch snmpEx As SnmpException
            ' Any SnmpException raised inside a supply block is caught by that block's own Catch,
            ' which handles every Exception, so it is logged there instead. Only SNMP failures in
            ' the header reads, the counter reads, the sheet-counter helper or the alert and event
            ' reads end up here. The IP address and message are written as separate time-stamped
            ' lines, and GravaLogError runs after them.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82437835))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub
End Class
