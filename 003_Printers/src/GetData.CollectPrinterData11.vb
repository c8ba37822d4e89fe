' Reads a printer's counters, supply levels and identity values over SNMP and passes them to the
' GetData helpers that write reports, supply levels, XML and the inventory record. Both procedures
' follow the same path: clear the shared _reportLines and _detailLines buffers, query the device
' through QueryValueText and QueryValueInt, add one delimited line per counter, record each toner
' and the waste toner, fetch alerts and events, and then run WriteXMLData followed by
' SaveInventoryReport. CollectPrinterData11 builds detail lines and calls SaveSupplyLevel itself.
' CollectPrinterDataTraced hands each supply to RecordSupplyLevels and writes a _logger trace
' entry between stages. Failures go to _errorLog and are flushed by GravaLogError, except the
' outer SnmpException in the traced procedure, which only goes to the trace log.
Imports System.Management
Imports System.Data.SqlClient

Imports System.Math
Imports System.Text
Imports System.Xml
Imports System.ServiceProcess
Imports TorneRo.Resources.Library
Imports TorneRo.Resources.Library.Log
Imports TorneRo.Resources.Library.Printer
Imports SnmpSharpNet
Imports TorneRo.Resources.Library.Email
Imports TorneRo.Resources.Library.Constants
Imports System.Xml.XPath

Partial Public Class GetData

