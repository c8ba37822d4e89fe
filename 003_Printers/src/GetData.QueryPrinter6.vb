' Polls one printer over SNMP and turns the answers into counter, supply and detail rows plus
' inventory and XML output. A single Get request carries fifteen identifiers, and its response is
' read by position, while each supply level comes from its own QueryValueInt request using the
' same address, community and version. Results go into the shared _reportLines and _detailLines
' lists, which are cleared first. They are then passed to SaveSupplyLevel, the two alert
' collectors, WriteXMLData and SaveInventoryReport in that order. Failures add lines to _errorLog
' and then call GravaLogError, with separate handlers for the supply step, the inventory step and
' SNMP errors.
Imports SnmpSharpNet

Partial Public Class GetData


    ''' <summary>
    ''' Only SnmpException is caught at the outermost level. Any other exception raised outside the
    ''' two inner Try blocks, such as a CInt on non-numeric counter text, leaves this method and
    ''' reaches the caller.
    ''' </summary>
    Private Sub QueryPrinter6(ByVal xIP As String, ByVal xComunidade As String, ByVal xVersaoSNMP As String, _
                              ByVal xLog As Boolean)


        Dim xSerial As String
        Dim xTotPages As Integer
        ' Held as Object so that the late-bound CallByName chains below work on whichever packet
        ' type the request returns.
        Dim xResult As Object


        Try

            ' Define valores padrão para o equipamento
            Dim pAddress = New OctetString(xComunidade)
            Dim xAgent = New AgentParameters(pAddress)
            ' Device type and subtype are fixed resource strings, and SaveInventoryReport at the
            ' end is their only user.
            Dim strDeviceType As String = ResourceStrings.GetString(82439336)
            Dim strDeviceSubType As String = ResourceStrings.GetString(82437233)
            ' Two formats of the current time: strData goes into the report lines, detail line and
            ' XML, and strDate goes to SaveSupplyLevel.
            Dim strData As String = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
            ' Date.Now is read separately for each format, so if the clock crosses a minute
            ' between the two reads, the two stamps name different minutes.
            Dim strDate As String = Format(Date.Now, "yyyyMMddHHmm")


            ' Both lists live at class level and are emptied before any network traffic, so a
            ' request that fails leaves them empty rather than still holding the previous
            ' printer's rows.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Matching ignores case and surrounding spaces, so " v2 " selects version 2. A value
            ' other than V1, V2 or V3 matches no case and leaves the agent's version as
            ' constructed.
            Select Case xVersaoSNMP.ToUpper.Trim
                Case "V1"
                    xAgent.Version = SnmpVersion.Ver1
                    xResult = New SnmpV1Packet
                Case "V2"
                    xAgent.Version = SnmpVersion.Ver2
                    xResult = New SnmpV2Packet
                Case "V3"
                    xAgent.Version = SnmpVersion.Ver3
                    xResult = New SnmpV3Packet
            End Select

            Dim Address As IpAddress = New IpAddress(xIP)
            ' These are the SnmpSharpNet UdpTarget arguments: the standard SNMP port 161, a 2000
            ' ms timeout and one retry before the request gives up on an unresponsive printer.
            Dim Target As UdpTarget = New UdpTarget(Address, 161, 2000, 1)

            ' Make SNMP request 
            Dim pdu As New SnmpSharpNet.Pdu(PduType.Get)
            ' Fifteen identifiers are added here. The indexed reads below use positions 0 through
            ' 14, the same count, so adding or reordering an entry here would shift what each
            ' position reads.
            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82326636))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82392063))
            pdu.VbList.Add(ResourceStrings.GetString(82329601))
            pdu.VbList.Add(ResourceStrings.GetString(82397990))
            pdu.VbList.Add(ResourceStrings.GetString(82439233))
            pdu.VbList.Add(ResourceStrings.GetString(82327039))
            pdu.VbList.Add(ResourceStrings.GetString(82326999))
            pdu.VbList.Add(ResourceStrings.GetString(82326957))
            pdu.VbList.Add(ResourceStrings.GetString(82326915))
            pdu.VbList.Add(ResourceStrings.GetString(82439468))
            pdu.VbList.Add(ResourceStrings.GetString(82439425))
            pdu.VbList.Add(ResourceStrings.GetString(82439906))


            ' Adiciona informações
            Try
                ' The Finally closes the UDP target even when Request throws. The returned packet
                ' replaces the one assigned in the version switch.
                xResult = Target.Request(pdu, xAgent)
            Finally
                Target.Close()
            End Try
            ' Each value is read through three nested late-bound property gets whose names come
            ' from resource strings, with the middle get taking the position index. Calling
            ' ToString on a Nothing result throws NullReferenceException, which the outer
            ' SnmpException handler does not catch.
            Dim xProduct As String = CallByName(CallByName(CallByName(xResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' xName is a fixed resource string, not a value from the response. It is passed
            ' unchanged to SaveSupplyLevel, WriteXMLData and SaveInventoryReport.
            Dim xName As String = ResourceStrings.GetString(82326873)
            Dim xDescr As String = CallByName(CallByName(CallByName(xResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim xSysName As String = CallByName(CallByName(CallByName(xResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim xProductName As String = String.Empty
            Dim xMIBStandart As String = CallByName(CallByName(CallByName(xResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' Compares the value at position 3 with five resource strings to pick a product name.
            ' When nothing matches, xProductName keeps String.Empty, and that is what
            ' SaveInventoryReport receives.
            Select Case xMIBStandart
                Case ResourceStrings.GetString(82437027)
                    xProductName = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    xProductName = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    xProductName = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    xProductName = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    xProductName = ResourceStrings.GetString(82436943)
            End Select

            xSerial = CallByName(CallByName(CallByName(xResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim xProduct2 As String = CallByName(CallByName(CallByName(xResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Positions 6 and 7 have a resource-defined substring removed before HexToString
            ' converts them. Both results feed only SaveInventoryReport.
            Dim xHexValue1 As String = HexToString(CallByName(CallByName(CallByName(xResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim xHexValue2 As String = HexToString(CallByName(CallByName(CallByName(xResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' CInt converts the text at positions 8 to 11. Non-numeric text throws
            ' InvalidCastException and a value beyond Integer range throws OverflowException, and
            ' the outer handler catches neither.
            xTotPages = CInt(CallByName(CallByName(CallByName(xResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim xPrintPages As Integer = CInt(CallByName(CallByName(CallByName(xResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim xPrintSheets As Integer = CInt(CallByName(CallByName(CallByName(xResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim xCopyPages As Integer = CInt(CallByName(CallByName(CallByName(xResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' Each report row starts with device name, device serial, timestamp and the polled
            ' serial. No comma follows xSerial, so whatever separates it from the count comes from
            ' the resource string between them, and the Integer is appended by implicit string
            ' conversion.
            _reportLines.Add(_deviceName & "," _
                         & _deviceSerial & "," _
                         & strData & "," _
                         & xSerial _
                         & ResourceStrings.GetString(82436922) _
                         & xTotPages)

            _reportLines.Add(_deviceName & "," _
                         & _deviceSerial & "," _
                         & strData & "," _
                         & xSerial _
                         & ResourceStrings.GetString(82437538) _
                         & xPrintPages)

            _reportLines.Add(_deviceName & "," _
                         & _deviceSerial & "," _
                         & strData & "," _
                         & xSerial _
                         & ResourceStrings.GetString(82437526) _
                         & xPrintSheets)

            _reportLines.Add(_deviceName & "," _
                         & _deviceSerial & "," _
                         & strData & "," _
                         & xSerial _
                         & ResourceStrings.GetString(82437485) _
                         & xCopyPages)

            ' Consulta informações via SNMP dos suprimentos

            Dim output_k As Integer = QueryValueInt(xIP, xComunidade, xVersaoSNMP, ResourceStrings.GetString(82332384))
            ' This query and its neighbours each issue their own QueryValueInt request to the same
            ' printer, twelve in all after the main Get. They run one after another, so their
            ' waits add up on a slow device.
            Dim output_c As Integer = QueryValueInt(xIP, xComunidade, xVersaoSNMP, ResourceStrings.GetString(82332620))
            Dim output_y As Integer = QueryValueInt(xIP, xComunidade, xVersaoSNMP, ResourceStrings.GetString(82332660))
            Dim output_m As Integer = QueryValueInt(xIP, xComunidade, xVersaoSNMP, ResourceStrings.GetString(82332580))

            Dim output_drum_k As Integer = QueryValueInt(xIP, xComunidade, xVersaoSNMP, ResourceStrings.GetString(82332540))
            Dim output_drum_c As Integer = QueryValueInt(xIP, xComunidade, xVersaoSNMP, ResourceStrings.GetString(82332500))
            Dim output_drum_y As Integer = QueryValueInt(xIP, xComunidade, xVersaoSNMP, ResourceStrings.GetString(82332460))
            Dim output_drum_m As Integer = QueryValueInt(xIP, xComunidade, xVersaoSNMP, ResourceStrings.GetString(82332420))

            Dim output_kit As Integer = QueryValueInt(xIP, xComunidade, xVersaoSNMP, ResourceStrings.GetString(82332892))
            Dim output_switch As Integer = QueryValueInt(xIP, xComunidade, xVersaoSNMP, ResourceStrings.GetString(82332852))
            Dim output_revenue As Integer = QueryValueInt(xIP, xComunidade, xVersaoSNMP, ResourceStrings.GetString(82332815))
            Dim output_switchExt As Integer = QueryValueInt(xIP, xComunidade, xVersaoSNMP, ResourceStrings.GetString(82332774))

            ' The twelve supply rows use the same layout as the counter rows above, each with its
            ' own resource string in front of the value.
            _reportLines.Add(_deviceName & "," _
                         & _deviceSerial & "," _
                         & strData & "," _
                         & xSerial _
                         & ResourceStrings.GetString(82380239) _
                         & output_k)

            _reportLines.Add(_deviceName & "," _
                         & _deviceSerial & "," _
                         & strData & "," _
                         & xSerial _
                         & ResourceStrings.GetString(82349351) _
                         & output_c)

            _reportLines.Add(_deviceName & "," _
                         & _deviceSerial & "," _
                         & strData & "," _
                         & xSerial _
                         & ResourceStrings.GetString(82379870) _
                         & output_y)

            _reportLines.Add(_deviceName & "," _
                         & _deviceSerial & "," _
                         & strData & "," _
                         & xSerial _
                         & ResourceStrings.GetString(82395569) _
                         & output_m)

            _reportLines.Add(_deviceName & "," _
                         & _deviceSerial & "," _
                         & strData & "," _
                         & xSerial _
                         & ResourceStrings.GetString(82392937) _
                         & output_drum_k)

            _reportLines.Add(_deviceName & "," _
                         & _deviceSerial & "," _
                         & strData & "," _
                         & xSerial _
                         & ResourceStrings.GetString(82332721) _
                         & output_drum_c)

            _reportLines.Add(_deviceName & "," _
                         & _deviceSerial & "," _
                         & strData & "," _
                         & xSerial _
                         & ResourceStrings.GetString(82317326) _
                         & output_drum_y)

            _reportLines.Add(_deviceName & "," _
                         & _deviceSerial & "," _
                         & strData & "," _
                         & xSerial _
                         & ResourceStrings.GetString(82395528) _
                         & output_drum_m)

            _reportLines.Add(_deviceName & "," _
                         & _deviceSerial & "," _
                         & strData & "," _
                         & xSerial _
                         & ResourceStrings.GetString(82377512) _
                         & output_kit)

            _reportLines.Add(_deviceName & "," _
                         & _deviceSerial & "," _
                         & strData & "," _
                         & xSerial _
                         & ResourceStrings.GetString(82323044) _
                         & output_switch)

            _reportLines.Add(_deviceName & "," _
                         & _deviceSerial & "," _
                         & strData & "," _
                         & xSerial _
                         & ResourceStrings.GetString(82330087) _
                         & output_revenue)

            _reportLines.Add(_deviceName & "," _
                         & _deviceSerial & "," _
                         & strData & "," _
                         & xSerial _
                         & ResourceStrings.GetString(82330058) _
                         & output_switchExt)

            ' Errors in building the detail row or in SaveSupplyLevel are caught here and logged.
            ' Execution then continues with alert collection and the inventory step.
            Try

                Dim xOtherData As String = CallByName(CallByName(CallByName(xResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString
                Dim xOtherData2 As String = String.Empty
                Dim xOtherData3 As String = String.Empty
                Dim xStandard As String = _dh.Toner
                Dim xProd As Integer = CInt(CallByName(CallByName(CallByName(xResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                Dim xTotalToner As Integer = CInt(CallByName(CallByName(CallByName(xResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                ' The values at positions 14 and 13 are converted with CInt, divided with
                ' floating-point /, multiplied by 100 and narrowed to Integer with banker's
                ' rounding. For example, 350 and 1000 give 35, while 1 and 3 give 33.33, which
                ' becomes 33. A zero at position 13 yields infinity or NaN, and the narrowing then
                ' throws OverflowException. The handler below logs that, so neither the detail row
                ' nor SaveSupplyLevel runs.
                Dim xToner As Integer = (CInt(CallByName(CallByName(CallByName(xResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(xResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString)) * 100
                Dim xColor As String = _dh.Color_Black
                ' The detail row has eleven comma-separated fields. The second and third extra
                ' data fields are String.Empty here, and the standard and color come from _dh
                ' rather than from the printer.
                _detailLines.Add(_deviceName & "," _
                          & _deviceSerial & "," _
                          & strData & "," _
                          & xSerial & "," _
                          & xTotPages & "," _
                          & xOtherData & "," _
                          & xOtherData2 & "," _
                          & xOtherData3 & "," _
                          & xStandard & "," _
                          & xToner & "," _
                          & xColor)

                ' SaveSupplyLevel receives the compact strDate, while the detail line uses strData.
                SaveSupplyLevel(_deviceName, _
                         _deviceSerial, _
                         strDate, _
                         xProduct, _
                         xName, _
                         xSerial, _
                         xStandard, _
                         xColor, _
                         xOtherData, _
                         xTotPages, _
                         xOtherData2, _
                         xToner)

            Catch ex As Exception

                ' Import_Data tags this handler's entries, which keeps them apart from the
                ' Import_Device_Data handler below. The same resource string is written before and
                ' after the entry.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " EXCEÇÃO INESPERADA - Import_Data - '2':")
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - " & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

            ' Internal Events

            Alertas = GetDeviceAlerts(xIP, xComunidade, xVersaoSNMP)
            ' Both alert collections run outside any inner Try, so an exception other than
            ' SnmpException from either call leaves the method before the XML and inventory step.
            ' The second call also receives the serial, device names and page total read above.
            Eventos = _deviceEvents.GetDeviceAlerts(xIP, xComunidade, xVersaoSNMP, xSerial, _deviceName, _deviceSerial, xTotPages)


            Try

                ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped and only the
                ' error is logged.
                WriteXMLData(xIP, xComunidade, xVersaoSNMP, xName, xProduct, xSerial, strData)
                ' Importa configurações do equipamento

                SaveInventoryReport(_deviceName, _deviceSerial, strData, xName, xProduct, _
                                  xSerial, xProduct2, xSysName, xProductName, xHexValue1, _
                                  xHexValue2, xIP, xDescr, strDeviceType, strDeviceSubType)

            Catch ex As Exception

                ' This uses the same logging pattern as the supply handler, tagged
                ' Import_Device_Data so the two can be told apart in the log.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " EXCEÇÃO INESPERADA - Import_Device_Data - '2':")
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - " & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

        Catch ex As SnmpException

            ' An SnmpException raised anywhere in the outer Try arrives here, and the printer's IP
            ' is logged with the message. Rows already added to _reportLines stay in place.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & ResourceStrings.GetString(82326791))
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - " _
                          & xIP)
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - " _
                          & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

    End Sub

End Class
