' Polls one printer over SNMP and turns the answers into report lines, supply-level records, alert
' lists and saved output files. CollectPrinterReport reads identity and counter values through
' QueryValueText and QueryValueInt. It appends one delimited line per counter to the shared
' _reportLines buffer, then hands the same timestamp and device id to RecordSupplyLevels, the
' alert readers, WriteXMLData and SaveInventoryReport. The buffers and the _deviceName and
' _deviceSerial fields belong to the wider GetData class, so this routine depends on them being
' set before it runs.
Imports TorneRo.Resources.Library
Imports SnmpSharpNet
Imports System.Management
Imports System.ServiceProcess
Imports System.Text
Imports System.Data.OleDb

Partial Public Class GetData

    ''' <summary>
    ''' Every query goes to sIP with the caller's SNMPVersion and SNMPCommunity, and each query
    ''' target is a ResourceStrings entry. macaddr keys every trace message, and enable_Backup is
    ''' passed through unchanged to the writers further down.
    ''' </summary>
    Private Sub CollectPrinterReport(ByVal sIP As String, ByVal enable_Backup As String, ByVal macaddr As String, ByVal SNMPVersion As String, ByVal SNMPCommunity As String, ByVal timeoutV2 As Boolean)
        Try
            _logger.TraceLog(macaddr, ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)

            ' Both shared buffers are emptied first, so lines from an earlier device or poll never
            ' mix into this device's output.
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(macaddr, ResourceStrings.GetString(82379712))

            Dim sDeviceId As String
            Dim x_localdate As String
            Dim x_macaddr As String = macaddr
            Dim x_backup As String = enable_Backup
            ' sDeviceId is read once and reused as a field in every report line and in every
            ' downstream call, so all output from this poll carries the same id.
            sDeviceId = QueryValueText(sIP, SNMPVersion, SNMPCommunity, ResourceStrings.GetString(82357710))
            Dim bkCounterBlack As Integer
            Dim bkCounterColor As Integer
            Dim sAux1 As String
            Dim x_verificationtime As String
            Dim x_deviceFamily As String

            Dim bkSerialNumber As String = QueryValueText(sIP, SNMPVersion, SNMPCommunity, ResourceStrings.GetString(82439233))
            Dim bkHostName As String = QueryValueText(sIP, SNMPVersion, SNMPCommunity, ResourceStrings.GetString(82442456))
            ' The raw model reply has one ResourceStrings token stripped out before HexToString
            ' converts it to text. The same treatment is applied to bkMMName on the next line.
            Dim bkModel As String = HexToString(QueryValueText(sIP, SNMPVersion, SNMPCommunity, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim bkMMName As String = HexToString(QueryValueText(sIP, SNMPVersion, SNMPCommunity, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim bkLocation As String = QueryValueText(sIP, SNMPVersion, SNMPCommunity, ResourceStrings.GetString(82357666))

            ' Both timestamps are taken once. As a result, every report line, supply record and
            ' saved file from this poll shows an identical time, even though the SNMP queries take
            ' a while to run.
            x_localdate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            x_verificationtime = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim x_classdevicemodel As String = ResourceStrings.GetString(82443000)
            Dim x_extdevicemodel As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(macaddr, ResourceStrings.GetString(82379703))

            ' bkCounterBlack and bkCounterColor are kept separate from the other counters because,
            ' besides being reported, they are passed into every RecordSupplyLevels call and the
            ' black count is also passed to the event reader.
            bkCounterBlack = QueryValueInt(sIP, SNMPVersion, SNMPCommunity, ResourceStrings.GetString(82346648))
            Dim Contador_Paginas_Digitalizadas As Integer = QueryValueInt(sIP, SNMPVersion, SNMPCommunity, ResourceStrings.GetString(82352634))
            bkCounterColor = QueryValueInt(sIP, SNMPVersion, SNMPCommunity, ResourceStrings.GetString(82352596))

            Dim CounterBlack As Integer = QueryValueInt(sIP, SNMPVersion, SNMPCommunity, ResourceStrings.GetString(82346689))
            Dim CounterColor As Integer = QueryValueInt(sIP, SNMPVersion, SNMPCommunity, ResourceStrings.GetString(82352558))

            Dim CounterBlackDocs As Integer = QueryValueInt(sIP, SNMPVersion, SNMPCommunity, ResourceStrings.GetString(82352349))
            ' The colour document count is the sum of two separate integer queries. For example,
            ' replies of 120 and 30 give 150. Only this total is reported; the two parts are never
            ' written on their own.
            Dim CounterColorDocs As Integer = QueryValueInt(sIP, SNMPVersion, SNMPCommunity, ResourceStrings.GetString(82355381)) + QueryValueInt(sIP, SNMPVersion, SNMPCommunity, ResourceStrings.GetString(82355342))
            Dim CounterBlackDocs_FirstAmount As Integer = QueryValueInt(sIP, SNMPVersion, SNMPCommunity, ResourceStrings.GetString(82352505))
            Dim CounterColorDocs_FirstAmount As Integer = QueryValueInt(sIP, SNMPVersion, SNMPCommunity, ResourceStrings.GetString(82355291))
            Dim CounterBlackDocs_SecondAmount As Integer = QueryValueInt(sIP, SNMPVersion, SNMPCommunity, ResourceStrings.GetString(82355253))
            Dim CounterColorDocs_SecondAmount As Integer = QueryValueInt(sIP, SNMPVersion, SNMPCommunity, ResourceStrings.GetString(82352467))

            _logger.TraceLog(macaddr, ResourceStrings.GetString(82379679))


            sAux1 = String.Empty
            x_deviceFamily = QueryValueText(sIP, SNMPVersion, SNMPCommunity, ResourceStrings.GetString(82442432))
            ' This maps the family reply onto one of five ResourceStrings values. A reply matching
            ' no case leaves sAux1 as String.Empty, and that empty value still reaches
            ' SaveInventoryReport.
            Select Case x_deviceFamily
                Case ResourceStrings.GetString(82437027)
                    sAux1 = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    sAux1 = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    sAux1 = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    sAux1 = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    sAux1 = ResourceStrings.GetString(82436943)
            End Select


            ' Every report line shares the same prefix of device name, serial, local date and
            ' device id, joined by one separator entry. Only the label entry and the trailing
            ' counter change from line to line. Each integer is appended through VB string
            ' concatenation, so a counter of 0 is written as "0".
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & x_localdate & ResourceStrings.GetString(82438990) & sDeviceId & ResourceStrings.GetString(82436922) & bkCounterBlack)
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & x_localdate & ResourceStrings.GetString(82438990) & sDeviceId & ResourceStrings.GetString(82443870) & bkCounterColor)
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & x_localdate & ResourceStrings.GetString(82438990) & sDeviceId & ResourceStrings.GetString(82443894) & Contador_Paginas_Digitalizadas)
            ' At this point the colour counter is added before the black one, the reverse of the
            ' order in which they were read. Downstream readers see lines in the order of these
            ' eleven Add calls.
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & x_localdate & ResourceStrings.GetString(82438990) & sDeviceId & ResourceStrings.GetString(82437526) & CounterColor)
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & x_localdate & ResourceStrings.GetString(82438990) & sDeviceId & ResourceStrings.GetString(82437538) & CounterBlack)
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & x_localdate & ResourceStrings.GetString(82438990) & sDeviceId & ResourceStrings.GetString(82437499) & CounterBlackDocs)
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & x_localdate & ResourceStrings.GetString(82438990) & sDeviceId & ResourceStrings.GetString(82380239) & CounterBlackDocs_FirstAmount)
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & x_localdate & ResourceStrings.GetString(82438990) & sDeviceId & ResourceStrings.GetString(82380222) & CounterColorDocs_FirstAmount)
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & x_localdate & ResourceStrings.GetString(82438990) & sDeviceId & ResourceStrings.GetString(82380196) & CounterBlackDocs_SecondAmount)
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & x_localdate & ResourceStrings.GetString(82438990) & sDeviceId & ResourceStrings.GetString(82390642) & CounterColorDocs_SecondAmount)
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & x_localdate & ResourceStrings.GetString(82438990) & sDeviceId & ResourceStrings.GetString(82437485) & CounterColorDocs)

            _logger.TraceLog(macaddr, ResourceStrings.GetString(82379655))

            ' Five supply reads share the same counters, timestamps, identity and backup flag. The
            ' first four pass _dh.Toner with one colour each, and they pass the same
            ' ResourceStrings value in two argument positions.
            RecordSupplyLevels(sIP, SNMPVersion, SNMPCommunity, x_verificationtime, bkCounterBlack, bkCounterColor, ResourceStrings.GetString(82351658), ResourceStrings.GetString(82346378), ResourceStrings.GetString(82346378), _dh.Toner, _dh.Color_Black, x_backup, x_macaddr, _deviceSerial, sDeviceId)
            RecordSupplyLevels(sIP, SNMPVersion, SNMPCommunity, x_verificationtime, bkCounterBlack, bkCounterColor, ResourceStrings.GetString(82351621), ResourceStrings.GetString(82353042), ResourceStrings.GetString(82353042), _dh.Toner, _dh.Color_Cyan, x_backup, x_macaddr, _deviceSerial, sDeviceId)
            RecordSupplyLevels(sIP, SNMPVersion, SNMPCommunity, x_verificationtime, bkCounterBlack, bkCounterColor, ResourceStrings.GetString(82352092), ResourceStrings.GetString(82353005), ResourceStrings.GetString(82353005), _dh.Toner, _dh.Color_Magenta, x_backup, x_macaddr, _deviceSerial, sDeviceId)
            RecordSupplyLevels(sIP, SNMPVersion, SNMPCommunity, x_verificationtime, bkCounterBlack, bkCounterColor, ResourceStrings.GetString(82352055), ResourceStrings.GetString(82352964), ResourceStrings.GetString(82352964), _dh.Toner, _dh.Color_Yellow, x_backup, x_macaddr, _deviceSerial, sDeviceId)
            ' The fifth read differs from the other four. It uses _dh.Waste_Toner with
            ' _dh.Color_Na and passes two different ResourceStrings values where the toner calls
            ' repeat one.
            RecordSupplyLevels(sIP, SNMPVersion, SNMPCommunity, x_verificationtime, bkCounterBlack, bkCounterColor, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, x_backup, x_macaddr, _deviceSerial, sDeviceId)

            ' Alerts are read twice. Alertas comes from this class's own GetDeviceAlerts, while
            ' Eventos comes from _deviceEvents, which also receives the device id, name, serial
            ' and black counter.
            Alertas = GetDeviceAlerts(sIP, SNMPVersion, SNMPCommunity)
            Eventos = _deviceEvents.GetDeviceAlerts(sIP, SNMPVersion, SNMPCommunity, sDeviceId, _deviceName, _deviceSerial, bkCounterBlack)

            ' This inner Try lets file-writing failures go to the error log instead of the outer
            ' handler. If WriteXMLData throws, SaveInventoryReport is skipped for this poll.
            Try
                WriteXMLData(sIP, SNMPVersion, SNMPCommunity, x_macaddr, x_backup, sDeviceId, x_localdate)
                SaveInventoryReport(_deviceName, _deviceSerial, x_localdate, x_macaddr, x_backup, sDeviceId, bkLocation, bkHostName, sAux1, bkModel, bkMMName, sIP, bkSerialNumber, x_classdevicemodel, x_extdevicemodel)

            Catch ex As Exception
                ' The entry is framed by the same separator line before and after it, and the two
                ' middle lines are stamped with the current time rather than x_localdate.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)

                _errorLog.Add(ResourceStrings.GetString(82438662))

                ' GravaLogError is called after the framed entry is complete, so the whole failure
                ' block is handed over in one call.
                GravaLogError()

            End Try
        Catch ex As SnmpException
            ' Only SnmpException is caught at this level, so other exceptions from the queries or
            ' report building reach the caller. An SnmpException raised inside the inner Try is
            ' caught by that inner Exception handler instead and goes to the error log, not here.
            _logger.TraceLog(macaddr, ResourceStrings.GetString(82379631) & ex.Message)

        End Try

    End Sub


End Class
