' Collects one device's counters and supply readings over SNMP and turns them into report rows,
' XML output and an inventory record. CollectDeviceData3 clears the shared _reportLines and
' _detailLines buffers, then reads timestamps, group, location and name values and two impression
' counters, and sums a numbered series of values. It passes the same counters to the sheet-counter
' helper, to PollSnmpDevice once per supply, and to the XML and inventory writers. Alerts and
' events are read last and stored in Alertas and Eventos. MatchCounterValue is a separate helper
' that pulls one integer out of text with a regular expression.
Imports System.Data
Imports System.Text.RegularExpressions
Imports SnmpSharpNet
Partial Public Class GetData

    ''' <summary>
    ''' Passes mib, target and community unchanged to every query, and reads _deviceName,
    ''' _deviceSerial and _dh as they stand when called. Every report row, poll and save in one call
    ''' shares the same Hor_Now, group and Date_Time_Record values.
    ''' </summary>
    Private Sub CollectDeviceData3(ByVal mib As String, ByVal target As String, ByVal community As String)

        Try
            Dim group As String
            Dim Date_Time_Record As String
            Dim total_imp_A4_simplex As Integer
            Dim total_imp_A4_duplex As Integer
            Dim strColorDuplex As String
            Dim strColorDuplex2 As String
            Dim Dat_Now As String
            Dim Hor_Now As String
            Dim NumeroSerie As String
            Dim ModeloImpressora As String
            Dim Total_Paginas_Impressas As Integer


            Dim count As Integer

            Dim Total_folhas_impressas As Integer

            Dim Status_Bladerunner As String = ResourceStrings.GetString(82443000)
            Dim Status_bandejas As String = ResourceStrings.GetString(82437233)
            ' Hor_Now and Dat_Now come from two separate Date.Now reads. Hor_Now stamps each
            ' report row, log line and the inventory record; Dat_Now goes only to PollSnmpDevice.
            Hor_Now = Format(Date.Now(), ResourceStrings.GetString(82439080))
            Dat_Now = Format(Date.Now(), ResourceStrings.GetString(82413824))
            ' Both buffers are fields, so clearing them makes each call start empty instead of
            ' adding to the rows of the previous device.
            _reportLines.Clear()
            _detailLines.Clear()


            ' These replies are kept as text and passed on as they are; none of them is parsed or
            ' checked here.
            Date_Time_Record = QueryValueText(mib, target, community, ResourceStrings.GetString(82433742))
            group = QueryValueText(mib, target, community, ResourceStrings.GetString(82439309))
            Dim Printer_location As String = QueryValueText(mib, target, community, ResourceStrings.GetString(82439279))
            Dim Printer_name As String = QueryValueText(mib, target, community, ResourceStrings.GetString(82439233))
            Dim short_date_time_record As String = QueryValueText(mib, target, community, ResourceStrings.GetString(82442456))
            ' Both stay empty and reach SaveInventoryReport as empty strings.
            NumeroSerie = String.Empty
            ModeloImpressora = String.Empty

            total_imp_A4_simplex = QueryValueInt(mib, target, community, ResourceStrings.GetString(82444192))
            total_imp_A4_duplex = QueryValueInt(mib, target, community, ResourceStrings.GetString(82440652))

            ' Worked example: simplex 1000 and duplex 200 give 800. If duplex is larger than
            ' simplex, the result is negative.
            Total_Paginas_Impressas = total_imp_A4_simplex - total_imp_A4_duplex
            Total_folhas_impressas = 0
            ' Appends the index to one base key, making at most 150 queries. With replies "10",
            ' "25" and then "", the sum is 35 and the loop stops at count 3.
            For count = 1 To 150
                Dim strParsebandejas As String = QueryValueText(mib, target, community, ResourceStrings.GetString(82440447) & count)
                Try
                    Total_folhas_impressas = Total_folhas_impressas + CInt(strParsebandejas)
                Catch

                    ' The first reply that CInt cannot convert ends the series. Values added
                    ' before it stay in the total, and no error is logged.
                    Exit For
                End Try
            Next


            ' If the reply matches none of the cases below, this value stays empty and reaches
            ' SaveInventoryReport that way.
            strColorDuplex2 = String.Empty

            strColorDuplex = QueryValueText(mib, target, community, ResourceStrings.GetString(82442432))
            ' The reply is compared with five resource values and mapped to one of five others.
            Select Case strColorDuplex

                Case ResourceStrings.GetString(82437027)
                    strColorDuplex2 = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    strColorDuplex2 = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    strColorDuplex2 = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    strColorDuplex2 = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)
                    strColorDuplex2 = ResourceStrings.GetString(82436943)

                Case Else

            End Select

            ' One fixed value, reused unchanged by every poll, the XML writer and the inventory
            ' save.
            Dim modo_impressao2 As String = ResourceStrings.GetString(82439669)

            ' The four rows share a prefix of name, serial, time and group joined by the same
            ' separator. Only the label suffix and the counter differ.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Hor_Now & ResourceStrings.GetString(82438990) & group & ResourceStrings.GetString(82436922) & CStr(total_imp_A4_simplex))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Hor_Now & ResourceStrings.GetString(82438990) & group & ResourceStrings.GetString(82443894) & CStr(Total_Paginas_Impressas))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Hor_Now & ResourceStrings.GetString(82438990) & group & ResourceStrings.GetString(82443870) & CStr(total_imp_A4_duplex))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Hor_Now & ResourceStrings.GetString(82438990) & group & ResourceStrings.GetString(82437485) & CStr(Total_folhas_impressas))

            ' Takes community before target, unlike the other calls in this method.
            LexmarkGetCounters_sheets(mib, community, target, _deviceName, _deviceSerial, Hor_Now, group)

            ' Each supply item gets the same counters and context. Only the four resource keys,
            ' the item type and the colour differ. The first four calls cover the toner colours.
            PollSnmpDevice(mib, target, community, Dat_Now, total_imp_A4_simplex, total_imp_A4_duplex, ResourceStrings.GetString(82436469), ResourceStrings.GetString(82436385), ResourceStrings.GetString(82436358), ResourceStrings.GetString(82436427), _
                                              _dh.Toner, _dh.Color_Black, Date_Time_Record, modo_impressao2, _deviceSerial, group)

            PollSnmpDevice(mib, target, community, Dat_Now, total_imp_A4_simplex, total_imp_A4_duplex, ResourceStrings.GetString(82436831), ResourceStrings.GetString(82436747),
                                               ResourceStrings.GetString(82436704), ResourceStrings.GetString(82436789), _dh.Toner, _dh.Color_Cyan, Date_Time_Record, modo_impressao2, _deviceSerial, group)
            PollSnmpDevice(mib, target, community, Dat_Now, total_imp_A4_simplex, total_imp_A4_duplex, ResourceStrings.GetString(82440820), ResourceStrings.GetString(82440736),
                                               ResourceStrings.GetString(82441209), ResourceStrings.GetString(82443160), _dh.Toner, _dh.Color_Magenta, Date_Time_Record, modo_impressao2, _deviceSerial, group)
            PollSnmpDevice(mib, target, community, Dat_Now, total_imp_A4_simplex, total_imp_A4_duplex, ResourceStrings.GetString(82441378), ResourceStrings.GetString(82441310),
                                               ResourceStrings.GetString(82441271), ResourceStrings.GetString(82443772), _dh.Toner, _dh.Color_Yellow, Date_Time_Record, modo_impressao2, _deviceSerial, group)


            ' The remaining five items have no colour and pass _dh.Color_Na.
            PollSnmpDevice(mib, target, community, Dat_Now, total_imp_A4_simplex, total_imp_A4_duplex, ResourceStrings.GetString(82436665), ResourceStrings.GetString(82437109),
                                               ResourceStrings.GetString(82437066), ResourceStrings.GetString(82436639), _dh.TransferModule, _dh.Color_Na, Date_Time_Record, modo_impressao2, _deviceSerial, group)
            PollSnmpDevice(mib, target, community, Dat_Now, total_imp_A4_simplex, total_imp_A4_duplex, ResourceStrings.GetString(82440458), ResourceStrings.GetString(82440902),
                                               ResourceStrings.GetString(82440863), ResourceStrings.GetString(82442796), _dh.Imaging_Kit, _dh.Color_Na, Date_Time_Record, modo_impressao2, _deviceSerial, group)
            PollSnmpDevice(mib, target, community, Dat_Now, total_imp_A4_simplex, total_imp_A4_duplex, ResourceStrings.GetString(82441182), ResourceStrings.GetString(82441098),
                                               ResourceStrings.GetString(82441059), ResourceStrings.GetString(82443028), _dh.Maintenance_Kit, _dh.Color_Na, Date_Time_Record, modo_impressao2, _deviceSerial, group)
            PollSnmpDevice(mib, target, community, Dat_Now, total_imp_A4_simplex, total_imp_A4_duplex, ResourceStrings.GetString(82441016), ResourceStrings.GetString(82441460),
                                               ResourceStrings.GetString(82441421), ResourceStrings.GetString(82443392), _dh.Waste_Toner, _dh.Color_Na, Date_Time_Record, modo_impressao2, _deviceSerial, group)
            PollSnmpDevice(mib, target, community, Dat_Now, total_imp_A4_simplex, total_imp_A4_duplex, ResourceStrings.GetString(82436107), ResourceStrings.GetString(82436551),
                                               ResourceStrings.GetString(82436508), ResourceStrings.GetString(82436577), _dh.ADF_Kit, _dh.Color_Na, Date_Time_Record, modo_impressao2, _deviceSerial, group)

            ' Failures in XML writing or in SaveInventoryReport are logged here and do not stop the alert and event
            ' reads that follow.
            Try
                ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped for this
                ' device, and control goes straight to the logging below.
                WriteXMLData(mib, target, community, modo_impressao2, Date_Time_Record, group, Hor_Now)


                SaveInventoryReport(_deviceName, _deviceSerial, Hor_Now, modo_impressao2, Date_Time_Record, group, Printer_location, short_date_time_record, strColorDuplex2, ModeloImpressora, NumeroSerie, mib, Printer_name, Status_Bladerunner, Status_bandejas)

            Catch ex As Exception
                ' Each failure is logged as a block framed by the same separator line, then
                ' GravaLogError writes the collected entries.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try
            ' These run after the inner try whether it succeeded or not. They are skipped only
            ' when an SnmpException ends the method earlier. Events also receive the simplex
            ' counter.
            Alertas = GetDeviceAlerts(mib, target, community)
            Eventos = _deviceEvents.GetDeviceAlerts(mib, target, community, group, _deviceName, _deviceSerial, total_imp_A4_simplex)


        Catch ex As SnmpException
            ' An SnmpException from any query outside the inner try ends the collection here, and
            ' every later step is skipped. The mib is logged alongside the message. Other
            ' exception types are not caught by this handler.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82380427))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & mib)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try
    End Sub
    ''' <summary>
    ''' Returns the integer captured by group 1 of the first match, or 0 when nothing matches.
    ''' Matching ignores case, and Singleline lets "." cross line breaks. Example: input "Total:
    ''' 1234" with pattern "Total:\s*(\d+)" returns 1234.
    ''' </summary>
    Private Function MatchCounterValue(ByVal input As String, ByVal pattern As String) As Integer
        Dim counterMatch As Match
        Dim success As Boolean
        Dim result As Integer
        counterMatch = Regex.Match(input, pattern, RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        success = counterMatch.Success
        If success Then
            ' Integer.Parse throws on a capture that is not a whole number or is too large for
            ' Integer. It also throws when the pattern has no group 1, because the value is then
            ' empty. None of these is caught here.
            result = Integer.Parse(counterMatch.Groups(1).Value)
        Else
            result = 0
        End If
        Return result
    End Function
End Class
