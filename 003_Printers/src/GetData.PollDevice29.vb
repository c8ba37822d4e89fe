' Polls one printer and turns the results into delimited lines in the shared _reportLines and
' _detailLines lists, then hands the gathered values to the alert, event, XML and inventory
' routines. A single SNMP Get fetches 37 values, and three Web_Request calls built around the host
' name supply a status text, page counters and a scan counter. Response varbinds are read purely
' by position, so the order of the VbList.Add calls and every VbList index below must change
' together. Each later stage has its own Try, so a failing stage writes to _errorLog, calls
' GravaLogError and lets the poll continue with whatever values are already set. At the outer
' level only SnmpException is caught, so any other exception raised outside the inner blocks
' reaches the caller.
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' p_SNMP_Versao selects the SNMP version and p_SNMP_Comunidade becomes the community string.
    ''' p_Host_Name is both the SNMP target address and part of the Web_Request paths, so it must be
    ''' in a form IpAddress accepts.
    ''' </summary>
    Private Sub PollDevice29(ByVal p_Host_Name As String, ByVal p_SNMP_Comunidade As String, ByVal p_SNMP_Versao As String, ByVal p_GET_OFF_LINE As Boolean)
        Try

            Dim oAgParam As AgentParameters
            ' Declared without a type, so Result is late-bound. After the request it holds the
            ' returned packet, and Result.Pdu.VbList is resolved at run time.
            Dim Result

            Dim oPdu As Pdu

            Dim SNMP_Manufacturer As String
            Dim SNMP_Model_Name As String
            Dim SNMP_Serial_Number As String
            Dim SNMP_Status_Date As String
            Dim SNMP_ResultItem As String
            Dim SNMP_Result As String
            Dim SNMP_SoftVersion As String
            Dim SNMP_Status_Full As String
            Dim CodeError As String
            Dim CodeList As String
            ' Stays 0 unless the page-count block reaches its total. The detail lines and the
            ' event call still use it, so a failed page-count read shows up downstream as a total
            ' of 0.
            Dim SNMP_Page_Count_Total As Integer

            ' The community is wrapped in an OctetString. The Select below sets the version on
            ' this same object before the request uses it.
            oAgParam = New AgentParameters(New OctetString(p_SNMP_Comunidade))

            ' Read once here and passed unchanged to SaveInventoryReport at the end.
            Dim SNMP_ExtraValue1 As String = ResourceStrings.GetString(82443000)
            Dim SNMP_ExtraValue2 As String = ResourceStrings.GetString(82437233)

            ' The poll timestamp is taken once, so every report and detail line of this call
            ' carries the same value. Error-log entries instead format DateTime.Now each time,
            ' using the same format string.
            Dim x_SNMP_Status_Date As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            ' Clearing both lists first means they hold only lines produced by this call,
            ' including partial output when a later stage fails.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The match is on the upper-cased, trimmed version text. If no Case matches, the
            ' version stays as AgentParameters set it, and Result stays Nothing until the request
            ' assigns it.
            Select Case p_SNMP_Versao.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    oAgParam.Version = SnmpVersion.Ver1
                    Result = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    oAgParam.Version = SnmpVersion.Ver2
                    Result = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    oAgParam.Version = SnmpVersion.Ver3
                    Result = New SnmpV3Packet
            End Select

            Dim senderIP As New IpAddress(p_Host_Name)
            ' Uses UDP port 161 with a 2000 ms timeout and one retry, so an unanswered request
            ' gives up after about two timeouts.
            Dim Target As New UdpTarget(senderIP, 161, 2000, 1)


            ' One Get PDU carries all 37 OIDs. The agent answers in request order, so the nth OID
            ' added here is read back as VbList(n).
            oPdu = New Pdu(PduType.Get)

            ' Indexes 0 to 3 give the manufacturer, model, serial and the value mapped through the
            ' Select below. Indexes 4 to 6 give the device status date and the two hex-decoded
            ' codes.
            oPdu.VbList.Add(ResourceStrings.GetString(82412720))
            oPdu.VbList.Add(ResourceStrings.GetString(82439233))
            oPdu.VbList.Add(ResourceStrings.GetString(82439209))
            oPdu.VbList.Add(ResourceStrings.GetString(82436139))

            oPdu.VbList.Add(ResourceStrings.GetString(82390088))
            oPdu.VbList.Add(ResourceStrings.GetString(82397990))
            oPdu.VbList.Add(ResourceStrings.GetString(82398015))

            ' Indexes 7 to 36 form ten triples for the consumables block: a capacity value, then
            ' two numbers whose ratio gives the level.
            oPdu.VbList.Add(ResourceStrings.GetString(82439468))
            oPdu.VbList.Add(ResourceStrings.GetString(82439906))
            oPdu.VbList.Add(ResourceStrings.GetString(82439425))
            oPdu.VbList.Add(ResourceStrings.GetString(82439879))
            oPdu.VbList.Add(ResourceStrings.GetString(82439805))
            oPdu.VbList.Add(ResourceStrings.GetString(82439832))


            oPdu.VbList.Add(ResourceStrings.GetString(82439774))
            oPdu.VbList.Add(ResourceStrings.GetString(82439700))
            oPdu.VbList.Add(ResourceStrings.GetString(82439731))

            oPdu.VbList.Add(ResourceStrings.GetString(82398913))
            oPdu.VbList.Add(ResourceStrings.GetString(82398855))
            oPdu.VbList.Add(ResourceStrings.GetString(82402605))

            oPdu.VbList.Add(ResourceStrings.GetString(82398882))
            oPdu.VbList.Add(ResourceStrings.GetString(82398808))
            oPdu.VbList.Add(ResourceStrings.GetString(82402574))

            oPdu.VbList.Add(ResourceStrings.GetString(82403043))
            oPdu.VbList.Add(ResourceStrings.GetString(82402969))
            oPdu.VbList.Add(ResourceStrings.GetString(82403012))

            oPdu.VbList.Add(ResourceStrings.GetString(82402938))
            oPdu.VbList.Add(ResourceStrings.GetString(82402864))
            oPdu.VbList.Add(ResourceStrings.GetString(82402911))

            oPdu.VbList.Add(ResourceStrings.GetString(82404748))
            oPdu.VbList.Add(ResourceStrings.GetString(82404674))
            oPdu.VbList.Add(ResourceStrings.GetString(82404705))

            ' This last group holds two triples (31 to 33 and 34 to 36), the only ones reported
            ' with an empty description.
            oPdu.VbList.Add(ResourceStrings.GetString(82335314))
            oPdu.VbList.Add(ResourceStrings.GetString(82335287))
            oPdu.VbList.Add(ResourceStrings.GetString(82335240))
            oPdu.VbList.Add(ResourceStrings.GetString(82335725))
            oPdu.VbList.Add(ResourceStrings.GetString(82335681))
            oPdu.VbList.Add(ResourceStrings.GetString(82335653))

            ' Finally closes the UDP target whether the request returns or throws, so the socket
            ' is released before any exception reaches the outer handler.
            Try
                Result = Target.Request(oPdu, oAgParam)
            Finally
                Target.Close()
            End Try

            ' The reads that follow run outside any inner Try. A missing index or a null value
            ' raises an exception that leaves this method unless it is an SnmpException.
            SNMP_Manufacturer = Result.Pdu.VbList(0).Value.ToString

            ' This is fixed text from resources, not a value read from the device.
            SNMP_SoftVersion = ResourceStrings.GetString(82335435)

            SNMP_Model_Name = Result.Pdu.VbList(1).Value.ToString
            SNMP_Serial_Number = Result.Pdu.VbList(2).Value.ToString

            SNMP_ResultItem = String.Empty
            ' The raw value at index 3 is translated by the Select below. A value matching none of
            ' the five cases leaves SNMP_ResultItem empty.
            SNMP_Result = Result.Pdu.VbList(3).Value.ToString

            Select Case SNMP_Result
                Case ResourceStrings.GetString(82437027) : SNMP_ResultItem = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019) : SNMP_ResultItem = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011) : SNMP_ResultItem = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003) : SNMP_ResultItem = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995) : SNMP_ResultItem = ResourceStrings.GetString(82436943)
            End Select

            ' This value comes from the device at index 4. It goes into every report and detail
            ' line next to the local poll timestamp and is also passed to the event routine.
            SNMP_Status_Date = Result.Pdu.VbList(4).Value.ToString

            SNMP_Status_Full = String.Empty

            ' Every occurrence of a resource-defined substring is removed from the value's text
            ' before HexToString converts it. The next line does the same for index 6.
            CodeError = HexToString(Result.Pdu.VbList(5).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            CodeList = HexToString(Result.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Try
                ' The response is split on carriage returns only, and segment 12 becomes the full
                ' status text. Trim also strips a line feed left at the start of a segment by
                ' CR-LF endings. A response with fewer than 13 segments throws
                ' IndexOutOfRangeException, which leaves SNMP_Status_Full empty.
                Dim CodeListSplit As String() = Web_Request(ResourceStrings.GetString(82381403) + p_Host_Name + ResourceStrings.GetString(82335609), ResourceStrings.GetString(82335595)).Split(CChar(vbCr))
                SNMP_Status_Full = CodeListSplit(12).Trim()
            Catch ex As Exception
                ' Every inner handler writes the same five-entry block (framing line, timestamped
                ' stage message, host, exception message, closing framing line) and then calls
                ' GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82335534))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + p_Host_Name)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

            Try
                Dim SNMP_Page_Count_TotA4 As Integer
                Dim SNMP_Page_Count_TotA3 As Integer

                ' Segments are read by fixed position. A missing or non-numeric segment makes the
                ' index or CInt throw, and then none of this block's report lines are added.
                Dim SNMP_Page_Count_Split As String() = Web_Request(ResourceStrings.GetString(82381403) + p_Host_Name + ResourceStrings.GetString(82340048), ResourceStrings.GetString(82340021)).Split(CChar(vbCr))

                ' Segments 1 to 4 are reported directly as separate counters. Segment 0 and
                ' segments 5 to 10 of this response are not read.
                Dim SNMP_Contador_PB As Integer = CInt(SNMP_Page_Count_Split(1))
                Dim SNMP_Contador_FC As Integer = CInt(SNMP_Page_Count_Split(2))
                Dim SNMP_Contador_TT As Integer = CInt(SNMP_Page_Count_Split(3))
                Dim SNMP_Page_Count_A4 As Integer = CInt(SNMP_Page_Count_Split(4))

                ' Segments 11 to 14 are parsed here for their own report lines and parsed again
                ' for the weighted totals below.
                Dim SNMP_Page_Count_Mono As Integer = CInt(SNMP_Page_Count_Split(11))
                Dim SNMP_Page_Count_PCMono As Integer = CInt(SNMP_Page_Count_Split(12))
                Dim SNMP_Page_Count_Color As Integer = CInt(SNMP_Page_Count_Split(13))
                Dim SNMP_Page_Count_PCColor As Integer = CInt(SNMP_Page_Count_Split(14))

                ' Segment 11 counts double and segment 12 counts once. For example, 100 and 30
                ' give 100*2 + 30 = 230. A result beyond the Integer range throws
                ' OverflowException and ends the block.
                SNMP_Page_Count_TotA4 = CInt(SNMP_Page_Count_Split(11)) * 2 + CInt(SNMP_Page_Count_Split(12))

                ' Segments 13 and 14 get the same weighting. For example, 40 and 15 give 40*2 + 15
                ' = 95.
                SNMP_Page_Count_TotA3 = CInt(SNMP_Page_Count_Split(13)) * 2 + CInt(SNMP_Page_Count_Split(14))


                ' With the figures above, the total is 230 + 95 = 325. This value is carried into
                ' every detail line and into the event call.
                SNMP_Page_Count_Total = SNMP_Page_Count_TotA4 + SNMP_Page_Count_TotA3


                ' Every report line has the same prefix: device name, device serial, poll
                ' timestamp and device status date, joined by one separator. A resource-defined
                ' label and one counter follow. No line is added until every counter above has
                ' parsed.
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + x_SNMP_Status_Date + ResourceStrings.GetString(82438990) + SNMP_Status_Date + ResourceStrings.GetString(82436922) + CStr(SNMP_Page_Count_Total))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + x_SNMP_Status_Date + ResourceStrings.GetString(82438990) + SNMP_Status_Date + ResourceStrings.GetString(82443870) + CStr(SNMP_Page_Count_TotA4))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + x_SNMP_Status_Date + ResourceStrings.GetString(82438990) + SNMP_Status_Date + ResourceStrings.GetString(82443894) + CStr(SNMP_Page_Count_TotA3))

                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + x_SNMP_Status_Date + ResourceStrings.GetString(82438990) + SNMP_Status_Date + ResourceStrings.GetString(82339975) + CStr(SNMP_Page_Count_Mono))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + x_SNMP_Status_Date + ResourceStrings.GetString(82438990) + SNMP_Status_Date + ResourceStrings.GetString(82339938) + CStr(SNMP_Page_Count_Color))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + x_SNMP_Status_Date + ResourceStrings.GetString(82438990) + SNMP_Status_Date + ResourceStrings.GetString(82339918) + CStr(SNMP_Page_Count_PCMono))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + x_SNMP_Status_Date + ResourceStrings.GetString(82438990) + SNMP_Status_Date + ResourceStrings.GetString(82339885) + CStr(SNMP_Page_Count_PCColor))

                ' The counters from segments 1, 3, 2 and 4 are reported in that order.
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + x_SNMP_Status_Date + ResourceStrings.GetString(82438990) + SNMP_Status_Date + ResourceStrings.GetString(82339849) + CStr(SNMP_Contador_PB))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + x_SNMP_Status_Date + ResourceStrings.GetString(82438990) + SNMP_Status_Date + ResourceStrings.GetString(82340341) + CStr(SNMP_Contador_TT))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + x_SNMP_Status_Date + ResourceStrings.GetString(82438990) + SNMP_Status_Date + ResourceStrings.GetString(82340318) + CStr(SNMP_Contador_FC))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + x_SNMP_Status_Date + ResourceStrings.GetString(82438990) + SNMP_Status_Date + ResourceStrings.GetString(82340282) + CStr(SNMP_Page_Count_A4))

                ' This is a second request to the same path with a different second argument, and
                ' the scan counter is its segment 10. If it fails, the eleven report lines above
                ' are already added and stay in the list.
                Dim SNMP_Page_Count_Scan_Split As String() = Web_Request(ResourceStrings.GetString(82381403) + p_Host_Name + ResourceStrings.GetString(82340048), ResourceStrings.GetString(82340263)).Split(CChar(vbCr))
                Dim SNMP_Page_Count_Scan As Integer = CInt(SNMP_Page_Count_Scan_Split(10))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + x_SNMP_Status_Date + ResourceStrings.GetString(82438990) + SNMP_Status_Date + ResourceStrings.GetString(82315868) + CStr(SNMP_Page_Count_Scan))

            Catch ex As Exception
                ' Same five-entry block, with the stage message for the page-count and scan step.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82340230))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + p_Host_Name)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

            ' Ten consumable records are built in sequence, each from three consecutive response
            ' values. A failure in any record ends the block: records already added stay in
            ' _detailLines and the rest are skipped.
            Try
                Dim SNMP_Capacity As String = String.Empty
                Dim SNMP_ElementSerial As String = String.Empty
                Dim SNMP_TonerSize As String = String.Empty
                Dim SNMP_TonerCode As String = String.Empty
                Dim SNMP_TonerLevel As Integer = 0
                Dim SNMP_Description As String = String.Empty

                ' Code, description and size are set again for every record, so none of them
                ' carries over from the previous record. SNMP_ElementSerial is not assigned
                ' anywhere and stays empty in every line.
                SNMP_TonerCode = ResourceStrings.GetString(82352308)
                SNMP_Capacity = Result.Pdu.VbList(7).Value.ToString
                ' The level is value n+1 divided by value n+2, times 100, converted by CInt. For
                ' example, 1500 and 6000 give 25, and 333 and 1000 give 33.3, stored as 33. CInt
                ' rounds halves to even, so 12.5 becomes 12. Because / yields a Double, a zero at
                ' n+2 gives Infinity or NaN, and the outer CInt then throws OverflowException.
                SNMP_TonerLevel = CInt(CInt(Result.Pdu.VbList(8).Value.ToString) / CInt(Result.Pdu.VbList(9).Value.ToString) * 100)
                SNMP_Description = ResourceStrings.GetString(82352288)
                SNMP_TonerSize = String.Empty

                ' Detail line layout: the shared prefix, then the page total, capacity, element
                ' serial, size, code, level and description, all joined by the same separator.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + x_SNMP_Status_Date + ResourceStrings.GetString(82438990) + SNMP_Status_Date + ResourceStrings.GetString(82438990) + CStr(SNMP_Page_Count_Total) + ResourceStrings.GetString(82438990) + SNMP_Capacity + ResourceStrings.GetString(82438990) + SNMP_ElementSerial + ResourceStrings.GetString(82438990) + SNMP_TonerSize + ResourceStrings.GetString(82438990) + SNMP_TonerCode + ResourceStrings.GetString(82438990) + CStr(SNMP_TonerLevel) + ResourceStrings.GetString(82438990) + SNMP_Description)

                SNMP_TonerCode = ResourceStrings.GetString(82352308)
                SNMP_Capacity = Result.Pdu.VbList(10).Value.ToString
                SNMP_TonerLevel = CInt(CInt(Result.Pdu.VbList(11).Value.ToString) / CInt(Result.Pdu.VbList(12).Value.ToString) * 100)
                SNMP_Description = ResourceStrings.GetString(82351295)
                SNMP_TonerSize = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + x_SNMP_Status_Date + ResourceStrings.GetString(82438990) + SNMP_Status_Date + ResourceStrings.GetString(82438990) + CStr(SNMP_Page_Count_Total) + ResourceStrings.GetString(82438990) + SNMP_Capacity + ResourceStrings.GetString(82438990) + SNMP_ElementSerial + ResourceStrings.GetString(82438990) + SNMP_TonerSize + ResourceStrings.GetString(82438990) + SNMP_TonerCode + ResourceStrings.GetString(82438990) + CStr(SNMP_TonerLevel) + ResourceStrings.GetString(82438990) + SNMP_Description)

                SNMP_TonerCode = ResourceStrings.GetString(82352308)
                SNMP_Capacity = Result.Pdu.VbList(13).Value.ToString
                SNMP_TonerLevel = CInt(CInt(Result.Pdu.VbList(14).Value.ToString) / CInt(Result.Pdu.VbList(15).Value.ToString) * 100)
                SNMP_Description = ResourceStrings.GetString(82351272)
                SNMP_TonerSize = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + x_SNMP_Status_Date + ResourceStrings.GetString(82438990) + SNMP_Status_Date + ResourceStrings.GetString(82438990) + CStr(SNMP_Page_Count_Total) + ResourceStrings.GetString(82438990) + SNMP_Capacity + ResourceStrings.GetString(82438990) + SNMP_ElementSerial + ResourceStrings.GetString(82438990) + SNMP_TonerSize + ResourceStrings.GetString(82438990) + SNMP_TonerCode + ResourceStrings.GetString(82438990) + CStr(SNMP_TonerLevel) + ResourceStrings.GetString(82438990) + SNMP_Description)

                SNMP_TonerCode = ResourceStrings.GetString(82352308)
                SNMP_Capacity = Result.Pdu.VbList(16).Value.ToString
                SNMP_TonerLevel = CInt(CInt(Result.Pdu.VbList(17).Value.ToString) / CInt(Result.Pdu.VbList(18).Value.ToString) * 100)
                SNMP_Description = ResourceStrings.GetString(82351270)
                SNMP_TonerSize = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + x_SNMP_Status_Date + ResourceStrings.GetString(82438990) + SNMP_Status_Date + ResourceStrings.GetString(82438990) + CStr(SNMP_Page_Count_Total) + ResourceStrings.GetString(82438990) + SNMP_Capacity + ResourceStrings.GetString(82438990) + SNMP_ElementSerial + ResourceStrings.GetString(82438990) + SNMP_TonerSize + ResourceStrings.GetString(82438990) + SNMP_TonerCode + ResourceStrings.GetString(82438990) + CStr(SNMP_TonerLevel) + ResourceStrings.GetString(82438990) + SNMP_Description)


                ' These four records reuse the four descriptions of the first four records, paired
                ' with a different code.
                SNMP_TonerCode = ResourceStrings.GetString(82340138)
                SNMP_Capacity = Result.Pdu.VbList(19).Value.ToString
                SNMP_TonerLevel = CInt(CInt(Result.Pdu.VbList(20).Value.ToString) / CInt(Result.Pdu.VbList(21).Value.ToString) * 100)
                SNMP_Description = ResourceStrings.GetString(82352288)
                SNMP_TonerSize = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + x_SNMP_Status_Date + ResourceStrings.GetString(82438990) + SNMP_Status_Date + ResourceStrings.GetString(82438990) + CStr(SNMP_Page_Count_Total) + ResourceStrings.GetString(82438990) + SNMP_Capacity + ResourceStrings.GetString(82438990) + SNMP_ElementSerial + ResourceStrings.GetString(82438990) + SNMP_TonerSize + ResourceStrings.GetString(82438990) + SNMP_TonerCode + ResourceStrings.GetString(82438990) + CStr(SNMP_TonerLevel) + ResourceStrings.GetString(82438990) + SNMP_Description)

                SNMP_TonerCode = ResourceStrings.GetString(82340138)
                SNMP_Capacity = Result.Pdu.VbList(22).Value.ToString
                SNMP_TonerLevel = CInt(CInt(Result.Pdu.VbList(23).Value.ToString) / CInt(Result.Pdu.VbList(24).Value.ToString) * 100)
                SNMP_Description = ResourceStrings.GetString(82351295)
                SNMP_TonerSize = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + x_SNMP_Status_Date + ResourceStrings.GetString(82438990) + SNMP_Status_Date + ResourceStrings.GetString(82438990) + CStr(SNMP_Page_Count_Total) + ResourceStrings.GetString(82438990) + SNMP_Capacity + ResourceStrings.GetString(82438990) + SNMP_ElementSerial + ResourceStrings.GetString(82438990) + SNMP_TonerSize + ResourceStrings.GetString(82438990) + SNMP_TonerCode + ResourceStrings.GetString(82438990) + CStr(SNMP_TonerLevel) + ResourceStrings.GetString(82438990) + SNMP_Description)

                SNMP_TonerCode = ResourceStrings.GetString(82340138)
                SNMP_Capacity = Result.Pdu.VbList(25).Value.ToString
                SNMP_TonerLevel = CInt(CInt(Result.Pdu.VbList(26).Value.ToString) / CInt(Result.Pdu.VbList(27).Value.ToString) * 100)
                SNMP_Description = ResourceStrings.GetString(82351272)
                SNMP_TonerSize = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + x_SNMP_Status_Date + ResourceStrings.GetString(82438990) + SNMP_Status_Date + ResourceStrings.GetString(82438990) + CStr(SNMP_Page_Count_Total) + ResourceStrings.GetString(82438990) + SNMP_Capacity + ResourceStrings.GetString(82438990) + SNMP_ElementSerial + ResourceStrings.GetString(82438990) + SNMP_TonerSize + ResourceStrings.GetString(82438990) + SNMP_TonerCode + ResourceStrings.GetString(82438990) + CStr(SNMP_TonerLevel) + ResourceStrings.GetString(82438990) + SNMP_Description)

                SNMP_TonerCode = ResourceStrings.GetString(82340138)
                SNMP_Capacity = Result.Pdu.VbList(28).Value.ToString
                SNMP_TonerLevel = CInt(CInt(Result.Pdu.VbList(29).Value.ToString) / CInt(Result.Pdu.VbList(30).Value.ToString) * 100)
                SNMP_Description = ResourceStrings.GetString(82351270)
                SNMP_TonerSize = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + x_SNMP_Status_Date + ResourceStrings.GetString(82438990) + SNMP_Status_Date + ResourceStrings.GetString(82438990) + CStr(SNMP_Page_Count_Total) + ResourceStrings.GetString(82438990) + SNMP_Capacity + ResourceStrings.GetString(82438990) + SNMP_ElementSerial + ResourceStrings.GetString(82438990) + SNMP_TonerSize + ResourceStrings.GetString(82438990) + SNMP_TonerCode + ResourceStrings.GetString(82438990) + CStr(SNMP_TonerLevel) + ResourceStrings.GetString(82438990) + SNMP_Description)

                ' The last two records each use their own code and an empty description.
                SNMP_TonerCode = ResourceStrings.GetString(82436987)
                SNMP_Capacity = Result.Pdu.VbList(31).Value.ToString
                SNMP_TonerLevel = CInt(CInt(Result.Pdu.VbList(32).Value.ToString) / CInt(Result.Pdu.VbList(33).Value.ToString) * 100)
                SNMP_Description = String.Empty
                SNMP_TonerSize = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + x_SNMP_Status_Date + ResourceStrings.GetString(82438990) + SNMP_Status_Date + ResourceStrings.GetString(82438990) + CStr(SNMP_Page_Count_Total) + ResourceStrings.GetString(82438990) + SNMP_Capacity + ResourceStrings.GetString(82438990) + SNMP_ElementSerial + ResourceStrings.GetString(82438990) + SNMP_TonerSize + ResourceStrings.GetString(82438990) + SNMP_TonerCode + ResourceStrings.GetString(82438990) + CStr(SNMP_TonerLevel) + ResourceStrings.GetString(82438990) + SNMP_Description)

                SNMP_TonerCode = ResourceStrings.GetString(82340135)
                SNMP_Capacity = Result.Pdu.VbList(34).Value.ToString
                SNMP_TonerLevel = CInt(CInt(Result.Pdu.VbList(35).Value.ToString) / CInt(Result.Pdu.VbList(36).Value.ToString) * 100)
                SNMP_Description = String.Empty
                SNMP_TonerSize = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + x_SNMP_Status_Date + ResourceStrings.GetString(82438990) + SNMP_Status_Date + ResourceStrings.GetString(82438990) + CStr(SNMP_Page_Count_Total) + ResourceStrings.GetString(82438990) + SNMP_Capacity + ResourceStrings.GetString(82438990) + SNMP_ElementSerial + ResourceStrings.GetString(82438990) + SNMP_TonerSize + ResourceStrings.GetString(82438990) + SNMP_TonerCode + ResourceStrings.GetString(82438990) + CStr(SNMP_TonerLevel) + ResourceStrings.GetString(82438990) + SNMP_Description)

            Catch ex As Exception
                ' Same five-entry block, with the stage message for the consumables step.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82340115))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + p_Host_Name)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

            ' Runs whether or not the Web_Request and consumables stages succeeded, using whatever
            ' values they left. The result is stored in Alertas.
            Alertas = GetDeviceAlerts(p_Host_Name, p_SNMP_Comunidade, p_SNMP_Versao)

            ' Receives SNMP_Page_Count_Total, which is 0 if the page-count block failed before
            ' computing it, together with the device name, serial and status date. The result is
            ' stored in Eventos.
            Eventos = _deviceEvents.GetDeviceAlerts(p_Host_Name, p_SNMP_Comunidade, p_SNMP_Versao, SNMP_Status_Date, _deviceName, _deviceSerial, SNMP_Page_Count_Total)

            ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped for this poll.
            Try

                ' Receives the fixed software-version text, the manufacturer and both timestamps.
                WriteXMLData(p_Host_Name, p_SNMP_Comunidade, p_SNMP_Versao, SNMP_SoftVersion, SNMP_Manufacturer, SNMP_Status_Date, x_SNMP_Status_Date)

                ' SNMP_Status_Full, CodeError and CodeList are passed as they stand, so an empty
                ' status text from a failed status request reaches the inventory report unchanged.
                SaveInventoryReport(_deviceName, _deviceSerial, x_SNMP_Status_Date, SNMP_SoftVersion, SNMP_Manufacturer, SNMP_Status_Date, SNMP_Status_Full, SNMP_Serial_Number, SNMP_ResultItem, CodeError, CodeList, p_Host_Name, SNMP_Model_Name, SNMP_ExtraValue1, SNMP_ExtraValue2)

            Catch ex As Exception
                ' Same five-entry block, with the stage message for the XML and inventory step.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + p_Host_Name)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' When the SNMP request fails, both lists have already been cleared and stay empty. In
            ' that case none of the alert, event or save calls run for this device.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82340555))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + p_Host_Name)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()
        End Try
    End Sub

End Class
