' Reads printer supply levels over SNMP and records one result per supply in the class's shared
' lists. QueryPrinterStatus sends one Get for four OIDs and takes the device text, page count and
' a supply status string from the reply. QueryConsumables gets the device text and count from its
' caller and asks only for the supply string. Both methods cut four hex fields out of that string,
' for toner, drum, laser and fuser. For each field that parses, they add a separator-joined line
' to _detailLines and pass the same values to SaveSupplyLevel. SNMP failures are written to
' _errorLog as a bracketed block, then GravaLogError is called.
Partial Public Class GetData

#Region " PQI "
    ''' <summary>
    ''' Obtém informações dos suprimentos via SNMP.
    ''' </summary>
    Private Sub QueryPrinterStatus(ByVal address As String, ByVal community As String, ByVal snmpVersion As String)
        Dim supplyCode, partNumber, description As String
        Dim supplyName As String
        Dim readDate As String
        Dim supplyData As String
        Dim pageCount As Integer
        Dim color As String
        Dim extraInfo As String
        ' Only SnmpSharpNet.SnmpException is caught by this Try. Any other exception raised
        ' outside the per-supply blocks, such as a failed page-count conversion, reaches the
        ' caller.
        Try
            Dim communityName As New SnmpSharpNet.OctetString(community)
            Dim agentParams As New SnmpSharpNet.AgentParameters(communityName)
            Dim packet As Object
            '
            readDate = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' The version text is upper-cased and trimmed before matching, so case and surrounding
            ' spaces do not matter. The chosen branch sets agentParams.Version, which the later
            ' Request uses.
            Select Case snmpVersion.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1
                    packet = New SnmpSharpNet.SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2
                    packet = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3
                    packet = New SnmpSharpNet.SnmpV3Packet
            End Select
            Dim agentAddress As New SnmpSharpNet.IpAddress(address)
            ' The target sends to UDP port 161 with a 2000 ms timeout and one retry.
            Dim target As New SnmpSharpNet.UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)
            Dim request As New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
            ' The reply's VbList follows the order in which the OIDs are added here. The indices 0
            ' to 3 read below depend on this order, so reordering these lines changes which value
            ' lands in which variable.
            request.VbList.Add(ResourceStrings.GetString(82412720))
            request.VbList.Add(ResourceStrings.GetString(82392063))
            request.VbList.Add(ResourceStrings.GetString(82439184))
            request.VbList.Add(ResourceStrings.GetString(82391884))
            Try
                ' Request waits for the reply or the timeout. The Finally closes the target so its
                ' socket is released even when Request throws.
                packet = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try
            Dim deviceModel As String
            ' Index 0 holds the value of the first OID added and index 1 the second. deviceModel
            ' goes only to SaveSupplyLevel, while deviceInfo appears in both the detail line and
            ' the save.
            deviceModel = packet.Pdu.VbList(0).[Value].ToString
            Dim deviceInfo As String
            deviceInfo = packet.Pdu.VbList(1).[Value].ToString
            ' The third value is converted with CInt from its text. Text that is not numeric
            ' raises an exception here, before any supply is processed.
            pageCount = CInt(packet.Pdu.VbList(2).[Value].ToString)
            supplyData = packet.Pdu.VbList(3).[Value].ToString
            ' extraInfo is one fixed resource value, passed unchanged to every SaveSupplyLevel
            ' call.
            extraInfo = ResourceStrings.GetString(82391832)
            '
            Try
                ' Each supply has its own Try with an empty Catch. A missing marker or bad hex
                ' skips only that supply, and the later supplies still run.
                supplyCode = ResourceStrings.GetString(82391830)
                partNumber = String.Empty
                description = String.Empty
                supplyName = _dh.Toner
                Dim tonerLevel As Integer
                ' The level is read in steps: take 20 characters starting at the toner marker,
                ' keep characters 15 to 19, remove the resource string, parse the rest as base 16,
                ' and divide by 100. The "/" gives a Double, and CInt rounds half to even. For
                ' example, 1F40 gives 8000 and then 80, 12350 gives 124, and 12250 gives 122. If
                ' the marker is absent, IndexOf returns -1 and Substring throws.
                tonerLevel = CInt(Convert.ToInt32(supplyData.Substring(supplyData.IndexOf(ResourceStrings.GetString(82392312)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                color = _dh.Color_Black
                ' The fields are joined with one resource separator in this fixed order: name,
                ' serial, read date, device text, page count, supply code, part number,
                ' description, supply name, level, color. Readers of _detailLines depend on this
                ' order.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceInfo & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & tonerLevel & ResourceStrings.GetString(82438990) & color)
                ' The detail line is added before the save, so if SaveSupplyLevel throws, the line
                ' stays in _detailLines and the exception is swallowed by this block. description
                ' is not passed to the save.
                SaveSupplyLevel(_deviceName, _deviceSerial, readDate, deviceModel, extraInfo, deviceInfo, supplyName, color, supplyCode, pageCount, partNumber, tonerLevel)
            Catch
            End Try
            Try
                ' The drum block resets every field it writes, so nothing carries over from the
                ' toner block even if that block failed partway through.
                supplyName = _dh.Drum_Photoconductor
                supplyCode = ResourceStrings.GetString(82392307)
                partNumber = String.Empty
                color = _dh.Color_Black
                description = String.Empty
                Dim drumLevel As Integer
                ' The drum level uses its own marker but the same 20-character window, offset 15,
                ' base-16 parse and division by 100 as the toner.
                drumLevel = CInt(Convert.ToInt32(supplyData.Substring(supplyData.IndexOf(ResourceStrings.GetString(82392291)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceInfo & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & drumLevel & ResourceStrings.GetString(82438990) & color)
                SaveSupplyLevel(_deviceName, _deviceSerial, readDate, deviceModel, extraInfo, deviceInfo, supplyName, color, supplyCode, pageCount, partNumber, drumLevel)
            Catch
            End Try
            Try
                supplyName = _dh.Laser
                supplyCode = ResourceStrings.GetString(82392282)
                partNumber = String.Empty
                ' Laser and fuser use _dh.Color_Na, while toner and drum use _dh.Color_Black.
                color = _dh.Color_Na
                description = String.Empty
                Dim laserLevel As Integer
                ' The laser level uses its own marker, with the same window and scaling as the
                ' toner level.
                laserLevel = CInt(Convert.ToInt32(supplyData.Substring(supplyData.IndexOf(ResourceStrings.GetString(82392269)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceInfo & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & laserLevel & ResourceStrings.GetString(82438990) & color)
                SaveSupplyLevel(_deviceName, _deviceSerial, readDate, deviceModel, extraInfo, deviceInfo, supplyName, color, supplyCode, pageCount, partNumber, laserLevel)
            Catch
            End Try
            Try
                supplyName = _dh.Fuser
                supplyCode = ResourceStrings.GetString(82392260)
                partNumber = String.Empty
                color = _dh.Color_Na
                description = String.Empty
                Dim fuserLevel As Integer
                ' The fuser level uses its own marker with the same parsing steps. A failure here
                ' affects only the fuser row.
                fuserLevel = CInt(Convert.ToInt32(supplyData.Substring(supplyData.IndexOf(ResourceStrings.GetString(82392247)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceInfo & ResourceStrings.GetString(82438990) & pageCount & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & fuserLevel & ResourceStrings.GetString(82438990) & color)
                SaveSupplyLevel(_deviceName, _deviceSerial, readDate, deviceModel, extraInfo, deviceInfo, supplyName, color, supplyCode, pageCount, partNumber, fuserLevel)
            Catch
            End Try
        Catch ex As SnmpSharpNet.SnmpException
            ' The same resource line is written at the start and end of the block, around three
            ' timestamped entries: a fixed text, the queried address and the exception message.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392238))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' GravaLogError is called only after all five entries are in _errorLog.
            GravaLogError()
        End Try
    End Sub
    ''' <summary>
    ''' Obtém informações dos suprimentos via SNMP.
    ''' </summary>
    Private Sub QueryConsumables(ByVal address As String, ByVal community As String, ByVal snmpVersion As String, ByVal deviceInfo As String, ByVal deviceModel As String, ByVal pageCount As Integer)
        ' A single level variable is shared by all four supply blocks. Each block assigns it
        ' before using it.
        Dim supplyCode      As String
        Dim partNumber      As String
        Dim supplyName      As String
        Dim level           As Integer
        Dim color           As String
        Dim readDate        As String
        Dim counter         As Integer
        Dim supplyData      As String
        Dim description     As String
        Dim extraInfo       As String
        ' This method follows the same request and parsing flow as QueryPrinterStatus. The
        ' difference is that the device text, model and page count come from the arguments instead
        ' of the SNMP reply.
        Try
            Dim communityName As New SnmpSharpNet.OctetString(community)
            Dim agentParams As New SnmpSharpNet.AgentParameters(communityName)
            Dim packet As Object
            '
            readDate = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' The version match works as in QueryPrinterStatus: the text is trimmed and
            ' upper-cased, and only agentParams.Version influences the request.
            Select Case snmpVersion.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1
                    packet = New SnmpSharpNet.SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2
                    packet = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3
                    packet = New SnmpSharpNet.SnmpV3Packet
            End Select
            Dim agentAddress As New SnmpSharpNet.IpAddress(address)
            ' The target settings are the same as in QueryPrinterStatus: port 161, 2000 ms timeout
            ' and one retry.
            Dim target As New SnmpSharpNet.UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)
            Dim request As New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
            ' Only the supply-status OID is requested here, the same resource used fourth in
            ' QueryPrinterStatus. The reply therefore holds it at index 0.
            request.VbList.Add(ResourceStrings.GetString(82391884))
            Try
                ' The target is closed in the Finally whether Request succeeds or throws.
                packet = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try
            ' The caller's pageCount is copied into counter, which is used in every row and save
            ' below.
            counter = pageCount
            ' An SnmpException from the request skips everything below and goes to the error
            ' block. A reply with no bindings fails at this index outside the per-supply blocks.
            supplyData = packet.Pdu.VbList(0).[Value].ToString
            extraInfo = ResourceStrings.GetString(82391832)
            '
            Try
                supplyCode = ResourceStrings.GetString(82391830)
                partNumber = String.Empty
                description = String.Empty
                supplyName = _dh.Toner
                ' The toner level is parsed exactly as in QueryPrinterStatus. A missing marker or
                ' non-hex text throws, and the empty Catch skips only the toner row.
                level = CInt(Convert.ToInt32(supplyData.Substring(supplyData.IndexOf(ResourceStrings.GetString(82392312)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                color = _dh.Color_Black
                ' The row keeps the same field order and separator as in QueryPrinterStatus, so
                ' both methods produce lines of the same shape.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceInfo & ResourceStrings.GetString(82438990) & counter & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & level & ResourceStrings.GetString(82438990) & color)
                SaveSupplyLevel(_deviceName, _deviceSerial, readDate, deviceModel, extraInfo, deviceInfo, supplyName, color, supplyCode, counter, partNumber, level)
            Catch
            End Try
            Try
                supplyName = _dh.Drum_Photoconductor
                supplyCode = ResourceStrings.GetString(82392307)
                partNumber = String.Empty
                color = _dh.Color_Black
                description = String.Empty
                ' The drum level uses the drum marker with the shared parsing steps.
                level = CInt(Convert.ToInt32(supplyData.Substring(supplyData.IndexOf(ResourceStrings.GetString(82392291)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceInfo & ResourceStrings.GetString(82438990) & counter & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & level & ResourceStrings.GetString(82438990) & color)
                SaveSupplyLevel(_deviceName, _deviceSerial, readDate, deviceModel, extraInfo, deviceInfo, supplyName, color, supplyCode, counter, partNumber, level)
            Catch
            End Try
            Try
                supplyName = _dh.Laser
                supplyCode = ResourceStrings.GetString(82392282)
                partNumber = String.Empty
                color = _dh.Color_Na
                description = String.Empty
                ' The laser level uses the laser marker. Its color is the not-applicable value.
                level = CInt(Convert.ToInt32(supplyData.Substring(supplyData.IndexOf(ResourceStrings.GetString(82392269)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceInfo & ResourceStrings.GetString(82438990) & counter & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & level & ResourceStrings.GetString(82438990) & color)
                SaveSupplyLevel(_deviceName, _deviceSerial, readDate, deviceModel, extraInfo, deviceInfo, supplyName, color, supplyCode, counter, partNumber, level)
            Catch
            End Try
            Try
                supplyName = _dh.Fuser
                supplyCode = ResourceStrings.GetString(82392260)
                partNumber = String.Empty
                color = _dh.Color_Na
                description = String.Empty
                ' The fuser level uses the fuser marker. Its failure does not undo the rows
                ' already added for the other supplies.
                level = CInt(Convert.ToInt32(supplyData.Substring(supplyData.IndexOf(ResourceStrings.GetString(82392247)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100)
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & deviceInfo & ResourceStrings.GetString(82438990) & counter & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & partNumber & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & level & ResourceStrings.GetString(82438990) & color)
                ' The save gets the caller's deviceModel and deviceInfo together with the fixed
                ' extraInfo.
                SaveSupplyLevel(_deviceName, _deviceSerial, readDate, deviceModel, extraInfo, deviceInfo, supplyName, color, supplyCode, counter, partNumber, level)
            Catch
            End Try
        Catch ex As SnmpSharpNet.SnmpException
            ' The error block has the same five-entry layout as in QueryPrinterStatus, so both
            ' methods log failures in the same format before calling GravaLogError.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392238))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub
#End Region 'PQI

End Class
