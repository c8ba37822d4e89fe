' Polls one network printer with a single SNMP Get request and turns the reply into a status text,
' a page count and several serial and model fields. It passes these to the class's report,
' supply-level, alert, event and inventory routines. The request lists eleven OIDs, and each later
' read picks its value by position, so entry n of the reply is taken to match the nth OID added.
' Output goes to the shared _reportLines, _detailLines and _errorLog collections. Failures in the
' alert and save stages are logged and the poll continues past them, while an SnmpException
' anywhere else ends the poll through the outer handler.
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Variables"

#End Region

    ''' <summary>
    ''' RedeData is the address given to IpAddress, RedeNome becomes the SNMP community string, and
    ''' RedeVersao chooses the protocol version.
    ''' </summary>
    Private Sub PollPrinter43(ByVal RedeData As String, ByVal RedeNome As String, ByVal RedeVersao As String, ByVal ColetaCompleta As Boolean)

        Try

            Dim objResult As Object
            Dim reqPDU As SnmpSharpNet.Pdu
            Dim vStatusImpressora As String
            Dim vSerie As String
            Dim vCodigoStatus As String
            Dim agentParams As SnmpSharpNet.AgentParameters
            Dim vDataHora As String
            Dim vPaginas As Integer
            Dim vFabricanteImpressora As String
            Dim vModelo As String
            Dim strVersao As String
            Dim vCodigoAlerta As String
            Dim vErrorStatusID As Integer

            Dim communityString As New SnmpSharpNet.OctetString(RedeNome)
            agentParams = New SnmpSharpNet.AgentParameters(communityString)
            ' These two values only travel on to SaveInventoryReport at the end; agentParams
            ' carries just the community string and the version.
            Dim vSNMP_Auth_Protocol As String = ResourceStrings.GetString(82439336)
            Dim vSNMP_Privacy_Protocol As String = ResourceStrings.GetString(82439333)

            ' Both timestamps are taken once, before the request, so every line and record from
            ' this poll shares one time; vDataHoraAlertas uses its own format and goes only to
            ' SaveSupplyLevel.
            vDataHora = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim vDataHoraAlertas As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Cleared per poll so lines from a previous device do not mix into this device's
            ' output.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Upper-casing and trimming let a version with different case or surrounding spaces
            ' still match one of the cases below.
            strVersao = RedeVersao.ToUpper.Trim

            ' The packet created in each branch is replaced by whatever Request returns, so what
            ' this Select really decides for the request is agentParams.Version.
            Select Case strVersao

                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    objResult = New SnmpSharpNet.SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    objResult = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    objResult = New SnmpSharpNet.SnmpV3Packet
            End Select

            Dim ip As New SnmpSharpNet.IpAddress(RedeData)
            ' Targets port 161 with a 2000 ms timeout and one retry.
            Dim ipUdpTarget As New SnmpSharpNet.UdpTarget(ip, 161, 2000, 1)
            ' The Finally closes the socket even when Request throws; the exception still
            ' propagates afterwards.
            Try
            reqPDU = New SnmpSharpNet.Pdu(PduType.Get)

            ' The eleven OIDs take positions 0 to 10, and every read below selects its value by
            ' that position. Adding, removing or reordering an entry here shifts every index that
            ' follows.
            reqPDU.VbList.Add(ResourceStrings.GetString(82412720))
            reqPDU.VbList.Add(ResourceStrings.GetString(82386131))
            reqPDU.VbList.Add(ResourceStrings.GetString(82439209))
            reqPDU.VbList.Add(ResourceStrings.GetString(82436139))
            reqPDU.VbList.Add(ResourceStrings.GetString(82346057))
            reqPDU.VbList.Add(ResourceStrings.GetString(82346028))
            reqPDU.VbList.Add(ResourceStrings.GetString(82397990))
            reqPDU.VbList.Add(ResourceStrings.GetString(82398015))
            reqPDU.VbList.Add(ResourceStrings.GetString(82346648))
            reqPDU.VbList.Add(ResourceStrings.GetString(82346419))
            reqPDU.VbList.Add(ResourceStrings.GetString(82346378))

            objResult = ipUdpTarget.Request(reqPDU, agentParams)
            Finally
                ipUdpTarget.Close()
            End Try

            ' Late-bound chain: it reads a property of the result, then an indexed property at
            ' position 0, then a property of that entry, and converts it to text. The same pattern
            ' with positions 1 to 10 recurs below. vModelo is a fixed resource string, not a value
            ' from the reply.
            vFabricanteImpressora = CallByName(CallByName(CallByName(objResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            vModelo = ResourceStrings.GetString(82433409)
            Dim vModeloDispositivo As String = CallByName(CallByName(CallByName(objResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim vSerieDispositivo As String = CallByName(CallByName(CallByName(objResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString

            '' Monta o Status da impressora

            vStatusImpressora = String.Empty
            ' The status code text is compared against five resource strings. If none match,
            ' vStatusImpressora stays empty, and that empty text is what reaches
            ' SaveInventoryReport.
            vCodigoStatus = CallByName(CallByName(CallByName(objResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Select Case vCodigoStatus
                Case ResourceStrings.GetString(82437027)
                    vStatusImpressora = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    vStatusImpressora = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    vStatusImpressora = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    vStatusImpressora = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    vStatusImpressora = ResourceStrings.GetString(82436943)
            End Select

            vSerie = CallByName(CallByName(CallByName(objResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim vColorBlack As String = CallByName(CallByName(CallByName(objResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' A resource-defined substring is removed from the raw text before HexToString
            ' converts it; the next line does the same for position 7.
            Dim vSPLSerialDoc As String = HexToString(CallByName(CallByName(CallByName(objResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim vLeitoraSerial As String = HexToString(CallByName(CallByName(CallByName(objResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' CInt throws InvalidCastException if the value is not numeric. That exception is not
            ' an SnmpException, so the outer Catch does not handle it and it leaves the method.
            vPaginas = CInt(CallByName(CallByName(CallByName(objResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' One summary line per poll: device name, device serial, timestamp, vSerie and page
            ' count. The separator before the page count is a different resource string from the
            ' others.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) _
                          + _deviceSerial + ResourceStrings.GetString(82438990) _
                          + vDataHora + ResourceStrings.GetString(82438990) _
                          + vSerie + ResourceStrings.GetString(82436922) _
                          + CStr(vPaginas))

            Try
                ' The alert block runs only when GetDeviceAlertsCode returns neither 4 nor 3.
                If Not GetDeviceAlertsCode(RedeData, RedeNome, RedeVersao) = 4 And Not GetDeviceAlertsCode(RedeData, RedeNome, RedeVersao) = 3 Then
                    vCodigoAlerta = CallByName(CallByName(CallByName(objResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString
                    Dim vErrorData As String = String.Empty
                    Dim vDescricaoAlerta As String = String.Empty
                    Dim vAtGreen As String = ResourceStrings.GetString(82352308)
                    ' A non-numeric value here is caught by the Catch below, because that Catch
                    ' takes any Exception.
                    vErrorStatusID = CInt(CallByName(CallByName(CallByName(objResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                    Dim vDescription As String = ResourceStrings.GetString(82352288)

                    ' Eleven fields; vErrorData and vDescricaoAlerta are always empty here, and
                    ' vAtGreen and vDescription are fixed resource strings.
                    _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) _
                              + _deviceSerial + ResourceStrings.GetString(82438990) _
                              + vDataHora + ResourceStrings.GetString(82438990) _
                              + vSerie + ResourceStrings.GetString(82438990) _
                              + CStr(vPaginas) + ResourceStrings.GetString(82438990) _
                              + vCodigoAlerta + ResourceStrings.GetString(82438990) _
                              + vErrorData + ResourceStrings.GetString(82438990) _
                              + vDescricaoAlerta + ResourceStrings.GetString(82438990) _
                              + vAtGreen + ResourceStrings.GetString(82438990) _
                              + CStr(vErrorStatusID) + ResourceStrings.GetString(82438990) _
                              + vDescription)

                    ' Toner, black and serial-document values come from _dh, not from this reply;
                    ' vColorBlack and vSPLSerialDoc read above go only to SaveInventoryReport.
                    SaveSupplyLevel(_deviceName, _deviceSerial, vDataHoraAlertas, vFabricanteImpressora, vModelo, vSerie, _dh.Toner, _dh.Color_Black, vCodigoAlerta, vPaginas, CStr(_dh.Spl_Serial_Doc), vErrorStatusID)
                End If
            Catch ex As Exception

                ' A failure in the alert block is logged as a block framed by separator lines,
                ' holding a timestamped message, the device address and the exception message,
                ' then GravaLogError writes it out. Polling then continues with alerts and events.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82356293))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + RedeData)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            '' Pega os eventos 

            Alertas = GetDeviceAlerts(RedeData, RedeNome, RedeVersao)
            ' Both calls sit outside any inner Try, so only an SnmpException from them is handled,
            ' by the outer Catch. The event reader receives this poll's vSerie, device identity
            ' and page count.
            Eventos = _deviceEvents.GetDeviceAlerts(RedeData, RedeNome, RedeVersao, vSerie, _deviceName, _deviceSerial, vPaginas)

            '' Grava dados da Impressora

            Try
                ' If the XML write throws, SaveInventoryReport is skipped for this poll.
                WriteXMLData(RedeData, RedeNome, RedeVersao, vModelo, vFabricanteImpressora, vSerie, vDataHora)
                ' Receives the values read from the reply together with the address and the two
                ' protocol strings set at the start.
                SaveInventoryReport(_deviceName, _deviceSerial, vDataHora, vModelo, vFabricanteImpressora, vSerie, vColorBlack, vSerieDispositivo, vStatusImpressora, vSPLSerialDoc, vLeitoraSerial, RedeData, vModeloDispositivo, vSNMP_Auth_Protocol, vSNMP_Privacy_Protocol)
            Catch ex As Exception
                ' Same log framing as the alert handler, but without the device address line.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException

            ' Reached by an SnmpException from the request or any later unguarded call. Every step
            ' after the failing point is skipped, so no report line, events or inventory save are
            ' produced for this poll.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82356733))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + RedeData)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

End Class
