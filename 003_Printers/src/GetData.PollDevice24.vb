' Polls one printer over SNMP and turns the replies into report lines, supply-level records,
' alerts, events and an inventory record. One SNMP Get is sent first; then each value is read
' separately through QueryValueText or QueryValueInt, and an HTTP page from the same host supplies
' one more page total. Results go into the shared _reportLines and _detailLines lists, which are
' emptied at the start of each poll, and errors go into _errorLog before GravaLogError is called.
' The color, web and supply sections each sit in their own Try block, so a failure there does not
' stop the steps after it; only an SnmpException from the remaining steps ends the poll early, in
' the outer handler.
#Region "Imports"

Imports SnmpSharpNet

#End Region

Partial Public Class GetData

#Region "Declarations"

#End Region

#Region "Methods"

    ''' <summary>
    ''' host is used both as the SNMP agent address and inside the web URL, so it must parse as an
    ''' IP address. version selects the SNMP version, and community is the read community for every
    ''' query.
    ''' </summary>
    Private Sub PollDevice24(ByVal host As String, ByVal community As String, ByVal version As String, ByVal flag As Boolean)
        Try
            Dim requestPdu As Pdu
            Dim colorPages As Integer
            Dim hostName, timestamp As String
            Dim totalPages As Integer
            Dim statusText As String
            Dim supplyName As String
            Dim supplyLevel As Integer
            Dim statusCode As String
            Dim agentParams As AgentParameters
            Dim deviceDescription, deviceType As String
            Dim serialDoc As String
            Dim extraInfo As String
            Dim colorName As String
            Dim versionText As String
            Dim webLines() As String
            Dim lineIndex As Integer
            Dim dateText As String
            ' The community is wrapped as an OctetString because AgentParameters takes it in that
            ' form; the same raw community string is also passed on to every QueryValue call.
            Dim communityString As OctetString = New OctetString(community)
            agentParams = New AgentParameters(communityString)
            ' stationVersion and macAddress are fixed resource values, not read from the device;
            ' they are passed through unchanged to SaveInventoryReport at the end.
            Dim stationVersion As String = ResourceStrings.GetString(82443000)
            Dim macAddress As String = ResourceStrings.GetString(82437233)
            '###############################################################################################
            timestamp = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' timestamp goes into the text lines and the managed-document record, while dateText
            ' is used only by the SaveSupplyLevel calls.
            dateText = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            '###############################################################################################
            _reportLines.Clear()
            ' Clearing both lists here drops any lines left from an earlier poll, so after this
            ' method returns they hold only this device's lines.
            _detailLines.Clear()
            '###############################################################################################
            versionText = version.ToUpper.Trim
            ' The version text is upper-cased and trimmed before matching, so case and surrounding
            ' spaces in the caller's value do not matter. If no case matches, agentParams keeps
            ' the version set by its constructor.
            Select Case versionText
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    Dim v1Packet As New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    Dim v2Packet As New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    Dim v3Packet As New SnmpV3Packet
            End Select
            '###############################################################################################
            Dim agentAddress As New IpAddress(host)
            ' Port 161 is the standard SNMP agent port; the target waits 2000 ms per attempt and
            ' retries once.
            Dim target As New UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)
            '###########################################################################
            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82386066))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439233))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82331539))
            requestPdu.VbList.Add(ResourceStrings.GetString(82331496))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397990))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398015))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439498))
            requestPdu.VbList.Add(ResourceStrings.GetString(82331421))
            requestPdu.VbList.Add(ResourceStrings.GetString(82331421))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442369))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442309))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442279))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442715))
            requestPdu.VbList.Add(ResourceStrings.GetString(82437954))
            requestPdu.VbList.Add(ResourceStrings.GetString(82437894))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442932))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442856))
            '###########################################################################
            Try
                ' The target is closed in the Finally block so its socket is released even when
                ' Request throws. An SnmpException raised here skips every later step and is
                ' handled by the outer Catch.
                target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try
            '###########################################################################
            deviceDescription = QueryValueText(host, community, version, ResourceStrings.GetString(82386066))
            ' deviceType is a fixed resource value for this model family, not a value read from
            ' the device.
            deviceType = ResourceStrings.GetString(82433320)
            Dim printerId As String = QueryValueText(host, community, version, ResourceStrings.GetString(82439233))
            Dim equipmentSerial As String = QueryValueText(host, community, version, ResourceStrings.GetString(82442456))
            '###########################################################################
            'Coletando status da impressora
            statusText = String.Empty
            ' The raw status code is read as text and compared as a string against five known
            ' codes.
            statusCode = QueryValueText(host, community, version, ResourceStrings.GetString(82442432))
            ' An unmatched or empty status code leaves statusText empty, and that empty value is
            ' what SaveInventoryReport receives.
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
            '###########################################################################
            hostName = QueryValueText(host, community, version, ResourceStrings.GetString(82331539))
            ' printerIp is read from the device itself and is stored separately from the host
            ' address that was polled.
            Dim printerIp As String = QueryValueText(host, community, version, ResourceStrings.GetString(82331496))
            ' The separator string is removed so the counter reaches SaveInventoryReport as one unbroken value.
            Dim printCounter As String = QueryValueText(host, community, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty)
            Dim copyCounter As String = QueryValueText(host, community, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty)
            ' totalPages feeds every report and detail line and is also the base for the mono
            ' count below.
            totalPages = QueryValueInt(host, community, version, ResourceStrings.GetString(82439498))
            QueryValueInt(host, community, version, ResourceStrings.GetString(82331421))
            QueryValueInt(host, community, version, ResourceStrings.GetString(82331421))
            ' Layout: device name, serial, timestamp and host name joined by one separator string,
            ' then a label string and the total. The color, mono and web lines below follow the
            ' same pattern with their own labels.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & hostName & ResourceStrings.GetString(82436922) & totalPages)
            '###########################################################################
            Try
                '###############################################################
                colorPages = CInt(QueryValueText(host, community, version, ResourceStrings.GetString(82336409)))
                ' Eight counters are summed into colorPages. CInt throws on an empty or
                ' non-numeric reply, and the empty Catch then skips both the color and mono lines.
                colorPages += CInt(QueryValueText(host, community, version, ResourceStrings.GetString(82336368)))
                colorPages += CInt(QueryValueText(host, community, version, ResourceStrings.GetString(82336331)))
                colorPages += CInt(QueryValueText(host, community, version, ResourceStrings.GetString(82336290)))
                colorPages += CInt(QueryValueText(host, community, version, ResourceStrings.GetString(82336765)))
                colorPages += CInt(QueryValueText(host, community, version, ResourceStrings.GetString(82336724)))
                colorPages += CInt(QueryValueText(host, community, version, ResourceStrings.GetString(82336687)))
                colorPages += CInt(QueryValueText(host, community, version, ResourceStrings.GetString(82336646)))
                '###############################################################
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & hostName & ResourceStrings.GetString(82390617) & colorPages)
                ' Mono is derived rather than read. Example: totalPages 1000 and counters summing
                ' to 300 give a color line of 300 and a mono line of 700. If the counters exceed
                ' the total, a negative value is written.
                Dim monoPages As Integer = totalPages - colorPages
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & hostName & ResourceStrings.GetString(82390642) & monoPages)
                '###############################################################
            Catch
            End Try
            '###########################################################################
            Try
                '###############################################################
                webLines = Web_Request(ResourceStrings.GetString(82389888) & host & ResourceStrings.GetString(82335791), ResourceStrings.GetString(82336252)).ToString.Split(ControlChars.Cr)
                lineIndex = 0
                For Each webLine As String In webLines
                    ' Each line is traced with its index, which lets the fixed positions used
                    ' below be checked against the page the device actually returns.
                    _logger.TraceLog(ResourceStrings.GetString(82333893), ResourceStrings.GetString(82337744) & lineIndex & ResourceStrings.GetString(82337743) & webLine)
                    lineIndex += 1
                Next
                ' The total is taken from fixed line positions 43 and 44; for example "120" and
                ' "80" give 200. A reply with fewer than 45 lines, or non-numeric text at those
                ' positions, throws, and the empty Catch then adds no web line.
                Dim webPageTotal As Integer = CInt(webLines(43)) + CInt(webLines(44))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & hostName & ResourceStrings.GetString(82437485) & webPageTotal)
                '###############################################################
            Catch
            End Try
            '###########################################################################
            Try
                '###############################################################
                supplyName = String.Empty
                ' The supply fields are reset before each entry so that nothing from a previous
                ' value leaks into a detail line.
                serialDoc = CStr(_dh.Spl_Serial_Doc)
                extraInfo = String.Empty
                Dim cartridgeName As String = _dh.Ink_Cartridge
                supplyLevel = 0
                colorName = String.Empty
                '###############################################################
                supplyName = QueryValueText(host, community, version, ResourceStrings.GetString(82442369)).Replace(ResourceStrings.GetString(82438990), String.Empty)
                supplyLevel = QueryValueInt(host, community, version, ResourceStrings.GetString(82442309))
                colorName = _dh.Color_Black
                extraInfo = String.Empty
                ' A detail line has eleven fields joined by the separator: name, serial,
                ' timestamp, host name, total pages, supply name, serialDoc, extraInfo, cartridge
                ' label, level and color.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & hostName & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & extraInfo & ResourceStrings.GetString(82438990) & cartridgeName & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & colorName)
                '###############################################################
                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, deviceDescription, deviceType, hostName, _dh.Ink_Cartridge, _dh.Color_Black, supplyName, totalPages, serialDoc, supplyLevel)
                '###############################################################
                supplyName = _dh.Waste_Ink
                supplyLevel = QueryValueInt(host, community, version, ResourceStrings.GetString(82334129))
                colorName = _dh.Color_Na
                extraInfo = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & hostName & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & extraInfo & ResourceStrings.GetString(82438990) & _dh.Waste_Ink & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & colorName)
                '###############################################################
                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, deviceDescription, deviceType, hostName, _dh.Waste_Ink, _dh.Color_Na, supplyName, totalPages, serialDoc, supplyLevel)
                '###############################################################
            Catch ex As Exception
                ' Each error entry is framed by the same marker line and holds timestamped lines
                ' for the context message, the host and the exception message. GravaLogError is
                ' called right after the entry is added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            '#####################################################################################################
            'Coletando alertas do device 
            Alertas = Me.GetDeviceAlerts(host, community, version)
            '#####################################################################################################
            'adicionando os eventos de erro
            Eventos = Me._deviceEvents.GetDeviceAlerts(host, community, version, hostName, _deviceName, _deviceSerial, totalPages)
            '#####################################################################################################
            'Gravando o XML de documentos gerenciados
            Try
                ' Both writes share one handler, so a failure in WriteXMLData also skips SaveInventoryReport.
                WriteXMLData(host, community, version, deviceType, deviceDescription, hostName, timestamp)
                ' The inventory record uses timestamp, the same value as the text lines and the
                ' XML, along with the status text and the cleaned counters.
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, deviceType, deviceDescription, hostName, printerIp, equipmentSerial, statusText, printCounter, copyCounter, host, printerId, stationVersion, macAddress)
                '###########################################################################
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' This entry has the same layout as the supply handler and differs only in its
                ' context message.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            '#######################################################################################
        Catch snmpEx As SnmpException
            ' Only SnmpException is caught at this level; exceptions of any other type raised
            ' outside the inner Try blocks propagate to the caller.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub
#End Region

End Class
