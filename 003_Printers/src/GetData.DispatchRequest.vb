' Reads single printer values over SNMP. DispatchRequest maps a requested parameter type to one
' handler. The query helpers below each send one UDP request to port 161 and turn the first
' returned variable into text or a number. All helpers share the same setup: a community string, a
' protocol version chosen from "V1", "V2" or "V3", and a target with a 2000 ms timeout and one
' retry. They differ only in request type and in how the reply is converted, and SNMP errors are
' logged through _logger and replaced by a fixed fallback value.
Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Pobranie parametrów OID w zależności od typu
    ''' </summary>
    ''' <param name="ipAddress"></param>
    ''' <param name="community"></param>
    ''' <param name="version"></param>
    ''' <param name="Type"></param>
    ''' <remarks></remarks>
    Private Sub DispatchRequest(ByVal ipAddress As String, ByVal community As String, ByVal version As String, ByVal Type As String)
        _logger.TraceLog(4, "GetOneOid Typ: " + Type)
        ' Upper-casing and trimming makes the match insensitive to case and surrounding spaces, so
        ' " tray_level" selects PollDevice. A Nothing type throws here, after the trace line has
        ' already been written.
        Dim newType As String = Type.ToUpper.Trim
        ' VB Select Case does not fall through, so each case runs only its own statements. A type
        ' matching no case makes no call at all. Every handler receives the same three connection
        ' arguments unchanged.
        Select Case newType
            Case "TONER"
                PollPrinter2(ipAddress, community, version)
            Case "BLACKTONER"
                ScanDeviceInfo(ipAddress, community, version)
            Case "DRUM"
                ReadStatus(ipAddress, community, version)
            Case "COUNT"
                QueryPrinter2(ipAddress, community, version)
            Case "STATUS"
                PollPrinter(ipAddress, community, version)
            Case "TRAY_LEVEL"
                PollDevice(ipAddress, community, version)
            Case "TRAY_NAME"
                QueryPrinter(ipAddress, community, version)
            Case "LOCATION"
                Placeholder(ipAddress, community, version)
            Case "MANUFACTURER"
            Case "MODEL"
                PollDevice6(ipAddress, community, version)
            Case "SERIAL_NUMBER"
                ProbeDevice(ipAddress, community, version)
            Case "NAME"
                DetectDeviceFamily(ipAddress, community, version)
        End Select
    End Sub

    ''' <summary>
    ''' Pobranie wartości OID
    ''' </summary>
    ''' <param name="ipAddress"></param>
    ''' <param name="community"></param>
    ''' <param name="version"></param>
    ''' <param name="oid"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function QueryValueText(ByVal ipAddress As String, ByVal community As String, ByVal version As String, ByVal oid As String) As String
        Dim snmpParam As AgentParameters
        Dim result As Object
        Try
            ' The community string is wrapped as an OctetString because AgentParameters takes its
            ' credentials in that form.
            Dim snmpCom = New OctetString(community)
            snmpParam = New AgentParameters(snmpCom)
            ' Create a SNMP packet 
            Select Case version.ToUpper.Trim
                ' Only these three spellings, after upper-casing and trimming, set a version. Any
                ' other value leaves snmpParam with whatever version AgentParameters was
                ' constructed with.
                Case "V1"
                    snmpParam.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case "V2"
                    snmpParam.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case "V3"
                    snmpParam.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select
            'Udp Agent
            Dim ipa = New IpAddress(ipAddress)
            ' The target uses the standard SNMP agent port 161, a 2000 ms timeout and one retry.
            Dim ua As New UdpTarget(CType(ipa, System.Net.IPAddress), 161, 2000, 1)
            Try
                ' Pdu class used for all requests
                Dim pdu = New Pdu(PduType.Get)
                ' Exactly one variable binding is requested, so VbList(0) in the reply holds the
                ' value for this OID.
                pdu.VbList.Add(oid)
                ' Make a request
                result = ua.Request(pdu, snmpParam)
                ' result is declared as Object, so Pdu and VbList are resolved late-bound at run
                ' time. The value's ToString text is returned without further conversion.
                QueryValueText = result.Pdu.VbList(0).Value.ToString
            Finally
                ' The UDP target is closed whether the request succeeded or threw.
                ua.Close()
            End Try
        Catch exception As SnmpException
            ' Only SnmpException is handled here, and it is logged at level 3. Other exception
            ' types propagate to the caller.
            _logger.TraceLog(3, exception.Message)
            ' "Error" is returned as a text sentinel, which callers must distinguish from a real
            ' value.
            QueryValueText = "Error"
        End Try
    End Function

    ''' <summary>
    ''' Pobranie wartości OID dla ID Tray
    ''' </summary>
    ''' <param name="ipAddress"></param>
    ''' <param name="community"></param>
    ''' <param name="version"></param>
    ''' <param name="oid"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function QueryValueInt(ByVal ipAddress As String, ByVal community As String, ByVal version As String, ByVal oid As String) As Integer
        Dim snmpParam As AgentParameters
        Dim result As Object
        Try
            Dim snmpCom = New OctetString(community)
            snmpParam = New AgentParameters(snmpCom)
            ' Create a SNMP packet 
            Select Case version.ToUpper.Trim
                Case "V1"
                    snmpParam.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case "V2"
                    snmpParam.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case "V3"
                    snmpParam.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select
            'Udp Agent
            Dim ipa = New IpAddress(ipAddress)
            Dim ua As New UdpTarget(CType(ipa, System.Net.IPAddress), 161, 2000, 1)
            Try
                ' Pdu class used for all requests
                Dim pdu = New Pdu(PduType.Get)
                pdu.VbList.Add(oid)
                ' Make a request
                result = ua.Request(pdu, snmpParam)
            Finally
                ' The socket is closed before the reply is parsed, since the conversion below no
                ' longer needs the target.
                ua.Close()
            End Try
            Try
                ' The reply's text is converted with CInt. For example, a value "42" yields 42.
                QueryValueInt = CInt(result.Pdu.VbList(0).Value.ToString)
            Catch
                ' Any conversion failure, such as a text value like "Tray A", yields 0. As a
                ' result, 0 can mean either a real zero or an unreadable reply.
                QueryValueInt = 0
            End Try
        Catch exception As SnmpException
            _logger.TraceLog(3, exception.Message)
            ' An SNMP failure also yields 0, the same value as a failed conversion.
            QueryValueInt = 0
        End Try
    End Function

    ''' <summary>
    ''' Pobranie wartości OID jako liczby w postaci tekstu
    ''' </summary>
    ''' <param name="ipAddress"></param>
    ''' <param name="community"></param>
    ''' <param name="version"></param>
    ''' <param name="oid"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function QueryIntegerText(ByVal ipAddress As String, ByVal community As String, ByVal version As String, ByVal oid As String) As String
        Dim snmpParam As AgentParameters
        Dim result As Object
        Try
            Dim snmpCom = New OctetString(community)
            snmpParam = New AgentParameters(snmpCom)
            ' Create a SNMP packet 
            Select Case version.ToUpper.Trim
                Case "V1"
                    snmpParam.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case "V2"
                    snmpParam.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case "V3"
                    snmpParam.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select
            'Udp Agent
            Dim ipa = New IpAddress(ipAddress)
            Dim ua As New UdpTarget(CType(ipa, System.Net.IPAddress), 161, 2000, 1)
            Try
                ' Pdu class used for all requests
                Dim pdu = New Pdu(PduType.Get)
                pdu.VbList.Add(oid)
                ' Make a request
                result = ua.Request(pdu, snmpParam)
            Finally
                ua.Close()
            End Try
            ' The round trip through CInt normalises the text, so "0042" becomes "42". Non-numeric
            ' text raises a conversion exception that the SnmpException handler does not catch.
            QueryIntegerText = CInt(result.Pdu.VbList(0).Value.ToString).ToString
        Catch exception As SnmpException
            _logger.TraceLog(3, exception.Message)
            ' On SNMP failure the text "0" is returned rather than "Error", unlike QueryValueText.
            QueryIntegerText = "0"
        End Try
    End Function

    ''' <summary>
    ''' Pobranie kolejnej wartości OID
    ''' </summary>
    ''' <param name="ipAddress"></param>
    ''' <param name="community"></param>
    ''' <param name="version"></param>
    ''' <param name="oid"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SendSetRequest(ByVal ipAddress As String, ByVal community As String, ByVal version As String, ByVal oid As String) As String
        Dim snmpParam As AgentParameters
        Dim result As Object
        Try
            Dim snmpCom = New OctetString(community)
            snmpParam = New AgentParameters(snmpCom)
            ' Create a SNMP packet 
            Select Case version.ToUpper.Trim
                Case "V1"
                    snmpParam.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case "V2"
                    snmpParam.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case "V3"
                    snmpParam.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select
            'Udp Agent
            Dim ipa = New IpAddress(ipAddress)
            Dim ua As New UdpTarget(CType(ipa, System.Net.IPAddress), 161, 2000, 1)
            Try
                ' Pdu class used for all requests
                Dim pdu = New Pdu(PduType.GetNext)
                pdu.VbList.Add(oid)
                ' Make a request
                result = ua.Request(pdu, snmpParam)
                ' Only the value is returned, not the OID it belongs to, so the caller cannot tell
                ' which OID actually answered.
                SendSetRequest = result.Pdu.VbList(0).Value.ToString
            Finally
                ua.Close()
            End Try
        Catch exception As SnmpException
            _logger.TraceLog(3, exception.Message)
            ' As in QueryValueText, "Error" marks an SNMP failure.
            SendSetRequest = "Error"
        End Try
    End Function

End Class
