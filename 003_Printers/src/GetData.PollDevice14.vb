' Polls one printer over SNMP and turns the answers into report lines, supply detail lines,
' alerts, events, XML data and an inventory record. PollDevice14 sends one batched Get for fifteen
' values, then makes twelve more single-value QueryValueInt calls for the security counters. It
' fills the shared _reportLines and _detailLines lists, which it clears at the start, and passes
' the same values to SaveSupplyLevel, WriteXMLData and SaveInventoryReport. Failures in the supply
' part and in the final writes are logged and the method goes on. Only an SnmpException is caught
' at the outer level.
Imports SnmpSharpNet

Partial Public Class GetData

#Region " SNMP4 "

    ''' <summary>
    ''' Non-SNMP exceptions raised outside the two inner Try blocks reach the caller. This includes
    ''' a failed CInt on the counter values. _alerts is not read in the body.
    ''' </summary>
    Private Sub PollDevice14(ByVal _address As String, ByVal _community As String, ByVal _version As String, ByVal _alerts As Boolean)

        Try
            Dim _result As Object
            Dim _parameters As AgentParameters
            Dim _send_string, _receive_string, _security_string As String

            'SNMP community name
            Dim o As New OctetString(_community)

            'Define agent parameters class
            _parameters = New AgentParameters(o)

            ' These two IDs are fixed resource values and are only passed through to
            ' SaveInventoryReport. _datacoleta and _hora are two different formattings of the
            ' current time: the date stamp goes into every report line, and the time goes to
            ' SaveSupplyLevel.
            Dim _id_equipment As String = ResourceStrings.GetString(82439336)
            Dim _id_alert As String = ResourceStrings.GetString(82437233)
            Dim _datacoleta As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim _hora As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Clear Data Array
            _reportLines.Clear()
            _detailLines.Clear()

            ' Set SNMP version
            Select Case _version.ToUpper.Trim

                ' The upper-cased, trimmed version text picks the protocol version. If no case
                ' matches, the parameters keep the version they were built with, and _result stays
                ' Nothing until Request replaces it.
                Case ResourceStrings.GetString(82414588)

                    _parameters.Version = SnmpVersion.Ver1
                    _result = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)

                    _parameters.Version = SnmpVersion.Ver2
                    _result = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)

                    _parameters.Version = SnmpVersion.Ver3
                    _result = New SnmpV3Packet

            End Select

            ' Construct target
            Dim _ip_address As New IpAddress(_address)
            ' The target is port 161, with a 2000 ms timeout and 1 retry, as taken by the
            ' SnmpSharpNet UdpTarget constructor.
            Dim _target As New UdpTarget(CType(_ip_address, System.Net.IPAddress), 161, 2000, 1)

            ' Pdu class used for all requests
            Dim _pdu As New Pdu(PduType.Get)

            ' Response values are read back by position, 0 to 14, in the order they are added
            ' here. Inserting, removing or reordering an Add shifts every later VbList index in
            ' this method. Index 0 is the receive string, 1 the equipment value, 2 security, 3 the
            ' version ID, 4 to 11 the equipment fields, 12 the toner and 13 to 14 the consumable
            ' counters.
            _pdu.VbList.Add(ResourceStrings.GetString(82412720))
            _pdu.VbList.Add(ResourceStrings.GetString(82326636))
            _pdu.VbList.Add(ResourceStrings.GetString(82439209))
            _pdu.VbList.Add(ResourceStrings.GetString(82436139))
            _pdu.VbList.Add(ResourceStrings.GetString(82392063))
            _pdu.VbList.Add(ResourceStrings.GetString(82329601))
            _pdu.VbList.Add(ResourceStrings.GetString(82397990))
            _pdu.VbList.Add(ResourceStrings.GetString(82439233))
            _pdu.VbList.Add(ResourceStrings.GetString(82327039))
            _pdu.VbList.Add(ResourceStrings.GetString(82326999))
            _pdu.VbList.Add(ResourceStrings.GetString(82326957))
            _pdu.VbList.Add(ResourceStrings.GetString(82326915))
            _pdu.VbList.Add(ResourceStrings.GetString(82439468))
            _pdu.VbList.Add(ResourceStrings.GetString(82439425))
            _pdu.VbList.Add(ResourceStrings.GetString(82439906))

            Try
                ' Finally closes the socket whether or not Request returns. If Request throws an
                ' SnmpException, it then lands in the outer handler.
                _result = _target.Request(_pdu, _parameters)
            Finally
                _target.Close()
            End Try

            'Request
            _receive_string = _result.Pdu.VbList(0).Value.ToString

            ' The send string is a fixed resource value, not something read from the device.
            _send_string = ResourceStrings.GetString(82326873)
            Dim _equipment_value As String = _result.Pdu.VbList(1).Value.ToString
            _security_string = _result.Pdu.VbList(2).Value.ToString

            Dim _id_subversion As String = String.Empty
            Dim _id_version As String = _result.Pdu.VbList(3).Value.ToString

            ' This maps the device's version value to a subversion label. A value matching none of
            ' the five cases leaves _id_subversion empty, and that empty string is what
            ' SaveInventoryReport receives.
            Select Case _id_version

                Case ResourceStrings.GetString(82437027)

                    _id_subversion = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)

                    _id_subversion = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)

                    _id_subversion = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)

                    _id_subversion = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)

                    _id_subversion = ResourceStrings.GetString(82436943)

            End Select

            ' Equipamento

            Dim _Model As String = _result.Pdu.VbList(4).Value.ToString
            Dim _ModelID As String = _result.Pdu.VbList(5).Value.ToString
            ' A separator resource is stripped from the value's text form before HexToString
            ' decodes it. The info text at index 7 is handled the same way.
            Dim _SerialNumber As String = HexToString(_result.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim _InfoText As String = HexToString(_result.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' CInt throws on non-numeric text. That exception is not an SnmpException, so it
            ' escapes the method.
            Dim _Status As Integer = CInt(_result.Pdu.VbList(8).Value.ToString)
            Dim _Service As Integer = CInt(_result.Pdu.VbList(9).Value.ToString)
            Dim _Day As Integer = CInt(_result.Pdu.VbList(10).Value.ToString)
            Dim _Other As Integer = CInt(_result.Pdu.VbList(11).Value.ToString)

            ' Adiciona ao array do BD
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _datacoleta & ResourceStrings.GetString(82438990) & _Model & ResourceStrings.GetString(82436922) & _Status)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _datacoleta & ResourceStrings.GetString(82438990) & _Model & ResourceStrings.GetString(82437538) & _Service)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _datacoleta & ResourceStrings.GetString(82438990) & _Model & ResourceStrings.GetString(82437526) & _Day)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _datacoleta & ResourceStrings.GetString(82438990) & _Model & ResourceStrings.GetString(82437485) & _Other)

            'Segurança

            Dim _Sec_Pin As Integer = QueryValueInt(_address, _community, _version, ResourceStrings.GetString(82332384))
            Dim _Sec_Function As Integer = QueryValueInt(_address, _community, _version, ResourceStrings.GetString(82332620))
            Dim _Sec_Network As Integer = QueryValueInt(_address, _community, _version, ResourceStrings.GetString(82332660))
            Dim _Sec_Output As Integer = QueryValueInt(_address, _community, _version, ResourceStrings.GetString(82332580))
            Dim _Sec_IO As Integer = QueryValueInt(_address, _community, _version, ResourceStrings.GetString(82332540))
            Dim _Sec_Fax As Integer = QueryValueInt(_address, _community, _version, ResourceStrings.GetString(82332500))
            Dim _Sec_MReport As Integer = QueryValueInt(_address, _community, _version, ResourceStrings.GetString(82332460))
            Dim _Sec_MSettings As Integer = QueryValueInt(_address, _community, _version, ResourceStrings.GetString(82332420))
            Dim _Sec_Menu As Integer = QueryValueInt(_address, _community, _version, ResourceStrings.GetString(82332892))
            Dim _Sec_Maintenance As Integer = QueryValueInt(_address, _community, _version, ResourceStrings.GetString(82332852))
            Dim _Sec_Other1 As Integer = QueryValueInt(_address, _community, _version, ResourceStrings.GetString(82332815))
            Dim _Sec_Other2 As Integer = QueryValueInt(_address, _community, _version, ResourceStrings.GetString(82332774))

            ' One line is written per security value, in the same order as the queries, using the
            ' same prefix layout as the counter lines.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _datacoleta & ResourceStrings.GetString(82438990) & _Model & ResourceStrings.GetString(82380239) & _Sec_Pin)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _datacoleta & ResourceStrings.GetString(82438990) & _Model & ResourceStrings.GetString(82349351) & _Sec_Function)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _datacoleta & ResourceStrings.GetString(82438990) & _Model & ResourceStrings.GetString(82379870) & _Sec_Network)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _datacoleta & ResourceStrings.GetString(82438990) & _Model & ResourceStrings.GetString(82395569) & _Sec_Output)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _datacoleta & ResourceStrings.GetString(82438990) & _Model & ResourceStrings.GetString(82392937) & _Sec_IO)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _datacoleta & ResourceStrings.GetString(82438990) & _Model & ResourceStrings.GetString(82332721) & _Sec_Fax)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _datacoleta & ResourceStrings.GetString(82438990) & _Model & ResourceStrings.GetString(82317326) & _Sec_MReport)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _datacoleta & ResourceStrings.GetString(82438990) & _Model & ResourceStrings.GetString(82395528) & _Sec_MSettings)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _datacoleta & ResourceStrings.GetString(82438990) & _Model & ResourceStrings.GetString(82377512) & _Sec_Menu)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _datacoleta & ResourceStrings.GetString(82438990) & _Model & ResourceStrings.GetString(82323044) & _Sec_Maintenance)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _datacoleta & ResourceStrings.GetString(82438990) & _Model & ResourceStrings.GetString(82330087) & _Sec_Other1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _datacoleta & ResourceStrings.GetString(82438990) & _Model & ResourceStrings.GetString(82330058) & _Sec_Other2)

            ' Everything in this block is optional for the rest of the poll. Any exception is
            ' logged below and execution continues to alerts and the final writes.
            Try

                ' Index 12 of the batched response is used here.
                Dim _Toner As String = _result.Pdu.VbList(12).Value.ToString
                Dim _Consumable_1 As String = String.Empty
                Dim _Level_1 As String = String.Empty
                ' The consumable type and colour are fixed values from _dh, not read from the
                ' device.
                Dim _Consumable_Type As String = _dh.Toner
                Dim _LevelPercent_1 As Integer
                Dim _Toner_Color As String

                Dim _Consumable_Lifetime As Integer = CInt(_result.Pdu.VbList(14).Value.ToString)
                Dim _Consumable_Current As Integer = CInt(_result.Pdu.VbList(13).Value.ToString)
                ' VB's "/" on Integers yields a Double, so nothing is truncated before the
                ' multiply. For example, index 14 = 300 and index 13 = 1200 give 300 / 1200 * 100
                ' = 25. If index 13 is 0, the result is Infinity or NaN, CInt throws
                ' OverflowException, and the catch below logs it. In that case no detail line is
                ' added and no supply level is saved.
                _LevelPercent_1 = CInt(CInt(_result.Pdu.VbList(14).Value.ToString) / CInt(_result.Pdu.VbList(13).Value.ToString) * 100)

                _Toner_Color = _dh.Color_Black

                ' The detail line joins eleven fields with the same separator. _Consumable_1 and
                ' _Level_1 are still empty here, so those positions appear as empty fields.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _datacoleta & ResourceStrings.GetString(82438990) & _Model & ResourceStrings.GetString(82438990) & _Status & ResourceStrings.GetString(82438990) & _Toner & ResourceStrings.GetString(82438990) & _Consumable_1 & ResourceStrings.GetString(82438990) & _Level_1 & ResourceStrings.GetString(82438990) & _Consumable_Type & ResourceStrings.GetString(82438990) & _LevelPercent_1 & ResourceStrings.GetString(82438990) & _Toner_Color)

                ' This gets _hora, the time formatting, rather than the _datacoleta date used in
                ' the lines.
                SaveSupplyLevel(_deviceName, _deviceSerial, _hora, _receive_string, _send_string, _Model, _Consumable_Type, _Toner_Color, _Toner, _Status, _Consumable_1, _LevelPercent_1)

            Catch ex As Exception

                ' Every handler in this method writes the same framing: a separator line, a
                ' timestamped message, a timestamped exception detail, and a closing separator,
                ' followed by GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82326871))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            'Equipamento
            Alertas = GetDeviceAlerts(_address, _community, _version)
            ' Both calls run even when the supply block failed, because that block's exception is
            ' caught above. _deviceEvents also receives the model and the status counter read from
            ' index 8.
            Eventos = _deviceEvents.GetDeviceAlerts(_address, _community, _version, _Model, _deviceName, _deviceSerial, _Status)

            ' Both writes share one Try, so a failure in WriteXMLData skips SaveInventoryReport.
            Try

                ' WriteXMLData gets the fixed send string and the device's receive string along
                ' with the model and date stamp.
                WriteXMLData(_address, _community, _version, _send_string, _receive_string, _Model, _datacoleta)

                ' Most inventory fields come straight from the batched Get: model ID, security,
                ' serial, info text and equipment value. _id_subversion comes from the mapping
                ' above, and the two IDs are fixed resources.
                SaveInventoryReport(_deviceName, _deviceSerial, _datacoleta, _send_string, _receive_string, _Model,
                               _ModelID, _security_string, _id_subversion, _SerialNumber, _InfoText, _address, _equipment_value, _id_equipment, _id_alert)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))

                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

        Catch ex As SnmpException

            ' This handler also logs the polled address, which the inner handlers do not.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82326791))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & _address)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

#End Region

End Class
