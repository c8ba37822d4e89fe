' Polls one networked device over SNMP through the class's QueryValueText and QueryValueInt
' helpers and builds counter lines in the shared _reportLines list. It then passes the collected
' values to WriteXMLData and SaveInventoryReport. All three routines follow the same order: stamp
' a time, read and map a status, read counters and text fields, build report lines, collect alerts
' and events, then persist. ExportDeviceRecordsLegacy and ExportDeviceRecords run the same steps.
' ExportDeviceRecordsDelta reports a total, a partial count and their difference, and reads supply
' levels instead of printer status. Failures are appended to _errorLog and followed by a call to
' GravaLogError.
Imports SnmpSharpNet

Partial Public Class GetData

#Region " Variables "

#End Region

#Region " Device Records "

    ''' <summary>
    ''' Each call rebuilds _reportLines from scratch for the device at Ip, so a caller must use the
    ''' lines of one device before the next call. _deviceName and _deviceSerial are read here but
    ''' never set, so they must already hold this device's values, because they head every report
    ''' line.
    ''' </summary>
    Private Sub ExportDeviceRecordsLegacy(ByVal Ip As String, ByVal ComString As String, ByVal Model As String, ByVal Homolog As Boolean)

        Try
            ' DeviceHomolog is a shared field set to the same fixed resource string on every call.
            ' It is assigned before any device query, so it is set even when a later query fails.
            DeviceHomolog = ResourceStrings.GetString(82437252)

            Dim DeviceStatus, DeviceType, DateMonitoring As String
            Dim TotalCount As Integer
            Dim DeviceVendor, DeviceSerial As String

            ' QueueValue1 and QueueValue2 are fixed resource strings, not device readings; they
            ' become the last two arguments of SaveInventoryReport.
            Dim QueueValue1 As String = ResourceStrings.GetString(82439336)
            Dim QueueValue2 As String = ResourceStrings.GetString(82437233)
            ' The timestamp is taken once, so every report line and both persistence calls carry
            ' the same time even though the queries below take a while. The error entries instead
            ' format DateTime.Now afresh when they are logged.
            DateMonitoring = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            ' Clearing first keeps lines from the previous device out of this run. If an
            ' SnmpException escapes one of the queries below, the list stays empty, because lines
            ' are only added after every reading has returned.
            _reportLines.Clear()
            'Get Current Status 
            DeviceStatus = QueryValueText(Ip, ComString, Model, ResourceStrings.GetString(82442432))

            ' Maps the raw status text to a report value. The first key is replaced in place; the
            ' other four checks jump to a label that overwrites DeviceStatus and rejoins at
            ' FillStatus. Checks run in order and the first match wins, while text matching none
            ' of the five keeps the device's raw value. Example: a reply equal to the second key
            ' jumps to Standby, takes that label's string, then continues at FillStatus.
            If DeviceStatus = ResourceStrings.GetString(82437027) Then
                DeviceStatus = ResourceStrings.GetString(82436987)
            Else
                If DeviceStatus = ResourceStrings.GetString(82437019) Then
                    GoTo Standby
                End If
                If DeviceStatus = ResourceStrings.GetString(82437011) Then
                    GoTo Busy
                End If
                If DeviceStatus = ResourceStrings.GetString(82437003) Then
                    GoTo Printing
                End If
                If DeviceStatus = ResourceStrings.GetString(82436995) Then
                    GoTo Stopped
                End If
            End If
            ' Reached after the first branch or when no check matched, this skips all four label
            ' blocks; without it control would fall into Standby and overwrite the status.
            GoTo FillStatus
Standby:
            DeviceStatus = ResourceStrings.GetString(82436983)
            GoTo FillStatus

Busy:
            DeviceStatus = ResourceStrings.GetString(82436965)
            GoTo FillStatus

Printing:
            DeviceStatus = ResourceStrings.GetString(82436958)
            GoTo FillStatus

Stopped:
            DeviceStatus = ResourceStrings.GetString(82436943)
            GoTo FillStatus

