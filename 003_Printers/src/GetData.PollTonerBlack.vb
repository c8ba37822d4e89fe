' Polls a printer over SNMP and turns the answer into report lines, an XML record and an inventory
' report. There are two variants: one for black-only devices and one for colour devices that also
' reads toner data and alerts. Both follow the same path. They build community and version
' parameters, send one Get request for a fixed list of OIDs, and read the answers by position.
' They then map the status code to text and fill the shared _reportLines. Finally they call the
' HP_TonerOnly_* helper, write the XML and save the inventory. Both clear _reportLines at the
' start and report failures through _errorLog and GravaLogError.
Imports SnmpSharpNet
Imports System.Data.SqlClient
Imports TorneRo.Resources.Library
Imports System.Xml
Imports System.Management
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Net.NetworkInformation

Partial Public Class GetData

    ''' <summary>
    ''' Polls a black-only device with a single Get request and records its status, MAC, serial,
    ''' model and two page counters. The corr argument is not read anywhere in the method.
    ''' </summary>
    Private Sub PollTonerBlack(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal corr As Boolean)
        Try

            Dim inputVersion As Object
            Dim result As Pdu
            Dim statusImpressora, mod_eq, Status As String
            Dim param As SnmpSharpNet.AgentParameters
            Dim dataReadingTime, dev_status As String
            Dim paginasImpressas As Integer
            Dim firm As String


            ' The community string becomes the credential in AgentParameters, and every request in
            ' this method is sent with it.
            Dim com As New SnmpSharpNet.OctetString(community)
            param = New SnmpSharpNet.AgentParameters(com)

            ' Brand and model labels come from resources rather than from the device, and they are
            ' only passed on to SaveInventoryReport.
            Dim marca As String = ResourceStrings.GetString(82439336)
            Dim modelo As String = ResourceStrings.GetString(82439333)


            ' One timestamp is taken here and reused in every report line, the XML write and the
            ' inventory save, so all records of one poll carry the same reading time.
            dataReadingTime = Microsoft.VisualBasic.Format(Date.Now, ResourceStrings.GetString(82439080))
            ' _reportLines is shared class state, so the lines from any earlier poll are discarded
            ' before this device's lines are added.
            _reportLines.Clear()

            ' The version text is trimmed and upper-cased before matching, so input like " v2c "
            ' still matches its resource value. If nothing matches, param keeps its default
            ' version.
            Select Case version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver1
                    inputVersion = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    inputVersion = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)

                    param.Version = SnmpVersion.Ver3
                    inputVersion = New SnmpV3Packet
            End Select


            Dim agent As New SnmpSharpNet.IpAddress(ip)
            ' The target is the agent's standard SNMP port 161, with a 2000 ms timeout and one
            ' retry.
            Dim target As New UdpTarget(agent, 161, 2000, 1)
            result = New Pdu(PduType.Get)

            ' The reply's VbList is read by position in the same order as these Add calls.
            ' Inserting or reordering an OID here shifts every index read below.
            result.VbList.Add(ResourceStrings.GetString(82386066))
            result.VbList.Add(ResourceStrings.GetString(82439233))
            result.VbList.Add(ResourceStrings.GetString(82442456))
            result.VbList.Add(ResourceStrings.GetString(82442432))
            result.VbList.Add(ResourceStrings.GetString(82436163))
            result.VbList.Add(ResourceStrings.GetString(82436187))
            result.VbList.Add(ResourceStrings.GetString(82377100))
            result.VbList.Add(ResourceStrings.GetString(82439498))
            result.VbList.Add(ResourceStrings.GetString(82390088))

            ' The Finally closes the UDP socket even when the request throws. The exception then
            ' still reaches the outer SnmpException handler.
            Try
                inputVersion = target.Request(result, param)
            Finally
                target.Close()
            End Try

            ' Index 0 is the device status text, 1 the MAC, 2 the serial, 3 the status code, 8 the
            ' model, and 6 and 7 the two page counters.
            dev_status = inputVersion.Pdu.VbList(0).Value.ToString
            firm = ResourceStrings.GetString(82433432)
            Dim mac As String = inputVersion.Pdu.VbList(1).Value.ToString
            Dim serie As String = inputVersion.Pdu.VbList(2).Value.ToString
            mod_eq = inputVersion.Pdu.VbList(8).Value.ToString
            ' CInt throws an InvalidCastException if the counter is not numeric. That is not an
            ' SnmpException, so it leaves this method without being logged here.
            paginasImpressas = CInt(inputVersion.Pdu.VbList(6).Value.ToString)
            Dim contador2 As Integer = CInt(inputVersion.Pdu.VbList(7).Value.ToString)
            statusImpressora = String.Empty
            Status = inputVersion.Pdu.VbList(3).Value.ToString

            ' Maps the raw status code to display text. A code outside the five listed cases
            ' leaves statusImpressora empty, and that empty value is what gets saved.
            Select Case Status
                Case ResourceStrings.GetString(82437027)
                    statusImpressora = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    statusImpressora = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    statusImpressora = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    statusImpressora = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    statusImpressora = ResourceStrings.GetString(82436943)
            End Select

            ' Each report line joins name, serial, timestamp and model with the same separator,
            ' then a counter label and the number. For example, 12345 pages makes the first line
            ' end in that label followed by 12345.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataReadingTime & ResourceStrings.GetString(82438990) & mod_eq & ResourceStrings.GetString(82436922) & paginasImpressas)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataReadingTime & ResourceStrings.GetString(82438990) & mod_eq & ResourceStrings.GetString(82381431) & contador2)

            ' The page count is passed in both counter positions of this helper.
            HP_TonerOnly_Black_SNMP(ip, community, version, _deviceName, _deviceSerial, dev_status, mod_eq, paginasImpressas, paginasImpressas)

            ' Save failures are logged here and do not discard the lines already in _reportLines.
            ' If the XML write throws, SaveInventoryReport is skipped.
            Try
                'Grava no arquivo XML
                WriteXMLData(ip, community, version, firm, dev_status, mod_eq, dataReadingTime)
                ' The black-only variant has no toner data, so the toner serial, toner and colour
                ' arguments are empty strings.
                SaveInventoryReport(_deviceName, _deviceSerial, dataReadingTime, firm, dev_status, mod_eq, String.Empty, serie, statusImpressora, String.Empty, String.Empty, ip, mac, marca, modelo)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Microsoft.VisualBasic.Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Microsoft.VisualBasic.Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try


        Catch ex As SnmpException
            ' The failure entry is framed by two identical delimiter lines. It then records a
            ' timestamped message, the IP and the exception text, and GravaLogError is called
            ' after the entries are queued.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Microsoft.VisualBasic.Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82377048))
            _errorLog.Add(Microsoft.VisualBasic.Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Microsoft.VisualBasic.Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    ''' <summary>
    ''' Polls a colour device in one Get request of twelve OIDs. It reads status, MAC, serial,
    ''' hex-encoded toner fields, model and four counters. It then adds device alerts and events
    ''' before saving.
    ''' </summary>
    Private Sub PollTonerAllColors(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal corr As Boolean)
        Try

            Dim inputVersion As Object
            Dim result As Pdu
            Dim mod_eq, dataReadingTime, statusImpressora, Status As String
            Dim param As SnmpSharpNet.AgentParameters
            Dim dev_status As String
            Dim paginasImpressas As Integer
            Dim firm As String
            Dim nivel As Integer


            Dim com As New SnmpSharpNet.OctetString(community)
            param = New SnmpSharpNet.AgentParameters(com)

            ' Uses a different brand resource than the black-only variant, while the model label
            ' resource is the same.
            Dim marca As String = ResourceStrings.GetString(82443000)
            Dim modelo As String = ResourceStrings.GetString(82439333)


            dataReadingTime = Microsoft.VisualBasic.Format(Date.Now, ResourceStrings.GetString(82439080))
            _reportLines.Clear()

            Select Case version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver1
                    inputVersion = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    inputVersion = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)

                    param.Version = SnmpVersion.Ver3
                    inputVersion = New SnmpV3Packet
            End Select


            Dim agent As New SnmpSharpNet.IpAddress(ip)
            Dim target As New UdpTarget(agent, 161, 2000, 1)
            result = New Pdu(PduType.Get)

            ' Reply positions are 0 status text, 1 MAC, 2 serial, 3 status code, 4 to 6 hex toner
            ' fields, 7 model and 8 to 11 numeric counters. Reordering these Add calls breaks the
            ' index reads below.
            result.VbList.Add(ResourceStrings.GetString(82386066))
            result.VbList.Add(ResourceStrings.GetString(82439233))
            result.VbList.Add(ResourceStrings.GetString(82442456))
            result.VbList.Add(ResourceStrings.GetString(82442432))
            result.VbList.Add(ResourceStrings.GetString(82370581))
            result.VbList.Add(ResourceStrings.GetString(82371058))
            result.VbList.Add(ResourceStrings.GetString(82370789))
            result.VbList.Add(ResourceStrings.GetString(82390088))
            result.VbList.Add(ResourceStrings.GetString(82370678))
            result.VbList.Add(ResourceStrings.GetString(82372839))
            result.VbList.Add(ResourceStrings.GetString(82372784))
            result.VbList.Add(ResourceStrings.GetString(82372749))

            Try
                ' A timeout or protocol error from Request is handled by the outer SnmpException
                ' catch, and the socket is closed first either way.
                inputVersion = target.Request(result, param)
            Finally
                target.Close()
            End Try

            dev_status = inputVersion.Pdu.VbList(0).Value.ToString
            firm = ResourceStrings.GetString(82433432)
            Dim mac As String = inputVersion.Pdu.VbList(1).Value.ToString
            Dim serie As String = inputVersion.Pdu.VbList(2).Value.ToString
            statusImpressora = String.Empty
            Status = inputVersion.Pdu.VbList(3).Value.ToString

            Select Case Status
                Case ResourceStrings.GetString(82437027)
                    statusImpressora = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    statusImpressora = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    statusImpressora = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    statusImpressora = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    statusImpressora = ResourceStrings.GetString(82436943)
            End Select

            ' Three resource-defined substrings are removed from the raw value before HexToString
            ' decodes the remaining text. The same cleanup is applied to all three toner fields,
            ' so a change to it must be made on each line.
            Dim toner As String = HexToString(inputVersion.Pdu.VbList(4).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim col_toner As String = HexToString(inputVersion.Pdu.VbList(5).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim num_serie_toner As String = HexToString(inputVersion.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            mod_eq = inputVersion.Pdu.VbList(7).Value.ToString
            ' Positions 8, 9, 10 and 11 are all converted with CInt. Any non-numeric value throws
            ' outside the SnmpException handler, and no report lines are written in that case.
            paginasImpressas = CInt(inputVersion.Pdu.VbList(8).Value.ToString)
            Dim contador2 As Integer = CInt(inputVersion.Pdu.VbList(9).Value.ToString)
            ' nivel comes from position 10, and it is the value later passed to
            ' HP_TonerOnly_BCMY_SNMP as its last argument.
            nivel = CInt(inputVersion.Pdu.VbList(10).Value.ToString)
            Dim contador4 As Integer = CInt(inputVersion.Pdu.VbList(11).Value.ToString)

            ' Four lines are built, one per counter. All share the same prefix fields and differ
            ' only in their label resource and value.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataReadingTime & ResourceStrings.GetString(82438990) & mod_eq & ResourceStrings.GetString(82436922) & paginasImpressas)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataReadingTime & ResourceStrings.GetString(82438990) & mod_eq & ResourceStrings.GetString(82443894) & contador2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataReadingTime & ResourceStrings.GetString(82438990) & mod_eq & ResourceStrings.GetString(82443870) & nivel)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataReadingTime & ResourceStrings.GetString(82438990) & mod_eq & ResourceStrings.GetString(82390642) & contador4)

            '''''''BCMY TONERS'''''

            HP_TonerOnly_BCMY_SNMP(ip, community, version, _deviceName, _deviceSerial, dev_status, mod_eq, paginasImpressas, nivel)

            '''''''''

            '-------------------Pega Alertas ------------------------------------------------------------------
            Alertas = GetDeviceAlerts(ip, community, version)
            ' Alerts and events are fetched before saving. Any exception from either skips the XML
            ' write and SaveInventoryReport.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, mod_eq, _deviceName, _deviceSerial, paginasImpressas)
            '--------------------------------------------------------------------------------------------------

            Try
                'Grava no arquivo XML
                WriteXMLData(ip, community, version, firm, dev_status, mod_eq, dataReadingTime)
                ' Unlike the black-only variant, the decoded toner serial, toner and colour values
                ' are saved here. Alertas and Eventos have already been set by this point.
                SaveInventoryReport(_deviceName, _deviceSerial, dataReadingTime, firm, dev_status, mod_eq, num_serie_toner, serie, statusImpressora, toner, col_toner, ip, mac, marca, modelo)


            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Microsoft.VisualBasic.Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Microsoft.VisualBasic.Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' The framing matches the black-only handler, but this one uses a different message
            ' resource so the two log entries can be told apart.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Microsoft.VisualBasic.Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82377181))
            _errorLog.Add(Microsoft.VisualBasic.Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Microsoft.VisualBasic.Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub
End Class
