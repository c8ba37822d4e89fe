' Collects page counters, a scan total and supply status from one printer over SNMP, then hands
' the results to the class's reporting and storage helpers. The mono and color variants follow the
' same steps and differ mainly in which supply entries they poll. Each one clears the shared
' _reportLines and _detailLines lists and reads identity values and counters through
' QueryValueText and QueryValueInt. It then appends four counter lines, calls one more counter
' helper and calls PollSnmpDevice once per supply, before WriteXMLData, SaveInventoryReport and
' two alert reads. Both depend on class state set elsewhere: _deviceName and _deviceSerial
' identify the device, _dh supplies the supply-kind and color labels, and _errorLog collects
' failure entries before GravaLogError is called.
Imports System.Data.SqlClient
Imports SnmpSharpNet
Imports TorneRo.Resources.Library
Imports System.Text
Imports System.Net.Sockets
Imports System.Management
Imports System.Net.NetworkInformation

Partial Public Class GetData

#Region "Secondary method for getting all supply status for Printer Lexmark"

    ''' <summary>
    ''' Polls the mono supply set for the device at ip. It returns nothing; its results are the
    ''' entries left in _reportLines, the helper calls it makes and the values it assigns to Alertas
    ''' and Eventos. Only SnmpException is caught at this level, so any other exception raised
    ''' outside the inner block propagates to the caller.
    ''' </summary>
    Private Sub CollectMonoCounters(ByVal ip As String,
                               ByVal community As String,
                               ByVal snmpver As String)
        Try
            Dim printerUpTime As String
            Dim printedCounter As Integer
            Dim deviceId As String
            Dim copiedPagesMono As Integer
            Dim ColorMode As String
            Dim actualDateTime As String
            Dim CurrentTime As String
            Dim Color_adf_add As String
            Dim Output As String
            Dim i As Integer
            Dim ScanCounter As Integer

            ' errorText and Temp are fixed resource values, not device readings. Both are only
            ' passed through to SaveInventoryReport at the end.
            Dim errorText As String = ResourceStrings.GetString(82443000)
            Dim Temp As String = ResourceStrings.GetString(82439333)
            ' The two timestamps come from separate Date.Now reads with different format
            ' resources. CurrentTime goes into the report lines, the counter helper, WriteXMLData
            ' and SaveInventoryReport, while actualDateTime goes only to PollSnmpDevice. Because
            ' the reads are separate, the two values can fall on either side of a clock tick.
            CurrentTime = Format(Date.Now, ResourceStrings.GetString(82439080))
            actualDateTime = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Both shared lists are emptied at the start of each pass, so entries added below
            ' belong to this device. If an SnmpException ends the pass early, the lists hold only
            ' what was added before it.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Identity values are read as text, one query each. If any of these reads throws
            ' SnmpException, control jumps to the outer handler and nothing below runs, including
            ' the alert reads.
            deviceId = QueryValueText(ip, community, snmpver, ResourceStrings.GetString(82433742))
            printerUpTime = QueryValueText(ip, community, snmpver, ResourceStrings.GetString(82439309))
            ' serialNumber, contractNumber and printerModel are read from the device but go only
            ' to SaveInventoryReport. The report lines and helper calls identify the device by the
            ' _deviceSerial and _deviceName fields, which this method reads but never sets.
            Dim serialNumber As String = QueryValueText(ip, community, snmpver, ResourceStrings.GetString(82439279))
            Dim contractNumber As String = QueryValueText(ip, community, snmpver, ResourceStrings.GetString(82439233))
            Dim printerModel As String = QueryValueText(ip, community, snmpver, ResourceStrings.GetString(82442456))

            ' This method never assigns these two values, so SaveInventoryReport always receives empty strings
            ' for them.
            Dim counterLife As String = String.Empty
            Dim drumLife As String = String.Empty

            printedCounter = QueryValueInt(ip, community, snmpver, ResourceStrings.GetString(82444192))
            copiedPagesMono = QueryValueInt(ip, community, snmpver, ResourceStrings.GetString(82440652))
            ' The color count is derived, not read: it is the total minus the mono count. For
            ' example, a total of 1200 and a mono count of 1000 give 200. If the mono count
            ' exceeds the total, the result is negative and is written as it stands.
            Dim copiedPagesColor As Integer = printedCounter - copiedPagesMono

            ' Sums numbered counter entries by appending the index 1, 2, 3 and so on to one base
            ' identifier. The walk stops at the first reply that CInt cannot convert, or after
            ' index 150. For example, replies of 10 and 5 for indexes 1 and 2 and a non-numeric
            ' reply for 3 give ScanCounter = 15 after three queries.
            ScanCounter = 0
            i = 1
            Do

                Dim FeederCounter As String
                ' Only the conversion below is guarded. The query itself sits outside the inner
                ' Try, so an exception it raises does not end the walk quietly; it goes to the
                ' outer handler or to the caller.
                FeederCounter = QueryValueText(ip, community, snmpver, ResourceStrings.GetString(82440447) & i)
                Try
                    ' A conversion failure, such as an empty reply or a number beyond Integer
                    ' range, ends the loop and keeps the sum gathered so far.
                    ScanCounter = ScanCounter + CInt(FeederCounter)
                Catch x As Exception
                    Exit Do
                End Try
                i = i + 1
            Loop Until i > 150
            ' If the reply matches none of the cases, this value stays empty, and SaveInventoryReport receives
            ' an empty string.
            Color_adf_add = String.Empty
            Output = QueryValueText(ip, community, snmpver, ResourceStrings.GetString(82442432))
            ' The reply is compared with five resource values in order, and the first match sets
            ' the Color_adf_add value that is later passed to SaveInventoryReport.
            Select Case Output
                Case ResourceStrings.GetString(82437027) : Color_adf_add = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019) : Color_adf_add = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011) : Color_adf_add = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003) : Color_adf_add = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995) : Color_adf_add = ResourceStrings.GetString(82436943)
            End Select

            ' ColorMode is the same fixed resource value in both methods and is not read from the
            ' device.
            ColorMode = ResourceStrings.GetString(82439669)
            ' Each of the four counter lines is built from the device name, serial, time and
            ' uptime, joined by one separator resource, followed by a label resource and the
            ' number. The lines are added in this order: total, color, mono, then the scan sum.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CurrentTime & ResourceStrings.GetString(82438990) & printerUpTime & ResourceStrings.GetString(82436922) & CStr(printedCounter)) 'EPM
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CurrentTime & ResourceStrings.GetString(82438990) & printerUpTime & ResourceStrings.GetString(82443894) & CStr(copiedPagesColor)) 'parcial color
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CurrentTime & ResourceStrings.GetString(82438990) & printerUpTime & ResourceStrings.GetString(82443870) & CStr(copiedPagesMono)) 'parcial black
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CurrentTime & ResourceStrings.GetString(82438990) & printerUpTime & ResourceStrings.GetString(82437485) & CStr(ScanCounter))

            ' This call receives the same name, serial, time and uptime that prefix the lines
            ' above. Its argument list puts snmpver before community, unlike the other calls in
            ' this method.
            LexmarkGetCounters_sheets(ip, snmpver, community, _deviceName, _deviceSerial, CurrentTime, printerUpTime)

            ' Each PollSnmpDevice call pairs four resource values with a supply kind and a color
            ' from _dh, and all calls share the same actualDateTime, counters, deviceId,
            ' ColorMode, serial and uptime. This method makes ten such calls. Several of the same
            ' resource keys are paired with different _dh kinds in CollectColorCounters, so
            ' changing one of those resources affects both methods.
            PollSnmpDevice(ip, community, snmpver, actualDateTime, printedCounter, copiedPagesMono, ResourceStrings.GetString(82436107), ResourceStrings.GetString(82436551), ResourceStrings.GetString(82436508), ResourceStrings.GetString(82436577), _dh.ADF_Maintenance_Kit, _dh.Color_Na, _
                            deviceId, ColorMode, _deviceSerial, printerUpTime)
            PollSnmpDevice(ip, community, snmpver, actualDateTime, printedCounter, copiedPagesMono, ResourceStrings.GetString(82436469), ResourceStrings.GetString(82436385), ResourceStrings.GetString(82436358), ResourceStrings.GetString(82436427), _dh.Imaging_Kit, _dh.Color_Black, _
                                     deviceId, ColorMode, _deviceSerial, printerUpTime)
            PollSnmpDevice(ip, community, snmpver, actualDateTime, printedCounter, copiedPagesMono, ResourceStrings.GetString(82436831), ResourceStrings.GetString(82436747), ResourceStrings.GetString(82436704), ResourceStrings.GetString(82436789), _dh.Toner, _dh.Color_Black, _
                                deviceId, ColorMode, _deviceSerial, printerUpTime)
            PollSnmpDevice(ip, community, snmpver, actualDateTime, printedCounter, copiedPagesMono, ResourceStrings.GetString(82436665), ResourceStrings.GetString(82437109), ResourceStrings.GetString(82437066), ResourceStrings.GetString(82436639), _dh.ColorImagingKit, _dh.Color_Na, deviceId, ColorMode, _deviceSerial, printerUpTime)
            PollSnmpDevice(ip, community, snmpver, actualDateTime, printedCounter, copiedPagesMono, ResourceStrings.GetString(82440458), ResourceStrings.GetString(82440902), ResourceStrings.GetString(82440863), ResourceStrings.GetString(82442796), _dh.Toner, _dh.Color_Cyan,
                        deviceId, ColorMode, _deviceSerial, printerUpTime)
            PollSnmpDevice(ip, community, snmpver, actualDateTime, printedCounter, copiedPagesMono, ResourceStrings.GetString(82440820), ResourceStrings.GetString(82440736), ResourceStrings.GetString(82441209), ResourceStrings.GetString(82443160), _dh.TransferModule, _dh.Color_Na,
                            deviceId, ColorMode, _deviceSerial, printerUpTime)
            PollSnmpDevice(ip, community, snmpver, actualDateTime, printedCounter, copiedPagesMono, ResourceStrings.GetString(82441182), ResourceStrings.GetString(82441098), ResourceStrings.GetString(82441059), ResourceStrings.GetString(82443028), _dh.Toner, _dh.Color_Magenta,
                            deviceId, ColorMode, _deviceSerial, printerUpTime)
            PollSnmpDevice(ip, community, snmpver, actualDateTime, printedCounter, copiedPagesMono, ResourceStrings.GetString(82441016), ResourceStrings.GetString(82441460), ResourceStrings.GetString(82441421), ResourceStrings.GetString(82443392), _dh.Maintenance_Kit, _dh.Color_Na,
                            deviceId, ColorMode, _deviceSerial, printerUpTime)
            PollSnmpDevice(ip, community, snmpver, actualDateTime, printedCounter, copiedPagesMono, ResourceStrings.GetString(82441378), ResourceStrings.GetString(82441310), ResourceStrings.GetString(82441271), ResourceStrings.GetString(82443772), _dh.Waste_Toner, _dh.Color_Na,
                            deviceId, ColorMode, _deviceSerial, printerUpTime)
            PollSnmpDevice(ip, community, snmpver, actualDateTime, printedCounter, copiedPagesMono, ResourceStrings.GetString(82441228), ResourceStrings.GetString(82441658), ResourceStrings.GetString(82441618), ResourceStrings.GetString(82443627), _dh.Toner, _dh.Color_Yellow,
                            deviceId, ColorMode, _deviceSerial, printerUpTime)
            ' XML output and the database write share one handler. If WriteXMLData throws, SaveInventoryReport
            ' is skipped for this pass. The failure is logged and execution continues, so the
            ' alerts below are still collected.
            Try
                WriteXMLData(ip, community, snmpver, ColorMode, deviceId, printerUpTime, CurrentTime)
                SaveInventoryReport(_deviceName, _deviceSerial, CurrentTime, ColorMode, deviceId, printerUpTime, serialNumber, printerModel, Color_adf_add, drumLife, counterLife, ip, contractNumber, errorText, Temp)
            Catch x As Exception
                ' This catch takes every Exception, so an SnmpException from WriteXMLData or
                ' SaveInventoryReport is logged here with this block's message. It never reaches
                ' the outer handler, which is the one that also logs the ip.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & x.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' The two alert reads are separate. This class's GetDeviceAlerts receives only the
            ' connection values, while the _deviceEvents object also gets the uptime, name, serial
            ' and total counter. If an SnmpException ends the pass earlier, neither is assigned
            ' and both keep the values from an earlier pass.
            Alertas = GetDeviceAlerts(ip, community, snmpver)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, snmpver, printerUpTime, _deviceName, _deviceSerial, printedCounter)
        Catch x As SnmpException
            ' The log block is written in this order: a separator entry, a timestamped message, a
            ' timestamped line with the ip, a timestamped line with the exception text and a
            ' closing separator, after which GravaLogError is called. The timestamps use the same
            ' format resource as CurrentTime but record the moment of failure.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82380427))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & x.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