' FillStatus is the single rejoin point for every status path, so the counter and text queries
' below run whatever status was found.
FillStatus:

            ' Each counter is a separate SNMP query keyed by a resource string, so a device that
            ' keeps printing between queries can yield counters taken at slightly different
            ' moments.
            TotalCount = QueryValueInt(Ip, ComString, Model, ResourceStrings.GetString(82439498))
            Dim CounterA As Integer = QueryValueInt(Ip, ComString, Model, ResourceStrings.GetString(82397317))
            Dim CounterB As Integer = QueryValueInt(Ip, ComString, Model, ResourceStrings.GetString(82397360))
            Dim CounterC As Integer = QueryValueInt(Ip, ComString, Model, ResourceStrings.GetString(82398781))
            Dim CounterD As Integer = QueryValueInt(Ip, ComString, Model, ResourceStrings.GetString(82397947))
            Dim CounterE As Integer = QueryValueInt(Ip, ComString, Model, ResourceStrings.GetString(82397270))

            ' DeviceVendor is a fixed resource string rather than a device reading, so every
            ' device handled here is reported under the same vendor value.
            DeviceVendor = ResourceStrings.GetString(82391832)
            ' This serial is queried from the device. The report lines use the _deviceSerial field
            ' instead, and SaveInventoryReport receives both.
            DeviceSerial = QueryValueText(Ip, ComString, Model, ResourceStrings.GetString(82386066))
            DeviceType = QueryValueText(Ip, ComString, Model, ResourceStrings.GetString(82390088))
            ' These five text readings feed only SaveInventoryReport. It takes them in the order
            ' DeviceText1, DeviceText3, DeviceStatus, DeviceText4, DeviceText5, Ip, DeviceText2,
            ' so its positional order differs from the query order here.
            Dim DeviceText1 As String = QueryValueText(Ip, ComString, Model, ResourceStrings.GetString(82392851))
            Dim DeviceText2 As String = QueryValueText(Ip, ComString, Model, ResourceStrings.GetString(82439233))
            Dim DeviceText3 As String = QueryValueText(Ip, ComString, Model, ResourceStrings.GetString(82442456))
            Dim DeviceText4 As String = QueryValueText(Ip, ComString, Model, ResourceStrings.GetString(82436163))
            Dim DeviceText5 As String = QueryValueText(Ip, ComString, Model, ResourceStrings.GetString(82436187))

            ' Each line joins _deviceName, _deviceSerial, DateMonitoring and DeviceType with the
            ' same separator string, then adds a per-counter label string and the value, which &
            ' turns into text. Lines go in the order total, A, B, E, D, C, and each line's label
            ' string identifies the counter that follows it.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateMonitoring & ResourceStrings.GetString(82438990) & DeviceType & ResourceStrings.GetString(82436922) & TotalCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateMonitoring & ResourceStrings.GetString(82438990) & DeviceType & ResourceStrings.GetString(82437526) & CounterA)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateMonitoring & ResourceStrings.GetString(82438990) & DeviceType & ResourceStrings.GetString(82437538) & CounterB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateMonitoring & ResourceStrings.GetString(82438990) & DeviceType & ResourceStrings.GetString(82437499) & CounterE)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateMonitoring & ResourceStrings.GetString(82438990) & DeviceType & ResourceStrings.GetString(82397900) & CounterD)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateMonitoring & ResourceStrings.GetString(82438990) & DeviceType & ResourceStrings.GetString(82437485) & CounterC)

            ' These three calls reuse the Ip, ComString and Model of the queries above. If any of
            ' them throws an SnmpException, persistence is skipped, but the six lines stay in
            ' _reportLines.
            QueryPrinterStatus(Ip, ComString, Model)
            Alertas = GetDeviceAlerts(Ip, ComString, Model)
            ' Alertas and Eventos are shared fields overwritten on each call. The event lookup
            ' also receives DeviceType, _deviceName, _deviceSerial and this run's TotalCount.
            Eventos = _deviceEvents.GetDeviceAlerts(Ip, ComString, Model, DeviceType, _deviceName, _deviceSerial, TotalCount)

            ' The inner Try covers only the two persistence steps: any exception from them is
            ' logged and the method returns normally. An exception from the earlier steps that is
            ' not an SnmpException is not caught in this method.
            Try
                WriteXMLData(Ip, ComString, Model, DeviceVendor, DeviceSerial, DeviceType, DateMonitoring)

                ' Runs only if WriteXMLData returned without throwing, so a failure there skips
                ' the inventory report for this device.
                SaveInventoryReport(_deviceName, _deviceSerial, DateMonitoring, DeviceVendor, DeviceSerial, DeviceType, DeviceText1, DeviceText3, DeviceStatus, DeviceText4, DeviceText5, Ip, DeviceText2, QueueValue1, QueueValue2)

            Catch Ex As Exception
                ' Logs a block of four entries: a separator line, a timestamped message, a
                ' timestamped line with the exception text, and the separator again, followed by
                ' GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException
            ' Catches an SnmpException from any step outside the inner Try, including the alert
            ' and event calls. Its block adds a timestamped entry with Ip so the failing device
            ' can be identified.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392637))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same queries, keys, report lines, persistence calls and error handling as
    ''' ExportDeviceRecordsLegacy, so a change to the report format has to be weighed for both
    ''' routines.
    ''' </summary>
    Private Sub ExportDeviceRecords(ByVal Ip As String, ByVal ComString As String, ByVal Model As String, ByVal Homolog As Boolean)

        Try
            DeviceHomolog = ResourceStrings.GetString(82437252)

            Dim DeviceStatus, DeviceType, DateMonitoring As String
            Dim TotalCount As Integer
            Dim DeviceVendor, DeviceSerial As String

            Dim QueueValue1 As String = ResourceStrings.GetString(82439336)
            Dim QueueValue2 As String = ResourceStrings.GetString(82437233)
            DateMonitoring = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            ' As in the legacy routine, the list is emptied before any query, so an early SNMP
            ' failure leaves no lines for this device.
            _reportLines.Clear()
            'Get Current Status 
            DeviceStatus = QueryValueText(Ip, ComString, Model, ResourceStrings.GetString(82442432))

            If DeviceStatus = ResourceStrings.GetString(82437027) Then
                DeviceStatus = ResourceStrings.GetString(82436987)
            Else
                If DeviceStatus = ResourceStrings.GetString(82437019) Then
                    GoTo Standby
                End If
                If DeviceStatus = ResourceStrings.GetString(82437011) Then
                    GoTo Busy
                End If
                If DeviceStatus = ResourceStrings.GetString(82437003) Then
                    GoTo Printing
                End If
                If DeviceStatus = ResourceStrings.GetString(82436995) Then
                    GoTo Stopped
                End If
            End If
            GoTo FillStatus
Standby:
            DeviceStatus = ResourceStrings.GetString(82436983)
            GoTo FillStatus

Busy:
            DeviceStatus = ResourceStrings.GetString(82436965)
            GoTo FillStatus

Printing:
            DeviceStatus = ResourceStrings.GetString(82436958)
            GoTo FillStatus

Stopped:
            DeviceStatus = ResourceStrings.GetString(82436943)
            GoTo FillStatus

FillStatus:

            TotalCount = QueryValueInt(Ip, ComString, Model, ResourceStrings.GetString(82439498))
            Dim CounterA As Integer = QueryValueInt(Ip, ComString, Model, ResourceStrings.GetString(82397317))
            Dim CounterB As Integer = QueryValueInt(Ip, ComString, Model, ResourceStrings.GetString(82397360))
            Dim CounterC As Integer = QueryValueInt(Ip, ComString, Model, ResourceStrings.GetString(82398781))
            Dim CounterD As Integer = QueryValueInt(Ip, ComString, Model, ResourceStrings.GetString(82397947))
            Dim CounterE As Integer = QueryValueInt(Ip, ComString, Model, ResourceStrings.GetString(82397270))

            DeviceVendor = ResourceStrings.GetString(82391832)
            ' This serial goes to WriteXMLData and SaveInventoryReport, while the report lines
            ' below use the _deviceSerial field, so the lines show the field's value whatever the
            ' device returns here.
            DeviceSerial = QueryValueText(Ip, ComString, Model, ResourceStrings.GetString(82386066))
            DeviceType = QueryValueText(Ip, ComString, Model, ResourceStrings.GetString(82390088))
            Dim DeviceText1 As String = QueryValueText(Ip, ComString, Model, ResourceStrings.GetString(82392851))
            Dim DeviceText2 As String = QueryValueText(Ip, ComString, Model, ResourceStrings.GetString(82439233))
            Dim DeviceText3 As String = QueryValueText(Ip, ComString, Model, ResourceStrings.GetString(82442456))
            Dim DeviceText4 As String = QueryValueText(Ip, ComString, Model, ResourceStrings.GetString(82436163))
            Dim DeviceText5 As String = QueryValueText(Ip, ComString, Model, ResourceStrings.GetString(82436187))

            ' Same six-line layout as the legacy routine: the total first, then counters A, B, E,
            ' D, C, each with its own label string.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateMonitoring & ResourceStrings.GetString(82438990) & DeviceType & ResourceStrings.GetString(82436922) & TotalCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateMonitoring & ResourceStrings.GetString(82438990) & DeviceType & ResourceStrings.GetString(82437526) & CounterA)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateMonitoring & ResourceStrings.GetString(82438990) & DeviceType & ResourceStrings.GetString(82437538) & CounterB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateMonitoring & ResourceStrings.GetString(82438990) & DeviceType & ResourceStrings.GetString(82437499) & CounterE)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateMonitoring & ResourceStrings.GetString(82438990) & DeviceType & ResourceStrings.GetString(82397900) & CounterD)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateMonitoring & ResourceStrings.GetString(82438990) & DeviceType & ResourceStrings.GetString(82437485) & CounterC)

            QueryPrinterStatus(Ip, ComString, Model)
            Alertas = GetDeviceAlerts(Ip, ComString, Model)
            Eventos = _deviceEvents.GetDeviceAlerts(Ip, ComString, Model, DeviceType, _deviceName, _deviceSerial, TotalCount)

            Try
                ' As in the legacy routine, a failure in WriteXMLData skips SaveInventoryReport,
                ' and either failure is logged by the generic exception block.
                WriteXMLData(Ip, ComString, Model, DeviceVendor, DeviceSerial, DeviceType, DateMonitoring)

                SaveInventoryReport(_deviceName, _deviceSerial, DateMonitoring, DeviceVendor, DeviceSerial, DeviceType, DeviceText1, DeviceText3, DeviceStatus, DeviceText4, DeviceText5, Ip, DeviceText2, QueueValue1, QueueValue2)

            Catch Ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException
            ' After this block runs, any lines already added stay in _reportLines, but nothing is
            ' persisted for this device.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392637))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    ''' <summary>
    ''' Differs from the other two routines in four ways. QueueValue1 comes from another resource
    ''' key, and CounterA is not read. A partial count and a computed remainder take its place, and
    ''' supply levels are read with the total count instead of a printer status query.
    ''' </summary>
    Private Sub ExportDeviceRecordsDelta(ByVal Ip As String, ByVal ComString As String, ByVal Model As String, ByVal Homolog As Boolean)

        Try
            DeviceHomolog = ResourceStrings.GetString(82437252)

            Dim DeviceStatus, DeviceType, DateMonitoring As String
            Dim TotalCount, PartialCount As Integer
            Dim DeviceVendor, DeviceSerial As String

            ' Only this queue value differs from the other two routines; QueueValue2 uses the same
            ' key as theirs.
            Dim QueueValue1 As String = ResourceStrings.GetString(82443000)
            Dim QueueValue2 As String = ResourceStrings.GetString(82437233)
            DateMonitoring = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            _reportLines.Clear()
            'Get Current Status 
            DeviceStatus = QueryValueText(Ip, ComString, Model, ResourceStrings.GetString(82442432))

            If DeviceStatus = ResourceStrings.GetString(82437027) Then
                DeviceStatus = ResourceStrings.GetString(82436987)
            Else
                If DeviceStatus = ResourceStrings.GetString(82437019) Then
                    GoTo Standby
                End If
                If DeviceStatus = ResourceStrings.GetString(82437011) Then
                    GoTo Busy
                End If
                If DeviceStatus = ResourceStrings.GetString(82437003) Then
                    GoTo Printing
                End If
                If DeviceStatus = ResourceStrings.GetString(82436995) Then
                    GoTo Stopped
                End If
            End If
            GoTo FillStatus
