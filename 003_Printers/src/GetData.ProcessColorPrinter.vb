' Reads identification data, page counters and supply status from a printer over SNMP, then turns
' them into report lines, supply polls, alert data and a saved inventory record, with one routine
' per kind of device. All four routines run the same steps in the same order. They reset the
' shared _reportLines and _detailLines, read text values with QueryValueText and counters with
' QueryValueInt, and append one report line per counter. They then call PollPrinterStatus once per
' supply, gather alerts and events, and finish with WriteXMLData and SaveInventoryReport. They
' differ in which counters they read or add together, which supplies and colors they poll, the
' type and class strings they save, and how failures in the final save are handled. Each routine
' reads the class fields _deviceName and _deviceSerial and writes DeviceHomolog, Alertas and
' Eventos, so the device fields must hold the current device before a routine is called.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports SnmpSharpNet
Imports TorneRo.Resources.Library
Imports System.Management
Imports System.Xml.XPath
Imports System.Text
Imports System.Xml.Serialization
Imports System.Net.Sockets
Imports System.Net.Mail
Imports System.Collections
Partial Public Class GetData

    ''' <summary>
    ''' Handles a device with four toner colors and four drums: six counter lines, eight supply
    ''' polls, then the save. The string passed as the first TraceLog argument is the same resource
    ''' string stored in contatorID, so the trace entries and the saved data carry one tag per
    ''' routine. An SnmpException anywhere outside the save block ends the method after one trace
    ''' entry, and other exception types raised outside that block escape to the caller.
    ''' </summary>
    Private Sub ProcessColorPrinter(ByVal strAddress As String, ByVal strCommunity As String, ByVal strVersion As String, ByVal intVermelho As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82358487), ResourceStrings.GetString(82379739))
            ' All four routines set this class-level value to the same string before any query, so
            ' it keeps that value even when a later query fails.
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' Both shared lists are emptied on every call so that nothing added for a previously
            ' processed device is carried into this one; the clear must come before any Add below.
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82358487), ResourceStrings.GetString(82379712))

            Dim serialNumber As String
            ' VemDaColeta holds the same string in all four routines, while contatorID differs per
            ' routine.
            Dim VemDaColeta As String = ResourceStrings.GetString(82364652)
            Dim contatorID As String = ResourceStrings.GetString(82358487)
            ' serialNumber is the value the device itself reports, kept separate from the
            ' _deviceSerial field; every report line carries both.
            serialNumber = QueryValueText(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82390088))
            Dim intTotalCounter, intSecondCounter As Integer
            Dim agora, hora, strStatusDevice As String
            ' Each QueryValueText call is a separate request to the same address, community and
            ' version, and every identification value is read before any counter.
            Dim strSystemInfo As String = QueryValueText(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82439233))
            Dim strDeviceName As String = QueryValueText(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82442456))
            ' A fixed substring is stripped from the raw reply before HexToString converts it; the
            ' next line treats the second value the same way.
            Dim strHexInfo1 As String = HexToString(QueryValueText(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim strHexInfo2 As String = HexToString(QueryValueText(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Commas are turned into semicolons so that either separator splits the reply. For
            ' example, "A,B;C" gives {"A","B","C"} and the model is "B". A reply with no
            ' separator gives a single element, and the model is then empty.
            Dim modeloArray() As String = QueryValueText(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim strDeviceModel As String = If(modeloArray.Length > 1, modeloArray(1), String.Empty)
            ' agora and hora come from two separate reads of DateTime.Now, so they can differ
            ' slightly. agora stamps the report lines, WriteXMLData and the save, while hora goes
            ' only to PollPrinterStatus.
            agora = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            hora = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))
            ' The color and image-unit routines save one device type string, and the monochrome
            ' and counter-only routines save another.
            Dim strDeviceType As String = ResourceStrings.GetString(82443000)
            Dim strDeviceClass As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82358487), ResourceStrings.GetString(82379703))
            intTotalCounter = QueryValueInt(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82365557))
            Dim intThirdCounter As Integer = QueryValueInt(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82365784))
            intSecondCounter = QueryValueInt(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82365748))
            ' Each of the last three counters adds the replies of two separate queries; for
            ' example, replies of 1200 and 300 give 1500 in the fourth report line. Integer
            ' addition in VB is overflow-checked by default, so a sum above Integer.MaxValue
            ' throws OverflowException, which the SnmpException handler does not catch.
            Dim intFourthCounter As Integer = QueryValueInt(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82365965)) + QueryValueInt(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82366438))
            Dim intFifthCounter As Integer = QueryValueInt(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82366386)) + QueryValueInt(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82366337))
            Dim intSixthCounter As Integer = QueryValueInt(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82366251)) + QueryValueInt(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82369037))

            _logger.TraceLog(ResourceStrings.GetString(82358487), ResourceStrings.GetString(82379679))
            strStatusDevice = QueryValueText(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82442432))
            Select Case strStatusDevice
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            ' Each line joins _deviceName, _deviceSerial, agora and serialNumber with one
            ' separator string, then adds a per-counter label and the number. A total of 1500
            ' appears as the label followed by "1500", because concatenating an Integer uses no
            ' digit grouping.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & agora & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82436922) & intTotalCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & agora & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443870) & intSecondCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & agora & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443894) & intThirdCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & agora & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437538) & intFourthCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & agora & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437526) & intFifthCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & agora & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437485) & intSixthCounter)

            _logger.TraceLog(ResourceStrings.GetString(82358487), ResourceStrings.GetString(82379655))
            ' Eight polls run in a fixed order, toner first and then drum, each for black, yellow,
            ' magenta and cyan. Every call passes the same hora, counters, contatorID, VemDaColeta
            ' and serial values, so only the three query keys and the two supply arguments change
            ' from call to call.
            PollPrinterStatus(strAddress, strCommunity, strVersion, hora, intTotalCounter, intSecondCounter, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, contatorID, VemDaColeta, _deviceSerial, serialNumber)
            PollPrinterStatus(strAddress, strCommunity, strVersion, hora, intTotalCounter, intSecondCounter, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Yellow, contatorID, VemDaColeta, _deviceSerial, serialNumber)
            PollPrinterStatus(strAddress, strCommunity, strVersion, hora, intTotalCounter, intSecondCounter, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, contatorID, VemDaColeta, _deviceSerial, serialNumber)
            PollPrinterStatus(strAddress, strCommunity, strVersion, hora, intTotalCounter, intSecondCounter, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Cyan, contatorID, VemDaColeta, _deviceSerial, serialNumber)
            PollPrinterStatus(strAddress, strCommunity, strVersion, hora, intTotalCounter, intSecondCounter, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, contatorID, VemDaColeta, _deviceSerial, serialNumber)
            PollPrinterStatus(strAddress, strCommunity, strVersion, hora, intTotalCounter, intSecondCounter, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Yellow, contatorID, VemDaColeta, _deviceSerial, serialNumber)
            PollPrinterStatus(strAddress, strCommunity, strVersion, hora, intTotalCounter, intSecondCounter, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, contatorID, VemDaColeta, _deviceSerial, serialNumber)
            PollPrinterStatus(strAddress, strCommunity, strVersion, hora, intTotalCounter, intSecondCounter, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Cyan, contatorID, VemDaColeta, _deviceSerial, serialNumber)

            ' Alertas comes from this class's own GetDeviceAlerts, while Eventos comes from
            ' _deviceEvents, which also receives the serial, device name and total counter. Both
            ' class fields are assigned before WriteXMLData and SaveInventoryReport run.
            Alertas = GetDeviceAlerts(strAddress, strCommunity, strVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(strAddress, strCommunity, strVersion, serialNumber, _deviceName, _deviceSerial, intTotalCounter)

            ' This inner handler catches every exception from the two writers, SnmpException
            ' included. A failure here is therefore written to _errorLog instead of the trace log,
            ' and the method returns normally.
            Try
                WriteXMLData(strAddress, strCommunity, strVersion, VemDaColeta, contatorID, serialNumber, agora)
                ' Commas in the three device-supplied texts are replaced by '#' before saving,
                ' so no comma from the device reaches SaveInventoryReport in those fields.
                SaveInventoryReport(_deviceName, _deviceSerial, agora, VemDaColeta, contatorID, serialNumber, strDeviceModel, strDeviceName, String.Empty, strHexInfo1.Replace(","c, "#"c), strHexInfo2.Replace(","c, "#"c), strAddress, strSystemInfo.Replace(","c, "#"c), strDeviceType, strDeviceClass)
            Catch ex As Exception
                ' The block has four entries. The same string opens and closes it, and the two
                ' middle entries are stamped with the time of the failure rather than with agora;
                ' the second of them carries ex.Message.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch gE As SnmpSharpNet.SnmpException
            ' Reached for an SNMP failure at any earlier step. The remaining queries, polls and
            ' the save are skipped, and _reportLines keeps whatever lines were added before the
            ' failure.
            _logger.TraceLog(ResourceStrings.GetString(82358487), ResourceStrings.GetString(82379631) & gE.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Follows the same sequence as ProcessColorPrinter, reduced to one counter, one report line
    ''' and two polls (black toner and black drum). It uses its own tag string for the trace log and
    ''' contatorID, and the second device type string.
    ''' </summary>
    Private Sub ProcessMonochromePrinter(ByVal strAddress As String, ByVal strCommunity As String, ByVal strVersion As String, ByVal intVermelho As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82358448), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82358448), ResourceStrings.GetString(82379712))

            Dim serialNumber As String
            Dim intTotalCounter As Integer
            Dim strStatusDevice As String
            Dim VemDaColeta As String = ResourceStrings.GetString(82364652)
            Dim contatorID As String = ResourceStrings.GetString(82358448)
            serialNumber = QueryValueText(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82390088))
            Dim agora, hora As String
            Dim strSystemInfo As String = QueryValueText(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82439233))
            Dim strDeviceName As String = QueryValueText(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82442456))
            Dim strHexInfo1 As String = HexToString(QueryValueText(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim strHexInfo2 As String = HexToString(QueryValueText(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' The model is taken the same way as in ProcessColorPrinter: the second element after
            ' splitting on comma or semicolon, or empty when there is none.
            Dim modeloArray() As String = QueryValueText(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim strDeviceModel As String = If(modeloArray.Length > 1, modeloArray(1), String.Empty)
            agora = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            hora = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))
            Dim strDeviceType As String = ResourceStrings.GetString(82439336)
            Dim strDeviceClass As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82358448), ResourceStrings.GetString(82379703))
            intTotalCounter = QueryValueInt(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82365557))

            _logger.TraceLog(ResourceStrings.GetString(82358448), ResourceStrings.GetString(82379679))
            strStatusDevice = QueryValueText(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82442432))
            Select Case strStatusDevice
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            ' Only the total-counter line is produced, using the same label as the first line of
            ' the color routine.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & agora & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82436922) & intTotalCounter)

            _logger.TraceLog(ResourceStrings.GetString(82358448), ResourceStrings.GetString(82379655))
            ' intTotalCounter fills both counter arguments of PollPrinterStatus, where the color
            ' routines pass the total and the second counter.
            PollPrinterStatus(strAddress, strCommunity, strVersion, hora, intTotalCounter, intTotalCounter, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, contatorID, VemDaColeta, _deviceSerial, serialNumber)
            PollPrinterStatus(strAddress, strCommunity, strVersion, hora, intTotalCounter, intTotalCounter, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, contatorID, VemDaColeta, _deviceSerial, serialNumber)

            Alertas = GetDeviceAlerts(strAddress, strCommunity, strVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(strAddress, strCommunity, strVersion, serialNumber, _deviceName, _deviceSerial, intTotalCounter)
            ' Unlike the color routines, there is no inner Try here. An SnmpException from
            ' WriteXMLData or SaveInventoryReport reaches the outer handler and goes to the trace
            ' log, and any other exception from them leaves this method without an _errorLog
            ' entry.
            WriteXMLData(strAddress, strCommunity, strVersion, VemDaColeta, contatorID, serialNumber, agora)
            SaveInventoryReport(_deviceName, _deviceSerial, agora, VemDaColeta, contatorID, serialNumber, strDeviceModel, strDeviceName, String.Empty, strHexInfo1.Replace(","c, "#"c), strHexInfo2.Replace(","c, "#"c), strAddress, strSystemInfo.Replace(","c, "#"c), strDeviceType, strDeviceClass)

        Catch gE As SnmpSharpNet.SnmpException
            ' Writes one trace entry tagged with this routine's own string and returns, the same
            ' as the color routine.
            _logger.TraceLog(ResourceStrings.GetString(82358448), ResourceStrings.GetString(82379631) & gE.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Handles a color device with an image unit instead of drums: three counters read singly with
    ''' no sums, three report lines, four toner polls and one image-unit poll. The save is wrapped
    ''' in the same _errorLog handling as in ProcessColorPrinter.
    ''' </summary>
    Private Sub ProcessColorImageUnitPrinter(ByVal strAddress As String, ByVal strCommunity As String, ByVal strVersion As String, ByVal intVermelho As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82358429), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82358429), ResourceStrings.GetString(82379712))

            Dim serialNumber As String
            Dim VemDaColeta As String = ResourceStrings.GetString(82364652)
            Dim contatorID As String = ResourceStrings.GetString(82358429)
            serialNumber = QueryValueText(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82390088))
            Dim intTotalCounter, intSecondCounter As Integer
            Dim agora, hora, strStatusDevice As String
            Dim strSystemInfo As String = QueryValueText(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82439233))
            Dim strDeviceName As String = QueryValueText(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82442456))
            Dim strHexInfo1 As String = HexToString(QueryValueText(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim strHexInfo2 As String = HexToString(QueryValueText(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim modeloArray() As String = QueryValueText(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim strDeviceModel As String = If(modeloArray.Length > 1, modeloArray(1), String.Empty)
            agora = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            hora = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))
            Dim strDeviceType As String = ResourceStrings.GetString(82443000)
            Dim strDeviceClass As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82358429), ResourceStrings.GetString(82379703))
            ' Only the total, third and second counters are read, so the summed counters and their
            ' three report lines are not produced here.
            intTotalCounter = QueryValueInt(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82365557))
            Dim intThirdCounter As Integer = QueryValueInt(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82365784))
            intSecondCounter = QueryValueInt(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82365748))

            _logger.TraceLog(ResourceStrings.GetString(82358429), ResourceStrings.GetString(82379679))
            strStatusDevice = QueryValueText(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82442432))
            Select Case strStatusDevice
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            ' These three lines use the same labels, in the same order, as the first three lines
            ' of ProcessColorPrinter.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & agora & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82436922) & intTotalCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & agora & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443870) & intSecondCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & agora & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443894) & intThirdCounter)

            _logger.TraceLog(ResourceStrings.GetString(82358429), ResourceStrings.GetString(82379655))
            ' The four toner key groups are the same as in ProcessColorPrinter but paired with
            ' different colors. For example, the first group is recorded as cyan here and black
            ' there, and the fourth as black here and cyan there. Changing a pairing changes which
            ' color a key's readings are stored under.
            PollPrinterStatus(strAddress, strCommunity, strVersion, hora, intTotalCounter, intSecondCounter, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, contatorID, VemDaColeta, _deviceSerial, serialNumber)
            PollPrinterStatus(strAddress, strCommunity, strVersion, hora, intTotalCounter, intSecondCounter, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, contatorID, VemDaColeta, _deviceSerial, serialNumber)
            PollPrinterStatus(strAddress, strCommunity, strVersion, hora, intTotalCounter, intSecondCounter, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, contatorID, VemDaColeta, _deviceSerial, serialNumber)
            PollPrinterStatus(strAddress, strCommunity, strVersion, hora, intTotalCounter, intSecondCounter, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, contatorID, VemDaColeta, _deviceSerial, serialNumber)
            ' The last poll passes Image_Unit with Color_Na and three keys that no other call in
            ' this file uses.
            PollPrinterStatus(strAddress, strCommunity, strVersion, hora, intTotalCounter, intSecondCounter, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Image_Unit, _dh.Color_Na, contatorID, VemDaColeta, _deviceSerial, serialNumber)

            Alertas = GetDeviceAlerts(strAddress, strCommunity, strVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(strAddress, strCommunity, strVersion, serialNumber, _deviceName, _deviceSerial, intTotalCounter)

            ' As in ProcessColorPrinter, a failure in either writer is logged to _errorLog and
            ' GravaLogError is called, so the exception does not propagate.
            Try
                WriteXMLData(strAddress, strCommunity, strVersion, VemDaColeta, contatorID, serialNumber, agora)
                SaveInventoryReport(_deviceName, _deviceSerial, agora, VemDaColeta, contatorID, serialNumber, strDeviceModel, strDeviceName, String.Empty, strHexInfo1.Replace(","c, "#"c), strHexInfo2.Replace(","c, "#"c), strAddress, strSystemInfo.Replace(","c, "#"c), strDeviceType, strDeviceClass)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch gE As SnmpSharpNet.SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82358429), ResourceStrings.GetString(82379631) & gE.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Reports five counter lines, one of them a sum of three queries, and polls only black toner
    ''' and black drum. Its device class string differs from the one the other three routines save.
    ''' Like the monochrome routine, it has no handler around the save.
    ''' </summary>
    Private Sub ProcessCounterOnlyPrinter(ByVal strAddress As String, ByVal strCommunity As String, ByVal strVersion As String, ByVal intVermelho As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82358404), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82358404), ResourceStrings.GetString(82379712))

            Dim serialNumber, agora As String
            Dim intTotalCounter As Integer
            Dim strStatusDevice As String
            Dim VemDaColeta As String = ResourceStrings.GetString(82364652)
            Dim contatorID As String = ResourceStrings.GetString(82358404)
            serialNumber = QueryValueText(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82390088))
            Dim hora As String
            Dim strSystemInfo As String = QueryValueText(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82439233))
            Dim strDeviceName As String = QueryValueText(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82442456))
            Dim strHexInfo1 As String = HexToString(QueryValueText(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim strHexInfo2 As String = HexToString(QueryValueText(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim modeloArray() As String = QueryValueText(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim strDeviceModel As String = If(modeloArray.Length > 1, modeloArray(1), String.Empty)
            agora = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            hora = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))
            Dim strDeviceType As String = ResourceStrings.GetString(82439336)
            Dim strDeviceClass As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82358404), ResourceStrings.GetString(82379703))
            intTotalCounter = QueryValueInt(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82365557))
            ' The keys for the second and third counters each appear as one half of a two-value
            ' sum in ProcessColorPrinter. Their report lines below reuse that routine's fifth and
            ' fourth labels, so each line shows one part of what the color routine reports as a
            ' sum under the same label.
            Dim intSecondCounter As Integer = QueryValueInt(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82366386))
            Dim intThirdCounter As Integer = QueryValueInt(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82365965))
            ' Three query replies are added; for example, 100 + 40 + 0 gives 140 in the last
            ' report line. One of the three keys also forms part of the sixth sum in
            ' ProcessColorPrinter, and the same overflow check applies to this Integer sum.
            Dim intSumCounter As Integer = QueryValueInt(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82369499)) + QueryValueInt(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82369449)) + QueryValueInt(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82369037))
            Dim intFourthCounter As Integer = QueryValueInt(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82366089))

            _logger.TraceLog(ResourceStrings.GetString(82358404), ResourceStrings.GetString(82379679))
            strStatusDevice = QueryValueText(strAddress, strCommunity, strVersion, ResourceStrings.GetString(82442432))
            Select Case strStatusDevice
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            ' Five lines are written in this order: total, second, third, fourth, sum. The fourth
            ' and sum lines use labels that no other routine in this file uses.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & agora & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82436922) & intTotalCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & agora & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437526) & intSecondCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & agora & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437538) & intThirdCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & agora & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82380239) & intFourthCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & agora & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82396728) & intSumCounter)

            _logger.TraceLog(ResourceStrings.GetString(82358404), ResourceStrings.GetString(82379655))
            ' As in the monochrome routine, the total counter fills both counter arguments of each
            ' poll.
            PollPrinterStatus(strAddress, strCommunity, strVersion, hora, intTotalCounter, intTotalCounter, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, contatorID, VemDaColeta, _deviceSerial, serialNumber)
            PollPrinterStatus(strAddress, strCommunity, strVersion, hora, intTotalCounter, intTotalCounter, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, contatorID, VemDaColeta, _deviceSerial, serialNumber)

            Alertas = GetDeviceAlerts(strAddress, strCommunity, strVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(strAddress, strCommunity, strVersion, serialNumber, _deviceName, _deviceSerial, intTotalCounter)
            ' No inner handler wraps these two calls: an SnmpException from them goes to the outer
            ' handler, other exceptions propagate, and nothing is added to _errorLog.
            WriteXMLData(strAddress, strCommunity, strVersion, VemDaColeta, contatorID, serialNumber, agora)
            SaveInventoryReport(_deviceName, _deviceSerial, agora, VemDaColeta, contatorID, serialNumber, strDeviceModel, strDeviceName, String.Empty, strHexInfo1.Replace(","c, "#"c), strHexInfo2.Replace(","c, "#"c), strAddress, strSystemInfo.Replace(","c, "#"c), strDeviceType, strDeviceClass)

        Catch gE As SnmpSharpNet.SnmpException
            ' Tagged with this routine's own string, so a trace entry shows which of the four
            ' routines hit the SNMP failure.
            _logger.TraceLog(ResourceStrings.GetString(82358404), ResourceStrings.GetString(82379631) & gE.Message)

        End Try
    End Sub

End Class
