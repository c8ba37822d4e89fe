Imports SnmpSharpNet

Partial Public Class GetData

    Private Sub PollPrinterCounters(ByVal ip As String, ByVal community As String, ByVal vtype As String, ByVal write As Boolean)

        _logger.TraceLog(ResourceStrings.GetString(82325593) & ip, ResourceStrings.GetString(82358185))

        Try

            Dim communityString As OctetString = New OctetString(community)
            Dim params As AgentParameters = New AgentParameters(communityString)
            Dim res As Object

            Dim pstrExtraValue1SDDC As String = ResourceStrings.GetString(82443000)
            Dim pstrExtraValue2SDDC As String = ResourceStrings.GetString(82439333)

            Dim pdatCurrentTimeOriginalSDDC As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim pdatCurrentTimeSDDC As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            Select Case vtype.ToUpper().Trim
                Case ResourceStrings.GetString(82414588)
                    params.Version = SnmpVersion.Ver1
                    res = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    params.Version = SnmpVersion.Ver2
                    res = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    params.Version = SnmpVersion.Ver3
                    res = New SnmpV3Packet()

            End Select

            Dim ipAddresssddc As IpAddress = New IpAddress(ip)
            Dim targetsddc As UdpTarget = New UdpTarget(ipAddresssddc, 161, 2000, 1)

            Dim pdusddc As Pdu = New Pdu(PduType.Get)

            pdusddc.VbList.Add(ResourceStrings.GetString(82412720))
            pdusddc.VbList.Add(ResourceStrings.GetString(82391976))
            pdusddc.VbList.Add(ResourceStrings.GetString(82439209))
            pdusddc.VbList.Add(ResourceStrings.GetString(82436139))
            pdusddc.VbList.Add(ResourceStrings.GetString(82368311))
            pdusddc.VbList.Add(ResourceStrings.GetString(82371372))
            pdusddc.VbList.Add(ResourceStrings.GetString(82314850))

            Try
                res = targetsddc.Request(pdusddc, params)
            Finally
                targetsddc.Close()
            End Try

            Dim pintFinalResultadoSDDC As String = res.Pdu.VbList(0).Value.ToString
            Dim pstrRawValueSDDC As String = ResourceStrings.GetString(82433432)
            Dim pstrRealValueSDDC As String = res.Pdu.VbList(1).Value.ToString
            Dim pstrModelo As String = res.Pdu.VbList(2).Value.ToString

            Dim pstrBlackConsumible As String = HexToString(res.Pdu.VbList(4).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim pstrColorConsumible As String = HexToString(res.Pdu.VbList(5).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            _logger.TraceLog(ResourceStrings.GetString(82325593) & ip, pintFinalResultadoSDDC)
            _logger.TraceLog(ResourceStrings.GetString(82325593) & ip, pstrRawValueSDDC)
            _logger.TraceLog(ResourceStrings.GetString(82325593) & ip, pstrRealValueSDDC)
            _logger.TraceLog(ResourceStrings.GetString(82325593) & ip, pstrModelo)
            _logger.TraceLog(ResourceStrings.GetString(82325593) & ip, pstrBlackConsumible)
            _logger.TraceLog(ResourceStrings.GetString(82325593) & ip, pstrColorConsumible)

            Dim pstrComponentSDDC As String = String.Empty
            Dim pstrStatusValueSDDC As String = res.Pdu.VbList(3).Value.ToString
            Select Case pstrStatusValueSDDC

                Case ResourceStrings.GetString(82437027)
                    pstrComponentSDDC = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)
                    pstrComponentSDDC = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)
                    pstrComponentSDDC = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)
                    pstrComponentSDDC = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)
                    pstrComponentSDDC = ResourceStrings.GetString(82436943)

            End Select

            _logger.TraceLog(ResourceStrings.GetString(82325561) & ip, pstrComponentSDDC)

            Try

                Dim pIntClientTotalPagesSDDC As Integer = 0
                Dim pIntClientColorSDDC As Integer = 0
                Dim pIntClientMonoSDDC As Integer = 0
                Dim pIntFaxColorSDDC As Integer = 0
                Dim pIntFaxTotalSDDC As Integer = 0
                Dim pIntJamTotalSDDC As Integer = 0
                Dim pIntTotalImpresionesSDDC As Integer = 0
                Dim pIntPrintCountSDDC As Integer = 0
                Dim pIntCopyCountSDDC As Integer = 0
                Dim pIntFaxMonoSDDC As Integer = 0

                Dim pIntOidValue1SDDC As Integer = QueryValueInt(ip, community, vtype, ResourceStrings.GetString(82439498))
                Dim pIntOidValue2SDDC As Integer = QueryValueInt(ip, community, vtype, ResourceStrings.GetString(82372784))
                Dim pIntOidValue3SDDC As Integer = QueryValueInt(ip, community, vtype, ResourceStrings.GetString(82372839))

                Dim pIntBlackScreenTotalSDDC As Integer = 0
                Dim pIntBlackScreenRestSDDC As Integer = 0
                Dim pIntBlackScreenUsedSDDC As Integer = 0
                Dim pIntDiffBlackTotalSDDC As Integer = 0
                Dim pIntDiffBlackRestSDDC As Integer = 0
                Dim pIntDiffBlackUsedSDDC As Integer = 0
                Dim pIntColorScreenRestSDDC As Integer = 0
                Dim pIntColorScreenUsedSDDC As Integer = 0
                Dim pIntColorScreenTotalSDDC As Integer = 0
                Dim pIntDiffColorTotalSDDC As Integer = 0
                Dim pIntDiffColorRestSDDC As Integer = 0
                Dim pIntDiffColorUsedSDDC As Integer = 0
                Dim pIntcolorlessTotalSDDC As Integer = 0
                Dim pIntcolorlessRestSDDC As Integer = 0
                Dim pIntcolorlessUsedSDDC As Integer = 0

                Dim pstringascii As String

                Try

                    Dim myclientsddc As New DeviceWebClient(New System.Net.Security.RemoteCertificateValidationCallback(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, ip)))
                    pstringascii = myclientsddc.DownloadString(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82375531))

                    pstringascii = pstringascii.ToString.Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82319634)).Replace(""""c, "'"c)

                    _logger.TraceLog(ResourceStrings.GetString(82329149) & ip, pstringascii)
                    _logger.TraceLog(ResourceStrings.GetString(82329149) & ip, ResourceStrings.GetString(82319628))

                    Dim parrystrng As New ArrayList
                    parrystrng.Clear()
                    parrystrng.AddRange(pstringascii.Split("|"))

                    For Each arries As Object In parrystrng

                        _logger.TraceLog(ResourceStrings.GetString(82329149) & arries, pstringascii)
                        If arries.ToString.Contains(ResourceStrings.GetString(82321349)) Then
                            Dim pstrClientRedSDDC() = arries.ToString.Replace(ResourceStrings.GetString(82321349), String.Empty).
                                             Replace(ResourceStrings.GetString(82320021), String.Empty).
                                             Replace(ResourceStrings.GetString(82438990), String.Empty).
                                             Split(".")

                            pIntClientTotalPagesSDDC = pIntClientTotalPagesSDDC + CInt(pstrClientRedSDDC(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82317928)) Then
                            Dim pstrClientRedSDDC() = arries.ToString.Replace(ResourceStrings.GetString(82317928), String.Empty).
                                             Replace(ResourceStrings.GetString(82320021), String.Empty).
                                             Replace(ResourceStrings.GetString(82438990), String.Empty).
                                             Split(".")

                            pIntClientMonoSDDC = pIntClientMonoSDDC + CInt(pstrClientRedSDDC(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82317855)) Then
                            Dim pstrClientRedSDDC() = arries.ToString.Replace(ResourceStrings.GetString(82317855), String.Empty).
                                             Replace(ResourceStrings.GetString(82320021), String.Empty).
                                             Replace(ResourceStrings.GetString(82438990), String.Empty).
                                             Split(".")

                            pIntClientColorSDDC = pIntClientColorSDDC + CInt(pstrClientRedSDDC(0).Trim)
                        End If


                        If arries.ToString.Contains(ResourceStrings.GetString(82321256)) Then
                            Dim pstrFaxSDDC() = arries.ToString.Replace(ResourceStrings.GetString(82321256), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntFaxTotalSDDC = pIntFaxTotalSDDC + CInt(pstrFaxSDDC(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82321180)) Then
                            Dim pstrFaxSDDC() = arries.ToString.Replace(ResourceStrings.GetString(82321180), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntFaxMonoSDDC = pIntFaxMonoSDDC + CInt(pstrFaxSDDC(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82317505)) Then
                            Dim pstrFaxSDDC() = arries.ToString.Replace(ResourceStrings.GetString(82317505), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntFaxColorSDDC = pIntFaxColorSDDC + CInt(pstrFaxSDDC(0).Trim)
                        End If

                        If arries.ToString.Contains(ResourceStrings.GetString(82318236)) Then
                            Dim pstrCopySDDC() = arries.ToString.Replace(ResourceStrings.GetString(82318236), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntCopyCountSDDC = pIntCopyCountSDDC + CInt(pstrCopySDDC(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82318143)) Then
                            Dim pstrCopySDDC() = arries.ToString.Replace(ResourceStrings.GetString(82318143), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntCopyCountSDDC = pIntCopyCountSDDC + CInt(pstrCopySDDC(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82318556)) Then
                            Dim pstrCopySDDC() = arries.ToString.Replace(ResourceStrings.GetString(82318556), String.Empty).
                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                 Split(".")

                            pIntCopyCountSDDC = pIntCopyCountSDDC + CInt(pstrCopySDDC(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82318458)) Then
                            Dim pstrCopySDDC() = arries.ToString.Replace(ResourceStrings.GetString(82318458), String.Empty).
                                                             Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                             Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                             Split(".")

                            pIntCopyCountSDDC = pIntCopyCountSDDC + CInt(pstrCopySDDC(0).Trim)
                        End If

                        If arries.ToString.Contains(ResourceStrings.GetString(82318361)) Then
                            Dim pstrPrintSDDC() = arries.ToString.Replace(ResourceStrings.GetString(82318361), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntPrintCountSDDC = pIntPrintCountSDDC + CInt(pstrPrintSDDC(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82318789)) Then
                            Dim pstrPrintSDDC() = arries.ToString.Replace(ResourceStrings.GetString(82318789), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntPrintCountSDDC = pIntPrintCountSDDC + CInt(pstrPrintSDDC(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82318703)) Then
                            Dim pstrPrintSDDC() = arries.ToString.Replace(ResourceStrings.GetString(82318703), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntPrintCountSDDC = pIntPrintCountSDDC + CInt(pstrPrintSDDC(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82318614)) Then
                            Dim pstrPrintSDDC() = arries.ToString.Replace(ResourceStrings.GetString(82318614), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntPrintCountSDDC = pIntPrintCountSDDC + CInt(pstrPrintSDDC(0).Trim)
                        End If

                        If arries.ToString.Contains(ResourceStrings.GetString(82320604)) Then
                            Dim pstrJamSDDC() = arries.ToString.Replace(ResourceStrings.GetString(82320604), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntJamTotalSDDC = pIntJamTotalSDDC + CInt(pstrJamSDDC(0).Trim)
                        End If

                        If arries.ToString.Contains(ResourceStrings.GetString(82319168)) Then
                            Dim pstrBlackscreenSDDC() = arries.ToString.Replace(ResourceStrings.GetString(82319168), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntBlackScreenTotalSDDC = pIntBlackScreenTotalSDDC + CInt(pstrBlackscreenSDDC(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82323695)) Then
                            Dim pstrBlackscreenSDDC() = arries.ToString.Replace(ResourceStrings.GetString(82323695), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntBlackScreenTotalSDDC = pIntBlackScreenTotalSDDC + CInt(pstrBlackscreenSDDC(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82323599)) Then
                            Dim pstrBlackscreenSDDC() = arries.ToString.Replace(ResourceStrings.GetString(82323599), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntBlackScreenTotalSDDC = pIntBlackScreenTotalSDDC + CInt(pstrBlackscreenSDDC(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82323499)) Then
                            Dim pstrBlackscreenSDDC() = arries.ToString.Replace(ResourceStrings.GetString(82323499), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntBlackScreenTotalSDDC = pIntBlackScreenTotalSDDC + CInt(pstrBlackscreenSDDC(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82323913)) Then
                            Dim pstrBlackscreenSDDC() = arries.ToString.Replace(ResourceStrings.GetString(82323913), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntBlackScreenUsedSDDC = pIntBlackScreenUsedSDDC + CInt(pstrBlackscreenSDDC(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82323829)) Then
                            Dim pstrBlackscreenSDDC() = arries.ToString.Replace(ResourceStrings.GetString(82323829), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntBlackScreenUsedSDDC = pIntBlackScreenUsedSDDC + CInt(pstrBlackscreenSDDC(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82323731)) Then
                            Dim pstrBlackscreenSDDC() = arries.ToString.Replace(ResourceStrings.GetString(82323731), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntBlackScreenUsedSDDC = pIntBlackScreenUsedSDDC + CInt(pstrBlackscreenSDDC(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82324158)) Then
                            Dim pstrBlackscreenSDDC() = arries.ToString.Replace(ResourceStrings.GetString(82324158), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntBlackScreenUsedSDDC = pIntBlackScreenUsedSDDC + CInt(pstrBlackscreenSDDC(0).Trim)
                        End If
                        pIntBlackScreenRestSDDC = pIntBlackScreenTotalSDDC - pIntBlackScreenUsedSDDC

                        If arries.ToString.Contains(ResourceStrings.GetString(82324062)) Then
                            Dim pstrColorScreen() = arries.ToString.Replace(ResourceStrings.GetString(82324062), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntColorScreenTotalSDDC = pIntColorScreenTotalSDDC + CInt(pstrColorScreen(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82324473)) Then
                            Dim pstrColorScreen() = arries.ToString.Replace(ResourceStrings.GetString(82324473), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntColorScreenTotalSDDC = pIntColorScreenTotalSDDC + CInt(pstrColorScreen(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82324389)) Then
                            Dim pstrColorScreen() = arries.ToString.Replace(ResourceStrings.GetString(82324389), String.Empty).
                                                    Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                    Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                    Split(".")

                            pIntColorScreenTotalSDDC = pIntColorScreenTotalSDDC + CInt(pstrColorScreen(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82324301)) Then
                            Dim pstrColorScreen() = arries.ToString.Replace(ResourceStrings.GetString(82324301), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntColorScreenTotalSDDC = pIntColorScreenTotalSDDC + CInt(pstrColorScreen(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82324727)) Then
                            Dim pstrColorScreen() = arries.ToString.Replace(ResourceStrings.GetString(82324727), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntColorScreenUsedSDDC = pIntColorScreenUsedSDDC + CInt(pstrColorScreen(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82324639)) Then
                            Dim pstrColorScreen() = arries.ToString.Replace(ResourceStrings.GetString(82324639), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntColorScreenUsedSDDC = pIntColorScreenUsedSDDC + CInt(pstrColorScreen(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82324537)) Then
                            Dim pstrColorScreen() = arries.ToString.Replace(ResourceStrings.GetString(82324537), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntColorScreenUsedSDDC = pIntColorScreenUsedSDDC + CInt(pstrColorScreen(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82324960)) Then
                            Dim pstrColorScreen() = arries.ToString.Replace(ResourceStrings.GetString(82324960), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntColorScreenUsedSDDC = pIntColorScreenUsedSDDC + CInt(pstrColorScreen(0).Trim)
                        End If
                        pIntColorScreenRestSDDC = pIntColorScreenTotalSDDC - pIntColorScreenUsedSDDC

                        If arries.ToString.Contains(ResourceStrings.GetString(82324876)) Then
                            Dim pstrDiffBlack() = arries.ToString.Replace(ResourceStrings.GetString(82324876), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntDiffBlackTotalSDDC = pIntDiffBlackTotalSDDC + CInt(pstrDiffBlack(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82324779)) Then
                            Dim pstrDiffBlack() = arries.ToString.Replace(ResourceStrings.GetString(82324779), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntDiffBlackTotalSDDC = pIntDiffBlackTotalSDDC + CInt(pstrDiffBlack(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82317428)) Then
                            Dim pstrDiffBlack() = arries.ToString.Replace(ResourceStrings.GetString(82317428), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntDiffBlackTotalSDDC = pIntDiffBlackTotalSDDC + CInt(pstrDiffBlack(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82325195)) Then
                            Dim pstrDiffBlack() = arries.ToString.Replace(ResourceStrings.GetString(82325195), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntDiffBlackTotalSDDC = pIntDiffBlackTotalSDDC + CInt(pstrDiffBlack(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82325097)) Then
                            Dim pstrDiffBlack() = arries.ToString.Replace(ResourceStrings.GetString(82325097), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntDiffBlackUsedSDDC = pIntDiffBlackUsedSDDC + CInt(pstrDiffBlack(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82325013)) Then
                            Dim pstrDiffBlack() = arries.ToString.Replace(ResourceStrings.GetString(82325013), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntDiffBlackUsedSDDC = pIntDiffBlackUsedSDDC + CInt(pstrDiffBlack(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82325427)) Then
                            Dim pstrDiffBlack() = arries.ToString.Replace(ResourceStrings.GetString(82325427), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntDiffBlackUsedSDDC = pIntDiffBlackUsedSDDC + CInt(pstrDiffBlack(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82325342)) Then
                            Dim pstrDiffBlack() = arries.ToString.Replace(ResourceStrings.GetString(82325342), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntDiffBlackUsedSDDC = pIntDiffBlackUsedSDDC + CInt(pstrDiffBlack(0).Trim)
                        End If
                        pIntDiffBlackRestSDDC = pIntDiffBlackTotalSDDC - pIntDiffBlackUsedSDDC

                        If arries.ToString.Contains(ResourceStrings.GetString(82321662)) Then
                            Dim pstrDiffColor() = arries.ToString.Replace(ResourceStrings.GetString(82321662), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntDiffColorTotalSDDC = pIntDiffColorTotalSDDC + CInt(pstrDiffColor(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82321566)) Then
                            Dim pstrDiffColor() = arries.ToString.Replace(ResourceStrings.GetString(82321566), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntDiffColorTotalSDDC = pIntDiffColorTotalSDDC + CInt(pstrDiffColor(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82321459)) Then
                            Dim pstrDiffColor() = arries.ToString.Replace(ResourceStrings.GetString(82321459), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntDiffColorTotalSDDC = pIntDiffColorTotalSDDC + CInt(pstrDiffColor(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82321872)) Then
                            Dim pstrDiffColor() = arries.ToString.Replace(ResourceStrings.GetString(82321872), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntDiffColorTotalSDDC = pIntDiffColorTotalSDDC + CInt(pstrDiffColor(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82321779)) Then
                            Dim pstrDiffColor() = arries.ToString.Replace(ResourceStrings.GetString(82321779), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntDiffColorUsedSDDC = pIntDiffColorUsedSDDC + CInt(pstrDiffColor(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82321680)) Then
                            Dim pstrDiffColor() = arries.ToString.Replace(ResourceStrings.GetString(82321680), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntDiffColorUsedSDDC = pIntDiffColorUsedSDDC + CInt(pstrDiffColor(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82322099)) Then
                            Dim pstrDiffColor() = arries.ToString.Replace(ResourceStrings.GetString(82322099), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntDiffColorUsedSDDC = pIntDiffColorUsedSDDC + CInt(pstrDiffColor(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82322003)) Then
                            Dim pstrDiffColor() = arries.ToString.Replace(ResourceStrings.GetString(82322003), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntDiffColorUsedSDDC = pIntDiffColorUsedSDDC + CInt(pstrDiffColor(0).Trim)
                        End If
                        pIntDiffColorRestSDDC = pIntDiffColorTotalSDDC - pIntDiffColorUsedSDDC

                        If arries.ToString.Contains(ResourceStrings.GetString(82322420)) Then
                            Dim pstrcolorless() = arries.ToString.Replace(ResourceStrings.GetString(82322420), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntcolorlessTotalSDDC = pIntcolorlessTotalSDDC + CInt(pstrcolorless(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82322312)) Then
                            Dim pstrcolorless() = arries.ToString.Replace(ResourceStrings.GetString(82322312), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntcolorlessTotalSDDC = pIntcolorlessTotalSDDC + CInt(pstrcolorless(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82322209)) Then
                            Dim pstrcolorless() = arries.ToString.Replace(ResourceStrings.GetString(82322209), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntcolorlessTotalSDDC = pIntcolorlessTotalSDDC + CInt(pstrcolorless(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82322626)) Then
                            Dim pstrcolorless() = arries.ToString.Replace(ResourceStrings.GetString(82322626), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntcolorlessTotalSDDC = pIntcolorlessTotalSDDC + CInt(pstrcolorless(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82322521)) Then
                            Dim pstrcolorless() = arries.ToString.Replace(ResourceStrings.GetString(82322521), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntcolorlessUsedSDDC = pIntcolorlessUsedSDDC + CInt(pstrcolorless(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82322938)) Then
                            Dim pstrcolorless() = arries.ToString.Replace(ResourceStrings.GetString(82322938), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntcolorlessUsedSDDC = pIntcolorlessUsedSDDC + CInt(pstrcolorless(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82322833)) Then
                            Dim pstrcolorless() = arries.ToString.Replace(ResourceStrings.GetString(82322833), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntcolorlessUsedSDDC = pIntcolorlessUsedSDDC + CInt(pstrcolorless(0).Trim)
                        End If
                        If arries.ToString.Contains(ResourceStrings.GetString(82322741)) Then
                            Dim pstrcolorless() = arries.ToString.Replace(ResourceStrings.GetString(82322741), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82320021), String.Empty).
                                                                 Replace(ResourceStrings.GetString(82438990), String.Empty).
                                                                 Split(".")

                            pIntcolorlessUsedSDDC = pIntcolorlessUsedSDDC + CInt(pstrcolorless(0).Trim)
                        End If
                        pIntcolorlessRestSDDC = pIntcolorlessTotalSDDC - pIntcolorlessUsedSDDC
                    Next

                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82329149) & ip, ex.Message)
                    Throw
                End Try

                pIntTotalImpresionesSDDC = pIntPrintCountSDDC + pIntCopyCountSDDC

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pdatCurrentTimeOriginalSDDC & ResourceStrings.GetString(82438990) & pstrBlackConsumible & ResourceStrings.GetString(82436922) & pIntClientTotalPagesSDDC)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pdatCurrentTimeOriginalSDDC & ResourceStrings.GetString(82438990) & pstrBlackConsumible & ResourceStrings.GetString(82443894) & pIntClientColorSDDC)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pdatCurrentTimeOriginalSDDC & ResourceStrings.GetString(82438990) & pstrBlackConsumible & ResourceStrings.GetString(82443870) & pIntClientMonoSDDC)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pdatCurrentTimeOriginalSDDC & ResourceStrings.GetString(82438990) & pstrBlackConsumible & ResourceStrings.GetString(82437526) & pIntFaxTotalSDDC)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pdatCurrentTimeOriginalSDDC & ResourceStrings.GetString(82438990) & pstrBlackConsumible & ResourceStrings.GetString(82437538) & pIntFaxColorSDDC)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pdatCurrentTimeOriginalSDDC & ResourceStrings.GetString(82438990) & pstrBlackConsumible & ResourceStrings.GetString(82380239) & pIntTotalImpresionesSDDC)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pdatCurrentTimeOriginalSDDC & ResourceStrings.GetString(82438990) & pstrBlackConsumible & ResourceStrings.GetString(82380196) & pIntPrintCountSDDC)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pdatCurrentTimeOriginalSDDC & ResourceStrings.GetString(82438990) & pstrBlackConsumible & ResourceStrings.GetString(82380222) & pIntCopyCountSDDC)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pdatCurrentTimeOriginalSDDC & ResourceStrings.GetString(82438990) & pstrBlackConsumible & ResourceStrings.GetString(82437485) & pIntJamTotalSDDC)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pdatCurrentTimeOriginalSDDC & ResourceStrings.GetString(82438990) & pstrBlackConsumible & ResourceStrings.GetString(82381431) & pIntOidValue1SDDC)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pdatCurrentTimeOriginalSDDC & ResourceStrings.GetString(82438990) & pstrBlackConsumible & ResourceStrings.GetString(82319590) & pIntOidValue3SDDC)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pdatCurrentTimeOriginalSDDC & ResourceStrings.GetString(82438990) & pstrBlackConsumible & ResourceStrings.GetString(82319553) & pIntOidValue2SDDC)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pdatCurrentTimeOriginalSDDC & ResourceStrings.GetString(82438990) & pstrBlackConsumible & ResourceStrings.GetString(82377512) & pIntBlackScreenTotalSDDC)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pdatCurrentTimeOriginalSDDC & ResourceStrings.GetString(82438990) & pstrBlackConsumible & ResourceStrings.GetString(82323146) & pIntBlackScreenUsedSDDC)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pdatCurrentTimeOriginalSDDC & ResourceStrings.GetString(82438990) & pstrBlackConsumible & ResourceStrings.GetString(82323127) & pIntBlackScreenRestSDDC)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pdatCurrentTimeOriginalSDDC & ResourceStrings.GetString(82438990) & pstrBlackConsumible & ResourceStrings.GetString(82379870) & pIntColorScreenTotalSDDC)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pdatCurrentTimeOriginalSDDC & ResourceStrings.GetString(82438990) & pstrBlackConsumible & ResourceStrings.GetString(82380147) & pIntColorScreenUsedSDDC)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pdatCurrentTimeOriginalSDDC & ResourceStrings.GetString(82438990) & pstrBlackConsumible & ResourceStrings.GetString(82380173) & pIntColorScreenRestSDDC)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pdatCurrentTimeOriginalSDDC & ResourceStrings.GetString(82438990) & pstrBlackConsumible & ResourceStrings.GetString(82317326) & pIntDiffBlackTotalSDDC)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pdatCurrentTimeOriginalSDDC & ResourceStrings.GetString(82438990) & pstrBlackConsumible & ResourceStrings.GetString(82323089) & pIntDiffBlackUsedSDDC)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pdatCurrentTimeOriginalSDDC & ResourceStrings.GetString(82438990) & pstrBlackConsumible & ResourceStrings.GetString(82323066) & pIntDiffBlackRestSDDC)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pdatCurrentTimeOriginalSDDC & ResourceStrings.GetString(82438990) & pstrBlackConsumible & ResourceStrings.GetString(82323044) & pIntDiffColorTotalSDDC)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pdatCurrentTimeOriginalSDDC & ResourceStrings.GetString(82438990) & pstrBlackConsumible & ResourceStrings.GetString(82323020) & pIntDiffColorUsedSDDC)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pdatCurrentTimeOriginalSDDC & ResourceStrings.GetString(82438990) & pstrBlackConsumible & ResourceStrings.GetString(82322986) & pIntDiffColorRestSDDC)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pdatCurrentTimeOriginalSDDC & ResourceStrings.GetString(82438990) & pstrBlackConsumible & ResourceStrings.GetString(82322953) & pIntcolorlessTotalSDDC)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pdatCurrentTimeOriginalSDDC & ResourceStrings.GetString(82438990) & pstrBlackConsumible & ResourceStrings.GetString(82323444) & pIntcolorlessUsedSDDC)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & pdatCurrentTimeOriginalSDDC & ResourceStrings.GetString(82438990) & pstrBlackConsumible & ResourceStrings.GetString(82323401) & pIntcolorlessRestSDDC)

                StoreTonerPercent(ip, community, vtype, pdatCurrentTimeSDDC, pIntOidValue1SDDC, pIntOidValue2SDDC, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, pintFinalResultadoSDDC, ResourceStrings.GetString(82433432), _deviceSerial, pstrBlackConsumible)
                StoreTonerPercent(ip, community, vtype, pdatCurrentTimeSDDC, pIntOidValue1SDDC, pIntOidValue2SDDC, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), ResourceStrings.GetString(82372912), _dh.Toner, _dh.Color_Cyan, pintFinalResultadoSDDC, ResourceStrings.GetString(82433432), _deviceSerial, pstrBlackConsumible)
                StoreTonerPercent(ip, community, vtype, pdatCurrentTimeSDDC, pIntOidValue1SDDC, pIntOidValue2SDDC, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), ResourceStrings.GetString(82373335), _dh.Toner, _dh.Color_Magenta, pintFinalResultadoSDDC, ResourceStrings.GetString(82433432), _deviceSerial, pstrBlackConsumible)
                StoreTonerPercent(ip, community, vtype, pdatCurrentTimeSDDC, pIntOidValue1SDDC, pIntOidValue2SDDC, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), ResourceStrings.GetString(82373226), _dh.Toner, _dh.Color_Yellow, pintFinalResultadoSDDC, ResourceStrings.GetString(82433432), _deviceSerial, pstrBlackConsumible)
                StoreTonerPercent(ip, community, vtype, pdatCurrentTimeSDDC, pIntOidValue1SDDC, pIntOidValue2SDDC, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), ResourceStrings.GetString(82319038), _dh.Drum_Photoconductor, _dh.Color_Black, pintFinalResultadoSDDC, ResourceStrings.GetString(82433432), _deviceSerial, pstrBlackConsumible)
                StoreTonerPercent(ip, community, vtype, pdatCurrentTimeSDDC, pIntOidValue1SDDC, pIntOidValue2SDDC, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), ResourceStrings.GetString(82318976), _dh.Drum_Photoconductor, _dh.Color_Cyan, pintFinalResultadoSDDC, ResourceStrings.GetString(82433432), _deviceSerial, pstrBlackConsumible)
                StoreTonerPercent(ip, community, vtype, pdatCurrentTimeSDDC, pIntOidValue1SDDC, pIntOidValue2SDDC, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), ResourceStrings.GetString(82318930), _dh.Drum_Photoconductor, _dh.Color_Magenta, pintFinalResultadoSDDC, ResourceStrings.GetString(82433432), _deviceSerial, pstrBlackConsumible)
                StoreTonerPercent(ip, community, vtype, pdatCurrentTimeSDDC, pIntOidValue1SDDC, pIntOidValue2SDDC, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), ResourceStrings.GetString(82318884), _dh.Drum_Photoconductor, _dh.Color_Yellow, pintFinalResultadoSDDC, ResourceStrings.GetString(82433432), _deviceSerial, pstrBlackConsumible)
                StoreTonerPercent(ip, community, vtype, pdatCurrentTimeSDDC, pIntOidValue1SDDC, pIntOidValue2SDDC, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), ResourceStrings.GetString(82328926), _dh.Fuser, _dh.Color_Na, pintFinalResultadoSDDC, ResourceStrings.GetString(82433432), _deviceSerial, pstrBlackConsumible)
                StoreTonerPercent(ip, community, vtype, pdatCurrentTimeSDDC, pIntOidValue1SDDC, pIntOidValue2SDDC, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), String.Empty, _dh.Image_Transfer_Kit, _dh.Color_Na, pintFinalResultadoSDDC, ResourceStrings.GetString(82433432), _deviceSerial, pstrBlackConsumible)
                StoreTonerPercent(ip, community, vtype, pdatCurrentTimeSDDC, pIntOidValue1SDDC, pIntOidValue2SDDC, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443925), String.Empty, _dh.Waste_Toner, _dh.Color_Na, pintFinalResultadoSDDC, ResourceStrings.GetString(82433432), _deviceSerial, pstrBlackConsumible)

                WriteXMLData(ip, community, vtype, pstrRawValueSDDC, pintFinalResultadoSDDC, pstrBlackConsumible, pdatCurrentTimeOriginalSDDC)

                SaveInventoryReport(_deviceName, _deviceSerial, pdatCurrentTimeOriginalSDDC, pstrRawValueSDDC, pintFinalResultadoSDDC, pstrBlackConsumible, pstrColorConsumible, pstrModelo, pstrComponentSDDC, String.Empty, String.Empty, ip, pstrRealValueSDDC, pstrExtraValue1SDDC, pstrExtraValue2SDDC)

                Eventos = _deviceEvents.GetDeviceAlerts(ip, community, vtype, pstrBlackConsumible, _deviceName, _deviceSerial, pIntClientTotalPagesSDDC)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82328955) & ip, ResourceStrings.GetString(82371497) & ex.Message)
            End Try

        Catch ex As SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82329149) & ip, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82329149) & ip, ex.Message)
        End Try

    End Sub
End Class
