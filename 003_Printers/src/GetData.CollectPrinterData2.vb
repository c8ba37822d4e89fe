' Polls one printer over SNMP through QueryValueText and QueryValueInt, and turns the answers into
' report lines, supply detail lines and saved records. The steps run in a fixed order: clear both
' line lists, read identity, status and counters, add eight report lines, run five supply blocks
' that each query, append and save on their own, then alerts, events, XML output and the inventory
' report. The lists, _deviceName, _deviceSerial, _dh, Alertas, Eventos and _errorLog are class
' state. A failed supply block is logged and skipped; an SnmpException outside the inner Try
' blocks ends the poll there.
Imports SnmpSharpNet
Imports TorneRo.Resources.Library
Imports System.Text

Partial Public Class GetData

    ''' <summary>
    ''' This polls one printer: identity, status, counters and five supplies, then alerts, events
    ''' and XML output. SnmpException and supply errors are logged.
    ''' </summary>
    Private Sub CollectPrinterData2(ByVal strIp As String, _
                        ByVal strCommunity As String, _
                        ByVal strCommunity_Send_Trap As String, _
                        ByVal ActiveAgent As Boolean)

        ' Only SnmpSharpNet.SnmpException is caught here, so any other exception from the identity
        ' or counter queries, the arithmetic, or the alert and event calls leaves this method. The
        ' inner Try blocks catch Exception, so an SnmpException raised inside them never reaches
        ' this handler.
        Try
            Dim strSerial As String
            Dim strDate As String
            Dim strPageCount As Integer
            Dim strModel As String
            Dim strDeviceType As String
            Dim strStatus As String
            Dim strSupply_Printer_Name As String
            Dim strStatusCode As String
            Dim intCounter2 As Integer
            Dim intCounter4 As Integer
            Dim intBlackPages As Integer

            Dim strSupply_Description As String
            Dim strSupply_Type As String
            Dim strSupply_Level As String
            Dim strSupply_ColorValue As String
            Dim strSupply_Percent As Integer
            Dim strSupply_ColorName As String

            ' Contact and location for the inventory report come from resource strings, not from
            ' the printer; the location queried from the device is held separately in strLocation.
            Dim strSNMPContact As String = ResourceStrings.GetString(82443000)
            Dim strSNMPLocation As String = ResourceStrings.GetString(82437233)

            ' strDate uses the same format as the error log timestamps, and it is stamped into
            ' every report and detail line of this poll.
            strDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' This is a second format of the same moment, used as the printer name passed to
            ' SaveSupplyLevel.
            strSupply_Printer_Name = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both lists are class fields, so clearing them first keeps a previously polled
            ' printer's lines out of this output; after the call they hold only lines from this
            ' poll.
            _reportLines.Clear()
            _detailLines.Clear()

            strModel = QueryValueText(strIp, strCommunity, strCommunity_Send_Trap, ResourceStrings.GetString(82386066))
            ' The device type is a fixed resource value, not a query result, and the same value
            ' goes to every SaveSupplyLevel call, to WriteXMLData and to SaveInventoryReport.
            strDeviceType = ResourceStrings.GetString(82326873)
            Dim strSNMPDescription As String = QueryValueText(strIp, strCommunity, strCommunity_Send_Trap, ResourceStrings.GetString(82333059))
            Dim strManufacturer As String = QueryValueText(strIp, strCommunity, strCommunity_Send_Trap, ResourceStrings.GetString(82442456))

            strStatus = String.Empty
            strStatusCode = QueryValueText(strIp, strCommunity, strCommunity_Send_Trap, ResourceStrings.GetString(82442432))
            ' The raw status code is compared with five resource values; any other code, including
            ' an empty answer, leaves strStatus as the empty string set above, and
            ' SaveInventoryReport receives that.
            Select Case strStatusCode
                Case ResourceStrings.GetString(82437027)
                    strStatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    strStatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    strStatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    strStatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    strStatus = ResourceStrings.GetString(82436943)
            End Select

            Dim strLocation As String = QueryValueText(strIp, strCommunity, strCommunity_Send_Trap, ResourceStrings.GetString(82436163))
            Dim strHostname As String = QueryValueText(strIp, strCommunity, strCommunity_Send_Trap, ResourceStrings.GetString(82332945))
            strSerial = QueryValueText(strIp, strCommunity, strCommunity_Send_Trap, ResourceStrings.GetString(82390088))
            Dim strSystemInfo As String = QueryValueText(strIp, strCommunity, strCommunity_Send_Trap, ResourceStrings.GetString(82332989))

            ' Each counter is a separate Integer query, so one failing request stops the rest; an
            ' SnmpException here goes to the outer catch before any report line exists.
            strPageCount = QueryValueInt(strIp, strCommunity, strCommunity_Send_Trap, ResourceStrings.GetString(82327039))
            Dim intCounter1 As Integer = QueryValueInt(strIp, strCommunity, strCommunity_Send_Trap, ResourceStrings.GetString(82326999))
            intCounter2 = QueryValueInt(strIp, strCommunity, strCommunity_Send_Trap, ResourceStrings.GetString(82327372))
            Dim intCounter3 As Integer = QueryValueInt(strIp, strCommunity, strCommunity_Send_Trap, ResourceStrings.GetString(82326957))
            intCounter4 = QueryValueInt(strIp, strCommunity, strCommunity_Send_Trap, ResourceStrings.GetString(82327332))
            QueryValueInt(strIp, strCommunity, strCommunity_Send_Trap, ResourceStrings.GetString(82331900))
            Dim intCounter5 As Integer = QueryValueInt(strIp, strCommunity, strCommunity_Send_Trap, ResourceStrings.GetString(82331858))

            ' intColorPages works out to intCounter2 + intCounter4, and the black count is the
            ' total minus that sum. With a total of 1000, intCounter2 of 150 and intCounter4 of
            ' 50, black is 800 and color is 200. If the two counters add up to more than the
            ' total, the black count is negative and is reported that way.
            intBlackPages = strPageCount - (intCounter2 + intCounter4)
            Dim intColorPages As Integer = strPageCount - intBlackPages

            ' Each of the eight report lines starts with the same four fields (_deviceName,
            ' _deviceSerial, strDate, strSerial) joined by the separator resource, then a label
            ' resource and one counter value; the order of the adds sets the order of lines in
            ' _reportLines.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82436922) & strPageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82443870) & intBlackPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82443894) & intColorPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82437538) & intCounter1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82325713) & intCounter2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82437526) & intCounter3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82349153) & intCounter4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82437485) & intCounter5)

            'Toner
            Try

                ' The Add and SaveSupplyLevel calls come after every query in the block, so a
                ' failure in any query leaves neither a detail line nor a saved record for this
                ' supply, while the other supplies still run.
                strSupply_Description = QueryValueText(strIp, strCommunity, strCommunity_Send_Trap, ResourceStrings.GetString(82442369))
                ' Type and level are reset to empty in every supply block, so those two fields are
                ' always blank in each detail line and each saved record.
                strSupply_Type = String.Empty
                strSupply_Level = String.Empty

                strSupply_ColorValue = _dh.Toner

                Dim intSupply_Level As Integer = QueryValueInt(strIp, strCommunity, strCommunity_Send_Trap, ResourceStrings.GetString(82442309))
                Dim intSupply_Max As Integer = QueryValueInt(strIp, strCommunity, strCommunity_Send_Trap, ResourceStrings.GetString(82442339))
                ' VB "/" divides as Double, so the percentage is not truncated. CInt then rounds
                ' to even: a level of 37 with a max of 120 gives 30.83, reported as 31. A max of 0
                ' gives Infinity or NaN, and CInt throws on it. The catch then logs it and drops
                ' this supply's detail line and record.
                strSupply_Percent = CInt(intSupply_Level / intSupply_Max * 100)

                strSupply_ColorName = _dh.Color_Cyan
                ' The detail line holds eleven fields in a fixed order, joined by the same
                ' separator as the report lines; the percent is second to last, before the color
                ' name.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82438990) & strPageCount & ResourceStrings.GetString(82438990) & strSupply_Description & ResourceStrings.GetString(82438990) & strSupply_Type & ResourceStrings.GetString(82438990) & strSupply_Level & ResourceStrings.GetString(82438990) & strSupply_ColorValue & ResourceStrings.GetString(82438990) & strSupply_Percent & ResourceStrings.GetString(82438990) & strSupply_ColorName)

                ' If SaveSupplyLevel throws, the detail line just added stays in _detailLines even
                ' though no record was saved for it.
                SaveSupplyLevel(_deviceName, _deviceSerial, strSupply_Printer_Name, strModel, strDeviceType, strSerial, strSupply_ColorValue, strSupply_ColorName, strSupply_Description, strPageCount, strSupply_Type, strSupply_Percent)

            Catch Ex As Exception
                ' LogSupplyError records the IP and the message, and the method goes on to the
                ' next supply.
                LogSupplyError(strIp, Ex)
            End Try

            'Toner
            Try

                ' Same steps as the cyan block, with the description, level and maximum read from
                ' their own keys and the color name set to magenta.
                strSupply_Description = QueryValueText(strIp, strCommunity, strCommunity_Send_Trap, ResourceStrings.GetString(82442279))
                strSupply_Type = String.Empty
                strSupply_Level = String.Empty

                strSupply_ColorValue = _dh.Toner

                Dim intSupply_Level As Integer = QueryValueInt(strIp, strCommunity, strCommunity_Send_Trap, ResourceStrings.GetString(82442715))
                Dim intSupply_Max As Integer = QueryValueInt(strIp, strCommunity, strCommunity_Send_Trap, ResourceStrings.GetString(82442745))
                strSupply_Percent = CInt(intSupply_Level / intSupply_Max * 100)

                strSupply_ColorName = _dh.Color_Magenta
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82438990) & strPageCount & ResourceStrings.GetString(82438990) & strSupply_Description & ResourceStrings.GetString(82438990) & strSupply_Type & ResourceStrings.GetString(82438990) & strSupply_Level & ResourceStrings.GetString(82438990) & strSupply_ColorValue & ResourceStrings.GetString(82438990) & strSupply_Percent & ResourceStrings.GetString(82438990) & strSupply_ColorName)

                SaveSupplyLevel(_deviceName, _deviceSerial, strSupply_Printer_Name, strModel, strDeviceType, strSerial, strSupply_ColorValue, strSupply_ColorName, strSupply_Description, strPageCount, strSupply_Type, strSupply_Percent)

            Catch Ex As Exception
                LogSupplyError(strIp, Ex)
            End Try

            'Toner
            Try

                ' All blocks reuse the shared description, type, level, color and percent
                ' variables, which works because each block assigns all of them before the line is
                ' built.
                strSupply_Description = QueryValueText(strIp, strCommunity, strCommunity_Send_Trap, ResourceStrings.GetString(82437954))
                strSupply_Type = String.Empty
                strSupply_Level = String.Empty

                strSupply_ColorValue = _dh.Toner

                Dim intSupply_Level As Integer = QueryValueInt(strIp, strCommunity, strCommunity_Send_Trap, ResourceStrings.GetString(82437894))
                Dim intSupply_Max As Integer = QueryValueInt(strIp, strCommunity, strCommunity_Send_Trap, ResourceStrings.GetString(82437924))
                strSupply_Percent = CInt(intSupply_Level / intSupply_Max * 100)

                strSupply_ColorName = _dh.Color_Yellow
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82438990) & strPageCount & ResourceStrings.GetString(82438990) & strSupply_Description & ResourceStrings.GetString(82438990) & strSupply_Type & ResourceStrings.GetString(82438990) & strSupply_Level & ResourceStrings.GetString(82438990) & strSupply_ColorValue & ResourceStrings.GetString(82438990) & strSupply_Percent & ResourceStrings.GetString(82438990) & strSupply_ColorName)

                SaveSupplyLevel(_deviceName, _deviceSerial, strSupply_Printer_Name, strModel, strDeviceType, strSerial, strSupply_ColorValue, strSupply_ColorName, strSupply_Description, strPageCount, strSupply_Type, strSupply_Percent)

            Catch Ex As Exception
                LogSupplyError(strIp, Ex)
            End Try

            'Toner
            Try

                ' Black toner block, the last of the four that report a computed percentage.
                strSupply_Description = QueryValueText(strIp, strCommunity, strCommunity_Send_Trap, ResourceStrings.GetString(82442932))
                strSupply_Type = String.Empty
                strSupply_Level = String.Empty

                strSupply_ColorValue = _dh.Toner

                Dim intSupply_Level As Integer = QueryValueInt(strIp, strCommunity, strCommunity_Send_Trap, ResourceStrings.GetString(82442856))
                Dim intSupply_Max As Integer = QueryValueInt(strIp, strCommunity, strCommunity_Send_Trap, ResourceStrings.GetString(82442902))
                strSupply_Percent = CInt(intSupply_Level / intSupply_Max * 100)

                strSupply_ColorName = _dh.Color_Black
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82438990) & strPageCount & ResourceStrings.GetString(82438990) & strSupply_Description & ResourceStrings.GetString(82438990) & strSupply_Type & ResourceStrings.GetString(82438990) & strSupply_Level & ResourceStrings.GetString(82438990) & strSupply_ColorValue & ResourceStrings.GetString(82438990) & strSupply_Percent & ResourceStrings.GetString(82438990) & strSupply_ColorName)

                SaveSupplyLevel(_deviceName, _deviceSerial, strSupply_Printer_Name, strModel, strDeviceType, strSerial, strSupply_ColorValue, strSupply_ColorName, strSupply_Description, strPageCount, strSupply_Type, strSupply_Percent)

            Catch Ex As Exception
                LogSupplyError(strIp, Ex)
            End Try

            'Waste toner
            Try

                ' Waste toner uses the same detail line layout, but with its own color value and
                ' the Color_Na name from _dh.
                strSupply_Description = QueryValueText(strIp, strCommunity, strCommunity_Send_Trap, ResourceStrings.GetString(82442826))
                strSupply_Type = String.Empty
                strSupply_Level = String.Empty

                strSupply_ColorValue = _dh.Waste_Toner

                ' Waste toner has no max query. The raw level goes into the percent field of the
                ' detail line and of SaveSupplyLevel.
                Dim intWaste_Level As Integer
                intWaste_Level = QueryValueInt(strIp, strCommunity, strCommunity_Send_Trap, ResourceStrings.GetString(82443236))

                strSupply_ColorName = _dh.Color_Na
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strDate & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82438990) & strPageCount & ResourceStrings.GetString(82438990) & strSupply_Description & ResourceStrings.GetString(82438990) & strSupply_Type & ResourceStrings.GetString(82438990) & strSupply_Level & ResourceStrings.GetString(82438990) & strSupply_ColorValue & ResourceStrings.GetString(82438990) & intWaste_Level & ResourceStrings.GetString(82438990) & strSupply_ColorName)

                SaveSupplyLevel(_deviceName, _deviceSerial, strSupply_Printer_Name, strModel, strDeviceType, strSerial, strSupply_ColorValue, strSupply_ColorName, strSupply_Description, strPageCount, strSupply_Type, intWaste_Level)

            Catch Ex As Exception
                LogSupplyError(strIp, Ex)
            End Try

            ' Alerts and events are fetched after all supply blocks and outside any inner Try, so
            ' an SnmpException here goes to the outer catch and skips the XML output and the
            ' inventory report. The event call also receives the serial, device name, device
            ' serial and page count gathered above.
            Alertas = GetDeviceAlerts(strIp, strCommunity, strCommunity_Send_Trap)
            Eventos = _deviceEvents.GetDeviceAlerts(strIp, strCommunity, strCommunity_Send_Trap, strSerial, _deviceName, _deviceSerial, strPageCount)
            Try
                ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped and only
                ' one error entry is written.
                WriteXMLData(strIp, strCommunity, strCommunity_Send_Trap, strDeviceType, strModel, strSerial, strDate)

                SaveInventoryReport(_deviceName, _deviceSerial, strDate, strDeviceType, strModel, strSerial, strSystemInfo, strManufacturer, _
                                 strStatus, strLocation, strHostname, strIp, strSNMPDescription, strSNMPContact, strSNMPLocation)
            Catch Ex As Exception
                ' Like the other error entries, this one is framed by the separator resource line.
                ' It carries a header line and the exception message but no IP address, unlike the
                ' supply and SNMP entries.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError is called after each error entry is added, so every handled
                ' failure in this method triggers it on its own.
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' The SNMP entry adds a header line before the IP and the message, which sets it apart
            ' from a supply error in _errorLog.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82326791))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & strIp)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    ''' <summary>
    ''' Writes one framed supply error to _errorLog: a separator line, a timestamped line with the
    ''' IP, a timestamped line with the exception message and a closing separator, then calls
    ''' GravaLogError. Each timestamp is read again from DateTime.Now, so it can differ from the
    ''' poll's strDate.
    ''' </summary>
    Private Sub LogSupplyError(ByVal strIp As String, ByVal Ex As Exception)
        _errorLog.Add(ResourceStrings.GetString(82438662))
        _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & strIp)
        _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ex.Message)
        _errorLog.Add(ResourceStrings.GetString(82438662))
        GravaLogError()
    End Sub

End Class
