' Polls one network printer over SNMP with a single GET of twenty values, then reads page counters
' through Web_Request calls built around the device ip, and turns the results into report lines,
' per-slot supply records and an inventory record. The shared _reportLines and _detailLines lists
' are cleared at the start and filled in the order the values are read, so each call replaces the
' previous device's lines. Every value is taken from a fixed index in the response's binding list,
' so the order in which OIDs are added to the PDU must match those indexes. Toner slots are saved
' one by one through SaveSupplyLevel, alerts and events are gathered, and WriteXMLData then
' SaveInventoryReport persist the inventory, while SNMP failures go to _errorLog and are flushed
' by GravaLogError.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports SnmpSharpNet
Imports System.Net.NetworkInformation
Imports System.Management
Imports System.Text
Imports System.Net
Imports System.Data.OleDb
Imports TorneRo.Resources.Library

Partial Public Class GetData

    ''' <summary>
    ''' ip is the agent address and community becomes the OctetString credential. versao is
    ''' uppercased and trimmed before it is matched against three resource strings, so surrounding
    ''' spaces do not change which SNMP version is chosen. Only SnmpException is caught by the outer
    ''' handler, so any other exception from the top-level steps leaves the method to the caller.
    ''' </summary>
    Private Sub QuerySnmpDevice3(ByVal ip As String, ByVal community As String, ByVal versao As String, ByVal detect As Boolean)
        ' Declared As Object under Option Strict Off, so member access such as packet.Pdu.VbList
        ' is resolved at run time. It ends up holding whatever target.Request returns.
        Dim packet As Object
        Dim StatusAtual As String
        Dim pdu As SnmpSharpNet.Pdu
        Dim nbkTotalPrinted_Na As Integer
        Dim CPC_Serial_Na_10 As String
        Dim Spl_Serial_Doc As String
        Dim porc_Na_10 As Integer
        Dim Level_Toner_Na_10 As Integer
        Dim Belt_Na_10 As String
        Dim ColorNa_10 As String
        Dim Name As String
        Dim DeviceDate As String
        Dim DeviceTime As String
        Dim Tones_Na_Per_10 As String
        Dim Counter_Na_10 As Integer
        Dim Device_Xml As String
        Dim DeviceHostip_Na As String
        Dim ScanPrtCopi_10 As Integer
        Dim DeviceStatus20 As String
        Dim param As AgentParameters
        Dim array_GetInfo As String()
        Dim array_Toner As String()

        Try
            Dim octets As New OctetString(community)
            '// Create SNMP agent parameters object
            param = New AgentParameters(octets)

            ' Both model strings are not used again until they are passed unchanged to
            ' SaveInventoryReport.
            Dim Printer_Model_Old As String = ResourceStrings.GetString(82443000)
            Dim Printer_Model_New As String = ResourceStrings.GetString(82439333)
            ' Date and time are read once at the start, so every report line, detail line and
            ' saved record from this poll shares the same timestamp, even when the network calls
            ' take several seconds.
            DeviceDate = Format(Date.Now, ResourceStrings.GetString(82439080))
            DeviceTime = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Both lists are class-level state, so they are emptied before anything is added. If
            ' the SNMP request fails, they stay empty for this device.
            _reportLines.Clear()
            _detailLines.Clear()

            '///Select Case protocolo SNMP
            Select Case versao.ToUpper.Trim
                ' param.Version is what Request uses to encode the GET. When versao matches none
                ' of the three cases, param keeps whatever version AgentParameters was created
                ' with.
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet()

                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet()

                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet()

            End Select

            '// Construct the target
            Dim address As New SnmpSharpNet.IpAddress(ip)
            ' SnmpSharpNet's UdpTarget takes port, timeout in milliseconds and retry count. Here
            ' that is the standard SNMP agent port 161, 2000 ms and one retry, so an unreachable
            ' device blocks for about two timeouts before Request fails.
            Dim target As New UdpTarget(CType(address, System.Net.IPAddress), 161, 2000, 1)

            '// Create pdu for GET request
            pdu = New SnmpSharpNet.Pdu(PduType.Get)

            '///informações do Printer
            pdu.VbList.Add(ResourceStrings.GetString(82401073)) '0
            ' Indexes 0 to 7 are read back by position below. 0 holds name and description
            ' separated by ';', 1 the status text, 2 the label, 3 the serial, 4 a status code
            ' mapped to text, 5 the total page counter, and 6 and 7 hex-encoded model and
            ' hostname.
            pdu.VbList.Add(ResourceStrings.GetString(82392063)) '1
            pdu.VbList.Add(ResourceStrings.GetString(82391976)) '2
            pdu.VbList.Add(ResourceStrings.GetString(82439209)) '3
            pdu.VbList.Add(ResourceStrings.GetString(82436139)) '4
            pdu.VbList.Add(ResourceStrings.GetString(82439184)) '5
            pdu.VbList.Add(ResourceStrings.GetString(82436187)) '6
            pdu.VbList.Add(ResourceStrings.GetString(82436163)) '7

            '///informações dos Toners

            pdu.VbList.Add(ResourceStrings.GetString(82442826))
            ' The twelve toner OIDs form four triples, at 8-10, 11-13, 14-16 and 17-19. In each
            ' triple the first value identifies the supply, the second is the divisor and the
            ' third the current level used in the percentage.
            pdu.VbList.Add(ResourceStrings.GetString(82442754))
            pdu.VbList.Add(ResourceStrings.GetString(82443236))

            pdu.VbList.Add(ResourceStrings.GetString(82443206))
            pdu.VbList.Add(ResourceStrings.GetString(82443134))
            pdu.VbList.Add(ResourceStrings.GetString(82443088))

            pdu.VbList.Add(ResourceStrings.GetString(82443058))
            pdu.VbList.Add(ResourceStrings.GetString(82443498))
            pdu.VbList.Add(ResourceStrings.GetString(82443468))

            pdu.VbList.Add(ResourceStrings.GetString(82443438))
            pdu.VbList.Add(ResourceStrings.GetString(82443366))
            pdu.VbList.Add(ResourceStrings.GetString(82443320))

            Try
                ' Finally closes the UDP socket whether Request returns or throws, so a timed-out
                ' device does not leave the target open.
                packet = target.Request(pdu, param)
            Finally
                target.Close()
            End Try

            Device_Xml = ResourceStrings.GetString(82402837)
            ' Requires at least one ';' in the value at index 0. Without it, reading element 1
            ' throws an IndexOutOfRangeException, which the outer handler does not catch.
            array_GetInfo = packet.Pdu.VbList(0).Value.ToString().Split(";"c)

            Name = array_GetInfo(0)
            Dim Desc As String = array_GetInfo(1)
            Dim Serial As String = packet.Pdu.VbList(3).Value.ToString()
            Dim DeviceLabel As String = packet.Pdu.VbList(2).Value.ToString()
            StatusAtual = packet.Pdu.VbList(1).Value.ToString()

            ' CInt on the string throws InvalidCastException for non-numeric text, and that
            ' exception is not caught here either.
            nbkTotalPrinted_Na = CInt(packet.Pdu.VbList(5).Value.ToString())
            ' Three resource-defined substrings are removed from the raw value before HexToString
            ' converts what remains. The same removals are applied to the hostname at index 7.
            Dim DeviceModel_Na As String = HexToString(packet.Pdu.VbList(6).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim DeviceHostname_Na As String = HexToString(packet.Pdu.VbList(7).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            DeviceHostip_Na = String.Empty
            ' The code at index 4 selects a text for DeviceHostip_Na. A code matching none of the
            ' five cases leaves it as the empty string set just above.
            DeviceStatus20 = packet.Pdu.VbList(4).Value.ToString()

            Select Case DeviceStatus20
                Case ResourceStrings.GetString(82437027)
                    DeviceHostip_Na = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    DeviceHostip_Na = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    DeviceHostip_Na = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    DeviceHostip_Na = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    DeviceHostip_Na = ResourceStrings.GetString(82436943)
            End Select

            ' Each report line is device name, serial, date and status joined by one separator,
            ' then a resource label and the value. Here the value is the total page counter from
            ' index 5.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DeviceDate & ResourceStrings.GetString(82438990) & StatusAtual & ResourceStrings.GetString(82436922) & nbkTotalPrinted_Na)

            'Executa o Get para pegar os contadores de Cópia Scanner e Impressão
            ScanPrtCopi_10 = 0

            ' ScanPrtCopi_10 is reset to 0 just before this block, so a failure before the sum is
            ' computed leaves it at 0, and the check after the block then logs instead of writing
            ' XML.
            Try
                ' Each Web_Request result is split on carriage returns, and element 1 (the second
                ' line) is parsed as the count. A reply with fewer than two lines, or non-numeric
                ' text there, throws into the Catch below.
                Dim total_copy_10 As String() = Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405279)).ToString().Split(ControlChars.Cr)
                Dim total_Scan_10 As String() = Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405230)).ToString().Split(ControlChars.Cr)

                ' Sum of the two counters. For example, copy 1200 and scan 300 give 1500.
                ScanPrtCopi_10 = CInt(total_copy_10(1)) + CInt(total_Scan_10(1))

                ' Total printed minus that sum. With total 5000 and a sum of 1500, the result is
                ' 3500.
                Dim nbkTotalCopiedPag_10 As Integer = nbkTotalPrinted_Na - ScanPrtCopi_10

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DeviceDate & ResourceStrings.GetString(82438990) & StatusAtual & ResourceStrings.GetString(82443894) & nbkTotalCopiedPag_10)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DeviceDate & ResourceStrings.GetString(82438990) & StatusAtual & ResourceStrings.GetString(82443870) & ScanPrtCopi_10)

                Dim MonoPagesOtherSystem_10 As String() = Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405182)).ToString().Split(ControlChars.Cr)
                ' This reuses the request parameter from the scan request above, and the fourth
                ' request reuses the one from the copy request, so those two values repeat earlier
                ' calls.
                Dim MultiPagesOtherSystem_10 As String() = Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405230)).ToString().Split(ControlChars.Cr)
                Dim ColorPagesOtherSystem_10 As String() = Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405133)).ToString().Split(ControlChars.Cr)
                Dim MultiColorPagesOtherSystem_10 As String() = Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405279)).ToString().Split(ControlChars.Cr)
                Dim MonoPagesEngineCounters_10 As String() = Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405691)).ToString().Split(ControlChars.Cr)
                Dim ColorPagesEngineCounters_10 As String() = Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405831)).ToString().Split(ControlChars.Cr)

                ' Four more lines follow, in this order: color engine count, mono engine count,
                ' mono plus multi, and color plus multicolor. For example, 40 + 60 is reported as
                ' 100.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DeviceDate & ResourceStrings.GetString(82438990) & StatusAtual & ResourceStrings.GetString(82437538) & CInt(ColorPagesEngineCounters_10(1)))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DeviceDate & ResourceStrings.GetString(82438990) & StatusAtual & ResourceStrings.GetString(82406371) & CInt(MonoPagesEngineCounters_10(1)))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DeviceDate & ResourceStrings.GetString(82438990) & StatusAtual & ResourceStrings.GetString(82390642) & (CInt(MonoPagesOtherSystem_10(1)) + CInt(MultiPagesOtherSystem_10(1))))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DeviceDate & ResourceStrings.GetString(82438990) & StatusAtual & ResourceStrings.GetString(82390617) & (CInt(ColorPagesOtherSystem_10(1)) + CInt(MultiColorPagesOtherSystem_10(1))))
            Catch ex As Exception
                ' Lines already added before the failure stay in _reportLines. If the failure
                ' comes after the sum was computed, ScanPrtCopi_10 keeps that non-zero value.
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82409691) & Name)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & ip)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & StatusAtual)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            End Try

            ' Only a positive sum calls the seven-argument WriteXMLData overload. A zero or
            ' negative sum falls through to the trace log.
            If ScanPrtCopi_10 > 0 Then
                WriteXMLData(ip, community, versao, ScanPrtCopi_10, nbkTotalPrinted_Na, Name, StatusAtual)
            Else
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82409640) & Name)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82409572))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & ip)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & StatusAtual)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            End If

            '/////////////////////////////////Toners/////////////////////////////////////////
            Try
                '///********************Get Toner 01 ************************************///
                array_Toner = packet.Pdu.VbList(8).Value.ToString().Replace(ResourceStrings.GetString(82402819), ResourceStrings.GetString(82403324)).Split("@"c)
                ' The value at index 8 has one resource substring replaced and is then split on
                ' '@'. Element 0 becomes Spl_Serial_Doc and element 1 becomes CPC_Serial_Na_10, so
                ' the value must contain '@' or the toner block stops here.
                CPC_Serial_Na_10 = array_Toner(1).Trim()
                Spl_Serial_Doc = array_Toner(0).Trim()
                Tones_Na_Per_10 = ResourceStrings.GetString(82392178)
                Counter_Na_10 = nbkTotalPrinted_Na

                ' VB "/" is floating-point division, and CInt rounds the result to the nearest
                ' integer, with halves going to even. Level 37 over 150 gives 24.67, stored as 25.
                ' A divisor of 0 yields an infinite or NaN result that CInt cannot convert, so the
                ' remaining slots are skipped through the Catch.
                porc_Na_10 = CInt(CInt(packet.Pdu.VbList(10).Value.ToString()) / CInt(packet.Pdu.VbList(9).Value.ToString()) * 100)
                ' The level saved is the raw current value, not the percentage, and anything at or
                ' below 0 is stored as 1. For example, -3 becomes 1.
                If CInt(packet.Pdu.VbList(10).Value.ToString()) > 0 Then
                    Level_Toner_Na_10 = CInt(packet.Pdu.VbList(10).Value.ToString())
                Else
                    Level_Toner_Na_10 = 1
                End If

                ' The third and fourth columns of the detail line come from _dh rather than from
                ' the SNMP reply.
                Belt_Na_10 = _dh.Belt
                ColorNa_10 = _dh.Color_Na

                ' Detail lines use DeviceTime where report lines use DeviceDate. Each is added
                ' just before SaveSupplyLevel, so the list and the saved rows stay in step.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DeviceTime & ResourceStrings.GetString(82438990) & StatusAtual & ResourceStrings.GetString(82438990) & nbkTotalPrinted_Na & ResourceStrings.GetString(82438990) & Spl_Serial_Doc & ResourceStrings.GetString(82438990) & CPC_Serial_Na_10 & ResourceStrings.GetString(82438990) & Tones_Na_Per_10 & ResourceStrings.GetString(82438990) & Belt_Na_10 & ResourceStrings.GetString(82438990) & porc_Na_10 & ResourceStrings.GetString(82438990) & ColorNa_10)
                SaveSupplyLevel(_deviceName, _deviceSerial, DeviceTime, Name, Device_Xml, StatusAtual, Belt_Na_10, ColorNa_10, Spl_Serial_Doc, Counter_Na_10, Level_Toner_Na_10, CPC_Serial_Na_10, porc_Na_10)

                '///********************Get Toner 02 ************************************///
                CPC_Serial_Na_10 = CStr(_dh.Spl_Serial_Doc)
                Spl_Serial_Doc = packet.Pdu.VbList(11).Value.ToString()
                Tones_Na_Per_10 = ResourceStrings.GetString(82392178)
                Counter_Na_10 = nbkTotalPrinted_Na

                ' Same percentage rule as slot 1, using level at index 13 over divisor at index
                ' 12.
                porc_Na_10 = CInt(CInt(packet.Pdu.VbList(13).Value.ToString()) / CInt(packet.Pdu.VbList(12).Value.ToString()) * 100)
                If CInt(packet.Pdu.VbList(13).Value.ToString()) > 0 Then
                    Level_Toner_Na_10 = CInt(packet.Pdu.VbList(13).Value.ToString())
                Else
                    Level_Toner_Na_10 = 1
                End If

                ' The third column differs per slot: Belt for slot 1, Fuser here, and two other
                ' _dh members for slots 3 and 4.
                Belt_Na_10 = _dh.Fuser
                ColorNa_10 = _dh.Color_Na

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DeviceTime & ResourceStrings.GetString(82438990) & StatusAtual & ResourceStrings.GetString(82438990) & nbkTotalPrinted_Na & ResourceStrings.GetString(82438990) & Spl_Serial_Doc & ResourceStrings.GetString(82438990) & CPC_Serial_Na_10 & ResourceStrings.GetString(82438990) & Tones_Na_Per_10 & ResourceStrings.GetString(82438990) & Belt_Na_10 & ResourceStrings.GetString(82438990) & porc_Na_10 & ResourceStrings.GetString(82438990) & ColorNa_10)
                SaveSupplyLevel(_deviceName, _deviceSerial, DeviceTime, Name, Device_Xml, StatusAtual, Belt_Na_10, ColorNa_10, Spl_Serial_Doc, Counter_Na_10, Level_Toner_Na_10, CPC_Serial_Na_10, porc_Na_10)

                '///********************Get Toner 03 ************************************///
                CPC_Serial_Na_10 = CStr(_dh.Spl_Serial_Doc)
                Spl_Serial_Doc = packet.Pdu.VbList(14).Value.ToString()
                Tones_Na_Per_10 = ResourceStrings.GetString(82392178)
                Counter_Na_10 = nbkTotalPrinted_Na

                ' Slot 3 uses level at index 16 over divisor at index 15, with the same rounding
                ' and the same floor of 1 for the stored level.
                porc_Na_10 = CInt(CInt(packet.Pdu.VbList(16).Value.ToString()) / CInt(packet.Pdu.VbList(15).Value.ToString()) * 100)
                If CInt(packet.Pdu.VbList(16).Value.ToString()) > 0 Then
                    Level_Toner_Na_10 = CInt(packet.Pdu.VbList(16).Value.ToString())
                Else
                    Level_Toner_Na_10 = 1
                End If

                Belt_Na_10 = CStr(_dh.Samsung_T2_Roller)
                ColorNa_10 = _dh.Color_Na

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DeviceTime & ResourceStrings.GetString(82438990) & StatusAtual & ResourceStrings.GetString(82438990) & nbkTotalPrinted_Na & ResourceStrings.GetString(82438990) & Spl_Serial_Doc & ResourceStrings.GetString(82438990) & CPC_Serial_Na_10 & ResourceStrings.GetString(82438990) & Tones_Na_Per_10 & ResourceStrings.GetString(82438990) & Belt_Na_10 & ResourceStrings.GetString(82438990) & porc_Na_10 & ResourceStrings.GetString(82438990) & ColorNa_10)
                SaveSupplyLevel(_deviceName, _deviceSerial, DeviceTime, Name, Device_Xml, StatusAtual, Belt_Na_10, ColorNa_10, Spl_Serial_Doc, Counter_Na_10, Level_Toner_Na_10, CPC_Serial_Na_10, porc_Na_10)

                '///********************Get Toner 04 ************************************///
                CPC_Serial_Na_10 = CStr(_dh.Spl_Serial_Doc)
                Spl_Serial_Doc = packet.Pdu.VbList(17).Value.ToString()
                Tones_Na_Per_10 = ResourceStrings.GetString(82392178)
                Counter_Na_10 = nbkTotalPrinted_Na

                ' Slot 4 uses level at index 19 over divisor at index 18.
                porc_Na_10 = CInt(CInt(packet.Pdu.VbList(19).Value.ToString()) / CInt(packet.Pdu.VbList(18).Value.ToString()) * 100)
                If CInt(packet.Pdu.VbList(19).Value.ToString()) > 0 Then
                    Level_Toner_Na_10 = CInt(packet.Pdu.VbList(19).Value.ToString())
                Else
                    Level_Toner_Na_10 = 1
                End If

                Belt_Na_10 = CStr(_dh.Samsung_Tray_1_Retard_Roller)
                ColorNa_10 = _dh.Color_Na

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DeviceTime & ResourceStrings.GetString(82438990) & StatusAtual & ResourceStrings.GetString(82438990) & nbkTotalPrinted_Na & ResourceStrings.GetString(82438990) & Spl_Serial_Doc & ResourceStrings.GetString(82438990) & CPC_Serial_Na_10 & ResourceStrings.GetString(82438990) & Tones_Na_Per_10 & ResourceStrings.GetString(82438990) & Belt_Na_10 & ResourceStrings.GetString(82438990) & porc_Na_10 & ResourceStrings.GetString(82438990) & ColorNa_10)
                SaveSupplyLevel(_deviceName, _deviceSerial, DeviceTime, Name, Device_Xml, StatusAtual, Belt_Na_10, ColorNa_10, Spl_Serial_Doc, Counter_Na_10, Level_Toner_Na_10, CPC_Serial_Na_10, porc_Na_10)

            Catch ex As Exception
                ' One Catch covers all four slots, so an exception in a slot skips that slot and
                ' all later ones. Slots already passed to SaveSupplyLevel remain saved.
                _logger.SPL_Error(StatusAtual, ResourceStrings.GetString(82409526) & ex.Message)
            End Try

            ' Both calls get the same ip, community and version as the poll. They run outside any
            ' inner Try, so only an SnmpException from them is handled, by the outer Catch.
            Alertas = GetDeviceAlerts(ip, community, versao)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, versao, StatusAtual, _deviceName, _deviceSerial, nbkTotalPrinted_Na)

            Try
                ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped for this
                ' poll.
                WriteXMLData(ip, community, versao, Device_Xml, Name, StatusAtual, DeviceDate)
                ' Besides the name and status, this receives the description, the serial and label
                ' from indexes 3 and 2, the mapped status text, the decoded hostname and model,
                ' and the two model strings read at the start.
                SaveInventoryReport(_deviceName, _deviceSerial, DeviceDate, Device_Xml, Name, StatusAtual, Desc, Serial, DeviceHostip_Na, DeviceHostname_Na, DeviceModel_Na, ip, DeviceLabel, Printer_Model_Old, Printer_Model_New)
            Catch ex As Exception
                ' Failures in either persistence call are only traced, so the method still returns
                ' normally and the alerts and events assigned above are kept.
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82409494) & Name)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & ip)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & StatusAtual)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            End Try

        Catch ex As SnmpException
            ' The five _errorLog entries open and close with the same resource line. The middle
            ' three are prefixed with the current date in the same format as DeviceDate.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' Called only after all five entries are added, so every one of them is included in
            ' what GravaLogError handles. The trace log then repeats the ip and message.
            GravaLogError()
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82409914))
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & ip)
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
        End Try
    End Sub
End Class
