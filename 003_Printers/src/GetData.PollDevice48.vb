' Polls one network device over SNMP and HTTP and writes its readings into the class's shared
' report, detail and error collections. One SNMP Get carrying twelve request entries is sent over
' UDP, and values are read back from the response by position. A separate web request returns
' comma-separated text whose fields become more report lines. Each stage after the SNMP request
' has its own Try, so a failed web read or detail line is logged through _errorLog and
' GravaLogError while the later alert, event, XML and inventory steps still run. _deviceName and
' _deviceSerial are only read here, so they must be set before the call.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections
Imports System.Text
Imports System.Math
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' hostAddress is parsed as an IP address for the UDP target and is also used to build the web
    ''' request URL. version is matched after upper-casing and trimming, so surrounding spaces and
    ''' letter case do not matter.
    ''' </summary>
    Private Sub PollDevice48(ByVal hostAddress As String, ByVal community As String, ByVal version As String, ByVal refresh As Boolean)
        Try 
	    Dim communityString As OctetString = New OctetString(community)
	    Dim agentParams As AgentParameters = New AgentParameters(communityString)

	    ' contador and nivel are not used until the final SaveInventoryReport call.
	    Dim contador As String = ResourceStrings.GetString(82439336)
	    Dim nivel As String = ResourceStrings.GetString(82437233)

	    ' The timestamp is taken once, so every report and detail line from this poll carries the
	    ' same time, while error entries format DateTime.Now again when they are written.
	    Dim dataHora As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
	    ' Clearing here makes _reportLines start empty for each device polled.
	    _reportLines.Clear()

	    Dim result As Object = Nothing

	    ' If none of the three cases matches, neither the agent version nor a packet is set here;
	    ' result is replaced by the return value of Request in either case.
	    Select Case version.ToUpper.Trim
	        Case ResourceStrings.GetString(82414588)
	            agentParams.Version = SnmpVersion.Ver1
	            result = New SnmpV1Packet()
	        Case ResourceStrings.GetString(82414568)
	            agentParams.Version = SnmpVersion.Ver2
	            result = New SnmpV2Packet()
	        Case ResourceStrings.GetString(82414564)
	            agentParams.Version = SnmpVersion.Ver3
	            result = New SnmpV3Packet()
	    End Select

	    ' This targets SNMP port 161 with a 2000 ms timeout and one retry.
	    Dim target As UdpTarget = New UdpTarget(CType(New IpAddress(hostAddress), System.Net.IPAddress), 161, 2000, 1)

	    Dim rc As Pdu = New Pdu(PduType.Get)

	    ' The order of these twelve entries defines the positions 0 to 11 that are read back
	    ' below.
	    rc.VbList.Add(ResourceStrings.GetString(82386066))
	    rc.VbList.Add(ResourceStrings.GetString(82390088))
	    rc.VbList.Add(ResourceStrings.GetString(82396578))
	    rc.VbList.Add(ResourceStrings.GetString(82391976))
	    rc.VbList.Add(ResourceStrings.GetString(82439209))
	    rc.VbList.Add(ResourceStrings.GetString(82439184))
	    rc.VbList.Add(ResourceStrings.GetString(82436187))
	    rc.VbList.Add(ResourceStrings.GetString(82436163))
	    rc.VbList.Add(ResourceStrings.GetString(82436139))
	    rc.VbList.Add(ResourceStrings.GetString(82439468))
	    rc.VbList.Add(ResourceStrings.GetString(82439425))
	    rc.VbList.Add(ResourceStrings.GetString(82439906))

	    ' Close runs in Finally so the UDP socket is released even when Request throws; the
	    ' exception then reaches the outer catch if it is an SnmpException.
	    Try
	    	result = target.Request(rc, agentParams)
	    Finally
	    	target.Close()
	    End Try

	    Dim tipoLeitura As String = ResourceStrings.GetString(82433310)
	    ' Each value is read through a chain of three late-bound members named by resource
	    ' strings, with the middle one indexed by position. For example, index 0 reads the
	    ' response entry matching the first request entry.
	    Dim valor0 As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
	    Dim valor2 As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
	    Dim valor4 As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
	    Dim valor3 As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
	    Dim valor1 As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
	    ' The CInt conversion throws on non-numeric text. It sits outside the inner Try blocks and
	    ' is not an SnmpException, so it leaves the method.
	    Dim valor5 As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString())
	    ' Three substrings are removed from the value's text before HexToString decodes what
	    ' remains.
	    Dim texto6 As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
	    Dim texto7 As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
	    ' estado stays empty when codigo8 matches none of the five cases below.
	    Dim estado As String = String.Empty
	    Dim codigo8 As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString()

	    Select Case codigo8
	        Case ResourceStrings.GetString(82437027)
	            estado = ResourceStrings.GetString(82436987)
	        Case ResourceStrings.GetString(82437019)
	            estado = ResourceStrings.GetString(82436983)
	        Case ResourceStrings.GetString(82437011)
	            estado = ResourceStrings.GetString(82436965)
	        Case ResourceStrings.GetString(82437003)
	            estado = ResourceStrings.GetString(82436958)
	        Case ResourceStrings.GetString(82436995)
	            estado = ResourceStrings.GetString(82436943)
	    End Select

	    ' The first report line pairs valor1 with the numeric reading at position 5.
	    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dataHora + ResourceStrings.GetString(82438990) + valor1 + ResourceStrings.GetString(82436922) + CStr(valor5))

	    Try
	        ' The page text is passed to a late-bound member with a carriage-return argument, and
	        ' the result is treated as an array of lines. A response with fewer than seven lines
	        ' throws, which is caught below.
	        Dim linhas As String() = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) + hostAddress + ResourceStrings.GetString(82396512), ResourceStrings.GetString(82396466)), ResourceStrings.GetString(82381822), CallType.Get, ControlChars.Cr), String())
	        Dim campos3 As String() = linhas(3).Split(New Char() {","c})
	        Dim campos4 As String() = linhas(4).Split(New Char() {","c})
	        Dim campos5 As String() = linhas(5).Split(New Char() {","c})
	        Dim campos6 As String() = linhas(6).Split(New Char() {","c})
	        Dim valores As ArrayList = New ArrayList()
	        valores.Clear()
	        valores.Add(campos3(0))
	        valores.Add(campos3(1))
	        valores.Add(campos3(2))
	        valores.Add(campos3(3))
	        valores.Add(campos3(4))
	        valores.Add(campos3(5))
	        valores.Add(campos4(0))
	        valores.Add(campos4(1))
	        valores.Add(campos4(2))
	        valores.Add(campos4(3))
	        valores.Add(campos4(4))
	        valores.Add(campos4(5))
	        valores.Add(campos5(0))
	        valores.Add(campos5(1))
	        valores.Add(campos5(2))
	        valores.Add(campos5(3))
	        valores.Add(campos5(4))
	        valores.Add(campos5(5))
	        valores.Add(campos6(0))
	        valores.Add(campos6(1))
	        valores.Add(campos6(2))
	        valores.Add(campos6(3))

	        ' valores(15) is campos5(3). Likewise 13 and 14 are campos5(1) and campos5(2), 11 is
	        ' campos4(5), 16 is campos5(4) and 21 is campos6(3). A non-numeric field throws
	        ' partway through, and report lines added before it remain.
	        Dim web15 As Integer = CInt(valores(15))
	        _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dataHora + ResourceStrings.GetString(82438990) + valor1 + ResourceStrings.GetString(82437538) + CStr(web15))
	        Dim web13 As Integer = CInt(valores(13))
	        _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dataHora + ResourceStrings.GetString(82438990) + valor1 + ResourceStrings.GetString(82437526) + CStr(web13))
	        Dim web14 As Integer = CInt(valores(14))
	        _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dataHora + ResourceStrings.GetString(82438990) + valor1 + ResourceStrings.GetString(82437499) + CStr(web14))
	        Dim web11 As Integer = CInt(valores(11))
	        _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dataHora + ResourceStrings.GetString(82438990) + valor1 + ResourceStrings.GetString(82380239) + CStr(web11))
	        Dim web16 As Integer = CInt(valores(16))
	        _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dataHora + ResourceStrings.GetString(82438990) + valor1 + ResourceStrings.GetString(82395262) + CStr(web16))
	        Dim web21 As Integer = CInt(valores(21))
	        _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dataHora + ResourceStrings.GetString(82438990) + valor1 + ResourceStrings.GetString(82437485) + CStr(web21))
	    Catch ex As Exception
	        ' A web-read failure is logged with the host and exception message, then execution
	        ' continues with the detail line.
	        _errorLog.Add(ResourceStrings.GetString(82396448))
	        _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82396884))
	        _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + hostAddress)
	        _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
	        _errorLog.Add(ResourceStrings.GetString(82438662))
	        Me.GravaLogError()
	    End Try

	    Try
	        ' Positions 9 to 11 are read only inside this Try, so an invalid value there costs
	        ' just the detail line.
	        Dim valor9 As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString()
	        Dim detalhe1 As String = String.Empty
	        Dim valor10 As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())
	        Dim valor11 As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString())
	        Dim detalhe2 As String = String.Empty
	        ' The two detail fields are always empty strings. The line holds the same name,
	        ' serial, time and valor1 as the report lines, plus valor5, valor9 and valor11 wrapped
	        ' in resource-string text.
	        _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dataHora + ResourceStrings.GetString(82438990) + valor1 + ResourceStrings.GetString(82438990) + CStr(valor5) + ResourceStrings.GetString(82438990) + valor9 + ResourceStrings.GetString(82438990) + detalhe1 + ResourceStrings.GetString(82438990) + detalhe2 + ResourceStrings.GetString(82437433) + CStr(valor11) + ResourceStrings.GetString(82436911))
	    Catch ex As Exception
	        _errorLog.Add(ResourceStrings.GetString(82438662))
	        _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82396814))
	        ' Unlike the other error blocks, this one includes valor0 alongside the host address.
	        _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + valor0 + ResourceStrings.GetString(82414481) + hostAddress)
	        _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
	        _errorLog.Add(ResourceStrings.GetString(82438662))
	        Me.GravaLogError()
	    End Try

	    ' These two alert calls sit outside any inner Try, so only an SnmpException raised here is
	    ' caught and logged by the outer handler.
	    Alertas = GetDeviceAlerts(hostAddress, community, version)

	    'Eventos
	    Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, version, valor1, _deviceName, _deviceSerial, valor5)

	    Try

	        ' WriteXMLData runs first, so if it throws, SaveInventoryReport is skipped for this
	        ' poll.
	        WriteXMLData(hostAddress, community, version, tipoLeitura, valor0, valor1, dataHora)

	        ' Arguments are positional; texto7 deliberately precedes texto6 and must keep matching
	        ' the parameter order of SaveInventoryReport.
	        SaveInventoryReport(_deviceName, _deviceSerial, dataHora, tipoLeitura, valor0, valor1, valor2, valor4, estado, texto7, texto6, hostAddress, valor3, contador, nivel)

	    Catch ex As Exception
	        ' The error entries are bracketed by the same resource-string line before and after,
	        ' then handed to GravaLogError.
	        _errorLog.Add(ResourceStrings.GetString(82438662))
	        _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
	        _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + hostAddress)
	        _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
	        _errorLog.Add(ResourceStrings.GetString(82438662))
	        Me.GravaLogError()

	    End Try

        Catch ex As SnmpException
	    ' An SnmpException anywhere in the method, most directly from Request, ends the poll here.
	    ' Report lines already added by then stay in _reportLines.
	    _errorLog.Add(ResourceStrings.GetString(82438662))
	    _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82396884))
	    _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + hostAddress)
	    _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
	    _errorLog.Add(ResourceStrings.GetString(82438662))
	    Me.GravaLogError()
        End Try


    End Sub

End Class
