' Polls one networked device over SNMP with a single Get request for thirteen variables, then
' turns the answer into report lines and stored records. The version name chooses the protocol
' version and packet type. The request is sent once, and each result is read by its position in
' the response. Positions 0 to 8 fill the shared _reportLines list and the inventory data, and
' positions 9 to 12 describe one cartridge and its level. Failures go to _errorLog through framed
' entries, each followed by GravaLogError.
Option Explicit On

Imports System.Net
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Declarations"

#End Region

#Region "Methods"

    ''' <summary>
    ''' versionName is upper-cased and trimmed before it is matched. host is used both for the UDP
    ''' target and, unchanged, for the alert, event and XML calls.
    ''' </summary>
    Private Sub PollPrinter58(ByVal host As String, ByVal community As String, ByVal versionName As String, ByVal flag As Boolean)

        ' This outer block catches only SnmpException; other exceptions raised outside the inner
        ' Try blocks go to the caller.
        Try
            Dim response As Object
            Dim requestPdu As Pdu
            Dim modeText, cpuText, modeCode As String
            Dim agentParams As AgentParameters
            Dim timestamp, systemText As String
            Dim statusValue As Integer
            Dim systemParts As String()
            Dim cartridgeName, cartridgeDescription, supplyType As String
            Dim levelPercent As Integer
            Dim colorName As String

            ' community name
            Dim communityName As OctetString = New OctetString(community)
            ' Create Parameters class with version and community
            agentParams = New AgentParameters(communityName)

            ' Name string definitions
            Dim ipInLabel As String = "IP ADDRESS IN "
            Dim ipOutLabel As String = "IP ADDRESS OUT "

            ' timestamp keeps minutes and goes into every report line and the XML. dateText keeps
            ' only the day and goes only to SaveSupplyLevel.
            timestamp = Format(System.DateTime.Now, "yyyy-MM-dd HH:mm")

            Dim dateText As String = Format(System.DateTime.Now, "yyyy-MM-dd")

            ' Both lists are class fields, so they are cleared first and afterwards hold only the
            ' lines from this poll.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The packet object matches the chosen version, but Request replaces it with the
            ' agent's reply further down.
            Select Case versionName.ToUpper().Trim()

                Case "SNMPV1"
                    agentParams.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet()
                Case "SNMPV2C"
                    agentParams.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet()
                Case "SNMPV3"
                    agentParams.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet()

            End Select

            ' IP address or hostname to query
            Dim address As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(host)

            ' create SNMP connection class
            Dim target As UdpTarget = New UdpTarget(CType(address, System.Net.IPAddress), 161, 2000, 1)

            ' Pdu class used for all requests
            requestPdu = New Pdu(PduType.Get)

            ' Add values to wanted info Request
            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            ' The order of these thirteen entries fixes the positions 0 to 12 read below, so
            ' inserting or reordering one shifts every index.
            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82368311))
            requestPdu.VbList.Add(ResourceStrings.GetString(82370789))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436187))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436163))
            requestPdu.VbList.Add(ResourceStrings.GetString(82370678))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439468))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439425))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439906))
            requestPdu.VbList.Add(ResourceStrings.GetString(82372650))

            ' Send request and retrieve Value
            Try
                ' The Finally block closes the UDP target whether Request returns or throws, so
                ' the socket is released before any parsing starts.
                response = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            ' Every read below chains three late-bound calls with property names from
            ' ResourceStrings. The first call is on the response, the second takes the position
            ' index, and the third yields the value that ToString turns into text.
            systemText = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' Split always returns at least one element, so systemParts(0) exists even for empty
            ' text. It holds the first space-separated word.
            systemParts = systemText.Split(" "c)

            Dim value1 As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            Dim value2 As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            modeText = String.Empty
            modeCode = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' The match is on exact text. For example, "80 03" gives "ferment", and any code not
            ' listed leaves modeText empty.
            Select Case modeCode

                Case "80 02"

                    modeText = "bar code"

                Case "80 03"

                    modeText = "ferment"

                Case "80 04"

                    modeText = "regenerative"

                Case "80 05"

                    modeText = "regenerative bar code"

                Case "80 0D"

                    modeText = "Zebra regenerative"

            End Select

            'CPU
            cpuText = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace("0x", String.Empty).Replace("80 ", String.Empty).Replace("00 ", String.Empty).Replace("0A ", String.Empty).Replace("00", String.Empty))

            Dim value5 As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' The Replace steps run in order before HexToString, as they do for positions 4 and 6.
            ' For example, "0x80 00 41 42" becomes "80 00 41 42", then "00 41 42", then "41 42".
            ' The final bare "00" step removes zero pairs left without a trailing space, such as
            ' one at the end.
            Dim hexValue7 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace("0x", String.Empty).Replace("80 ", String.Empty).Replace("00 ", String.Empty).Replace("0A ", String.Empty).Replace("00", String.Empty))

            Dim hexValue6 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace("0x", String.Empty).Replace("80 ", String.Empty).Replace("00 ", String.Empty).Replace("0A ", String.Empty).Replace("00", String.Empty))

            ' CInt throws InvalidCastException on non-numeric text, and no catch in this method
            ' takes that exception.
            statusValue = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            ' Adiciona os valores de ID deviceInfo aos arraylist
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timestamp & ";" & cpuText & " MHz;" & CStr(statusValue))

            ' Device Cartridges
            Try
                ' The cartridge section has its own Try, so a failure here is logged and the
                ' alerts and XML steps still run. Only one fixed cartridge name is recorded.
                cartridgeName = "Cartridge 1"
                cartridgeDescription = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                Dim cartridgeInfo As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                supplyType = _dh.Toner
                ' The level is position 11 divided by position 10, times 100, using floating
                ' division before CInt rounds. For example, 45 / 90 * 100 = 50, and 1 / 3 * 100 =
                ' 33.3, which gives 33. If position 10 is 0, the quotient is not finite, CInt
                ' throws, and the catch below logs it.
                levelPercent = CInt(CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                colorName = _dh.Color_Black

                ' add the values read to arraylist
                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & timestamp & ";" & cpuText & ";" & CStr(statusValue) & ";" & cartridgeName & ";" & cartridgeDescription & ";" & cartridgeInfo & ";" & supplyType & ";" & CStr(levelPercent) & ";" & colorName)
                ' The supply record is saved only after the detail line has been added. It
                ' receives dateText rather than timestamp, and the full systemText.
                Call SaveSupplyLevel(_deviceName, _deviceSerial, dateText, systemText, "HP Laser Printer", cpuText, supplyType, colorName, cartridgeName, statusValue, cartridgeDescription, levelPercent)

            Catch ex As Exception

                ' Each error entry is four lines framed by dashes, and GravaLogError is called
                ' right after the entry is added.
                _errorLog.Add("-----------------------------------------------------------------")
                _errorLog.Add(Format(System.DateTime.Now, "yyyy-MM-dd HH:mm") & " - GetData ==> Erro ao ler informações do Cartridge.")
                _errorLog.Add(Format(System.DateTime.Now, "yyyy-MM-dd HH:mm") & " - GetData ==> Exception: " & ex.Message)
                _errorLog.Add("-----------------------------------------------------------------")
                GravaLogError()

            End Try

            ' Alertas and Eventos are refreshed whatever the cartridge section's outcome. The
            ' second call receives the cpuText and statusValue parsed above.
            Alertas = GetDeviceAlerts(host, community, versionName)
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, versionName, cpuText, _deviceName, _deviceSerial, statusValue)

            ' Registar no xml
            Try

                ' WriteXMLData and SaveInventoryReport share one Try, so if the XML write throws,
                ' the inventory report is not saved.
                WriteXMLData(host, community, versionName, systemParts(0), systemText, cpuText, timestamp)

                ' The arguments are, in order: the first system word, the full system text,
                ' cpuText, position 5, position 2, modeText, then positions 7 and 6, host,
                ' position 1 and the two labels.
                Call SaveInventoryReport(_deviceName, _deviceSerial, timestamp, systemParts(0), systemText, cpuText, value5, value2, modeText, hexValue7, hexValue6, host, value1, ipInLabel, ipOutLabel)

            Catch ex As Exception

                _errorLog.Add("-----------------------------------------------------------------")
                _errorLog.Add(Format(System.DateTime.Now, "yyyy-MM-dd HH:mm") & " - GetData ==> Erro ao inserir informações de rede do dispositivo.")
                _errorLog.Add(Format(System.DateTime.Now, "yyyy-MM-dd HH:mm") & " - GetData ==> Exception: " & ex.Message)
                _errorLog.Add("-----------------------------------------------------------------")
                GravaLogError()

            End Try

        Catch ex As SnmpException

            _errorLog.Add("-----------------------------------------------------------------")
            _errorLog.Add(Format(System.DateTime.Now, "yyyy-MM-dd HH:mm") & " - GetData ==> Erro ao ler informações do dispositivo.")
            ' This entry also records host, so the log shows which device failed to answer.
            _errorLog.Add(Format(System.DateTime.Now, "yyyy-MM-dd HH:mm") & " - GetData ==> Exception: " & host)
            _errorLog.Add(Format(System.DateTime.Now, "yyyy-MM-dd HH:mm") & " - GetData ==> Exception: " & ex.Message)
            _errorLog.Add("-----------------------------------------------------------------")
            GravaLogError()

        End Try

    End Sub

#End Region

End Class
