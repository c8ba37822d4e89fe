Imports System.Net

Partial Public Class GetData


    Private Sub PollPrinter4(ByVal pIP As String, ByVal pComm As String, ByVal pSnmp As String, ByVal pFullScan As Boolean)
        _logger.TraceLog(ResourceStrings.GetString(82319213) & pIP, ResourceStrings.GetString(82358185))
        Try
            Dim result As Object
            Dim result2 As String
            Dim result3 As String

            Dim hex_result5 As String

            Dim snmpData As New SnmpSharpNet.OctetString(pComm)
            Dim aparam As New SnmpSharpNet.AgentParameters(snmpData)

            Dim resultcounters As String = ResourceStrings.GetString(82443000)
            Dim resultstatus As String = ResourceStrings.GetString(82437233)

            Dim myDate As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim myCurrDateTime As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            Select Case pSnmp.ToUpper.Trim
                Case ResourceStrings.GetString(82414588) 'v1
                    aparam.Version = SnmpSharpNet.SnmpVersion.Ver1
                    result = New SnmpSharpNet.SnmpV1Packet
                Case ResourceStrings.GetString(82414568) 'v2
                    aparam.Version = SnmpSharpNet.SnmpVersion.Ver2
                    result = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564) 'v3
                    aparam.Version = SnmpSharpNet.SnmpVersion.Ver3
                    result = New SnmpSharpNet.SnmpV3Packet
            End Select

            ' Construct target  
            Dim Target As New SnmpSharpNet.UdpTarget(CType(New SnmpSharpNet.IpAddress(pIP), System.Net.IPAddress), 161, 2000, 1)
            Dim snmpv1Data As New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            snmpv1Data.VbList.Add(ResourceStrings.GetString(82412720))
            snmpv1Data.VbList.Add(ResourceStrings.GetString(82391976))
            snmpv1Data.VbList.Add(ResourceStrings.GetString(82439209))
            snmpv1Data.VbList.Add(ResourceStrings.GetString(82436139))
            snmpv1Data.VbList.Add(ResourceStrings.GetString(82368311))
            snmpv1Data.VbList.Add(ResourceStrings.GetString(82371372))
            snmpv1Data.VbList.Add(ResourceStrings.GetString(82314850))

            Try
                result = Target.Request(snmpv1Data, aparam)
            Finally
                Target.Close()
            End Try

            result2 = result.VbList.Item(0).Value.ToString
            result3 = ResourceStrings.GetString(82433432)
            Dim result4 As String = result.VbList.Item(1).Value.ToString
            Dim result5 As String = result.VbList.Item(2).Value.ToString
            Dim serialNo As String = HexToString(result.VbList.Item(4).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            hex_result5 = HexToString(result.VbList.Item(5).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            _logger.TraceLog(ResourceStrings.GetString(82319213) & pIP, result2)
            _logger.TraceLog(ResourceStrings.GetString(82319213) & pIP, result3)
            _logger.TraceLog(ResourceStrings.GetString(82319213) & pIP, result4)
            _logger.TraceLog(ResourceStrings.GetString(82319213) & pIP, result5)
            _logger.TraceLog(ResourceStrings.GetString(82319213) & pIP, serialNo)
            _logger.TraceLog(ResourceStrings.GetString(82319213) & pIP, hex_result5)

            Dim hex_result4 As String = String.Empty

            Select Case result.VbList.Item(3).Value.ToString
                Case ResourceStrings.GetString(82437027)
                    hex_result4 = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    hex_result4 = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    hex_result4 = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    hex_result4 = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    hex_result4 = ResourceStrings.GetString(82436943)
            End Select

            _logger.TraceLog(ResourceStrings.GetString(82319213) & pIP, hex_result4)

            'counters
            Try
                Dim pgsPrinter_BW As Integer = 0
                Dim pgsPrinter_Monochrome As Integer = 0
                Dim pgsPrinter_Color As Integer = 0
                Dim pgsPrinter_Copier As Integer = 0
                Dim pgsPrinter_Scanner As Integer = 0
                Dim pgsPrinter_Total As Integer = 0
                Dim Monochrome_Count As Integer = 0
                Dim Monochrome_Small_Output As Integer = 0
                Dim Monochrome_Large_Output As Integer = 0
                Dim pgsPrinter_FAX As Integer = 0

                Dim snmpCounter1 As Integer = QueryValueInt(pIP, pComm, pSnmp, ResourceStrings.GetString(82439498))
                Dim snmpCounter2 As Integer = QueryValueInt(pIP, pComm, pSnmp, ResourceStrings.GetString(82372784))
                Dim snmpCounter3 As Integer = QueryValueInt(pIP, pComm, pSnmp, ResourceStrings.GetString(82372839))

                Dim Color_Large_Output As Integer = 0
                Dim Color_Net_Output As Integer = 0
                Dim Color_Small_Output As Integer = 0

                Dim pgsMonochrome_Source_Single_Large_Pages As Integer = 0
                Dim Monochrome_Source_Single_Pages As Integer = 0
                Dim pgsMonochrome_Source_Single_Small_Pages As Integer = 0

                Dim pgsMonochrome_TX_Single_Pages As Integer = 0
                Dim pgsMonochrome_TX_Single_Small_Pages As Integer = 0
                Dim pgsMonochrome_TX_Single_Large_Pages As Integer = 0

                Dim pgsColor_TX_Single_Large_Pages As Integer = 0
                Dim Color_TX_Single_Pages As Integer = 0
                Dim pgsColor_TX_Single_Small_Pages As Integer = 0

                Dim pgsColor_Source_Single_Large_Pages As Integer = 0
                Dim Color_Source_Single_Pages As Integer = 0
                Dim pgsColor_Source_Single_Small_Pages As Integer = 0

                Try
                    Dim previousCallback As System.Net.Security.RemoteCertificateValidationCallback = System.Net.ServicePointManager.ServerCertificateValidationCallback
                    Dim wc As New DeviceWebClient(
                        Function(sender, certificate, chain, sslPolicyErrors)
                            If sslPolicyErrors = System.Net.Security.SslPolicyErrors.None OrElse IsPrinterHost(sender, pIP) Then
                                Return True
                            End If
                            If previousCallback IsNot Nothing Then
                                Return previousCallback(sender, certificate, chain, sslPolicyErrors)
                            End If
                            Return False
                        End Function)

                    Dim pageCount As String
                    pageCount = wc.DownloadString(ResourceStrings.GetString(82381403) & pIP & ResourceStrings.GetString(82375531))
                    pageCount = pageCount.ToString.Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82319634)).Replace(""""c, "'"c)

                    _logger.TraceLog(ResourceStrings.GetString(82319213) & pIP, pageCount)
                    _logger.TraceLog(ResourceStrings.GetString(82319213) & pIP, ResourceStrings.GetString(82319628))

                    Dim pageCountArray2 As New ArrayList
                    pageCountArray2.Clear()

                    pageCountArray2.AddRange(pageCount.Split("|"c))

                    For Each counters As Object In pageCountArray2

                        _logger.TraceLog(ResourceStrings.GetString(82319213) & counters, pageCount)

                        If counters.ToString.Contains(ResourceStrings.GetString(82321349)) = True Then
                            Dim pgsPrinter_BWArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82321349), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            pgsPrinter_BW += CInt(pgsPrinter_BWArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82317928)) = True Then
                            Dim pgsPrinter_ColorArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82317928), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            pgsPrinter_Color += CInt(pgsPrinter_ColorArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82317855)) = True Then
                            Dim pgsPrinterArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82317855), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            pgsPrinter_Monochrome += CInt(pgsPrinterArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82321256)) = True Then
                            Dim pgsPrinter_ScannerArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82321256), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsPrinter_Scanner += CInt(pgsPrinter_ScannerArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82321180)) = True Then
                            Dim pgsPrinter_FaxArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82321180), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsPrinter_FAX += CInt(pgsPrinter_FaxArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82317505)) = True Then
                            Dim pgsPrinter_CopierArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82317505), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsPrinter_Copier += CInt(pgsPrinter_CopierArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82318236)) = True Then
                            Dim Monochrome_Large_OutputArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82318236), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            Monochrome_Large_Output += CInt(Monochrome_Large_OutputArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82318143)) = True Then
                            Dim Monochrome_Large_OutputArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82318143), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            Monochrome_Large_Output += CInt(Monochrome_Large_OutputArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82318556)) = True Then
                            Dim Monochrome_Large_OutputArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82318556), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            Monochrome_Large_Output += CInt(Monochrome_Large_OutputArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82318458)) = True Then
                            Dim Monochrome_Large_OutputArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82318458), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Monochrome_Large_Output += CInt(Monochrome_Large_OutputArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82318361)) = True Then
                            Dim Monochrome_Small_OutputArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82318361), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            Monochrome_Small_Output += CInt(Monochrome_Small_OutputArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82318789)) = True Then
                            Dim Monochrome_Small_OutputArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82318789), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            Monochrome_Small_Output += CInt(Monochrome_Small_OutputArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82318703)) = True Then
                            Dim Monochrome_Small_OutputArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82318703), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            Monochrome_Small_Output += CInt(Monochrome_Small_OutputArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82318614)) = True Then
                            Dim Monochrome_Small_OutputArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82318614), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Monochrome_Small_Output += CInt(Monochrome_Small_OutputArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82320604)) = True Then
                            Dim pgsPrinter_TotalArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82320604), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsPrinter_Total += CInt(pgsPrinter_TotalArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82319168)) = True Then
                            Dim Color_Large_OutputArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82319168), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            Color_Large_Output += CInt(Color_Large_OutputArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82323695)) = True Then
                            Dim Color_Large_OutputArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82323695), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            Color_Large_Output += CInt(Color_Large_OutputArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82323599)) = True Then
                            Dim Color_Large_OutputArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82323599), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            Color_Large_Output += CInt(Color_Large_OutputArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82323499)) = True Then
                            Dim Color_Large_OutputArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82323499), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Color_Large_Output += CInt(Color_Large_OutputArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82323913)) = True Then
                            Dim Color_Small_OutputArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82323913), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            Color_Small_Output += CInt(Color_Small_OutputArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82323829)) = True Then
                            Dim Color_Small_OutputArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82323829), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            Color_Small_Output += CInt(Color_Small_OutputArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82323731)) = True Then
                            Dim Color_Small_OutputArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82323731), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            Color_Small_Output += CInt(Color_Small_OutputArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82324158)) = True Then
                            Dim Color_Small_OutputArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82324158), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            Color_Small_Output += CInt(Color_Small_OutputArray0(0).Trim)
                        End If

                        Color_Net_Output = CInt(Color_Large_Output) - CInt(Color_Small_Output)

                        If counters.ToString.Contains(ResourceStrings.GetString(82324062)) = True Then
                            Dim pgsMonochrome_TX_Single_LargePagesArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82324062), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsMonochrome_TX_Single_Large_Pages += CInt(pgsMonochrome_TX_Single_LargePagesArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82324473)) = True Then
                            Dim pgsMonochrome_TX_Single_LargePagesArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82324473), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsMonochrome_TX_Single_Large_Pages += CInt(pgsMonochrome_TX_Single_LargePagesArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82324389)) = True Then
                            Dim pgsMonochrome_TX_Single_LargePagesArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82324389), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsMonochrome_TX_Single_Large_Pages += CInt(pgsMonochrome_TX_Single_LargePagesArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82324301)) = True Then
                            Dim pgsMonochrome_TX_Single_LargePagesArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82324301), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsMonochrome_TX_Single_Large_Pages += CInt(pgsMonochrome_TX_Single_LargePagesArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82324727)) = True Then
                            Dim pgsMonochrome_TX_Single_SmallPagesArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82324727), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsMonochrome_TX_Single_Small_Pages += CInt(pgsMonochrome_TX_Single_SmallPagesArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82324639)) = True Then
                            Dim pgsMonochrome_TX_Single_SmallPagesArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82324639), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsMonochrome_TX_Single_Small_Pages += CInt(pgsMonochrome_TX_Single_SmallPagesArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82324537)) = True Then
                            Dim pgsMonochrome_TX_Single_SmallPagesArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82324537), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsMonochrome_TX_Single_Small_Pages += CInt(pgsMonochrome_TX_Single_SmallPagesArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82324960)) = True Then
                            Dim pgsMonochrome_TX_Single_SmallPagesArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82324960), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsMonochrome_TX_Single_Small_Pages += CInt(pgsMonochrome_TX_Single_SmallPagesArray0(0).Trim)
                        End If

                        pgsMonochrome_TX_Single_Pages = CInt(pgsMonochrome_TX_Single_Large_Pages) - CInt(pgsMonochrome_TX_Single_Small_Pages)

                        If counters.ToString.Contains(ResourceStrings.GetString(82324876)) = True Then
                            Dim pgsMono_Src_Single_Large_Pages_Array0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82324876), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsMonochrome_Source_Single_Large_Pages += CInt(pgsMono_Src_Single_Large_Pages_Array0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82324779)) = True Then
                            Dim pgsMono_Src_Single_Large_Pages_Array0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82324779), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsMonochrome_Source_Single_Large_Pages += CInt(pgsMono_Src_Single_Large_Pages_Array0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82317428)) = True Then
                            Dim pgsMono_Src_Single_Large_Pages_Array0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82317428), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsMonochrome_Source_Single_Large_Pages += CInt(pgsMono_Src_Single_Large_Pages_Array0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82325195)) = True Then
                            Dim pgsMono_Src_Single_Large_Pages_Array0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82325195), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsMonochrome_Source_Single_Large_Pages += CInt(pgsMono_Src_Single_Large_Pages_Array0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82325097)) = True Then
                            Dim pgsMono_Src_Single_Small_Pages_Array0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82325097), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsMonochrome_Source_Single_Small_Pages += CInt(pgsMono_Src_Single_Small_Pages_Array0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82325013)) = True Then
                            Dim pgsMono_Src_Single_Small_Pages_Array0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82325013), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsMonochrome_Source_Single_Small_Pages += CInt(pgsMono_Src_Single_Small_Pages_Array0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82325427)) = True Then
                            Dim pgsMono_Src_Single_Small_Pages_Array0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82325427), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsMonochrome_Source_Single_Small_Pages += CInt(pgsMono_Src_Single_Small_Pages_Array0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82325342)) = True Then
                            Dim pgsMono_Src_Single_Small_Pages_Array0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82325342), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsMonochrome_Source_Single_Small_Pages += CInt(pgsMono_Src_Single_Small_Pages_Array0(0).Trim)
                        End If

                        Monochrome_Source_Single_Pages = CInt(pgsMonochrome_Source_Single_Large_Pages) - CInt(pgsMonochrome_Source_Single_Small_Pages)

                        If counters.ToString.Contains(ResourceStrings.GetString(82321662)) = True Then
                            Dim pgsColor_TX_Single_LargePagesArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82321662), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsColor_TX_Single_Large_Pages += CInt(pgsColor_TX_Single_LargePagesArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82321566)) = True Then
                            Dim pgsColor_TX_Single_LargePagesArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82321566), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsColor_TX_Single_Large_Pages += CInt(pgsColor_TX_Single_LargePagesArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82321459)) = True Then
                            Dim pgsColor_TX_Single_LargePagesArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82321459), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsColor_TX_Single_Large_Pages += CInt(pgsColor_TX_Single_LargePagesArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82321872)) = True Then
                            Dim pgsColor_TX_Single_LargePagesArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82321872), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsColor_TX_Single_Large_Pages += CInt(pgsColor_TX_Single_LargePagesArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82321779)) = True Then
                            Dim pgsColor_TX_Single_SmallPagesArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82321779), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsColor_TX_Single_Small_Pages += CInt(pgsColor_TX_Single_SmallPagesArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82321680)) = True Then
                            Dim pgsColor_TX_Single_SmallPagesArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82321680), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsColor_TX_Single_Small_Pages += CInt(pgsColor_TX_Single_SmallPagesArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82322099)) = True Then
                            Dim pgsColor_TX_Single_SmallPagesArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82322099), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsColor_TX_Single_Small_Pages += CInt(pgsColor_TX_Single_SmallPagesArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82322003)) = True Then
                            Dim pgsColor_TX_Single_SmallPagesArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82322003), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsColor_TX_Single_Small_Pages += CInt(pgsColor_TX_Single_SmallPagesArray0(0).Trim)
                        End If

                        Color_TX_Single_Pages = CInt(pgsColor_TX_Single_Large_Pages) - CInt(pgsColor_TX_Single_Small_Pages)

                        If counters.ToString.Contains(ResourceStrings.GetString(82322420)) = True Then
                            Dim pgsColor_Source_Single_GrndLargePagesArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82322420), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsColor_Source_Single_Large_Pages += CInt(pgsColor_Source_Single_GrndLargePagesArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82322312)) = True Then
                            Dim pgsColor_Source_Single_GrndLargePagesArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82322312), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsColor_Source_Single_Large_Pages += CInt(pgsColor_Source_Single_GrndLargePagesArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82322209)) = True Then
                            Dim pgsColor_Source_Single_GrndLargePagesArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82322209), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsColor_Source_Single_Large_Pages += CInt(pgsColor_Source_Single_GrndLargePagesArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82322626)) = True Then
                            Dim pgsColor_Source_Single_GrndLargePagesArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82322626), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsColor_Source_Single_Large_Pages += CInt(pgsColor_Source_Single_GrndLargePagesArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82322521)) = True Then
                            Dim pgsColor_Source_Single_GrndSmallPagesArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82322521), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsColor_Source_Single_Small_Pages += CInt(pgsColor_Source_Single_GrndSmallPagesArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82322938)) = True Then
                            Dim pgsColor_Source_Single_GrndSmallPagesArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82322938), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsColor_Source_Single_Small_Pages += CInt(pgsColor_Source_Single_GrndSmallPagesArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82322833)) = True Then
                            Dim pgsColor_Source_Single_GrndSmallPagesArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82322833), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsColor_Source_Single_Small_Pages += CInt(pgsColor_Source_Single_GrndSmallPagesArray0(0).Trim)
                        End If

                        If counters.ToString.Contains(ResourceStrings.GetString(82322741)) = True Then
                            Dim pgsColor_Source_Single_GrndSmallPagesArray0 As String() = counters.ToString.Replace(ResourceStrings.GetString(82322741), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)

                            pgsColor_Source_Single_Small_Pages += CInt(pgsColor_Source_Single_GrndSmallPagesArray0(0).Trim)
                        End If

                        Color_Source_Single_Pages = CInt(pgsColor_Source_Single_Large_Pages) - CInt(pgsColor_Source_Single_Small_Pages)
                    Next
                Catch exCount As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82319213) & pIP, exCount.Message)
                End Try

                Monochrome_Count = Monochrome_Small_Output + Monochrome_Large_Output
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & serialNo & ResourceStrings.GetString(82436922) & CStr(pgsPrinter_BW))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & serialNo & ResourceStrings.GetString(82443894) & CStr(pgsPrinter_Monochrome))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & serialNo & ResourceStrings.GetString(82443870) & CStr(pgsPrinter_Color))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & serialNo & ResourceStrings.GetString(82437526) & CStr(pgsPrinter_Scanner))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & serialNo & ResourceStrings.GetString(82437538) & CStr(pgsPrinter_Copier))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & serialNo & ResourceStrings.GetString(82380239) & CStr(Monochrome_Count))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & serialNo & ResourceStrings.GetString(82380196) & CStr(Monochrome_Small_Output))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & serialNo & ResourceStrings.GetString(82380222) & CStr(Monochrome_Large_Output))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & serialNo & ResourceStrings.GetString(82437485) & CStr(pgsPrinter_Total))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & serialNo & ResourceStrings.GetString(82381431) & CStr(snmpCounter1))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & serialNo & ResourceStrings.GetString(82319590) & CStr(snmpCounter3))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & serialNo & ResourceStrings.GetString(82319553) & CStr(snmpCounter2))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & serialNo & ResourceStrings.GetString(82377512) & CStr(Color_Large_Output))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & serialNo & ResourceStrings.GetString(82323146) & CStr(Color_Small_Output))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & serialNo & ResourceStrings.GetString(82323127) & CStr(Color_Net_Output))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & serialNo & ResourceStrings.GetString(82379870) & CStr(pgsMonochrome_TX_Single_Large_Pages))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & serialNo & ResourceStrings.GetString(82380147) & CStr(pgsMonochrome_TX_Single_Small_Pages))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & serialNo & ResourceStrings.GetString(82380173) & CStr(pgsMonochrome_TX_Single_Pages))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & serialNo & ResourceStrings.GetString(82317326) & CStr(pgsMonochrome_Source_Single_Large_Pages))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & serialNo & ResourceStrings.GetString(82323089) & CStr(pgsMonochrome_Source_Single_Small_Pages))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & serialNo & ResourceStrings.GetString(82323066) & CStr(Monochrome_Source_Single_Pages))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & serialNo & ResourceStrings.GetString(82323044) & CStr(pgsColor_TX_Single_Large_Pages))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & serialNo & ResourceStrings.GetString(82323020) & CStr(pgsColor_TX_Single_Small_Pages))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & serialNo & ResourceStrings.GetString(82322986) & CStr(Color_TX_Single_Pages))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & serialNo & ResourceStrings.GetString(82322953) & CStr(pgsColor_Source_Single_Large_Pages))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & serialNo & ResourceStrings.GetString(82323444) & CStr(pgsColor_Source_Single_Small_Pages))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDate & ResourceStrings.GetString(82438990) & serialNo & ResourceStrings.GetString(82323401) & CStr(Color_Source_Single_Pages))

                StoreTonerPercent(pIP, pComm, pSnmp, myCurrDateTime, snmpCounter1, snmpCounter2, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, result2, ResourceStrings.GetString(82433432), _deviceSerial, serialNo)
                StoreTonerPercent(pIP, pComm, pSnmp, myCurrDateTime, snmpCounter1, snmpCounter2, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), ResourceStrings.GetString(82372912), _dh.Toner, _dh.Color_Cyan, result2, ResourceStrings.GetString(82433432), _deviceSerial, serialNo)
                StoreTonerPercent(pIP, pComm, pSnmp, myCurrDateTime, snmpCounter1, snmpCounter2, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), ResourceStrings.GetString(82373335), _dh.Toner, _dh.Color_Magenta, result2, ResourceStrings.GetString(82433432), _deviceSerial, serialNo)
                StoreTonerPercent(pIP, pComm, pSnmp, myCurrDateTime, snmpCounter1, snmpCounter2, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), ResourceStrings.GetString(82373226), _dh.Toner, _dh.Color_Yellow, result2, ResourceStrings.GetString(82433432), _deviceSerial, serialNo)
                StoreTonerPercent(pIP, pComm, pSnmp, myCurrDateTime, snmpCounter1, snmpCounter2, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), ResourceStrings.GetString(82319038), _dh.Drum_Photoconductor, _dh.Color_Black, result2, ResourceStrings.GetString(82433432), _deviceSerial, serialNo)
                StoreTonerPercent(pIP, pComm, pSnmp, myCurrDateTime, snmpCounter1, snmpCounter2, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), ResourceStrings.GetString(82318976), _dh.Drum_Photoconductor, _dh.Color_Cyan, result2, ResourceStrings.GetString(82433432), _deviceSerial, serialNo)
                StoreTonerPercent(pIP, pComm, pSnmp, myCurrDateTime, snmpCounter1, snmpCounter2, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), ResourceStrings.GetString(82318930), _dh.Drum_Photoconductor, _dh.Color_Magenta, result2, ResourceStrings.GetString(82433432), _deviceSerial, serialNo)
                StoreTonerPercent(pIP, pComm, pSnmp, myCurrDateTime, snmpCounter1, snmpCounter2, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), ResourceStrings.GetString(82318884), _dh.Drum_Photoconductor, _dh.Color_Yellow, result2, ResourceStrings.GetString(82433432), _deviceSerial, serialNo)
                StoreTonerPercent(pIP, pComm, pSnmp, myCurrDateTime, snmpCounter1, snmpCounter2, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), String.Empty, _dh.Developer, _dh.Color_Black, result2, ResourceStrings.GetString(82433432), _deviceSerial, serialNo)
                StoreTonerPercent(pIP, pComm, pSnmp, myCurrDateTime, snmpCounter1, snmpCounter2, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), String.Empty, _dh.Developer, _dh.Color_Cyan, result2, ResourceStrings.GetString(82433432), _deviceSerial, serialNo)
                StoreTonerPercent(pIP, pComm, pSnmp, myCurrDateTime, snmpCounter1, snmpCounter2, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), String.Empty, _dh.Developer, _dh.Color_Magenta, result2, ResourceStrings.GetString(82433432), _deviceSerial, serialNo)
                StoreTonerPercent(pIP, pComm, pSnmp, myCurrDateTime, snmpCounter1, snmpCounter2, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), String.Empty, _dh.Developer, _dh.Color_Yellow, result2, ResourceStrings.GetString(82433432), _deviceSerial, serialNo)
                StoreTonerPercent(pIP, pComm, pSnmp, myCurrDateTime, pgsPrinter_BW, 0, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), String.Empty, _dh.Belt, _dh.Color_Na, result2, ResourceStrings.GetString(82433432), _deviceSerial, serialNo)
                StoreTonerPercent(pIP, pComm, pSnmp, myCurrDateTime, pgsPrinter_BW, 0, ResourceStrings.GetString(82410370), ResourceStrings.GetString(82410343), ResourceStrings.GetString(82410296), String.Empty, _dh.Fuser, _dh.Color_Na, result2, ResourceStrings.GetString(82433432), _deviceSerial, serialNo)

                WriteXMLData(pIP, pComm, pSnmp, result3, result2, serialNo, myDate)

                SaveInventoryReport(_deviceName, _deviceSerial, myDate, result3, result2, serialNo, hex_result5, result5, hex_result4, String.Empty, String.Empty, pIP, result4, resultcounters, resultstatus)
            Catch ex2 As Exception
                _logger.TraceLog(ResourceStrings.GetString(82319213) & pIP, ResourceStrings.GetString(82371497) & ex2.Message)
            End Try
        Catch snmpEx As SnmpSharpNet.SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82319213) & pIP, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82319213) & pIP, snmpEx.Message)
        End Try
    End Sub

    Private Shared Function IsPrinterHost(ByVal sender As Object, ByVal pIP As String) As Boolean
        Dim request As HttpWebRequest = TryCast(sender, HttpWebRequest)
        If request Is Nothing OrElse request.Address Is Nothing OrElse pIP Is Nothing Then
            Return False
        End If
        Return String.Equals(request.Address.Host.Trim("["c, "]"c), pIP.Trim.Trim("["c, "]"c), StringComparison.OrdinalIgnoreCase)
    End Function

End Class
