' Four routines poll one printer over SNMP and turn the answers into report lines, per-supply
' detail records, alert lists and an inventory entry; they differ only in which counters they read
' and which supplies they record. Each one clears the shared _reportLines and _detailLines, then
' reads the model, location, contact and two hex-encoded text fields, then reads integer counters
' and adds one line per counter to _reportLines. Next it calls RecordDeviceDetail once per supply,
' fills Alertas and Eventos, and finishes with WriteXMLData and SaveInventoryReport. Every query
' reuses the same address, community and version arguments. _deviceName and _deviceSerial are read
' but never assigned here, so they carry whatever the class holds when a routine starts.
Option Strict Off
Option Explicit On
Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Variaveis Privadas"

    '---Objetos

#End Region

#Region "Page Counter and Printer Info"

    ''' <summary>
    ''' Full-colour variant. It writes eleven report lines, two of which carry the sum of two
    ''' queries, and fourteen detail records: toner, drum and developer for cyan, magenta, yellow
    ''' and black, plus waste toner and fuser. The total and colour page counts go separately into
    ''' every detail record.
    ''' </summary>
    Private Sub CollectFullColorSupplies(ByVal DAddress As String, ByVal DCommunity As String, ByVal DVersion As String, ByVal Clean As Boolean)
        ' Only SnmpException is caught here. Any other exception leaves the routine and reaches
        ' the caller, including an OverflowException from the summed counters when the project
        ' keeps integer overflow checks on.
        Try

            ' Every trace entry in this routine passes the same resource string as its first
            ' argument, and routineName below is set from that same string, so log entries and
            ' recorded data carry a matching routine name.
            _logger.TraceLog(ResourceStrings.GetString(82430838), ResourceStrings.GetString(82379739))

            ' DeviceHomolog gets the same resource string in all four routines, so it does not
            ' tell one routine's output from another's.
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' Both lists are cleared first so that they hold only this poll's output. If an
            ' SnmpException is thrown later, whatever was already added stays in them, while
            ' WriteXMLData and SaveInventoryReport are skipped for this device.
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82430838), ResourceStrings.GetString(82379712))
            Dim deviceModel As String
            ' deviceLabel comes from the same resource string in all four routines and is passed
            ' unchanged to RecordDeviceDetail, WriteXMLData and SaveInventoryReport.
            Dim deviceLabel As String = ResourceStrings.GetString(82433345)
            Dim routineName As String = ResourceStrings.GetString(82430838)
            ' The model text is read once and reused in every report line, every detail record,
            ' the event lookup, the XML write and the inventory entry, so one failed read here
            ' stops all of them.
            deviceModel = QueryValueText(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82390088))
            Dim pageCount, colorPageCount As Integer
            Dim sampleDate, reportDate, statusCode As String
            ' The location and contact are fetched up front but used only by SaveInventoryReport
            ' at the end. Location has its commas swapped for '#' there; contact is passed
            ' unchanged.
            Dim deviceLocation As String = QueryValueText(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82439233))
            Dim deviceContact As String = QueryValueText(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82442456))
            ' Every occurrence of one resource string is stripped from the raw text before
            ' HexToString converts it. hexField2 follows the same steps with a different query.
            ' Both results have commas turned into '#' before they are saved.
            Dim hexField1 As String = HexToString(QueryValueText(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim hexField2 As String = HexToString(QueryValueText(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' extraField is never assigned after this, so SaveInventoryReport always receives an
            ' empty string in this position.
            Dim extraField As String = String.Empty

            ' reportDate and sampleDate use different format strings, and each is formatted from
            ' its own read of DateTime.Now. reportDate goes into report lines, the XML write and
            ' the inventory entry; sampleDate goes only to RecordDeviceDetail.
            reportDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            sampleDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' These two constants are read from resources on every call and passed as the last two
            ' arguments of SaveInventoryReport.
            Dim fixedField1 As String = ResourceStrings.GetString(82439336)
            Dim fixedField2 As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82430838), ResourceStrings.GetString(82379703))

            ' pageCount feeds the first report line and the first count argument of every
            ' RecordDeviceDetail call. It is also the only counter handed to the event lookup near
            ' the end.
            pageCount = QueryValueInt(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82439498))
            Dim counter2 As Integer = QueryValueInt(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82345173))
            ' colorPageCount is the second count argument of every RecordDeviceDetail call in this
            ' routine; the other routines pass pageCount in both positions.
            colorPageCount = QueryValueInt(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82342247))
            Dim counter4 As Integer = QueryValueInt(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82342558))
            Dim counter5 As Integer = QueryValueInt(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82342507))
            Dim counter6 As Integer = QueryValueInt(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82345134))
            Dim counter7 As Integer = QueryValueInt(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82345044))
            ' counter8 adds two separate queries, so its report line shows only the total. For
            ' example, 1200 and 300 give 1500. The addition is Integer arithmetic, so a total
            ' above Integer.MaxValue is an overflow, not a wrap.
            Dim counter8 As Integer = QueryValueInt(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82342468)) + QueryValueInt(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82343099))
            Dim counter9 As Integer = QueryValueInt(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82343015))
            ' counter10 is built the same way from a different pair of queries. Its report label
            ' is reused in the other routines, where the counter behind it comes from other
            ' queries.
            Dim counter10 As Integer = QueryValueInt(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82342021)) + QueryValueInt(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82341969))
            Dim counter11 As Integer = QueryValueInt(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82342111))

            _logger.TraceLog(ResourceStrings.GetString(82430838), ResourceStrings.GetString(82379679))

            statusCode = QueryValueText(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82442432))
            Select Case statusCode
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            ' Each line joins _deviceName, _deviceSerial, reportDate and deviceModel with one
            ' shared separator string, then appends a per-counter label string and the counter's
            ' decimal text. With pageCount 15230 the line ends in that label followed by 15230.
            ' The order of these Add calls sets the order of lines in _reportLines.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82436922) & pageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82443894) & counter2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82443870) & colorPageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82343060) & counter4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82343037) & counter5)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437526) & counter6)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437538) & counter7)
            ' This line carries the counter8 sum. The monochrome and waste routines write a line
            ' with the same label but fill it from only the first of these two queries.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82397900) & counter8)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82342960) & counter9)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437485) & counter10)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82390642) & counter11)

            ' From here on, each RecordDeviceDetail call adds to the state shared with the rest of
            ' the class. The report lines above are finished by this point.
            _logger.TraceLog(ResourceStrings.GetString(82430838), ResourceStrings.GetString(82379655))

            ' Each call passes three resource strings, a supply kind and a colour. The first
            ' groups of three strings recur, in the same order, in the other routines but bound to
            ' other supplies. For instance, the second group is magenta toner here, drum in the
            ' monochrome routine and waste toner in the waste routine. So a group follows its
            ' position in the list, not the supply kind.
            RecordDeviceDetail(DAddress, DCommunity, DVersion, sampleDate, pageCount, colorPageCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, routineName, deviceLabel, _deviceSerial, deviceModel)
            RecordDeviceDetail(DAddress, DCommunity, DVersion, sampleDate, pageCount, colorPageCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, routineName, deviceLabel, _deviceSerial, deviceModel)
            RecordDeviceDetail(DAddress, DCommunity, DVersion, sampleDate, pageCount, colorPageCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, routineName, deviceLabel, _deviceSerial, deviceModel)
            RecordDeviceDetail(DAddress, DCommunity, DVersion, sampleDate, pageCount, colorPageCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, routineName, deviceLabel, _deviceSerial, deviceModel)
            ' Waste toner is recorded once and carries Color_Na rather than a colour; the fuser at
            ' the end does the same.
            RecordDeviceDetail(DAddress, DCommunity, DVersion, sampleDate, pageCount, colorPageCount, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, routineName, deviceLabel, _deviceSerial, deviceModel)

            ' The drum records repeat the four colours in the toner order, cyan, magenta, yellow
            ' and black, each with its own three-string group.
            RecordDeviceDetail(DAddress, DCommunity, DVersion, sampleDate, pageCount, colorPageCount, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Cyan, routineName, deviceLabel, _deviceSerial, deviceModel)
            RecordDeviceDetail(DAddress, DCommunity, DVersion, sampleDate, pageCount, colorPageCount, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, routineName, deviceLabel, _deviceSerial, deviceModel)
            RecordDeviceDetail(DAddress, DCommunity, DVersion, sampleDate, pageCount, colorPageCount, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Yellow, routineName, deviceLabel, _deviceSerial, deviceModel)
            RecordDeviceDetail(DAddress, DCommunity, DVersion, sampleDate, pageCount, colorPageCount, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Black, routineName, deviceLabel, _deviceSerial, deviceModel)

            ' The developer records follow the same colour order as toner and drum.
            RecordDeviceDetail(DAddress, DCommunity, DVersion, sampleDate, pageCount, colorPageCount, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Developer, _dh.Color_Cyan, routineName, deviceLabel, _deviceSerial, deviceModel)
            RecordDeviceDetail(DAddress, DCommunity, DVersion, sampleDate, pageCount, colorPageCount, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.Developer, _dh.Color_Magenta, routineName, deviceLabel, _deviceSerial, deviceModel)
            RecordDeviceDetail(DAddress, DCommunity, DVersion, sampleDate, pageCount, colorPageCount, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), _dh.Developer, _dh.Color_Yellow, routineName, deviceLabel, _deviceSerial, deviceModel)
            RecordDeviceDetail(DAddress, DCommunity, DVersion, sampleDate, pageCount, colorPageCount, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), _dh.Developer, _dh.Color_Black, routineName, deviceLabel, _deviceSerial, deviceModel)

            ' The fuser is the last detail record and, like waste toner, is not tied to a colour.
            RecordDeviceDetail(DAddress, DCommunity, DVersion, sampleDate, pageCount, colorPageCount, ResourceStrings.GetString(82410064), ResourceStrings.GetString(82410037), ResourceStrings.GetString(82410006), _dh.Fuser, _dh.Color_Na, routineName, deviceLabel, _deviceSerial, deviceModel)

            ' Alertas comes from this class's own GetDeviceAlerts. Eventos comes from
            ' _deviceEvents, which also receives the model, name, serial and total page count read
            ' above.
            Alertas = GetDeviceAlerts(DAddress, DCommunity, DVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(DAddress, DCommunity, DVersion, deviceModel, _deviceName, _deviceSerial, pageCount)

            'Escreve dados no arquivo XML
            WriteXMLData(DAddress, DCommunity, DVersion, deviceLabel, routineName, deviceModel, reportDate)
            ' Commas in the two hex fields and in the location become '#' before they are passed
            ' on. Every other argument, including the contact, reaches SaveInventoryReport
            ' unchanged, commas and all. The XML write runs first, and both run only when every
            ' earlier query finished without an SnmpException.
            SaveInventoryReport(_deviceName, _deviceSerial, reportDate, deviceLabel, routineName, deviceModel, extraField, deviceContact, String.Empty, hexField1.Replace(","c, "#"c), hexField2.Replace(","c, "#"c), DAddress, deviceLocation.Replace(","c, "#"c), fixedField1, fixedField2)

        Catch myExcept As SnmpException
            'Get a simple exception message
            _logger.TraceLog(ResourceStrings.GetString(82430838), ResourceStrings.GetString(82379631) & myExcept.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Monochrome variant. It writes seven report lines, one of them a sum of two queries, and four
    ''' detail records for black toner, drum, developer and fuser. It reads no colour count, so
    ''' pageCount fills both count positions of RecordDeviceDetail.
    ''' </summary>
    Private Sub CollectMonochromeSupplies(ByVal DAddress As String, ByVal DCommunity As String, ByVal DVersion As String, ByVal Clean As Boolean)
        ' As in the full-colour routine, only SnmpException is handled; everything else propagates
        ' to the caller.
        Try

            _logger.TraceLog(ResourceStrings.GetString(82430813), ResourceStrings.GetString(82379739))

            ' DeviceHomolog, deviceLabel and the list clearing match the full-colour routine
            ' exactly. Only routineName and the trace entries use this routine's own resource
            ' string.
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            ' With both lists cleared here, a failure part-way leaves only this poll's partial
            ' lines behind, never lines from an earlier device.
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82430813), ResourceStrings.GetString(82379712))
            Dim deviceModel As String
            Dim pageCount As Integer
            Dim reportDate As String
            Dim deviceLabel As String = ResourceStrings.GetString(82433345)
            Dim routineName As String = ResourceStrings.GetString(82430813)
            ' The model query is the same one the full-colour routine uses, so the model text
            ' matches whichever routine polls the device.
            deviceModel = QueryValueText(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82390088))
            Dim statusCode, sampleDate As String
            Dim deviceLocation As String = QueryValueText(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82439233))
            Dim deviceContact As String = QueryValueText(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82442456))
            ' The same strip-then-convert steps as in the full-colour routine, using the same two
            ' queries.
            Dim hexField1 As String = HexToString(QueryValueText(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim hexField2 As String = HexToString(QueryValueText(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim extraField As String = String.Empty

            ' The dates use the same two formats as the other routines, so their output lines up
            ' across device types.
            reportDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            sampleDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            Dim fixedField1 As String = ResourceStrings.GetString(82439336)
            Dim fixedField2 As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82430813), ResourceStrings.GetString(82379703))

            ' This routine reads no separate colour count. pageCount alone is used for the first
            ' report line, both count arguments and the event lookup.
            pageCount = QueryValueInt(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82439498))
            ' counter2 and counter3 use the same queries and report labels as counter6 and
            ' counter7 in the full-colour routine, so those lines agree across both routines.
            Dim counter2 As Integer = QueryValueInt(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82345134))
            Dim counter3 As Integer = QueryValueInt(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82345044))
            ' counter4 reads only the first of the two queries that the full-colour routine sums
            ' for counter8, yet it is written under the same report label.
            Dim counter4 As Integer = QueryValueInt(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82342468))
            Dim counter5 As Integer = QueryValueInt(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82343015))
            ' counter6 sums a pair of queries different from the full-colour pair but is written
            ' under the same label. The Integer sum overflows rather than wraps when the total
            ' passes Integer.MaxValue.
            Dim counter6 As Integer = QueryValueInt(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82342942)) + QueryValueInt(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82343403))
            Dim counter7 As Integer = QueryValueInt(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82342111))

            _logger.TraceLog(ResourceStrings.GetString(82430813), ResourceStrings.GetString(82379679))

            statusCode = QueryValueText(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82442432))
            Select Case statusCode
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            ' Same line layout as the full-colour routine. Seven lines are added here, in this
            ' order.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82436922) & pageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437526) & counter2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437538) & counter3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82397900) & counter4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82342960) & counter5)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437485) & counter6)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82390642) & counter7)

            _logger.TraceLog(ResourceStrings.GetString(82430813), ResourceStrings.GetString(82379655))

            ' pageCount is passed in both count positions because this routine has no colour
            ' counter. Each three-string group is the one the full-colour routine uses at the same
            ' position, here bound to black toner, drum, developer and fuser.
            RecordDeviceDetail(DAddress, DCommunity, DVersion, sampleDate, pageCount, pageCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, routineName, deviceLabel, _deviceSerial, deviceModel)
            RecordDeviceDetail(DAddress, DCommunity, DVersion, sampleDate, pageCount, pageCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, routineName, deviceLabel, _deviceSerial, deviceModel)
            RecordDeviceDetail(DAddress, DCommunity, DVersion, sampleDate, pageCount, pageCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Developer, _dh.Color_Black, routineName, deviceLabel, _deviceSerial, deviceModel)
            ' The fuser record uses Color_Na, while the three consumables above it are all tied to
            ' Color_Black.
            RecordDeviceDetail(DAddress, DCommunity, DVersion, sampleDate, pageCount, pageCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Fuser, _dh.Color_Na, routineName, deviceLabel, _deviceSerial, deviceModel)

            ' The alert and event lookups take the same arguments as in the full-colour routine.
            ' The event lookup again gets the total pageCount.
            Alertas = GetDeviceAlerts(DAddress, DCommunity, DVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(DAddress, DCommunity, DVersion, deviceModel, _deviceName, _deviceSerial, pageCount)

            'Escreve dados no arquivo XML
            WriteXMLData(DAddress, DCommunity, DVersion, deviceLabel, routineName, deviceModel, reportDate)
            ' The comma-to-'#' substitution covers the same three values as elsewhere. The save
            ' runs only after the XML write and every detail record have completed.
            SaveInventoryReport(_deviceName, _deviceSerial, reportDate, deviceLabel, routineName, deviceModel, extraField, deviceContact, String.Empty, hexField1.Replace(","c, "#"c), hexField2.Replace(","c, "#"c), DAddress, deviceLocation.Replace(","c, "#"c), fixedField1, fixedField2)

        Catch myExcept As SnmpException
            'Get a simple exception message
            _logger.TraceLog(ResourceStrings.GetString(82430813), ResourceStrings.GetString(82379631) & myExcept.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Variant with a waste-toner record. It writes seven report lines like the monochrome routine,
    ''' but one summed counter comes from its own pair of queries. It then records five supplies:
    ''' black toner, waste toner, drum, developer and fuser.
    ''' </summary>
    Private Sub CollectSuppliesWithWaste(ByVal DAddress As String, ByVal DCommunity As String, ByVal DVersion As String, ByVal Clean As Boolean)
        ' Only SnmpException is handled here; other exceptions propagate.
        Try

            _logger.TraceLog(ResourceStrings.GetString(82430784), ResourceStrings.GetString(82379739))

            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' Clearing the shared lists here keeps this poll's lines apart from any earlier
            ' poll's.
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82430784), ResourceStrings.GetString(82379712))
            Dim deviceModel As String
            Dim pageCount As Integer
            Dim reportDate As String
            Dim deviceLabel As String = ResourceStrings.GetString(82433345)
            Dim routineName As String = ResourceStrings.GetString(82430784)
            ' The model, location, contact and hex fields come from the same queries as in the
            ' other routines.
            deviceModel = QueryValueText(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82390088))
            Dim sampleDate, statusCode As String
            Dim deviceLocation As String = QueryValueText(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82439233))
            Dim deviceContact As String = QueryValueText(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82442456))
            Dim hexField1 As String = HexToString(QueryValueText(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim hexField2 As String = HexToString(QueryValueText(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim extraField As String = String.Empty

            ' Report and sample dates use the same two format strings as the other routines.
            reportDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            sampleDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            Dim fixedField1 As String = ResourceStrings.GetString(82439336)
            Dim fixedField2 As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82430784), ResourceStrings.GetString(82379703))

            ' pageCount is again the only page total. It fills both count positions of
            ' RecordDeviceDetail and goes to the event lookup.
            pageCount = QueryValueInt(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82439498))
            Dim counter2 As Integer = QueryValueInt(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82345134))
            Dim counter3 As Integer = QueryValueInt(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82345044))
            ' counter4 reads the single query the monochrome routine uses, under the label the
            ' full-colour routine gives to its summed counter8.
            Dim counter4 As Integer = QueryValueInt(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82342468))
            Dim counter5 As Integer = QueryValueInt(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82343015))
            ' counter6 adds yet another pair of queries under the label the other routines also
            ' use for their own sums, so the same label carries different sources in each routine.
            ' For example, 40 and 2 give a line ending in 42.
            Dim counter6 As Integer = QueryValueInt(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82343364)) + QueryValueInt(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82343313))
            Dim counter7 As Integer = QueryValueInt(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82342111))

            _logger.TraceLog(ResourceStrings.GetString(82430784), ResourceStrings.GetString(82379679))

            statusCode = QueryValueText(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82442432))
            Select Case statusCode
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            ' Same line layout and label order as the monochrome routine, seven lines in all.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82436922) & pageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437526) & counter2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437538) & counter3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82397900) & counter4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82342960) & counter5)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437485) & counter6)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82390642) & counter7)

            _logger.TraceLog(ResourceStrings.GetString(82430784), ResourceStrings.GetString(82379655))

            ' Five detail records follow. The second three-string group is bound to waste toner
            ' here, whereas the monochrome routine binds it to the drum, so a reordering must keep
            ' each group at its position.
            RecordDeviceDetail(DAddress, DCommunity, DVersion, sampleDate, pageCount, pageCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, routineName, deviceLabel, _deviceSerial, deviceModel)
            ' Waste toner carries Color_Na, like the fuser at the end of this list.
            RecordDeviceDetail(DAddress, DCommunity, DVersion, sampleDate, pageCount, pageCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, routineName, deviceLabel, _deviceSerial, deviceModel)
            RecordDeviceDetail(DAddress, DCommunity, DVersion, sampleDate, pageCount, pageCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Drum_Photoconductor, _dh.Color_Black, routineName, deviceLabel, _deviceSerial, deviceModel)
            RecordDeviceDetail(DAddress, DCommunity, DVersion, sampleDate, pageCount, pageCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Developer, _dh.Color_Black, routineName, deviceLabel, _deviceSerial, deviceModel)
            ' This fuser record reuses the fifth three-string group, which the full-colour routine
            ' binds to waste toner.
            RecordDeviceDetail(DAddress, DCommunity, DVersion, sampleDate, pageCount, pageCount, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Fuser, _dh.Color_Na, routineName, deviceLabel, _deviceSerial, deviceModel)

            ' The alert and event lookups match the other routines. The event lookup receives
            ' pageCount as the only counter.
            Alertas = GetDeviceAlerts(DAddress, DCommunity, DVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(DAddress, DCommunity, DVersion, deviceModel, _deviceName, _deviceSerial, pageCount)

            'Escreve dados no arquivo XML
            WriteXMLData(DAddress, DCommunity, DVersion, deviceLabel, routineName, deviceModel, reportDate)
            ' The save and the comma-to-'#' substitutions match the other routines. They are
            ' reached only when every earlier query completes without an SnmpException.
            SaveInventoryReport(_deviceName, _deviceSerial, reportDate, deviceLabel, routineName, deviceModel, extraField, deviceContact, String.Empty, hexField1.Replace(","c, "#"c), hexField2.Replace(","c, "#"c), DAddress, deviceLocation.Replace(","c, "#"c), fixedField1, fixedField2)

        Catch myExcept As SnmpException
            'Get a simple exception message
            _logger.TraceLog(ResourceStrings.GetString(82430784), ResourceStrings.GetString(82379631) & myExcept.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Minimal variant. It writes six report lines, none of them a sum, and four detail records
    ''' identical in order to the monochrome routine: black toner, drum, developer and fuser.
    ''' </summary>
    Private Sub CollectMinimalSupplies(ByVal DAddress As String, ByVal DCommunity As String, ByVal DVersion As String, ByVal Clean As Boolean)
        ' Only SnmpException is caught; other exceptions leave the routine.
        Try

            _logger.TraceLog(ResourceStrings.GetString(82430775), ResourceStrings.GetString(82379739))

            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' The shared lists are cleared before any query, so a failure part-way leaves only
            ' this poll's partial output.
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82430775), ResourceStrings.GetString(82379712))
            Dim deviceModel As String
            Dim pageCount As Integer
            Dim reportDate As String
            Dim deviceLabel As String = ResourceStrings.GetString(82433345)
            Dim routineName As String = ResourceStrings.GetString(82430775)
            ' The descriptive fields come from the same queries as in the other three routines.
            deviceModel = QueryValueText(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82390088))
            Dim statusCode, sampleDate As String
            Dim deviceLocation As String = QueryValueText(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82439233))
            Dim deviceContact As String = QueryValueText(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82442456))
            Dim hexField1 As String = HexToString(QueryValueText(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim hexField2 As String = HexToString(QueryValueText(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim extraField As String = String.Empty

            ' The same date formats as elsewhere, each formatted from its own read of the clock.
            reportDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            sampleDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            Dim fixedField1 As String = ResourceStrings.GetString(82439336)
            Dim fixedField2 As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82430775), ResourceStrings.GetString(82379703))

            ' pageCount is the single total used for both count arguments and the event lookup.
            pageCount = QueryValueInt(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82439498))
            Dim counter2 As Integer = QueryValueInt(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82345134))
            Dim counter3 As Integer = QueryValueInt(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82345044))
            ' counter4 uses a query and a label that appear in no other routine shown here.
            Dim counter4 As Integer = QueryValueInt(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82343274))
            ' counter5 is a single query written under the label the other routines use for a
            ' summed value, so this line holds one reading rather than a total.
            Dim counter5 As Integer = QueryValueInt(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82342056))
            ' counter6 comes from the same query and label as the last counter in every other
            ' routine.
            Dim counter6 As Integer = QueryValueInt(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82342111))

            _logger.TraceLog(ResourceStrings.GetString(82430775), ResourceStrings.GetString(82379679))

            statusCode = QueryValueText(DAddress, DCommunity, DVersion, ResourceStrings.GetString(82442432))
            Select Case statusCode
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            ' Same line layout as the other routines; six lines are added here, in this order.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82436922) & pageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437526) & counter2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437538) & counter3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82342316) & counter4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437485) & counter5)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82390642) & counter6)

            _logger.TraceLog(ResourceStrings.GetString(82430775), ResourceStrings.GetString(82379655))

            ' The detail records are identical to the monochrome routine's, including the
            ' three-string group at each position and pageCount in both count positions.
            RecordDeviceDetail(DAddress, DCommunity, DVersion, sampleDate, pageCount, pageCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, routineName, deviceLabel, _deviceSerial, deviceModel)
            RecordDeviceDetail(DAddress, DCommunity, DVersion, sampleDate, pageCount, pageCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, routineName, deviceLabel, _deviceSerial, deviceModel)
            RecordDeviceDetail(DAddress, DCommunity, DVersion, sampleDate, pageCount, pageCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Developer, _dh.Color_Black, routineName, deviceLabel, _deviceSerial, deviceModel)
            ' As in the other routines, the fuser record has no colour.
            RecordDeviceDetail(DAddress, DCommunity, DVersion, sampleDate, pageCount, pageCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Fuser, _dh.Color_Na, routineName, deviceLabel, _deviceSerial, deviceModel)

            ' The alert and event lookups are unchanged from the other routines.
            Alertas = GetDeviceAlerts(DAddress, DCommunity, DVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(DAddress, DCommunity, DVersion, deviceModel, _deviceName, _deviceSerial, pageCount)

            'Escreve dados no arquivo XML
            WriteXMLData(DAddress, DCommunity, DVersion, deviceLabel, routineName, deviceModel, reportDate)
            ' The inventory entry is written last, with the same argument order and comma-to-'#'
            ' substitutions as the other three routines.
            SaveInventoryReport(_deviceName, _deviceSerial, reportDate, deviceLabel, routineName, deviceModel, extraField, deviceContact, String.Empty, hexField1.Replace(","c, "#"c), hexField2.Replace(","c, "#"c), DAddress, deviceLocation.Replace(","c, "#"c), fixedField1, fixedField2)

        Catch myExcept As SnmpException
            'Get a simple exception message
            _logger.TraceLog(ResourceStrings.GetString(82430775), ResourceStrings.GetString(82379631) & myExcept.Message)

        End Try
    End Sub

#End Region

End Class
