' Polls one device over SNMP with a single Get request and reads each answer by its position in
' the reply. It fetches per-colour counters over HTTP, trying one text layout and then another,
' and records the results in several places: report and detail lines in the shared _reportLines
' and _detailLines lists, supply percentages through SaveSupplyLevel, and the inventory record
' through WriteXMLData and SaveInventoryReport. The two line lists are cleared on entry, so
' afterwards they hold only this device's lines. Each failing stage adds a block of entries to
' _errorLog and calls GravaLogError, and the stages after it still run. The UDP target is closed
' in Finally whatever the outcome.
Imports SnmpSharpNet
Imports System.Text.RegularExpressions

Partial Public Class GetData

#Region "Standard Method"
    ''' <summary>
    ''' Every reply index read below depends on the order in which the keys are added to the
    ''' request. Only SnmpException is caught at this outer level, so other exceptions raised
    ''' outside the inner Try blocks leave the method, after Finally has run.
    ''' </summary>
    Private Sub PollDevice57(ByVal ip As String, ByVal community As String, ByVal versionName As String, ByVal flag As Boolean)
        Dim target As UdpTarget = Nothing
        Try
            Dim communityString As New OctetString(community)
            ' Carries the community string, and the SNMP version chosen below, into
            ' target.Request.
            Dim agentParams As New AgentParameters(communityString)

            Dim pduOutput As Pdu
            Dim packetOutput As Object

            ' Both extra values are used only as the last two arguments of SaveInventoryReport.
            Dim extraInfo1 As String = ResourceStrings.GetString(82439336)
            Dim extraInfo2 As String = ResourceStrings.GetString(82437233)
            ' Both values come from Now but with different format strings: readingDate goes into
            ' every text line and into SaveInventoryReport, and readingTime goes to
            ' SaveSupplyLevel.
            Dim readingDate As String = Format(Now, ResourceStrings.GetString(82439080))
            Dim readingTime As String = Format(Now, ResourceStrings.GetString(82413824))

            ' Clearing here keeps lines from a previously polled device out of this device's
            ' output.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The input is upper-cased and trimmed before it is compared with the three resource
            ' values; if none match, agentParams keeps its default version.
            Select Case versionName.ToUpper.Trim()
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    packetOutput = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    packetOutput = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    packetOutput = New SnmpV3Packet()
            End Select

            Dim ipAddr As New IpAddress(ip)
            ' The SnmpSharpNet UdpTarget arguments are the standard agent port 161, a 2000 ms
            ' timeout and 1 retry.
            target = New UdpTarget(CType(ipAddr, System.Net.IPAddress), 161, 2000, 1)

            'PDU Request
            pduOutput = New Pdu(PduType.Get)
            ' Reply positions read later are 0 (model;serial), 1 (device info), 2, 3, 4 (status
            ' code), 5 (total pages), 6-8 and 9-11 (two supplies as text, maximum, current), 13-14
            ' (third supply maximum and current), and 27-28 (location and contact).
            pduOutput.VbList.Add(ResourceStrings.GetString(82401073))
            pduOutput.VbList.Add(ResourceStrings.GetString(82392063))
            pduOutput.VbList.Add(ResourceStrings.GetString(82391976))
            pduOutput.VbList.Add(ResourceStrings.GetString(82439209))
            pduOutput.VbList.Add(ResourceStrings.GetString(82436139))
            pduOutput.VbList.Add(ResourceStrings.GetString(82439184))
            pduOutput.VbList.Add(ResourceStrings.GetString(82439468))
            pduOutput.VbList.Add(ResourceStrings.GetString(82439425))
            pduOutput.VbList.Add(ResourceStrings.GetString(82439906))
            pduOutput.VbList.Add(ResourceStrings.GetString(82439879))
            pduOutput.VbList.Add(ResourceStrings.GetString(82439832))
            pduOutput.VbList.Add(ResourceStrings.GetString(82439805))
            pduOutput.VbList.Add(ResourceStrings.GetString(82439774))
            pduOutput.VbList.Add(ResourceStrings.GetString(82439731))
            pduOutput.VbList.Add(ResourceStrings.GetString(82439700))
            pduOutput.VbList.Add(ResourceStrings.GetString(82398913))
            pduOutput.VbList.Add(ResourceStrings.GetString(82402605))
            pduOutput.VbList.Add(ResourceStrings.GetString(82398855))
            pduOutput.VbList.Add(ResourceStrings.GetString(82398882))
            pduOutput.VbList.Add(ResourceStrings.GetString(82402574))
            pduOutput.VbList.Add(ResourceStrings.GetString(82398808))
            pduOutput.VbList.Add(ResourceStrings.GetString(82403043))
            pduOutput.VbList.Add(ResourceStrings.GetString(82403012))
            pduOutput.VbList.Add(ResourceStrings.GetString(82402969))
            pduOutput.VbList.Add(ResourceStrings.GetString(82439774))
            pduOutput.VbList.Add(ResourceStrings.GetString(82439731))
            pduOutput.VbList.Add(ResourceStrings.GetString(82439700))
            pduOutput.VbList.Add(ResourceStrings.GetString(82436187))
            pduOutput.VbList.Add(ResourceStrings.GetString(82436163))

            ' Sends the Get and returns the reply packet; an SnmpException raised here skips
            ' straight to the outer Catch.
            packetOutput = target.Request(pduOutput, agentParams)

            Dim observation As String = ResourceStrings.GetString(82402837)

            ' The value is split on ';' into model and serial. A value without ';' makes index 1
            ' raise IndexOutOfRangeException, which the outer Catch does not handle.
            Dim modelParts() As String = packetOutput.Pdu.VbList(0).Value.ToString().Split(";"c)
            Dim model As String = modelParts(0)
            Dim serialNumber As String = modelParts(1)

            Dim estado As String = packetOutput.Pdu.VbList(3).Value.ToString()
            Dim nomePersonalizado As String = packetOutput.Pdu.VbList(2).Value.ToString()
            Dim deviceInfo As String = packetOutput.Pdu.VbList(1).Value.ToString()
            ' The text is converted implicitly to Integer, so a non-numeric value raises
            ' InvalidCastException.
            Dim totalPages As Integer = packetOutput.Pdu.VbList(5).Value.ToString()

            Dim localizacao As String = HexToString(packetOutput.Pdu.VbList(27).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim contactName As String = HexToString(packetOutput.Pdu.VbList(28).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            deviceInfo = Regex.Replace(deviceInfo, ResourceStrings.GetString(82406660), String.Empty)
            Dim statusText As String = String.Empty
            ' Five code-to-text pairs are checked; a code matching none of them leaves statusText
            ' empty.
            Dim statusCode As String = packetOutput.Pdu.VbList(4).Value.ToString()
            Select Case statusCode
                Case ResourceStrings.GetString(82437027)
                    statusText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    statusText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    statusText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    statusText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    statusText = ResourceStrings.GetString(82436943)
            End Select

            '------------------------------------------------------------------------------------------------------------------------------------------------------------------
            'Coletando leituras de contadores
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingDate & ResourceStrings.GetString(82438990) & deviceInfo & ResourceStrings.GetString(82403469) & totalPages)

            '------------------------------------------------------------------------------------------------------------------------------------------------------------------
            'Coletando leituras de contadores de cores
            Dim BK As Integer = 0
            ' The counters start at 0, so the six counter lines below are written even if both
            ' HTTP attempts fail. OT is assigned only by the fallback layout.
            Dim CY As Integer = 0
            Dim MG As Integer = 0
            Dim YE As Integer = 0
            Dim DM As Integer = 0
            Dim OT As Integer = 0

            _logger.TraceLog(ResourceStrings.GetString(82403441) & ip, ResourceStrings.GetString(82403428))
            Try
                _logger.TraceLog(ResourceStrings.GetString(82403441) & ip, ResourceStrings.GetString(82443804))
                Dim counters() As String = CType(Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82406953), ResourceStrings.GetString(82407357)).Split(ControlChars.Cr), String())
                BK = CInt(counters(12))
                CY = CInt(counters(13))
                MG = CInt(counters(14))
                YE = CInt(counters(15))
                DM = CInt(counters(23)) + CInt(counters(19))
                _logger.TraceLog(ResourceStrings.GetString(82403441) & ip, ResourceStrings.GetString(82403394))
                _logger.TraceLog(ResourceStrings.GetString(82403441) & ip, ResourceStrings.GetString(82403368) & BK)
                _logger.TraceLog(ResourceStrings.GetString(82403441) & ip, ResourceStrings.GetString(82403357) & CY)
                _logger.TraceLog(ResourceStrings.GetString(82403441) & ip, ResourceStrings.GetString(82403336) & MG)
                _logger.TraceLog(ResourceStrings.GetString(82403441) & ip, ResourceStrings.GetString(82403332) & YE)
                _logger.TraceLog(ResourceStrings.GetString(82403441) & ip, ResourceStrings.GetString(82403828) & DM)
            Catch ex As Exception
                Try
                    _logger.TraceLog(ResourceStrings.GetString(82403441) & ip, ResourceStrings.GetString(82403810) & ex.Message)
                    Dim countersAlt() As String = CType(Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82406953), ResourceStrings.GetString(82407357)).Split(ControlChars.Cr), String())
                    BK = CInt(countersAlt(20))
                    CY = CInt(countersAlt(21))
                    MG = CInt(countersAlt(22))
                    OT = CInt(countersAlt(23))
                    YE = CInt(countersAlt(24))
                    DM = CInt(countersAlt(34))
                    _logger.TraceLog(ResourceStrings.GetString(82403441) & ip, ResourceStrings.GetString(82403797))
                    _logger.TraceLog(ResourceStrings.GetString(82403441) & ip, ResourceStrings.GetString(82403368) & BK)
                    _logger.TraceLog(ResourceStrings.GetString(82403441) & ip, ResourceStrings.GetString(82403357) & CY)
                    _logger.TraceLog(ResourceStrings.GetString(82403441) & ip, ResourceStrings.GetString(82403336) & MG)
                    _logger.TraceLog(ResourceStrings.GetString(82403441) & ip, ResourceStrings.GetString(82403771) & OT)
                    _logger.TraceLog(ResourceStrings.GetString(82403441) & ip, ResourceStrings.GetString(82403332) & YE)
                    _logger.TraceLog(ResourceStrings.GetString(82403441) & ip, ResourceStrings.GetString(82403828) & DM)
                Catch ex2 As Exception
                    ' If both layouts fail, only a trace entry is written; the counters keep 0 or
                    ' any partial values, and the method carries on.
                    _logger.TraceLog(ResourceStrings.GetString(82403441) & ip, ResourceStrings.GetString(82403752) & ex2.Message)
                End Try
            End Try

            ' Writes one report line per counter, with the same name, serial, date and device-info
            ' prefix as the total-pages line, whatever the outcome of the HTTP lookup.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingDate & ResourceStrings.GetString(82438990) & deviceInfo & ResourceStrings.GetString(82437538) & BK)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingDate & ResourceStrings.GetString(82438990) & deviceInfo & ResourceStrings.GetString(82437526) & CY)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingDate & ResourceStrings.GetString(82438990) & deviceInfo & ResourceStrings.GetString(82437499) & MG)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingDate & ResourceStrings.GetString(82438990) & deviceInfo & ResourceStrings.GetString(82406371) & OT)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingDate & ResourceStrings.GetString(82438990) & deviceInfo & ResourceStrings.GetString(82436922) & YE)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingDate & ResourceStrings.GetString(82438990) & deviceInfo & ResourceStrings.GetString(82437485) & DM)

            '------------------------------------------------------------------------------------------------------------------------------------------------------------------
            'Coletando suprimentos filtrando as informações
            Try

                ' A resource substring is swapped for another before splitting on '@'; part 0 is
                ' the supply name and part 1 its description. A value without '@' fails at index 1
                ' and lands in this block's Catch.
                Dim supplyParts() As String = packetOutput.Pdu.VbList(6).Value.ToString().Replace(ResourceStrings.GetString(82402819), ResourceStrings.GetString(82403324)).Split("@"c)

                Dim Suprimento As String = supplyParts(0).Trim()
                Dim descricao As String = supplyParts(1).Trim()

                ' The percentage is CInt(current / maximum * 100), computed in Double. For
                ' example, 1500 / 6000 * 100 = 25. A maximum of 0 gives an infinite or NaN
                ' quotient, which CInt rejects, sending control to the Catch.
                Dim capacidadeMaxima As Integer = packetOutput.Pdu.VbList(7).Value.ToString()
                Dim capacidadeAtual As Integer = packetOutput.Pdu.VbList(8).Value.ToString()
                Dim QtaPag As String = String.Empty

                'Linha de suprimentos
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingDate & ResourceStrings.GetString(82438990) & deviceInfo & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & Suprimento & ResourceStrings.GetString(82438990) & descricao & ResourceStrings.GetString(82438990) & QtaPag & ResourceStrings.GetString(82437433) & CInt((capacidadeAtual / capacidadeMaxima * 100)) & ResourceStrings.GetString(82436911))
                ' Saved under the Toner category with Color_Black; a failure at any later supply
                ' step skips the remaining steps, but saves already made stay.
                SaveSupplyLevel(_deviceName, _deviceSerial, readingTime, model, observation, deviceInfo, _dh.Toner, _dh.Color_Black, Suprimento, totalPages, descricao, CInt((capacidadeAtual / capacidadeMaxima * 100)))

                ' The second supply follows the same pattern from indices 9-11 and is saved under
                ' Drum_Photoconductor.
                supplyParts = packetOutput.Pdu.VbList(9).Value.ToString().Replace(ResourceStrings.GetString(82402819), ResourceStrings.GetString(82403324)).Split("@"c)

                Suprimento = supplyParts(0).Trim()
                descricao = supplyParts(1).Trim()

                capacidadeMaxima = packetOutput.Pdu.VbList(10).Value.ToString()
                capacidadeAtual = packetOutput.Pdu.VbList(11).Value.ToString()
                QtaPag = String.Empty

                'Linha de suprimentos
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingDate & ResourceStrings.GetString(82438990) & deviceInfo & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & Suprimento & ResourceStrings.GetString(82438990) & descricao & ResourceStrings.GetString(82438990) & QtaPag & ResourceStrings.GetString(82437431) & CInt((capacidadeAtual / capacidadeMaxima * 100)) & ResourceStrings.GetString(82436911))
                SaveSupplyLevel(_deviceName, _deviceSerial, readingTime, model, observation, deviceInfo, _dh.Drum_Photoconductor, _dh.Color_Black, Suprimento, totalPages, descricao, CInt((capacidadeAtual / capacidadeMaxima * 100)))

                ' The third supply takes a fixed resource label instead of text from the reply,
                ' and its maximum and current come from indices 13 and 14.
                Dim Toner As String = ResourceStrings.GetString(82397809)
                capacidadeMaxima = packetOutput.Pdu.VbList(13).Value.ToString()
                capacidadeAtual = packetOutput.Pdu.VbList(14).Value.ToString()

                'Linha de suprimentos
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readingDate & ResourceStrings.GetString(82438990) & deviceInfo & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & Toner & ResourceStrings.GetString(82438990) & ResourceStrings.GetString(82438990) & ResourceStrings.GetString(82406857) & CInt((capacidadeAtual / capacidadeMaxima * 100)) & ResourceStrings.GetString(82438990))
                ' Saved under Fuser with Color_Na and an empty description, matching the blank
                ' description field in the detail line above.
                SaveSupplyLevel(_deviceName, _deviceSerial, readingTime, model, observation, deviceInfo, _dh.Fuser, _dh.Color_Na, Toner, totalPages, String.Empty, CInt((capacidadeAtual / capacidadeMaxima * 100)))

            Catch ex As Exception

                ' The error block is a separator, a header, the model and IP, the exception
                ' message and a closing separator; GravaLogError is then called and execution goes
                ' on to the alerts.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82396814))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & model & ResourceStrings.GetString(82414481) & ip)
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            ' Runs even when the supply block failed. The second call also receives device info,
            ' name, serial and the total page count.
            Alertas = GetDeviceAlerts(ip, community, versionName)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, versionName, deviceInfo, _deviceName, _deviceSerial, totalPages)
            Try
                ' XML is written before the insert, so if WriteXMLData throws, SaveInventoryReport does
                ' not run for this reading.
                WriteXMLData(ip, community, versionName, observation, model, deviceInfo, readingDate)
                ' Receives the identity and status values parsed from the SNMP reply earlier in
                ' the method, including serialNumber from the model text and the HexToString
                ' results.
                SaveInventoryReport(_deviceName, _deviceSerial, readingDate, observation, model, deviceInfo, serialNumber, estado, statusText, contactName, localizacao, ip, nomePersonalizado, extraInfo1, extraInfo2)
            Catch ex As Exception
                ' The same error-block layout as the supply failure, with the IP instead of the
                ' model.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' SnmpException from anywhere in the outer Try ends here; lines already added to
            ' _reportLines or _detailLines before the exception stay in the lists.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82403715))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        Finally
            ' Releases the UDP socket on success, on a handled exception and on an unhandled one.
            If target IsNot Nothing Then target.Close()
        End Try
    End Sub

#End Region

End Class
