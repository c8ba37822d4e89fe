' Polls one printer with a single SNMP Get of 13 variables and turns the answers into report
' lines, one detail line, saved supply and inventory records, and alert and event lists. Response
' values are read by position through late binding, so the order in which OIDs are added to the
' request fixes which variable each later read gets. After the basic reads the work runs in
' guarded stages: counters and capacities with two nested Web_Request lookups, then supply level,
' then XML and inventory output. A failure in a stage is written to _errorLog and flushed by
' GravaLogError, and the next stage still runs.
Imports SnmpSharpNet

Partial Public Class GetData

    Private Sub QueryPrinter12(ByVal ip As String, ByVal com As String, ByVal ver As String, ByVal flag As Boolean)

        ' The outer handler catches only SnmpSharpNet.SnmpException. Any other exception raised
        ' outside the inner Try blocks leaves the method uncaught, for example a CInt failure at
        ' index 8.
        Try

            Dim result As Object
            Dim pduRequest As Pdu
            Dim serial_doc, dt, status_text, sys_uptime As String
            Dim param As AgentParameters
            Dim life_count As Integer
            Dim sysdescr, oid_sys_serial As String
            Dim arr_hp_funcionalidades_fisicas As String()
            Dim oid_get_tamanho_fonte_preta As String
            Dim Tamanho_Fonte_Preta As Integer

            ' The community string is wrapped in an OctetString and becomes the community of the
            ' agent parameters used by the request.
            Dim peer As New OctetString(com)
            param = New AgentParameters(peer)

            Dim spl_serial_bind As String = ResourceStrings.GetString(82439336)
            Dim oid_sys_contact As String = ResourceStrings.GetString(82437233)
            ' dt and dt_brasil are formatted once, so every line from this poll carries the same
            ' stamps. The error blocks below format a fresh DateTime.Now each time instead.
            dt = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim dt_brasil As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both shared lists are emptied on every call, so lines left over from an earlier poll
            ' are dropped.
            _reportLines.Clear()
            _detailLines.Clear()

            Select Case ver.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet
            End Select

            Dim ipadress As New SnmpSharpNet.IpAddress(ip)
            ' The agent is reached on UDP port 161 with a 2000 ms timeout and one retry.
            Dim target As New UdpTarget(CType(ipadress, System.Net.IPAddress), 161, 2000, 1)
            ' The Finally closes the target even when Request throws. The exception then continues
            ' to the outer handler.
            Try

            pduRequest = New Pdu(PduType.Get)

            ' These 13 OIDs occupy positions 0 to 12 in the request. Every read below picks its
            ' value by that position, so inserting or removing an OID shifts every later index.
            pduRequest.VbList.Add(ResourceStrings.GetString(82386066))
            pduRequest.VbList.Add(ResourceStrings.GetString(82439233))
            pduRequest.VbList.Add(ResourceStrings.GetString(82439209))
            pduRequest.VbList.Add(ResourceStrings.GetString(82436139))
            pduRequest.VbList.Add(ResourceStrings.GetString(82346057))
            pduRequest.VbList.Add(ResourceStrings.GetString(82346028))
            pduRequest.VbList.Add(ResourceStrings.GetString(82397990))
            pduRequest.VbList.Add(ResourceStrings.GetString(82398015))
            pduRequest.VbList.Add(ResourceStrings.GetString(82346689))
            pduRequest.VbList.Add(ResourceStrings.GetString(82346456))
            pduRequest.VbList.Add(ResourceStrings.GetString(82352558))
            pduRequest.VbList.Add(ResourceStrings.GetString(82439468))
            pduRequest.VbList.Add(ResourceStrings.GetString(82353677))

            result = target.Request(pduRequest, param)
            Finally
                target.Close()
            End Try

            sysdescr = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString

            oid_sys_serial = ResourceStrings.GetString(82433409)

            Dim sys_contact As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Dim sys_name As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString

            status_text = String.Empty
            sys_uptime = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Select Case sys_uptime
                Case ResourceStrings.GetString(82437027)
                    status_text = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    status_text = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    status_text = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    status_text = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    status_text = ResourceStrings.GetString(82436943)
            End Select

            serial_doc = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim device_status As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' For indexes 6 and 7, a resource-string substring is stripped from the value before
            ' it is passed to HexToString.
            Dim error_state As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim front_panel_state As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Index 8 must parse as an integer. This CInt sits outside every stage Try, so a
            ' non-numeric value escapes the method.
            life_count = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' Each report line joins device name, device serial, dt and serial_doc with the same
            ' separator, then appends a label and one value, here life_count.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & serial_doc & ResourceStrings.GetString(82436922) & CStr(life_count))

            ' If index 9 or 10 is not an integer, one error block is logged and both web lookups
            ' are skipped. The line added at 98 is kept.
            Try
                Dim tamanho_fonte_tinta_preta As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                Dim tamanho_fonte_tinta_colorida As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)

                ' The colour value is written before the black one, even though it is read after
                ' it.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & serial_doc & ResourceStrings.GetString(82437538) & CStr(tamanho_fonte_tinta_colorida))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & serial_doc & ResourceStrings.GetString(82437526) & CStr(tamanho_fonte_tinta_preta))

                Try
                    ' The address passed to Web_Request is a resource prefix, then ip, then a
                    ' resource suffix. A member of the reply, named by a resource string, is
                    ' invoked with a carriage return and the result is cast to a string array.
                    arr_hp_funcionalidades_fisicas = CType(CallByName(Me.Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82346555), ResourceStrings.GetString(82346521)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())

                    Dim tamanho_bandeja_total As Integer = CInt(arr_hp_funcionalidades_fisicas(4).Trim)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & serial_doc & ResourceStrings.GetString(82437485) & CStr(tamanho_bandeja_total))

                    Dim tamanho_bandeja_saida_total As Integer = CInt(arr_hp_funcionalidades_fisicas(10).Trim)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & serial_doc & ResourceStrings.GetString(82437499) & CStr(tamanho_bandeja_saida_total))

                Catch ex As Exception
                End Try

                ' This lookup has its own Try, so it runs even when the first lookup failed. Only
                ' element 1 of its array is used.
                Try
                    Dim arr_hp_operacionais As String() = CType(CallByName(Me.Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82346555), ResourceStrings.GetString(82356828)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())

                    Dim contador_status_impressora As Integer = CInt(arr_hp_operacionais(1).Trim)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & serial_doc & ResourceStrings.GetString(82390642) & CStr(contador_status_impressora))
                Catch ex As Exception
                End Try

            Catch ex As Exception

                ' Each error block writes a separator, a timestamped label, the timestamped ip,
                ' the timestamped message and a closing separator, then calls GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82356774))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            Try
                ' Indexes 11 and 12 feed the supply stage together with the values held in _dh. A
                ' non-integer at index 12 sends the stage to its error block before anything is
                ' added or saved.
                oid_get_tamanho_fonte_preta = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString
                Dim serial_Doc_Printer As String = CStr(_dh.Spl_Serial_Doc)
                Dim OID_SUMMARY_TONER As String = ResourceStrings.GetString(82392178)
                Dim Toner As String = _dh.Toner
                Tamanho_Fonte_Preta = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                Dim Color_Preto As String = _dh.Color_Black
                ' The detail line joins twelve fields with the same separator used by the report
                ' lines.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dt & ResourceStrings.GetString(82438990) & serial_doc & ResourceStrings.GetString(82438990) & CStr(life_count) & ResourceStrings.GetString(82438990) & oid_get_tamanho_fonte_preta & ResourceStrings.GetString(82438990) & serial_Doc_Printer & ResourceStrings.GetString(82438990) & OID_SUMMARY_TONER & ResourceStrings.GetString(82438990) & Toner & ResourceStrings.GetString(82438990) & CStr(Tamanho_Fonte_Preta) & ResourceStrings.GetString(82438990) & Color_Preto)
                ' SaveSupplyLevel receives dt_brasil, while the report and detail lines use dt.
                SaveSupplyLevel(_deviceName, _deviceSerial, dt_brasil, sysdescr, oid_sys_serial, serial_doc, _dh.Toner, _dh.Color_Black, oid_get_tamanho_fonte_preta, life_count, CStr(_dh.Spl_Serial_Status_Ok), Tamanho_Fonte_Preta)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82347598))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' The alerts and events are fetched with their own ip, community and version
            ' arguments, and run even if the stages above logged errors.
            Alertas = GetDeviceAlerts(ip, com, ver)

            Eventos = _deviceEvents.GetDeviceAlerts(ip, com, ver, serial_doc, _deviceName, _deviceSerial, life_count)

            Try

                ' If WriteXMLData throws, SaveInventoryReport is skipped and only one error block
                ' is logged.
                WriteXMLData(ip, com, ver, oid_sys_serial, sysdescr, serial_doc, dt)

                ' The inventory record combines the values read at indexes 0, 1, 2, 4, 5, 6 and 7
                ' with the derived status_text and the two resource strings read at the start.
                SaveInventoryReport(_deviceName, _deviceSerial, dt, oid_sys_serial, sysdescr, serial_doc, device_status, sys_name, status_text, error_state, front_panel_state, ip, sys_contact, spl_serial_bind, oid_sys_contact)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' Unlike the other error blocks, this one writes no ip line.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

        Catch ex As SnmpSharpNet.SnmpException

            ' SnmpException errors raised anywhere in the body, including from Request after the
            ' Finally closes the target, are logged with the same block layout.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82346258))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

    End Class
