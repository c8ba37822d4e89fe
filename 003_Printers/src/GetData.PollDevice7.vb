' Polls one printer over SNMP and turns the replies into report lines, detail lines, stored supply
' levels, alert and event records, and an inventory report. PollDevice7 builds one GET request
' holding fifteen variable bindings, sends it through a UdpTarget, and reads each answer back by
' its position in the reply. Tray and output-bin capacities come from separate QueryValueInt
' calls, and alerts and events are gathered by GetDeviceAlerts and _deviceEvents. The method
' relies on class state set elsewhere in GetData, such as _deviceName, _deviceSerial and _dh, and
' writes into the shared _reportLines, _detailLines and _errorLog lists.
Imports System.Net
Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData

#Region " Declarations "

#End Region


#Region " Methods "

    ''' <summary>
    ''' srv_address must be text that SnmpSharpNet.IpAddress accepts, and snmp_version is matched
    ''' without regard to case or surrounding spaces. The outer handler catches only SnmpException,
    ''' so any other exception raised outside the two inner Try blocks, such as a failed CInt
    ''' conversion, leaves this method and reaches the caller.
    ''' </summary>
    Private Sub PollDevice7(ByVal srv_address As String, ByVal snmp_community As String, ByVal snmp_version As String, ByVal bool_flush As Boolean)

        Try

            Dim packet As Object
            Dim pdu As Pdu
            Dim machine_serial, date_created, device_status, device_status_code As String
            Dim para As AgentParameters
            Dim error_status As Integer
            Dim system_description, system_name, page_count, scan_count, toner_type As String
            Dim toner_remaining As Integer
            Dim toner_color As String

            ' The community is wrapped as an OctetString so AgentParameters can carry it into the
            ' request made below.
            Dim community As New OctetString(snmp_community)
            para = New AgentParameters(community)

            'User Registry Key
            Dim regKey_group As String = ResourceStrings.GetString(82439336)
            ' Both registry values are only passed on to SaveInventoryReport at the end of the
            ' method.
            Dim regKey_item As String = ResourceStrings.GetString(82437233)

            'Current Date and Time 
            '-----------------------------------
            date_created = Format(Date.Now, ResourceStrings.GetString(82439080))
            ' Date.Now is read twice with two different format patterns. date_created goes into
            ' every report, detail and inventory line, while time_created is used only by
            ' SaveSupplyLevel.
            Dim time_created As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            'Reinicia arrays
            '-----------------------------------
            _reportLines.Clear()
            ' Both lists are cleared first, so after the call they hold only lines for this device
            ' and none from an earlier poll.
            _detailLines.Clear()

            'Empacota com a versão selecionada
            '-----------------------------------
            Select Case snmp_version.ToUpper.Trim
                ' Each of the three cases sets the protocol version on the agent parameters. If
                ' none matches, para.Version is left as it was. The packet created in each case is
                ' replaced by the reply at the Request call.
                Case ResourceStrings.GetString(82414588)
                    para.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    para.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    para.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet
            End Select

            'define o alvo
            '-----------------------------------
            Dim address As New SnmpSharpNet.IpAddress(srv_address)
            ' Standard SNMP port 161, a 2000 ms timeout and one retry.
            Dim target As UdpTarget = New UdpTarget(address, 161, 2000, 1)

            'Faz o pacote GET
            '-----------------------------------
            pdu = New Pdu(PduType.Get)

            ' The order of these Add calls matters: the reply is read back by index 0 to 14, one
            ' index per binding, in the order added here.
            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82326636))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82392063))
            pdu.VbList.Add(ResourceStrings.GetString(82329601))
            pdu.VbList.Add(ResourceStrings.GetString(82397990))
            pdu.VbList.Add(ResourceStrings.GetString(82439233))
            ' The same entry is added four times, at positions 8 to 11. Each copy is read back on
            ' its own as error_status through error_status_4.
            pdu.VbList.Add(ResourceStrings.GetString(82327039))
            pdu.VbList.Add(ResourceStrings.GetString(82327039))
            pdu.VbList.Add(ResourceStrings.GetString(82327039))
            pdu.VbList.Add(ResourceStrings.GetString(82327039))
            pdu.VbList.Add(ResourceStrings.GetString(82439468))
            pdu.VbList.Add(ResourceStrings.GetString(82439425))
            pdu.VbList.Add(ResourceStrings.GetString(82439906))
            Try
                ' The Finally block closes the target whether Request returns or throws, so the
                ' socket is released before any SnmpException reaches the outer handler.
                packet = target.Request(pdu, CType(para, IAgentParameters)) 'Requisição ao dispositivo
            Finally
                target.Close()
            End Try

            ' Each of these late-bound chains reads a member of the reply, then the indexed member
            ' at the given position, then one member of that item, and converts it to text. Index
            ' 0 here is the first binding added above.
            system_description = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' system_name is not taken from the reply. It is a fixed resource string, so reply
            ' index 1 goes to system_contact instead.
            system_name = ResourceStrings.GetString(82326873)
            Dim system_contact As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim system_location As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString

            'Pega Device Status
            '-----------------------------------
            device_status = String.Empty
            ' device_status starts empty, so a status code that matches none of the five cases
            ' below leaves it as an empty string in the inventory report.
            device_status_code = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Select Case device_status_code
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

            machine_serial = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim system_uptime As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' A substring read from resources is removed from the raw value before HexToString
            ' converts what remains. Index 7 below is handled the same way for device_model.
            Dim device_description As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim device_model As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' CInt throws if the reply value is not numeric. These four lines are outside the
            ' inner Try blocks and the exception is not an SnmpException, so the method ends there
            ' with no report lines written.
            error_status = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim error_status_2 As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim error_status_3 As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim error_status_4 As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            'Coloca na Lista
            '-----------------------------------
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_created & ResourceStrings.GetString(82438990) &
                             machine_serial & ResourceStrings.GetString(82436922) & CStr(error_status))

            'Pega Paper Capacity
            '-----------------------------------
            Dim tray_1_capacity As Integer = QueryValueInt(srv_address, snmp_community, snmp_version, ResourceStrings.GetString(82332384))
            ' Each capacity comes from its own QueryValueInt call with the same address, community
            ' and version, not from the batched reply read above.
            Dim tray_2_capacity As Integer = QueryValueInt(srv_address, snmp_community, snmp_version, ResourceStrings.GetString(82332620))
            Dim tray_3_capacity As Integer = QueryValueInt(srv_address, snmp_community, snmp_version, ResourceStrings.GetString(82332660))
            Dim tray_4_capacity As Integer = QueryValueInt(srv_address, snmp_community, snmp_version, ResourceStrings.GetString(82332580))
            Dim tray_5_capacity As Integer = QueryValueInt(srv_address, snmp_community, snmp_version, ResourceStrings.GetString(82332540))

            'Pega Bin Capacity
            '-----------------------------------
            Dim bin_1_capacity As Integer = QueryValueInt(srv_address, snmp_community, snmp_version, ResourceStrings.GetString(82332500))
            Dim bin_2_capacity As Integer = QueryValueInt(srv_address, snmp_community, snmp_version, ResourceStrings.GetString(82332460))
            Dim bin_3_capacity As Integer = QueryValueInt(srv_address, snmp_community, snmp_version, ResourceStrings.GetString(82332420))
            Dim bin_4_capacity As Integer = QueryValueInt(srv_address, snmp_community, snmp_version, ResourceStrings.GetString(82332892))

            ' Every report row uses the same four leading fields joined by one separator, then a
            ' per-row resource label and the value. Nine capacity rows follow the status row, in
            ' the fixed order trays 1 to 5, then bins 1 to 4.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_created & ResourceStrings.GetString(82438990) &
                             machine_serial & ResourceStrings.GetString(82379870) & CStr(tray_1_capacity))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_created & ResourceStrings.GetString(82438990) &
                             machine_serial & ResourceStrings.GetString(82395569) & CStr(tray_2_capacity))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_created & ResourceStrings.GetString(82438990) &
                             machine_serial & ResourceStrings.GetString(82392937) & CStr(tray_3_capacity))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_created & ResourceStrings.GetString(82438990) &
                             machine_serial & ResourceStrings.GetString(82332721) & CStr(tray_4_capacity))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_created & ResourceStrings.GetString(82438990) &
                             machine_serial & ResourceStrings.GetString(82395528) & CStr(tray_5_capacity))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_created & ResourceStrings.GetString(82438990) &
                             machine_serial & ResourceStrings.GetString(82377512) & CStr(bin_1_capacity))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_created & ResourceStrings.GetString(82438990) &
                             machine_serial & ResourceStrings.GetString(82323044) & CStr(bin_2_capacity))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_created & ResourceStrings.GetString(82438990) &
                             machine_serial & ResourceStrings.GetString(82330087) & CStr(bin_3_capacity))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_created & ResourceStrings.GetString(82438990) &
                             machine_serial & ResourceStrings.GetString(82330058) & CStr(bin_4_capacity))

            'Pega Toner
            '-----------------------------------
            Try
                ' Index 12 is the page count, index 13 the toner maximum and index 14 the toner
                ' remaining, as read below.
                page_count = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString
                scan_count = String.Empty
                Dim toner_maximum_capacity As String = String.Empty
                toner_type = _dh.Toner
                Dim tmp_toner_remaining As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                Dim tmp_toner_maximum_capacity As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                ' Percentage is remaining divided by maximum, times 100, using floating division.
                ' For example, 3000 and 6000 give 0.5 times 100, which is 50. 2000 and 3000 give
                ' 66.67, which CInt rounds to 67. A maximum of zero yields infinity or NaN, so
                ' CInt throws OverflowException. The Catch below then handles it, and neither the
                ' detail line nor the supply level is saved for this poll.
                toner_remaining = CInt(CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString) /
                                       CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
                toner_color = _dh.Color_Black

                ' scan_count and toner_maximum_capacity are empty here, so their fields are blank
                ' but their separators remain. This keeps the column positions the same for every
                ' detail line.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_created & ResourceStrings.GetString(82438990) &
                                 machine_serial & ResourceStrings.GetString(82438990) & CStr(error_status) & ResourceStrings.GetString(82438990) & page_count & ResourceStrings.GetString(82438990) &
                                 scan_count & ResourceStrings.GetString(82438990) & toner_maximum_capacity & ResourceStrings.GetString(82438990) & toner_type & ResourceStrings.GetString(82438990) &
                                 CStr(toner_remaining) & ResourceStrings.GetString(82438990) & toner_color)

                ' SaveSupplyLevel runs only when every value above converted without error,
                ' because any failure jumps to the Catch first.
                SaveSupplyLevel(_deviceName, _deviceSerial, time_created, system_description, system_name, machine_serial, toner_type, toner_color, page_count, error_status,
                                  scan_count, toner_remaining)
            Catch ex As Exception
                ' Each failure is logged as four entries: a resource line before and after, a
                ' timestamped message, and the exception text. GravaLogError is then called once
                ' the entries are in _errorLog.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82326871))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alerts and events are gathered even when the toner block failed, because that
            ' failure was caught. The events call reuses machine_serial and error_status from the
            ' reply.
            Alertas = GetDeviceAlerts(srv_address, snmp_community, snmp_version)
            'Adiciona eventos na tabela eventos 
            Eventos = _deviceEvents.GetDeviceAlerts(srv_address, snmp_community, snmp_version, machine_serial, _deviceName, _deviceSerial, error_status)

            Try
                ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped and only
                ' the error is logged.
                WriteXMLData(srv_address, snmp_community, snmp_version, system_name, system_description, machine_serial, date_created)
                '---------------------------
                SaveInventoryReport(_deviceName, _deviceSerial, date_created, system_name, system_description, machine_serial, system_uptime, system_location, device_status,
                               device_description, device_model, srv_address, system_contact, regKey_group, regKey_item)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch snmpEx As SnmpException
            ' This handler also logs srv_address, so the device that did not answer can be
            ' identified. The report and detail lists keep whatever was added before the
            ' exception.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82326791))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & srv_address)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

#End Region

End Class
