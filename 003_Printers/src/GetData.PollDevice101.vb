' Polls one printer over SNMP with a single Get request and turns the answer into report lines and
' saved records. The version string picks the agent parameters, and one PDU of eleven OIDs goes to
' UDP port 161. The replies are read by position into a summary line in _reportLines. Only when
' the alert code allows it, a detail line in _detailLines and a SaveSupplyLevel call follow.
' Alerts and events are fetched next, then WriteXMLData and SaveInventoryReport. Each inner stage
' logs its own failure to _errorLog, flushes it with GravaLogError and lets the poll go on, while
' an SnmpException ends the poll.
Imports SnmpSharpNet
Imports TorneRo.Resources.Library
Imports Printers.Classes
Imports System.Management
Imports System.ServiceProcess
Imports System.Net
Imports System.Net.Sockets

Partial Public Class GetData

#Region " Private Variables "

#End Region

#Region " Public Variables "

#End Region


#Region " Private Functions "

    ''' <summary>
    ''' Uses the shared fields _deviceName, _deviceSerial and _dh, which must already hold this
    ''' device's values before the call.
    ''' </summary>
    Private Sub PollDevice101(ByVal IP As String,
                              ByVal Community As String,
                              ByVal Version As String,
                              ByVal EnviaDadosSNMP As Boolean)

        Try

            Dim SnmpV1v2 As Object
            Dim RequestPdu As SnmpSharpNet.Pdu
            Dim Msg As String
            Dim SNMP_Version As String
            Dim ErrorDescription As String
            Dim AgentParams As SnmpSharpNet.AgentParameters
            Dim SuperSocketUmaString As String
            Dim JammingLastPage As Integer
            Dim ErrorCode As String
            Dim Device_Model As String
            Dim ServiceTime As String
            Dim Toner_Density_Black As Integer

            Dim Dial As New OctetString(Community)
            AgentParams = New SnmpSharpNet.AgentParameters(Dial)
            ' Both timestamps are taken once so every line of this poll carries the same time.
            ' SuperSocketUmaString goes to the report, detail, XML and inventory output, and
            ' SuperSocketDuasStrings goes only to SaveSupplyLevel.
            Dim ExtraField1 As String = ResourceStrings.GetString(82439336)
            Dim ExtraField2 As String = ResourceStrings.GetString(82439333)
            SuperSocketUmaString = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim SuperSocketDuasStrings As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Cleared at the start so lines from an earlier poll are never carried into this one.
            _reportLines.Clear()
            _detailLines.Clear()

            ' ToUpper and Trim make the match ignore case and surrounding spaces. Only
            ' AgentParams.Version shapes the request, because the packet created in each case is
            ' replaced by the return value of Target.Request.
            Select Case Version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    AgentParams.Version = SnmpVersion.Ver1
                    SnmpV1v2 = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    AgentParams.Version = SnmpVersion.Ver2
                    SnmpV1v2 = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    AgentParams.Version = SnmpVersion.Ver3
                    SnmpV1v2 = New SnmpV3Packet
            End Select

            Dim IPAddress As New SnmpSharpNet.IpAddress(IP)
            ' Sends to SNMP port 161 with a 2000 ms timeout and one retry; CType uses
            ' SnmpSharpNet's conversion to System.Net.IPAddress.
            Dim Target As New UdpTarget(CType(IPAddress, System.Net.IPAddress), 161, 2000, 1)
            RequestPdu = New SnmpSharpNet.Pdu(PduType.Get)

            'The SNMP OIDS for this Sub

            RequestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            ' The order of these OIDs fixes the VbList index each value is read from below, with
            ' positions 0 to 10 in that order. Inserting or moving an OID shifts every later read.
            RequestPdu.VbList.Add(ResourceStrings.GetString(82386131))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82346057))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82346028))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82397990))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82398015))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82346648))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82346419))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82346378))

            'Perform SNMP Get
            Try
                ' The Finally block closes the socket even when Request throws. SnmpV1v2 is
                ' declared Object, so the member access that follows is late bound.
                SnmpV1v2 = Target.Request(RequestPdu, AgentParams)
            Finally
                Target.Close()
            End Try
            ErrorCode = SnmpV1v2.VbList.Item(0).Value.ToString
            ' The model comes from a fixed resource string, not from the device.
            Device_Model = ResourceStrings.GetString(82433409)
            Dim SO_Version As String = SnmpV1v2.VbList.Item(1).Value.ToString
            Dim ControlPanelSerial As String = SnmpV1v2.VbList.Item(2).Value.ToString
            Msg = String.Empty
            ErrorDescription = SnmpV1v2.VbList.Item(3).Value.ToString
            ' Maps five known descriptions to a message; any other value leaves Msg empty.
            Select Case ErrorDescription
                Case ResourceStrings.GetString(82437027)
                    Msg = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Msg = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Msg = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Msg = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Msg = ResourceStrings.GetString(82436943)
            End Select
            SNMP_Version = SnmpV1v2.VbList.Item(4).Value.ToString
            Dim CoverDoor As String = SnmpV1v2.VbList.Item(5).Value.ToString
            ' Strips a separator from the hex text before HexToString decodes it.
            Dim Cover2 As String = HexToString(SnmpV1v2.VbList.Item(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Cover3 As String = HexToString(SnmpV1v2.VbList.Item(7).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            JammingLastPage = CInt(SnmpV1v2.VbList.Item(8).Value.ToString)

            ' The summary line is written before the alert check, so it is kept even when the
            ' detail stage is skipped or fails.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & SuperSocketUmaString & ResourceStrings.GetString(82438990) & SNMP_Version & ResourceStrings.GetString(82436922) & JammingLastPage)

            Try
                ' The detail line and the supply save run only when the alert code is neither 4
                ' nor 3. Any exception in this block, SNMP or not, is logged here and polling
                ' continues.
                If GetDeviceAlertsCode(IP, Community, Version) <> 4 And GetDeviceAlertsCode(IP, Community, Version) <> 3 Then

                    ServiceTime = SnmpV1v2.VbList.Item(9).Value.ToString
                    ' Cyan and magenta stay empty, and yellow and the event code come from fixed
                    ' strings, so only service time and black density vary per device.
                    Dim Toner_Density_Cyan As String = String.Empty
                    Dim Toner_Density_Magenta As String = String.Empty
                    Dim Toner_Density_Yellow As String = ResourceStrings.GetString(82352308)
                    Toner_Density_Black = CInt(SnmpV1v2.VbList.Item(10).Value.ToString)
                    Dim okidata_Event_Code As String = ResourceStrings.GetString(82352288)

                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & SuperSocketUmaString & ResourceStrings.GetString(82438990) & SNMP_Version & ResourceStrings.GetString(82438990) & JammingLastPage & ResourceStrings.GetString(82438990) & ServiceTime & ResourceStrings.GetString(82438990) & Toner_Density_Cyan & ResourceStrings.GetString(82438990) & Toner_Density_Magenta & ResourceStrings.GetString(82438990) & Toner_Density_Yellow & ResourceStrings.GetString(82438990) & Toner_Density_Black & ResourceStrings.GetString(82438990) & okidata_Event_Code)

                    ' Receives the second timestamp format and the toner, colour and document
                    ' values held in _dh.
                    SaveSupplyLevel(_deviceName,
                                             _deviceSerial,
                                             SuperSocketDuasStrings,
                                             ErrorCode,
                                             Device_Model,
                                             SNMP_Version,
                                             _dh.Toner,
                                             _dh.Color_Black,
                                             ServiceTime,
                                             JammingLastPage,
                                             CStr(_dh.Spl_Serial_Doc),
                                             Toner_Density_Black)

                End If

            Catch ex As Exception

                ' Writes a bordered block with the heading, IP and exception message, then
                ' persists it through GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82356293))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            ' These calls sit outside the inner Try blocks, so their non-SNMP exceptions leave the
            ' method.
            Alertas = GetDeviceAlerts(IP, Community, Version)
            Eventos = _deviceEvents.GetDeviceAlerts(IP, Community, Version, SNMP_Version, _deviceName, _deviceSerial, JammingLastPage)

            Try

                ' If WriteXMLData throws, SaveInventoryReport is skipped for this poll.
                WriteXMLData(IP, Community, Version, Device_Model, ErrorCode, SNMP_Version, SuperSocketUmaString)
                SaveInventoryReport(_deviceName, _deviceSerial, SuperSocketUmaString, Device_Model, ErrorCode, SNMP_Version, CoverDoor, ControlPanelSerial, Msg, Cover2, Cover3, IP, SO_Version, ExtraField1, ExtraField2)

            Catch ex As Exception

                ' This block records no IP, unlike the other two handlers.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

        Catch ex As SnmpException

            ' Lines already added to _reportLines or _detailLines before the exception stay in
            ' place.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82356733))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

#End Region

End Class
