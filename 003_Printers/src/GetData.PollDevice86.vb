' Polls one printer over SNMP and records the replies. PollDevice86 sends a single Get request for
' a fixed list of OIDs and reads the replies by their position in that list. It logs each value
' through _logger and builds report and detail lines in the class-level _reportLines and
' _detailLines buffers. It then saves the supply level, fetches alerts and events, writes XML data
' and saves the inventory report. Each saving stage has its own error logging, so a failure in one
' stage does not stop the stages that follow it.
Imports System.Net
Imports System.Net.Sockets
Imports System.ServiceProcess
Imports System.Threading.Timer
Imports System.Management
Imports System.Text
Imports System.Data.SqlClient
Imports System.Data
Imports System.Math
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Takes the printer address, the community name and a version string that is matched against
    ''' three resource strings; writelog is accepted as a parameter.
    ''' </summary>
    Private Sub PollDevice86(ByVal device As String, ByVal _
            community As String, ByVal version As String, ByVal writelog As Boolean)

        ' Writes an entry trace before anything can throw, so every poll attempt shows up in the
        ' trace even when the request later fails.
        _logger.TraceLog(ResourceStrings.GetString(82358218) & device, ResourceStrings.GetString(82358185))

        Try
            'SNMP community name
            Dim oCommunity As New OctetString(community)

            'Define agent parameters class
            Dim param As New AgentParameters(oCommunity)
            Dim result As Object
            ' Data and TypeData are fixed resource strings that are passed on unchanged to
            ' SaveInventoryReport at the end.
            Dim Data As String = ResourceStrings.GetString(82439336)
            Dim TypeData As String = ResourceStrings.GetString(82437233)
            ' cur_date stamps the report lines, the detail line, the XML write and the inventory
            ' report, while cur_hour goes only to SaveSupplyLevel.
            Dim cur_date As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim cur_hour As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Both buffers are class-level and shared between polls, so they are emptied first;
            ' without this, lines from the previous device would stay in them alongside this
            ' device's lines.
            _reportLines.Clear()
            _detailLines.Clear()

            'Set SNMP version
            Select Case version.ToUpper.Trim

                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpVersion.Ver1

                    ' The packet created here is only a placeholder, because result is overwritten
                    ' by whatever target.Request returns.
                    result = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2

                    result = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)

                    param.Version = SnmpVersion.Ver3

                    result = New SnmpV3Packet
            End Select

            'Construct target
            Dim target As New UdpTarget(CType(New SnmpSharpNet.IpAddress(device), System.Net.IPAddress), 161, 2000, 1)

            'Pdu class used for all requests
            Dim pdu As New Pdu(PduType.Get)

            ' The order of these additions fixes the reply positions read below: index 0 is the
            ' first OID added, and index 14, which is read as the black percentage, is the
            ' fifteenth.
            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82347510))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82346057))
            pdu.VbList.Add(ResourceStrings.GetString(82346028))
            pdu.VbList.Add(ResourceStrings.GetString(82397990))
            pdu.VbList.Add(ResourceStrings.GetString(82398015))
            pdu.VbList.Add(ResourceStrings.GetString(82439184))
            pdu.VbList.Add(ResourceStrings.GetString(82352558))
            pdu.VbList.Add(ResourceStrings.GetString(82352349))
            pdu.VbList.Add(ResourceStrings.GetString(82346456))
            pdu.VbList.Add(ResourceStrings.GetString(82347338))
            pdu.VbList.Add(ResourceStrings.GetString(82353514))
            pdu.VbList.Add(ResourceStrings.GetString(82346611))
            pdu.VbList.Add(ResourceStrings.GetString(82351658))
            pdu.VbList.Add(ResourceStrings.GetString(82346378))
            pdu.VbList.Add(ResourceStrings.GetString(82439879))
            pdu.VbList.Add(ResourceStrings.GetString(82439805))

            Dim Million As String

            'Make SNMP request
            'our SNMP method that get the datas of figures

            Try
                ' Close sits in a Finally block so the UDP socket is released even when Request
                ' throws.
                result = target.Request(pdu, param)
            Finally
                target.Close()
            End Try

            ' result is declared As Object, so .Pdu and .VbList are resolved at run time.
            ' Status_Text is not read from the reply; it is a fixed resource string.
            Dim Status As String = result.Pdu.VbList(0).Value.ToString
            Dim Status_Text As String = ResourceStrings.GetString(82433409)
            Dim Status_MibII As String = result.Pdu.VbList(1).Value.ToString
            Dim Status_Printer As String = result.Pdu.VbList(2).Value.ToString

            _logger.TraceLog(ResourceStrings.GetString(82358218) & device, Status)
            _logger.TraceLog(ResourceStrings.GetString(82358218) & device, Status_Text)
            _logger.TraceLog(ResourceStrings.GetString(82358218) & device, Status_MibII)
            _logger.TraceLog(ResourceStrings.GetString(82358218) & device, Status_Printer)

            Million = String.Empty

            ' Matches the fourth reply value against five resource strings and picks a matching
            ' text. A value that matches none of them leaves Million as String.Empty.
            Select Case result.Pdu.VbList(3).Value.ToString

                Case ResourceStrings.GetString(82437027)
                    Million = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Million = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Million = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Million = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Million = ResourceStrings.GetString(82436943)
            End Select

            _logger.TraceLog(ResourceStrings.GetString(82358218) & device, Million)

            ' Get MIB OIDs values
            Dim capacity_black As String = result.Pdu.VbList(4).Value.ToString
            Dim toner_black As String = result.Pdu.VbList(5).Value.ToString
            ' Every occurrence of a fixed substring is removed from the returned text before
            ' HexToString converts it. The same treatment is applied to the next value.
            Dim toner_color As String = HexToString(result.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim status_toner As String = HexToString(result.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            _logger.TraceLog(ResourceStrings.GetString(82358218) & device, capacity_black)
            _logger.TraceLog(ResourceStrings.GetString(82358218) & device, toner_black)
            _logger.TraceLog(ResourceStrings.GetString(82358218) & device, toner_color)
            _logger.TraceLog(ResourceStrings.GetString(82358218) & device, status_toner)

            ' Each reply value is converted from its string form to Integer by implicit
            ' conversion. A non-numeric value raises InvalidCastException, which the outer handler
            ' does not catch because it catches only SnmpException.
            Dim Actual_Printer_Black As Integer = result.Pdu.VbList(8).Value.ToString
            _logger.TraceLog(ResourceStrings.GetString(82358218) & device, Actual_Printer_Black)
            Dim Min_Printer_Black As Integer = result.Pdu.VbList(9).Value.ToString
            _logger.TraceLog(ResourceStrings.GetString(82358218) & device, Min_Printer_Black)
            Dim Max_Printer_Black As Integer = result.Pdu.VbList(10).Value.ToString
            _logger.TraceLog(ResourceStrings.GetString(82358218) & device, Max_Printer_Black)
            Dim Units_Printer_Black As Integer = result.Pdu.VbList(11).Value.ToString
            _logger.TraceLog(ResourceStrings.GetString(82358218) & device, Units_Printer_Black)
            ' These two values come from separate QueryValueInt calls on the same OIDs that sit at
            ' positions 12 and 13 of the request list. The values already in the reply at those
            ' positions are not read.
            Dim Actual_Printer_Color As Integer = QueryValueInt(device, community, version, ResourceStrings.GetString(82347338))
            Dim Min_Printer_Color As Integer = QueryValueInt(device, community, version, ResourceStrings.GetString(82353514))
            ' The total is a plain sum: for example, a Min of 20 and an Actual of 80 give 100.
            Dim Total_Printer_Color As Integer = Min_Printer_Color + Actual_Printer_Color
            _logger.TraceLog(ResourceStrings.GetString(82358218) & device, Total_Printer_Color)
            Dim Percent_Printer_Black As Integer = result.Pdu.VbList(14).Value.ToString
            _logger.TraceLog(ResourceStrings.GetString(82358218) & device, Percent_Printer_Black)


            ' Each of the eight report lines has the same prefix: device name, serial, date and
            ' capacity_black, joined by a separator string. A label string and one value then
            ' follow. The lines are added in a fixed order: actual, min, max, units, total, min
            ' colour, actual colour, percent.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & cur_date & ResourceStrings.GetString(82438990) & capacity_black & ResourceStrings.GetString(82436922) & Actual_Printer_Black)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & cur_date & ResourceStrings.GetString(82438990) & capacity_black & ResourceStrings.GetString(82437526) & Min_Printer_Black)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & cur_date & ResourceStrings.GetString(82438990) & capacity_black & ResourceStrings.GetString(82437538) & Max_Printer_Black)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & cur_date & ResourceStrings.GetString(82438990) & capacity_black & ResourceStrings.GetString(82437499) & Units_Printer_Black)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & cur_date & ResourceStrings.GetString(82438990) & capacity_black & ResourceStrings.GetString(82437485) & Total_Printer_Color)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & cur_date & ResourceStrings.GetString(82438990) & capacity_black & ResourceStrings.GetString(82347720) & Min_Printer_Color)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & cur_date & ResourceStrings.GetString(82438990) & capacity_black & ResourceStrings.GetString(82347696) & Actual_Printer_Color)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & cur_date & ResourceStrings.GetString(82438990) & capacity_black & ResourceStrings.GetString(82390642) & Percent_Printer_Black)

            ' A failure from here to SaveSupplyLevel is written to the error log. Alerts, events and
            ' XML are still gathered afterwards.
            Try

                ' Model and Min_Printer are read inside this inner Try, so a missing or
                ' non-numeric reply at position 15 or 16 is logged as an error instead of ending
                ' the poll.
                Dim Model As String = result.Pdu.VbList(15).Value.ToString

                ' serial_number and manufacturer are always empty here, yet they still take up
                ' their fields in the detail line and in the SaveSupplyLevel call.
                Dim serial_number As String = String.Empty

                Dim manufacturer As String = String.Empty
                ' color and color_oid are not taken from the reply; they come from the _dh fields
                ' Toner and Color_Black.
                Dim color As String = _dh.Toner
                Dim Min_Printer As Integer = result.Pdu.VbList(16).Value.ToString
                Dim color_oid As String = _dh.Color_Black

                ' The detail line has twelve fields joined by the same separator as the report
                ' lines, in the order written.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & cur_date & ResourceStrings.GetString(82438990) & capacity_black & ResourceStrings.GetString(82438990) & Actual_Printer_Black & ResourceStrings.GetString(82438990) & Model & ResourceStrings.GetString(82438990) & serial_number & ResourceStrings.GetString(82438990) &
                manufacturer & ResourceStrings.GetString(82438990) & color & ResourceStrings.GetString(82438990) & Min_Printer & ResourceStrings.GetString(82438990) & color_oid)

                SaveSupplyLevel(_deviceName, _deviceSerial, cur_hour,
                Status, Status_Text, capacity_black, color, color_oid, Model, Actual_Printer_Black,
                serial_number, Min_Printer)
            Catch ex As Exception
                ' The error entries are framed by the same resource string before and after. The
                ' time, a message, the device and ex.Message go in between, and then GravaLogError
                ' is called.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82347942))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & device)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alertas and Eventos are class-level fields filled by two different GetDeviceAlerts
            ' methods: one on this class and one on _deviceEvents. These calls sit outside the
            ' inner Try blocks, so only an SnmpException from them is caught here.
            Alertas = Me.GetDeviceAlerts(device, community, version)

            Eventos = _deviceEvents.GetDeviceAlerts(device, community, version, capacity_black, _deviceName, _deviceSerial, Actual_Printer_Black)
            ' WriteXMLData and SaveInventoryReport share one Try. If the XML write throws,
            ' SaveInventoryReport is skipped for this poll.
            Try

                ' WriteXMLData runs before SaveInventoryReport. Because they share one Try,
                ' SaveInventoryReport runs only if the XML write completes.
                Me.WriteXMLData(device, community, version, Status_Text, Status, capacity_black, cur_date)

                Me.SaveInventoryReport(_deviceName, _deviceSerial, cur_date, Status_Text, Status, capacity_black, toner_black,
                Status_Printer, Million, toner_color, status_toner, device,
                Status_MibII, Data, TypeData)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' Only SnmpException reaches this handler, and it writes two trace lines: a fixed
            ' message and ex.Message. Any other exception type from outside the inner Try blocks
            ' propagates to the caller.
            _logger.TraceLog(ResourceStrings.GetString(82358218) & device, ResourceStrings.GetString(82358163))
            _logger.TraceLog(ResourceStrings.GetString(82358218) & device, ex.Message)
        End Try

    End Sub

End Class