Standby:
            DeviceStatus = ResourceStrings.GetString(82436983)
            GoTo FillStatus

Busy:
            DeviceStatus = ResourceStrings.GetString(82436965)
            GoTo FillStatus

Printing:
            DeviceStatus = ResourceStrings.GetString(82436958)
            GoTo FillStatus

Stopped:
            DeviceStatus = ResourceStrings.GetString(82436943)
            GoTo FillStatus

FillStatus:

            TotalCount = QueryValueInt(Ip, ComString, Model, ResourceStrings.GetString(82439498))
            PartialCount = QueryValueInt(Ip, ComString, Model, ResourceStrings.GetString(82397360))
            ' Example: TotalCount 1000 and PartialCount 300 give RemainderCount 700. A partial
            ' count above the total, say 1200 against 1000, gives -200, which is written to the
            ' report as is, since nothing clamps it.
            Dim RemainderCount As Integer = TotalCount - PartialCount
            ' CounterB is queried with the same key as PartialCount in a second round trip, so
            ' both normally hold the same reading, and each gets its own report line.
            Dim CounterB As Integer = QueryValueInt(Ip, ComString, Model, ResourceStrings.GetString(82397360))
            Dim CounterC As Integer = QueryValueInt(Ip, ComString, Model, ResourceStrings.GetString(82398781))
            Dim CounterD As Integer = QueryValueInt(Ip, ComString, Model, ResourceStrings.GetString(82397947))
            Dim CounterE As Integer = QueryValueInt(Ip, ComString, Model, ResourceStrings.GetString(82397270))

            DeviceVendor = ResourceStrings.GetString(82391832)
            DeviceSerial = QueryValueText(Ip, ComString, Model, ResourceStrings.GetString(82386066))
            DeviceType = QueryValueText(Ip, ComString, Model, ResourceStrings.GetString(82390088))
            Dim DeviceText1 As String = QueryValueText(Ip, ComString, Model, ResourceStrings.GetString(82392851))
            Dim DeviceText2 As String = QueryValueText(Ip, ComString, Model, ResourceStrings.GetString(82439233))
            Dim DeviceText3 As String = QueryValueText(Ip, ComString, Model, ResourceStrings.GetString(82442456))
            Dim DeviceText4 As String = QueryValueText(Ip, ComString, Model, ResourceStrings.GetString(82436163))
            Dim DeviceText5 As String = QueryValueText(Ip, ComString, Model, ResourceStrings.GetString(82436187))

            ' Seven lines here: total, partial, remainder, then B, E, D, C, each with the shared
            ' prefix and its own label string. Anything reading _reportLines after this routine
            ' sees one line more than after the other two.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateMonitoring & ResourceStrings.GetString(82438990) & DeviceType & ResourceStrings.GetString(82436922) & TotalCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateMonitoring & ResourceStrings.GetString(82438990) & DeviceType & ResourceStrings.GetString(82401311) & PartialCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateMonitoring & ResourceStrings.GetString(82438990) & DeviceType & ResourceStrings.GetString(82395043) & RemainderCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateMonitoring & ResourceStrings.GetString(82438990) & DeviceType & ResourceStrings.GetString(82437538) & CounterB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateMonitoring & ResourceStrings.GetString(82438990) & DeviceType & ResourceStrings.GetString(82437499) & CounterE)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateMonitoring & ResourceStrings.GetString(82438990) & DeviceType & ResourceStrings.GetString(82397900) & CounterD)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateMonitoring & ResourceStrings.GetString(82438990) & DeviceType & ResourceStrings.GetString(82437485) & CounterC)

            ' ReadSupplyLevels needs TotalCount, so it has to run after the counters are read; it
            ' takes the place of the QueryPrinterStatus call used by the other two routines.
            ReadSupplyLevels(Ip, ComString, Model, TotalCount)
            Alertas = GetDeviceAlerts(Ip, ComString, Model)
            Eventos = _deviceEvents.GetDeviceAlerts(Ip, ComString, Model, DeviceType, _deviceName, _deviceSerial, TotalCount)

            Try
                WriteXMLData(Ip, ComString, Model, DeviceVendor, DeviceSerial, DeviceType, DateMonitoring)

                ' The persistence and logging tail is the same as in the other routines, so the
                ' same failure behaviour applies: a WriteXMLData exception skips this report.
                SaveInventoryReport(_deviceName, _deviceSerial, DateMonitoring, DeviceVendor, DeviceSerial, DeviceType, DeviceText1, DeviceText3, DeviceStatus, DeviceText4, DeviceText5, Ip, DeviceText2, QueueValue1, QueueValue2)

            Catch Ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392637))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

#End Region

End Class
