' Reads one printer over SNMP and turns the replies into report lines, supply polls, alert lists,
' an XML write and an inventory record, using one routine per device profile. Each routine first
' clears the shared _reportLines and _detailLines buffers and sets DeviceHomolog. It then queries
' location, identity and counters through QueryValueText and QueryValueInt, and appends one line
' per counter to _reportLines. Next it polls each supply through PollPrinterStatus, fills Alertas
' and Eventos, and finally calls WriteXMLData and SaveInventoryReport. The routines differ in
' which counters they read, which supplies they poll, and which exceptions they catch around the
' final writes.
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Private Variables"
#End Region

#Region "Public Variables"

#End Region

#Region "Device Collection"

    ''' <summary>
    ''' Handles the fullest profile, with a total counter, two counter pairs with copy figures,
    ''' three summed counters and an extra counter. It polls four toners, four drums, the fuser,
    ''' waste toner, transfer belt and second bias transfer roll. Because _reportLines and
    ''' _detailLines are cleared here, each call discards whatever an earlier device left in them.
    ''' DebugOn is accepted but not read in this body.
    ''' </summary>
    Private Sub ProcessDeviceFullA(ByVal Device As String, ByVal Notation As String, ByVal Community As String, ByVal DebugOn As Boolean)

        ' The outer handler catches only SnmpException, so any other exception raised before the
        ' final writes leaves this method and reaches the caller.
        Try
            _logger.TraceLog(ResourceStrings.GetString(82358639), ResourceStrings.GetString(82379739))
            ' DeviceHomolog is a shared field, and each of the four routines sets it to the same
            ' resource value before querying.
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' Both buffers are cleared before any query, so the report lines built below belong
            ' only to this device.
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82358639), ResourceStrings.GetString(82379712))

            Dim vLocal As String, vTempo As String
            Dim vTotal As Integer
            ' Every routine uses the same model string. The class string is the resource that also
            ' serves as the trace-log category in this method, so trace entries and saved records
            ' carry the same label.
            Dim vModel As String = ResourceStrings.GetString(82364652)
            Dim vClass As String = ResourceStrings.GetString(82358639)
            ' The location text is read once and reused as the fourth field of every report line.
            ' It is also passed to each supply poll, to the event query, to WriteXMLData and to
            ' SaveInventoryReport.
            vLocal = QueryValueText(Device, Notation, Community, ResourceStrings.GetString(82390088))
            Dim vCounterA As Integer
            Dim vTempor As String, vTextHex As String
            Dim vCounterB As Integer, vCopiesTotal As Integer, vCopiesA As Integer, vCopiesB As Integer
            ' The system text and serial text are read up front and handed unchanged to
            ' SaveInventoryReport at the end. The system text alone has its commas replaced on the
            ' way there.
            Dim vSystemInfo As String = QueryValueText(Device, Notation, Community, ResourceStrings.GetString(82439233))
            Dim vSN As String = QueryValueText(Device, Notation, Community, ResourceStrings.GetString(82442456))
            ' The reply has every occurrence of one resource string removed before HexToString
            ' sees it. Commas in the decoded text are swapped for '#' only when it is passed to
            ' SaveInventoryReport.
            Dim ValueXTostring As String = HexToString(QueryValueText(Device, Notation, Community, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Decodes a second reply the same way as the one above, with a different query string.
            Dim vValueXHTostring As String = HexToString(QueryValueText(Device, Notation, Community, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Commas become semicolons before the split, so both separators count. For a reply of
            ' "a,b;c" the text becomes "a;b;c", splits into three parts, and vUpdt takes "b".
            Dim Updt = QueryValueText(Device, Notation, Community, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' With fewer than two fields, vUpdt is empty.
            Dim vUpdt As String = If(Updt.Length > 1, Updt(1), String.Empty)
            ' The two timestamps come from separate Date.Now reads with different formats. vTempo
            ' goes into the report lines and the saved records, while vTempor goes only to
            ' PollPrinterStatus.
            vTempo = Format(Date.Now, ResourceStrings.GetString(82439080))
            vTempor = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' This account code and name pair is shared by the full, corotron and mono routines,
            ' while ProcessDeviceBasic reads a different pair.
            Dim vAccountCode As String = ResourceStrings.GetString(82443000)
            Dim vAccountName As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82358639), ResourceStrings.GetString(82379703))

            ' Each QueryValueInt call is a separate device request, so the counters below are not
            ' read as one atomic snapshot.
            vTotal = QueryValueInt(Device, Notation, Community, ResourceStrings.GetString(82365557))
            vCounterB = QueryValueInt(Device, Notation, Community, ResourceStrings.GetString(82365784))
            vCounterA = QueryValueInt(Device, Notation, Community, ResourceStrings.GetString(82365748))
            ' Each summed counter adds two separate replies. For example, 1200 and 300 give 1500,
            ' which is written as one report line.
            Dim vSumCounter1 As Integer = QueryValueInt(Device, Notation, Community, ResourceStrings.GetString(82365965)) + QueryValueInt(Device, Notation, Community, ResourceStrings.GetString(82366438))
            Dim vSumCounter2 As Integer = QueryValueInt(Device, Notation, Community, ResourceStrings.GetString(82363674)) + QueryValueInt(Device, Notation, Community, ResourceStrings.GetString(82364150))
            vCopiesTotal = QueryValueInt(Device, Notation, Community, ResourceStrings.GetString(82366089))
            vCopiesA = QueryValueInt(Device, Notation, Community, ResourceStrings.GetString(82366001))
            vCopiesB = QueryValueInt(Device, Notation, Community, ResourceStrings.GetString(82366053))
            Dim vExtraCounter As Integer = QueryValueInt(Device, Notation, Community, ResourceStrings.GetString(82439498))
            ' The print figures are derived by subtraction with no lower bound. A total of 1000
            ' with 300 copies gives 700, but if the copy counter exceeds the total the result is
            ' negative and is reported as such.
            Dim vPrintsTotal As Integer = vTotal - vCopiesTotal
            ' For a counter of 500 with 120 copies, the derived value is 380.
            Dim vPrintsB As Integer = vCounterB - vCopiesB
            Dim vPrintsA As Integer = vCounterA - vCopiesA
            ' This third sum is read after the derived values, yet it is still written as the last
            ' report line.
            Dim vSumCounter3 As Integer = QueryValueInt(Device, Notation, Community, ResourceStrings.GetString(82365696)) + QueryValueInt(Device, Notation, Community, ResourceStrings.GetString(82366175))

            _logger.TraceLog(ResourceStrings.GetString(82358639), ResourceStrings.GetString(82379679))

            vTextHex = QueryValueText(Device, Notation, Community, ResourceStrings.GetString(82442432))
            Select Case vTextHex
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003), ResourceStrings.GetString(82436995)
            End Select

            ' Every report line has the same layout: device name, serial, timestamp and location,
            ' joined by one separator resource. A label resource and an Integer follow, and &
            ' converts the Integer to text. For example, a total of 1000 gives the name, serial,
            ' time and location, then the label, then "1000".
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTempo & ResourceStrings.GetString(82438990) & vLocal & ResourceStrings.GetString(82436922) & vTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTempo & ResourceStrings.GetString(82438990) & vLocal & ResourceStrings.GetString(82443870) & vCounterA)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTempo & ResourceStrings.GetString(82438990) & vLocal & ResourceStrings.GetString(82443894) & vCounterB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTempo & ResourceStrings.GetString(82438990) & vLocal & ResourceStrings.GetString(82437538) & vSumCounter1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTempo & ResourceStrings.GetString(82438990) & vLocal & ResourceStrings.GetString(82437526) & vSumCounter2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTempo & ResourceStrings.GetString(82438990) & vLocal & ResourceStrings.GetString(82380239) & vCopiesTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTempo & ResourceStrings.GetString(82438990) & vLocal & ResourceStrings.GetString(82380196) & vCopiesA)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTempo & ResourceStrings.GetString(82438990) & vLocal & ResourceStrings.GetString(82380222) & vCopiesB)
            ' The extra counter is written between the copy lines and the derived print lines. The
            ' order of these Add calls is the order of lines in _reportLines.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTempo & ResourceStrings.GetString(82438990) & vLocal & ResourceStrings.GetString(82381431) & vExtraCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTempo & ResourceStrings.GetString(82438990) & vLocal & ResourceStrings.GetString(82379870) & vPrintsTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTempo & ResourceStrings.GetString(82438990) & vLocal & ResourceStrings.GetString(82380173) & vPrintsB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTempo & ResourceStrings.GetString(82438990) & vLocal & ResourceStrings.GetString(82380147) & vPrintsA)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTempo & ResourceStrings.GetString(82438990) & vLocal & ResourceStrings.GetString(82437485) & vSumCounter3)

            _logger.TraceLog(ResourceStrings.GetString(82358639), ResourceStrings.GetString(82379655))
            ' Each PollPrinterStatus call carries three resource strings that identify one supply,
            ' plus a supply kind and colour from _dh. The context passed along is vTempor, the
            ' total, counter A, class, model, serial and location. Here the second counter
            ' argument is vCounterA, whereas the basic and mono routines pass vTotal twice.
            PollPrinterStatus(Device, Notation, Community, vTempor, vTotal, vCounterA, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, vClass, vModel, _deviceSerial, vLocal)
            PollPrinterStatus(Device, Notation, Community, vTempor, vTotal, vCounterA, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, vClass, vModel, _deviceSerial, vLocal)
            PollPrinterStatus(Device, Notation, Community, vTempor, vTotal, vCounterA, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, vClass, vModel, _deviceSerial, vLocal)
            PollPrinterStatus(Device, Notation, Community, vTempor, vTotal, vCounterA, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, vClass, vModel, _deviceSerial, vLocal)

            ' The drum polls reuse the same argument pattern with Drum_Photoconductor as the kind,
            ' one call per colour.
            PollPrinterStatus(Device, Notation, Community, vTempor, vTotal, vCounterA, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Black, vClass, vModel, _deviceSerial, vLocal)
            PollPrinterStatus(Device, Notation, Community, vTempor, vTotal, vCounterA, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Cyan, vClass, vModel, _deviceSerial, vLocal)
            PollPrinterStatus(Device, Notation, Community, vTempor, vTotal, vCounterA, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, vClass, vModel, _deviceSerial, vLocal)
            PollPrinterStatus(Device, Notation, Community, vTempor, vTotal, vCounterA, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Yellow, vClass, vModel, _deviceSerial, vLocal)

            ' Supplies without a colour, such as fuser, waste toner, belt and roll, all pass
            ' Color_Na.
            PollPrinterStatus(Device, Notation, Community, vTempor, vTotal, vCounterA, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Fuser, _dh.Color_Na, vClass, vModel, _deviceSerial, vLocal)
            PollPrinterStatus(Device, Notation, Community, vTempor, vTotal, vCounterA, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Waste_Toner, _dh.Color_Na, vClass, vModel, _deviceSerial, vLocal)
            ' CStr converts the _dh value to String before it is passed as the kind.
            PollPrinterStatus(Device, Notation, Community, vTempor, vTotal, vCounterA, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), CStr(_dh.Xerox_Transfer_Belt), _dh.Color_Na, vClass, vModel, _deviceSerial, vLocal)
            PollPrinterStatus(Device, Notation, Community, vTempor, vTotal, vCounterA, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), CStr(_dh.Xerox_Second_Bias_Transfer_Roll), _dh.Color_Na, vClass, vModel, _deviceSerial, vLocal)

            ' Alerts come from two sources. GetDeviceAlerts in this class fills Alertas, and the
            ' _deviceEvents object fills Eventos, receiving extra context such as location, name,
            ' serial and total count.
            Alertas = GetDeviceAlerts(Device, Notation, Community)
            Eventos = _deviceEvents.GetDeviceAlerts(Device, Notation, Community, vLocal, _deviceName, _deviceSerial, vTotal)

            ' The inner handler wraps only the XML write and the inventory save. A failure in
            ' either is logged rather than propagated, so the SNMP handler above never sees it.
            Try
                WriteXMLData(Device, Notation, Community, vModel, vClass, vLocal, vTempo)
                ' Commas are replaced with '#' in the two decoded strings and in the system text,
                ' so a value such as "a,b" arrives as "a#b". The serial and update text pass
                ' through unchanged.
                SaveInventoryReport(_deviceName, _deviceSerial, vTempo, vModel, vClass, vLocal, vUpdt, vSN, String.Empty, ValueXTostring.Replace(","c, "#"c), vValueXHTostring.Replace(","c, "#"c), Device, vSystemInfo.Replace(","c, "#"c), vAccountCode, vAccountName)
            Catch ex As Exception
                ' Four entries are added per failure, in this order: a framing resource, a
                ' timestamped resource, a timestamped resource followed by ex.Message, and the
                ' framing resource again.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError is called after the entries are added, so it can see the four
                ' lines just appended to _errorLog.
                GravaLogError()
            End Try
        Catch ex As SnmpException
            ' An SnmpException from any query in this method ends it here. Anything already
            ' appended to _reportLines stays, and later steps such as polls, alerts and saves are
            ' skipped.
            _logger.TraceLog(ResourceStrings.GetString(82358639), ResourceStrings.GetString(82379631) + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Handles a reduced profile. It reads a total, two single counters and one summed counter,
    ''' then polls only black toner and black drum. Unlike the full, corotron and mono routines, it
    ''' has no inner handler around the final writes.
    ''' </summary>
    Private Sub ProcessDeviceBasic(ByVal Device As String, ByVal Notation As String, ByVal Community As String, ByVal DebugOn As Boolean)

        Try

            _logger.TraceLog(ResourceStrings.GetString(82358600), ResourceStrings.GetString(82379739))
            ' Sets the same shared DeviceHomolog value as the other routines before querying.
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82358600), ResourceStrings.GetString(82379712))
            Dim vLocal As String, vTempo As String
            Dim vTotal As Integer
            Dim vTextHex As String
            Dim vModel As String = ResourceStrings.GetString(82364652)
            ' The class value here is the same resource used as this method's trace category.
            Dim vClass As String = ResourceStrings.GetString(82358600)

            vLocal = QueryValueText(Device, Notation, Community, ResourceStrings.GetString(82390088))
            Dim vTempor As String
            Dim vSystemInfo As String = QueryValueText(Device, Notation, Community, ResourceStrings.GetString(82439233))
            Dim vSN As String = QueryValueText(Device, Notation, Community, ResourceStrings.GetString(82442456))
            ' The reply is stripped of the same resource string and decoded with HexToString, as
            ' in ProcessDeviceFullA.
            Dim ValueXTostring As String = HexToString(QueryValueText(Device, Notation, Community, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim vValueXHTostring As String = HexToString(QueryValueText(Device, Notation, Community, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim Updt = QueryValueText(Device, Notation, Community, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' If the split yields fewer than two parts, vUpdt is empty.
            Dim vUpdt As String = If(Updt.Length > 1, Updt(1), String.Empty)
            vTempo = Format(Date.Now, ResourceStrings.GetString(82439080))
            vTempor = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' This account code and name come from resources that differ from those read by the
            ' other three routines.
            Dim vAccountCode As String = ResourceStrings.GetString(82439336)
            Dim vAccountName As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82358600), ResourceStrings.GetString(82379703))
            vTotal = QueryValueInt(Device, Notation, Community, ResourceStrings.GetString(82365557))
            ' Counter A and counter B here are read with different query strings from the counters
            ' of the same names in ProcessDeviceFullA. The counter B query is one of the two
            ' addends of the first summed counter in that method.
            Dim vCounterA As Integer = QueryValueInt(Device, Notation, Community, ResourceStrings.GetString(82362566))
            Dim vCounterB As Integer = QueryValueInt(Device, Notation, Community, ResourceStrings.GetString(82365965))
            ' Adds two replies, for example 40 and 60, giving 100, which becomes the last report
            ' line.
            Dim vSumCounter As Integer = QueryValueInt(Device, Notation, Community, ResourceStrings.GetString(82370551)) + QueryValueInt(Device, Notation, Community, ResourceStrings.GetString(82370499))

            _logger.TraceLog(ResourceStrings.GetString(82358600), ResourceStrings.GetString(82379679))

            vTextHex = QueryValueText(Device, Notation, Community, ResourceStrings.GetString(82442432))
            Select Case vTextHex
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003), ResourceStrings.GetString(82436995)
            End Select

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTempo & ResourceStrings.GetString(82438990) & vLocal & ResourceStrings.GetString(82436922) & vTotal)
            ' Counter A is written with the label resource that ProcessDeviceFullA uses for its
            ' second sum, and counter B with the label used there for its first sum.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTempo & ResourceStrings.GetString(82438990) & vLocal & ResourceStrings.GetString(82437526) & vCounterA)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTempo & ResourceStrings.GetString(82438990) & vLocal & ResourceStrings.GetString(82437538) & vCounterB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTempo & ResourceStrings.GetString(82438990) & vLocal & ResourceStrings.GetString(82396728) & vSumCounter)

            _logger.TraceLog(ResourceStrings.GetString(82358600), ResourceStrings.GetString(82379655))

            ' vTotal fills both counter arguments, because no separate counter is passed to the
            ' polls in this profile.
            PollPrinterStatus(Device, Notation, Community, vTempor, vTotal, vTotal, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, vClass, vModel, _deviceSerial, vLocal)
            ' The second poll reuses the triple that ProcessDeviceFullA pairs with cyan toner,
            ' recorded here as the black drum.
            PollPrinterStatus(Device, Notation, Community, vTempor, vTotal, vTotal, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, vClass, vModel, _deviceSerial, vLocal)

            ' Both alert lists are replaced on each call, so they hold only this device's results
            ' afterwards.
            Alertas = GetDeviceAlerts(Device, Notation, Community)
            Eventos = _deviceEvents.GetDeviceAlerts(Device, Notation, Community, vLocal, _deviceName, _deviceSerial, vTotal)

            ' With no inner handler, an exception from WriteXMLData or SaveInventoryReport is
            ' caught only if it is an SnmpException. Any other exception leaves the method, and
            ' _errorLog is not written.
            WriteXMLData(Device, Notation, Community, vModel, vClass, vLocal, vTempo)
            ' The arguments follow the same order and comma-to-'#' replacement as in the other
            ' routines.
            SaveInventoryReport(_deviceName, _deviceSerial, vTempo, vModel, vClass, vLocal, vUpdt, vSN, String.Empty, ValueXTostring.Replace(","c, "#"c), vValueXHTostring.Replace(","c, "#"c), Device, vSystemInfo.Replace(","c, "#"c), vAccountCode, vAccountName)
        Catch ex As SnmpException
            ' Only SnmpException is handled here, and it is traced with the message appended.
            _logger.TraceLog(ResourceStrings.GetString(82358600), ResourceStrings.GetString(82379631) + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Handles a profile that reads the same counters and writes the same report lines as
    ''' ProcessDeviceFullA. It differs in the supplies polled: five toners including Color_Black_K2,
    ''' waste toner, four drums, the fuser and the charge corotron. The final writes are guarded the
    ''' same way as in the full routine.
    ''' </summary>
    Private Sub ProcessDeviceCorotron(ByVal Device As String, ByVal Notation As String, ByVal Community As String, ByVal DebugOn As Boolean)

        Try

            _logger.TraceLog(ResourceStrings.GetString(82358580), ResourceStrings.GetString(82379739))

            ' Sets the same shared DeviceHomolog value as the other routines, then clears both
            ' line buffers before any query.
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82358580), ResourceStrings.GetString(82379712))

            Dim vLocal As String, vTempo As String
            Dim vTotal As Integer
            Dim vModel As String = ResourceStrings.GetString(82364652)
            ' The class value matches this method's trace category resource, so records and trace
            ' entries share one label.
            Dim vClass As String = ResourceStrings.GetString(82358580)
            vLocal = QueryValueText(Device, Notation, Community, ResourceStrings.GetString(82390088))
            Dim vCounterA As Integer
            Dim vTempor As String, vTextHex As String
            Dim vCounterB As Integer, vCopiesTotal As Integer, vCopiesA As Integer, vCopiesB As Integer
            Dim vSystemInfo As String = QueryValueText(Device, Notation, Community, ResourceStrings.GetString(82439233))
            Dim vSN As String = QueryValueText(Device, Notation, Community, ResourceStrings.GetString(82442456))
            Dim ValueXTostring As String = HexToString(QueryValueText(Device, Notation, Community, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim vValueXHTostring As String = HexToString(QueryValueText(Device, Notation, Community, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' The update field is taken the same way as elsewhere: commas become semicolons, and
            ' the second part is used or left empty.
            Dim Updt = QueryValueText(Device, Notation, Community, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim vUpdt As String = If(Updt.Length > 1, Updt(1), String.Empty)
            vTempo = Format(Date.Now, ResourceStrings.GetString(82439080))
            vTempor = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' Uses the same account code and name resources as the full and mono routines.
            Dim vAccountCode As String = ResourceStrings.GetString(82443000)
            Dim vAccountName As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82358580), ResourceStrings.GetString(82379703))

            ' The counter queries match ProcessDeviceFullA one for one, so the derived print
            ' values follow the same subtraction with no lower bound.
            vTotal = QueryValueInt(Device, Notation, Community, ResourceStrings.GetString(82365557))
            vCounterB = QueryValueInt(Device, Notation, Community, ResourceStrings.GetString(82365784))
            vCounterA = QueryValueInt(Device, Notation, Community, ResourceStrings.GetString(82365748))
            Dim vSumCounter1 As Integer = QueryValueInt(Device, Notation, Community, ResourceStrings.GetString(82365965)) + QueryValueInt(Device, Notation, Community, ResourceStrings.GetString(82366438))
            Dim vSumCounter2 As Integer = QueryValueInt(Device, Notation, Community, ResourceStrings.GetString(82363674)) + QueryValueInt(Device, Notation, Community, ResourceStrings.GetString(82364150))
            vCopiesTotal = QueryValueInt(Device, Notation, Community, ResourceStrings.GetString(82366089))
            vCopiesA = QueryValueInt(Device, Notation, Community, ResourceStrings.GetString(82366001))
            vCopiesB = QueryValueInt(Device, Notation, Community, ResourceStrings.GetString(82366053))
            Dim vExtraCounter As Integer = QueryValueInt(Device, Notation, Community, ResourceStrings.GetString(82439498))
            ' For example, a total of 2000 with 800 copies gives 1200.
            Dim vPrintsTotal As Integer = vTotal - vCopiesTotal
            Dim vPrintsB As Integer = vCounterB - vCopiesB
            Dim vPrintsA As Integer = vCounterA - vCopiesA
            Dim vSumCounter3 As Integer = QueryValueInt(Device, Notation, Community, ResourceStrings.GetString(82365696)) + QueryValueInt(Device, Notation, Community, ResourceStrings.GetString(82366175))

            _logger.TraceLog(ResourceStrings.GetString(82358580), ResourceStrings.GetString(82379679))

            vTextHex = QueryValueText(Device, Notation, Community, ResourceStrings.GetString(82442432))

            Select Case vTextHex
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003), ResourceStrings.GetString(82436995)
            End Select

            ' The thirteen report lines appear in the same order and with the same labels as in
            ' ProcessDeviceFullA.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTempo & ResourceStrings.GetString(82438990) & vLocal & ResourceStrings.GetString(82436922) & vTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTempo & ResourceStrings.GetString(82438990) & vLocal & ResourceStrings.GetString(82443870) & vCounterA)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTempo & ResourceStrings.GetString(82438990) & vLocal & ResourceStrings.GetString(82443894) & vCounterB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTempo & ResourceStrings.GetString(82438990) & vLocal & ResourceStrings.GetString(82437538) & vSumCounter1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTempo & ResourceStrings.GetString(82438990) & vLocal & ResourceStrings.GetString(82437526) & vSumCounter2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTempo & ResourceStrings.GetString(82438990) & vLocal & ResourceStrings.GetString(82380239) & vCopiesTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTempo & ResourceStrings.GetString(82438990) & vLocal & ResourceStrings.GetString(82380196) & vCopiesA)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTempo & ResourceStrings.GetString(82438990) & vLocal & ResourceStrings.GetString(82380222) & vCopiesB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTempo & ResourceStrings.GetString(82438990) & vLocal & ResourceStrings.GetString(82381431) & vExtraCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTempo & ResourceStrings.GetString(82438990) & vLocal & ResourceStrings.GetString(82379870) & vPrintsTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTempo & ResourceStrings.GetString(82438990) & vLocal & ResourceStrings.GetString(82380173) & vPrintsB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTempo & ResourceStrings.GetString(82438990) & vLocal & ResourceStrings.GetString(82380147) & vPrintsA)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTempo & ResourceStrings.GetString(82438990) & vLocal & ResourceStrings.GetString(82437485) & vSumCounter3)

            _logger.TraceLog(ResourceStrings.GetString(82358580), ResourceStrings.GetString(82379655))

            ' The query triples are the same as in ProcessDeviceFullA, but they are paired with
            ' different colours here. For example, this triple is reported as yellow toner, while
            ' the full routine reports it as cyan. Each triple must stay with its kind and colour
            ' when edited.
            PollPrinterStatus(Device, Notation, Community, vTempor, vTotal, vCounterA, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Yellow, vClass, vModel, _deviceSerial, vLocal)
            PollPrinterStatus(Device, Notation, Community, vTempor, vTotal, vCounterA, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, vClass, vModel, _deviceSerial, vLocal)
            PollPrinterStatus(Device, Notation, Community, vTempor, vTotal, vCounterA, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Cyan, vClass, vModel, _deviceSerial, vLocal)
            ' The black toner poll uses its own triple instead of the one the full routine uses
            ' for black.
            PollPrinterStatus(Device, Notation, Community, vTempor, vTotal, vCounterA, ResourceStrings.GetString(82369959), ResourceStrings.GetString(82369912), ResourceStrings.GetString(82369885), _dh.Toner, _dh.Color_Black, vClass, vModel, _deviceSerial, vLocal)
            ' A second black toner is polled under Color_Black_K2 with a separate triple, so two
            ' black toner results come from this profile.
            PollPrinterStatus(Device, Notation, Community, vTempor, vTotal, vCounterA, ResourceStrings.GetString(82369854), ResourceStrings.GetString(82369811), ResourceStrings.GetString(82370292), _dh.Toner, _dh.Color_Black_K2, vClass, vModel, _deviceSerial, vLocal)

            ' This triple is used for the black drum in ProcessDeviceFullA, but here it reports
            ' waste toner.
            PollPrinterStatus(Device, Notation, Community, vTempor, vTotal, vCounterA, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, vClass, vModel, _deviceSerial, vLocal)
            PollPrinterStatus(Device, Notation, Community, vTempor, vTotal, vCounterA, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, vClass, vModel, _deviceSerial, vLocal)
            PollPrinterStatus(Device, Notation, Community, vTempor, vTotal, vCounterA, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Yellow, vClass, vModel, _deviceSerial, vLocal)
            PollPrinterStatus(Device, Notation, Community, vTempor, vTotal, vCounterA, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, vClass, vModel, _deviceSerial, vLocal)
            ' The four drum polls run black, yellow, magenta and cyan. That is a different colour
            ' order from the full routine, using the same triples.
            PollPrinterStatus(Device, Notation, Community, vTempor, vTotal, vCounterA, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Cyan, vClass, vModel, _deviceSerial, vLocal)

            ' The fuser poll reuses the triple that ProcessDeviceFullA uses for its second bias
            ' transfer roll.
            PollPrinterStatus(Device, Notation, Community, vTempor, vTotal, vCounterA, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), _dh.Fuser, _dh.Color_Na, vClass, vModel, _deviceSerial, vLocal)
            ' CStr converts the charge corotron value from _dh to String before the call.
            PollPrinterStatus(Device, Notation, Community, vTempor, vTotal, vCounterA, ResourceStrings.GetString(82368161), ResourceStrings.GetString(82368130), ResourceStrings.GetString(82368103), CStr(_dh.Xerox_Charge_Corotron), _dh.Color_Na, vClass, vModel, _deviceSerial, vLocal)

            ' The alert lists are refreshed after all polls, with vTotal passed as context for the
            ' events query.
            Alertas = GetDeviceAlerts(Device, Notation, Community)
            Eventos = _deviceEvents.GetDeviceAlerts(Device, Notation, Community, vLocal, _deviceName, _deviceSerial, vTotal)

            ' Failures in the XML write or the inventory save are caught here, logged and passed
            ' to GravaLogError, without reaching the SNMP handler.
            Try
                WriteXMLData(Device, Notation, Community, vModel, vClass, vLocal, vTempo)
                SaveInventoryReport(_deviceName, _deviceSerial, vTempo, vModel, vClass, vLocal, vUpdt, vSN, String.Empty, ValueXTostring.Replace(","c, "#"c), vValueXHTostring.Replace(","c, "#"c), Device, vSystemInfo.Replace(","c, "#"c), vAccountCode, vAccountName)
            Catch ex As Exception
                ' Adds the same four-line framed entry to _errorLog as the full routine,
                ' timestamped with the same format as vTempo.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException
            ' An SnmpException from any query ends the method here. Lines already added stay in
            ' _reportLines, and later polls and saves are skipped.
            _logger.TraceLog(ResourceStrings.GetString(82358580), ResourceStrings.GetString(82379631) + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the smallest profile. It reads only the total counter, writes a single report line,
    ''' and polls black toner and black drum. It still reads all the identity fields and performs
    ''' the guarded final writes like the full routine.
    ''' </summary>
    Private Sub ProcessDeviceMono(ByVal Device As String, ByVal Notation As String, ByVal Community As String, ByVal DebugOn As Boolean)

        Try

            _logger.TraceLog(ResourceStrings.GetString(82358553), ResourceStrings.GetString(82379739))
            ' Sets the same shared DeviceHomolog value and clears both buffers, as the other
            ' routines do.
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82358553), ResourceStrings.GetString(82379712))

            Dim vLocal As String
            Dim vTotal As Integer
            Dim vTextHex As String
            Dim vModel As String = ResourceStrings.GetString(82364652)
            ' The class value is this method's trace category resource.
            Dim vClass As String = ResourceStrings.GetString(82358553)

            vLocal = QueryValueText(Device, Notation, Community, ResourceStrings.GetString(82390088))
            Dim vTempo As String, vTempor As String
            Dim vSystemInfo As String = QueryValueText(Device, Notation, Community, ResourceStrings.GetString(82439233))
            Dim vSN As String = QueryValueText(Device, Notation, Community, ResourceStrings.GetString(82442456))
            ' The same strip-and-decode step as in the other routines is applied to both replies.
            Dim ValueXTostring As String = HexToString(QueryValueText(Device, Notation, Community, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim vValueXHTostring As String = HexToString(QueryValueText(Device, Notation, Community, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Updt = QueryValueText(Device, Notation, Community, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' With a reply of "x,y" the split gives two parts, and vUpdt is "y".
            Dim vUpdt As String = If(Updt.Length > 1, Updt(1), String.Empty)
            vTempo = Format(Date.Now, ResourceStrings.GetString(82439080))
            vTempor = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' Uses the same account code and name resources as the full and corotron routines.
            Dim vAccountCode As String = ResourceStrings.GetString(82443000)
            Dim vAccountName As String = ResourceStrings.GetString(82439333)
            _logger.TraceLog(ResourceStrings.GetString(82358553), ResourceStrings.GetString(82379703))

            ' The total is the only counter read in this profile, and it is reused for the report
            ' line, both polls and the events query.
            vTotal = QueryValueInt(Device, Notation, Community, ResourceStrings.GetString(82365557))

            _logger.TraceLog(ResourceStrings.GetString(82358553), ResourceStrings.GetString(82379679))

            vTextHex = QueryValueText(Device, Notation, Community, ResourceStrings.GetString(82442432))
            Select Case vTextHex
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003), ResourceStrings.GetString(82436995)
            End Select

            ' This is the only report line for this profile, so _reportLines holds exactly one
            ' entry after a successful run.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTempo & ResourceStrings.GetString(82438990) & vLocal & ResourceStrings.GetString(82436922) & vTotal)

            _logger.TraceLog(ResourceStrings.GetString(82358553), ResourceStrings.GetString(82379655))
            ' vTotal fills both counter arguments, as in ProcessDeviceBasic. The two polls use the
            ' same triples and kinds as that routine.
            PollPrinterStatus(Device, Notation, Community, vTempor, vTotal, vTotal, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, vClass, vModel, _deviceSerial, vLocal)
            PollPrinterStatus(Device, Notation, Community, vTempor, vTotal, vTotal, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, vClass, vModel, _deviceSerial, vLocal)

            ' Both alert lists are overwritten with this device's results.
            Alertas = GetDeviceAlerts(Device, Notation, Community)
            Eventos = _deviceEvents.GetDeviceAlerts(Device, Notation, Community, vLocal, _deviceName, _deviceSerial, vTotal)

            ' As in the full and corotron routines, any exception from the two writes is logged
            ' locally instead of propagating.
            Try
                WriteXMLData(Device, Notation, Community, vModel, vClass, vLocal, vTempo)
                SaveInventoryReport(_deviceName, _deviceSerial, vTempo, vModel, vClass, vLocal, vUpdt, vSN, String.Empty, ValueXTostring.Replace(","c, "#"c), vValueXHTostring.Replace(","c, "#"c), Device, vSystemInfo.Replace(","c, "#"c), vAccountCode, vAccountName)
            Catch ex As Exception
                ' Adds the same four framed entries to _errorLog, then GravaLogError is called.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException
            ' An SnmpException from any query is traced with its message, and the remaining steps
            ' are skipped.
            _logger.TraceLog(ResourceStrings.GetString(82358553), ResourceStrings.GetString(82379631) + ex.Message)
        End Try
    End Sub
#End Region

End Class
