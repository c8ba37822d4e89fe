' Polls one networked printer over SNMP and turns its answers into report lines, supply readings,
' alerts and an inventory record. A single multi-OID GET fetches the base identity and counter
' values. Separate QueryValueInt calls then fetch the page counters used for the derived colour
' and black-and-white figures. The per-supply QueryTonerLevels and QueryStatusSupply calls,
' GetDeviceAlerts and the XML and inventory writers all receive the same address, community,
' version, timestamps and notify value taken from the first response. The method relies on class
' state: _deviceName and _deviceSerial must be set before the call, and _reportLines and
' _detailLines are reset here.
#Region "Imports"

Imports System.Net
Imports System.Management
Imports System.Text
Imports SnmpSharpNet

#End Region

Partial Public Class GetData

#Region "Variaveis Locais"

#End Region

#Region "[ FUNCOES ]"

    ''' <summary>
    ''' Only SnmpException is caught by the outer handler, so a failing CInt conversion or a missing
    ''' response value leaves this method as an ordinary exception for the caller to handle.
    ''' </summary>
    Private Sub PollDevice74(ByVal deviceAddress As String, ByVal communityName As String, ByVal versionText As String, ByVal extraOption As Boolean)

        Try

            ' Declared as Object and used late-bound, so one variable can hold whichever packet
            ' type the version branch creates and the packet Request returns.
            Dim responsePacket As Object
            Dim vTesteNivelSuprimento As String
            Dim vTipoImpressora As String
            Dim vValorsuprimento As Integer

            Dim notifytype As String
            Dim vDataAGet As String
            Dim vTesteSNMP As String
            Dim vPeriodo As String
            Dim vNumeroSerie As String

            ' Community
            Dim community As New OctetString(communityName)

            ' Setup parameters
            Dim parameters As New AgentParameters(community)

            ' Both version descriptors are read once here and passed unchanged to
            ' SaveInventoryReport at the end.
            Dim vVersaoIdDescModeloImp As String = ResourceStrings.GetString(82443000)
            Dim vVersaoIdDesc As String = ResourceStrings.GetString(82437233)
            ' Both timestamps are taken once, so every report line and supply call for this poll
            ' carries the same time even though the queries below take a while.
            vTesteSNMP = Format(Date.Now, ResourceStrings.GetString(82439080))
            vPeriodo = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Clearing the shared lists means each poll starts from empty and the lists hold only
            ' this device's output; two polls using the same instance at once would mix their
            ' lines.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The text is upper-cased and trimmed before the comparison, so surrounding spaces or
            ' lowercase input still select a branch. Each branch sets the protocol version that
            ' the request below will use.
            Select Case versionText.ToUpper.Trim()
                Case ResourceStrings.GetString(82414588)
                    parameters.Version = SnmpVersion.Ver1
                    responsePacket = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    parameters.Version = SnmpVersion.Ver2
                    responsePacket = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    parameters.Version = SnmpVersion.Ver3
                    responsePacket = New SnmpV3Packet()
            End Select

            ' UdpTarget arguments are port 161, a 2000 ms timeout and 1 retry, so an unreachable
            ' device fails after about two attempts with an SnmpException, which the outer handler
            ' logs.
            Dim peer As New UdpTarget(CType(New SnmpSharpNet.IpAddress(deviceAddress), System.Net.IPAddress), 161, 2000, 1)
            ' The OIDs are added in a fixed order, and the VbList indexes read below (0 to 7)
            ' follow that order; reordering or inserting an Add shifts every index.
            Dim pdu As New Pdu(PduType.Get)


            '## Coloca os OIDs para serem utilizados
            pdu.VbList.Add(ResourceStrings.GetString(82401073))
            pdu.VbList.Add(ResourceStrings.GetString(82392063))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82408234))
            pdu.VbList.Add(ResourceStrings.GetString(82436187))
            pdu.VbList.Add(ResourceStrings.GetString(82436163))
            ' Close runs in Finally so the UDP socket is released even when Request throws on a
            ' timeout.
            Try
                responsePacket = peer.Request(pdu, parameters)
            Finally
                peer.Close()
            End Try
            vDataAGet = ResourceStrings.GetString(82408263)

            ' VbList indexes map to the OIDs added above: 0 supply test value, 1 notify type, 2
            ' date, 3 model, 4 serial-type key, 5 numeric counter, 6 and 7 hex-encoded text.
            vTesteNivelSuprimento = responsePacket.Pdu.VbList(0).Value.ToString
            Dim vNomePDLlx As String = String.Empty
            Dim vModeloImpressora As String = responsePacket.Pdu.VbList(3).Value.ToString
            Dim vData As String = responsePacket.Pdu.VbList(2).Value.ToString
            notifytype = responsePacket.Pdu.VbList(1).Value.ToString
            ' CInt fails if the device returns a non-numeric value here, and that failure is not
            ' an SnmpException.
            vValorsuprimento = CInt(responsePacket.Pdu.VbList(5).Value.ToString)
            ' Three resource-defined substrings are removed from the raw value before HexToString
            ' decodes it; index 7 below is cleaned the same way.
            Dim vrestante As String = HexToString(responsePacket.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim vrestante2 As String = HexToString(responsePacket.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' When the supply test value matches the resource string exactly (case-sensitive
            ' Equals), it is replaced by another resource value before any supply call uses it.
            Dim vNotifyCompare As Boolean = vTesteNivelSuprimento.Equals(ResourceStrings.GetString(82429220))

            If vNotifyCompare Then
                vTesteNivelSuprimento = ResourceStrings.GetString(82409155)
            End If

            ' Starts empty so that a key value matching none of the five cases reaches the
            ' inventory report as an empty type.
            vTipoImpressora = String.Empty
            vNumeroSerie = responsePacket.Pdu.VbList(4).Value.ToString
            Select Case vNumeroSerie
                Case ResourceStrings.GetString(82437027)
                    vTipoImpressora = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    vTipoImpressora = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    vTipoImpressora = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    vTipoImpressora = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    vTipoImpressora = ResourceStrings.GetString(82436943)
            End Select

            ' print results
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTesteSNMP & ResourceStrings.GetString(82438990) & notifytype & ResourceStrings.GetString(82436922) & vValorsuprimento)

            Dim vContadorTotalPaginas As Integer = 0
            Dim vNivelCalculo As Integer = 0
            Dim vNivelPaginaImpressaToner As Integer = 0
            Dim vNivelCalculoPretoBranco As Integer = 0
            Dim vNivelCalculoColorida As Integer = 0
            Dim vNivelCalculoNew As Integer = 0
            Dim vContadorPretoBranco As Integer = 0
            Dim vVendaSerViço As Integer = 0
            Dim vNivelCalculoColoridaNew As Integer = 0
            Dim vNivelCalculoPretoBrancoNew As Integer = 0

            ' The colour total is the sum of two counters. For example, 3000 + 1000 = 4000, and
            ' with a base counter of 10000 the black-and-white figure on the next line becomes
            ' 10000 - 4000 = 6000.
            vNivelCalculoColorida = QueryValueInt(deviceAddress, communityName, versionText, ResourceStrings.GetString(82408471)) + QueryValueInt(deviceAddress, communityName, versionText, ResourceStrings.GetString(82409131))
            vNivelCalculoPretoBranco = vValorsuprimento - vNivelCalculoColorida
            vNivelCalculo = 0
            ' This figure is also the sum of two counters. Subtracting it from the total-page
            ' counter gives vNivelCalculo; for example, 8000 - 1500 = 6500.
            vNivelPaginaImpressaToner = QueryValueInt(deviceAddress, communityName, versionText, ResourceStrings.GetString(82409375)) + QueryValueInt(deviceAddress, communityName, versionText, ResourceStrings.GetString(82408933))
            vContadorTotalPaginas = QueryValueInt(deviceAddress, communityName, versionText, ResourceStrings.GetString(82408518))
            vNivelCalculo = vContadorTotalPaginas - vNivelPaginaImpressaToner
            ' QueryValueInt opens a new exchange for each OID, so the device is queried again for
            ' every value below, after the main request has already closed its target.
            vVendaSerViço = QueryValueInt(deviceAddress, communityName, versionText, ResourceStrings.GetString(82348143))
            vNivelCalculoNew = QueryValueInt(deviceAddress, communityName, versionText, ResourceStrings.GetString(82409325))
            vContadorPretoBranco = QueryValueInt(deviceAddress, communityName, versionText, ResourceStrings.GetString(82409273))

            ' Only for the one device name held in resources (matched upper-cased), the service
            ' value is recomputed from the counters instead of the value queried above. For
            ' example, 10000 - 8000 = 2000. The two New values are derived here as well; for other
            ' devices they stay 0 and are never reported.
            If (_deviceName.ToUpper.Equals(ResourceStrings.GetString(82349993))) Then
                vVendaSerViço = vValorsuprimento - vContadorTotalPaginas
                vNivelCalculoPretoBrancoNew = vNivelCalculoPretoBranco - vNivelCalculo
                vNivelCalculoColoridaNew = vNivelCalculoColorida - vNivelPaginaImpressaToner
            End If


            ' These six lines always appear, in this order, for every device.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTesteSNMP & ResourceStrings.GetString(82438990) & notifytype & ResourceStrings.GetString(82443894) & vNivelCalculoColorida.ToString)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTesteSNMP & ResourceStrings.GetString(82438990) & notifytype & ResourceStrings.GetString(82443870) & vNivelCalculoPretoBranco.ToString)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTesteSNMP & ResourceStrings.GetString(82438990) & notifytype & ResourceStrings.GetString(82380239) & vContadorTotalPaginas.ToString)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTesteSNMP & ResourceStrings.GetString(82438990) & notifytype & ResourceStrings.GetString(82380222) & vNivelPaginaImpressaToner.ToString)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTesteSNMP & ResourceStrings.GetString(82438990) & notifytype & ResourceStrings.GetString(82380196) & vNivelCalculo.ToString)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTesteSNMP & ResourceStrings.GetString(82438990) & notifytype & ResourceStrings.GetString(82379870) & vVendaSerViço.ToString)


            ' Uses the same name test as above, so the two New lines appear only when their values
            ' were actually computed.
            If (_deviceName.ToUpper.Equals(ResourceStrings.GetString(82349993))) Then
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTesteSNMP & ResourceStrings.GetString(82438990) & notifytype & ResourceStrings.GetString(82380173) & vNivelCalculoColoridaNew.ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTesteSNMP & ResourceStrings.GetString(82438990) & notifytype & ResourceStrings.GetString(82380147) & vNivelCalculoPretoBrancoNew.ToString)
            End If

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTesteSNMP & ResourceStrings.GetString(82438990) & notifytype & ResourceStrings.GetString(82390642) & vContadorPretoBranco.ToString)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vTesteSNMP & ResourceStrings.GetString(82438990) & notifytype & ResourceStrings.GetString(82437485) & vNivelCalculoNew.ToString)


            'Get de Toner Ciano
            QueryTonerLevels(deviceAddress, communityName, versionText, vPeriodo, vValorsuprimento, vNivelCalculoPretoBranco, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, vTesteNivelSuprimento, vDataAGet, _deviceSerial, notifytype)
            'Get de Toner Magenta
            QueryTonerLevels(deviceAddress, communityName, versionText, vPeriodo, vValorsuprimento, vNivelCalculoPretoBranco, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, vTesteNivelSuprimento, vDataAGet, _deviceSerial, notifytype)
            'Get de Toner Amarelo
            QueryTonerLevels(deviceAddress, communityName, versionText, vPeriodo, vValorsuprimento, vNivelCalculoPretoBranco, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, vTesteNivelSuprimento, vDataAGet, _deviceSerial, notifytype)
            'Get de Toner Preto
            QueryTonerLevels(deviceAddress, communityName, versionText, vPeriodo, vValorsuprimento, vNivelCalculoPretoBranco, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, vTesteNivelSuprimento, vDataAGet, _deviceSerial, notifytype)

            QueryTonerLevels(deviceAddress, communityName, versionText, vPeriodo, vValorsuprimento, vNivelCalculoPretoBranco, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Cyan, vTesteNivelSuprimento, vDataAGet, _deviceSerial, notifytype)
            QueryTonerLevels(deviceAddress, communityName, versionText, vPeriodo, vValorsuprimento, vNivelCalculoPretoBranco, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, vTesteNivelSuprimento, vDataAGet, _deviceSerial, notifytype)
            QueryTonerLevels(deviceAddress, communityName, versionText, vPeriodo, vValorsuprimento, vNivelCalculoPretoBranco, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, vTesteNivelSuprimento, vDataAGet, _deviceSerial, notifytype)
            QueryTonerLevels(deviceAddress, communityName, versionText, vPeriodo, vValorsuprimento, vNivelCalculoPretoBranco, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.Drum_Photoconductor, _dh.Color_Black, vTesteNivelSuprimento, vDataAGet, _deviceSerial, notifytype)

            QueryTonerLevels(deviceAddress, communityName, versionText, vPeriodo, vValorsuprimento, vNivelCalculoPretoBranco, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Developer, _dh.Color_Cyan, vTesteNivelSuprimento, vDataAGet, _deviceSerial, notifytype)
            QueryTonerLevels(deviceAddress, communityName, versionText, vPeriodo, vValorsuprimento, vNivelCalculoPretoBranco, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Developer, _dh.Color_Magenta, vTesteNivelSuprimento, vDataAGet, _deviceSerial, notifytype)
            QueryTonerLevels(deviceAddress, communityName, versionText, vPeriodo, vValorsuprimento, vNivelCalculoPretoBranco, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Developer, _dh.Color_Yellow, vTesteNivelSuprimento, vDataAGet, _deviceSerial, notifytype)
            QueryTonerLevels(deviceAddress, communityName, versionText, vPeriodo, vValorsuprimento, vNivelCalculoPretoBranco, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), _dh.Developer, _dh.Color_Black, vTesteNivelSuprimento, vDataAGet, _deviceSerial, notifytype)

            ' The waste-toner entry uses QueryStatusSupply instead of QueryTonerLevels but
            ' receives the same argument list.
            QueryStatusSupply(deviceAddress, communityName, versionText, vPeriodo, vValorsuprimento, vNivelCalculoPretoBranco, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), _dh.Waste_Toner, _dh.Color_Na, vTesteNivelSuprimento, vDataAGet, _deviceSerial, notifytype)
            QueryTonerLevels(deviceAddress, communityName, versionText, vPeriodo, vValorsuprimento, vNivelCalculoPretoBranco, ResourceStrings.GetString(82410064), ResourceStrings.GetString(82410037), ResourceStrings.GetString(82410006), _dh.Fuser, _dh.Color_Na, vTesteNivelSuprimento, vDataAGet, _deviceSerial, notifytype)
            QueryTonerLevels(deviceAddress, communityName, versionText, vPeriodo, vValorsuprimento, vNivelCalculoPretoBranco, ResourceStrings.GetString(82410475), ResourceStrings.GetString(82410444), ResourceStrings.GetString(82410401), _dh.Image_Transfer_Kit, _dh.Color_Na, vTesteNivelSuprimento, vDataAGet, _deviceSerial, notifytype)
            QueryTonerLevels(deviceAddress, communityName, versionText, vPeriodo, vValorsuprimento, vNivelCalculoPretoBranco, ResourceStrings.GetString(82410370), ResourceStrings.GetString(82410343), ResourceStrings.GetString(82410296), _dh.Transfer_Roller, _dh.Color_Na, vTesteNivelSuprimento, vDataAGet, _deviceSerial, notifytype)
            ' The supply argument for this entry is passed through CStr so that it matches the
            ' string parameter the other calls receive directly.
            QueryTonerLevels(deviceAddress, communityName, versionText, vPeriodo, vValorsuprimento, vNivelCalculoPretoBranco, ResourceStrings.GetString(82410269), ResourceStrings.GetString(82410750), ResourceStrings.GetString(82410707), CStr(_dh.Konica_Ozone_Filter), _dh.Color_Na, vTesteNivelSuprimento, vDataAGet, _deviceSerial, notifytype)

            ' Alerts are read by a separate method that takes only the connection settings. The
            ' events call below also receives the notify type, device identity and counter for its
            ' own records.
            Alertas = GetDeviceAlerts(deviceAddress, communityName, versionText)

            Eventos = _deviceEvents.GetDeviceAlerts(deviceAddress, communityName, versionText, notifytype, _deviceName, _deviceSerial, vValorsuprimento)

            ' A failure while writing the XML or inventory output is logged here, so it does not
            ' reach the outer handler, which catches only SnmpException.
            Try
                WriteXMLData(deviceAddress, communityName, versionText, vDataAGet, vTesteNivelSuprimento, notifytype, vTesteSNMP)
                ' vNomePDLlx is still the empty string set earlier, and the two decoded text
                ' values are passed in reverse order (vrestante2 before vrestante).
                SaveInventoryReport(_deviceName, _deviceSerial, vTesteSNMP, vDataAGet, vTesteNivelSuprimento, notifytype, vNomePDLlx, vModeloImpressora, vTipoImpressora, vrestante2, vrestante, deviceAddress, vData, vVersaoIdDescModeloImp, vVersaoIdDesc)

            Catch ex As Exception
                ' The log entry is framed by the same resource line at its start and end, with
                ' timestamped lines for the message, the device address and the exception text;
                ' GravaLogError then writes out what was gathered.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceAddress)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' An SNMP failure anywhere above, including timeouts from Request, skips all later
            ' steps for this device. It is logged in the same framed format, but with its own
            ' message line.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceAddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

#End Region

End Class
