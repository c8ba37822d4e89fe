' Collects one device's status and counters and records them for reporting. A few values are read
' through QueryValueText and QueryValueInt using the address, community and version. Three HTTP
' pages on the device are then fetched and split on semicolons, and any line containing a marker
' string has its number taken with RegexPantum. From these counters the code derives two values.
' It then refills the shared _reportLines and _detailLines lists, saves toner and drum levels,
' gathers alerts and events, and writes the XML data and the inventory report.
Imports SnmpSharpNet
Imports System.Management
Imports System.Text
Imports System.Net
Imports System.IO
Imports System.Data.SqlClient
Imports TorneRo.Resources.General
Imports TorneRo.Resources.Security
Imports TorneRo.Resources.Logging
Imports System.ServiceProcess
Imports TorneRo.Resources.Database
Imports System.Net.Sockets

Partial Public Class GetData
    ' Escaneo INDIVIDUAL verIII
    Private Sub QueryDeviceStatus3(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal individual As Boolean)
        ' Only SnmpException is caught at this level. Any other exception raised outside the inner
        ' Try blocks leaves the method and reaches the caller.
        Try
            _logger.TraceLog(ResourceStrings.GetString(82431466), ResourceStrings.GetString(82339181))
            Dim model, line, dateText, statusText As String
            Dim totalCounter As Integer
            Dim line3, sourceName, sourceType As String
            Dim netCounter, counter1, counter2, counter3, counter4, counter5, counter6, counter7, counter8 As Integer
            Dim responseText1 As String
            Dim responseText2 As String
            Dim responseText3 As String
            Dim tonerLevel, drumLevel As Integer
            Dim dateStamp As String
            Dim counterSum, counter9, counter10 As Integer
            Dim request1 As HttpWebRequest
            Dim request2 As HttpWebRequest
            Dim line2 As String
            Dim request3 As HttpWebRequest
            Dim tonerSerial, tonerText, tonerName, tonerColor, drumSerial, drumText, drumName, drumColor As String
            ' These two values are only passed through, as the last two arguments of
            ' SaveInventoryReport.
            Dim extraValue1 As String = ResourceStrings.GetString(82439336)
            Dim extraValue2 As String = ResourceStrings.GetString(82437233)
            ' Two formats of the same moment: dateText goes into the report lines and SaveInventoryReport,
            ' dateStamp into SaveSupplyLevel.
            dateText = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            dateStamp = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Both lists are cleared before any query runs. If an SNMP query below throws, the
            ' method ends with both lists empty rather than holding the previous device's lines.
            _reportLines.Clear()
            _detailLines.Clear()
            ' sourceName is the same resource string that is used as the trace source in every log
            ' call here. It is passed to SaveSupplyLevel alongside sourceType.
            sourceName = ResourceStrings.GetString(82431466)
            sourceType = ResourceStrings.GetString(82545117)
            Dim blank1 As String = String.Empty
            ' This query sits outside the inner Try blocks. An SnmpException here jumps straight
            ' to the outer handler, so nothing is written.
            Dim deviceInfo As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))
            statusText = String.Empty
            ' The raw query result is mapped onto one of five status strings, and the first
            ' matching case wins. A result that matches none of them leaves statusText as an empty
            ' string in the inventory report.
            Select Case QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))
                Case ResourceStrings.GetString(82437027)
                    statusText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    statusText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    statusText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    statusText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    statusText = ResourceStrings.GetString(82436943)
            End Select
            model = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82545096))
            Dim blank2 As String = String.Empty
            Dim blank3 As String = String.Empty
            Dim blank4 As String = String.Empty
            ' This SNMP value is only a starting point for totalCounter. A matching line in the
            ' first HTTP page replaces it, and the check after the HTTP blocks queries it again if
            ' the final value is zero.
            totalCounter = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82545064))
            ' Every counter starts at zero. A failed HTTP block, or a page with no matching line,
            ' therefore contributes zero to the derived values and the report.
            counter1 = 0
            counter2 = 0
            counter3 = 0
            counter4 = 0
            counter5 = 0
            counter6 = 0
            counter7 = 0
            counter8 = 0
            counterSum = 0
            counter9 = 0
            counter10 = 0
            netCounter = 0

            ' Each of the three HTTP fetches has its own Try. A failure in one only logs the
            ' message, and the later fetches still run. Counters assigned before the failure keep
            ' their values.
            Try
                _logger.TraceLog(ResourceStrings.GetString(82431466), ResourceStrings.GetString(82545347))
                ' All three URLs share one prefix resource string followed by the IP address, and
                ' differ only in their suffix. All three use the same request method string.
                request1 = CType(WebRequest.Create(ResourceStrings.GetString(82381403) & ipAddress & ResourceStrings.GetString(82545327)), HttpWebRequest)
                request1.Method = ResourceStrings.GetString(82545281)
                responseText1 = String.Empty
                Using response1 As HttpWebResponse = CType(request1.GetResponse(), HttpWebResponse)
                    Using reader1 As New StreamReader(response1.GetResponseStream())
                        responseText1 = reader1.ReadToEnd()
                        _logger.TraceLog(ResourceStrings.GetString(82431466), responseText1)
                    End Using
                End Using
                ' The body is split on semicolons and each fragment is tested against every
                ' marker. If several fragments match the same marker, the last one wins. A
                ' fragment matching two markers sets both counters.
                For Each line In responseText1.Split(New Char() {";"c})
                    _logger.TraceLog(ResourceStrings.GetString(82546053), line)
                    If line.ToString().Contains(ResourceStrings.GetString(82545258)) Then
                        totalCounter = RegexPantum(line)
                    End If
                    If line.ToString().Contains(ResourceStrings.GetString(82545238)) Then
                        counter1 = RegexPantum(line)
                    End If
                    If line.ToString().Contains(ResourceStrings.GetString(82545204)) Then
                        counter2 = RegexPantum(line)
                    End If
                    If line.ToString().Contains(ResourceStrings.GetString(82545183)) Then
                        counter3 = RegexPantum(line)
                    End If
                    If line.ToString().Contains(ResourceStrings.GetString(82545158)) Then
                        counter4 = RegexPantum(line)
                    End If
                    If line.ToString().Contains(ResourceStrings.GetString(82545634)) Then
                        counter5 = RegexPantum(line)
                    End If
                    If line.ToString().Contains(ResourceStrings.GetString(82545613)) Then
                        counter6 = RegexPantum(line)
                    End If
                    If line.ToString().Contains(ResourceStrings.GetString(82545588)) Then
                        counter7 = RegexPantum(line)
                    End If
                Next
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82431466), ResourceStrings.GetString(82545552) & ex.Message)
            End Try

            Try
                _logger.TraceLog(ResourceStrings.GetString(82431466), ResourceStrings.GetString(82545522))
                request2 = CType(WebRequest.Create(ResourceStrings.GetString(82381403) & ipAddress & ResourceStrings.GetString(82545503)), HttpWebRequest)
                request2.Method = ResourceStrings.GetString(82545281)
                responseText2 = String.Empty
                Using response2 As HttpWebResponse = CType(request2.GetResponse(), HttpWebResponse)
                    Using reader2 As New StreamReader(response2.GetResponseStream())
                        responseText2 = reader2.ReadToEnd()
                        _logger.TraceLog(ResourceStrings.GetString(82431466), responseText2)
                    End Using
                End Using
                ' Only one marker is checked in the second page. The value it yields becomes
                ' counter8, which is later subtracted from the total.
                For Each line2 In responseText2.Split(New Char() {";"c})
                    If line2.ToString().Contains(ResourceStrings.GetString(82545470)) Then
                        counter8 = RegexPantum(line2)
                    End If
                Next
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82431466), ResourceStrings.GetString(82545552) & ex.Message)
            End Try

            Try
                _logger.TraceLog(ResourceStrings.GetString(82431466), ResourceStrings.GetString(82545435))
                request3 = CType(WebRequest.Create(ResourceStrings.GetString(82381403) & ipAddress & ResourceStrings.GetString(82545412)), HttpWebRequest)
                request3.Method = ResourceStrings.GetString(82545281)
                responseText3 = String.Empty
                Using response3 As HttpWebResponse = CType(request3.GetResponse(), HttpWebResponse)
                    Using reader3 As New StreamReader(response3.GetResponseStream())
                        responseText3 = reader3.ReadToEnd()
                        _logger.TraceLog(ResourceStrings.GetString(82431466), responseText3)
                    End Using
                End Using
                ' Four markers are checked in the third page, but only the second and fourth
                ' matches are stored (counter9 and counter10). These two are summed after the
                ' fetches.
                For Each line3 In responseText3.Split(New Char() {";"c})
                    If line3.ToString().Contains(ResourceStrings.GetString(82545895)) Then
                        RegexPantum(line3)
                    End If
                    If line3.ToString().Contains(ResourceStrings.GetString(82545858)) Then
                        counter9 = RegexPantum(line3)
                    End If
                    If line3.ToString().Contains(ResourceStrings.GetString(82545825)) Then
                        RegexPantum(line3)
                    End If
                    If line3.ToString().Contains(ResourceStrings.GetString(82545800)) Then
                        counter10 = RegexPantum(line3)
                    End If
                Next
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82431466), ResourceStrings.GetString(82545552) & ex.Message)
            End Try

            ' This fallback covers a zero total from either source, such as a failed SNMP read or
            ' a first-page fragment that yielded zero. The same query as before is repeated.
            If totalCounter.Equals(0) Then
                totalCounter = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82545064))
            End If
            ' netCounter is the total minus counter8. For example, a total of 1500 with counter8
            ' at 200 gives 1300.
            netCounter = totalCounter - counter8
            ' counterSum adds counter10 and counter9. For example, 40 plus 60 reports 100.
            counterSum = counter10 + counter9
            ' When the uppercased device name equals this resource string, netCounter becomes the
            ' full total and seven of the counters are zeroed. counter8 and counterSum keep their
            ' values and still appear in the second and fourth report lines.
            If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82368035)) Then
                netCounter = totalCounter
                totalCounter = netCounter
                counter3 = 0
                counter1 = 0
                counter2 = 0
                counter5 = 0
                counter6 = 0
                counter4 = 0
                counter7 = 0
            End If

            ' Eleven report lines are added. Each has the same prefix of name, serial, dateText
            ' and model, joined by the separator resource, then a label resource and one value.
            ' The order is: total, counter8, net, sum, then counters 3, 2, 5, 6, 4, 7 and 1.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & CStr(totalCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437526) & CStr(counter8))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437538) & CStr(netCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437485) & CStr(counterSum))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82379870) & CStr(counter3))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82392937) & CStr(counter2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82395569) & CStr(counter5))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82545779) & CStr(counter6))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82395528) & CStr(counter4))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82401323) & CStr(counter7))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82390642) & CStr(counter1))

            ' A failure in the toner block is swallowed, and the drum block and the rest still
            ' run. The detail line is added before SaveSupplyLevel, so if SaveSupplyLevel throws, the line stays in the list
            ' without its SaveSupplyLevel record.
            Try
                ' Any exception here, including an SnmpException from the two queries, is
                ' swallowed silently with no log entry, so a missing toner detail line leaves no
                ' trace.
                tonerSerial = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82545762))
                tonerText = String.Empty
                Dim tonerExtra As String = String.Empty
                tonerName = _dh.Toner
                tonerLevel = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82545723))
                tonerColor = _dh.Color_Black
                ' Only the exact reading -3 is replaced, by 1. For example, -3 is stored as 1,
                ' while other negative readings pass through unchanged to the detail line and
                ' SaveSupplyLevel.
                If tonerLevel.Equals(-3) Then
                    tonerLevel = 1
                End If
                ' Each detail line has eleven separator-joined fields, ending with the supply
                ' name, its level and its colour. tonerText and tonerExtra are always empty at
                ' this point.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & CStr(totalCounter) & ResourceStrings.GetString(82438990) & tonerSerial & ResourceStrings.GetString(82438990) & tonerText & ResourceStrings.GetString(82438990) & tonerExtra & ResourceStrings.GetString(82438990) & tonerName & ResourceStrings.GetString(82438990) & CStr(tonerLevel) & ResourceStrings.GetString(82438990) & tonerColor)
                ' SaveSupplyLevel takes its arguments in a different order from the detail line, with dateStamp
                ' rather than dateText.
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, sourceName, sourceType, model, tonerName, tonerColor, tonerSerial, totalCounter, tonerText, tonerLevel)
            Catch ex As Exception
            End Try

            ' The drum block mirrors the toner block with its own query identifiers. It is guarded
            ' separately, so a failed toner block does not stop it. Its failures are likewise
            ' swallowed without logging.
            Try
                drumSerial = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82545680))
                drumText = String.Empty
                Dim drumExtra As String = String.Empty
                drumName = _dh.Drum_Photoconductor
                drumLevel = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82546167))
                drumColor = _dh.Color_Black
                If drumLevel.Equals(-3) Then
                    drumLevel = 1
                End If
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & CStr(totalCounter) & ResourceStrings.GetString(82438990) & drumSerial & ResourceStrings.GetString(82438990) & drumText & ResourceStrings.GetString(82438990) & drumExtra & ResourceStrings.GetString(82438990) & drumName & ResourceStrings.GetString(82438990) & CStr(drumLevel) & ResourceStrings.GetString(82438990) & drumColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, sourceName, sourceType, model, drumName, drumColor, drumSerial, totalCounter, drumText, drumLevel)
            Catch ex As Exception
            End Try

            ' Both calls run outside any inner Try. A non-SNMP exception here skips the XML and
            ' inventory writes and propagates to the caller.
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)
            ' This call receives the final totalCounter, that is, after the zero fallback and the
            ' device-name rule have been applied.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, model, _deviceName, _deviceSerial, totalCounter)

            ' WriteXMLData and SaveInventoryReport share one Try, so if the XML write throws, SaveInventoryReport is skipped and
            ' only the message is logged.
            Try
                WriteXMLData(ipAddress, community, snmpVersion, sourceType, sourceName, model, dateText)
                ' The blank strings passed here are always empty. deviceInfo and statusText come
                ' from the two SNMP queries made at the start of the method.
                SaveInventoryReport(_deviceName, _deviceSerial, dateText, sourceType, sourceName, model, blank2, deviceInfo, statusText, blank3, blank4, ipAddress, blank1, extraValue1, extraValue2)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82431466), ResourceStrings.GetString(82544904) & ex.Message)
            End Try

        Catch ex As SnmpException
            ' Reaching this handler means the later steps were skipped. Whatever lines had been
            ' added to _reportLines and _detailLines by then are left in place.
            _logger.TraceLog(ResourceStrings.GetString(82431466), ResourceStrings.GetString(82546036) & ex.Message)
        End Try


    End Sub

End Class
