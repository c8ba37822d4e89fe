' Each routine reads one printer over SNMP and turns the replies into report and inventory data.
' It queries identity values through QueryValueText: version, serial number, location, model,
' fonts and network tag. It then reads a page total, a status value and per-supply data through
' QueryCountedSupply or QueryTonerLevels, collects alerts and events, and passes the results to
' WriteXMLData and SaveInventoryReport. The routines share class state: _reportLines receives one
' delimited line per counter, prefixed with _deviceName and _deviceSerial; Alertas and Eventos
' hold alert results; _errorLog gathers framed message blocks that GravaLogError writes out. The
' mono and color routines clear the report lists before querying, while ReadCounterAndSupplyInfo
' appends to whatever the lists already hold.
Imports Printers.EngTypeSubType
Imports System.Data.OleDb
Imports SnmpSharpNet
Imports System.Text
Imports System.Net.Sockets
Imports TorneRo.Resources.Library.Metodos

Partial Public Class GetData

    ''' <summary>
    ''' Reads a mono device: a fixed working mode from resources, one total counter and two toner
    ''' entries (black and no-color). An SnmpException anywhere in the outer Try skips every
    ''' remaining step and is only traced, not added to _errorLog. Any other exception outside the
    ''' inner Try, such as a failed CInt, propagates to the caller.
    ''' </summary>
    Private Sub ReadMonoTonerInfo(ByVal IP_ADDRESS As String, ByVal PName As String, ByVal Community As String, ByVal AutoScan As Boolean)

        'Initialising variables
        Try
            _logger.TraceLog(ResourceStrings.GetString(82350063), ResourceStrings.GetString(82379739))
            ' The lists are cleared before any query runs, so lines from a previously read device
            ' do not carry into this device's report even if a later query fails.
            DeviceHomolog = String.Empty
            _reportLines.Clear()
            _detailLines.Clear()

            'Getting basic Data Network Tag and Version
            _logger.TraceLog(ResourceStrings.GetString(82350063), ResourceStrings.GetString(82379712))
            Dim Device_SerialNumber As String
            Dim Device_TotalImp As Integer
            Dim Device_Status As String
            Dim Device_CurrentWorkingMode As String = ResourceStrings.GetString(82349226)
            Dim Device_Version As String = QueryValueText(IP_ADDRESS, PName, Community, ResourceStrings.GetString(82348810))
            Device_SerialNumber = QueryValueText(IP_ADDRESS, PName, Community, ResourceStrings.GetString(82390088))
            Dim TimeStamp As String
            Dim GeneratedTime As String
            Dim Device_Location As String = QueryValueText(IP_ADDRESS, PName, Community, ResourceStrings.GetString(82439233))
            Dim Device_Model As String = QueryValueText(IP_ADDRESS, PName, Community, ResourceStrings.GetString(82442456))
            ' A resource-defined substring is removed from the raw reply before HexToString
            ' converts it. The network tag on the next line gets the same treatment.
            Dim Device_Fonts As String = HexToString(QueryValueText(IP_ADDRESS, PName, Community, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Device_NetworkTag As String = HexToString(QueryValueText(IP_ADDRESS, PName, Community, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Commas are turned into semicolons first so a single split handles both separators,
            ' e.g. "a,b;c" becomes {"a","b","c"}.
            Dim Device_Options As String() = QueryValueText(IP_ADDRESS, PName, Community, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(New Char() {";"c})
            ' This routine does not query an internal version, so SaveInventoryReport receives an
            ' empty string here.
            Dim Device_VersionInt As String = String.Empty

            'Get All Data associated with Devices
            TimeStamp = Format(Date.Now, ResourceStrings.GetString(82439080))
            ' TimeStamp and GeneratedTime come from two separate Date.Now calls with different
            ' formats. TimeStamp goes into report lines, the XML and the inventory; GeneratedTime
            ' goes only to the supply queries.
            GeneratedTime = Format(Date.Now, ResourceStrings.GetString(82413824))
            Dim Device_Type As String = ResourceStrings.GetString(82443000)
            Dim Device_Family As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82350063), ResourceStrings.GetString(82379703))
            ' CInt on the text reply throws on empty or non-numeric text, and on values beyond the
            ' Integer range; neither case is caught by the outer SnmpException handler. A reply
            ' such as "12.5" is rounded to even, giving 12.
            Device_TotalImp = CInt(QueryValueText(IP_ADDRESS, PName, Community, ResourceStrings.GetString(82348388)))

            ' Line layout: device name, device serial, timestamp and the queried serial, joined by
            ' the same resource separator, followed by a second resource string and the total.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & TimeStamp & ResourceStrings.GetString(82438990) & Device_SerialNumber & ResourceStrings.GetString(82436922) & Device_TotalImp)

            'Get Status Current Working Mode and Error code if exists
            _logger.TraceLog(ResourceStrings.GetString(82429577), ResourceStrings.GetString(82379679))
            Device_Status = QueryValueText(IP_ADDRESS, PName, Community, ResourceStrings.GetString(82442432))

            Select Case Device_Status
                Case ResourceStrings.GetString(82437027)

                Case ResourceStrings.GetString(82437019)

                Case ResourceStrings.GetString(82437011)

                Case ResourceStrings.GetString(82437003)

                Case ResourceStrings.GetString(82436995)

            End Select

            _logger.TraceLog(ResourceStrings.GetString(82429577), ResourceStrings.GetString(82379655))
            ' Device_TotalImp is passed for both counter arguments. The three resource strings
            ' vary per call, and the _dh values tag each entry as toner with its color.
            QueryCountedSupply(IP_ADDRESS, PName, Community, GeneratedTime, Device_TotalImp, Device_TotalImp, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, Device_Version, Device_CurrentWorkingMode, _deviceSerial, Device_SerialNumber)
            QueryCountedSupply(IP_ADDRESS, PName, Community, GeneratedTime, Device_TotalImp, Device_TotalImp, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82443468), _dh.Toner, _dh.Color_Na, Device_Version, Device_CurrentWorkingMode, _deviceSerial, Device_SerialNumber)

            ' Alertas comes from this class's GetDeviceAlerts. Eventos comes from _deviceEvents,
            ' which also receives the serials, the device name and the total. Both run before the
            ' save step.
            Alertas = GetDeviceAlerts(IP_ADDRESS, PName, Community)
            Eventos = _deviceEvents.GetDeviceAlerts(IP_ADDRESS, PName, Community, Device_SerialNumber, _deviceName, _deviceSerial, Device_TotalImp)

            ' If WriteXMLData throws, SaveInventoryReport is skipped. The failure is logged as a
            ' block framed by the same resource line at start and end, GravaLogError flushes it,
            ' and the routine returns normally.
            Try
                WriteXMLData(IP_ADDRESS, PName, Community, Device_CurrentWorkingMode, Device_Version, Device_SerialNumber, TimeStamp)

                ' Commas in fonts, network tag and location are replaced with '#' before saving,
                ' e.g. "Arial,Courier" becomes "Arial#Courier". Model and version pass through
                ' unchanged, and the error text argument is empty.
                SaveInventoryReport(_deviceName, _deviceSerial, TimeStamp, Device_CurrentWorkingMode, Device_Version, Device_SerialNumber, Device_VersionInt, Device_Model, String.Empty, Device_Fonts.Replace(","c, "#"c), Device_NetworkTag.Replace(","c, "#"c), IP_ADDRESS, Device_Location.Replace(","c, "#"c), Device_Type, Device_Family)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' Only the exception message reaches the trace log; _errorLog is untouched, so nothing
            ' is written by GravaLogError for SNMP failures here.
            _logger.TraceLog(ResourceStrings.GetString(82431553), ResourceStrings.GetString(82379631) & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Follows the same sequence as ReadMonoTonerInfo but uses a different working-mode resource, a
    ''' different key for the total counter, and four toner entries tagged cyan, magenta, yellow and
    ''' black.
    ''' </summary>
    Private Sub ReadColorTonerInfo(ByVal IP_ADDRESS As String, ByVal PName As String, ByVal Community As String, ByVal AutoScan As Boolean)

        'Initialising variables
        Try
            _logger.TraceLog(ResourceStrings.GetString(82429577), ResourceStrings.GetString(82379739))
            DeviceHomolog = String.Empty
            _reportLines.Clear()
            _detailLines.Clear()

            'Getting basic Data Network Tag and Version
            _logger.TraceLog(ResourceStrings.GetString(82429577), ResourceStrings.GetString(82379712))
            Dim Device_TotalImp As Integer
            Dim Device_SerialNumber As String
            ' This working-mode resource differs from the mono routine's and matches the one
            ' ReadCounterAndSupplyInfo uses.
            Dim Device_CurrentWorkingMode As String = ResourceStrings.GetString(82408263)
            Dim Device_Version As String = QueryValueText(IP_ADDRESS, PName, Community, ResourceStrings.GetString(82348810))
            Device_SerialNumber = QueryValueText(IP_ADDRESS, PName, Community, ResourceStrings.GetString(82390088))
            Dim Device_Status As String
            Dim GeneratedTime As String
            Dim TimeStamp As String
            Dim Device_Location As String = QueryValueText(IP_ADDRESS, PName, Community, ResourceStrings.GetString(82439233))
            Dim Device_Model As String = QueryValueText(IP_ADDRESS, PName, Community, ResourceStrings.GetString(82442456))
            ' As in the mono routine, a resource substring is stripped before hex conversion of
            ' fonts and network tag.
            Dim Device_Fonts As String = HexToString(QueryValueText(IP_ADDRESS, PName, Community, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Device_NetworkTag As String = HexToString(QueryValueText(IP_ADDRESS, PName, Community, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Device_Options As String() = QueryValueText(IP_ADDRESS, PName, Community, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(New Char() {";"c})
            Dim Device_VersionInt As String = String.Empty

            'Get All Data associated with Devices
            TimeStamp = Format(Date.Now, ResourceStrings.GetString(82439080))
            ' The two timestamps come from separate Date.Now calls, so they can differ if the
            ' clock crosses a boundary between them.
            GeneratedTime = Format(Date.Now, ResourceStrings.GetString(82413824))
            Dim Device_Type As String = ResourceStrings.GetString(82443000)
            Dim Device_Family As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82429577), ResourceStrings.GetString(82379703))
            ' The total is read with a different key than the mono routine, with the same CInt
            ' behavior: empty, non-numeric or out-of-range text throws outside the SnmpException
            ' handler.
            Device_TotalImp = CInt(QueryValueText(IP_ADDRESS, PName, Community, ResourceStrings.GetString(82348522)))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & TimeStamp & ResourceStrings.GetString(82438990) & Device_SerialNumber & ResourceStrings.GetString(82436922) & Device_TotalImp)

            'Get Status Current Working Mode and Error code if exists
            _logger.TraceLog(ResourceStrings.GetString(82429577), ResourceStrings.GetString(82379679))
            Device_Status = QueryValueText(IP_ADDRESS, PName, Community, ResourceStrings.GetString(82442432))

            Select Case Device_Status
                Case ResourceStrings.GetString(82437027)

                Case ResourceStrings.GetString(82437019)

                Case ResourceStrings.GetString(82437011)

                Case ResourceStrings.GetString(82437003)

                Case ResourceStrings.GetString(82436995)

            End Select

            _logger.TraceLog(ResourceStrings.GetString(82429577), ResourceStrings.GetString(82379655))
            ' The cyan call reuses the first two resource strings of the mono black call, and the
            ' yellow call reuses those of the mono no-color call. Only the third string and the
            ' color tag tell them apart.
            QueryCountedSupply(IP_ADDRESS, PName, Community, GeneratedTime, Device_TotalImp, Device_TotalImp, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82443236), _dh.Toner, _dh.Color_Cyan, Device_Version, Device_CurrentWorkingMode, _deviceSerial, Device_SerialNumber)
            QueryCountedSupply(IP_ADDRESS, PName, Community, GeneratedTime, Device_TotalImp, Device_TotalImp, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82443088), _dh.Toner, _dh.Color_Magenta, Device_Version, Device_CurrentWorkingMode, _deviceSerial, Device_SerialNumber)
            QueryCountedSupply(IP_ADDRESS, PName, Community, GeneratedTime, Device_TotalImp, Device_TotalImp, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82443468), _dh.Toner, _dh.Color_Yellow, Device_Version, Device_CurrentWorkingMode, _deviceSerial, Device_SerialNumber)
            QueryCountedSupply(IP_ADDRESS, PName, Community, GeneratedTime, Device_TotalImp, Device_TotalImp, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82443320), _dh.Toner, _dh.Color_Black, Device_Version, Device_CurrentWorkingMode, _deviceSerial, Device_SerialNumber)

            ' Alerts and events are collected before saving, as in the mono routine.
            Alertas = GetDeviceAlerts(IP_ADDRESS, PName, Community)
            Eventos = _deviceEvents.GetDeviceAlerts(IP_ADDRESS, PName, Community, Device_SerialNumber, _deviceName, _deviceSerial, Device_TotalImp)

            ' A save failure is logged and flushed without stopping the routine; an XML failure
            ' skips the inventory save.
            Try
                WriteXMLData(IP_ADDRESS, PName, Community, Device_CurrentWorkingMode, Device_Version, Device_SerialNumber, TimeStamp)

                ' The same comma-to-'#' replacement is applied to fonts, network tag and location.
                SaveInventoryReport(_deviceName, _deviceSerial, TimeStamp, Device_CurrentWorkingMode, Device_Version, Device_SerialNumber, Device_VersionInt, Device_Model, String.Empty, Device_Fonts.Replace(","c, "#"c), Device_NetworkTag.Replace(","c, "#"c), IP_ADDRESS, Device_Location.Replace(","c, "#"c), Device_Type, Device_Family)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' Only traced, as in the mono routine.
            _logger.TraceLog(ResourceStrings.GetString(82431553), ResourceStrings.GetString(82379631) & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Reads a device mainly through integer counters. It does not clear _reportLines, _detailLines
    ''' or DeviceHomolog, so its lines are appended to existing content. It maps status to error
    ''' text, adds seven report lines and reads three supply entries (toner, image unit, maintenance
    ''' kit) through QueryTonerLevels. An SnmpException here is written to _errorLog with the IP
    ''' address instead of being traced.
    ''' </summary>
    Private Sub ReadCounterAndSupplyInfo(ByVal IP_ADDRESS As String, ByVal PName As String, ByVal Community As String, ByVal AutoScan As Boolean)

        Try
            Dim Device_SerialNumber As String
            Dim Device_TotalImp As Integer
            Dim TimeStamp As String
            Dim Device_ErrorText As String
            Dim Device_Version As String
            Dim Device_CurrentWorkingMode As String
            Dim Device_Status As String
            Dim GeneratedTime As String
            Dim Device_SubTotal As Integer
            ' Type and family come from different resources than in the other two routines.
            Dim Device_Type As String = ResourceStrings.GetString(82439336)
            Dim Device_Family As String = ResourceStrings.GetString(82439333)

            'Get All Data associated with Devices
            TimeStamp = Format(Date.Now, ResourceStrings.GetString(82439080))
            GeneratedTime = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' Version and location (below) are read with different keys than in the other
            ' routines.
            Device_Version = QueryValueText(IP_ADDRESS, PName, Community, ResourceStrings.GetString(82386066))
            Device_CurrentWorkingMode = ResourceStrings.GetString(82408263)
            Dim Device_Location As String = QueryValueText(IP_ADDRESS, PName, Community, ResourceStrings.GetString(82408655))
            Dim Device_Model As String = QueryValueText(IP_ADDRESS, PName, Community, ResourceStrings.GetString(82442456))
            Device_SerialNumber = QueryValueText(IP_ADDRESS, PName, Community, ResourceStrings.GetString(82390088))
            ' Network tag and fonts are kept raw here, with no substring removal, no HexToString
            ' and, at save time, no comma replacement.
            Dim Device_NetworkTag As String = QueryValueText(IP_ADDRESS, PName, Community, ResourceStrings.GetString(82436187))
            Dim Device_Fonts As String = QueryValueText(IP_ADDRESS, PName, Community, ResourceStrings.GetString(82436163))
            ' Only this routine queries an internal version; the other two pass an empty string.
            Dim Device_VersionInt As String = QueryValueText(IP_ADDRESS, PName, Community, ResourceStrings.GetString(82349264))
            ' Starting from an empty string means a status outside the five cases leaves no error
            ' text.
            Device_ErrorText = String.Empty

            'Get Status Current Working Mode and Error code if exists
            Device_Status = QueryValueText(IP_ADDRESS, PName, Community, ResourceStrings.GetString(82442432))

            ' Each of the five status values maps to its own error text. Any other reply,
            ' including an empty one, keeps Device_ErrorText empty.
            Select Case Device_Status
                Case ResourceStrings.GetString(82437027)
                    Device_ErrorText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Device_ErrorText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Device_ErrorText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Device_ErrorText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Device_ErrorText = ResourceStrings.GetString(82436943)
            End Select

            Device_TotalImp = 0
            Dim Device_Counter1 As Integer = QueryValueInt(IP_ADDRESS, PName, Community, ResourceStrings.GetString(82408471))
            Dim Device_Counter2 As Integer = QueryValueInt(IP_ADDRESS, PName, Community, ResourceStrings.GetString(82409131))
            Dim Device_Counter3 As Integer = QueryValueInt(IP_ADDRESS, PName, Community, ResourceStrings.GetString(82409325))
            ' The subtotal is the sum of two separately queried counters, added as Integer values.
            Device_SubTotal = QueryValueInt(IP_ADDRESS, PName, Community, ResourceStrings.GetString(82408933)) + QueryValueInt(IP_ADDRESS, PName, Community, ResourceStrings.GetString(82409375))
            Device_TotalImp = QueryValueInt(IP_ADDRESS, PName, Community, ResourceStrings.GetString(82408234))
            ' The remainder is the total minus the subtotal. For example, counters of 6000 and
            ' 1500 give a subtotal of 7500, and a total of 10000 leaves 2500. It goes negative if
            ' the two counters exceed the total.
            Dim Device_Remainder As Integer = Device_TotalImp - Device_SubTotal
            Dim Device_Counter4 As Integer = QueryValueInt(IP_ADDRESS, PName, Community, ResourceStrings.GetString(82348271))

            ' Seven lines share one prefix and differ only in their resource label and value, in
            ' this order: total, counter 1, counter 2, subtotal, remainder, counter 4, counter 3.
            ' Counter 4 comes before counter 3.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & TimeStamp & ResourceStrings.GetString(82438990) & Device_SerialNumber & ResourceStrings.GetString(82436922) & Device_TotalImp)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & TimeStamp & ResourceStrings.GetString(82438990) & Device_SerialNumber & ResourceStrings.GetString(82437526) & Device_Counter1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & TimeStamp & ResourceStrings.GetString(82438990) & Device_SerialNumber & ResourceStrings.GetString(82437538) & Device_Counter2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & TimeStamp & ResourceStrings.GetString(82438990) & Device_SerialNumber & ResourceStrings.GetString(82380239) & Device_SubTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & TimeStamp & ResourceStrings.GetString(82438990) & Device_SerialNumber & ResourceStrings.GetString(82379870) & Device_Remainder)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & TimeStamp & ResourceStrings.GetString(82438990) & Device_SerialNumber & ResourceStrings.GetString(82437499) & Device_Counter4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & TimeStamp & ResourceStrings.GetString(82438990) & Device_SerialNumber & ResourceStrings.GetString(82437485) & Device_Counter3)

            ' The entries are tagged toner/black, image unit/black and maintenance kit/no color.
            ' Each call receives the total for both counter arguments.
            QueryTonerLevels(IP_ADDRESS, PName, Community, GeneratedTime, Device_TotalImp, Device_TotalImp, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, Device_Version, Device_CurrentWorkingMode, _deviceSerial, Device_SerialNumber)
            QueryTonerLevels(IP_ADDRESS, PName, Community, GeneratedTime, Device_TotalImp, Device_TotalImp, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Image_Unit, _dh.Color_Black, Device_Version, Device_CurrentWorkingMode, _deviceSerial, Device_SerialNumber)
            QueryTonerLevels(IP_ADDRESS, PName, Community, GeneratedTime, Device_TotalImp, Device_TotalImp, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Maintenance_Kit, _dh.Color_Na, Device_Version, Device_CurrentWorkingMode, _deviceSerial, Device_SerialNumber)

            ' A failure in XML writing or saving is logged and flushed here, so the alert queries
            ' below still run.
            Try
                WriteXMLData(IP_ADDRESS, PName, Community, Device_CurrentWorkingMode, Device_Version, Device_SerialNumber, TimeStamp)

                ' Fonts, network tag and location are saved without comma replacement, and the
                ' mapped error text is passed along.
                SaveInventoryReport(_deviceName, _deviceSerial, TimeStamp, Device_CurrentWorkingMode, Device_Version, Device_SerialNumber, Device_VersionInt, Device_Model, Device_ErrorText, Device_Fonts, Device_NetworkTag, IP_ADDRESS, Device_Location, Device_Type, Device_Family)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Unlike the other two routines, alerts and events are gathered after the save step.
            Alertas = GetDeviceAlerts(IP_ADDRESS, PName, Community)
            Eventos = _deviceEvents.GetDeviceAlerts(IP_ADDRESS, PName, Community, Device_SerialNumber, _deviceName, _deviceSerial, Device_TotalImp)

        Catch ex As SnmpException
            ' The logged block records the IP address and the exception message between two
            ' framing lines. Report lines added before the failure stay in _reportLines.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392920))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP_ADDRESS)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try
    End Sub

End Class
