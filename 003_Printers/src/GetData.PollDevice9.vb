' Polls one printer over SNMP, builds per-device report and supply-detail lines, stores supply
' levels and an inventory record, and collects alerts and events. A single Get request fetches
' fifteen values, which are read back by their position in the response through late-bound
' property lookups. A few more values come from separate QueryValueInt and QueryValueText calls.
' The shared _reportLines and _detailLines buffers are cleared first and then filled for this
' device only. SNMP failures and failures while writing the inventory are recorded in _errorLog
' and flushed through GravaLogError.
Imports System.Management
Imports System.ServiceProcess
Imports System.Data.SqlClient
Imports SnmpSharpNet
Imports System.Net

Partial Public Class GetData


#Region " Coleta SNMP v3 "

#Region " Coleta "

    ''' <summary>
    ''' The flag parameter is not read anywhere in this method. Exceptions other than SnmpException
    ''' raised outside the inner Try blocks are not caught here and reach the caller.
    ''' </summary>
    Private Sub PollDevice9(ByVal host As String, ByVal community As String, ByVal version As String, ByVal flag As Boolean)

        Try

            ' Declared as Object so that the response can be read through CallByName. The packet
            ' created in the version Select is replaced by whatever target.Request returns.
            Dim packet As Object

            ' The community string is wrapped in an OctetString and becomes the credential in
            ' agentParams for every request this method makes.
            Dim communityString As New OctetString(community) 'Criação parametros de leitura
            Dim agentParams As New AgentParameters(communityString)

            Dim resultOIDcdf, resultOIDcde As String

            ' These two resource values are not used in any other way. They are handed unchanged
            ' to SaveInventoryReport at the end.
            resultOIDcdf = ResourceStrings.GetString(82439336)
            resultOIDcde = ResourceStrings.GetString(82439333)

            ' timestamp goes into every report and detail line and into the inventory record.
            ' shortDate is used only by SaveSupplyLevel.
            Dim timestamp As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim shortDate As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Both buffers are instance state shared with other methods. Clearing them here keeps
            ' lines from a previously polled device out of this device's output.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The version text is matched after upper-casing and trimming. If no case matches,
            ' agentParams keeps its default version and packet stays Nothing until the request
            ' assigns it.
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

            Dim agentAddress As New SnmpSharpNet.IpAddress(host)
            ' SNMP agent port 161, a 2000 ms timeout and one retry.
            Dim target As New UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)

            ' The order of these additions fixes the response index of each value. Index 0 is read
            ' as model, 1 as pageTotal, 2 serial, 3 colour mode, 4 deviceLabel, 5 colorPages, 6
            ' and 7 hex-decoded values, 8 totalPages, 12 supply description, 13 maximum level and
            ' 14 current level.
            Dim request As New Pdu(PduType.Get) 'Coleta
            request.VbList.Add(ResourceStrings.GetString(82412720))
            request.VbList.Add(ResourceStrings.GetString(82326636))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82392063))
            request.VbList.Add(ResourceStrings.GetString(82329601))
            request.VbList.Add(ResourceStrings.GetString(82397990))
            request.VbList.Add(ResourceStrings.GetString(82439233))
            request.VbList.Add(ResourceStrings.GetString(82327039))
            request.VbList.Add(ResourceStrings.GetString(82327039))
            request.VbList.Add(ResourceStrings.GetString(82327039))
            request.VbList.Add(ResourceStrings.GetString(82327039))
            request.VbList.Add(ResourceStrings.GetString(82439468))
            request.VbList.Add(ResourceStrings.GetString(82439425))
            request.VbList.Add(ResourceStrings.GetString(82439906))
            ' Close sits in Finally, so the socket is released even when Request throws. An
            ' SnmpException then lands in the outer handler.
            Try
                packet = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try

            ' Each value is read by three chained late-bound Get calls whose member names come
            ' from resource strings. The middle call takes the response index, so 0 here is the
            ' first value added to VbList.
            Dim model As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' A fixed resource value passed to SaveSupplyLevel, WriteXMLData and
            ' SaveInventoryReport.
            Dim defaultValue As String = ResourceStrings.GetString(82326873)
            Dim pageTotal As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim serial As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Dim colorModeName As String = String.Empty
            Dim colorMode As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Translates the raw colour-mode value into a display name. A value matching none of
            ' the five cases leaves colorModeName empty.
            Select Case colorMode
                Case ResourceStrings.GetString(82437027) : colorModeName = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019) : colorModeName = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011) : colorModeName = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003) : colorModeName = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995) : colorModeName = ResourceStrings.GetString(82436943)
            End Select

            Dim deviceLabel As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim colorPages As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' A resource-defined substring is removed from the raw text before HexToString decodes
            ' it. The same is done for index 7 on the next line.
            Dim hexValue As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim macAddress As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' CInt throws if the value is not numeric. That exception is not an SnmpException, so
            ' it leaves the method unlogged.
            Dim totalPages As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' Fetched with its own request through QueryValueInt rather than from the batched
            ' packet.
            Dim extraCounter As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82327058))

            ' Both summary lines share the same prefix and separators. They differ only in the
            ' resource label and the counter appended at the end.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceLabel & ResourceStrings.GetString(82436922) & totalPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceLabel & ResourceStrings.GetString(82390642) & extraCounter)

            ' Any failure in this block, such as a cast error or a zero maximum, is swallowed. In
            ' that case no toner detail line is added and no supply level is saved, while the
            ' waste block still runs.
            Try

                Dim supplyDescription As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString
                Dim supplyColor As String = String.Empty
                Dim supplyPart As String = String.Empty
                Dim supplyName As String = _dh.Toner
                ' Current level is at index 14 and maximum at index 13. This is the reverse of the
                ' order in which they appear in the request.
                Dim currentLevel As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                Dim maximumLevel As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                ' Division with / yields a Double before scaling, so current 37 and maximum 50
                ' give 0.74 * 100 = 74. A current of 1 over a maximum of 3 gives 33.33, which CInt
                ' rounds to 33. A maximum of 0 throws and is caught below.
                Dim levelPercent As Integer = CInt(CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
                Dim colorName As String = _dh.Color_Black

                ' Field order in the detail line is device, serial, time, label, total pages,
                ' description, colour, part, name, percent and colour name. Colour and part are
                ' always empty here.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceLabel & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyColor & ResourceStrings.GetString(82438990) & supplyPart & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & levelPercent & ResourceStrings.GetString(82438990) & colorName)

                ' The argument order differs from the detail line. Note where supplyDescription
                ' and supplyColor sit before changing either side.
                SaveSupplyLevel(_deviceName, _deviceSerial, shortDate, model, defaultValue, deviceLabel, supplyName, colorName, supplyDescription, totalPages, supplyColor, levelPercent)

            Catch ex As Exception

            End Try
            ' Runs independently of the toner block, so a failure in either one does not prevent
            ' the other.
            Try

                Dim wasteDescription As String = QueryValueText(host, community, version, ResourceStrings.GetString(82442279))
                Dim wasteColor As String = String.Empty
                Dim wastePart As String = String.Empty
                Dim wasteName As String = _dh.Waste_Toner
                ' The waste level is stored exactly as returned by QueryValueInt, with no
                ' percentage scaling like the toner level.
                Dim wasteLevel As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82442715))
                Dim wasteColorName As String = _dh.Color_Na

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceLabel & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & wasteDescription & ResourceStrings.GetString(82438990) & wasteColor & ResourceStrings.GetString(82438990) & wastePart & ResourceStrings.GetString(82438990) & wasteName & ResourceStrings.GetString(82438990) & wasteLevel & ResourceStrings.GetString(82438990) & wasteColorName)

                SaveSupplyLevel(_deviceName, _deviceSerial, shortDate, model, defaultValue, deviceLabel, wasteName, wasteColorName, wasteDescription, totalPages, wasteColor, wasteLevel)

            Catch ex As Exception

            End Try

            ' Alerts are read directly through GetDeviceAlerts, while events come from
            ' _deviceEvents, which also receives the label, identity and page total.
            Alertas = GetDeviceAlerts(host, community, version)

            Eventos = _deviceEvents.GetDeviceAlerts(host, community, version, deviceLabel, _deviceName, _deviceSerial, totalPages)

            ' If either the XML write or the inventory save throws, a framed four-line entry with
            ' the exception message is appended and flushed right away.
            Try

                ' WriteXMLData runs before SaveInventoryReport, so an exception here skips the
                ' inventory save entirely.
                WriteXMLData(host, community, version, defaultValue, model, deviceLabel, timestamp)

                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, defaultValue, model, deviceLabel, colorPages, serial, colorModeName, hexValue, macAddress, host, pageTotal, resultOIDcdf, resultOIDcde)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

        Catch ex As SnmpException

            ' Reached when the batched request, or an SNMP call outside the inner handlers, fails.
            ' The framed entry records the host and the exception message before GravaLogError
            ' flushes it.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82326791))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

    End Sub

#End Region

#End Region

End Class
