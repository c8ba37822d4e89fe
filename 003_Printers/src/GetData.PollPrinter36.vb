' Polls one printer over SNMP for identity, status and a total counter, then fetches per-size and
' duplex page counters over HTTP, and reads toner and drum levels through further single-value
' queries. Six OIDs go out in one Get request, and the reply's entries are read by position to get
' the model, serial, the value stored as uptime and the total count. The results become lines in
' the shared _reportLines and _detailLines lists, supply records and an inventory record. Failures
' are written to _errorLog or _logger at each stage, so a failed stage does not stop the later
' ones.
Imports SnmpSharpNet

Partial Public Class GetData

    Private Sub PollPrinter36(address As String, community As String, version As String, flag As Boolean)

        Try

            ' Only the outer handler catches SnmpException. Any other exception not handled by an
            ' inner Try block leaves this method and reaches the caller.
            Dim deviceModel, dateTimeText As String
            Dim response As Object
            ' totalCounter comes from the sixth entry of the SNMP reply. It is repeated in every
            ' report and detail line and passed to the supply, event and accounting calls.
            Dim percentLevel, totalCounter As Integer
            Dim requestPdu As Pdu

            '** DateTime
            Dim supplyDescription As String, supplyClass As String, maxCapacityText As String
            Dim uptime As String, statusText As String, firstValue As String
            Dim capacity As Integer, statusCode As String
            Dim agentParams As AgentParameters, tagText As String

            ' The community string is wrapped as an OctetString because AgentParameters takes the
            ' SNMP community in that form.
            Dim communityString As OctetString
            communityString = New OctetString(community)
            agentParams = New AgentParameters(communityString)
            tagText = ResourceStrings.GetString(82439336)
            Dim groupText As String = ResourceStrings.GetString(82437233)
            ' The timestamp is formatted once, so every report and detail line from this poll
            ' carries the same time. dateText uses a second format and goes only to
            ' SaveSupplyLevel.
            dateTimeText = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim dateText As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Both lists are shared fields. Clearing them first means they hold only this
            ' printer's lines once the method returns.
            _reportLines.Clear()
            _detailLines.Clear()

            Dim versionText As String
            ' The version is upper-cased and trimmed before matching, so case and surrounding
            ' spaces in the setting don't matter. If no case matches, agentParams keeps the
            ' version its constructor set.
            versionText = version.ToUpper.Trim
            Select Case versionText

                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet

            End Select

            Dim agentIp As New IpAddress(address)
            ' The SnmpSharpNet UdpTarget arguments are agent port 161, a 2000 ms timeout and one
            ' retry.
            Dim target As New UdpTarget(CType(agentIp, System.Net.IPAddress), 161, 2000, 1)
            Try

            ' A single Get PDU carries all six OIDs, so one round trip returns every value read
            ' below.
            requestPdu = New Pdu(PduType.Get)

            ' [OID]

            'INICIO CONTADORES IMPRESSAO

            requestPdu.VbList.Add(ResourceStrings.GetString(82401073))
            requestPdu.VbList.Add(ResourceStrings.GetString(82392063))
            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439184))

            '* ENVIAR PACOTE
            response = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            Dim xmlTag As String = ResourceStrings.GetString(82402837)

            ' Each CallByName chain reads three things through late binding: a property of the
            ' reply, an indexed entry at the given position, and a value of that entry as text.
            ' The positions follow the order in which the OIDs were added. The first entry is
            ' split on semicolons, so it must contain at least one, or reading responseParts(1)
            ' throws.
            Dim responseParts As String() = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString.Split(New Char() {";"c})

            firstValue = responseParts(0)
            Dim secondValue As String = responseParts(1)

            ' Entry 3 supplies the serial, entry 2 the value kept as uptime, and entry 1 the
            ' model, trimmed.
            Dim serial As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            uptime = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            deviceModel = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim

            ' For some device names, certain reported model values are swapped for the entry-2
            ' value. For example, if _deviceName matches the first name and the model matches
            ' either resource value, deviceModel becomes uptime.
            If Me._deviceName.Equals(ResourceStrings.GetString(82405448)) Then
                If deviceModel.Equals(ResourceStrings.GetString(82405434)) Then deviceModel = uptime
            End If

            If Me._deviceName.Equals(ResourceStrings.GetString(82405448)) Then
                If deviceModel.Equals(ResourceStrings.GetString(82405408)) Then deviceModel = uptime
            End If

            If Me._deviceName.Equals(ResourceStrings.GetString(82405398)) And deviceModel.Equals(ResourceStrings.GetString(82405434)) Then deviceModel = uptime

            If Me._deviceName.Equals(ResourceStrings.GetString(82405380)) And deviceModel.Equals(ResourceStrings.GetString(82405434)) Then deviceModel = uptime

            ' CInt throws if entry 5 is not numeric. That exception is not an SnmpException, so it
            ' escapes this method.
            totalCounter = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' The accounting call receives the model before the suffix below is removed. The
            ' report lines and everything after them see the shortened model.
            SamsungDirectAccounting(deviceModel.Trim, firstValue.Trim, uptime, address, tagText)

            ' Replace removes every occurrence of the suffix, not only the trailing one. The
            ' EndsWith test only decides whether that happens.
            If deviceModel.EndsWith(ResourceStrings.GetString(82402764)) Then deviceModel = deviceModel.Replace(ResourceStrings.GetString(82402764), String.Empty)

            statusText = String.Empty
            statusCode = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' Entry 4 is mapped to a status text. A code outside the five cases leaves statusText
            ' empty, and that empty text is what SaveInventoryReport receives.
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

            ' Every report line shares the same prefix: name, serial, timestamp and model joined
            ' by one separator, followed by a label and a number. This first line holds the SNMP
            ' total counter.
            _reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + dateTimeText + ResourceStrings.GetString(82438990) + deviceModel + ResourceStrings.GetString(82436922) + CStr(totalCounter))

            Try

                Dim a4Lines As String()
                Dim a3Lines As String()
                Dim otherSizeLines As String()
                Dim totalLines As String()
                Dim numPaginasA4 As Integer
                Dim numPaginasA3 As Integer

                a4Lines = Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405831)).ToString.Split(New Char() {Chr(13)})
                a3Lines = Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405778)).ToString.Split(New Char() {Chr(13)})
                otherSizeLines = Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405742)).ToString.Split(New Char() {Chr(13)})
                totalLines = Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405691)).ToString.Split(New Char() {Chr(13)})
                Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405641)).ToString.Split(New Char() {Chr(13)})
                Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82406105)).ToString.Split(New Char() {Chr(13)})
                Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82406066)).ToString.Split(New Char() {Chr(13)})
                Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82406029)).ToString.Split(New Char() {Chr(13)})
                Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405988)).ToString.Split(New Char() {Chr(13)})
                Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82408323)).ToString.Split(New Char() {Chr(13)})
                ' duplexLines feeds the duplex total below. The same base address is used for
                ' every request, and only the second argument to Web_Request changes.
                Dim duplexLines() As String = Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405899)).ToString.Split(New Char() {Chr(13)})

                'A4
                Try
                    ' Each counter has its own Try. A missing line or non-numeric text skips only
                    ' that report line and leaves the others intact.
                    numPaginasA4 = CInt(a4Lines(1).Trim())
                    _reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + dateTimeText + ResourceStrings.GetString(82438990) + deviceModel + ResourceStrings.GetString(82437538) & numPaginasA4)
                Catch
                End Try

                'A3
                Try
                    numPaginasA3 = CInt(a3Lines(1).Trim())
                    _reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + dateTimeText + ResourceStrings.GetString(82438990) + deviceModel + ResourceStrings.GetString(82437526) & numPaginasA3)
                Catch
                End Try

                'Outros Tamanho
                Try
                    Dim numPaginasOutrosTamanhos As Integer
                    numPaginasOutrosTamanhos = CInt(otherSizeLines(1).Trim())
                    _reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + dateTimeText + ResourceStrings.GetString(82438990) + deviceModel + ResourceStrings.GetString(82437499) & numPaginasOutrosTamanhos)
                Catch
                End Try

                'Total geral
                Try
                    Dim numPaginasTotalGeral As Integer
                    numPaginasTotalGeral = CInt(totalLines(1).Trim())
                    _reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + dateTimeText + ResourceStrings.GetString(82438990) + deviceModel + ResourceStrings.GetString(82406371) & numPaginasTotalGeral)
                Catch
                End Try

                'Total Impresso Frente e Verso
                Try
                    Dim numPaginasImpressoFrenteVerso As Integer
                    numPaginasImpressoFrenteVerso = CInt(duplexLines(1).Trim())
                    _reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + dateTimeText + ResourceStrings.GetString(82438990) + deviceModel + ResourceStrings.GetString(82437485) & numPaginasImpressoFrenteVerso)
                Catch
                End Try

                ' This replacement happens after the report lines are written. Those lines keep
                ' the earlier model, while detail lines, saves and events use the newly queried
                ' one.
                If Me._deviceName.Equals(ResourceStrings.GetString(82393135)) And deviceModel.Equals(ResourceStrings.GetString(82405434)) Then
                    deviceModel = QueryValueText(address, community, version, ResourceStrings.GetString(82439233))
                End If

                If Me._deviceName.Equals(ResourceStrings.GetString(82393135)) And deviceModel.Equals(ResourceStrings.GetString(82406329)) Then
                    deviceModel = QueryValueText(address, community, version, ResourceStrings.GetString(82439233))
                End If

            Catch ex As Exception

                ' Each error entry is a block framed by the same delimiter line, holding a context
                ' message, the address and the exception text, each prefixed with a fresh
                ' timestamp. GravaLogError is called once the block is complete.
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82406319))
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + address)
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            ' The supply values are reset before each supply section. If a query throws partway
            ' through, the failure line shows these defaults rather than another supply's values.
            supplyDescription = String.Empty
            supplyClass = String.Empty
            percentLevel = 0
            maxCapacityText = String.Empty
            capacity = 0

            Try

                'TONER BLACK

                supplyClass = QueryValueText(address, community, version, ResourceStrings.GetString(82403079))

                'DESCRICAO Toner
                supplyDescription = QueryValueText(address, community, version, ResourceStrings.GetString(82442369))

                'MÁXIMO Toner
                maxCapacityText = QueryValueText(address, community, version, ResourceStrings.GetString(82399398))

                ' capacity goes only to SaveSupplyLevel. maxCapacityText is the value that appears
                ' in the detail line.
                capacity = QueryValueInt(address, community, version, ResourceStrings.GetString(82399447))

                'Quantidade Toner / Máximo Toner
                percentLevel = CInt((QueryValueInt(address, community, version, ResourceStrings.GetString(82442309)) / QueryValueInt(address, community, version, ResourceStrings.GetString(82442339))) * 100)

                ' A detail line holds the report prefix, the total counter, description, class,
                ' maximum, supply kind, level percent and colour, all joined by the same
                ' separator.
                _detailLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + dateTimeText + ResourceStrings.GetString(82438990) + deviceModel + ResourceStrings.GetString(82438990) & CStr(totalCounter) + ResourceStrings.GetString(82438990) & supplyDescription + ResourceStrings.GetString(82438990) & supplyClass + ResourceStrings.GetString(82438990) & maxCapacityText + ResourceStrings.GetString(82438990) & _dh.Toner + ResourceStrings.GetString(82438990) & CStr(percentLevel) + ResourceStrings.GetString(82438990) & _dh.Color_Black)
                ' SaveSupplyLevel receives dateText rather than the full timestamp, along with
                ' firstValue and xmlTag from the SNMP stage.
                SaveSupplyLevel(Me._deviceName, Me._deviceSerial, dateText, firstValue, xmlTag, deviceModel, _dh.Toner, _dh.Color_Black, supplyDescription, totalCounter, capacity, supplyClass, percentLevel)

            Catch ex As Exception

                ' On failure, the detail line keeps its column layout, but the exception message
                ' takes the place of the description and class. The same failure is also sent
                ' twice to _logger.
                _detailLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + dateTimeText + ResourceStrings.GetString(82438990) + deviceModel + ResourceStrings.GetString(82438990) & CStr(totalCounter) + ResourceStrings.GetString(82401048) & ex.Message + ResourceStrings.GetString(82438990) & maxCapacityText + ResourceStrings.GetString(82438990) & _dh.Toner + ResourceStrings.GetString(82438990) & CStr(percentLevel) + ResourceStrings.GetString(82438990) & _dh.Color_Black)
                _logger.SPL_Error(deviceModel, ResourceStrings.GetString(82401029))
                _logger.SPL_Error(deviceModel, ex.Message)

            End Try

            '------------------------------------------------------------------------------------------------------------------

            supplyDescription = String.Empty
            supplyClass = String.Empty
            percentLevel = 0
            ' Here the maximum resets to the text "0", unlike the toner section's empty string, so
            ' a failed drum line shows 0 in that column.
            maxCapacityText = CStr(0)
            capacity = 0

            Try

                'DRUM PHOTOCONDUCTOR

                supplyClass = ResourceStrings.GetString(82413855)

                'DESCRICAO DRUM
                supplyDescription = QueryValueText(address, community, version, ResourceStrings.GetString(82442279))

                maxCapacityText = ResourceStrings.GetString(82413855)

                capacity = QueryValueInt(address, community, version, ResourceStrings.GetString(82399289))

                'Quantidade DRUM / Máximo DRUM
                percentLevel = CInt((QueryValueInt(address, community, version, ResourceStrings.GetString(82442715)) / QueryValueInt(address, community, version, ResourceStrings.GetString(82442745))) * 100)

                _detailLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + dateTimeText + ResourceStrings.GetString(82438990) + deviceModel + ResourceStrings.GetString(82438990) & CStr(totalCounter) + ResourceStrings.GetString(82438990) & supplyDescription + ResourceStrings.GetString(82438990) & supplyClass + ResourceStrings.GetString(82438990) & maxCapacityText + ResourceStrings.GetString(82438990) & _dh.Drum_Photoconductor + ResourceStrings.GetString(82438990) & CStr(percentLevel) + ResourceStrings.GetString(82438990) & _dh.Color_Black)
                SaveSupplyLevel(Me._deviceName, Me._deviceSerial, dateText, firstValue, xmlTag, deviceModel, _dh.Drum_Photoconductor, _dh.Color_Black, supplyDescription, totalCounter, capacity, supplyClass, percentLevel)

            Catch ex As Exception

                _detailLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + dateTimeText + ResourceStrings.GetString(82438990) + deviceModel + ResourceStrings.GetString(82438990) & CStr(totalCounter) + ResourceStrings.GetString(82405594) & ex.Message + ResourceStrings.GetString(82438990) & maxCapacityText + ResourceStrings.GetString(82438990) & _dh.Drum_Photoconductor + ResourceStrings.GetString(82438990) & CStr(percentLevel) + ResourceStrings.GetString(82438990) & _dh.Color_Black)
                _logger.SPL_Error(deviceModel, ResourceStrings.GetString(82405575))
                _logger.SPL_Error(deviceModel, ex.Message)

            End Try

            ' Two alert sources are stored in separate members. The second also receives the model
            ' and total counter gathered above.
            Alertas = GetDeviceAlerts(address, community, version)

            Eventos = _deviceEvents.GetDeviceAlerts(address, community, version, deviceModel, Me._deviceName, Me._deviceSerial, totalCounter)

            Try

                ' Both writes share one Try, so a failure in WriteXMLData skips
                ' SaveInventoryReport for this poll. The inventory record gathers the status text,
                ' serial, entry-2 value, tag and group read earlier.
                WriteXMLData(address, community, version, xmlTag, firstValue, deviceModel, dateTimeText)
                SaveInventoryReport(Me._deviceName, Me._deviceSerial, dateTimeText, xmlTag, firstValue, deviceModel, secondValue, serial, statusText, String.Empty, String.Empty, address, uptime, tagText, groupText)

            Catch ex As Exception

                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + address)
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try


        Catch ex As SnmpException

            ' An SnmpException from the request or from any inner call ends the poll here. This
            ' block repeats the same error layout as the HTTP counter stage.
            Me._errorLog.Add(ResourceStrings.GetString(82438662))
            Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82406319))
            Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + address)
            Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            Me._errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub


End Class
