' Polls one device over SNMP and turns its answers into counter report lines, per-supply detail
' lines and an inventory record. One Get request carries fifteen values. The cyan supply and the
' main counters come from that response, while the extra counters, the alternate tray value and
' the other four supplies are fetched by separate QueryValueInt and QueryValueText calls. The
' method clears and refills the shared _reportLines and _detailLines lists, reads _deviceName,
' _deviceSerial and _dh, and appends to _errorLog before calling GravaLogError. Each supply, and
' the final XML and inventory save, sits in its own Try, so one failure there does not stop the
' rest.
Imports System.Management
Imports SnmpSharpNet
Imports TorneRo.Resources
Imports System.Security.Principal
Imports System.ServiceProcess

Partial Public Class GetData

#Region "Leituras SNMPv1/V2/V3 - Get"
    ''' <summary>
    ''' IP is parsed into the target address. Community and Versao go into the main request and into
    ''' every helper query, so they must suit those calls too. ComponenteAtualizacao is not read in
    ''' this method.
    ''' </summary>
    Private Sub PollDevice10(ByVal IP As String, ByVal Community As String, ByVal Versao As String, ByVal ComponenteAtualizacao As Boolean)

        Try
            'SNMP community name
            Dim oCommunity As New OctetString(Community)

            'Define agent parameters class
            Dim oAgentparam As New AgentParameters(oCommunity)

            ' Declared as Object because the packet type depends on the version. Every read below
            ' is late-bound through CallByName, so it works whichever packet type Request returns.
            Dim oResult As Object
            Dim NumeroSerie, Fabricante, Modelo, Data, DataAtual, StatusCode, StatusDescricao As String
            Dim Bandeja As Integer

            ' These fixed values are not read from the device. They are passed unchanged to
            ' SaveInventoryReport.
            Dim ValorFixo1 As String = ResourceStrings.GetString(82443000)
            Dim ValorFixo2 As String = ResourceStrings.GetString(82437233)

            ' Two timestamps in different formats. Data goes into report lines, detail lines,
            ' WriteXMLData and SaveInventoryReport, while DataAtual goes only to SaveSupplyLevel.
            ' Both are taken once, so every line of one poll carries the same time.
            Data = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            DataAtual = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' These lists are shared fields. Clearing them first keeps lines from an earlier poll
            ' from mixing with this device's lines.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The version text is upper-cased and trimmed before comparing, so letter case and
            ' surrounding spaces in Versao do not change which branch is taken.
            Select Case Versao.ToUpper.Trim

                Case ResourceStrings.GetString(82414588)
                    oAgentparam.Version = SnmpVersion.Ver1
                    oResult = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    oAgentparam.Version = SnmpVersion.Ver2
                    oResult = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    oAgentparam.Version = SnmpVersion.Ver3
                    oResult = New SnmpV3Packet

            End Select

            ' The target uses SNMP port 161, a 2000 ms timeout and one retry. The SnmpSharpNet
            ' IpAddress is cast to System.Net.IPAddress for it.
            Dim oIpAddress As New IpAddress(IP)

            'Construct target
            Dim oTarget As New UdpTarget(CType(oIpAddress, System.Net.IPAddress), 161, 2000, 1)

            'Construct a SNMP packet
            Dim oPacket As Pdu = New Pdu(PduType.Get)

            ' Fifteen entries are added, and the reads below use indexes 0 to 14 in the same
            ' order. Inserting, removing or reordering an entry here shifts every value read after
            ' it.
            oPacket.VbList.Add(ResourceStrings.GetString(82412720))
            oPacket.VbList.Add(ResourceStrings.GetString(82326636))
            oPacket.VbList.Add(ResourceStrings.GetString(82439209))
            oPacket.VbList.Add(ResourceStrings.GetString(82436139))
            oPacket.VbList.Add(ResourceStrings.GetString(82392063))
            oPacket.VbList.Add(ResourceStrings.GetString(82326594))
            oPacket.VbList.Add(ResourceStrings.GetString(82397990))
            oPacket.VbList.Add(ResourceStrings.GetString(82326553))
            oPacket.VbList.Add(ResourceStrings.GetString(82327223))
            oPacket.VbList.Add(ResourceStrings.GetString(82327182))
            oPacket.VbList.Add(ResourceStrings.GetString(82327143))
            oPacket.VbList.Add(ResourceStrings.GetString(82327100))
            oPacket.VbList.Add(ResourceStrings.GetString(82439468))
            oPacket.VbList.Add(ResourceStrings.GetString(82439425))
            oPacket.VbList.Add(ResourceStrings.GetString(82439906))

            'Make SNMP request
            Try
                ' Request returns the response packet, which replaces the empty packet created
                ' above. The Finally closes the target even when Request throws.
                oResult = oTarget.Request(oPacket, oAgentparam)
            Finally
                oTarget.Close()
            End Try

            ' Each value is read by a chain of three late-bound member lookups named by resource
            ' strings, and the middle lookup takes the position index. The result is converted
            ' with ToString. NumeroSerie comes from position 0.
            NumeroSerie = CallByName(CallByName(CallByName(oResult, ResourceStrings.GetString(82414544), CallType.Get),
                ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' Fabricante is a fixed string, not a value from the response.
            Fabricante = ResourceStrings.GetString(82326873)

            Dim Hora As String = CallByName(CallByName(CallByName(oResult, ResourceStrings.GetString(82414544), CallType.Get),
                ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Dim TipoDispositivo As String = CallByName(CallByName(CallByName(oResult, ResourceStrings.GetString(82414544), CallType.Get),
                ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' Set before the mapping so that a status code matching none of the five cases leaves
            ' an empty description instead of Nothing.
            StatusDescricao = String.Empty

            StatusCode = CallByName(CallByName(CallByName(oResult, ResourceStrings.GetString(82414544), CallType.Get),
                ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' Compares the status text from position 3 against five known codes. The match picks
            ' the description that is later passed to SaveInventoryReport.
            Select Case StatusCode
                Case ResourceStrings.GetString(82437027)
                    StatusDescricao = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    StatusDescricao = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    StatusDescricao = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    StatusDescricao = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    StatusDescricao = ResourceStrings.GetString(82436943)
            End Select

            Modelo = CallByName(CallByName(CallByName(oResult, ResourceStrings.GetString(82414544), CallType.Get),
                ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Dim HostName As String = CallByName(CallByName(CallByName(oResult, ResourceStrings.GetString(82414544), CallType.Get),
                ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' Positions 6 and 7 have a separator string removed before HexToString turns the hex
            ' text into readable text.
            Dim InfoHex1 As String = HexToString(CallByName(CallByName(CallByName(oResult, ResourceStrings.GetString(82414544), CallType.Get),
                ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim InfoHex2 As String = HexToString(CallByName(CallByName(CallByName(oResult, ResourceStrings.GetString(82414544), CallType.Get),
                ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' CInt throws on text that is not numeric. The outer handler catches only
            ' SnmpException, so such a failure here passes to the caller before any line is added.
            Bandeja = CInt(CallByName(CallByName(CallByName(oResult, ResourceStrings.GetString(82414544), CallType.Get),
                ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            Dim ContadorImpressoes As Integer = CInt(CallByName(CallByName(CallByName(oResult, ResourceStrings.GetString(82414544), CallType.Get),
                ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            Dim ContadorPB As Integer = CInt(CallByName(CallByName(CallByName(oResult, ResourceStrings.GetString(82414544), CallType.Get),
                ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            Dim ContadorColor As Integer = CInt(CallByName(CallByName(CallByName(oResult, ResourceStrings.GetString(82414544), CallType.Get),
                ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' These counters come from separate requests, not the main response. They are fetched
            ' for every device, but they are only written for the one device name checked below.
            Dim ContadorExtra1 As Integer = QueryValueInt(IP, Community, Versao, ResourceStrings.GetString(82331244))
            Dim ContadorExtra2 As Integer = QueryValueInt(IP, Community, Versao, ResourceStrings.GetString(82327372))

            ' For one specific device name, the tray value read from position 8 is replaced by a
            ' separate query.
            If _deviceName.Equals(ResourceStrings.GetString(82397102)) Then
                Bandeja = QueryValueInt(IP, Community, Versao, ResourceStrings.GetString(82326999))
            End If

            ' Every report line has the same prefix: device name, serial, Data and model joined by
            ' one separator. A per-counter label string and the value follow. The tray line is
            ' always first.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Data + ResourceStrings.GetString(82438990) _
                        + Modelo + ResourceStrings.GetString(82436922) + CStr(Bandeja))

            ' Only for that same device name, the two extra counters get their own lines between
            ' the tray line and the impression counters. Other devices get four report lines and
            ' this one gets six.
            If _deviceName.Equals(ResourceStrings.GetString(82397102)) Then

                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Data + ResourceStrings.GetString(82438990) _
                        + Modelo + ResourceStrings.GetString(82443870) + CStr(ContadorExtra1))

                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Data + ResourceStrings.GetString(82438990) _
                        + Modelo + ResourceStrings.GetString(82443894) + CStr(ContadorExtra2))

            End If

            ' The counters from positions 9, 10 and 11 follow in this fixed order.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Data + ResourceStrings.GetString(82438990) _
                        + Modelo + ResourceStrings.GetString(82437538) + CStr(ContadorImpressoes))

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Data + ResourceStrings.GetString(82438990) _
                        + Modelo + ResourceStrings.GetString(82437526) + CStr(ContadorPB))

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Data + ResourceStrings.GetString(82438990) _
                        + Modelo + ResourceStrings.GetString(82437485) + CStr(ContadorColor))

            Try

                ' TONER Ciano
                Dim NomeDoColor_C As String = CallByName(CallByName(CallByName(oResult, ResourceStrings.GetString(82414544), CallType.Get),
                    ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString
                ' Complemento and Descricao stay empty for every supply in this method. They still
                ' occupy their fields, so the detail line keeps a fixed column count.
                Dim Complemento_C As String = String.Empty
                Dim Descricao_C As String = String.Empty
                Dim TonerName_C As String = _dh.Toner
                Dim ConsumableColor_C As Integer

                ' Divides the level at position 14 by the capacity at position 13 and multiplies
                ' by 100. In VB the / operator divides as Double, and CInt rounds to the nearest
                ' whole number, sending halves to the even one: 3000 of 8000 gives 37.5, stored as
                ' 38. A capacity of zero makes CInt throw, and the Catch below logs it.
                ConsumableColor_C = CInt(CInt(CallByName(CallByName(CallByName(oResult, ResourceStrings.GetString(82414544), CallType.Get),
                    ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString) _
                    / CInt(CallByName(CallByName(CallByName(oResult, ResourceStrings.GetString(82414544), CallType.Get),
                    ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)

                Dim ConsumableHex_C As String = _dh.Color_Cyan
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Data + ResourceStrings.GetString(82438990) _
                       + Modelo + ResourceStrings.GetString(82438990) + CStr(Bandeja) + ResourceStrings.GetString(82438990) + NomeDoColor_C + ResourceStrings.GetString(82438990) _
                       + Complemento_C + ResourceStrings.GetString(82438990) + Descricao_C + ResourceStrings.GetString(82438990) + TonerName_C + ResourceStrings.GetString(82438990) _
                       + CStr(ConsumableColor_C) + ResourceStrings.GetString(82438990) + ConsumableHex_C)

                ' The detail line is added before this call. If SaveSupplyLevel throws, the line stays
                ' in the list but no reading is stored.
                Call SaveSupplyLevel(_deviceName, _deviceSerial, DataAtual, NumeroSerie, Fabricante, Modelo, TonerName_C, ConsumableHex_C,
                                NomeDoColor_C, Bandeja, Complemento_C, ConsumableColor_C)

            Catch ex As Exception
                ' Each supply failure writes four entries (a separator, a timestamped message, the
                ' exception text and a closing separator) and flushes them with GravaLogError. The
                ' next supply is still tried.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82326871))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Try

                ' TONER M
                Dim NomeDoColor_M As String = QueryValueText(IP, Community, Versao, ResourceStrings.GetString(82442279))
                Dim Complemento_M As String = String.Empty
                Dim Descricao_M As String = String.Empty
                Dim TonerName_M As String = _dh.Toner
                ' Capacity is fetched as text and converted, while the level comes from
                ' QueryValueInt. The percentage rounds the same way as in the cyan block: level
                ' 1200 and capacity 6000 give 20.
                Dim Capacidade_M As Integer = CInt(QueryValueText(IP, Community, Versao, ResourceStrings.GetString(82442745)))
                Dim ConsumableColor_M As Integer = CInt(QueryValueInt(IP, Community, Versao, ResourceStrings.GetString(82442715)) / Capacidade_M * 100)

                Dim ConsumableHex_M As String = _dh.Color_Magenta
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Data + ResourceStrings.GetString(82438990) _
                       + Modelo + ResourceStrings.GetString(82438990) + CStr(Bandeja) + ResourceStrings.GetString(82438990) + NomeDoColor_M + ResourceStrings.GetString(82438990) _
                       + Complemento_M + ResourceStrings.GetString(82438990) + Descricao_M + ResourceStrings.GetString(82438990) + TonerName_M + ResourceStrings.GetString(82438990) _
                       + CStr(ConsumableColor_M) + ResourceStrings.GetString(82438990) + ConsumableHex_M)

                Call SaveSupplyLevel(_deviceName, _deviceSerial, DataAtual, NumeroSerie, Fabricante, Modelo, TonerName_M, ConsumableHex_M,
                                NomeDoColor_M, Bandeja, Complemento_M, ConsumableColor_M)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82326871))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Yellow and black repeat the magenta steps with their own query keys and colour
            ' codes. Each block has its own Try, so a failed yellow read does not skip black or
            ' waste.
            Try

                ' TONER Yellow
                Dim NomeDoColor_Y As String = QueryValueText(IP, Community, Versao, ResourceStrings.GetString(82437954))
                Dim Complemento_Y As String = String.Empty
                Dim Descricao_Y As String = String.Empty
                Dim TonerName_Y As String = _dh.Toner
                Dim Capacidade_Y As Integer = CInt(QueryValueText(IP, Community, Versao, ResourceStrings.GetString(82437924)))
                Dim ConsumableColor_Y As Integer = CInt(QueryValueInt(IP, Community, Versao, ResourceStrings.GetString(82437894)) / Capacidade_Y * 100)

                Dim ConsumableHex_Y As String = _dh.Color_Yellow
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Data + ResourceStrings.GetString(82438990) _
                       + Modelo + ResourceStrings.GetString(82438990) + CStr(Bandeja) + ResourceStrings.GetString(82438990) + NomeDoColor_Y + ResourceStrings.GetString(82438990) _
                       + Complemento_Y + ResourceStrings.GetString(82438990) + Descricao_Y + ResourceStrings.GetString(82438990) + TonerName_Y + ResourceStrings.GetString(82438990) _
                       + CStr(ConsumableColor_Y) + ResourceStrings.GetString(82438990) + ConsumableHex_Y)

                Call SaveSupplyLevel(_deviceName, _deviceSerial, DataAtual, NumeroSerie, Fabricante, Modelo, TonerName_Y, ConsumableHex_Y,
                                NomeDoColor_Y, Bandeja, Complemento_Y, ConsumableColor_Y)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82326871))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Try

                ' TONER Black
                Dim NomeDoColor_K As String = QueryValueText(IP, Community, Versao, ResourceStrings.GetString(82442932))
                Dim Complemento_K As String = String.Empty
                Dim Descricao_K As String = String.Empty
                Dim TonerName_K As String = _dh.Toner
                Dim Capacidade_K As Integer = CInt(QueryValueText(IP, Community, Versao, ResourceStrings.GetString(82442902)))
                Dim ConsumableColor_K As Integer = CInt(QueryValueInt(IP, Community, Versao, ResourceStrings.GetString(82442856)) / Capacidade_K * 100)

                Dim ConsumableHex_K As String = _dh.Color_Black
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Data + ResourceStrings.GetString(82438990) _
                       + Modelo + ResourceStrings.GetString(82438990) + CStr(Bandeja) + ResourceStrings.GetString(82438990) + NomeDoColor_K + ResourceStrings.GetString(82438990) _
                       + Complemento_K + ResourceStrings.GetString(82438990) + Descricao_K + ResourceStrings.GetString(82438990) + TonerName_K + ResourceStrings.GetString(82438990) _
                       + CStr(ConsumableColor_K) + ResourceStrings.GetString(82438990) + ConsumableHex_K)

                Call SaveSupplyLevel(_deviceName, _deviceSerial, DataAtual, NumeroSerie, Fabricante, Modelo, TonerName_K, ConsumableHex_K,
                                NomeDoColor_K, Bandeja, Complemento_K, ConsumableColor_K)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82326871))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Try

                ' WASTE TONER
                Dim NomeDoColor_W As String = QueryValueText(IP, Community, Versao, ResourceStrings.GetString(82442826))
                Dim Complemento_W As String = String.Empty
                Dim Descricao_W As String = String.Empty
                ' The waste container is stored with _dh.Waste_Toner instead of _dh.Toner and with
                ' a non-colour code, but its percentage is computed the same way as the toners'.
                Dim TonerName_W As String = _dh.Waste_Toner
                Dim Capacidade_W As Integer = CInt(QueryValueText(IP, Community, Versao, ResourceStrings.GetString(82442754)))
                Dim ConsumableColor_W As Integer = CInt(QueryValueInt(IP, Community, Versao, ResourceStrings.GetString(82443236)) / Capacidade_W * 100)

                Dim ConsumableHex_W As String = _dh.Color_Na

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Data + ResourceStrings.GetString(82438990) _
                       + Modelo + ResourceStrings.GetString(82438990) + CStr(Bandeja) + ResourceStrings.GetString(82438990) + NomeDoColor_W + ResourceStrings.GetString(82438990) _
                       + Complemento_W + ResourceStrings.GetString(82438990) + Descricao_W + ResourceStrings.GetString(82438990) + TonerName_W + ResourceStrings.GetString(82438990) _
                       + CStr(ConsumableColor_W) + ResourceStrings.GetString(82438990) + ConsumableHex_W)

                Call SaveSupplyLevel(_deviceName, _deviceSerial, DataAtual, NumeroSerie, Fabricante, Modelo, TonerName_W, ConsumableHex_W,
                                NomeDoColor_W, Bandeja, Complemento_W, ConsumableColor_W)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82326871))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Obtem Alertas
            Alertas = GetDeviceAlerts(IP, Community, Versao)
            ' Two alert readings are taken: one from this class's own GetDeviceAlerts, and one
            ' from _deviceEvents, which also receives model, device name, serial and tray. Both
            ' run outside any inner Try, so an exception here skips the XML write and the
            ' inventory save.
            Eventos = _deviceEvents.GetDeviceAlerts(IP, Community, Versao, Modelo, _deviceName, _deviceSerial, Bandeja)

            ' Grava dados do Dispositivo Inteiro
            Try

                ' The XML write and the device record share one Try. If WriteXMLData throws,
                ' SaveInventoryReport is not called.
                Call WriteXMLData(IP, Community, Versao, Fabricante, NumeroSerie, Modelo, Data)

                ' Receives the values read above that no report or detail line uses: host name,
                ' device type, status description, the two decoded hex values and Hora.
                Call SaveInventoryReport(_deviceName, _deviceSerial, Data, Fabricante, NumeroSerie, Modelo, HostName, TipoDispositivo,
                                       StatusDescricao, InfoHex1, InfoHex2, IP, Hora, ValorFixo1, ValorFixo2)

            Catch ex As Exception
                ' Uses a different message string from the supply handlers, so inventory failures
                ' can be told apart in the log.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' Reached when an SnmpException escapes the steps outside the inner Try blocks, such
            ' as the main request. This entry also records the IP. Lines already added to
            ' _reportLines and _detailLines stay in place.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82326791))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + IP)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub
#End Region

End Class
