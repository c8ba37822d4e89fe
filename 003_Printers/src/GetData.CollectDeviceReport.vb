' Gathers one printer's page count and supply levels and records them as report lines, per-supply
' detail lines and rows, an XML write and an inventory row, then runs two alert lookups. Both
' routines follow the same sequence. They clear the shared _reportLines and _detailLines, read the
' text value s through QueryValueText, and fetch a status page to pull the page count from it.
' They then query seven supplies, each in its own Try, call WriteXMLData and SaveInventoryReport
' under one handler, and finish with the alert lookups. They differ only in the resource string
' stored in y and in one extra trace call in the second routine.
Imports SnmpSharpNet
Imports TorneRo.Resources.Library

Partial Public Class GetData

#Region "HP_Color_Inspire_Ink_Presets_Cleaning"


    ''' <summary>
    ''' Collects the page count and supply levels for one printer and stores them. ipAddress is
    ''' placed in the status-page URL and passed to SaveInventoryReport. community and version are
    ''' passed unchanged, together with ipAddress, to every SNMP query and to both alert calls.
    ''' </summary>
    Private Sub CollectDeviceReport(ByVal ipAddress As String, ByVal community As String, ByVal version As String)

        ' Only SnmpException is caught here. The seven supply blocks and the XML and inventory
        ' step have their own handlers, so this one sees failures from the query for s, the page
        ' request and the two alert lookups. Any other exception type raised outside the inner
        ' handlers, such as a failed cast of the page reply, goes to the caller unlogged.
        Try

            Dim mdt As String
            Dim mnumpaginas As Integer

            ' mdt stamps the report lines, the XML data and the SaveInventoryReport row. mds stamps
            ' the detail lines and each SaveSupplyLevel row.
            mdt = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim mds As String
            mds = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            Dim x As Integer
            Dim y As String
            Dim z As Integer
            Dim mtipo As String

            Dim s As String

            ' Both lists are class fields and are emptied on every call, so after a run they hold
            ' only this device's lines. Anything that needs the previous device's lines must read
            ' them before the next call.
            _reportLines.Clear()
            _detailLines.Clear()

            ' y is read once and passed unchanged to every SaveSupplyLevel call, to WriteXMLData
            ' and to SaveInventoryReport.
            y = ResourceStrings.GetString(82387554)

            ' s is read before any line is built and appears in every trace of the reply loop,
            ' every report and detail line and every saved row. If this query throws an
            ' SnmpException, the outer handler logs the address and nothing after it runs.
            s = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82387537))
            ' mnumpaginas and x start at zero, so when no page line matches, or no match converts,
            ' both report lines still end in 0.
            mnumpaginas = 0
            x = 0

            z = 0
            ' mtipo reads the same resource key that each SaveSupplyLevel call reads directly as
            ' its fifth argument, so the supply rows and the inventory row carry the same value
            ' there.
            mtipo = ResourceStrings.GetString(82390056)
            ' Builds a URL from two resource strings around ipAddress and passes a further
            ' resource string to Web_Request. It then calls the member named by another resource
            ' string late-bound on the result, with a carriage return as its one argument. CType
            ' needs that result to be a String array; anything else raises InvalidCastException,
            ' which the outer handler does not catch.
            Dim myreply As String() = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & ipAddress & ResourceStrings.GetString(82387510), ResourceStrings.GetString(82387472)), ResourceStrings.GetString(82381822), CallType.Get, ControlChars.Cr), String())

            ' Every reply line is traced, not only matching ones. The loop keeps going after a
            ' match, so if several lines carry the marker, the last one that converts sets both
            ' mnumpaginas and x.
            For i As Integer = 0 To myreply.Count - 1
                _logger.TraceLog(s, ResourceStrings.GetString(82387461) & CStr(i) & ResourceStrings.GetString(82387955) & CStr(myreply(i)))

                ' The line is lowercased before the search, so the marker can only match if its
                ' own text is lowercase.
                If myreply(i).ToLower.Contains(ResourceStrings.GetString(82387936)) Then
                    Try
                        ' Removes the marker, trims the rest and assigns the remaining text to an
                        ' Integer through VB's implicit conversion. Text that does not convert
                        ' throws, the empty Catch drops it, and mnumpaginas and x keep their
                        ' previous values.
                        mnumpaginas = myreply(i).ToLower.Replace(ResourceStrings.GetString(82387936), String.Empty).Trim
                        ' The division yields a Double, and Int takes the largest whole number not
                        ' above it before CInt. Example: 100 pages gives 100 / 8 = 12.5, times 0.5
                        ' = 6.25, so x = 6; 1000 pages gives 62.5, so x = 62.
                        x = CInt(Int((mnumpaginas / 8) * 0.5))

                    Catch

                    End Try
                End If
            Next

            ' Both report lines share the prefix of name, serial, mdt and s joined by the same
            ' resource string. They differ only in the resource string before the trailing number:
            ' the first ends with mnumpaginas, the second with x.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mdt & ResourceStrings.GetString(82438990) & s & ResourceStrings.GetString(82436922) & mnumpaginas)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mdt & ResourceStrings.GetString(82438990) & s & ResourceStrings.GetString(82387932) & x)


            ' Each of the seven supply blocks repeats one pattern with its own three query keys,
            ' colour and kind. Its empty Catch takes every exception, so a failed query,
            ' conversion or save ends only that block and the next supply still runs. If
            ' SaveSupplyLevel throws, the detail line added just before it stays in the list.
            Try

                Dim mcarvalue As String
                Dim mvalor4 As String
                Dim mvalor5 As String
                Dim mvalor6 As String

                Dim mvalor30 As Integer
                Dim mvalor30t As String
                Dim mvalor31 As Integer

                ' mcarvalue stays text and goes into the detail line and the saved row exactly as
                ' returned.
                mcarvalue = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442369))
                mvalor4 = String.Empty
                mvalor5 = _dh.Color_Cyan
                mvalor6 = _dh.Ink_Cartridge
                ' mvalor4 and mvalor30t are only ever String.Empty in these blocks. They keep
                ' their places as empty fields in the detail line, and mvalor4 also in the saved
                ' row.
                mvalor30t = String.Empty

                ' Both readings are assigned to Integer variables, so their text converts
                ' implicitly; text that is not a number throws, and this supply gets no line or
                ' row.
                mvalor30 = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442339))
                mvalor31 = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442309))
                ' Integer / Integer gives a Double, and CInt rounds half to even. Example: 37 of
                ' 50 gives 0.74 × 100 = 74; 1 of 8 gives 12.5, which becomes 12. A zero in
                ' mvalor30 gives an infinite or NaN quotient, CInt throws OverflowException, and
                ' the block stops before its line and row.
                z = CInt((mvalor31 / mvalor30) * 100)

                ' Field order here is name, serial, mds, s, mnumpaginas, mcarvalue, mvalor4,
                ' mvalor30t, mvalor6, z, mvalor5. SaveSupplyLevel takes its values in a different
                ' order, so a new field has to be placed in both.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mds & ResourceStrings.GetString(82438990) & s & ResourceStrings.GetString(82438990) & mnumpaginas & ResourceStrings.GetString(82438990) & mcarvalue & ResourceStrings.GetString(82438990) & mvalor4 & ResourceStrings.GetString(82438990) & mvalor30t & ResourceStrings.GetString(82438990) & mvalor6 & ResourceStrings.GetString(82438990) & z & ResourceStrings.GetString(82438990) & mvalor5)
                ' The row gets the kind (mvalor6) before the colour (mvalor5), then mcarvalue, the
                ' page count, the empty mvalor4 and the percentage z. The two raw readings and
                ' mvalor30t are not saved.
                SaveSupplyLevel(_deviceName, _deviceSerial, mds, y, ResourceStrings.GetString(82390056), s, mvalor6, mvalor5, mcarvalue, mnumpaginas, mvalor4, z)


            Catch

            End Try

            ' Magenta follows the same pattern with its own three keys. Its variables are fresh
            ' locals of this Try, while z is shared with the other blocks and is overwritten here.
            Try
                Dim mcarvalue As String
                Dim mvalor4 As String
                Dim mvalor5 As String
                Dim mvalor6 As String

                Dim mvalor30 As Integer
                Dim mvalor30t As String
                Dim mvalor31 As Integer

                mcarvalue = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442279))
                mvalor4 = String.Empty
                mvalor5 = _dh.Color_Magenta
                mvalor6 = _dh.Ink_Cartridge
                mvalor30t = String.Empty

                mvalor30 = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442745))
                mvalor31 = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442715))
                ' z is recomputed from this block's readings; if the conversion fails, the stale
                ' value from the cyan block is never written, because the Add and the save are
                ' skipped.
                z = CInt((mvalor31 / mvalor30) * 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mds & ResourceStrings.GetString(82438990) & s & ResourceStrings.GetString(82438990) & mnumpaginas & ResourceStrings.GetString(82438990) & mcarvalue & ResourceStrings.GetString(82438990) & mvalor4 & ResourceStrings.GetString(82438990) & mvalor30t & ResourceStrings.GetString(82438990) & mvalor6 & ResourceStrings.GetString(82438990) & z & ResourceStrings.GetString(82438990) & mvalor5)
                SaveSupplyLevel(_deviceName, _deviceSerial, mds, y, ResourceStrings.GetString(82390056), s, mvalor6, mvalor5, mcarvalue, mnumpaginas, mvalor4, z)


            Catch

            End Try

            ' Yellow follows the same pattern with its own three keys.
            Try
                Dim mcarvalue As String
                Dim mvalor4 As String
                Dim mvalor5 As String
                Dim mvalor6 As String

                Dim mvalor30 As Integer
                Dim mvalor30t As String
                Dim mvalor31 As Integer

                mcarvalue = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82437954))
                mvalor4 = String.Empty
                mvalor5 = _dh.Color_Yellow
                mvalor6 = _dh.Ink_Cartridge
                mvalor30t = String.Empty

                mvalor30 = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82437924))
                mvalor31 = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82437894))
                z = CInt((mvalor31 / mvalor30) * 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mds & ResourceStrings.GetString(82438990) & s & ResourceStrings.GetString(82438990) & mnumpaginas & ResourceStrings.GetString(82438990) & mcarvalue & ResourceStrings.GetString(82438990) & mvalor4 & ResourceStrings.GetString(82438990) & mvalor30t & ResourceStrings.GetString(82438990) & mvalor6 & ResourceStrings.GetString(82438990) & z & ResourceStrings.GetString(82438990) & mvalor5)
                SaveSupplyLevel(_deviceName, _deviceSerial, mds, y, ResourceStrings.GetString(82390056), s, mvalor6, mvalor5, mcarvalue, mnumpaginas, mvalor4, z)


            Catch

            End Try

            ' The first of three black entries; it is recorded under _dh.Color_Black_MB1 with its
            ' own three keys.
            Try
                Dim mcarvalue As String
                Dim mvalor4 As String
                Dim mvalor5 As String
                Dim mvalor6 As String

                Dim mvalor30 As Integer
                Dim mvalor30t As String
                Dim mvalor31 As Integer

                mcarvalue = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442932))
                mvalor4 = String.Empty
                mvalor5 = _dh.Color_Black_MB1
                mvalor6 = _dh.Ink_Cartridge
                mvalor30t = String.Empty

                mvalor30 = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442902))
                mvalor31 = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442856))
                z = CInt((mvalor31 / mvalor30) * 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mds & ResourceStrings.GetString(82438990) & s & ResourceStrings.GetString(82438990) & mnumpaginas & ResourceStrings.GetString(82438990) & mcarvalue & ResourceStrings.GetString(82438990) & mvalor4 & ResourceStrings.GetString(82438990) & mvalor30t & ResourceStrings.GetString(82438990) & mvalor6 & ResourceStrings.GetString(82438990) & z & ResourceStrings.GetString(82438990) & mvalor5)
                SaveSupplyLevel(_deviceName, _deviceSerial, mds, y, ResourceStrings.GetString(82390056), s, mvalor6, mvalor5, mcarvalue, mnumpaginas, mvalor4, z)


            Catch

            End Try

            ' The second black entry, recorded under _dh.Color_Black_MB2 with its own three keys.
            Try
                Dim mcarvalue As String
                Dim mvalor4 As String
                Dim mvalor5 As String
                Dim mvalor6 As String

                Dim mvalor30 As Integer
                Dim mvalor30t As String
                Dim mvalor31 As Integer

                mcarvalue = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442826))
                mvalor4 = String.Empty
                mvalor5 = _dh.Color_Black_MB2
                mvalor6 = _dh.Ink_Cartridge
                mvalor30t = String.Empty

                mvalor30 = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442754))
                mvalor31 = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82443236))
                z = CInt((mvalor31 / mvalor30) * 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mds & ResourceStrings.GetString(82438990) & s & ResourceStrings.GetString(82438990) & mnumpaginas & ResourceStrings.GetString(82438990) & mcarvalue & ResourceStrings.GetString(82438990) & mvalor4 & ResourceStrings.GetString(82438990) & mvalor30t & ResourceStrings.GetString(82438990) & mvalor6 & ResourceStrings.GetString(82438990) & z & ResourceStrings.GetString(82438990) & mvalor5)
                SaveSupplyLevel(_deviceName, _deviceSerial, mds, y, ResourceStrings.GetString(82390056), s, mvalor6, mvalor5, mcarvalue, mnumpaginas, mvalor4, z)


            Catch

            End Try

            ' The third black entry, recorded under _dh.Color_Black; each of the three black
            ' entries yields its own detail line and row.
            Try
                Dim mcarvalue As String
                Dim mvalor4 As String
                Dim mvalor5 As String
                Dim mvalor6 As String

                Dim mvalor30 As Integer
                Dim mvalor30t As String
                Dim mvalor31 As Integer

                mcarvalue = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82443206))
                mvalor4 = String.Empty
                mvalor5 = _dh.Color_Black
                mvalor6 = _dh.Ink_Cartridge
                mvalor30t = String.Empty

                mvalor30 = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82443134))
                mvalor31 = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82443088))
                z = CInt((mvalor31 / mvalor30) * 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mds & ResourceStrings.GetString(82438990) & s & ResourceStrings.GetString(82438990) & mnumpaginas & ResourceStrings.GetString(82438990) & mcarvalue & ResourceStrings.GetString(82438990) & mvalor4 & ResourceStrings.GetString(82438990) & mvalor30t & ResourceStrings.GetString(82438990) & mvalor6 & ResourceStrings.GetString(82438990) & z & ResourceStrings.GetString(82438990) & mvalor5)
                SaveSupplyLevel(_deviceName, _deviceSerial, mds, y, ResourceStrings.GetString(82390056), s, mvalor6, mvalor5, mcarvalue, mnumpaginas, mvalor4, z)


            Catch

            End Try

            ' The seventh block records _dh.Waste_Ink as the kind with _dh.Color_Na as the colour,
            ' where the six blocks before it use _dh.Ink_Cartridge. The arithmetic and the line
            ' and row layout are the same.
            Try
                Dim mcarvalue As String
                Dim mvalor4 As String
                Dim mvalor5 As String
                Dim mvalor6 As String

                Dim mvalor30 As Integer
                Dim mvalor30t As String
                Dim mvalor31 As Integer

                mcarvalue = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82443058))
                mvalor4 = String.Empty
                mvalor5 = _dh.Color_Na
                mvalor6 = _dh.Waste_Ink
                mvalor30t = String.Empty

                mvalor30 = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82443498))
                mvalor31 = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82443468))
                z = CInt((mvalor31 / mvalor30) * 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mds & ResourceStrings.GetString(82438990) & s & ResourceStrings.GetString(82438990) & mnumpaginas & ResourceStrings.GetString(82438990) & mcarvalue & ResourceStrings.GetString(82438990) & mvalor4 & ResourceStrings.GetString(82438990) & mvalor30t & ResourceStrings.GetString(82438990) & mvalor6 & ResourceStrings.GetString(82438990) & z & ResourceStrings.GetString(82438990) & mvalor5)
                SaveSupplyLevel(_deviceName, _deviceSerial, mds, y, ResourceStrings.GetString(82390056), s, mvalor6, mvalor5, mcarvalue, mnumpaginas, mvalor4, z)


            Catch

            End Try

            ' Runs after all seven supply blocks whatever their outcome. The only values from this
            ' method passed on are the connection arguments, mtipo, y, s and mdt; no supply
            ' reading reaches WriteXMLData.
            Try
                ' The XML write and the summary row share one handler, so a failure in
                ' WriteXMLData also skips SaveInventoryReport.
                WriteXMLData(ipAddress, community, version, mtipo, y, s, mdt)
                ' Only the name, serial, mdt, mtipo, y, s and ipAddress carry data; the other text
                ' positions are String.Empty, and the last two come from fixed resource strings.
                SaveInventoryReport(_deviceName, _deviceSerial, mdt, mtipo, y, s, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, ipAddress, String.Empty, ResourceStrings.GetString(82443000), ResourceStrings.GetString(82439333))
            Catch ex As Exception
                ' The entry is framed by the same resource string before and after. Its inner
                ' lines are stamped with the time of the failure in the mdt format, not with mdt
                ' itself, and GravaLogError runs once all lines are added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Both lookups run unless an SnmpException or an unhandled exception left the outer
            ' Try earlier. A failed supply block or a failed XML write does not stop them.
            Alertas = GetDeviceAlerts(ipAddress, community, version)
            ' The second lookup also receives s, the name, the serial and the parsed page count,
            ' which is 0 when the status page held no convertible marker line.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, version, s, _deviceName, _deviceSerial, mnumpaginas)

        Catch ex As SnmpException
            ' This entry records ipAddress as well as the message, so a failed query can be tied
            ' to its device. Everything after the failing statement is skipped, including the
            ' alert lookups.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

#End Region

#Region "HP_Color_Inspire_Ink_Presets_Charging"

    ''' <summary>
    ''' Runs the same collection as CollectDeviceReport step for step, with a different resource
    ''' string in y and one extra trace call. Changes to the supply blocks, the page-count parsing
    ''' or the line layouts must be made in both routines to keep their output alike.
    ''' </summary>
    Private Sub CollectDeviceReportLogged(ByVal ipAddress As String, ByVal community As String, ByVal version As String)

        Try

            Dim mdt As String
            Dim mnumpaginas As Integer

            mdt = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim mds As String
            mds = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            Dim x As Integer
            Dim y As String
            Dim z As Integer
            Dim mtipo As String

            Dim s As String

            _reportLines.Clear()
            _detailLines.Clear()

            ' y is the one value that sets this routine's output apart from CollectDeviceReport in
            ' every SaveSupplyLevel, WriteXMLData and SaveInventoryReport call.
            y = ResourceStrings.GetString(82387919)

            s = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82387537))
            mnumpaginas = 0
            x = 0

            z = 0

            ' Traced with y rather than s as the first argument, unlike the per-line traces below.
            ' It runs after s is read, so a failed query for s skips it.
            _logger.TraceLog(y, ResourceStrings.GetString(82387898))
            mtipo = ResourceStrings.GetString(82390056)
            ' The same late-bound page request as in CollectDeviceReport; a result that is not a
            ' String array escapes this routine unlogged.
            Dim myreply As String() = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & ipAddress & ResourceStrings.GetString(82387510), ResourceStrings.GetString(82387472)), ResourceStrings.GetString(82381822), CallType.Get, ControlChars.Cr), String())

            For i As Integer = 0 To myreply.Count - 1
                _logger.TraceLog(s, ResourceStrings.GetString(82387461) & CStr(i) & ResourceStrings.GetString(82387955) & CStr(myreply(i)))

                If myreply(i).ToLower.Contains(ResourceStrings.GetString(82387936)) Then
                    Try
                        mnumpaginas = myreply(i).ToLower.Replace(ResourceStrings.GetString(82387936), String.Empty).Trim
                        ' Same arithmetic as before: 200 pages gives 200 / 8 × 0.5 = 12.5,
                        ' truncated to x = 12.
                        x = CInt(Int((mnumpaginas / 8) * 0.5))

                    Catch

                    End Try
                End If
            Next

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mdt & ResourceStrings.GetString(82438990) & s & ResourceStrings.GetString(82436922) & mnumpaginas)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mdt & ResourceStrings.GetString(82438990) & s & ResourceStrings.GetString(82387932) & x)


            ' Seven independent supply blocks follow, in the same order and with the same keys as
            ' in CollectDeviceReport, so both routines produce detail lines in the same order.
            Try

                Dim mcarvalue As String
                Dim mvalor4 As String
                Dim mvalor5 As String
                Dim mvalor6 As String

                Dim mvalor30 As Integer
                Dim mvalor30t As String
                Dim mvalor31 As Integer

                mcarvalue = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442369))
                mvalor4 = String.Empty
                mvalor5 = _dh.Color_Cyan
                mvalor6 = _dh.Ink_Cartridge
                mvalor30t = String.Empty

                mvalor30 = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442339))
                mvalor31 = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442309))
                ' A reading of 0 in mvalor30 throws inside CInt and leaves this supply out; 45 of
                ' 60 gives 75.
                z = CInt((mvalor31 / mvalor30) * 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mds & ResourceStrings.GetString(82438990) & s & ResourceStrings.GetString(82438990) & mnumpaginas & ResourceStrings.GetString(82438990) & mcarvalue & ResourceStrings.GetString(82438990) & mvalor4 & ResourceStrings.GetString(82438990) & mvalor30t & ResourceStrings.GetString(82438990) & mvalor6 & ResourceStrings.GetString(82438990) & z & ResourceStrings.GetString(82438990) & mvalor5)
                SaveSupplyLevel(_deviceName, _deviceSerial, mds, y, ResourceStrings.GetString(82390056), s, mvalor6, mvalor5, mcarvalue, mnumpaginas, mvalor4, z)


            Catch

            End Try

            Try
                Dim mcarvalue As String
                Dim mvalor4 As String
                Dim mvalor5 As String
                Dim mvalor6 As String

                Dim mvalor30 As Integer
                Dim mvalor30t As String
                Dim mvalor31 As Integer

                mcarvalue = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442279))
                mvalor4 = String.Empty
                mvalor5 = _dh.Color_Magenta
                mvalor6 = _dh.Ink_Cartridge
                mvalor30t = String.Empty

                mvalor30 = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442745))
                mvalor31 = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442715))
                z = CInt((mvalor31 / mvalor30) * 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mds & ResourceStrings.GetString(82438990) & s & ResourceStrings.GetString(82438990) & mnumpaginas & ResourceStrings.GetString(82438990) & mcarvalue & ResourceStrings.GetString(82438990) & mvalor4 & ResourceStrings.GetString(82438990) & mvalor30t & ResourceStrings.GetString(82438990) & mvalor6 & ResourceStrings.GetString(82438990) & z & ResourceStrings.GetString(82438990) & mvalor5)
                SaveSupplyLevel(_deviceName, _deviceSerial, mds, y, ResourceStrings.GetString(82390056), s, mvalor6, mvalor5, mcarvalue, mnumpaginas, mvalor4, z)


            Catch

            End Try

            Try
                Dim mcarvalue As String
                Dim mvalor4 As String
                Dim mvalor5 As String
                Dim mvalor6 As String

                Dim mvalor30 As Integer
                Dim mvalor30t As String
                Dim mvalor31 As Integer

                mcarvalue = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82437954))
                mvalor4 = String.Empty
                mvalor5 = _dh.Color_Yellow
                mvalor6 = _dh.Ink_Cartridge
                mvalor30t = String.Empty

                mvalor30 = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82437924))
                mvalor31 = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82437894))
                z = CInt((mvalor31 / mvalor30) * 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mds & ResourceStrings.GetString(82438990) & s & ResourceStrings.GetString(82438990) & mnumpaginas & ResourceStrings.GetString(82438990) & mcarvalue & ResourceStrings.GetString(82438990) & mvalor4 & ResourceStrings.GetString(82438990) & mvalor30t & ResourceStrings.GetString(82438990) & mvalor6 & ResourceStrings.GetString(82438990) & z & ResourceStrings.GetString(82438990) & mvalor5)
                SaveSupplyLevel(_deviceName, _deviceSerial, mds, y, ResourceStrings.GetString(82390056), s, mvalor6, mvalor5, mcarvalue, mnumpaginas, mvalor4, z)


            Catch

            End Try

            Try
                Dim mcarvalue As String
                Dim mvalor4 As String
                Dim mvalor5 As String
                Dim mvalor6 As String

                Dim mvalor30 As Integer
                Dim mvalor30t As String
                Dim mvalor31 As Integer

                mcarvalue = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442932))
                mvalor4 = String.Empty
                mvalor5 = _dh.Color_Black_MB1
                mvalor6 = _dh.Ink_Cartridge
                mvalor30t = String.Empty

                mvalor30 = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442902))
                mvalor31 = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442856))
                z = CInt((mvalor31 / mvalor30) * 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mds & ResourceStrings.GetString(82438990) & s & ResourceStrings.GetString(82438990) & mnumpaginas & ResourceStrings.GetString(82438990) & mcarvalue & ResourceStrings.GetString(82438990) & mvalor4 & ResourceStrings.GetString(82438990) & mvalor30t & ResourceStrings.GetString(82438990) & mvalor6 & ResourceStrings.GetString(82438990) & z & ResourceStrings.GetString(82438990) & mvalor5)
                SaveSupplyLevel(_deviceName, _deviceSerial, mds, y, ResourceStrings.GetString(82390056), s, mvalor6, mvalor5, mcarvalue, mnumpaginas, mvalor4, z)


            Catch

            End Try

            Try
                Dim mcarvalue As String
                Dim mvalor4 As String
                Dim mvalor5 As String
                Dim mvalor6 As String

                Dim mvalor30 As Integer
                Dim mvalor30t As String
                Dim mvalor31 As Integer

                mcarvalue = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442826))
                mvalor4 = String.Empty
                mvalor5 = _dh.Color_Black_MB2
                mvalor6 = _dh.Ink_Cartridge
                mvalor30t = String.Empty

                mvalor30 = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442754))
                mvalor31 = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82443236))
                z = CInt((mvalor31 / mvalor30) * 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mds & ResourceStrings.GetString(82438990) & s & ResourceStrings.GetString(82438990) & mnumpaginas & ResourceStrings.GetString(82438990) & mcarvalue & ResourceStrings.GetString(82438990) & mvalor4 & ResourceStrings.GetString(82438990) & mvalor30t & ResourceStrings.GetString(82438990) & mvalor6 & ResourceStrings.GetString(82438990) & z & ResourceStrings.GetString(82438990) & mvalor5)
                SaveSupplyLevel(_deviceName, _deviceSerial, mds, y, ResourceStrings.GetString(82390056), s, mvalor6, mvalor5, mcarvalue, mnumpaginas, mvalor4, z)


            Catch

            End Try

            Try
                Dim mcarvalue As String
                Dim mvalor4 As String
                Dim mvalor5 As String
                Dim mvalor6 As String

                Dim mvalor30 As Integer
                Dim mvalor30t As String
                Dim mvalor31 As Integer

                mcarvalue = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82443206))
                mvalor4 = String.Empty
                mvalor5 = _dh.Color_Black
                mvalor6 = _dh.Ink_Cartridge
                mvalor30t = String.Empty

                mvalor30 = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82443134))
                mvalor31 = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82443088))
                z = CInt((mvalor31 / mvalor30) * 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mds & ResourceStrings.GetString(82438990) & s & ResourceStrings.GetString(82438990) & mnumpaginas & ResourceStrings.GetString(82438990) & mcarvalue & ResourceStrings.GetString(82438990) & mvalor4 & ResourceStrings.GetString(82438990) & mvalor30t & ResourceStrings.GetString(82438990) & mvalor6 & ResourceStrings.GetString(82438990) & z & ResourceStrings.GetString(82438990) & mvalor5)
                SaveSupplyLevel(_deviceName, _deviceSerial, mds, y, ResourceStrings.GetString(82390056), s, mvalor6, mvalor5, mcarvalue, mnumpaginas, mvalor4, z)


            Catch

            End Try

            Try
                Dim mcarvalue As String
                Dim mvalor4 As String
                Dim mvalor5 As String
                Dim mvalor6 As String

                Dim mvalor30 As Integer
                Dim mvalor30t As String
                Dim mvalor31 As Integer

                ' The waste entry again uses _dh.Waste_Ink and _dh.Color_Na; its percentage is
                ' computed like the ink entries.
                mcarvalue = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82443058))
                mvalor4 = String.Empty
                mvalor5 = _dh.Color_Na
                mvalor6 = _dh.Waste_Ink
                mvalor30t = String.Empty

                mvalor30 = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82443498))
                mvalor31 = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82443468))
                z = CInt((mvalor31 / mvalor30) * 100)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mds & ResourceStrings.GetString(82438990) & s & ResourceStrings.GetString(82438990) & mnumpaginas & ResourceStrings.GetString(82438990) & mcarvalue & ResourceStrings.GetString(82438990) & mvalor4 & ResourceStrings.GetString(82438990) & mvalor30t & ResourceStrings.GetString(82438990) & mvalor6 & ResourceStrings.GetString(82438990) & z & ResourceStrings.GetString(82438990) & mvalor5)
                SaveSupplyLevel(_deviceName, _deviceSerial, mds, y, ResourceStrings.GetString(82390056), s, mvalor6, mvalor5, mcarvalue, mnumpaginas, mvalor4, z)


            Catch

            End Try

            ' Runs whatever the supply blocks did; an exception from either call is logged below,
            ' and the routine goes on to the alert lookups.
            Try
                ' A failure in WriteXMLData also skips SaveInventoryReport, because both share this
                ' handler.
                WriteXMLData(ipAddress, community, version, mtipo, y, s, mdt)
                SaveInventoryReport(_deviceName, _deviceSerial, mdt, mtipo, y, s, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, ipAddress, String.Empty, ResourceStrings.GetString(82443000), ResourceStrings.GetString(82439333))
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' As in CollectDeviceReport, the alert results are stored in Alertas and Eventos only
            ' when nothing above left the outer Try.
            Alertas = GetDeviceAlerts(ipAddress, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, version, s, _deviceName, _deviceSerial, mnumpaginas)

        Catch ex As SnmpException
            ' Logs the same framed entry as the first routine; it does not say which of the two
            ' routines failed, apart from the trace written at the start of this one.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

#End Region

End Class
