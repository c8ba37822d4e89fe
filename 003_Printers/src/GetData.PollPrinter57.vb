' Polls one colour printer for supply and inventory data and records the results in the shared
' report, detail, supply-level and inventory stores of GetData. A single SNMP Get with eleven
' bindings returns a first value, a serial, make and model, a status code, the location, alerts
' and five integer levels, and five report lines are built from these. Eight web requests to the
' device then return name, level, colour, status, maximum and type arrays for four colours, plus a
' designation and a model, and each colour gives one detail line and one SaveSupplyLevel call.
' Alerts and events are fetched next, and then the XML and the inventory report are written.
' Failures in the web stage or the XML stage are logged through _errorLog and GravaLogError and
' the method carries on, while an SnmpException raised outside those stages ends the poll after
' logging.
Imports SnmpSharpNet

Partial Public Class GetData

    'Impressora Colorida
    Private Sub PollPrinter57(ByVal deviceIp As String, ByVal community As String, ByVal versionName As String, ByVal flag As Boolean)
        Try
            Dim communityString As New OctetString(community)
            ' The community string is wrapped as an OctetString for AgentParameters, and the
            ' version is set on agentParams by the Select below, before the request is sent.
            Dim agentParams As New AgentParameters(communityString)
            ' These two values are passed only to SaveInventoryReport at the end.
            Dim fixedValue1 As String = ResourceStrings.GetString(82443000)
            Dim fixedValue2 As String = ResourceStrings.GetString(82437233)

            ' Both timestamps come from separate DateTime.Now reads in different formats.
            ' collectTime goes into the report lines, detail lines, XML and snapshot, and readTime
            ' only into SaveSupplyLevel.
            Dim collectTime As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim readTime As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            'Clear
            _reportLines.Clear()
            ' Both lists start empty, so after a full run they hold only the five report lines and
            ' four detail lines from this call; if an exception stops the poll part-way, they keep
            ' whatever was added before it.
            _detailLines.Clear()
            Dim snmpResult As Object
            ' The upper-cased, trimmed version name picks both agentParams.Version and the packet
            ' type first placed in snmpResult. That packet is replaced by the reply from
            ' target.Request, so the choice takes effect through agentParams. A name that matches
            ' none of the three cases leaves both untouched.
            Select Case versionName.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    snmpResult = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    snmpResult = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    snmpResult = New SnmpV3Packet()
            End Select

            Dim deviceAgent As New IpAddress(deviceIp)
            ' The target uses UDP port 161, a 2000 millisecond timeout and one retry.
            Dim target As New UdpTarget(CType(deviceAgent, System.Net.IPAddress), 161, 2000, 1)

            'Valores para Análise de Consumíveis
            Dim requestPdu As New Pdu(PduType.Get)
            ' The order of these eleven bindings is part of the method's contract, because the
            ' values are read back below by position 0 to 10. Adding, removing or moving a binding
            ' shifts every later index.
            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82368311))
            requestPdu.VbList.Add(ResourceStrings.GetString(82370789))
            requestPdu.VbList.Add(ResourceStrings.GetString(82370678))
            requestPdu.VbList.Add(ResourceStrings.GetString(82372839))
            requestPdu.VbList.Add(ResourceStrings.GetString(82372784))
            requestPdu.VbList.Add(ResourceStrings.GetString(82371448))
            requestPdu.VbList.Add(ResourceStrings.GetString(82371410))

            'Faz o pedido
            Try
                ' The reply replaces the placeholder packet in snmpResult. Finally closes the
                ' target whether or not Request throws, and an SnmpException from here goes to the
                ' outer catch.
                snmpResult = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            ' Each value is read by late binding as a chain of three members of the reply: a
            ' property, an indexed member taking the binding position, and a value member, turned
            ' into text. Here position 0 gives lst, position 1 gives device_serial, and so on up
            ' to position 10 for level5.
            Dim lst As String = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' The first space-separated token, lst_split(0), goes to WriteXMLData and
            ' SaveInventoryReport along with the full lst. Text with no space gives a one-element
            ' array that holds the whole string.
            Dim lst_split As String() = lst.Split(" "c)
            ' This SNMP serial is passed only to SaveInventoryReport. The report, detail and
            ' supply lines use the _deviceSerial field instead.
            Dim device_serial As String = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim device_make_model As String = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim device_status As String = String.Empty
            Dim device_status_code As String = CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' The status code is compared as text with five resource strings, and each match sets
            ' a matching status text. A code that matches none leaves device_status empty, and
            ' that empty text reaches SaveInventoryReport.
            Select Case device_status_code 'Define status
                Case ResourceStrings.GetString(82437027)
                    device_status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    device_status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    device_status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    device_status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    device_status = ResourceStrings.GetString(82436943)
            End Select
            ' Five substrings are stripped from the raw value, in this order, before HexToString
            ' converts what is left. device_alerts on the next line is cleaned the same way from
            ' position 5.
            Dim device_location As String = HexToString(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim device_alerts As String = HexToString(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' CInt throws InvalidCastException on text that is not numeric. That is not an
            ' SnmpException, so the outer catch does not take it and it leaves this method.
            Dim level1 As Integer = CInt(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim level2 As Integer = CInt(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim level3 As Integer = CInt(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim level4 As Integer = CInt(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim level5 As Integer = CInt(CallByName(CallByName(CallByName(snmpResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' Both stay empty unless the web stage reaches its last two statements, and either way
            ' they are passed to SaveInventoryReport.
            Dim device_input_designation As String = String.Empty
            Dim device_input_model As String = String.Empty

            'Escreve Dados Para Análise de Consumiveis
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + collectTime + ResourceStrings.GetString(82438990) + device_location + ResourceStrings.GetString(82436922) + CStr(level1))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + collectTime + ResourceStrings.GetString(82438990) + device_location + ResourceStrings.GetString(82443894) + CStr(level2))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + collectTime + ResourceStrings.GetString(82438990) + device_location + ResourceStrings.GetString(82443870) + CStr(level3))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + collectTime + ResourceStrings.GetString(82438990) + device_location + ResourceStrings.GetString(82407848) + CStr(level4))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + collectTime + ResourceStrings.GetString(82438990) + device_location + ResourceStrings.GetString(82407824) + CStr(level5))

            Try
                ' Each request URL is a base string plus deviceIp plus a path, and the second
                ' argument selects the item. The result is turned into a string array by a
                ' late-bound member given a carriage return. Only positions 1 to 4 are used for
                ' the four colours, so an array with fewer than five elements raises
                ' IndexOutOfRangeException, which the catch below logs.
                Dim pcl_input_name As String() = CallByName(Web_Request(ResourceStrings.GetString(82381403) + deviceIp + ResourceStrings.GetString(82374073), ResourceStrings.GetString(82371891)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr)
                Dim pcl_input_level As String() = CallByName(Web_Request(ResourceStrings.GetString(82381403) + deviceIp + ResourceStrings.GetString(82374073), ResourceStrings.GetString(82373894)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr)
                Dim regs_cor As String() = CallByName(Web_Request(ResourceStrings.GetString(82381403) + deviceIp + ResourceStrings.GetString(82374073), ResourceStrings.GetString(82372336)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr)
                Dim regs_status As String() = CallByName(Web_Request(ResourceStrings.GetString(82381403) + deviceIp + ResourceStrings.GetString(82374073), ResourceStrings.GetString(82372291)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr)
                Dim pcl_input_max As String() = CallByName(Web_Request(ResourceStrings.GetString(82381403) + deviceIp + ResourceStrings.GetString(82374073), ResourceStrings.GetString(82373981)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr)
                Dim pcl_input_type As String() = CallByName(Web_Request(ResourceStrings.GetString(82381403) + deviceIp + ResourceStrings.GetString(82374073), ResourceStrings.GetString(82374046)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr)
                ' Model and designation use a different path string from the six requests above.
                ' Only the last element of each result is used.
                Dim pcl_input_model As String() = CallByName(Web_Request(ResourceStrings.GetString(82381403) + deviceIp + ResourceStrings.GetString(82372236), ResourceStrings.GetString(82372192)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr)
                Dim pcl_input_designation As String() = CallByName(Web_Request(ResourceStrings.GetString(82381403) + deviceIp + ResourceStrings.GetString(82372236), ResourceStrings.GetString(82372149)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr)

                'PRETO
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + collectTime + ResourceStrings.GetString(82438990) + device_location + ResourceStrings.GetString(82438990) + CStr(level1) + ResourceStrings.GetString(82438990) + pcl_input_name(1) + ResourceStrings.GetString(82438990) + pcl_input_level(1) + ResourceStrings.GetString(82438990) + regs_cor(1) + ResourceStrings.GetString(82438990) + regs_status(1) + ResourceStrings.GetString(82438990) + pcl_input_max(1) + ResourceStrings.GetString(82438990) + pcl_input_type(1))
                ' Each colour adds its detail line and then saves its supply level. The call
                ' passes readTime rather than collectTime, the _dh.Toner kind, that colour's
                ' constant and position n of the web arrays. The SNMP level argument is level1 for
                ' all four colours. CInt on the maximum throws on non-numeric text, and any
                ' colours already saved remain saved when the catch runs.
                SaveSupplyLevel(_deviceName, _deviceSerial, readTime, lst, ResourceStrings.GetString(82433432), device_location, _dh.Toner, _dh.Color_Black, pcl_input_name(1), level1, pcl_input_level(1), CInt(pcl_input_max(1)))
                'CYAN
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + collectTime + ResourceStrings.GetString(82438990) + device_location + ResourceStrings.GetString(82438990) + CStr(level1) + ResourceStrings.GetString(82438990) + pcl_input_name(2) + ResourceStrings.GetString(82438990) + pcl_input_level(2) + ResourceStrings.GetString(82438990) + regs_cor(2) + ResourceStrings.GetString(82438990) + regs_status(2) + ResourceStrings.GetString(82438990) + pcl_input_max(2) + ResourceStrings.GetString(82438990) + pcl_input_type(2))
                SaveSupplyLevel(_deviceName, _deviceSerial, readTime, lst, ResourceStrings.GetString(82433432), device_location, _dh.Toner, _dh.Color_Cyan, pcl_input_name(2), level1, pcl_input_level(2), CInt(pcl_input_max(2)))
                'MAGENTA
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + collectTime + ResourceStrings.GetString(82438990) + device_location + ResourceStrings.GetString(82438990) + CStr(level1) + ResourceStrings.GetString(82438990) + pcl_input_name(3) + ResourceStrings.GetString(82438990) + pcl_input_level(3) + ResourceStrings.GetString(82438990) + regs_cor(3) + ResourceStrings.GetString(82438990) + regs_status(3) + ResourceStrings.GetString(82438990) + pcl_input_max(3) + ResourceStrings.GetString(82438990) + pcl_input_type(3))
                SaveSupplyLevel(_deviceName, _deviceSerial, readTime, lst, ResourceStrings.GetString(82433432), device_location, _dh.Toner, _dh.Color_Magenta, pcl_input_name(3), level1, pcl_input_level(3), CInt(pcl_input_max(3)))
                'YELLOW
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + collectTime + ResourceStrings.GetString(82438990) + device_location + ResourceStrings.GetString(82438990) + CStr(level1) + ResourceStrings.GetString(82438990) + pcl_input_name(4) + ResourceStrings.GetString(82438990) + pcl_input_level(4) + ResourceStrings.GetString(82438990) + regs_cor(4) + ResourceStrings.GetString(82438990) + regs_status(4) + ResourceStrings.GetString(82438990) + pcl_input_max(4) + ResourceStrings.GetString(82438990) + pcl_input_type(4))
                SaveSupplyLevel(_deviceName, _deviceSerial, readTime, lst, ResourceStrings.GetString(82433432), device_location, _dh.Toner, _dh.Color_Yellow, pcl_input_name(4), level1, pcl_input_level(4), CInt(pcl_input_max(4)))

                ' Count() takes the last element, so a two-element result gives index 1. An empty
                ' array gives index -1 and throws into the catch, and in that case
                ' device_input_model is not set.
                device_input_designation = pcl_input_designation(pcl_input_designation.Count() - 1)
                device_input_model = pcl_input_model(pcl_input_model.Count() - 1)

            Catch ex As Exception

                'Grava no Log e manda alertas
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' The log block is written as a separator, a timestamped stage message, the
                ' timestamped exception message and a closing separator. GravaLogError then writes
                ' it out, and execution goes on to the alerts and XML steps.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82378725))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                'Grava Log
                GravaLogError()

            End Try

            ' Alerts and events are fetched whether or not the web stage succeeded. Eventos gets
            ' location, name, serial and level1 in addition to the connection details.
            Alertas = GetDeviceAlerts(deviceIp, community, versionName)

            Eventos = _deviceEvents.GetDeviceAlerts(deviceIp, community, versionName, device_location, _deviceName, _deviceSerial, level1)

            'XML
            Try
                'Grava XML
                WriteXMLData(deviceIp, community, versionName, lst_split(0), lst, device_location, collectTime)
                'Atualiza Variáveis
                SaveInventoryReport(_deviceName, _deviceSerial, collectTime, lst_split(0), lst, device_location, device_alerts, device_make_model, device_status, device_input_designation, device_input_model, deviceIp, device_serial, fixedValue1, fixedValue2)

            Catch ex As Exception
                'Grava no Log e manda alertas
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' An exception from WriteXMLData or SaveInventoryReport is logged in the same
                ' four-line form with its own stage message. If WriteXMLData throws,
                ' SaveInventoryReport is not called.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                'Grava Log
                GravaLogError()
            End Try

        Catch ex As SnmpException

            'Grava no Log e manda alertas
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' Only SnmpException is caught at this level, and its log block also records deviceIp.
            ' Other exception types raised outside the two inner handlers, such as a CInt failure
            ' on a level, propagate to the caller without being logged here.
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82392920))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + deviceIp)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            'Grava Log
            GravaLogError()

        End Try
    End Sub

End Class
