' Polls one printer over SNMP with a single Get request and turns the reply into report text,
' supply records and inventory data. The request lists 25 variables, and every value is read back
' from the reply by its position in that list. The values then feed three parts in turn: page
' counter lines in _reportLines, per-color supply lines in _detailLines with a SaveSupplyLevel
' call for each, and finally the alert and event lookups, WriteXMLData and SaveInventoryReport.
' Each part has its own Try, so a failure in one part is logged to _errorLog and GravaLogError is
' called, and the later parts still run. Both line lists are cleared at the start of every poll,
' so they only ever hold the current device's output.
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Variables"

#End Region

#Region "Private Functions"

    ''' <summary>
    ''' The address is parsed into an IpAddress. The community is wrapped in an OctetString for the
    ''' agent parameters. The version is matched against three resource strings to choose the SNMP
    ''' version.
    ''' </summary>
    Private Sub PollDevice83(ByVal address As String, ByVal community As String, ByVal version As String, ByVal flag As Boolean)

        ' This outer Catch handles only SnmpException. Any other exception raised outside the
        ' three inner Try blocks, such as a failed conversion of the total page count, leaves this
        ' method and goes to the caller.
        Try

            ' response is declared As Object, so each later read goes through late-bound
            ' CallByName. The packet created in the version Select is replaced by whatever
            ' target.Request returns.
            Dim response As Object
            Dim pdu As SnmpSharpNet.Pdu
            Dim deviceModel, readTime, supplyLevel, supplySerial, supplyType As String
            Dim supplyMaximum As Integer
            Dim supplyColor As String
            Dim colorPages As Integer
            Dim supplyUnit, deviceDescription, dataSource, statusText, statusCode As String
            Dim agentParams As AgentParameters
            Dim readDate As String
            Dim totalPages As Integer

            '	community name
            Dim communityName As OctetString = New OctetString(community)

            '	parametros
            agentParams = New AgentParameters(communityName)

            ' These two fixed values are passed through unchanged to SaveInventoryReport.
            Dim fixedText1 As String = ResourceStrings.GetString(82443000)
            Dim fixedText2 As String = ResourceStrings.GetString(82437233)
            ' readTime is used in every report and detail line and in the inventory report.
            ' readDate, which uses a different format, is passed only to SaveSupplyLevel.
            readTime = Format(Date.Now, ResourceStrings.GetString(82439080))
            readDate = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' These are class-level lists that other code reads after the poll. Clearing them here
            ' keeps lines from a previous device out of this one's output.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The version text is upper-cased and trimmed before the comparison, so letter case
            ' and surrounding spaces in the caller's value do not change which branch is taken.
            ' Each branch sets the agent parameter version and a packet of the matching type
            ' together.
            Select Case version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)

                    agentParams.Version = SnmpVersion.Ver3

                    response = New Global.SnmpSharpNet.SnmpV3Packet

            End Select

            Dim targetAddress As IpAddress = New IpAddress(address)

            ' The target is SNMP's standard agent port 161, with a 2000 ms timeout and one retry.
            Dim target As UdpTarget = New UdpTarget(targetAddress, 161, 2000, 1)

            ' The Finally closes the target whether or not Request throws. Any exception still
            ' passes on to the outer handler.
            Try

            ' Every value is read back from the reply by its position in this list. Inserting,
            ' removing or reordering an entry shifts every index used below, so those indices must
            ' be changed to match.
            pdu = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82347510))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82346057))
            pdu.VbList.Add(ResourceStrings.GetString(82346028))
            pdu.VbList.Add(ResourceStrings.GetString(82397990))
            pdu.VbList.Add(ResourceStrings.GetString(82398015))
            pdu.VbList.Add(ResourceStrings.GetString(82346648))
            pdu.VbList.Add(ResourceStrings.GetString(82352634))
            pdu.VbList.Add(ResourceStrings.GetString(82352596))
            pdu.VbList.Add(ResourceStrings.GetString(82352558))
            pdu.VbList.Add(ResourceStrings.GetString(82346689))
            pdu.VbList.Add(ResourceStrings.GetString(82352505))
            pdu.VbList.Add(ResourceStrings.GetString(82352467))
            pdu.VbList.Add(ResourceStrings.GetString(82351658))
            pdu.VbList.Add(ResourceStrings.GetString(82346378))
            pdu.VbList.Add(ResourceStrings.GetString(82351621))
            pdu.VbList.Add(ResourceStrings.GetString(82353042))
            pdu.VbList.Add(ResourceStrings.GetString(82352092))
            pdu.VbList.Add(ResourceStrings.GetString(82353005))
            pdu.VbList.Add(ResourceStrings.GetString(82352055))
            pdu.VbList.Add(ResourceStrings.GetString(82352964))
            pdu.VbList.Add(ResourceStrings.GetString(82356926))
            pdu.VbList.Add(ResourceStrings.GetString(82353134))

            ' This sends the PDU and waits for the reply. The returned packet becomes the only
            ' source of the values below.
            response = target.Request(pdu, agentParams)

            Finally
                target.Close()
            End Try

            ' Every device value is read with the same three-step late-bound chain: a property of
            ' response, then an indexed property at the given position, then a third property
            ' turned into text. Only the index changes from one read to the next.
            deviceDescription = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' dataSource is a fixed resource string, not a value from the device. It is passed to
            ' SaveSupplyLevel, WriteXMLData and SaveInventoryReport.
            dataSource = ResourceStrings.GetString(82433409)
            Dim deviceUpTime As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim systemName As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString

            statusText = String.Empty
            ' statusText starts out empty. It only gets a value when this code text equals one of
            ' the five resource strings in the Select below; otherwise it reaches
            ' SaveInventoryReport as an empty string.
            statusCode = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString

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

            deviceModel = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim deviceLocation As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Every occurrence of one resource string is removed from the value text before
            ' HexToString is applied. Positions 6 and 7 are handled the same way.
            Dim decodedText1 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedText2 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' This conversion sits outside any inner Try. A value that is not numeric throws here,
            ' the error is not an SnmpException, and so no counter or supply output is produced.
            totalPages = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' Setting colorPages to 0 first means that if the counter block fails before position
            ' 10 is read, the cyan, magenta and yellow lines and saves below use 0 as their page
            ' count.
            colorPages = 0

            ' Each counter line joins device name, serial, readTime and model with the same
            ' separator string, then adds a resource string that tells the counters apart, then
            ' the number. The lines in the next block differ only in that resource string.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82436922) & totalPages)

            ' If any read or conversion here fails, the counter lines after it are skipped, but
            ' lines already added stay in _reportLines. Processing then goes on to the supply
            ' block.
            Try

                Dim monoPages As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82443894) & monoPages)

                colorPages = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82443870) & colorPages)

                Dim thirdCounter As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437526) & thirdCounter)

                Dim fourthCounter As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437538) & fourthCounter)

                Dim fifthCounter As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82390642) & fifthCounter)

                ' This counter is the sum of positions 23 and 24. For example, values of 100 and
                ' 250 produce a line ending in 350.
                Dim summedCounter As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 23), ResourceStrings.GetString(82414521), CallType.Get).ToString) + CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 24), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437485) & summedCounter)

            Catch ex As Exception

                ' Each error entry is framed by the same resource string line before and after.
                ' Between them come timestamped lines for a message, the address and the exception
                ' message, and then GravaLogError is called.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82356582))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            ' The four colors run in a fixed order: black, cyan, magenta, yellow. Each reads its
            ' level from positions 15, 17, 19 and 21 and its maximum from the next position. If
            ' one color fails, the colors after it are skipped, but the earlier ones have already
            ' been added and saved.
            Try

                'black doc
                supplyLevel = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString
                ' Only the level and the maximum come from the device. Serial, unit, type and
                ' color are set from _dh and resource strings and are the same for each color
                ' except the color value itself.
                supplySerial = CStr(_dh.Spl_Serial_Doc)
                supplyUnit = ResourceStrings.GetString(82392178)
                supplyType = _dh.Toner
                supplyMaximum = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Black

                ' The detail line uses the same separator as the report lines. The black line
                ' carries totalPages, while the three color lines carry colorPages.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyUnit & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyMaximum & ResourceStrings.GetString(82438990) & supplyColor)

                ' Each color is saved right after its detail line is added, so an exception in a
                ' later color does not undo this save.
                SaveSupplyLevel(_deviceName, _deviceSerial, readDate, deviceDescription, dataSource, deviceModel, supplyType, supplyColor, supplyLevel, totalPages, supplySerial, supplyMaximum)

                'cyan doc
                supplyLevel = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString
                supplySerial = CStr(_dh.Spl_Serial_Doc)
                supplyUnit = ResourceStrings.GetString(82392178)
                supplyType = _dh.Toner
                supplyMaximum = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Cyan

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82438990) & colorPages & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyUnit & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyMaximum & ResourceStrings.GetString(82438990) & supplyColor)

                ' This passes colorPages rather than totalPages, as do the magenta and yellow
                ' saves.
                SaveSupplyLevel(_deviceName, _deviceSerial, readDate, deviceDescription, dataSource, deviceModel, supplyType, supplyColor, supplyLevel, colorPages, supplySerial, supplyMaximum)

                ' Magenta Doc
                supplyLevel = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19), ResourceStrings.GetString(82414521), CallType.Get).ToString
                supplySerial = CStr(_dh.Spl_Serial_Doc)
                supplyUnit = ResourceStrings.GetString(82392178)
                supplyType = _dh.Toner
                supplyMaximum = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 20), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Magenta

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82438990) & colorPages & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyUnit & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyMaximum & ResourceStrings.GetString(82438990) & supplyColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, readDate, deviceDescription, dataSource, deviceModel, supplyType, supplyColor, supplyLevel, colorPages, supplySerial, supplyMaximum)

                ' Yellow Doc
                supplyLevel = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 21), ResourceStrings.GetString(82414521), CallType.Get).ToString
                supplySerial = CStr(_dh.Spl_Serial_Doc)
                supplyUnit = ResourceStrings.GetString(82392178)
                supplyType = _dh.Toner
                supplyMaximum = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 22), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Yellow

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82438990) & colorPages & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyUnit & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyMaximum & ResourceStrings.GetString(82438990) & supplyColor)

                ' The yellow save is the last step in the supply block. Once it has run, all four
                ' colors have a detail line and a saved record.
                SaveSupplyLevel(_deviceName, _deviceSerial, readDate, deviceDescription, dataSource, deviceModel, supplyType, supplyColor, supplyLevel, colorPages, supplySerial, supplyMaximum)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82353158))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            '
            ' alertas
            Alertas = GetDeviceAlerts(address, community, version)

            ' The events lookup also receives model, name, serial and the total page count read
            ' above.
            Eventos = _deviceEvents.GetDeviceAlerts(address, community, version, deviceModel, _deviceName, _deviceSerial, totalPages)

            Try

                ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped for this
                ' poll.
                WriteXMLData(address, community, version, dataSource, deviceDescription, deviceModel, readTime)

                ' The values passed here come from positions 0–8 of the reply, and fixed strings
                ' fill the rest. statusText may be empty.
                SaveInventoryReport(_deviceName, _deviceSerial, readTime, dataSource, deviceDescription, deviceModel, deviceLocation, systemName, statusText, decodedText1, decodedText2, address, deviceUpTime, fixedText1, fixedText2)

            Catch ex As Exception

                ' Unlike the other error entries, this one records only the message and the
                ' exception text, without the device address.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

        Catch ex As SnmpException

            ' This handler covers SNMP errors from any step not already caught by the inner
            ' blocks, including the request itself. It logs the same framed entry with the
            ' address.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82356482))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub


#End Region

End Class
