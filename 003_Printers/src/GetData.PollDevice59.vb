' Polls one printer for its page counters and device details, then hands the results to the
' supply, alert, XML and inventory steps. PollDevice59 first sends one SNMP Get for eight objects
' and reads each answer by its position in the reply. It then fetches twelve counters from the
' device's web interface with Web_Request and turns them into report lines. It shares state with
' the rest of GetData through _reportLines, _detailLines, _deviceName, _deviceSerial, _errorLog,
' Alertas and Eventos. Counter lines must be built before CollectSupplyLevels runs, because that
' step only runs when the colour total is above zero.
Imports TorneRo.Resources.Library
Imports System.Net.NetworkInformation
Imports System.Net
Imports System.Text
Imports System.Net.Mail
Imports System.Collections
Imports System.Data.SqlClient
Imports System.ServiceProcess
Imports SnmpSharpNet
Imports System.Management

Partial Public Class GetData



#Region " PUBLIC VARIABLES "

    'Print fleet alert messages

    'Print fleet events

#End Region


#Region " LOCAL VARIABLES "

#End Region


    ''' <summary>
    ''' Only SnmpException is caught at this level, so other failures outside the inner Try blocks
    ''' reach the caller, such as a short first SNMP value or a non-numeric value at index 5.
    ''' </summary>
    Private Sub PollDevice59(ByVal address As String, ByVal community As String, ByVal version As String, ByVal flag As Boolean)

        Try

            'Carrega informações do SNMP
            Dim communityString As New SnmpSharpNet.OctetString(community)
            ' The community string is wrapped as an OctetString, and the agent parameters carry
            ' both it and the SNMP version chosen below.
            Dim agentParams As New SnmpSharpNet.AgentParameters(communityString)

            Dim reportField1 As String = ResourceStrings.GetString(82443000)
            Dim reportField2 As String = ResourceStrings.GetString(82437233)
            ' The timestamp is taken once, so every report line and the XML and inventory records
            ' from this poll carry the same time.
            Dim timestamp As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            ' Both shared lists are emptied first, so lines left from an earlier device never mix
            ' with this poll's output.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Declared as Object so any of the three packet types fits here; the Pdu and VbList
            ' members are then reached through late binding.
            Dim response As Object

            ' The version text is upper-cased and trimmed before the match, so letter case and
            ' surrounding spaces do not matter.
            Select Case version.ToUpper().Trim

                Case ResourceStrings.GetString(82414588)

                    agentParams.Version = SnmpVersion.Ver1

                    response = New SnmpSharpNet.SnmpV1Packet

                Case ResourceStrings.GetString(82414568)

                    agentParams.Version = SnmpVersion.Ver2

                    response = New SnmpSharpNet.SnmpV2Packet

                Case ResourceStrings.GetString(82414564)

                    agentParams.Version = SnmpVersion.Ver3

                    response = New SnmpSharpNet.SnmpV3Packet

            End Select

            Dim ipadd As New SnmpSharpNet.IpAddress(address)

            ' The target sends to UDP port 161, waits 2000 ms for a reply and retries once.
            Dim target As New UdpTarget(CType(ipadd, System.Net.IPAddress), 161, 2000, 1)
            ' The Finally block closes the target even when Request throws, so its socket is
            ' released on a timeout.
            Try
            ' The order of the eight Add calls fixes the VbList index used to read each answer
            ' below.
            Dim pdu As New Pdu(PduType.Get)

            pdu.VbList.Add(ResourceStrings.GetString(82401073))
            pdu.VbList.Add(ResourceStrings.GetString(82392063))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82439184))
            pdu.VbList.Add(ResourceStrings.GetString(82436187))
            pdu.VbList.Add(ResourceStrings.GetString(82436163))

            ' The reply from Request replaces the empty packet made in the Select Case.
            response = target.Request(pdu, agentParams)
            Finally
                target.Close()
            End Try

            Dim Endereco_MAC As String
            Dim name As String = ResourceStrings.GetString(82402837)

            ' The first value is split on semicolons: part 0 is kept as the MAC value used in logs
            ' and records, and part 1 as addressInfo; a value with no semicolon throws here.
            Dim aux() As String = response.Pdu.VbList(0).Value.ToString.Split(";"c)

            Endereco_MAC = aux(0)

            Dim addressInfo As String = aux(1)

            Dim snmpValue3 As String = response.Pdu.VbList(3).Value.ToString
            ' Index 2 feeds only the inventory record, while index 1 is placed in every report
            ' line and log entry as the device's key.
            Dim contadorTotalColor As String = response.Pdu.VbList(2).Value.ToString
            Dim contadorTotalPB As String = response.Pdu.VbList(1).Value.ToString
            ' CInt throws if the index 5 value is not numeric, and that error goes to the caller.
            Dim totalCount As Integer = CInt(response.Pdu.VbList(5).Value.ToString)
            Dim decodedValue6 As String = HexToString(response.Pdu.VbList(6).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedValue7 As String = HexToString(response.Pdu.VbList(7).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim tpmKit As String = String.Empty
            Dim tpmType As String = response.Pdu.VbList(4).Value.ToString
            ' The index 4 value is mapped to a kit text; a value that matches no case leaves
            ' tpmKit empty.
            Select Case tpmType


                Case ResourceStrings.GetString(82437027)

                    tpmKit = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)

                    tpmKit = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)

                    tpmKit = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)

                    tpmKit = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)

                    tpmKit = ResourceStrings.GetString(82436943)

            End Select

            ' Each report line joins device name, serial, timestamp and the index 1 value with the
            ' same separator, then adds a label and a number, here the SNMP total.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & contadorTotalPB & ResourceStrings.GetString(82436922) & totalCount)

            Dim total_color As Integer = 0

            Dim print_pb_count As Integer = 0

            'Adição para contar as paginas totais de preto e impressões prints
            Try
                ' Every web request goes to the same page built from the address and differs only
                ' in its second argument; the reply is split on carriage returns and element 1
                ' holds the number.
                Dim dados_c1 As String() = Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405279)).ToString.Split(ControlChars.Cr)
                Dim dados_c2 As String() = Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405230)).ToString.Split(ControlChars.Cr)

                '** COLOR COPY **
                Dim dados_cpk As String() = Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405831)).ToString.Split(ControlChars.Cr)

                '** COLOR PRINT **
                Dim dados_ck As String() = Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405778)).ToString.Split(ControlChars.Cr)

                '** COLOR SCAN **
                Dim dados_cs As String() = Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405691)).ToString.Split(ControlChars.Cr)

                '** BW COPY **
                Dim dados_BWXK As String() = Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405742)).ToString.Split(ControlChars.Cr)

                '** BW PRINT **
                Dim dados_BWK As String() = Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405641)).ToString.Split(ControlChars.Cr)

                '** BW SCAN **
                Dim dados_BWS As String() = Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82406105)).ToString.Split(ControlChars.Cr)

                '** FAXH **
                Dim dados_FAXH As String() = Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82406066)).ToString.Split(ControlChars.Cr)

                '** FAXB **
                Dim dados_FAXB As String() = Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82406029)).ToString.Split(ControlChars.Cr)

                '** FAXI **
                Dim dados_FAXI As String() = Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405988)).ToString.Split(ControlChars.Cr)

                '** FAXP **
                Dim dados_FAXP As String() = Web_Request(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405951)).ToString.Split(ControlChars.Cr)


                'Paginas preto
                'BW PRINT + BW SCAN + fax
                Dim total_bw As Integer = CInt(dados_BWK(1)) + CInt(dados_BWS(1)) + CInt(dados_FAXH(1)) + CInt(dados_FAXB(1)) + CInt(dados_FAXI(1)) + CInt(dados_FAXP(1))

                'Paginas coloridas
                total_color = CInt(dados_c1(1)) + CInt(dados_c2(1))

                ' Black-and-white prints are derived from the SNMP total minus the two web colour
                ' counters; with a total of 5000 and colour counters of 700 and 500, the result is
                ' 5000 - 1200 = 3800.
                print_pb_count = totalCount - total_color

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & contadorTotalPB & ResourceStrings.GetString(82443894) & print_pb_count.ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & contadorTotalPB & ResourceStrings.GetString(82443870) & total_color.ToString)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & contadorTotalPB & ResourceStrings.GetString(82437538) & CInt(dados_cpk(1)))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & contadorTotalPB & ResourceStrings.GetString(82437526) & CInt(dados_ck(1)))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & contadorTotalPB & ResourceStrings.GetString(82437499) & CInt(dados_BWXK(1)))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & contadorTotalPB & ResourceStrings.GetString(82406371) & CInt(dados_cs(1)))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & contadorTotalPB & ResourceStrings.GetString(82437485) & total_bw)

            Catch ex As Exception

                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82409691) & Endereco_MAC)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & address)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & contadorTotalPB)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            End Try

            ' Supply levels are collected only when the web colour total is above zero; otherwise
            ' the device's MAC value, address and key are traced instead.
            If total_color > 0 Then

                CollectSupplyLevels(address, community, version, total_color, totalCount, Endereco_MAC, contadorTotalPB)

            Else

                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82409640) & Endereco_MAC)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82409572))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & address)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & contadorTotalPB)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))

            End If

            ' Alertas comes from this class's own GetDeviceAlerts, while Eventos comes from the
            ' _deviceEvents object, which also receives the key, name, serial and SNMP total.
            Alertas = GetDeviceAlerts(address, community, version)

            Eventos = _deviceEvents.GetDeviceAlerts(address, community, version, contadorTotalPB, _deviceName, _deviceSerial, totalCount)

            Try

                ' Both run in one Try, so a failure in WriteXMLData also skips SaveInventoryReport.
                WriteXMLData(address, community, version, name, Endereco_MAC, contadorTotalPB, timestamp)

                ' Arguments are positional, so the order of name, MAC value, decoded values and
                ' the two report fields must match SaveInventoryReport's parameter order.
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, name, Endereco_MAC, contadorTotalPB, addressInfo, snmpValue3, tpmKit, decodedValue7, decodedValue6, address, contadorTotalColor, reportField1, reportField2)

            Catch ex As Exception
                ' A failure in either output step is traced with the MAC value, address, key and
                ' message, and does not stop the method.
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82409494) & Endereco_MAC)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & address)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440068) & contadorTotalPB)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
                _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            End Try

        Catch ex As SnmpException

            ' For SNMP failures, a framed block with timestamped address and message lines is
            ' added to _errorLog and written out by GravaLogError; the same details are then
            ' traced.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82409914))
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440085) & address)
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440053) & ex.Message)
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82440169))

        End Try

    End Sub

End Class
