' Polls one printer over SNMP and records what it reports. PollDevice37 sends a single Get request
' for ten identifiers from the resource table and reads the answers by their position in the
' reply. It then builds three report lines and passes the values on to the XML writer, the alert
' and event collectors and the inventory save. RecordDeviceDetail queries one supply's value and
' level with separate calls, adds a detail line and saves it. Both methods share the class lists
' _reportLines and _detailLines and the _logger, and PollDevice37 clears both lists at the start
' of each poll.
Imports System.Security.Cryptography
Imports System.Text
Imports TorneRo.Resources
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Declarations"

#End Region


#Region "Discovery"

    ''' <summary>
    ''' Only SnmpException is caught at this level. Other exceptions escape to the caller, such as
    ''' CInt failing on a non-numeric answer. The bUnknowMib argument is not read in this body.
    ''' </summary>
    Private Sub PollDevice37(ByVal ip As String, ByVal community As String, ByVal SNMPVersion As String, ByVal bUnknowMib As Boolean)

        _logger.TraceLog(ResourceStrings.GetString(82434756), ResourceStrings.GetString(82339252))
        Dim packet As Object
        Dim response As Pdu
        Dim Contact As String
        Dim Location As String
        Dim ProductName As String
        Dim Descr As String
        Dim snmpVer As String
        Dim Color_Support As String
        Dim Color_Type As String
        Dim SecLevel As String
        Dim Color_Level As String
        Dim Color_Options_Hold As Integer

        Try
            Dim oct As New OctetString(community)
            Dim param As New AgentParameters(oct)
            ' The two mode strings are read once here and passed only to SaveInventoryReport.
            Dim Modo_Teste As String = ResourceStrings.GetString(82443000)
            Dim Modo_Producao As String = ResourceStrings.GetString(82439333)
            ' The same timestamp is used for every report line, XML call and inventory row of this
            ' poll, so all records from one poll carry an identical time.
            Dim DateTimeC As String = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            ' Clearing both lists here means they hold only this poll's results. If the poll
            ' fails, they stay empty or partly filled.
            _reportLines.Clear()
            _detailLines.Clear()
            ' The version text is upper-cased and trimmed before it is compared with the resource
            ' values. If nothing matches, param keeps its constructed version and packet stays
            ' unset until Request assigns it.
            Select Case SNMPVersion.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver1
                    packet = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver2
                    packet = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver3
                    packet = New SnmpV3Packet
            End Select

            Dim Devip As IpAddress = New IpAddress(ip)
            ' The target is the standard SNMP port 161, with a 2000 ms timeout and 1 retry.
            Dim Target As UdpTarget = New UdpTarget(CType(Devip, System.Net.IPAddress), 161, 2000, 1)
            ' Despite its name, this is the outgoing request PDU. The order of the ten Add calls
            ' fixes the VbList indexes that are read after the reply arrives.
            response = New Pdu(PduType.Get)
            response.VbList.Add(ResourceStrings.GetString(82412720))
            response.VbList.Add(ResourceStrings.GetString(82439233))
            response.VbList.Add(ResourceStrings.GetString(82439209))
            response.VbList.Add(ResourceStrings.GetString(82436139))
            response.VbList.Add(ResourceStrings.GetString(82335412))
            response.VbList.Add(ResourceStrings.GetString(82397990))
            response.VbList.Add(ResourceStrings.GetString(82398015))
            response.VbList.Add(ResourceStrings.GetString(82340765))
            response.VbList.Add(ResourceStrings.GetString(82341743))
            response.VbList.Add(ResourceStrings.GetString(82340719))

            Try
                ' The Finally block closes the socket even when the request times out. The
                ' exception then reaches the outer Catch.
                packet = Target.Request(response, param)
            Finally
                Target.Close()
            End Try
            ' Answers are read by position. VbList(0) answers the first identifier added above,
            ' VbList(1) the second, and so on.
            Descr = packet.Pdu.VbList(0).Value.ToString
            ' Contact comes from a resource string, not from the device reply.
            Contact = ResourceStrings.GetString(82335435)
            Location = packet.Pdu.VbList(1).Value.ToString
            ProductName = packet.Pdu.VbList(2).Value.ToString
            snmpVer = String.Empty
            ' The answer at index 3 is mapped through five fixed pairs. An unmatched value leaves
            ' snmpVer empty.
            Select Case packet.Pdu.VbList(3).Value.ToString
                Case ResourceStrings.GetString(82437027)
                    snmpVer = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    snmpVer = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    snmpVer = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    snmpVer = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    snmpVer = ResourceStrings.GetString(82436943)
            End Select
            SecLevel = packet.Pdu.VbList(4).Value.ToString
            Color_Support = packet.Pdu.VbList(9).Value.ToString
            ' A resource-defined substring is stripped from the raw value before HexToString
            ' converts it. The same is done for index 6 on the next line.
            Color_Type = HexToString(packet.Pdu.VbList(5).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Color_Level = HexToString(packet.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' The sum of the answers at indexes 7 and 8. For example, 1200 and 300 give 1500.
            Color_Options_Hold = CInt(packet.Pdu.VbList(7).Value.ToString) + CInt(packet.Pdu.VbList(8).Value.ToString)
            Dim Answer_Chk_Sum As Integer = CInt(packet.Pdu.VbList(7).Value.ToString)
            Dim Answer_Ty_Sum As Integer = CInt(packet.Pdu.VbList(8).Value.ToString)
            ' The three lines share the prefix name, serial, time and SecLevel, joined by the same
            ' separator. They differ only in label and value: the sum, index 7 and index 8.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeC & ResourceStrings.GetString(82438990) & SecLevel & ResourceStrings.GetString(82436922) & Color_Options_Hold)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeC & ResourceStrings.GetString(82438990) & SecLevel & ResourceStrings.GetString(82443894) & Answer_Chk_Sum)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeC & ResourceStrings.GetString(82438990) & SecLevel & ResourceStrings.GetString(82443870) & Answer_Ty_Sum)

            'Detect Color
            WriteXMLData(ip, community, SNMPVersion, Descr, SecLevel, Color_Options_Hold, Answer_Ty_Sum)

            'Get the Device Alerts from printer
            Alertas = GetDeviceAlerts(ip, community, SNMPVersion)

            'Get the Device Events from Evento printer
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, SNMPVersion, SecLevel, _deviceName, _deviceSerial, Color_Options_Hold)

            ' Only failures of the XML write or the inventory save are caught here. Alerts and
            ' events have already been collected by this point. The error block is framed by the
            ' same marker line before and after, and is then written out by GravaLogError.
            Try
                ' This WriteXMLData call takes a different argument list from the earlier one,
                ' which receives the sums.
                WriteXMLData(ip, community, SNMPVersion, Contact, Descr, SecLevel, DateTimeC)
                SaveInventoryReport(_deviceName, _deviceSerial, DateTimeC, Contact, Descr, SecLevel, Color_Support, ProductName, snmpVer, Color_Type, Color_Level, ip, Location, Modo_Teste, Modo_Producao)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' An SNMP failure is only traced. Nothing is written to _errorLog or saved.
            _logger.TraceLog(ResourceStrings.GetString(82422394), ResourceStrings.GetString(82339216) & ex.Message)
        End Try

    End Sub

    Private Sub Placeholder(ByVal ip As String, ByVal community As String, ByVal SNMPVersion As String)

    End Sub

    ''' <summary>
    ''' Reads one supply's value and level, adds one detail line and saves it through
    ''' SaveSupplyLevel.
    ''' </summary>
    Private Sub RecordDeviceDetail(ByVal ip As String, ByVal community As String, ByVal SNMPVersion As String, ByVal description As String, ByVal blackValue As Integer, ByVal colorValue As Integer, ByVal valueOid As String, ByVal unusedOid As String, ByVal levelOid As String, ByVal supplyType As String, ByVal colorName As String, ByVal deviceId As String, ByVal location As String, ByVal dateTimeC As String, ByVal supplyName As String)
        Try
            Dim sValue As String
            Dim iCounter As Integer
            Dim sDescription As String = description
            Dim sEmpty, sType, sColor As String
            Dim iLevel As Integer
            ' Black, the second black variant and the Na color all take blackValue as the counter.
            ' For example, a colorName equal to _dh.Color_Na uses blackValue, and any other name
            ' uses colorValue.
            Dim bBlack As Boolean = colorName.Equals(_dh.Color_Black) Or colorName.Equals(_dh.Color_Black_K2) Or colorName.Equals(_dh.Color_Na)
            If bBlack Then
                iCounter = blackValue
            Else
                iCounter = colorValue
            End If
            ' sValue is reset before the inner Try so that the Catch can log it. It shows empty if
            ' QueryValueText itself failed.
            sValue = String.Empty
            Try
                sValue = QueryValueText(ip, community, SNMPVersion, valueOid)
                Dim sExtra As String = String.Empty
                sEmpty = String.Empty
                sType = supplyType
                sColor = colorName
                ' The level is queried after the value. A failure in either query skips both the
                ' detail line and the save.
                iLevel = QueryValueInt(ip, community, SNMPVersion, levelOid)
                ' The detail line has eleven separator-joined fields. sEmpty and sExtra fill their
                ' columns as empty fields.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & dateTimeC & ResourceStrings.GetString(82438990) & sDescription & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & iCounter & ResourceStrings.GetString(82438990) & sValue & ResourceStrings.GetString(82438990) & sEmpty & ResourceStrings.GetString(82438990) & sExtra & ResourceStrings.GetString(82438990) & sType & ResourceStrings.GetString(82438990) & iLevel & ResourceStrings.GetString(82438990) & sColor)
                ' SaveSupplyLevel receives the same values as the detail line, plus deviceId and
                ' location.
                SaveSupplyLevel(_deviceName, dateTimeC, sDescription, deviceId, location, supplyName, sType, sColor, sValue, iCounter, sEmpty, iLevel)
            Catch ex As Exception
                ' All three trace lines share a heading built from deviceId and supplyName. They
                ' carry the value and color, the device and supply, and the exception message in
                ' turn.
                _logger.TraceLog(ResourceStrings.GetString(82438982) & deviceId & ResourceStrings.GetString(82413855) & supplyName, ResourceStrings.GetString(82438937) & sValue & ResourceStrings.GetString(82414465) & colorName)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & deviceId & ResourceStrings.GetString(82413855) & supplyName, ResourceStrings.GetString(82439418) & deviceId & ResourceStrings.GetString(82414465) & supplyName)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & deviceId & ResourceStrings.GetString(82413855) & supplyName, ex.Message)
            End Try
        Catch ex As SnmpException
            ' This outer Catch traces SNMP errors raised outside the inner block.
            _logger.TraceLog(ResourceStrings.GetString(82344712), ResourceStrings.GetString(82439368) & ex.Message)
        End Try
    End Sub
#End Region


End Class
