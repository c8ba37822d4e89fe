' Collects one printer's counters and consumable levels, then hands them to the reporting and
' persistence helpers of GetData. Each routine follows the same path: it clears the shared
' _reportLines and _detailLines buffers, reads values over SNMP, appends delimited lines for the
' device, records supply levels, refreshes Alertas and Eventos, and finally calls WriteXMLData and
' then SaveInventoryReport. ReadDeviceCounters2 also fetches three HTTP pages from the device and
' splits them on semicolons. RegexPantum pulls a Base64-encoded integer out of each segment.
' Values missing from those pages stay at zero, and the total counter falls back to SNMP.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Contadores"

    ''' <summary>
    ''' Builds a single-counter report: one summary line holding the total read over SNMP, one
    ''' black-toner detail line, and one supply-level record. The alert, event, XML and inventory
    ''' steps run afterwards. Only SnmpException is caught at the outer level, so any other
    ''' exception from the unguarded SNMP reads propagates to the caller.
    ''' </summary>
    Private Sub RecordDeviceStatus(ByVal address As String, ByVal community As String, ByVal modelo As String, ByVal isSerialNumber As Boolean)

        Try

            _logger.TraceLog(ResourceStrings.GetString(82434621), ResourceStrings.GetString(82339181))

            Dim typeCode, mac, DateTimeData As String
            Dim toner As Integer
            Dim printer, serial As String
            Dim maxCantidadToner As Integer
            Dim TonerNivelActual, tonerSerial, tonerDescripcion, color As String
            ' reportSource and reportKind are only forwarded to SaveInventoryReport;
            ' ReadDeviceCounters2 uses a different reportKind resource.
            Dim reportSource As String = ResourceStrings.GetString(82439336)
            Dim reportKind As String = ResourceStrings.GetString(82439333)
            ' Two clocks are taken from the same moment with different formats: DateTimeData goes
            ' into the delimited lines, XML and inventory report, and timesTamp goes only to
            ' SaveSupplyLevel.
            DateTimeData = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim timesTamp As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' The buffers are class-level and shared by every collection routine, so they are
            ' emptied first to keep one device's lines from mixing with the previous call's.
            _reportLines.Clear()
            _detailLines.Clear()
            ' printer and serial are fixed resource values, not readings from the device; printer
            ' also serves as the trace tag.
            printer = ResourceStrings.GetString(82434621)
            serial = ResourceStrings.GetString(82545117)
            Dim data As String = String.Empty

            'Chequeo tipo de impresora
            Dim printerType As String = QueryValueText(address, community, modelo, ResourceStrings.GetString(82442456))
            ' typeCode is reset here before the Select Case; whatever value it ends with is used
            ' only as an argument to SaveInventoryReport.
            typeCode = String.Empty
            Select Case typeCode
                Case ResourceStrings.GetString(82437027)
                    typeCode = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    typeCode = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    typeCode = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    typeCode = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    typeCode = ResourceStrings.GetString(82436943)
            End Select

            ' The MAC is read once and reused as a key column in every line and in the supply,
            ' event and XML calls below.
            mac = QueryValueText(address, community, modelo, ResourceStrings.GetString(82545096))
            Dim attributes As String = String.Empty
            Dim date_ As String = String.Empty
            Dim extraData As String = String.Empty
            ' This integer total feeds the summary line, the toner detail line, SaveSupplyLevel
            ' and the event query, so all of them report the same reading.
            toner = QueryValueInt(address, community, modelo, ResourceStrings.GetString(82545064))
            ' Summary line layout: name, serial, DateTimeData and MAC joined by the common
            ' separator, then a second resource marker before the counter value.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                             DateTimeData & ResourceStrings.GetString(82438990) & mac & ResourceStrings.GetString(82436922) & toner)

            'TONER NEGRO /////////////////////////////////////////////////////////////////////////////////
            Try
                ' The whole black-toner step is guarded by a catch that does nothing. If an SNMP
                ' read here fails, no detail line or supply record is written, but alerts, events
                ' and the XML/inventory step still run.
                TonerNivelActual = QueryValueText(address, community, modelo, ResourceStrings.GetString(82545035))
                tonerSerial = String.Empty
                Dim TonerCapacidadMaxima As String = String.Empty
                tonerDescripcion = _dh.Toner
                maxCantidadToner = QueryValueInt(address, community, modelo, ResourceStrings.GetString(82546085))
                color = _dh.Color_Black
                ' A maximum of -3 reported by the device is stored as 1, for example -3 becomes 1
                ' while 8000 is kept unchanged.
                If maxCantidadToner.Equals(-3) Then maxCantidadToner = 1

                ' The detail line has eleven fields in a fixed order: name, serial, time, MAC,
                ' total, current level, supply serial, capacity text, description, numeric
                ' maximum, color. Supply serial and capacity text are always empty here.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                                 DateTimeData & ResourceStrings.GetString(82438990) & mac & ResourceStrings.GetString(82438990) &
                                 toner & ResourceStrings.GetString(82438990) & TonerNivelActual & ResourceStrings.GetString(82438990) &
                                 tonerSerial & ResourceStrings.GetString(82438990) & TonerCapacidadMaxima & ResourceStrings.GetString(82438990) &
                                 tonerDescripcion & ResourceStrings.GetString(82438990) & maxCantidadToner & ResourceStrings.GetString(82438990) & color)
                ' The current level is passed as read, as text, alongside the integer total and
                ' the adjusted maximum.
                SaveSupplyLevel(_deviceName, _deviceSerial, timesTamp, printer, serial, mac, tonerDescripcion, color, TonerNivelActual, toner, tonerSerial, maxCantidadToner)
            Catch ex As Exception
            End Try

            'ALERTAS
            Alertas = GetDeviceAlerts(address, community, modelo)
            ' EVENTOS
            Eventos = _deviceEvents.GetDeviceAlerts(address, community, modelo, mac, _deviceName, _deviceSerial, toner)

            ' Alerts and events are refreshed before this block, so they are updated even when XML
            ' writing or the inventory save fails.
            Try
                ' WriteXMLData comes before SaveInventoryReport within one Try, so an exception in
                ' it skips the inventory save and is only logged.
                WriteXMLData(address, community, modelo, serial, printer, mac, DateTimeData)

                'Consumibles
                SaveInventoryReport(_deviceName, _deviceSerial, DateTimeData, serial, printer, mac, attributes, printerType, typeCode, date_, extraData, address, data, reportSource, reportKind)

            Catch ex As Exception
                ' Non-SNMP failures of the XML or inventory step are logged with the exception
                ' message and not rethrown.
                _logger.TraceLog(ResourceStrings.GetString(82430488), ResourceStrings.GetString(82544904) & ex.Message)
            End Try

        Catch ex As SnmpException
            ' Reached when an SNMP read outside the inner guards throws; the remaining steps of
            ' the routine are skipped.
            _logger.TraceLog(ResourceStrings.GetString(82430488), ResourceStrings.GetString(82545386) & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Performs the same steps in the same order as RecordDeviceStatus. Only the trace tag and the
    ''' resource used for the printer value differ, so a change to one usually has to be mirrored in
    ''' the other.
    ''' </summary>
    Private Sub RecordDeviceStatusBackup(ByVal address As String, ByVal community As String, ByVal modelo As String, ByVal isSerialNumber As Boolean)

        Try

            _logger.TraceLog(ResourceStrings.GetString(82545959), ResourceStrings.GetString(82339181))

            Dim typeCode, mac, DateTimeData As String
            Dim toner As Integer
            Dim printer, serial As String
            Dim maxCantidadToner As Integer
            Dim TonerNivelActual, tonerSerial, tonerDescripcion, color As String
            Dim reportSource As String = ResourceStrings.GetString(82439336)
            Dim reportKind As String = ResourceStrings.GetString(82439333)
            DateTimeData = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim timesTamp As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            _detailLines.Clear()
            ' This is the printer value that separates this routine's records from
            ' RecordDeviceStatus; it reaches SaveSupplyLevel, WriteXMLData and
            ' SaveInventoryReport.
            printer = ResourceStrings.GetString(82435321)
            serial = ResourceStrings.GetString(82545117)
            Dim data As String = String.Empty

            'Chequeo tipo de impresora
            Dim printerType As String = QueryValueText(address, community, modelo, ResourceStrings.GetString(82442456))
            typeCode = String.Empty
            Select Case typeCode
                Case ResourceStrings.GetString(82437027)
                    typeCode = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    typeCode = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    typeCode = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    typeCode = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    typeCode = ResourceStrings.GetString(82436943)
            End Select

            mac = QueryValueText(address, community, modelo, ResourceStrings.GetString(82545096))
            Dim attributes As String = String.Empty
            Dim date_ As String = String.Empty
            Dim extraData As String = String.Empty
            toner = QueryValueInt(address, community, modelo, ResourceStrings.GetString(82545064))
            ' Same summary line format as RecordDeviceStatus, carrying the SNMP total counter.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                             DateTimeData & ResourceStrings.GetString(82438990) & mac & ResourceStrings.GetString(82436922) & toner)

            'TONER NEGRO /////////////////////////////////////////////////////////////////////////////////
            Try
                ' Black toner is read from the same SNMP identifiers as in RecordDeviceStatus; a
                ' failure here is swallowed by the empty catch.
                TonerNivelActual = QueryValueText(address, community, modelo, ResourceStrings.GetString(82545035))
                tonerSerial = String.Empty
                Dim TonerCapacidadMaxima As String = String.Empty
                tonerDescripcion = _dh.Toner
                maxCantidadToner = QueryValueInt(address, community, modelo, ResourceStrings.GetString(82546085))
                color = _dh.Color_Black
                ' The same -3 to 1 substitution applies to the maximum capacity.
                If maxCantidadToner.Equals(-3) Then maxCantidadToner = 1

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                                 DateTimeData & ResourceStrings.GetString(82438990) & mac & ResourceStrings.GetString(82438990) &
                                 toner & ResourceStrings.GetString(82438990) & TonerNivelActual & ResourceStrings.GetString(82438990) &
                                 tonerSerial & ResourceStrings.GetString(82438990) & TonerCapacidadMaxima & ResourceStrings.GetString(82438990) &
                                 tonerDescripcion & ResourceStrings.GetString(82438990) & maxCantidadToner & ResourceStrings.GetString(82438990) & color)
                SaveSupplyLevel(_deviceName, _deviceSerial, timesTamp, printer, serial, mac, tonerDescripcion, color, TonerNivelActual, toner, tonerSerial, maxCantidadToner)
            Catch ex As Exception
            End Try

            'ALERTAS
            Alertas = GetDeviceAlerts(address, community, modelo)
            ' EVENTOS
            Eventos = _deviceEvents.GetDeviceAlerts(address, community, modelo, mac, _deviceName, _deviceSerial, toner)

            Try
                ' The XML and inventory steps share one Try, so a failure in the first skips the
                ' second and is logged.
                WriteXMLData(address, community, modelo, serial, printer, mac, DateTimeData)

                'Consumibles
                SaveInventoryReport(_deviceName, _deviceSerial, DateTimeData, serial, printer, mac, attributes, printerType, typeCode, date_, extraData, address, data, reportSource, reportKind)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82430488), ResourceStrings.GetString(82544904) & ex.Message)
            End Try

        Catch ex As SnmpException
            ' Only SnmpException is handled here; other exceptions reach the caller.
            _logger.TraceLog(ResourceStrings.GetString(82430488), ResourceStrings.GetString(82545386) & ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Turns one semicolon-separated segment of a device web page into an integer. The first match
    ''' of a pattern held in ResourceStrings must capture a Base64 text in group 1; that text is
    ''' decoded as UTF-8 and converted with CInt. For example, a capture of MTIz decodes to 123. The
    ''' result is 0 when nothing matches and also when decoding or conversion throws, so callers
    ''' cannot tell a real zero from a failure.
    ''' </summary>
    Public Function RegexPantum(input As String) As Integer
        Try
            Dim codeData As Integer = 0

            Dim input_data As String = input
            ' The pattern is built on every call; only Groups(1) of the first match is used, so
            ' the pattern must define at least one capture group.
            Dim rgx As New Regex(ResourceStrings.GetString(82545939))

            Dim matches As MatchCollection = rgx.Matches(input_data)

            If matches.Count > 0 Then
                Dim capturedValue As String = matches(0).Groups(1).Value
                Dim base64EncodedData As String = capturedValue
                ' Convert.FromBase64String throws FormatException on malformed input, which the
                ' catch below turns into 0.
                Dim raw As Byte() = Convert.FromBase64String(base64EncodedData)

                Dim decodedString As String = System.Text.UTF8Encoding.UTF8.GetString(raw)
                ' CInt throws on text that is not numeric or does not fit in an Integer; that case
                ' also returns 0.
                codeData = CInt(decodedString)
            End If
            Return codeData
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Collects a full counter set. The total starts as an SNMP reading, then three HTTP pages from
    ''' the device supply the per-category counters, the copied-page count and two tray values.
    ''' Derived totals are computed, eleven summary lines are written, and black toner and drum
    ''' detail lines follow, before the common alert, event, XML and inventory steps.
    ''' </summary>
    Private Sub ReadDeviceCounters2(ByVal address As String, ByVal community As String, ByVal modelo As String, ByVal isSerialNumber As Boolean)

        Try

            _logger.TraceLog(ResourceStrings.GetString(82436080), ResourceStrings.GetString(82339181))

            Dim mac, DateTimeData, typeCode As String
            Dim cantidadTotal As Integer
            Dim printer, serial As String
            Dim totalStamps, stampsMono, stampsColor, stampsLado1, stampsHpage, stampsEsp, stampsGrapas, stampsEtiquetas, cantidadPaginasCopiadas As Integer
            Dim maxCantidadToner, maxCantidadDrum As Integer
            Dim timesTamp As String
            Dim marcosInf_, informePapelBandeja2, informePapelBandeja4 As Integer
            Dim TonerNivelActual, tonerSerial, tonerDescripcion, color As String
            Dim drumNivelActual, drumSerial, drumDescripcion, drumColor As String
            Dim reportSource As String = ResourceStrings.GetString(82439336)
            ' The report kind differs from the single-counter routines, so SaveInventoryReport
            ' receives a different category for this data.
            Dim reportKind As String = ResourceStrings.GetString(82437233)
            DateTimeData = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            timesTamp = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            _detailLines.Clear()
            printer = ResourceStrings.GetString(82436080)
            serial = ResourceStrings.GetString(82545117)
            Dim data As String = String.Empty

            'Chequeo tipo de impresora
            Dim printerType As String = QueryValueText(address, community, modelo, ResourceStrings.GetString(82442456))
            typeCode = String.Empty
            Select Case typeCode
                Case ResourceStrings.GetString(82437027)
                    typeCode = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    typeCode = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    typeCode = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    typeCode = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    typeCode = ResourceStrings.GetString(82436943)
            End Select

            mac = QueryValueText(address, community, modelo, ResourceStrings.GetString(82545096))
            Dim attributes As String = String.Empty
            Dim date_ As String = String.Empty
            Dim extraData As String = String.Empty
            ' This SNMP total is only a starting value; the first HTTP page can overwrite it when
            ' its total marker is present.
            cantidadTotal = QueryValueInt(address, community, modelo, ResourceStrings.GetString(82545064))

            ' Every counter is zeroed before the HTTP reads, so any page that fails or lacks a
            ' marker leaves its counters at 0 in the report.
            stampsMono = 0
            stampsColor = 0
            stampsLado1 = 0
            stampsHpage = 0
            stampsEsp = 0
            stampsGrapas = 0
            stampsEtiquetas = 0
            cantidadPaginasCopiadas = 0
            marcosInf_ = 0
            informePapelBandeja2 = 0
            informePapelBandeja4 = 0
            totalStamps = 0
            Try
                _logger.TraceLog(ResourceStrings.GetString(82436080), ResourceStrings.GetString(82545347))

                ' The URL is a resource prefix, the device address and a page path; the method is
                ' also taken from ResourceStrings.
                Dim httpRequest As HttpWebRequest = WebRequest.Create(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82545327))
                httpRequest.Method = ResourceStrings.GetString(82545281)
                Dim infoContaores As String = String.Empty
                ' The response and reader are disposed by the Using blocks even when reading
                ' throws; the raw body is traced for diagnosis.
                Using response As HttpWebResponse = httpRequest.GetResponse
                    Using reader As New StreamReader(response.GetResponseStream())
                        infoContaores = reader.ReadToEnd()
                        _logger.TraceLog(ResourceStrings.GetString(82436080), infoContaores)
                    End Using

                End Using

                Dim nameContador As String
                ' Each segment is tested against every marker without stopping. A segment holding
                ' two markers sets both counters, and if several segments contain the same marker,
                ' the last one wins.
                For Each nameContador In infoContaores.Split(";"c)
                    _logger.TraceLog(ResourceStrings.GetString(82545275), nameContador)
                    If nameContador.ToString.Contains(ResourceStrings.GetString(82545258)) Then
                        ' RegexPantum returns 0 on a failed decode, which replaces the SNMP total;
                        ' the fallback after the three pages handles that zero.
                        cantidadTotal = RegexPantum(nameContador)
                    End If
                    If nameContador.ToString.Contains(ResourceStrings.GetString(82545238)) Then
                        stampsMono = RegexPantum(nameContador)
                    End If
                    If nameContador.ToString.Contains(ResourceStrings.GetString(82545204)) Then
                        stampsColor = RegexPantum(nameContador)
                    End If
                    If nameContador.ToString.Contains(ResourceStrings.GetString(82545183)) Then
                        stampsLado1 = RegexPantum(nameContador)
                    End If
                    If nameContador.ToString.Contains(ResourceStrings.GetString(82545158)) Then
                        stampsHpage = RegexPantum(nameContador)
                    End If
                    If nameContador.ToString.Contains(ResourceStrings.GetString(82545634)) Then
                        stampsEsp = RegexPantum(nameContador)
                    End If
                    If nameContador.ToString.Contains(ResourceStrings.GetString(82545613)) Then
                        stampsGrapas = RegexPantum(nameContador)
                    End If
                    If nameContador.ToString.Contains(ResourceStrings.GetString(82545588)) Then
                        stampsEtiquetas = RegexPantum(nameContador)
                    End If
                Next

            Catch [eRROR] As Exception
                ' A failure on this page only loses its counters; the next two pages are still
                ' requested.
                _logger.TraceLog(ResourceStrings.GetString(82436080), ResourceStrings.GetString(82545552) & [eRROR].Message)
            End Try

            Try
                _logger.TraceLog(ResourceStrings.GetString(82436080), ResourceStrings.GetString(82545522))
                Dim httpRequest As HttpWebRequest
                ' The second page is searched for a single marker that yields the copied-page
                ' count.
                httpRequest = WebRequest.Create(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82545503))
                httpRequest.Method = ResourceStrings.GetString(82545281)
                Dim infoContaores As String = String.Empty
                Using response As HttpWebResponse = httpRequest.GetResponse
                    Using reader As New StreamReader(response.GetResponseStream())
                        infoContaores = reader.ReadToEnd()
                        _logger.TraceLog(ResourceStrings.GetString(82436080), infoContaores)
                    End Using

                End Using

                Dim nameContador As String
                For Each nameContador In infoContaores.Split(";"c)
                    If nameContador.ToString.Contains(ResourceStrings.GetString(82545470)) Then
                        ' cantidadPaginasCopiadas is later subtracted from the total to get
                        ' printed pages.
                        cantidadPaginasCopiadas = RegexPantum(nameContador)
                    End If
                Next

            Catch [eRROR] As Exception
                _logger.TraceLog(ResourceStrings.GetString(82436080), ResourceStrings.GetString(82545552) & [eRROR].Message)
            End Try

            Try
                _logger.TraceLog(ResourceStrings.GetString(82436080), ResourceStrings.GetString(82545435))
                Dim httpRequest As HttpWebRequest
                ' The third page supplies tray values; only trays 2 and 4 are kept, for the
                ' marcosInf_ sum.
                httpRequest = WebRequest.Create(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82545412))
                httpRequest.Method = ResourceStrings.GetString(82545281)
                Dim infoContaores As String = String.Empty
                Using response As HttpWebResponse = httpRequest.GetResponse
                    Using reader As New StreamReader(response.GetResponseStream())
                        infoContaores = reader.ReadToEnd()
                        _logger.TraceLog(ResourceStrings.GetString(82436080), infoContaores)
                    End Using

                End Using

                Dim nameContador As String
                For Each nameContador In infoContaores.Split(";"c)
                    If nameContador.ToString.Contains(ResourceStrings.GetString(82545895)) Then
                        RegexPantum(nameContador)
                    End If
                    If nameContador.ToString.Contains(ResourceStrings.GetString(82545858)) Then
                        ' The tray 2 value becomes one operand of marcosInf_.
                        informePapelBandeja2 = RegexPantum(nameContador)
                    End If
                    If nameContador.ToString.Contains(ResourceStrings.GetString(82545825)) Then
                        RegexPantum(nameContador)
                    End If
                    If nameContador.ToString.Contains(ResourceStrings.GetString(82545800)) Then
                        informePapelBandeja4 = RegexPantum(nameContador)
                    End If
                Next

            Catch [eRROR] As Exception
                ' Errors from all three pages are logged with the same prefix, and each one only
                ' affects its own counters.
                _logger.TraceLog(ResourceStrings.GetString(82436080), ResourceStrings.GetString(82545552) & [eRROR].Message)
            End Try

            'CAMBIO PORQUE NO LA TRAE
            If cantidadTotal.Equals(0) Then
                ' Re-reads the SNMP total when the HTTP total came out as 0, for example after a
                ' failed decode.
                cantidadTotal = QueryValueInt(address, community, modelo, ResourceStrings.GetString(82545064))
            End If

            ' Printed pages are the total minus copied pages, for example 1500 - 300 = 1200. If
            ' the copy page failed, copied is 0 and printed equals the total.
            totalStamps = cantidadTotal - cantidadPaginasCopiadas
            ' For example, tray 2 = 40 and tray 4 = 10 give marcosInf_ = 50.
            marcosInf_ = informePapelBandeja4 + informePapelBandeja2

            ' For one device name held in ResourceStrings, compared in upper case, printed pages
            ' equal the total and every per-category counter is reported as 0. Copied pages and
            ' marcosInf_ keep their values.
            If _deviceName.ToUpper.Equals(ResourceStrings.GetString(82368035)) Then
                totalStamps = cantidadTotal
                cantidadTotal = totalStamps
                stampsLado1 = 0
                stampsMono = 0
                stampsColor = 0
                stampsEsp = 0
                stampsGrapas = 0
                stampsHpage = 0
                stampsEtiquetas = 0
            End If

            ' Eleven summary lines share the name, serial, time and MAC prefix; each one differs
            ' only in the marker resource and the value that follows it.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                             DateTimeData & ResourceStrings.GetString(82438990) & mac & ResourceStrings.GetString(82436922) & cantidadTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                             DateTimeData & ResourceStrings.GetString(82438990) & mac & ResourceStrings.GetString(82437526) & cantidadPaginasCopiadas)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                             DateTimeData & ResourceStrings.GetString(82438990) & mac & ResourceStrings.GetString(82437538) & totalStamps)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                             DateTimeData & ResourceStrings.GetString(82438990) & mac & ResourceStrings.GetString(82437485) & marcosInf_)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                             DateTimeData & ResourceStrings.GetString(82438990) & mac & ResourceStrings.GetString(82379870) & stampsLado1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                             DateTimeData & ResourceStrings.GetString(82438990) & mac & ResourceStrings.GetString(82392937) & stampsColor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                             DateTimeData & ResourceStrings.GetString(82438990) & mac & ResourceStrings.GetString(82395569) & stampsEsp)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                             DateTimeData & ResourceStrings.GetString(82438990) & mac & ResourceStrings.GetString(82545779) & stampsGrapas)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                             DateTimeData & ResourceStrings.GetString(82438990) & mac & ResourceStrings.GetString(82395528) & stampsHpage)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                             DateTimeData & ResourceStrings.GetString(82438990) & mac & ResourceStrings.GetString(82401323) & stampsEtiquetas)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                             DateTimeData & ResourceStrings.GetString(82438990) & mac & ResourceStrings.GetString(82390642) & stampsMono)

            'TONER NEGRO /////////////////////////////////////////////////////////////////////////////////
            Try
                ' Toner level and maximum use different SNMP identifiers from the single-counter
                ' routines; the rest of the detail line has the same layout.
                TonerNivelActual = QueryValueText(address, community, modelo, ResourceStrings.GetString(82545762))
                tonerSerial = String.Empty
                Dim TonerCapacidadMaxima As String = String.Empty
                tonerDescripcion = _dh.Toner
                maxCantidadToner = QueryValueInt(address, community, modelo, ResourceStrings.GetString(82545723))
                color = _dh.Color_Black
                ' The same -3 to 1 substitution is applied to the toner maximum.
                If maxCantidadToner.Equals(-3) Then maxCantidadToner = 1

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                                 DateTimeData & ResourceStrings.GetString(82438990) & mac & ResourceStrings.GetString(82438990) &
                                 cantidadTotal & ResourceStrings.GetString(82438990) & TonerNivelActual & ResourceStrings.GetString(82438990) &
                                 tonerSerial & ResourceStrings.GetString(82438990) & TonerCapacidadMaxima & ResourceStrings.GetString(82438990) &
                                 tonerDescripcion & ResourceStrings.GetString(82438990) & maxCantidadToner & ResourceStrings.GetString(82438990) & color)
                ' The total passed here is the final cantidadTotal, after the HTTP override and
                ' the SNMP fallback.
                SaveSupplyLevel(_deviceName, _deviceSerial, timesTamp, printer, serial, mac, tonerDescripcion, color, TonerNivelActual, cantidadTotal, tonerSerial, maxCantidadToner)
            Catch ex As Exception
            End Try

            'DRUM /////////////////////////////////////////////////////////////////////////////////
            Try
                ' The drum is handled like the toner but in its own Try, so a failed toner read
                ' does not prevent the drum record, and the reverse also holds.
                drumNivelActual = QueryValueText(address, community, modelo, ResourceStrings.GetString(82545680))
                drumSerial = String.Empty
                Dim drumCapacidadMaxima As String = String.Empty
                drumDescripcion = _dh.Drum_Photoconductor
                maxCantidadDrum = QueryValueInt(address, community, modelo, ResourceStrings.GetString(82546167))
                drumColor = _dh.Color_Black
                ' A drum maximum of -3 is likewise stored as 1.
                If maxCantidadDrum.Equals(-3) Then maxCantidadDrum = 1

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                                 DateTimeData & ResourceStrings.GetString(82438990) & mac & ResourceStrings.GetString(82438990) &
                                 cantidadTotal & ResourceStrings.GetString(82438990) & drumNivelActual & ResourceStrings.GetString(82438990) &
                                 drumSerial & ResourceStrings.GetString(82438990) & drumCapacidadMaxima & ResourceStrings.GetString(82438990) &
                                 drumDescripcion & ResourceStrings.GetString(82438990) & maxCantidadDrum & ResourceStrings.GetString(82438990) & drumColor)
                ' Each consumable produces its own SaveSupplyLevel call with its own description,
                ' level and maximum.
                SaveSupplyLevel(_deviceName, _deviceSerial, timesTamp, printer, serial, mac, drumDescripcion, drumColor, drumNivelActual, cantidadTotal, drumSerial, maxCantidadDrum)
            Catch ex As Exception
            End Try

            'ALERTAS
            Alertas = GetDeviceAlerts(address, community, modelo)
            ' EVENTOS
            Eventos = _deviceEvents.GetDeviceAlerts(address, community, modelo, mac, _deviceName, _deviceSerial, cantidadTotal)

            ' Same closing step as the other routines: if WriteXMLData throws, SaveInventoryReport
            ' is skipped and the error is logged.
            Try
                WriteXMLData(address, community, modelo, serial, printer, mac, DateTimeData)

                'Consumibles
                SaveInventoryReport(_deviceName, _deviceSerial, DateTimeData, serial, printer, mac, attributes, printerType, typeCode, date_, extraData, address, data, reportSource, reportKind)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82436080), ResourceStrings.GetString(82544904) & ex.Message)
            End Try

        Catch ex As SnmpException
            ' The SNMP failure is traced under this routine's own tag with its own message prefix.
            _logger.TraceLog(ResourceStrings.GetString(82436080), ResourceStrings.GetString(82546122) & ex.Message)
        End Try
    End Sub

#End Region
End Class
