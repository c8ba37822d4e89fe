' Polls one printer over SNMP with a single Get request for seventeen OIDs, then turns the answers
' into report lines, a detail line, a supply-level record, alert and event checks, and an
' inventory save. The shared lists _reportLines and _detailLines are cleared at the start and
' refilled here, so each call replaces the previous poll's lines. Values are read from the
' response by position, so the order of the Add calls fixes the meaning of every index used later.
' The counter, supply and save stages each have their own Try that appends a framed entry to
' _errorLog and calls GravaLogError, so a failure in one does not stop the stages after it.
Option Strict Off
Option Explicit On

Imports SnmpSharpNet

Partial Public Class GetData

#Region "Monitoração Detalhada da Impressora"

    ''' <summary>
    ''' _Printer is parsed as an IP address, so it must be an address string. _Version is trimmed
    ''' and upper-cased before it is compared.
    ''' </summary>
    Private Sub PollDevice94(ByVal _Printer As String, ByVal _Community As String, ByVal _Version As String, ByVal _Flag As Boolean)
        Try

            Dim _Response As Object
            Dim _Result As SnmpSharpNet.Pdu

            Dim printerInfo As String
            Dim dateText As String
            Dim statusText As String
            Dim statusCode As String

            Dim agentParams As SnmpSharpNet.AgentParameters

            Dim jobCount As Integer

            Dim manufacturer As String
            Dim model As String
            Dim tonerLevel As String
            Dim tonerText As String
            Dim tonerName As String
            Dim maxLevel As Integer
            Dim colorName As String

            Dim community As SnmpSharpNet.OctetString

            community = New SnmpSharpNet.OctetString(_Community)
            agentParams = New SnmpSharpNet.AgentParameters(community)

            ' These two resource strings are not sent in the request. They are only passed through
            ' to SaveInventoryReport at the end.
            Dim oidList As String = ResourceStrings.GetString(82439336)
            Dim oidList2 As String = ResourceStrings.GetString(82437233)

            ' The timestamp is taken once, so every report and detail line from one poll carries
            ' the same time. The error entries below call Date.Now again and may differ from it.
            dateText = Format(Date.Now, ResourceStrings.GetString(82439080))

            ' Both lists are cleared before the request is sent, so when the SNMP call fails they
            ' stay empty rather than keeping the last poll's data.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Define a versão do SNMP a ser usada (1,2,3)
            Select Case _Version.ToUpper.Trim
                ' If the version string matches none of the three cases, agentParams.Version is
                ' left as the constructor set it.
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    _Response = New SnmpSharpNet.SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    _Response = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    _Response = New SnmpSharpNet.SnmpV3Packet
            End Select

            Dim printerAddress As New SnmpSharpNet.IpAddress(_Printer)
            ' Uses the standard SNMP agent port 161, a 2000 ms timeout and one retry.
            Dim target As New SnmpSharpNet.UdpTarget(printerAddress, 161, 2000, 1)

            ' All values come from this one Get, so a single unanswered OID can fail the whole
            ' request.
            _Result = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            ' Copia as OIDs para a requisição
            _Result.VbList.Add(ResourceStrings.GetString(82386066))
            ' With the line above, seventeen OIDs are added. Later reads use indices 0 to 16 in
            ' this same order, so inserting, removing or reordering an Add shifts the meaning of
            ' every index below.
            _Result.VbList.Add(ResourceStrings.GetString(82347510))
            _Result.VbList.Add(ResourceStrings.GetString(82442456))
            _Result.VbList.Add(ResourceStrings.GetString(82442432))
            _Result.VbList.Add(ResourceStrings.GetString(82357710))
            _Result.VbList.Add(ResourceStrings.GetString(82357666))
            _Result.VbList.Add(ResourceStrings.GetString(82436163))
            _Result.VbList.Add(ResourceStrings.GetString(82436187))
            _Result.VbList.Add(ResourceStrings.GetString(82439498))
            _Result.VbList.Add(ResourceStrings.GetString(82352558))
            _Result.VbList.Add(ResourceStrings.GetString(82353327))
            _Result.VbList.Add(ResourceStrings.GetString(82347246))
            _Result.VbList.Add(ResourceStrings.GetString(82346611))
            _Result.VbList.Add(ResourceStrings.GetString(82442369))
            _Result.VbList.Add(ResourceStrings.GetString(82346378))
            _Result.VbList.Add(ResourceStrings.GetString(82353514))
            _Result.VbList.Add(ResourceStrings.GetString(82353753))

            Try
                ' The packet returned by Request replaces the object created in the version
                ' Select. The Finally closes the socket even when Request throws, and an
                ' SnmpException then reaches the outer Catch.
                _Response = target.Request(_Result, agentParams)
            Finally
                target.Close()
            End Try

            ' Each read chains three late-bound property gets on the response, and the middle one
            ' takes the positional index. Index 0 gives the manufacturer.
            manufacturer = CallByName(CallByName(CallByName(_Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' The model is a fixed resource string, not a value read from the device. The device's
            ' own model string is read separately at index 1.
            model = ResourceStrings.GetString(82433409)

            Dim printerModel As String = CallByName(CallByName(CallByName(_Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Dim serialNumber As String = CallByName(CallByName(CallByName(_Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' OID Status
            statusText = String.Empty
            ' Index 3 is compared as text against five resource values. Any other value leaves
            ' statusText as the empty string set just above.
            statusCode = CallByName(CallByName(CallByName(_Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString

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

            ' The value at index 4 becomes a field in every report and detail line, and it is
            ' passed to the alert, event and save calls.
            printerInfo = CallByName(CallByName(CallByName(_Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' OID DeviceIdentifier
            Dim deviceIdentifier As String = CallByName(CallByName(CallByName(_Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' OID SystemDisplay
            Dim displayText1 As String = HexToString(CallByName(CallByName(CallByName(_Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Both display values, at indices 6 and 7, have a resource substring removed before
            ' HexToString converts them.
            Dim displayText2 As String = HexToString(CallByName(CallByName(CallByName(_Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' This CInt sits outside the inner Try blocks. A non-numeric job count raises a cast
            ' error that the outer Catch, which handles only SnmpException, does not catch.
            jobCount = CInt(CallByName(CallByName(CallByName(_Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' Each report line joins name, serial, date and printer info with the same separator,
            ' then a per-counter label and the number.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + printerInfo + ResourceStrings.GetString(82436922) + CStr(jobCount))

            ' A failed conversion stops the remaining counter lines. Lines already added stay in
            ' _reportLines, and the supply block below still runs.
            Try

                Dim counter1 As Integer = CInt(CallByName(CallByName(CallByName(_Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + printerInfo + ResourceStrings.GetString(82437526) + CStr(counter1))

                Dim counter2 As Integer = CInt(CallByName(CallByName(CallByName(_Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + printerInfo + ResourceStrings.GetString(82437538) + CStr(counter2))

                Dim counter3 As Integer = CInt(CallByName(CallByName(CallByName(_Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + printerInfo + ResourceStrings.GetString(82380239) + CStr(counter3))

                Dim counter4 As Integer = CInt(CallByName(CallByName(CallByName(_Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + printerInfo + ResourceStrings.GetString(82390642) + CStr(counter4))

                ' Indices 15 and 16 are summed into one figure, so responses "120" and "30" give
                ' 150. Index 13 and 14 are skipped here because the supply block reads them.
                Dim counter5 As Integer = CInt(CallByName(CallByName(CallByName(_Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString) + CInt(CallByName(CallByName(CallByName(_Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + printerInfo + ResourceStrings.GetString(82437485) + CStr(counter5))

            Catch ex As Exception

                ' Every error entry has the same shape: a framing line, a timestamped stage
                ' message, the printer address, the exception message and a closing framing line.
                ' GravaLogError is then called.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82353476))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + _Printer)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            Try

                ' The toner level from index 13 is kept as raw text. Only the maximum at index 14
                ' is converted to Integer.
                tonerLevel = CallByName(CallByName(CallByName(_Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString
                tonerText = String.Empty
                Dim extraText As String = String.Empty

                tonerName = _dh.Toner

                maxLevel = CInt(CallByName(CallByName(CallByName(_Response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString)

                colorName = _dh.Color_Black

                ' The detail line has eleven fields. tonerText and extraText are always empty at
                ' this point, and the colour is always _dh.Color_Black.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dateText + ResourceStrings.GetString(82438990) + printerInfo + ResourceStrings.GetString(82438990) + CStr(jobCount) + ResourceStrings.GetString(82438990) + tonerLevel + ResourceStrings.GetString(82438990) + tonerText + ResourceStrings.GetString(82438990) + extraText + ResourceStrings.GetString(82438990) + tonerName + ResourceStrings.GetString(82438990) + CStr(maxLevel) + ResourceStrings.GetString(82438990) + colorName)

                ' The third argument is passed as an empty string, and the same supply values
                ' written to the detail line are saved here.
                SaveSupplyLevel(_deviceName, _deviceSerial, String.Empty, manufacturer, model, printerInfo, tonerName, colorName, tonerLevel, jobCount, tonerText, maxLevel)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82353899))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + _Printer)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            ' Verifica os Status, Alertas e Manutenções do Equipamento
            Alertas = GetDeviceAlerts(_Printer, _Community, _Version)

            ' Verifica os Eventos do Equipamento
            Eventos = _deviceEvents.GetDeviceAlerts(_Printer, _Community, _Version, printerInfo, _deviceName, _deviceSerial, jobCount)

            ' The alert and event lookups above run even when the counter or supply block failed,
            ' and they receive the printerInfo and jobCount read in this call. Inside this Try, a
            ' failure in WriteXMLData skips SaveInventoryReport.
            Try

                ' Grava as informações da Impressora
                WriteXMLData(_Printer, _Community, _Version, model, manufacturer, printerInfo, dateText)

                ' Grava as informações de impressora no SGBD
                SaveInventoryReport(_deviceName, _deviceSerial, dateText, model, manufacturer, printerInfo, deviceIdentifier, _
                        serialNumber, statusText, displayText1, displayText2, _
                        _Printer, printerModel, oidList, oidList2)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' Unlike the other stages, this error entry does not record the printer address.
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' Only SnmpException is handled here, such as from the IP parse or the request. Other
            ' exceptions outside the inner Try blocks propagate to the caller.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82353827))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + _Printer)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

#End Region

End Class
