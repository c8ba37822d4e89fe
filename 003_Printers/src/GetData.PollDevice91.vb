' Polls one printer over SNMP with a single Get request, then turns the returned varbinds into
' report lines, per-colour supply detail lines and stored supply levels. Values are read back by
' position only, so the order in which OIDs are added to the request decides which index each
' later read uses. The shared lists _reportLines and _detailLines are cleared and refilled for
' this device. The fields _deviceName and _deviceSerial must already hold this device's identity,
' because every line begins with them. After the supplies, the alert and event tables are read,
' then the XML data file and the inventory report are written. The level, supply and file stages
' each have their own Try that logs to _errorLog and calls GravaLogError, so a failure inside one
' of those blocks does not stop the stages after it.
Imports SnmpSharpNet

Partial Public Class GetData


    ''' <summary>
    ''' Only SnmpException is caught at this level. Any other exception raised outside the inner Try
    ''' blocks leaves the method to the caller, such as a CInt failure on the capacity read.
    ''' </summary>
    Private Sub PollDevice91(ByVal host As String, ByVal community As String, ByVal versionName As String, ByVal flag As Boolean)
        Try
            Dim response As Object
            Dim communityString As OctetString
            Dim agentParams As AgentParameters
            Dim deviceDescription, fixedValue, statusText, statusCode As String
            Dim remaining As Int32
            communityString = New OctetString(community)
            agentParams = New AgentParameters(communityString)
            ' Both keys are read once here and are only passed on, unchanged, to
            ' SaveInventoryReport at the end.
            Dim reportKey1 As String = ResourceStrings.GetString(82443000) : Dim reportKey2 As String = ResourceStrings.GetString(82439333)
            Dim collectDate As String 'data coleta
            Dim detectDate As String 'data deteccao
            ' Both timestamps come from separate calls to Now. collectDate goes into the report,
            ' detail and data-file lines, and detectDate goes only to SaveSupplyLevel.
            collectDate = Format$(System.DateTime.Now, ResourceStrings.GetString(82439080))
            detectDate = Format$(System.DateTime.Now, ResourceStrings.GetString(82413824))
            ' Clearing first makes the shared lists hold only this device's lines. A stage that
            ' fails later leaves them with whatever was added before the failure.
            _reportLines.Clear()
            _detailLines.Clear()
            ' The upper-cased, trimmed version name is matched against three resource strings. A
            ' match sets the agent's SNMP version and creates a packet of that version, which the
            ' Request result below then replaces.
            Select Case versionName.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet()
            End Select
            Dim agentAddress As IpAddress = New IpAddress(host)
            ' Following the SnmpSharpNet UdpTarget constructor, the agent is reached on UDP port
            ' 161 with a 2000 ms timeout and one retry.
            Dim target As UdpTarget = New UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)
            ' One Get PDU carries all nineteen OIDs, and SNMP returns the varbinds in request
            ' order. Inserting, removing or reordering any Add below shifts every index read
            ' further down.
            Dim request As Pdu = New Pdu(PduType.Get)
            'EQUIPAMENTO
            request.VbList.Add(ResourceStrings.GetString(82412720))
            request.VbList.Add(ResourceStrings.GetString(82347510))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82346057))
            request.VbList.Add(ResourceStrings.GetString(82346028))
            'TONER
            request.VbList.Add(ResourceStrings.GetString(82397990))
            request.VbList.Add(ResourceStrings.GetString(82398015))
            request.VbList.Add(ResourceStrings.GetString(82346648))
            request.VbList.Add(ResourceStrings.GetString(82352847))
            request.VbList.Add(ResourceStrings.GetString(82347468))
            'SO VERSION
            request.VbList.Add(ResourceStrings.GetString(82439468))
            request.VbList.Add(ResourceStrings.GetString(82353677))
            request.VbList.Add(ResourceStrings.GetString(82439774))
            'DRUM
            request.VbList.Add(ResourceStrings.GetString(82350096))
            request.VbList.Add(ResourceStrings.GetString(82398913))
            request.VbList.Add(ResourceStrings.GetString(82350570))
            request.VbList.Add(ResourceStrings.GetString(82398882))
            request.VbList.Add(ResourceStrings.GetString(82350532))
            Try
                ' Close sits in Finally, so the UDP socket is released even when Request throws,
                ' for example after the retry is used up. If that exception is an SnmpException,
                ' the outer handler logs it.
                response = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try
            ' Each read is late-bound. CallByName fetches a member of response named by a resource
            ' string, then an indexed member at the given position, then a third named member, and
            ' ToString gives the text. Index 0 is read here, and a failure at this point is
            ' outside any inner Try.
            deviceDescription = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString '0
            ' fixedValue is a constant resource string, not a device reading. It is passed
            ' unchanged to SaveSupplyLevel, WriteXMLData and SaveInventoryReport.
            fixedValue = ResourceStrings.GetString(82433409)
            Dim value1 As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString '1
            Dim value2 As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString '2
            statusText = String.Empty
            statusCode = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString '3
            ' statusCode is compared with five resource strings, each mapped to its own text. Any
            ' other code leaves statusText empty, and that empty text is what reaches
            ' SaveInventoryReport.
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
            Dim deviceModel As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString '4
            Dim value5 As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString '5
            ' Every occurrence of one resource substring is removed from the raw text at index 6
            ' before HexToString converts it. Index 7 on the next line is handled the same way.
            Dim hexDescription As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty)) '6 descricao hexa
            Dim hexInfo As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))    '7 info
            ' CInt throws on non-numeric text. Because this read is outside the inner Try blocks,
            ' such a failure skips everything below, including the alert, event and file stages.
            Dim maxCapacity As Int32 = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString) '8 máxima
            ' All three report lines share one prefix of name, serial, collect date and model,
            ' joined by the same separator string. Each line then adds its own label string and a
            ' number, here the capacity.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82436922) & maxCapacity)
            Dim currentLevel As Int32
            Try
                ' If this read or conversion fails, neither line below is added. remaining then
                ' keeps its default of 0, and that 0 is what the cyan, magenta and yellow
                ' SaveSupplyLevel calls receive.
                currentLevel = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString) '9 atual
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82443894) & currentLevel)
                ' Example: capacity 100 and a current level of 37 give remaining 63. The
                ' subtraction is taken as is, so a current level above capacity yields a negative
                ' number.
                remaining = maxCapacity - currentLevel
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82443870) & remaining)
            Catch ex As Exception
                ' Each error block has the same shape: a separator, a timestamped stage message,
                ' the timestamped host, the timestamped exception text, then a closing separator.
                ' GravaLogError is called right after.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format$(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82350494))
                _errorLog.Add(Format$(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + host)
                _errorLog.Add(Format$(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            'DRUM
            Try
                ' The four colours run in one Try, so a failure at any colour stops the colours
                ' after it. Earlier colours keep their detail lines and saved levels.
                Dim supplyValue, supplyExtra1, supplyExtra2, supplyType, supplyColor As String
                Dim supplyLevel As Int32
                'BLACK
                supplyValue = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString '11
                supplyExtra1 = String.Empty
                supplyExtra2 = String.Empty
                supplyType = _dh.Toner
                ' CInt throws on non-numeric level text, which sends control to the supply handler
                ' below and skips the remaining colours.
                supplyLevel = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString) '12
                supplyColor = _dh.Color_Black
                ' The detail line has eleven fields in fixed order: name, serial, collect date,
                ' model, capacity, supply value, two empty extras, supply type, level and colour.
                ' Any consumer splitting on the separator depends on this order.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82438990) & maxCapacity & ResourceStrings.GetString(82438990) & supplyValue & ResourceStrings.GetString(82438990) & supplyExtra1 & ResourceStrings.GetString(82438990) & supplyExtra2 & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                ' Black passes maxCapacity in the capacity position, while cyan, magenta and
                ' yellow pass remaining there.
                SaveSupplyLevel(_deviceName, _deviceSerial, detectDate, deviceDescription, fixedValue, deviceModel, supplyType, supplyColor, supplyValue, maxCapacity, supplyExtra1, supplyLevel)
                'CYAN
                supplyValue = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString '13
                supplyExtra1 = String.Empty
                supplyExtra2 = String.Empty
                supplyType = _dh.Toner
                supplyLevel = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString) '14
                supplyColor = _dh.Color_Cyan
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82438990) & maxCapacity & ResourceStrings.GetString(82438990) & supplyValue & ResourceStrings.GetString(82438990) & supplyExtra1 & ResourceStrings.GetString(82438990) & supplyExtra2 & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                ' This is the same as black except that the capacity argument is remaining. With
                ' capacity 100 and level 37, this colour is therefore saved with 63, or with 0 if
                ' the current-level read failed.
                SaveSupplyLevel(_deviceName, _deviceSerial, detectDate, deviceDescription, fixedValue, deviceModel, supplyType, supplyColor, supplyValue, remaining, supplyExtra1, supplyLevel)
                'MAGENTA
                supplyValue = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString '15
                supplyExtra1 = String.Empty
                supplyExtra2 = String.Empty
                supplyType = _dh.Toner
                supplyLevel = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString) '16
                supplyColor = _dh.Color_Magenta
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82438990) & maxCapacity & ResourceStrings.GetString(82438990) & supplyValue & ResourceStrings.GetString(82438990) & supplyExtra1 & ResourceStrings.GetString(82438990) & supplyExtra2 & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                ' Magenta repeats the cyan pattern with its pair at indexes 15 and 16, again
                ' passing remaining as the capacity argument.
                SaveSupplyLevel(_deviceName, _deviceSerial, detectDate, deviceDescription, fixedValue, deviceModel, supplyType, supplyColor, supplyValue, remaining, supplyExtra1, supplyLevel)
                'YELLOW
                supplyValue = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString '17
                supplyExtra1 = String.Empty
                supplyExtra2 = String.Empty
                supplyType = _dh.Toner
                supplyLevel = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString) '18
                supplyColor = _dh.Color_Yellow
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectDate & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82438990) & maxCapacity & ResourceStrings.GetString(82438990) & supplyValue & ResourceStrings.GetString(82438990) & supplyExtra1 & ResourceStrings.GetString(82438990) & supplyExtra2 & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                ' Yellow is the last pair, at indexes 17 and 18. A failure here still leaves
                ' black, cyan and magenta already recorded.
                SaveSupplyLevel(_deviceName, _deviceSerial, detectDate, deviceDescription, fixedValue, deviceModel, supplyType, supplyColor, supplyValue, remaining, supplyExtra1, supplyLevel)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' This handler records the supply stage message. Like the level handler, it
                ' includes the host so the failing device can be identified.
                _errorLog.Add(Format$(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82350402))
                _errorLog.Add(Format$(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + host)
                _errorLog.Add(Format$(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            'LER PROPRIEDADES device_alert_table
            Alertas = GetDeviceAlerts(host, community, versionName)
            'LER PROPRIEDADES event_table
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, versionName, deviceModel, _deviceName, _deviceSerial, maxCapacity)
            'ESCREVE XML ARQUIVOS DE DADOS
            Try
                ' If WriteXMLData fails, SaveInventoryReport is skipped, because both share this Try.
                WriteXMLData(host, community, versionName, fixedValue, deviceDescription, deviceModel, collectDate)
                ' This line runs only after WriteXMLData returns. It receives collectDate rather
                ' than detectDate, and statusText here may be empty when the code matched none of
                ' the five known values.
                SaveInventoryReport(_deviceName, _deviceSerial, collectDate, fixedValue, deviceDescription, deviceModel, value5, value2, statusText, hexDescription, hexInfo, host, value1, reportKey1, reportKey2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' Unlike the SNMP and supply handlers, this block logs no host line, only the
                ' stage message and the exception text.
                _errorLog.Add(Format$(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format$(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException
            ' This handler is reached for an SnmpException thrown anywhere in the body that no
            ' inner handler caught first. That includes the Request call and the alert and event
            ' reads, if they throw one.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format$(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82350840))
            _errorLog.Add(Format$(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + host)
            _errorLog.Add(Format$(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' GravaLogError runs once more here, after these five entries are added to _errorLog.
            GravaLogError()
        End Try
    End Sub

End Class
