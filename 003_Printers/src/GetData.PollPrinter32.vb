' Polls one printer by SNMP and over its web interface, then records what it finds in the class's
' shared report lists and save methods. A single Get request carries 18 OIDs, and the reply values
' are read by position. They feed a summary report line, six integer lines taken from a downloaded
' page (or from six separate web requests when that download fails), and toner, drum and fuser
' detail lines, each paired with a SaveSupplyLevel call. Alerts and events are fetched next, and
' WriteXMLData and SaveInventoryReport receive the collected identity fields. The state shared
' with the rest of GetData is _reportLines, _detailLines, _errorLog, _deviceName, _deviceSerial,
' Alertas and Eventos.
Imports SnmpSharpNet

Partial Public Class GetData


    ''' <summary>
    ''' Every line and save call below is keyed by _deviceName and _deviceSerial, which this method
    ''' reads but never sets. The outer handler catches only SnmpException. Any other exception
    ''' thrown outside an inner handler reaches the caller, for example a Nothing type or a
    ''' non-numeric value at position 5.
    ''' </summary>
    Private Sub PollPrinter32(ByVal printer_ip As String, ByVal community As String, ByVal type As String, ByVal ports As Boolean)

        _logger.TraceLog(printer_ip, ResourceStrings.GetString(82403641))

        Try
            Dim serial As String
            Dim result As Object
            Dim retorno As ArrayList
            Dim response As Pdu
            Dim model, status_update As String

            ' These hold the six values taken from the downloaded page. Each stays 0 when its
            ' marker line is not found or the line after it cannot be converted.
            Dim i_bw1, i_bw2, i_bw3, i_col1, i_col2, i_col3 As Integer

            ' Create community name parameter
            Dim comm As New OctetString(community)
            ' Create agent parameters class
            Dim aparam As New AgentParameters(comm)

            ' sql_str and sql_str_u are only passed through to SaveInventoryReport.
            Dim sql_str As String = ResourceStrings.GetString(82439336)
            Dim sql_str_u As String = ResourceStrings.GetString(82437233)

            Dim created_at, date_step As String

            ' Both stamps are taken once per poll and shared by every line and record written
            ' below. They come from two separate Date.Now calls, so at a time boundary they
            ' can reflect different instants. created_at goes into report lines, detail lines
            ' and the update, while date_step goes only into SaveSupplyLevel.
            created_at = Format(Date.Now(), ResourceStrings.GetString(82439080))
            date_step = Format(Date.Now(), ResourceStrings.GetString(82413824))
            ' Only _reportLines is cleared here; _detailLines is appended to but never cleared in
            ' this method. The clear happens before the SNMP request, so a failed request leaves
            ' _reportLines empty.
            _reportLines.Clear()

            ' The match uses the upper-cased, trimmed type. When none of the three cases matches,
            ' result stays Nothing and aparam keeps its default version. The packet made in each
            ' case is replaced by the Request result below, so only the version setting reaches
            ' the request.
            Select Case type.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)

                    aparam.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)

                    aparam.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)

                    aparam.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet

            End Select

            Dim agent As New IpAddress(printer_ip)
            ' Uses the standard SNMP agent port 161, a 2000 ms timeout and one retry. A timeout
            ' surfaces as an SnmpException and goes straight to the method's handler, skipping
            ' everything below.
            Dim target As New UdpTarget(CType(agent, System.Net.IPAddress), 161, 2000, 1)

            ' Pdu class used for all requests
            response = New Pdu(PduType.Get)


            ' All values come from one Get that carries these 18 OIDs. The reads below address the
            ' reply by zero-based position in the same order as these Add calls, so inserting,
            ' removing or reordering an Add shifts every later position. The trailing numbers mark
            ' one-based positions.
            response.VbList.Add(ResourceStrings.GetString(82412720)) ' 1


            response.VbList.Add(ResourceStrings.GetString(82392063)) ' 2


            response.VbList.Add(ResourceStrings.GetString(82406235)) ' 3

            response.VbList.Add(ResourceStrings.GetString(82391976)) ' 4

            response.VbList.Add(ResourceStrings.GetString(82439209)) ' 5
            response.VbList.Add(ResourceStrings.GetString(82439184))
            response.VbList.Add(ResourceStrings.GetString(82439468))
            response.VbList.Add(ResourceStrings.GetString(82439425))

            response.VbList.Add(ResourceStrings.GetString(82439906)) ' 9
            response.VbList.Add(ResourceStrings.GetString(82439879))
            response.VbList.Add(ResourceStrings.GetString(82439832))
            response.VbList.Add(ResourceStrings.GetString(82439805))
            response.VbList.Add(ResourceStrings.GetString(82439774))
            response.VbList.Add(ResourceStrings.GetString(82439731))
            response.VbList.Add(ResourceStrings.GetString(82439700))

            response.VbList.Add(ResourceStrings.GetString(82436187)) ' 16
            response.VbList.Add(ResourceStrings.GetString(82436163))
            response.VbList.Add(ResourceStrings.GetString(82436139))
            Try
                ' Finally closes the target whether or not Request throws, so a failed request
                ' does not leave it open.
                result = target.Request(response, aparam)
            Finally
                target.Close()
            End Try
            ' status is never reassigned below. Every SaveSupplyLevel call, the XML write and
            ' the printer update all get this same value.
            Dim status As String = ResourceStrings.GetString(82402837)

            ' Each value is read through a late-bound chain of three CallByName property reads on
            ' the reply, where the integer given to the middle read is the OID's position in the
            ' request. Positions 0 to 4 give model, serial, printer_name, spool and
            ' printer_status, read here in the order 0, 2, 4, 3, 1.
            model = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim printer_name As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim printer_status As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim spool As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            serial = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' Position 5 must convert to an Integer. CInt throws on a non-numeric or out-of-range
            ' value, and because this is outside every inner handler, the exception leaves the
            ' method before any report line is written.
            Dim total_usage As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' Three resource-defined substrings are removed from positions 15 and 16 before
            ' HexToString converts them. t1 comes from 15 and t2 from 16, and SaveInventoryReport
            ' receives them in the order t2, t1.
            Dim t1 As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim t2 As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            status_update = String.Empty
            Dim device_status As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' device_status (position 17) is compared exactly against five resource strings, each
            ' mapped to its own status_update value. Any other value leaves status_update empty,
            ' and that empty string is what SaveInventoryReport receives.
            Select Case device_status
                Case ResourceStrings.GetString(82437027)
                    status_update = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    status_update = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    status_update = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    status_update = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    status_update = ResourceStrings.GetString(82436943)
            End Select


            ' This first report line is written as soon as the SNMP reads succeed, so it is
            ' present even when both web sources fail. The fields are joined by one shared
            ' separator string; only the string before total_usage differs.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & created_at & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82436922) & total_usage)

            Try


                i_bw1 = 0
                i_bw2 = 0
                i_bw3 = 0
                i_col1 = 0
                i_col2 = 0
                i_col3 = 0

                retorno = New ArrayList

                retorno.Clear()
                ' The page address is a resource prefix, the printer IP and a resource suffix. If
                ' DownloadLines throws, the catch below switches to the per-value web requests and
                ' none of the six lines at the end of this block is added.
                retorno.AddRange(DownloadLines(ResourceStrings.GetString(82381403) + printer_ip + ResourceStrings.GetString(82406193)))

                ' Each of the six loops scans the whole list for one exact marker line (Equals is
                ' case-sensitive) and converts the line after it. A later match overwrites an
                ' earlier one, so for the lines marker, 10, marker, 20 the value ends as 20. A
                ' marker on the last line makes retorno(i + 1) throw; that error is caught and
                ' logged like a conversion error, and the value keeps what it had.
                For i = 0 To retorno.Count - 1
                    If retorno(i).Equals(ResourceStrings.GetString(82403638)) Then
                        Try
                            i_bw1 = CInt(retorno(i + 1))
                        Catch ex As Exception
                            _logger.TraceLog(printer_ip, ResourceStrings.GetString(82403604) + ex.Message)
                        End Try


                    End If
                Next


                For i = 0 To retorno.Count - 1
                    If retorno(i).Equals(ResourceStrings.GetString(82404076)) Then
                        Try
                            i_bw2 = CInt(retorno(i + 1))
                        Catch ex As Exception
                            _logger.TraceLog(printer_ip, ResourceStrings.GetString(82404043) + ex.Message)
                        End Try
                    End If
                Next

                For i = 0 To retorno.Count - 1
                    If retorno(i).Equals(ResourceStrings.GetString(82404000)) Then
                        Try
                            i_col3 = CInt(retorno(i + 1))
                        Catch ex As Exception
                            _logger.TraceLog(printer_ip, ResourceStrings.GetString(82403983) + ex.Message)
                        End Try
                    End If
                Next

                For i = 0 To retorno.Count - 1
                    If retorno(i).Equals(ResourceStrings.GetString(82403933)) Then
                        Try
                            i_bw3 = CInt(retorno(i + 1))
                        Catch ex As Exception
                            _logger.TraceLog(printer_ip, ResourceStrings.GetString(82403916) + ex.Message)
                        End Try
                    End If
                Next

                For i = 0 To retorno.Count - 1
                    If retorno(i).Equals(ResourceStrings.GetString(82403877)) Then
                        Try
                            i_col1 = CInt(retorno(i + 1))
                        Catch ex As Exception
                            _logger.TraceLog(printer_ip, ResourceStrings.GetString(82403853) + ex.Message)
                        End Try
                    End If
                Next

                For i = 0 To retorno.Count - 1
                    If retorno(i).Equals(ResourceStrings.GetString(82404323)) Then
                        Try
                            i_col2 = CInt(retorno(i + 1))
                        Catch ex As Exception
                            _logger.TraceLog(printer_ip, ResourceStrings.GetString(82404301) + ex.Message)
                        End Try
                    End If
                Next

                ' All six lines are written even when a value stayed 0, each with its own label.
                ' The write order (i_bw2, i_bw1, i_col3, i_bw3, i_col1, i_col2) differs from the
                ' parse order above.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & created_at & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437526) & i_bw2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & created_at & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437538) & i_bw1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & created_at & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82404260) & i_col3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & created_at & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437485) & i_bw3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & created_at & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82404238) & i_col1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & created_at & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82404212) & i_col2)


            Catch ex As Exception

                ' This runs when the download path throws outside its per-value handlers. The
                ' fallback writes at most six lines, and each has its own handler, so one bad
                ' value drops only its own line.
                _logger.TraceLog(printer_ip, ex.Message)

                Try


                    ' All six requests use the same address with a different resource string as
                    ' the second argument, and all of them run before any parsing. If any request
                    ' throws, ex1 logs it and no fallback line is written.
                    Dim pvba1 As String() = Web_Request(ResourceStrings.GetString(82381403) + printer_ip + ResourceStrings.GetString(82405877), ResourceStrings.GetString(82406479)).ToString().Split(Chr(13))
                    Dim pvba2 As String() = Web_Request(ResourceStrings.GetString(82381403) + printer_ip + ResourceStrings.GetString(82405877), ResourceStrings.GetString(82406424)).ToString().Split(Chr(13))
                    Dim pvba3 As String() = Web_Request(ResourceStrings.GetString(82381403) + printer_ip + ResourceStrings.GetString(82405877), ResourceStrings.GetString(82404191)).ToString().Split(Chr(13))
                    Dim pvba4 As String() = Web_Request(ResourceStrings.GetString(82381403) + printer_ip + ResourceStrings.GetString(82405877), ResourceStrings.GetString(82404147)).ToString().Split(Chr(13))
                    Dim pvba5 As String() = Web_Request(ResourceStrings.GetString(82381403) + printer_ip + ResourceStrings.GetString(82405877), ResourceStrings.GetString(82404601)).ToString().Split(Chr(13))
                    Dim pvba6 As String() = Web_Request(ResourceStrings.GetString(82381403) + printer_ip + ResourceStrings.GetString(82405877), ResourceStrings.GetString(82404563)).ToString().Split(Chr(13))

                    Try
                        ' The value is element 1 after splitting on carriage return, which is the
                        ' text after the first CR. For a reply of "Total", CR, LF, " 1234",
                        ' element 1 is LF plus " 1234", and Trim removes the line feed and the
                        ' space to leave 1234. A reply with no CR has no element 1, so its line is
                        ' skipped.
                        Dim pt1 As Integer = CInt(pvba1(1).Trim)
                        ' pt1, pt2 and pt4 reuse the labels of i_bw1, i_bw2 and i_bw3 above, while
                        ' pt3, pt5 and pt6 have labels of their own. The lines are written in the
                        ' order pt1, pt2, pt6, pt3, pt4, pt5.
                        _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & created_at & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437538) & pt1)
                    Catch ex2 As Exception

                    End Try

                    Try
                        Dim pt2 As Integer = CInt(pvba2(1).Trim)
                        _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & created_at & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437526) & pt2)
                    Catch ex2 As Exception

                    End Try

                    Try
                        Dim pt6 As Integer = CInt(pvba6(1).Trim)
                        _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & created_at & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437499) & pt6)
                    Catch ex2 As Exception

                    End Try

                    Try
                        Dim pt3 As Integer = CInt(pvba3(1).Trim)
                        _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & created_at & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82390642) & pt3)
                    Catch ex2 As Exception

                    End Try

                    Try
                        Dim pt4 As Integer = CInt(pvba4(1).Trim)
                        _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & created_at & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437485) & pt4)
                    Catch ex2 As Exception

                    End Try

                    Try
                        Dim pt5 As Integer = CInt(pvba5(1).Trim)
                        _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & created_at & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82404513) & pt5)
                    Catch ex2 As Exception

                    End Try

                Catch ex1 As Exception
                    _logger.TraceLog(printer_ip, ex1.Message)
                End Try

            End Try

            ' The toner, drum and fuser blocks each have their own handler, so a failure in one is
            ' logged with the model and the next block still runs.
            Try

                Try

                    Dim toner, toner_color As String

                    Try
                        ' Position 6 goes through a resource replacement and is then split on the
                        ' @ character; part 0 is the name and part 1 the color. When there is no
                        ' second part, tonert(1) throws, and the fallback uses the raw value
                        ' without the replacement, plus a default color string.
                        Dim tonert As String() = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82402819), ResourceStrings.GetString(82403324)).Split("@")
                        toner = tonert(0).Trim
                        toner_color = tonert(1).Trim
                    Catch ex As Exception
                        toner = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString
                        toner_color = ResourceStrings.GetString(82406503)
                    End Try

                    ' Positions 7 and 8 are read as capacity and current level. If either is not
                    ' numeric, CInt throws and ex3 logs it, so neither the toner detail line nor
                    ' its SaveSupplyLevel call happens.
                    Dim toner_max_cap As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                    Dim toner_cur_cap As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)

                    Dim toner_color_usage_remain As String = String.Empty

                    Dim taxa_toner As Integer

                    Try
                        ' The / operator divides as Double, and CInt rounds the result to a whole
                        ' percentage: current 3000 over capacity 12000 gives 0.25 * 100 = 25. CInt
                        ' rounds halves to even, so 12.5 becomes 12. With capacity 0 the quotient
                        ' is infinite or NaN, CInt throws, and the rate becomes 0.
                        taxa_toner = CInt(toner_cur_cap / toner_max_cap * 100)
                    Catch ex5 As Exception
                        taxa_toner = 0
                    End Try

                    ' toner_color_usage_remain is always empty here, so its field is blank. The
                    ' line ends with a label, the rate and a closing resource string.
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & created_at & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82438990) & total_usage & ResourceStrings.GetString(82438990) & toner & ResourceStrings.GetString(82438990) & toner_color & ResourceStrings.GetString(82438990) & toner_color_usage_remain & ResourceStrings.GetString(82437433) & taxa_toner & ResourceStrings.GetString(82436911))


                    ' The toner record takes toner as the name, toner_color as the color and
                    ' taxa_toner as the level. It is saved only when every read above succeeded.
                    SaveSupplyLevel(_deviceName, _deviceSerial, date_step, model, status, serial, _dh.Toner, _dh.Color_Black, toner, total_usage, toner_color, taxa_toner)

                Catch ex3 As Exception
                    _logger.TraceLog(printer_ip, ResourceStrings.GetString(82404488) + model)
                    _logger.TraceLog(printer_ip, ex3.Message)
                End Try

                Try

                    ' The drum block reads positions 9, 10 and 11 like the toner block, with
                    ' capacity at 10 and current level at 11. A missing color part gets the same
                    ' default color string, but unlike the toner fallback, the name keeps the
                    ' replaced text.
                    Dim pcart As String() = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82402819), ResourceStrings.GetString(82403324)).Split("@")
                    Dim cartv, cartc As String

                    cartv = pcart(0).Trim()
                    Try
                        cartc = pcart(1).Trim()
                    Catch exf As Exception
                        cartc = ResourceStrings.GetString(82406503)
                    End Try

                    Dim toner_max_capc As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                    Dim toner_cur_capc As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString)

                    Dim toner_color_usage_remain As String = String.Empty

                    Dim taxa_drum As Integer

                    Try
                        ' This is the same percentage as for the toner: current 500 over capacity
                        ' 2000 gives 25. A zero capacity or a failed conversion gives 0.
                        taxa_drum = CInt(toner_cur_capc / toner_max_capc * 100)
                    Catch ex5 As Exception
                        taxa_drum = 0
                    End Try


                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & created_at & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82438990) & total_usage & ResourceStrings.GetString(82438990) & cartv & ResourceStrings.GetString(82438990) & cartc & ResourceStrings.GetString(82438990) & toner_color_usage_remain & ResourceStrings.GetString(82437431) & taxa_drum & ResourceStrings.GetString(82436911))
                    ' The save comes after the detail line. If SaveSupplyLevel throws, ex4 logs
                    ' it, but the drum detail line has already been added.
                    SaveSupplyLevel(_deviceName, _deviceSerial, date_step, model, status, serial, _dh.Drum_Photoconductor, _dh.Color_Black, cartv, total_usage, cartc, taxa_drum)

                Catch ex4 As Exception
                    _logger.TraceLog(printer_ip, ResourceStrings.GetString(82404471) + model)
                    _logger.TraceLog(printer_ip, ex4.Message)
                End Try

                Try

                    ' The fuser name is a fixed resource string rather than a reply value, and it
                    ' is used both in the detail line and in SaveSupplyLevel.
                    Dim toner_color_usage_remain_fuser As String = ResourceStrings.GetString(82397809)
                    ' Positions 13 (limit) and 14 (current) are converted implicitly from String
                    ' to Integer. A non-numeric value throws here, and ex6 logs it with the model.
                    Dim fuser_limit As Integer = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString
                    Dim fuser_current As Integer = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString

                    Dim taxa_fuser As Integer
                    Try
                        ' A limit of 100000 and a current value of 25000 give a rate of 25. A zero
                        ' limit leads to 0 through the catch.
                        taxa_fuser = CInt(fuser_current / fuser_limit * 100)
                    Catch e5 As Exception
                        taxa_fuser = 0
                    End Try

                    ' The color field is left empty, matching the empty color passed to
                    ' SaveSupplyLevel.
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & created_at & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82438990) & total_usage & ResourceStrings.GetString(82438990) & toner_color_usage_remain_fuser & ResourceStrings.GetString(82438990) & ResourceStrings.GetString(82438990) & ResourceStrings.GetString(82406857) & taxa_fuser & ResourceStrings.GetString(82438990))

                    ' The fuser detail line above ends with the field separator rather than the
                    ' closing string used by the toner and drum lines, and it has its own label
                    ' before the rate.
                    SaveSupplyLevel(_deviceName, _deviceSerial, date_step, model, status, serial, _dh.Fuser, _dh.Color_Na, toner_color_usage_remain_fuser, total_usage, String.Empty, taxa_fuser)

                Catch ex6 As Exception
                    _logger.TraceLog(printer_ip, ResourceStrings.GetString(82404435) + model)
                    _logger.TraceLog(printer_ip, ex6.Message)
                End Try

            Catch ex As Exception
                _logger.TraceLog(printer_ip, ex.Message)

            End Try

            ' Alerts and events are fetched after the supply section whatever its outcome. Both
            ' calls are outside any inner handler, so this method catches only an SnmpException
            ' from them. Eventos also receives serial and total_usage from the SNMP reply.
            Alertas = GetDeviceAlerts(printer_ip, community, type)

            Eventos = _deviceEvents.GetDeviceAlerts(printer_ip, community, type, serial, _deviceName, _deviceSerial, total_usage)

            Try

                ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped and
                ' the error is logged instead.
                WriteXMLData(printer_ip, community, type, status, model, serial, created_at)
                ' printer_name, printer_status, spool, t1 and t2 are passed on only through this
                ' call.
                SaveInventoryReport(_deviceName, _deviceSerial, created_at, status, model, serial, printer_name, printer_status, status_update, t2, t1, printer_ip, spool, sql_str, sql_str_u)

            Catch ex As Exception

                ' The error block has five entries: a separator string, then three lines each
                ' stamped with its own Date.Now (a message, the printer IP and the exception
                ' text), then the separator again. GravaLogError is called after the entries are
                ' added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + printer_ip)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

        Catch ex As SnmpException

            ' This uses the same five-entry layout with a different message string. Because this
            ' handler covers the request and everything after it, an SNMP failure skips the report
            ' line, supply records, alerts, XML and inventory save for this printer.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82406582))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + printer_ip)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try


    End Sub


End Class