#Region "SNMP Methods"


    '
    ' Get data from SNMP (SnmpSharpNet)
    '
    Private Sub CollectPrinterData11(ByVal printerHost As String, ByVal community As String, ByVal snmpVersion As String, ByVal extendedScan As Boolean)

        ' The outer Try catches only SnmpException, so any other exception type raised outside the
        ' two inner Try blocks is not handled here and passes to the caller.
        Try

            ' deviceModel is read over SNMP further down and passed unchanged to every
            ' SaveSupplyLevel call, to WriteXMLData and to SaveInventoryReport.
            Dim deviceModel As String
            Dim collectDate As String
            Dim collectTime As String

            Dim mText As String

            ' Both report fields are fixed resource strings. They only travel to
            ' SaveInventoryReport and do not depend on the device.
            Dim reportField1 As String = ResourceStrings.GetString(82443000)
            Dim reportField2 As String = ResourceStrings.GetString(82437233)
            '------------------------------------------------------------------------

            collectDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            ' collectDate goes into every report and detail line, the XML and the inventory
            ' record, while collectTime is used only by SaveSupplyLevel; each is formatted from
            ' its own DateTime.Now read.
            collectTime = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' The buffers are class fields shared with the rest of GetData, so they are emptied
            ' here before any line is added for this device; lines left over from an earlier run
            ' are discarded.
            _reportLines.Clear()
            _detailLines.Clear()

            '------------------------------------------------------------------------

            deviceModel = QueryValueText(printerHost, community, snmpVersion, ResourceStrings.GetString(82386066))
            ' This value is a fixed resource string, not something read from the device. It is
            ' passed through unchanged to SaveSupplyLevel, WriteXMLData and
            ' SaveInventoryReport.
            Dim HomologacaoPath = ResourceStrings.GetString(82433409)

            ' SysDescr is passed only to SaveInventoryReport, in the thirteenth position, where
            ' the traced procedure passes the serial number it reads over SNMP.
            Dim SysDescr As String = QueryValueText(printerHost, community, snmpVersion, ResourceStrings.GetString(82347510))

            '------------------------------------------------------------------------
            Dim SysDescr_Nome_Host As String = QueryValueText(printerHost, community, snmpVersion, ResourceStrings.GetString(82442456))

            ' mText keeps this empty value unless the board query below matches one of the five
            ' cases, and SaveInventoryReport receives it either way.
            mText = String.Empty

            '------------------------------------------------------------------------
            Dim SysDescr_Eletronic_Board As String = QueryValueText(printerHost, community, snmpVersion, ResourceStrings.GetString(82442432))
            ' The board text is compared exactly against five resource strings and the first match
            ' sets mText. There is no Case Else, so an empty or unmatched reply leaves mText
            ' empty.
            Select Case SysDescr_Eletronic_Board
                ' Worked case: if the board query returns the same text as resource 82437019, the
                ' second Case matches and mText becomes resource 82436983.
                Case ResourceStrings.GetString(82437027)
                    mText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    mText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    mText = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)
                    mText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    mText = ResourceStrings.GetString(82436943)
            End Select
            '------------------------------------------------------------------------

            Dim ipaddress As String = QueryValueText(printerHost, community, snmpVersion, ResourceStrings.GetString(82357710))

            ' HomologacaoModelo is read from the device and used only as the seventh argument of
            ' SaveInventoryReport.
            Dim HomologacaoModelo As String = QueryValueText(printerHost, community, snmpVersion, ResourceStrings.GetString(82357666))

            '------------------------------------------------------------------------
            Dim SysDescr_PrinterStatusOpr As String = QueryValueText(printerHost, community, snmpVersion, ResourceStrings.GetString(82436163))
            ' Both status values reach SaveInventoryReport exactly as the device returns them. The
            ' traced procedure removes a resource substring from each and converts it with
            ' HexToString first.
            Dim SysDescr_PrinterstatusSupply As String = QueryValueText(printerHost, community, snmpVersion, ResourceStrings.GetString(82436187))

            '--------------------------------------------------------

            Dim Black As Integer = QueryValueInt(printerHost, community, snmpVersion, ResourceStrings.GetString(82346648))
            ' The four colour levels are read as integers. All four feed the report lines, and
            ' Black is also passed to _deviceEvents.GetDeviceAlerts.
            Dim Cyan As Integer = QueryValueInt(printerHost, community, snmpVersion, ResourceStrings.GetString(82352634))
            Dim Magenta As Integer = QueryValueInt(printerHost, community, snmpVersion, ResourceStrings.GetString(82352596))
            Dim Yellow As Integer = QueryValueInt(printerHost, community, snmpVersion, ResourceStrings.GetString(82352558))

            '--------------------------------------------------------
            Dim Waste_Toner As Integer = QueryValueInt(printerHost, community, snmpVersion, ResourceStrings.GetString(82346689))
            ' Olifeed_Collector is the sum of two separate integer queries, for example 40 and 25
            ' give 65, and only the total is written as a report line.
            Dim Olifeed_Collector As Integer = QueryValueInt(printerHost, community, snmpVersion, ResourceStrings.GetString(82352429)) + QueryValueInt(printerHost, community, snmpVersion, ResourceStrings.GetString(82352391))

            ' Fuser_Oil, Rollers and TransferBelt appear only in the report lines below; none of
            ' them reaches SaveSupplyLevel.
            Dim Fuser_Oil As Integer = QueryValueInt(printerHost, community, snmpVersion, ResourceStrings.GetString(82356658))
            Dim Rollers As Integer = QueryValueInt(printerHost, community, snmpVersion, ResourceStrings.GetString(82356620))
            Dim TransferBelt As Integer = QueryValueInt(printerHost, community, snmpVersion, ResourceStrings.GetString(82354508))

            ' Each report line joins device name, serial, collect date and IP address with one
            ' shared separator resource string, then a label resource string for the counter
            ' placed directly before the number converted by CType. Nine lines are added in a
            ' fixed order, Black, Cyan, Magenta, Yellow, waste toner, transfer belt, rollers,
            ' fuser oil and the summed counter.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + collectDate + ResourceStrings.GetString(82438990) + ipaddress + ResourceStrings.GetString(82436922) + CType(Black, String))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + collectDate + ResourceStrings.GetString(82438990) + ipaddress + ResourceStrings.GetString(82443894) + CType(Cyan, String))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + collectDate + ResourceStrings.GetString(82438990) + ipaddress + ResourceStrings.GetString(82443870) + CType(Magenta, String))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + collectDate + ResourceStrings.GetString(82438990) + ipaddress + ResourceStrings.GetString(82437526) + CType(Yellow, String))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + collectDate + ResourceStrings.GetString(82438990) + ipaddress + ResourceStrings.GetString(82437538) + CType(Waste_Toner, String))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + collectDate + ResourceStrings.GetString(82438990) + ipaddress + ResourceStrings.GetString(82437499) + CType(TransferBelt, String))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + collectDate + ResourceStrings.GetString(82438990) + ipaddress + ResourceStrings.GetString(82380239) + CType(Rollers, String))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + collectDate + ResourceStrings.GetString(82438990) + ipaddress + ResourceStrings.GetString(82390642) + CType(Fuser_Oil, String))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + collectDate + ResourceStrings.GetString(82438990) + ipaddress + ResourceStrings.GetString(82437485) + CType(Olifeed_Collector, String))

            ' This inner Try wraps only the per-supply section. A failure here logs the error and
            ' skips the remaining supplies, but alerts, events, XML and the inventory record still
            ' run afterwards.
            Try

                '------------------------------------------------------------------------
                'Black 
                '------------------------------------------------------------------------
                Dim Ink_Type As String = QueryValueText(printerHost, community, snmpVersion, ResourceStrings.GetString(82351658))

                ' lang and SysDescrOID_Serial_Support are reset to empty in every block, so their
                ' two detail fields are always blank, but the separators keep the later fields in
                ' fixed positions.
                Dim lang As String = String.Empty

                Dim SysDescrOID_Serial_Support As String = String.Empty

                ' Infinity holds the supply type taken from _dh. It is _dh.Toner for the four
                ' colour blocks and _dh.Waste_Toner for the waste block, and the same value is
                ' passed to SaveSupplyLevel as the type argument.
                Dim Infinity As String = _dh.Toner

                ' qtd_inst is queried separately for each supply and is used both in the detail
                ' line and as the last argument of SaveSupplyLevel.
                Dim qtd_inst As Integer = QueryValueInt(printerHost, community, snmpVersion, ResourceStrings.GetString(82346378))

                Dim color As String = _dh.Color_Black
                ' A detail line has eleven fields joined by ten copies of the same separator:
                ' name, serial, date, IP, level, ink type, two empty fields, supply type, qtd_inst
                ' and colour.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + collectDate + ResourceStrings.GetString(82438990) + ipaddress + ResourceStrings.GetString(82438990) + CType(Black, String) + ResourceStrings.GetString(82438990) + Ink_Type + ResourceStrings.GetString(82438990) + lang + ResourceStrings.GetString(82438990) + SysDescrOID_Serial_Support + ResourceStrings.GetString(82438990) + Infinity + ResourceStrings.GetString(82438990) + CType(qtd_inst, String) + ResourceStrings.GetString(82438990) + color)
                ' SaveSupplyLevel receives collectTime rather than collectDate, the model read
                ' over SNMP, the fixed path string, and the document serial from
                ' _dh.Spl_Serial_Doc converted with CStr.
                SaveSupplyLevel(_deviceName, _deviceSerial, collectTime, deviceModel, HomologacaoPath, ipaddress, _dh.Toner, _dh.Color_Black, Ink_Type, Black, CStr(_dh.Spl_Serial_Doc), qtd_inst)

                '------------------------------------------------------------------------
                'Cyan 
                '------------------------------------------------------------------------
                Ink_Type = QueryValueText(printerHost, community, snmpVersion, ResourceStrings.GetString(82351621))

                ' Each later block repeats the Black pattern with its own query keys for ink type
                ' and quantity and its own _dh colour value. The shared local variables are
                ' overwritten in every block.
                lang = String.Empty

                SysDescrOID_Serial_Support = String.Empty

                Infinity = _dh.Toner

                ' The quantity key for each colour matches the key the traced procedure passes
                ' twice to RecordSupplyLevels for that same colour.
                qtd_inst = QueryValueInt(printerHost, community, snmpVersion, ResourceStrings.GetString(82353042))

                color = _dh.Color_Cyan
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + collectDate + ResourceStrings.GetString(82438990) + ipaddress + ResourceStrings.GetString(82438990) + CType(Magenta, String) + ResourceStrings.GetString(82438990) + Ink_Type + ResourceStrings.GetString(82438990) + lang + ResourceStrings.GetString(82438990) + SysDescrOID_Serial_Support + ResourceStrings.GetString(82438990) + Infinity + ResourceStrings.GetString(82438990) + CType(qtd_inst, String) + ResourceStrings.GetString(82438990) + color)
                SaveSupplyLevel(_deviceName, _deviceSerial, collectTime, deviceModel, HomologacaoPath, ipaddress, _dh.Toner, _dh.Color_Cyan, Ink_Type, Magenta, CStr(_dh.Spl_Serial_Doc), qtd_inst)

                '------------------------------------------------------------------------
                'Magenta 
                '------------------------------------------------------------------------
                Ink_Type = QueryValueText(printerHost, community, snmpVersion, ResourceStrings.GetString(82352092))

                lang = String.Empty

                SysDescrOID_Serial_Support = String.Empty

                Infinity = _dh.Toner

                qtd_inst = QueryValueInt(printerHost, community, snmpVersion, ResourceStrings.GetString(82353005))

                color = _dh.Color_Magenta
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + collectDate + ResourceStrings.GetString(82438990) + ipaddress + ResourceStrings.GetString(82438990) + CType(Magenta, String) + ResourceStrings.GetString(82438990) + Ink_Type + ResourceStrings.GetString(82438990) + lang + ResourceStrings.GetString(82438990) + SysDescrOID_Serial_Support + ResourceStrings.GetString(82438990) + Infinity + ResourceStrings.GetString(82438990) + CType(qtd_inst, String) + ResourceStrings.GetString(82438990) + color)
                SaveSupplyLevel(_deviceName, _deviceSerial, collectTime, deviceModel, HomologacaoPath, ipaddress, _dh.Toner, _dh.Color_Magenta, Ink_Type, Magenta, CStr(_dh.Spl_Serial_Doc), qtd_inst)

                '------------------------------------------------------------------------
                'Yellow 
                '------------------------------------------------------------------------
                Ink_Type = QueryValueText(printerHost, community, snmpVersion, ResourceStrings.GetString(82352055))

                lang = String.Empty

                SysDescrOID_Serial_Support = String.Empty

                Infinity = _dh.Toner

                qtd_inst = QueryValueInt(printerHost, community, snmpVersion, ResourceStrings.GetString(82352964))

                color = _dh.Color_Yellow
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + collectDate + ResourceStrings.GetString(82438990) + ipaddress + ResourceStrings.GetString(82438990) + CType(Magenta, String) + ResourceStrings.GetString(82438990) + Ink_Type + ResourceStrings.GetString(82438990) + lang + ResourceStrings.GetString(82438990) + SysDescrOID_Serial_Support + ResourceStrings.GetString(82438990) + Infinity + ResourceStrings.GetString(82438990) + CType(qtd_inst, String) + ResourceStrings.GetString(82438990) + color)
                SaveSupplyLevel(_deviceName, _deviceSerial, collectTime, deviceModel, HomologacaoPath, ipaddress, _dh.Toner, _dh.Color_Yellow, Ink_Type, Magenta, CStr(_dh.Spl_Serial_Doc), qtd_inst)

                '----------------------------------------------
                'WasteToner
                '----------------------------------------------
                Ink_Type = QueryValueText(printerHost, community, snmpVersion, ResourceStrings.GetString(82442279))

                lang = String.Empty

                SysDescrOID_Serial_Support = String.Empty

                ' The waste-toner block switches the supply type to _dh.Waste_Toner and the colour
                ' to _dh.Color_Na. Its quantity key is the second of the two keys the traced
                ' procedure passes for waste toner.
                Infinity = _dh.Waste_Toner

                qtd_inst = QueryValueInt(printerHost, community, snmpVersion, ResourceStrings.GetString(82442715))

                color = _dh.Color_Na
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + collectDate + ResourceStrings.GetString(82438990) + ipaddress + ResourceStrings.GetString(82438990) + CType(Magenta, String) + ResourceStrings.GetString(82438990) + Ink_Type + ResourceStrings.GetString(82438990) + lang + ResourceStrings.GetString(82438990) + SysDescrOID_Serial_Support + ResourceStrings.GetString(82438990) + Infinity + ResourceStrings.GetString(82438990) + CType(qtd_inst, String) + ResourceStrings.GetString(82438990) + color)
                SaveSupplyLevel(_deviceName, _deviceSerial, collectTime, deviceModel, HomologacaoPath, ipaddress, _dh.Waste_Toner, _dh.Color_Na, Ink_Type, Magenta, CStr(_dh.Spl_Serial_Doc), qtd_inst)

                '----------------------------------------------


            Catch ex As Exception

                ' The error block writes a banner resource string, then three time-stamped lines
                ' for the message, the host and the exception text, then the banner again. The
                ' time stamp uses the collectDate format but is taken at the moment of the error.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82352806))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + printerHost)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                ' GravaLogError flushes what was just added to _errorLog. The exception is not
                ' rethrown, so execution continues with the alert and event queries.
                GravaLogError()
            End Try
            '----------------------------------------------

            Alertas = GetDeviceAlerts(printerHost, community, snmpVersion)

            '----------------------------------------------
            Eventos = _deviceEvents.GetDeviceAlerts(printerHost, community, snmpVersion, ipaddress, _deviceName, _deviceSerial, Black)

            '----------------------------------------------

            Try

                ' WriteXMLData and SaveInventoryReport share one Try, so if the XML write throws,
                ' the device record is not updated for this run.
                WriteXMLData(printerHost, community, snmpVersion, HomologacaoPath, deviceModel, ipaddress, collectDate)

                ' SaveInventoryReport takes fifteen arguments. Here the fifth is the model read
                ' over SNMP and the thirteenth is SysDescr, and the traced procedure fills those
                ' two positions with other values.
                SaveInventoryReport(_deviceName, _deviceSerial, collectDate, HomologacaoPath, deviceModel, ipaddress, HomologacaoModelo, SysDescr_Nome_Host, mText, SysDescr_PrinterStatusOpr, SysDescr_PrinterstatusSupply, printerHost, SysDescr, reportField1, reportField2)

            Catch ex As Exception

                ' This error block has no host line, only the message and the exception text
                ' between the two banners, and it is flushed the same way.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try


        Catch ex As SnmpException
            ' An SNMP failure that reaches this level stops everything after the failing query.
            ' The buffers may then hold only the lines added before the failure, since they were
            ' cleared at the start.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82352734))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + printerHost)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

    '
    ' Get data from SNMP (SnmpSharpNet)
    '
    Private Sub CollectPrinterDataTraced(ByVal printerHost As String, ByVal community As String, ByVal snmpVersion As String, ByVal extendedScan As Boolean)

        ' Only SnmpException is caught at this level, and it is only traced. Other exception types
        ' raised outside the inner Try pass to the caller.
        Try

            ' Every trace call uses the same category resource 82432081 with a different message
            ' for each stage, so the last entry written shows how far a run got.
            _logger.TraceLog(ResourceStrings.GetString(82432081), ResourceStrings.GetString(82379739))
            ' DeviceHomolog is given a fixed resource string at the start of each traced run. This
            ' is the only assignment to it in the file.
            DeviceHomolog = ResourceStrings.GetString(82437252)

            ' The shared buffers are cleared before any query runs, as in CollectPrinterData11.
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82432081), ResourceStrings.GetString(82379712))

            ' This uses the same resource key as HomologacaoPath in CollectPrinterData11 and fills
            ' the same argument positions in WriteXMLData and SaveInventoryReport.
            Dim GetDataBasic_LibraryPath As String = ResourceStrings.GetString(82433409)
            ' This value is the same resource string used as the trace category. It is passed to
            ' WriteXMLData and SaveInventoryReport in the argument position that
            ' CollectPrinterData11 fills with the model read over SNMP.
            Dim SysDescr_Informations1 As String = ResourceStrings.GetString(82432081)
            ' The IP address is read before the counters because every report line, every
            ' RecordSupplyLevels call, the event query, the XML and the inventory record use it.
            Dim ipaddress As String = QueryValueText(printerHost, community, snmpVersion, ResourceStrings.GetString(82357710))

            ' The serial read over SNMP goes only to SaveInventoryReport. Report lines and
            ' RecordSupplyLevels use the _deviceSerial field instead.
            Dim SysDescr_Serial_No As String = QueryValueText(printerHost, community, snmpVersion, ResourceStrings.GetString(82439233))

            Dim SysDescr_Nome_Host As String = QueryValueText(printerHost, community, snmpVersion, ResourceStrings.GetString(82442456))

            ' Every occurrence of a resource substring is removed from the raw reply with Replace,
            ' and the remaining text is converted by HexToString before it goes to
            ' SaveInventoryReport. The supply status on the next statement is handled the same
            ' way.
            Dim SysDescr_PrinterStatusOpr As String = HexToString(QueryValueText(printerHost, community, snmpVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim SysDescr_PrinterstatusSupply As String = HexToString(QueryValueText(printerHost, community, snmpVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' HomologacaoModelo is used only as the seventh argument of SaveInventoryReport.
            Dim HomologacaoModelo As String = QueryValueText(printerHost, community, snmpVersion, ResourceStrings.GetString(82357666))
            '------------------------------------------------------------------------
            Dim collectDate As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' collectTime is passed to every RecordSupplyLevels call, while collectDate goes into
            ' the report lines, the XML and the inventory record.
            Dim collectTime As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' These match the two constant report fields in CollectPrinterData11 and are passed to
            ' SaveInventoryReport in the same positions.
            Dim reportField1 As String = ResourceStrings.GetString(82443000)
            Dim reportField2 As String = ResourceStrings.GetString(82437233)
            '------------------------------------------------------------------------
            'Contadores
            '------------------------------------------------------------------------
            _logger.TraceLog(ResourceStrings.GetString(82432081), ResourceStrings.GetString(82379703))

            '--------------------------------------------------------
            Dim Marker_Black As Integer = QueryValueInt(printerHost, community, snmpVersion, ResourceStrings.GetString(82346648))

            ' The four marker counters use the same query keys as the colour levels in
            ' CollectPrinterData11.
            Dim Marker_Cyan As Integer = QueryValueInt(printerHost, community, snmpVersion, ResourceStrings.GetString(82352634))

            Dim Marker_Magenta As Integer = QueryValueInt(printerHost, community, snmpVersion, ResourceStrings.GetString(82352596))

            Dim Waste_Toner As Integer = QueryValueInt(printerHost, community, snmpVersion, ResourceStrings.GetString(82346689))

            Dim Marker_Yellow As Integer = QueryValueInt(printerHost, community, snmpVersion, ResourceStrings.GetString(82352558))

            ' The transfer-belt counter here uses a different query key from TransferBelt in
            ' CollectPrinterData11.
            Dim Spl_Transfer_Belt As Integer = QueryValueInt(printerHost, community, snmpVersion, ResourceStrings.GetString(82352349))

            ' As in CollectPrinterData11, two integer queries are summed into one counter, but
            ' with different query keys.
            Dim Olifeed_Collector As Integer = QueryValueInt(printerHost, community, snmpVersion, ResourceStrings.GetString(82355381)) + QueryValueInt(printerHost, community, snmpVersion, ResourceStrings.GetString(82355342))

            ' The four Spl counters are used only in the report lines below.
            Dim Spl_Black As Integer = QueryValueInt(printerHost, community, snmpVersion, ResourceStrings.GetString(82352505))
            Dim Spl_Cyan As Integer = QueryValueInt(printerHost, community, snmpVersion, ResourceStrings.GetString(82355291))
            Dim Spl_Magenta As Integer = QueryValueInt(printerHost, community, snmpVersion, ResourceStrings.GetString(82355253))
            Dim Spl_Yellow As Integer = QueryValueInt(printerHost, community, snmpVersion, ResourceStrings.GetString(82352467))

            ' This trace entry marks that every counter query has returned without an SNMP
            ' exception.
            _logger.TraceLog(ResourceStrings.GetString(82432081), ResourceStrings.GetString(82379679))

            '------------------------------------------------------------------------
            Dim mText As String = String.Empty

            ' This board-to-text mapping is the same as in CollectPrinterData11, so the two
            ' procedures give the same mText for the same reply. Any change to one table should be
            ' made to the other as well.
            Dim SysDescr_Eletronic_Board As String = QueryValueText(printerHost, community, snmpVersion, ResourceStrings.GetString(82442432))
            Select Case SysDescr_Eletronic_Board
                Case ResourceStrings.GetString(82437027)
                    mText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    mText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    mText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    mText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    mText = ResourceStrings.GetString(82436943)
            End Select

            '------------------------------------------------------------------------
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + collectDate + ResourceStrings.GetString(82438990) + ipaddress + ResourceStrings.GetString(82436922) + CType(Marker_Black, String))
            ' Here the Magenta line comes before the Cyan line, the reverse of the order in
            ' CollectPrinterData11.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + collectDate + ResourceStrings.GetString(82438990) + ipaddress + ResourceStrings.GetString(82443870) + CType(Marker_Magenta, String))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + collectDate + ResourceStrings.GetString(82438990) + ipaddress + ResourceStrings.GetString(82443894) + CType(Marker_Cyan, String))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + collectDate + ResourceStrings.GetString(82438990) + ipaddress + ResourceStrings.GetString(82437526) + CType(Marker_Yellow, String))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + collectDate + ResourceStrings.GetString(82438990) + ipaddress + ResourceStrings.GetString(82437538) + CType(Waste_Toner, String))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + collectDate + ResourceStrings.GetString(82438990) + ipaddress + ResourceStrings.GetString(82437499) + CType(Spl_Transfer_Belt, String))

            ' The four Spl counter lines reuse the label format. Two of their labels share
            ' resource keys with the rollers and fuser-oil labels in CollectPrinterData11.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + collectDate + ResourceStrings.GetString(82438990) + ipaddress + ResourceStrings.GetString(82380239) + CType(Spl_Black, String))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + collectDate + ResourceStrings.GetString(82438990) + ipaddress + ResourceStrings.GetString(82380222) + CType(Spl_Cyan, String))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + collectDate + ResourceStrings.GetString(82438990) + ipaddress + ResourceStrings.GetString(82380196) + CType(Spl_Magenta, String))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + collectDate + ResourceStrings.GetString(82438990) + ipaddress + ResourceStrings.GetString(82390642) + CType(Spl_Yellow, String))


            ' The summed counter is the tenth and last report line in this procedure.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + collectDate + ResourceStrings.GetString(82438990) + ipaddress + ResourceStrings.GetString(82437485) + CType(Olifeed_Collector, String))

            '------------------------------------------------------------------------

            _logger.TraceLog(ResourceStrings.GetString(82432081), ResourceStrings.GetString(82379655))

            'TONER**********************_Black**** 
            RecordSupplyLevels(printerHost, community, snmpVersion, collectTime, Marker_Black, Marker_Magenta, ResourceStrings.GetString(82351658), ResourceStrings.GetString(82346378), ResourceStrings.GetString(82346378), _dh.Toner, _dh.Color_Black, SysDescr_Informations1, GetDataBasic_LibraryPath, _deviceSerial, ipaddress)
            'TONER**********************_Cyan**** 
            RecordSupplyLevels(printerHost, community, snmpVersion, collectTime, Marker_Black, Marker_Magenta, ResourceStrings.GetString(82351621), ResourceStrings.GetString(82353042), ResourceStrings.GetString(82353042), _dh.Toner, _dh.Color_Cyan, SysDescr_Informations1, GetDataBasic_LibraryPath, _deviceSerial, ipaddress)

            'TONER**********************_Magenta**** 
            RecordSupplyLevels(printerHost, community, snmpVersion, collectTime, Marker_Black, Marker_Magenta, ResourceStrings.GetString(82352092), ResourceStrings.GetString(82353005), ResourceStrings.GetString(82353005), _dh.Toner, _dh.Color_Magenta, SysDescr_Informations1, GetDataBasic_LibraryPath, _deviceSerial, ipaddress)

            'TONER**********************_Yellow**** 
            RecordSupplyLevels(printerHost, community, snmpVersion, collectTime, Marker_Black, Marker_Magenta, ResourceStrings.GetString(82352055), ResourceStrings.GetString(82352964), ResourceStrings.GetString(82352964), _dh.Toner, _dh.Color_Yellow, SysDescr_Informations1, GetDataBasic_LibraryPath, _deviceSerial, ipaddress)

            'WasteToner**********************
            RecordSupplyLevels(printerHost, community, snmpVersion, collectTime, Marker_Black, Marker_Magenta, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, SysDescr_Informations1, GetDataBasic_LibraryPath, _deviceSerial, ipaddress)

            '------------------------------------------------------------------------

            Alertas = GetDeviceAlerts(printerHost, community, snmpVersion)

            '----------------------------------------------
            Eventos = _deviceEvents.GetDeviceAlerts(printerHost, community, snmpVersion, ipaddress, _deviceName, _deviceSerial, Marker_Black)

            '----------------------------------------------

            Try

                ' Here too, a throw from WriteXMLData skips SaveInventoryReport, and the failure
                ' goes to _errorLog followed by GravaLogError.
                WriteXMLData(printerHost, community, snmpVersion, GetDataBasic_LibraryPath, SysDescr_Informations1, ipaddress, collectDate)

                '------------------------------------------------------------------------
                'Atualiza o data coleta, o ip e home e grava no xml (nome host)
                '------------------------------------------------------------------------
                SaveInventoryReport(_deviceName, _deviceSerial, collectDate, GetDataBasic_LibraryPath, SysDescr_Informations1, ipaddress, HomologacaoModelo, SysDescr_Nome_Host, mText, SysDescr_PrinterStatusOpr, SysDescr_PrinterstatusSupply, printerHost, SysDescr_Serial_No, reportField1, reportField2)
                '------------------------------------------------------------------------

            Catch ex As Exception

                ' Any exception from WriteXMLData or SaveInventoryReport is written here between
                ' two banners with time-stamped message and exception lines, then flushed. The
                ' procedure then ends normally.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

        Catch ex As SnmpException
            ' An SNMP failure in the traced procedure goes only to the trace log, under a
            ' different category, with the exception text added to a resource message. Nothing is
            ' added to _errorLog and GravaLogError is not called.
            _logger.TraceLog(ResourceStrings.GetString(82426500), ResourceStrings.GetString(82379631) + ex.Message)


        End Try

    End Sub

#End Region

End Class
