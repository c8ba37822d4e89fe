' Gathers a network printer's counters, supply levels, alerts and events over SNMP, then writes
' them as report lines, XML files and a database record. ProcessDeviceData sends a separate
' QueryValueText request for each value. ProcessSnmpDevice sends one Get request with eight OIDs
' through a UdpTarget, reads the answers by position, and then fetches more counters with
' QueryValueInt. Both clear the class-level _reportLines and _detailLines lists before filling
' them, and both read the _deviceName and _deviceSerial fields, which must be set beforehand. Each
' ends with WriteXMLData followed by SaveInventoryReport, and logs output failures separately from
' SNMP failures.
Imports System.Text
Imports System.Data.SqlClient
Imports System.Management
Imports SnmpSharpNet

Partial Public Class GetData

    '---------
    'Diverso
    '---------

#Region "Versões SNMP"

    ''' <summary>
    ''' Every value comes from its own QueryValueText call with the same host, community and
    ''' version. Only SnmpException is caught at this level, and it goes to the trace log alone. Any
    ''' other exception, such as a CInt conversion failure, propagates to the caller.
    ''' </summary>
    Private Sub ProcessDeviceData(ByVal _Name As String, ByVal _Community As String, ByVal _Version As String, ByVal _Registro As Boolean)
        Try

            ' Each trace call uses the same first resource string, with a different stage message,
            ' so the trace shows how far processing got before a failure.
            _logger.TraceLog(ResourceStrings.GetString(82425023), ResourceStrings.GetString(82379739))

            ' Clearing the class-level state first keeps lines from the previously processed
            ' device out of this device's report. DeviceHomolog is reset only in this path.
            DeviceHomolog = String.Empty
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82425023), ResourceStrings.GetString(82379712))

            Dim _Modelo As String
            Dim _Prints_Total As Integer
            ' _Hora comes from a resource string, not the clock, so it has the same value on every
            ' run and for every device.
            Dim _Hora As String = ResourceStrings.GetString(82408263)
            Dim _Descr_Printer As String = QueryValueText(_Name, _Community, _Version, ResourceStrings.GetString(82412659))
            _Modelo = QueryValueText(_Name, _Community, _Version, ResourceStrings.GetString(82390088))
            Dim _Data_Modulo As String
            Dim _Prints_Color As Integer
            Dim _Status_Code As String,
                _Data As String
            Dim _Prints_Mono As Integer
            Dim _Sys_UpTime As String = QueryValueText(_Name, _Community, _Version, ResourceStrings.GetString(82439233))
            Dim _Sys_Name As String = QueryValueText(_Name, _Community, _Version, ResourceStrings.GetString(82442456))
            ' A resource-defined substring is removed from the raw text before HexToString
            ' converts it. The name on the next line gets the same single removal.
            Dim _Serial As String = HexToString(QueryValueText(_Name, _Community, _Version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim _Name_Printer As String = HexToString(QueryValueText(_Name, _Community, _Version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim _Descr_Parts As String() = QueryValueText(_Name, _Community, _Version, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' Stays empty and is passed to SaveInventoryReport as it is.
            Dim _finder As String = String.Empty

            ' Two formats of the current time are used: _Data_Modulo goes into report lines, XML
            ' and the database record, while _Data goes only to the supply queries.
            _Data_Modulo = Format(Date.Now, ResourceStrings.GetString(82439080))
            _Data = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' The database and instance names come from the same resource strings in both methods.
            ' Here they are only passed through to SaveInventoryReport.
            Dim _Database As String = ResourceStrings.GetString(82443000)
            Dim _Instance As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82425023), ResourceStrings.GetString(82379703))

            _Prints_Total = 0
            ' CInt throws InvalidCastException when the returned text is not numeric, for example
            ' when it is empty. That exception is not an SnmpException, so it leaves this method.
            Dim _Copys As Integer = CInt(QueryValueText(_Name, _Community, _Version, ResourceStrings.GetString(82409273)))
            _Prints_Color = CInt(QueryValueText(_Name, _Community, _Version, ResourceStrings.GetString(82408552)))
            _Prints_Mono = CInt(QueryValueText(_Name, _Community, _Version, ResourceStrings.GetString(82409131)))
            ' The total is the sum of the two counters. For example, colour 1200 plus mono 3400
            ' gives 4600. This total is also passed to every supply query and to the event
            ' collection.
            _Prints_Total = _Prints_Color + _Prints_Mono

            ' Every report line starts with the device name, serial, timestamp and model, joined
            ' by one separator resource string, then a label resource string and the value. Here
            ' four lines are written: total, mono, colour, copies.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Data_Modulo & ResourceStrings.GetString(82438990) & _Modelo & ResourceStrings.GetString(82436922) & _Prints_Total)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Data_Modulo & ResourceStrings.GetString(82438990) & _Modelo & ResourceStrings.GetString(82443894) & _Prints_Mono)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Data_Modulo & ResourceStrings.GetString(82438990) & _Modelo & ResourceStrings.GetString(82443870) & _Prints_Color)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Data_Modulo & ResourceStrings.GetString(82438990) & _Modelo & ResourceStrings.GetString(82390642) & _Copys)

            _logger.TraceLog(ResourceStrings.GetString(82425023), ResourceStrings.GetString(82379679))

            _Status_Code = QueryValueText(_Name, _Community, _Version, ResourceStrings.GetString(82442432))

            _logger.TraceLog(ResourceStrings.GetString(82425023), ResourceStrings.GetString(82379655))

            'Toner Cyan
            QueryCountedSupply(_Name, _Community, _Version, _Data, _Prints_Total, _Prints_Color, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82443236), _dh.Toner, _dh.Color_Cyan, _Descr_Printer, _Hora, _deviceSerial, _Modelo)

            'Toner Magenta
            QueryCountedSupply(_Name, _Community, _Version, _Data, _Prints_Total, _Prints_Color, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82443088), _dh.Toner, _dh.Color_Magenta, _Descr_Printer, _Hora, _deviceSerial, _Modelo)

            'Toner Yellow
            QueryCountedSupply(_Name, _Community, _Version, _Data, _Prints_Total, _Prints_Color, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82443468), _dh.Toner, _dh.Color_Yellow, _Descr_Printer, _Hora, _deviceSerial, _Modelo)

            'Toner Black
            QueryCountedSupply(_Name, _Community, _Version, _Data, _Prints_Total, _Prints_Color, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82443320), _dh.Toner, _dh.Color_Black, _Descr_Printer, _Hora, _deviceSerial, _Modelo)

            'Coleta de Alertas Ativos
            Alertas = GetDeviceAlerts(_Name, _Community, _Version)

            'Coleta de Todos os registro de eventos
            Eventos = _deviceEvents.GetDeviceAlerts(_Name, _Community, _Version, _Modelo, _deviceName, _deviceSerial, _Prints_Total)

            ' Output failures are logged here and do not reach the SNMP catch. In this path the
            ' serial, name and uptime have commas swapped for '#' before SaveInventoryReport, while the
            ' description and model are passed unchanged.
            Try

                'Cria arquivos XMLs com os registros dos Eventos de Logs e de Os
                WriteXMLData(_Name, _Community, _Version, _Hora, _Descr_Printer, _Modelo, _Data_Modulo)

                'Escreve dados SQL
                SaveInventoryReport(_deviceName, _deviceSerial, _Data_Modulo, _Hora, _Descr_Printer, _Modelo, _finder, _Sys_Name, String.Empty, _Serial.Replace(","c, "#"c), _Name_Printer.Replace(","c, "#"c), _Name, _Sys_UpTime.Replace(","c, "#"c), _Database, _Instance)

            Catch ex As Exception

                ' The error block starts and ends with the same delimiter string, with timestamped
                ' entries between them. GravaLogError is then called on the collected _errorLog
                ' lines.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

        Catch SnmpException As SnmpException

            ' Unlike ProcessSnmpDevice, an SNMP failure here only reaches the trace log with the
            ' exception message. Nothing is added to _errorLog and GravaLogError is not called.
            _logger.TraceLog(ResourceStrings.GetString(82425023), ResourceStrings.GetString(82379631) & SnmpException.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Fetches eight base values in a single Get request and reads them back by index. It then
    ''' splits prints and copies into colour and mono using rules that depend on the model and
    ''' device name. It also reports extra counters, queries toner levels, and writes the XML and
    ''' database output. SNMP failures are logged through _errorLog, and the UDP target is closed in
    ''' Finally.
    ''' </summary>
    Private Sub ProcessSnmpDevice(ByVal _Name As String, ByVal _Community As String, ByVal _Version As String, ByVal _Registro As Boolean)

        ' _peer is declared outside the Try and starts as Nothing, so Finally can tell whether the
        ' target was ever created before closing it.
        Dim _peer As UdpTarget = Nothing

        Try

            Dim _Modelo As String,
                _Data_Modulo As String
            Dim _Prints_Total As Integer
            Dim _Varbind As Object
            Dim _PDU As Pdu
            Dim _Hora As String,
                _Descr_Printer As String,
                _Estado_Impressora As String
            Dim _Status_Code As String
            Dim _param As AgentParameters
            Dim _Data As String

            ' The community string becomes the OctetString credential in AgentParameters. The SNMP
            ' version is set on the same object in the Select below.
            Dim _surl As OctetString = New OctetString(_Community)

            _param = New AgentParameters(_surl)

            Dim _Database As String = ResourceStrings.GetString(82443000)
            Dim _Instance As String = ResourceStrings.GetString(82437233)

            _Data_Modulo = Format(Date.Now, ResourceStrings.GetString(82439080))
            _Data = Format(Date.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            _detailLines.Clear()

            ' The version text is uppercased and trimmed before matching, so letter case and
            ' surrounding spaces in the caller's value make no difference. If no case matches,
            ' _param.Version keeps its AgentParameters default. The packet objects created here
            ' are overwritten by the Request result, so only the Version assignment affects the
            ' request.
            Select Case (_Version.ToUpper().Trim)

                Case ResourceStrings.GetString(82414588)

                    _param.Version = SnmpVersion.Ver1
                    _Varbind = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)

                    _param.Version = SnmpVersion.Ver2
                    _Varbind = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)

                    _param.Version = SnmpVersion.Ver3
                    _Varbind = New SnmpV3Packet

            End Select

            ' _Name is used directly as the agent's IP address for the UDP target.
            Dim target As IpAddress = New IpAddress(_Name)

            ' SnmpSharpNet's UdpTarget takes the port, the timeout in milliseconds and the retry
            ' count: standard SNMP port 161, a 2000 ms timeout, and one retry.
            _peer = New UdpTarget(target, 161, 2000, 1)

            _PDU = New Pdu(PduType.Get)

            ' The order of these eight entries fixes the indexes read below: 0 description, 1
            ' model, 2 uptime, 3 system name, 4 status code, 5 total prints, 6 printer name, 7
            ' serial. Reordering them changes which value lands in each variable.
            _PDU.VbList.Add(ResourceStrings.GetString(82401073))
            _PDU.VbList.Add(ResourceStrings.GetString(82392063))
            _PDU.VbList.Add(ResourceStrings.GetString(82391976))
            _PDU.VbList.Add(ResourceStrings.GetString(82439209))
            _PDU.VbList.Add(ResourceStrings.GetString(82436139))
            _PDU.VbList.Add(ResourceStrings.GetString(82408234))
            _PDU.VbList.Add(ResourceStrings.GetString(82436187))
            _PDU.VbList.Add(ResourceStrings.GetString(82436163))

            ' Request returns the response packet, which replaces _Varbind. Because _Varbind is
            ' typed Object, all reads below use late-bound CallByName.
            _Varbind = _peer.Request(_PDU, _param)

            _Hora = ResourceStrings.GetString(82408263)
            ' Each value is read through three late-bound gets: a member of the packet, an indexed
            ' member at the list position, and that entry's value member, which is then converted
            ' with ToString.
            _Descr_Printer = CallByName(CallByName(CallByName(_Varbind, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim _finder As String = String.Empty
            Dim _Sys_Name As String = CallByName(CallByName(CallByName(_Varbind, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim _Sys_UpTime As String = CallByName(CallByName(CallByName(_Varbind, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            _Modelo = CallByName(CallByName(CallByName(_Varbind, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' The total at index 5 is converted with CInt. Non-numeric text throws an exception
            ' that is not an SnmpException, so it escapes this method, but Finally still closes
            ' the peer.
            _Prints_Total = CInt(CallByName(CallByName(CallByName(_Varbind, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            ' Three resource-defined substrings are removed before HexToString, and the serial on
            ' the next line gets the same treatment. ProcessDeviceData removes only the last of
            ' these three.
            Dim _Name_Printer As String = HexToString(CallByName(CallByName(CallByName(_Varbind, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim _Serial As String = HexToString(CallByName(CallByName(CallByName(_Varbind, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' This starts empty, so a status code matching none of the cases below sends an empty
            ' state to SaveInventoryReport.
            _Estado_Impressora = String.Empty
            _Status_Code = CallByName(CallByName(CallByName(_Varbind, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' The status text from index 4 is compared as an exact string against five resource
            ' codes, and each match maps to its own state text.
            Select Case _Status_Code

                Case ResourceStrings.GetString(82437027)

                    _Estado_Impressora = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)

                    _Estado_Impressora = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)

                    _Estado_Impressora = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)

                    _Estado_Impressora = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)

                    _Estado_Impressora = ResourceStrings.GetString(82436943)

            End Select

            ' For one device name, another counter is subtracted from the total before the first
            ' line is written. For example, 10000 minus 1500 gives 8500. The reduced total is then
            ' used in the colour and mono splits, the toner queries and the event collection.
            If _deviceName.Equals(ResourceStrings.GetString(82408833)) Then
                _Prints_Total = _Prints_Total - QueryValueInt(_Name, _Community, _Version, ResourceStrings.GetString(82409235))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Data_Modulo & ResourceStrings.GetString(82438990) & _Modelo & ResourceStrings.GetString(82436922) & _Prints_Total)
            Else
                ' All other device names report the total exactly as read from index 5.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Data_Modulo & ResourceStrings.GetString(82438990) & _Modelo & ResourceStrings.GetString(82436922) & _Prints_Total)
            End If

            ' Every counter starts at zero. _Prints_Color_Only and _Prints_Mono_Only keep that
            ' zero unless the device-name branch further down sets them, and they are reported
            ' only in that same case.
            Dim _Copy_Total As Integer = 0
            Dim _Copy_Color As Integer = 0
            Dim _Copy_Mono As Integer = 0
            Dim _Counter_1 As Integer = 0
            Dim _Prints_Color As Integer = 0
            Dim _Prints_Mono As Integer = 0
            Dim _Counter_2 As Integer = 0
            Dim _Copys As Integer = 0
            Dim _Counter_3 As Integer = 0
            Dim _Counter_4 As Integer = 0
            Dim _Counter_5 As Integer = 0
            ' _Prints_Only starts from its own counter. For one device name, it is later replaced
            ' by total prints minus total copies.
            Dim _Prints_Only As Integer = QueryValueInt(_Name, _Community, _Version, ResourceStrings.GetString(82348143))
            Dim _Prints_Color_Only As Integer = 0
            Dim _Prints_Mono_Only As Integer = 0

            ' The default split takes mono as the sum of two counters and colour as the remainder.
            ' For example, a total of 8500 with mono 5000 + 500 = 5500 leaves colour at 3000.
            _Prints_Mono = QueryValueInt(_Name, _Community, _Version, ResourceStrings.GetString(82408471)) + QueryValueInt(_Name, _Community, _Version, ResourceStrings.GetString(82409131))
            _Prints_Color = _Prints_Total - _Prints_Mono

            ' For one model the split is reversed: colour is the sum of four counters and mono is
            ' the remainder. The device-name checks below run later and can override this result.
            If _Modelo.Equals(ResourceStrings.GetString(82348571)) Then
                _Prints_Color = QueryValueInt(_Name, _Community, _Version, ResourceStrings.GetString(82408602)) + QueryValueInt(_Name, _Community, _Version, ResourceStrings.GetString(82408552)) + QueryValueInt(_Name, _Community, _Version, ResourceStrings.GetString(82408829)) + QueryValueInt(_Name, _Community, _Version, ResourceStrings.GetString(82408729))
                _Prints_Mono = _Prints_Total - _Prints_Color
            End If

            ' Copy colour is the sum of six counters, copy mono the sum of two, and the copy total
            ' their sum. A device-name branch below can replace all three.
            _Copy_Color = QueryValueInt(_Name, _Community, _Version, ResourceStrings.GetString(82409081)) + QueryValueInt(_Name, _Community, _Version, ResourceStrings.GetString(82408883)) + QueryValueInt(_Name, _Community, _Version, ResourceStrings.GetString(82409047)) + QueryValueInt(_Name, _Community, _Version, ResourceStrings.GetString(82408997)) + QueryValueInt(_Name, _Community, _Version, ResourceStrings.GetString(82409459)) + QueryValueInt(_Name, _Community, _Version, ResourceStrings.GetString(82409409))
            _Copy_Mono = QueryValueInt(_Name, _Community, _Version, ResourceStrings.GetString(82409375)) + QueryValueInt(_Name, _Community, _Version, ResourceStrings.GetString(82408933))
            _Copy_Total = _Copy_Mono + _Copy_Color

            ' These five counters are reported exactly as read, with no further arithmetic.
            _Counter_2 = QueryValueInt(_Name, _Community, _Version, ResourceStrings.GetString(82409325))
            _Copys = QueryValueInt(_Name, _Community, _Version, ResourceStrings.GetString(82409273))
            _Counter_1 = QueryValueInt(_Name, _Community, _Version, ResourceStrings.GetString(82348687))
            _Counter_3 = QueryValueInt(_Name, _Community, _Version, ResourceStrings.GetString(82348559))
            _Counter_4 = QueryValueInt(_Name, _Community, _Version, ResourceStrings.GetString(82349020))
            _Counter_5 = QueryValueInt(_Name, _Community, _Version, ResourceStrings.GetString(82348973))

            ' For the device name also handled at the first report line, colour is recomputed from
            ' five counters, replacing the earlier split. Mono is then the already reduced total
            ' minus that colour.
            If _deviceName.Equals(ResourceStrings.GetString(82408833)) Then
                _Prints_Color = QueryValueInt(_Name, _Community, _Version, ResourceStrings.GetString(82408602)) + QueryValueInt(_Name, _Community, _Version, ResourceStrings.GetString(82408829)) + QueryValueInt(_Name, _Community, _Version, ResourceStrings.GetString(82408779)) + QueryValueInt(_Name, _Community, _Version, ResourceStrings.GetString(82408552)) + QueryValueInt(_Name, _Community, _Version, ResourceStrings.GetString(82408729))
                _Prints_Mono = _Prints_Total - _Prints_Color
            End If

            ' A second device name gets the same five-counter colour sum, with mono as the
            ' remainder of the total.
            If _deviceName.Equals(ResourceStrings.GetString(82397102)) Then
                _Prints_Color = QueryValueInt(_Name, _Community, _Version, ResourceStrings.GetString(82408602)) + QueryValueInt(_Name, _Community, _Version, ResourceStrings.GetString(82408829)) + QueryValueInt(_Name, _Community, _Version, ResourceStrings.GetString(82408779)) + QueryValueInt(_Name, _Community, _Version, ResourceStrings.GetString(82408552)) + QueryValueInt(_Name, _Community, _Version, ResourceStrings.GetString(82408729))
                _Prints_Mono = _Prints_Total - _Prints_Color
            End If

            ' For that device name, the copy total and copy colour come from their own counters,
            ' and copy mono is the remainder. Print-only values then subtract copies from prints.
            ' For example, colour prints 3000 minus colour copies 800 gives 2200.
            If _deviceName.Equals(ResourceStrings.GetString(82397102)) Then
                _Copy_Total = QueryValueInt(_Name, _Community, _Version, ResourceStrings.GetString(82408518))
                _Copy_Color = QueryValueInt(_Name, _Community, _Version, ResourceStrings.GetString(82408883))
                _Copy_Mono = _Copy_Total - _Copy_Color
                _Prints_Color_Only = _Prints_Color - _Copy_Color
                _Prints_Mono_Only = _Prints_Mono - _Copy_Mono
                _Prints_Only = _Prints_Total - _Copy_Total
            End If

            ' The report continues in a fixed order: mono, colour, prints only, then the
            ' device-specific colour-only and mono-only lines, then copy totals and the five extra
            ' counters.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Data_Modulo & ResourceStrings.GetString(82438990) & _Modelo & ResourceStrings.GetString(82443894) & _Prints_Mono)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Data_Modulo & ResourceStrings.GetString(82438990) & _Modelo & ResourceStrings.GetString(82443870) & _Prints_Color)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Data_Modulo & ResourceStrings.GetString(82438990) & _Modelo & ResourceStrings.GetString(82379870) & _Prints_Only)

            If _deviceName.Equals(ResourceStrings.GetString(82397102)) Then
                ' Only the device name whose copy values were recomputed gets these two lines. For
                ' all other devices they are not written.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Data_Modulo & ResourceStrings.GetString(82438990) & _Modelo & ResourceStrings.GetString(82380147) & _Prints_Color_Only)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Data_Modulo & ResourceStrings.GetString(82438990) & _Modelo & ResourceStrings.GetString(82380173) & _Prints_Mono_Only)
            End If

            ' The copy lines use whichever copy values survived the device-name branch: either the
            ' summed counters or the values read directly.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Data_Modulo & ResourceStrings.GetString(82438990) & _Modelo & ResourceStrings.GetString(82380239) & _Copy_Total)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Data_Modulo & ResourceStrings.GetString(82438990) & _Modelo & ResourceStrings.GetString(82380222) & _Copy_Mono)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Data_Modulo & ResourceStrings.GetString(82438990) & _Modelo & ResourceStrings.GetString(82380196) & _Copy_Color)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Data_Modulo & ResourceStrings.GetString(82438990) & _Modelo & ResourceStrings.GetString(82390642) & _Copys)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Data_Modulo & ResourceStrings.GetString(82438990) & _Modelo & ResourceStrings.GetString(82437485) & _Counter_2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Data_Modulo & ResourceStrings.GetString(82438990) & _Modelo & ResourceStrings.GetString(82392937) & _Counter_1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Data_Modulo & ResourceStrings.GetString(82438990) & _Modelo & ResourceStrings.GetString(82348288) & _Counter_3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Data_Modulo & ResourceStrings.GetString(82438990) & _Modelo & ResourceStrings.GetString(82348780) & _Counter_4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _Data_Modulo & ResourceStrings.GetString(82438990) & _Modelo & ResourceStrings.GetString(82348759) & _Counter_5)

            'Toner Cyan
            QueryTonerLevels(_Name, _Community, _Version, _Data, _Prints_Total, _Prints_Color, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, _Descr_Printer, _Hora, _deviceSerial, _Modelo)

            'Toner Magenta
            QueryTonerLevels(_Name, _Community, _Version, _Data, _Prints_Total, _Prints_Color, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, _Descr_Printer, _Hora, _deviceSerial, _Modelo)

            'Toner Yellow
            QueryTonerLevels(_Name, _Community, _Version, _Data, _Prints_Total, _Prints_Color, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, _Descr_Printer, _Hora, _deviceSerial, _Modelo)

            'Toner Black
            QueryTonerLevels(_Name, _Community, _Version, _Data, _Prints_Total, _Prints_Color, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, _Descr_Printer, _Hora, _deviceSerial, _Modelo)

            'Coleta de Alertas Ativos
            Alertas = GetDeviceAlerts(_Name, _Community, _Version)

            'Coleta de Todos os registro de eventos
            Eventos = _deviceEvents.GetDeviceAlerts(_Name, _Community, _Version, _Modelo, _deviceName, _deviceSerial, _Prints_Total)

            ' Output runs in its own Try, so XML or database failures are logged with the host
            ' name and never reach the SNMP handler. WriteXMLData runs first, so if it fails
            ' SaveInventoryReport is skipped. Here the serial, name and uptime are passed
            ' unchanged, together with the mapped state text.
            Try

                'Cria arquivos XMLs com os registros dos Eventos de Logs e de Os
                WriteXMLData(_Name, _Community, _Version, _Hora, _Descr_Printer, _Modelo, _Data_Modulo)

                'Escreve dados SQL
                SaveInventoryReport(_deviceName, _deviceSerial, _Data_Modulo, _Hora, _Descr_Printer, _Modelo, _finder, _Sys_Name, _Estado_Impressora, _Serial, _Name_Printer, _Name, _Sys_UpTime, _Database, _Instance)

            Catch ex As Exception

                ' This uses the same delimited block as the other output handler, plus a
                ' timestamped line with the host address so the failing device can be identified.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & _Name)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

        Catch SnmpException As SnmpException

            ' An SNMP failure is logged under its own heading resource string along with the host.
            ' Everything after the failing call in the Try is skipped for this device, including
            ' toner levels, alerts and output.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & _Name)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & SnmpException.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        Finally

            ' This runs after success, after either handled error, and when an unhandled exception
            ' leaves the method. It closes the target only if construction got far enough to
            ' assign _peer.
            If _peer IsNot Nothing Then _peer.Close()

        End Try

    End Sub

#End Region

End Class