#End Region

#Region "Secondary method for getting all supply status for Printer Lexmark"
    ''' <summary>
    ''' Polls one device with the color supply set. The flow is the same as CollectColorCounters'
    ''' counterpart CollectMonoCounters, but with four toners, four photoconductor drums and the
    ''' color maintenance items. Temp is taken from a different resource than in the mono method,
    ''' and it is passed to SaveInventoryReport.
    ''' </summary>
    Private Sub CollectColorCounters(ByVal ip As String,
                                 ByVal community As String,
                                 ByVal snmpver As String)
        Try
            Dim printerUpTime As String
            Dim printedCounter As Integer
            Dim deviceId As String
            Dim copiedPagesMono As Integer
            Dim ColorMode As String
            Dim actualDateTime As String
            Dim CurrentTime As String
            Dim Color_adf_add As String
            Dim Output As String
            Dim i As Integer
            Dim ScanCounter As Integer

            Dim errorText As String = ResourceStrings.GetString(82443000)
            ' From here to the end of the scan loop, this method repeats the mono variant step for
            ' step. The two copies share no code, so a change made in one is not seen by the
            ' other.
            Dim Temp As String = ResourceStrings.GetString(82437233)
            CurrentTime = Format(Date.Now, ResourceStrings.GetString(82439080))
            actualDateTime = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' The color variant clears the same lists as the mono one, so running one method after
            ' the other replaces the first method's lines instead of adding to them.
            _reportLines.Clear()
            _detailLines.Clear()

            deviceId = QueryValueText(ip, community, snmpver, ResourceStrings.GetString(82433742))
            printerUpTime = QueryValueText(ip, community, snmpver, ResourceStrings.GetString(82439309))
            Dim serialNumber As String = QueryValueText(ip, community, snmpver, ResourceStrings.GetString(82439279))
            Dim contractNumber As String = QueryValueText(ip, community, snmpver, ResourceStrings.GetString(82439233))
            Dim printerModel As String = QueryValueText(ip, community, snmpver, ResourceStrings.GetString(82442456))

            ' Neither value is assigned in this variant either. The drum readings below go through
            ' PollSnmpDevice, not into drumLife.
            Dim counterLife As String = String.Empty
            Dim drumLife As String = String.Empty

            printedCounter = QueryValueInt(ip, community, snmpver, ResourceStrings.GetString(82444192))
            copiedPagesMono = QueryValueInt(ip, community, snmpver, ResourceStrings.GetString(82440652))
            ' For example, a total of 500 and a mono count of 350 put 150 on the color counter
            ' line.
            Dim copiedPagesColor As Integer = printedCounter - copiedPagesMono

            ScanCounter = 0
            i = 1
            ' This is the same numbered scan-counter walk as in the mono method: indexes 1 to at
            ' most 150, stopping at the first reply CInt rejects and keeping the partial sum.
            Do

                Dim FeederCounter As String
                FeederCounter = QueryValueText(ip, community, snmpver, ResourceStrings.GetString(82440447) & i)
                Try
                    ScanCounter = ScanCounter + CInt(FeederCounter)
                Catch x As Exception
                    Exit Do
                End Try
                i = i + 1
            Loop Until i > 150
            Color_adf_add = String.Empty
            Output = QueryValueText(ip, community, snmpver, ResourceStrings.GetString(82442432))
            ' The five reply-to-value pairs and their resource keys are identical to those in the
            ' mono variant.
            Select Case Output
                Case ResourceStrings.GetString(82437027) : Color_adf_add = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019) : Color_adf_add = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011) : Color_adf_add = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003) : Color_adf_add = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995) : Color_adf_add = ResourceStrings.GetString(82436943)
            End Select

            ColorMode = ResourceStrings.GetString(82439669)
            ' The four counter lines use the same labels and order as the mono variant, so lines
            ' from either method have the same shape.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CurrentTime & ResourceStrings.GetString(82438990) & printerUpTime & ResourceStrings.GetString(82436922) & CStr(printedCounter)) 'EPM
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CurrentTime & ResourceStrings.GetString(82438990) & printerUpTime & ResourceStrings.GetString(82443894) & CStr(copiedPagesColor)) 'parcial color
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CurrentTime & ResourceStrings.GetString(82438990) & printerUpTime & ResourceStrings.GetString(82443870) & CStr(copiedPagesMono)) 'parcial black
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & CurrentTime & ResourceStrings.GetString(82438990) & printerUpTime & ResourceStrings.GetString(82437485) & CStr(ScanCounter))
            LexmarkGetCounters_sheets(ip, snmpver, community, _deviceName, _deviceSerial, CurrentTime, printerUpTime)

            ' The fifteen PollSnmpDevice calls run with one toner entry per color first, then one
            ' drum entry per color, then items tagged _dh.Color_Na. The keys on this black toner
            ' call are the ones the mono variant pairs with cyan toner, so matching keys in the
            ' two methods do not mean matching supply labels.
            PollSnmpDevice(ip, community, snmpver, actualDateTime, printedCounter, copiedPagesMono, ResourceStrings.GetString(82440458), ResourceStrings.GetString(82440902), ResourceStrings.GetString(82440863), ResourceStrings.GetString(82442796), _dh.Toner, _dh.Color_Black,
                            deviceId, ColorMode, _deviceSerial, printerUpTime)
            PollSnmpDevice(ip, community, snmpver, actualDateTime, printedCounter, copiedPagesMono, ResourceStrings.GetString(82441182), ResourceStrings.GetString(82441098), ResourceStrings.GetString(82441059), ResourceStrings.GetString(82443028), _dh.Toner, _dh.Color_Cyan,
                            deviceId, ColorMode, _deviceSerial, printerUpTime)
            PollSnmpDevice(ip, community, snmpver, actualDateTime, printedCounter, copiedPagesMono, ResourceStrings.GetString(82441578), ResourceStrings.GetString(82441496), ResourceStrings.GetString(82441968), ResourceStrings.GetString(82443995), _dh.Toner, _dh.Color_Magenta,
                            deviceId, ColorMode, _deviceSerial, printerUpTime)
            PollSnmpDevice(ip, community, snmpver, actualDateTime, printedCounter, copiedPagesMono, ResourceStrings.GetString(82380921), ResourceStrings.GetString(82380812), ResourceStrings.GetString(82381284), ResourceStrings.GetString(82380894), _dh.Toner, _dh.Color_Yellow,
                            deviceId, ColorMode, _deviceSerial, printerUpTime)
            PollSnmpDevice(ip, community, snmpver, actualDateTime, printedCounter, copiedPagesMono, ResourceStrings.GetString(82436665), ResourceStrings.GetString(82437109), ResourceStrings.GetString(82437066), ResourceStrings.GetString(82436639), _dh.Drum_Photoconductor, _dh.Color_Black,
                            deviceId, ColorMode, _deviceSerial, printerUpTime)
            PollSnmpDevice(ip, community, snmpver, actualDateTime, printedCounter, copiedPagesMono, ResourceStrings.GetString(82440820), ResourceStrings.GetString(82440736), ResourceStrings.GetString(82441209), ResourceStrings.GetString(82443160), _dh.Drum_Photoconductor, _dh.Color_Cyan,
                            deviceId, ColorMode, _deviceSerial, printerUpTime)
            PollSnmpDevice(ip, community, snmpver, actualDateTime, printedCounter, copiedPagesMono, ResourceStrings.GetString(82441228), ResourceStrings.GetString(82441658), ResourceStrings.GetString(82441618), ResourceStrings.GetString(82443627), _dh.Drum_Photoconductor, _dh.Color_Magenta,
                             deviceId, ColorMode, _deviceSerial, printerUpTime)
            PollSnmpDevice(ip, community, snmpver, actualDateTime, printedCounter, copiedPagesMono, ResourceStrings.GetString(82442050), ResourceStrings.GetString(82381001), ResourceStrings.GetString(82380961), ResourceStrings.GetString(82442011), _dh.Drum_Photoconductor, _dh.Color_Yellow,
                             deviceId, ColorMode, _deviceSerial, printerUpTime)

            ' The remaining seven calls all carry _dh.Color_Na and reuse keys that the mono
            ' variant pairs with other supply kinds.
            PollSnmpDevice(ip, community, snmpver, actualDateTime, printedCounter, copiedPagesMono, ResourceStrings.GetString(82436107), ResourceStrings.GetString(82436551), ResourceStrings.GetString(82436508), ResourceStrings.GetString(82436577), _dh.Maintenance_Kit_240k, _dh.Color_Na,
                           deviceId, ColorMode, _deviceSerial, printerUpTime)
            PollSnmpDevice(ip, community, snmpver, actualDateTime, printedCounter, copiedPagesMono, ResourceStrings.GetString(82436469), ResourceStrings.GetString(82436385), ResourceStrings.GetString(82436358), ResourceStrings.GetString(82436427), _dh.Maintenance_Kit_480k, _dh.Color_Na,
                                                 deviceId, ColorMode, _deviceSerial, printerUpTime)
            PollSnmpDevice(ip, community, snmpver, actualDateTime, printedCounter, copiedPagesMono, ResourceStrings.GetString(82436831), ResourceStrings.GetString(82436747), ResourceStrings.GetString(82436704), ResourceStrings.GetString(82436789), _dh.ADF_Kit, _dh.Color_Na,
                            deviceId, ColorMode, _deviceSerial, printerUpTime)
            PollSnmpDevice(ip, community, snmpver, actualDateTime, printedCounter, copiedPagesMono, ResourceStrings.GetString(82441016), ResourceStrings.GetString(82441460), ResourceStrings.GetString(82441421), ResourceStrings.GetString(82443392), _dh.Developer_Kit, _dh.Color_Na,
                            deviceId, ColorMode, _deviceSerial, printerUpTime)
            PollSnmpDevice(ip, community, snmpver, actualDateTime, printedCounter, copiedPagesMono, ResourceStrings.GetString(82441378), ResourceStrings.GetString(82441310), ResourceStrings.GetString(82441271), ResourceStrings.GetString(82443772), _dh.Multipurpose_Feeder_Roller, _dh.Color_Na,
                            deviceId, ColorMode, _deviceSerial, printerUpTime)
            PollSnmpDevice(ip, community, snmpver, actualDateTime, printedCounter, copiedPagesMono, ResourceStrings.GetString(82441928), ResourceStrings.GetString(82441823), ResourceStrings.GetString(82441783), ResourceStrings.GetString(82441889), _dh.Second_Transfer_Roller, _dh.Color_Na,
                            deviceId, ColorMode, _deviceSerial, printerUpTime)
            PollSnmpDevice(ip, community, snmpver, actualDateTime, printedCounter, copiedPagesMono, ResourceStrings.GetString(82441743), ResourceStrings.GetString(82442130), ResourceStrings.GetString(82442090), ResourceStrings.GetString(82442212), _dh.Waste_Toner, _dh.Color_Na,
                            deviceId, ColorMode, _deviceSerial, printerUpTime)

            ' The catch below takes every exception, including SnmpException, so a failure here is
            ' logged with this block's message instead of the ip. The alert reads after the block
            ' still run.
            Try
                WriteXMLData(ip, community, snmpver, ColorMode, deviceId, printerUpTime, CurrentTime)
                SaveInventoryReport(_deviceName, _deviceSerial, CurrentTime, ColorMode, deviceId, printerUpTime, serialNumber, printerModel, Color_adf_add, drumLife, counterLife, ip, contractNumber, errorText, Temp)
            Catch x As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & x.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' Alertas and Eventos are overwritten on every pass that gets this far, so they
            ' describe the same device as the current _reportLines.
            Alertas = GetDeviceAlerts(ip, community, snmpver)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, snmpver, printerUpTime, _deviceName, _deviceSerial, printedCounter)
        Catch x As SnmpException
            ' This handler is reached only for an SnmpException raised outside the inner block,
            ' such as in the identity reads, counter reads, scan queries, supply polls or alert
            ' reads. Logging the ip makes the failing device identifiable in the error log.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82380427))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & x.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

#End Region

End Class
