' Polls one networked printer over SNMP and turns its answers into report lines, inventory data,
' alert and event lists, and error-log entries. A single Get request carries eight OIDs, and the
' model, serial numbers, firmware, status, page count, paper size and unit are read back from the
' response by position. Page counters are then fetched one OID at a time through QueryValueInt and
' summed into scan, copy, mono, colour and A3 totals. _reportLines and _detailLines are cleared at
' the start and filled during the poll, so each call leaves only the current device's lines
' behind. The supply queries and alert collection run before WriteXMLData and SaveInventoryReport,
' which get the values gathered earlier.
Partial Public Class GetData

#Region "Variables"


#End Region

#Region "Methods"

    ''' <summary>
    ''' Only SnmpException is handled at this level. Any other exception type raised before the
    ''' inner Try, such as a failed CInt on the page count, leaves the method to its caller.
    ''' </summary>
    Private Sub PollDevice68(ByVal Ip As String, ByVal Community As String, ByVal Version As String, ByVal DataHora As Boolean)
        Try


            ' The community string is wrapped as an OctetString because AgentParameters takes it
            ' in that form.
            Dim dDispositivoIP As New SnmpSharpNet.OctetString(Community)
            'Create target parameters
            Dim dAgentParameters As New SnmpSharpNet.AgentParameters(dDispositivoIP)
            ' dNumeroSerieOID and dDispositivo are not used in the polling itself. They are only
            ' handed on to SaveInventoryReport at the end.
            Dim dNumeroSerieOID As String = ResourceStrings.GetString(82443000)
            Dim dDispositivo As String = ResourceStrings.GetString(82437233)
            ' dData goes into every report line and the inventory save. dHora is only passed to
            ' the supply queries.
            Dim dData As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim dHora As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Both lists are shared fields, so clearing them here keeps lines from an earlier
            ' device out of this device's output.
            _reportLines.Clear()
            _detailLines.Clear()

            Dim dPacoteRecebido As Object

            ' The version text is trimmed and upper-cased before matching, so casing and padding
            ' do not matter. Each case sets both the protocol version and the matching packet
            ' type.
            Select Case Version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    dAgentParameters.Version = SnmpSharpNet.SnmpVersion.Ver1
                    dPacoteRecebido = New SnmpSharpNet.SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    dAgentParameters.Version = SnmpSharpNet.SnmpVersion.Ver2
                    dPacoteRecebido = New SnmpSharpNet.SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    dAgentParameters.Version = SnmpSharpNet.SnmpVersion.Ver3
                    dPacoteRecebido = New SnmpSharpNet.SnmpV3Packet()
            End Select

            'Identify the SNMP agent
            Dim dAddress As New SnmpSharpNet.IpAddress(Ip)
            'Construct the target
            Dim dTarget As New SnmpSharpNet.UdpTarget(CType(dAddress, System.Net.IPAddress), 161, 2000, 1)

            'Define Oids that will be queried and placed in a pdu
            Dim dOIDs As New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
            ' The target set up above sends to UDP port 161 with a 2000 ms timeout and one retry.
            ' This PDU collects the eight OIDs for one Get request.
            With dOIDs
                'Add Oids to the PDU.
                .VbList.Add(ResourceStrings.GetString(82401073))

                ' The order of these additions matters, because the values are later read back by
                ' positions 0 to 7 in the response.
                .VbList.Add(ResourceStrings.GetString(82392063))
                .VbList.Add(ResourceStrings.GetString(82391976))
                .VbList.Add(ResourceStrings.GetString(82439209))
                .VbList.Add(ResourceStrings.GetString(82436139))
                .VbList.Add(ResourceStrings.GetString(82408234))
                .VbList.Add(ResourceStrings.GetString(82436187))
                .VbList.Add(ResourceStrings.GetString(82436163))

                'Make an SNMP request
                Try
                    ' The returned packet replaces the placeholder made in the version switch, so
                    ' every later late-bound read works on the agent's reply.
                    dPacoteRecebido = dTarget.Request(dOIDs, dAgentParameters)
                Finally
                    ' Closing in Finally releases the UDP target even when the request throws,
                    ' before the SnmpException reaches the outer handler.
                    dTarget.Close()
                End Try
            End With

            ' The device name here comes from a resource string, not from the device. The report
            ' lines use the _deviceName field instead.
            Dim dDeviceName As String = ResourceStrings.GetString(82408263)
            ' Each value is read through three nested late-bound CallByName calls, and the middle
            ' call takes a position index. Index 0 gives the model, 3 the firmware, 2 and 1 the
            ' two serial values, and 5 the page count.
            Dim dModelName As String = CallByName(CallByName(CallByName(dPacoteRecebido, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' The install date is never read from the device and reaches SaveInventoryReport as an
            ' empty string.
            Dim dInstallDate As String = String.Empty
            Dim dFirmware As String = CallByName(CallByName(CallByName(dPacoteRecebido, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim dSerialNumber As String = CallByName(CallByName(CallByName(dPacoteRecebido, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim dNumeroSerie As String = CallByName(CallByName(CallByName(dPacoteRecebido, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' CInt throws if the value's text is not numeric, and that exception is not an
            ' SnmpException.
            Dim dPageCount As Integer = CInt(CallByName(CallByName(CallByName(dPacoteRecebido, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            ' Positions 6 and 7 have three resource-defined substrings removed from their text
            ' before HexToString decodes what remains.
            Dim dPaperSize As String = HexToString(CallByName(CallByName(CallByName(dPacoteRecebido, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim dUnidadeMedida As String = HexToString(CallByName(CallByName(CallByName(dPacoteRecebido, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim dStatusPrinter As String = String.Empty


            ' Position 4 is matched against five resource-defined raw values, each mapped to its
            ' own status text. A value that matches none leaves dStatusPrinter empty.
            Select Case CallByName(CallByName(CallByName(dPacoteRecebido, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
                Case Is = ResourceStrings.GetString(82437027)
                    dStatusPrinter = ResourceStrings.GetString(82436987)
                Case Is = ResourceStrings.GetString(82437019)
                    dStatusPrinter = ResourceStrings.GetString(82436983)
                Case Is = ResourceStrings.GetString(82437011)
                    dStatusPrinter = ResourceStrings.GetString(82436965)
                Case Is = ResourceStrings.GetString(82437003)
                    dStatusPrinter = ResourceStrings.GetString(82436958)
                Case Is = ResourceStrings.GetString(82436995)
                    dStatusPrinter = ResourceStrings.GetString(82436943)
            End Select

            ' Every report line has the same prefix: device name, device serial, date and serial
            ' value, joined by one separator. Only the label and count after it change.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dData & ResourceStrings.GetString(82438990) & dNumeroSerie & ResourceStrings.GetString(82436922) & dPageCount)

            Dim PrintPag As Integer = 0
            Dim Mono As Integer = 0
            Dim Color As Integer = 0
            Dim Copy As Integer = 0
            Dim Scan As Integer = 0
            Dim ColorA3 As Integer = 0
            Dim ScanA3 As Integer = 0

            ' Each QueryValueInt call is a separate query for one OID. Scan is the sum of two such
            ' counters.
            Scan = QueryValueInt(Ip, Community, Version, ResourceStrings.GetString(82408471)) + _
            QueryValueInt(Ip, Community, Version, ResourceStrings.GetString(82409131))
            ' Copy is whatever the total page count does not give to scanning. For example, a page
            ' count of 1000 and a Scan of 300 give Copy = 700.
            Copy = dPageCount - Scan

            ' Mono adds six separate counters.
            Mono = QueryValueInt(Ip, Community, Version, ResourceStrings.GetString(82409081)) + _
                        QueryValueInt(Ip, Community, Version, ResourceStrings.GetString(82408883)) + _
                        QueryValueInt(Ip, Community, Version, ResourceStrings.GetString(82409047)) + _
                        QueryValueInt(Ip, Community, Version, ResourceStrings.GetString(82408997)) + _
                        QueryValueInt(Ip, Community, Version, ResourceStrings.GetString(82409459)) + _
                        QueryValueInt(Ip, Community, Version, ResourceStrings.GetString(82409409))

            ' Colour adds two counters.
            Color = QueryValueInt(Ip, Community, Version, ResourceStrings.GetString(82409375)) + _
            QueryValueInt(Ip, Community, Version, ResourceStrings.GetString(82408933))

            ' PrintPag is the sum of the colour and mono totals, for example 200 + 500 = 700. It
            ' is not taken from the device's total page count.
            PrintPag = Color + Mono
            ColorA3 = QueryValueInt(Ip, Community, Version, ResourceStrings.GetString(82409325))
            ScanA3 = QueryValueInt(Ip, Community, Version, ResourceStrings.GetString(82409273))

            ' This A3 counter is queried on its own and written to the report directly.
            Dim ColorScanA3 As Integer = QueryValueInt(Ip, Community, Version, ResourceStrings.GetString(82348143))

            ' Eight more report lines follow the page-count line, one for each derived or queried
            ' counter.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dData & ResourceStrings.GetString(82438990) & dNumeroSerie & ResourceStrings.GetString(82443894) & Scan)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dData & ResourceStrings.GetString(82438990) & dNumeroSerie & ResourceStrings.GetString(82443870) & Copy)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dData & ResourceStrings.GetString(82438990) & dNumeroSerie & ResourceStrings.GetString(82379870) & ColorScanA3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dData & ResourceStrings.GetString(82438990) & dNumeroSerie & ResourceStrings.GetString(82380239) & PrintPag)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dData & ResourceStrings.GetString(82438990) & dNumeroSerie & ResourceStrings.GetString(82380222) & Color)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dData & ResourceStrings.GetString(82438990) & dNumeroSerie & ResourceStrings.GetString(82380196) & Mono)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dData & ResourceStrings.GetString(82438990) & dNumeroSerie & ResourceStrings.GetString(82390642) & ScanA3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dData & ResourceStrings.GetString(82438990) & dNumeroSerie & ResourceStrings.GetString(82437485) & ColorA3)


            ' Each of the twelve calls covers one supply, named by three resource-string keys and
            ' the two values after them. All of them share the same page count, copy count, time,
            ' model and serial data.
            QueryTonerLevels(Ip, Community, Version, dHora, dPageCount, Copy, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, dModelName, dDeviceName, _deviceSerial, dNumeroSerie)
            QueryTonerLevels(Ip, Community, Version, dHora, dPageCount, Copy, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, dModelName, dDeviceName, _deviceSerial, dNumeroSerie)
            QueryTonerLevels(Ip, Community, Version, dHora, dPageCount, Copy, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, dModelName, dDeviceName, _deviceSerial, dNumeroSerie)
            QueryTonerLevels(Ip, Community, Version, dHora, dPageCount, Copy, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, dModelName, dDeviceName, _deviceSerial, dNumeroSerie)
            ' For these calls the value in the supply-kind position is converted with CStr before
            ' it is passed.
            QueryTonerLevels(Ip, Community, Version, dHora, dPageCount, Copy, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), CStr(_dh.Konica_Imaging_Unit), _dh.Color_Cyan, dModelName, dDeviceName, _deviceSerial, dNumeroSerie)
            QueryTonerLevels(Ip, Community, Version, dHora, dPageCount, Copy, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), CStr(_dh.Konica_Imaging_Unit), _dh.Color_Magenta, dModelName, dDeviceName, _deviceSerial, dNumeroSerie)
            QueryTonerLevels(Ip, Community, Version, dHora, dPageCount, Copy, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), CStr(_dh.Konica_Imaging_Unit), _dh.Color_Yellow, dModelName, dDeviceName, _deviceSerial, dNumeroSerie)
            QueryTonerLevels(Ip, Community, Version, dHora, dPageCount, Copy, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Black, dModelName, dDeviceName, _deviceSerial, dNumeroSerie)
            QueryTonerLevels(Ip, Community, Version, dHora, dPageCount, Copy, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Developer, _dh.Color_Black, dModelName, dDeviceName, _deviceSerial, dNumeroSerie)
            QueryTonerLevels(Ip, Community, Version, dHora, dPageCount, Copy, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.Fuser, _dh.Color_Na, dModelName, dDeviceName, _deviceSerial, dNumeroSerie)
            QueryTonerLevels(Ip, Community, Version, dHora, dPageCount, Copy, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), CStr(_dh.Konica_Transfer_Belt_Unit), _dh.Color_Na, dModelName, dDeviceName, _deviceSerial, dNumeroSerie)
            QueryTonerLevels(Ip, Community, Version, dHora, dPageCount, Copy, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), _dh.Transfer_Roller, _dh.Color_Na, dModelName, dDeviceName, _deviceSerial, dNumeroSerie)

            ' Alertas comes from this class's own GetDeviceAlerts. Eventos comes from
            ' _deviceEvents, which also receives the serial values and page count.
            Alertas = GetDeviceAlerts(Ip, Community, Version)
            Eventos = _deviceEvents.GetDeviceAlerts(Ip, Community, Version, dNumeroSerie, _deviceName, _deviceSerial, dPageCount)

            ' Failures while writing the XML or saving the inventory are logged here. The report
            ' lines, supply queries and alerts above have already finished by then.
            Try
                WriteXMLData(Ip, Community, Version, dDeviceName, dModelName, dNumeroSerie, dData)
                SaveInventoryReport(_deviceName, _deviceSerial, dData, dDeviceName, dModelName, dNumeroSerie, dInstallDate, dFirmware, dStatusPrinter, dUnidadeMedida, dPaperSize, Ip, dSerialNumber, dNumeroSerieOID, dDispositivo)
            Catch ex As Exception
                ' Each error block is framed by the same line before and after, and holds a
                ' timestamped heading, the IP and the exception message. GravaLogError is then
                ' called to write out the accumulated _errorLog.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ip)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' SNMP failures anywhere in the poll end here. This block is built the same way as the
            ' inner one but uses its own heading text.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82348092))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ip)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub


#End Region


End Class
