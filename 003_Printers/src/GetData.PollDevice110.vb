Imports SnmpSharpNet

Partial Public Class GetData

#Region "Variables"
#End Region

#Region "Methods"

    ''' <summary>
    ''' Polls one device with a single SNMP GET, builds five report lines and up to three supply
    ''' detail lines, then gathers alerts and events and saves XML and asset data. Only
    ''' SnmpException is caught at this level, so a conversion or index error outside the inner Try
    ''' blocks leaves the method to the caller.
    ''' </summary>
    Private Sub PollDevice110(ByVal deviceIp As String, ByVal community As String, ByVal version As String, ByVal checkIp As Boolean)

        Try

            _logger.TraceLog(ResourceStrings.GetString(82360990), ResourceStrings.GetString(82379739))

            Dim pdu As SnmpSharpNet.Pdu
            Dim agentAddress As SnmpSharpNet.IpAddress
            Dim target As SnmpSharpNet.UdpTarget
            Dim communityString As SnmpSharpNet.OctetString
            Dim agentParams As SnmpSharpNet.AgentParameters
            Dim assetValue1 As String
            Dim assetValue2 As String
            Dim traceSource As String
            Dim reportCode As String

            Dim packet As Object

            communityString = New SnmpSharpNet.OctetString(community)
            agentParams = New SnmpSharpNet.AgentParameters(communityString)

            assetValue1 = ResourceStrings.GetString(82439336)
            assetValue2 = ResourceStrings.GetString(82437233)

            ' Both stamps are taken once so every report line shares one reading time and every
            ' detail line shares one detail time.
            Dim readingTime As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim detailTime As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Cleared per poll so lines from an earlier device never mix into this one.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Matching ignores case and surrounding spaces.
            Select Case version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet
            End Select

            agentAddress = New SnmpSharpNet.IpAddress(deviceIp)
            ' Port 161, 2000 ms timeout and one retry.
            target = New SnmpSharpNet.UdpTarget(agentAddress, 161, 2000, 1)
            pdu = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            ' The order of these adds fixes the zero-based indexes read below: index 0 is this OID
            ' and index 22 is the last. Inserting or moving a line shifts every index after it.
            pdu.VbList.Add(ResourceStrings.GetString(82365051))
            pdu.VbList.Add(ResourceStrings.GetString(82392063))
            pdu.VbList.Add(ResourceStrings.GetString(82392030))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82397990))
            pdu.VbList.Add(ResourceStrings.GetString(82398015))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82401073))
            pdu.VbList.Add(ResourceStrings.GetString(82365557))
            pdu.VbList.Add(ResourceStrings.GetString(82366089))
            pdu.VbList.Add(ResourceStrings.GetString(82366251))
            pdu.VbList.Add(ResourceStrings.GetString(82442369))
            pdu.VbList.Add(ResourceStrings.GetString(82442339))
            pdu.VbList.Add(ResourceStrings.GetString(82442309))
            pdu.VbList.Add(ResourceStrings.GetString(82442826))
            pdu.VbList.Add(ResourceStrings.GetString(82442754))
            pdu.VbList.Add(ResourceStrings.GetString(82443236))
            pdu.VbList.Add(ResourceStrings.GetString(82443206))
            pdu.VbList.Add(ResourceStrings.GetString(82443134))
            pdu.VbList.Add(ResourceStrings.GetString(82443088))
            pdu.VbList.Add(ResourceStrings.GetString(82365965))
            pdu.VbList.Add(ResourceStrings.GetString(82366386))
            ' The packet built in the Select Case is replaced by the response object.
            Try
                packet = target.Request(pdu, agentParams)
            Finally
                target.Close()
            End Try

            _logger.TraceLog(ResourceStrings.GetString(82360990), ResourceStrings.GetString(82379712))

            reportCode = ResourceStrings.GetString(82364652)
            traceSource = ResourceStrings.GetString(82360990)

            ' Late-bound CallByName reads the same property chain from the response whatever the
            ' SNMP version. The numeric argument is the position in the list above.
            Dim item1Text As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim item3Text As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim item4Text As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim item5Text As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim item6Text As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' The text is split on ";". It must contain one, or reading element 1 on the next line
            ' throws outside any inner Try. For "a;b,c" the values become {"b", "c"}, and element
            ' 0 is later passed to SaveInventoryReport.
            Dim item8Parts() As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString.Split(";"c)
            Dim item8Values() As String = item8Parts(1).Split(","c)

            _logger.TraceLog(ResourceStrings.GetString(82360990), ResourceStrings.GetString(82379703))

            ' CInt throws for non-numeric text. It also throws on a counter above Integer.MaxValue
            ' (2147483647).
            Dim counter9 As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim counter21 As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 21), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim counter22 As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 22), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim counter10 As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim counter11 As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            _logger.TraceLog(ResourceStrings.GetString(82360990), ResourceStrings.GetString(82379679))

            Dim statusText As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' The five lines share name, serial, reading time and item 1 text and differ only in
            ' label and counter. counter9 is also the counter used in the detail lines and events.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & item1Text & ResourceStrings.GetString(82436922) & counter9)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & item1Text & ResourceStrings.GetString(82437538) & counter21)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & item1Text & ResourceStrings.GetString(82437526) & counter22)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & item1Text & ResourceStrings.GetString(82380239) & counter10)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingTime & ResourceStrings.GetString(82438990) & item1Text & ResourceStrings.GetString(82437485) & counter11)

            _logger.TraceLog(ResourceStrings.GetString(82360990), ResourceStrings.GetString(82379655))

            Try

                ' These are declared outside the three supply blocks so each block's catch can log
                ' the values it reached.
                Dim supplyName As String = String.Empty
                ' Always empty. It still fills its own field in every detail line.
                Dim supplyExtra As String = String.Empty
                Dim supplyInfo As String = String.Empty
                Dim supplyType As String = String.Empty
                Dim supplyColor As String = String.Empty
                Dim supplyLevel As Integer = 0

                Dim serialText As String = _deviceSerial
                Dim itemName As String = item1Text
                Dim category As String = ResourceStrings.GetString(82364652)

                ' Each supply has its own Try. A missing value, non-numeric text or zero maximum
                ' skips only that supply's detail line and SaveSupplyLevel call, logs three trace
                ' lines, and the next supply still runs.
                Try
                    ' Commas in the text become spaces, then ";" splits the name from the extra
                    ' info.
                    Dim parts1 As String() = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(",", " ").Split(";"c)
                    supplyName = parts1(0)

                    supplyExtra = String.Empty
                    ' Text without ";" splits into one element. Info then becomes empty instead of
                    ' failing the whole supply.
                    Try
                        supplyInfo = parts1(1)
                    Catch
                        supplyInfo = String.Empty
                    End Try
                    supplyType = _dh.Toner
                    supplyColor = _dh.Color_Black
                    ' Level is current (index 14) over maximum (index 13) times 100. "/" divides
                    ' as Double, so 3000 over 12000 gives 25. CInt rounds half to even, so 12.5
                    ' becomes 12. A zero maximum gives Infinity or NaN, CInt throws, and this
                    ' block's catch handles it.
                    supplyLevel = CInt(CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)

                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & serialText & ResourceStrings.GetString(82438990) & detailTime & ResourceStrings.GetString(82438990) & itemName & ResourceStrings.GetString(82438990) & counter9 & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyInfo & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)

                    SaveSupplyLevel(_deviceName, serialText, detailTime, traceSource, category, itemName, supplyType, supplyColor, supplyName, counter9, supplyInfo, supplyLevel)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & traceSource & ResourceStrings.GetString(82413855) & itemName, ResourceStrings.GetString(82438937) & supplyName & ResourceStrings.GetString(82414465) & supplyColor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & traceSource & ResourceStrings.GetString(82413855) & itemName, ResourceStrings.GetString(82439418) & traceSource & ResourceStrings.GetString(82414465) & itemName)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & traceSource & ResourceStrings.GetString(82413855) & itemName, ex.Message)
                End Try

                Try
                    ' Same layout as the first supply, read from indexes 15 to 17.
                    Dim parts2 As String() = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(",", " ").Split(";"c)
                    supplyName = parts2(0)

                    supplyExtra = String.Empty
                    Try
                        supplyInfo = parts2(1)
                    Catch
                        supplyInfo = String.Empty
                    End Try
                    supplyType = _dh.Waste_Toner
                    supplyColor = _dh.Color_Na
                    ' Current is index 17 and maximum is index 16, with the same rounding and
                    ' zero-maximum behaviour as above.
                    supplyLevel = CInt(CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)

                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & serialText & ResourceStrings.GetString(82438990) & detailTime & ResourceStrings.GetString(82438990) & itemName & ResourceStrings.GetString(82438990) & counter9 & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyInfo & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)

                    SaveSupplyLevel(_deviceName, serialText, detailTime, traceSource, category, itemName, supplyType, supplyColor, supplyName, counter9, supplyInfo, supplyLevel)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & traceSource & ResourceStrings.GetString(82413855) & itemName, ResourceStrings.GetString(82438937) & supplyName & ResourceStrings.GetString(82414465) & supplyColor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & traceSource & ResourceStrings.GetString(82413855) & itemName, ResourceStrings.GetString(82439418) & traceSource & ResourceStrings.GetString(82414465) & itemName)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & traceSource & ResourceStrings.GetString(82413855) & itemName, ex.Message)
                End Try

                Try
                    ' Same layout again, read from indexes 18 to 20.
                    Dim parts3 As String() = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(",", " ").Split(";"c)
                    supplyName = parts3(0)

                    supplyExtra = String.Empty
                    Try
                        supplyInfo = parts3(1)
                    Catch
                        supplyInfo = String.Empty
                    End Try
                    supplyType = _dh.Drum_Photoconductor
                    supplyColor = _dh.Color_Black
                    ' Current is index 20 and maximum is index 19.
                    supplyLevel = CInt(CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 20), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)

                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & serialText & ResourceStrings.GetString(82438990) & detailTime & ResourceStrings.GetString(82438990) & itemName & ResourceStrings.GetString(82438990) & counter9 & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyInfo & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)

                    SaveSupplyLevel(_deviceName, serialText, detailTime, traceSource, category, itemName, supplyType, supplyColor, supplyName, counter9, supplyInfo, supplyLevel)
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & traceSource & ResourceStrings.GetString(82413855) & itemName, ResourceStrings.GetString(82438937) & supplyName & ResourceStrings.GetString(82414465) & supplyColor)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & traceSource & ResourceStrings.GetString(82413855) & itemName, ResourceStrings.GetString(82439418) & traceSource & ResourceStrings.GetString(82414465) & itemName)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & traceSource & ResourceStrings.GetString(82413855) & itemName, ex.Message)
                End Try

            Catch ex As Exception
            End Try

            ' Runs whether or not supply parsing succeeded, because the block above absorbs its
            ' exceptions. Reaching this line still needs item1Text and counter9 to have parsed.
            Alertas = GetDeviceAlerts(deviceIp, community, version)

            Eventos = _deviceEvents.GetDeviceAlerts(deviceIp, community, version, item1Text, _deviceName, _deviceSerial, counter9)

            Try

                ' Both calls share one Try. If WriteXMLData throws, SaveInventoryReport is skipped and
                ' only the error block runs.
                WriteXMLData(deviceIp, community, version, reportCode, traceSource, item1Text, readingTime)

                SaveInventoryReport(_deviceName, _deviceSerial, readingTime, reportCode, traceSource, item1Text, item8Values(0), item4Text, String.Empty, item5Text, item6Text, deviceIp, item3Text, assetValue1, assetValue2)

            Catch ex As Exception
                ' The entry is framed by the same separator line before and after, and
                ' GravaLogError writes the collected lines.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' The device address is logged here so a failed request can be traced to its device.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82365114))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceIp)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

#End Region

End Class
