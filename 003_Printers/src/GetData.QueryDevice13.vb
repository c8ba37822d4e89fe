' Polls one printer over SNMP with a single GET of sixteen variables and turns the reply into
' report lines, a detail line, a saved supply level, alerts, events, an XML file and a saved
' inventory record. The reply is read by position, so each value's index must match the order in
' which its variable was added to the request. The shared lists _reportLines and _detailLines are
' cleared first and then filled. Each later stage has its own Try that writes to _errorLog and
' calls GravaLogError, so one failing stage does not stop the stages after it.
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Recupera valores apartir da base"

    Private Sub QueryDevice13(ByVal GetDeviceData As String, ByVal Comunidade As String, ByVal Versao As String, ByVal GetAlerts As Boolean)
        'Inicializa variável de homologação do objeto.
        Me.DeviceHomolog = ResourceStrings.GetString(82437252)

        Try
            'Inicializar nossas variáveis SNMP
            'Variavel que recebe o conteúdo de resposta após um GET
            Dim result As [Object]
            'Variável do pacote SNMP que iremos enviar
            Dim requestPdu As Pdu

            Dim Versão_snmp, AtualDataHora, alertDate, statusCode As String
            Dim oAgentparam As AgentParameters
            Dim COUNTER32 As Integer
            Dim vers, machinestatus, tipoVersao, estadoAtual, estadosGravados As String
            Dim nivel As Integer
            'Criando a string de conexao (dados da impressora, ip/porta, etc...)
            Dim oString As New OctetString(Comunidade)
            ' The community string becomes the credential in the agent parameters. The Version set
            ' below tells the request how to encode the packet.
            oAgentparam = New AgentParameters(oString)
            Dim driver As String = ResourceStrings.GetString(82439336)
            Dim servidorImpressao As String = ResourceStrings.GetString(82437233)

            'Armazenando a hora atual
            AtualDataHora = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            ' A second timestamp in a different format. Only SaveSupplyLevel gets it; report
            ' lines, the detail line and the inventory record use AtualDataHora.
            Dim DataHora As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' These lists are shared with the rest of the class. Clearing them here keeps lines
            ' from an earlier device out of this device's output.
            _reportLines.Clear()
            _detailLines.Clear()

            'Definindo versão SNMP
            tipoVersao = Versao.ToUpper.Trim()

            ' The version text is trimmed and upper-cased before it is compared. If it matches
            ' none of the cases, the agent parameters keep their default version. Request replaces
            ' the packet object created in each case.
            Select Case tipoVersao
                Case ResourceStrings.GetString(82414588)
                    oAgentparam.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    oAgentparam.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    oAgentparam.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet
            End Select

            'Target, qual IP e Porta
            Dim peer As New IpAddress(GetDeviceData)
            ' SnmpSharpNet target: standard SNMP port 161, a 2000 ms timeout and 1 retry.
            Dim oTarget As New UdpTarget(CType(peer, System.Net.IPAddress), 161, 2000, 1)

            'Preparando o request
            requestPdu = New Pdu(PduType.Get)

            ' Sixteen variables go into one GET. Their order sets the reply indices 0 to 15 that
            ' the code reads below, so inserting or reordering an entry shifts every later index.
            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82347510))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346057))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346028))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397990))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398015))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439184))
            requestPdu.VbList.Add(ResourceStrings.GetString(82352014))
            requestPdu.VbList.Add(ResourceStrings.GetString(82352596))
            requestPdu.VbList.Add(ResourceStrings.GetString(82351960))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442369))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346378))
            requestPdu.VbList.Add(ResourceStrings.GetString(82351922))
            requestPdu.VbList.Add(ResourceStrings.GetString(82351887))

            'Enviando a requisição
            Try
                ' Try/Finally closes the UDP socket whether the request succeeds or throws. An
                ' SnmpException, such as a timeout, goes to the outer handler at the end of the
                ' method.
                result = oTarget.Request(requestPdu, oAgentparam)
            Finally
                oTarget.Close()
            End Try

            ' Each value comes from a late-bound chain on the untyped reply: one member of the
            ' reply, then an indexed member at position n, then a member of that item, then
            ' ToString. Index 0 gives vers.
            vers = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' machinestatus is a fixed resource value and is not taken from the reply.
            machinestatus = ResourceStrings.GetString(82433409)
            Dim printerName As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim alertdatetime As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' alertDate starts empty. If the code at index 3 matches none of the five cases, it
            ' stays empty when passed to SaveInventoryReport.
            alertDate = String.Empty
            statusCode = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            Select Case statusCode
                Case ResourceStrings.GetString(82437027)
                    alertDate = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    alertDate = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    alertDate = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    alertDate = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    alertDate = ResourceStrings.GetString(82436943)
            End Select

            Versão_snmp = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim alertdescription As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Indices 6 and 7 have a resource substring removed first, and the rest is then
            ' decoded by HexToString.
            Dim machinestatusDate As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim machinestatusDetail As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Index 8 is the main counter. CInt throws if the text is not numeric, and this line
            ' is outside the inner Try blocks.
            COUNTER32 = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            ' Fields are joined by one shared separator resource, and a different resource comes
            ' before the counter value. The counter lines below follow the same layout with their
            ' own labels.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + AtualDataHora + ResourceStrings.GetString(82438990) + Versão_snmp + ResourceStrings.GetString(82436922) + COUNTER32.ToString())

            ' The secondary counters share one Try, so a failure stops the rest of the lines. For
            ' example, if index 10 is not numeric, the contador1 line is kept but the contador2,
            ' contador3 and sum lines are not added.
            Try
                Dim contador1 As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + AtualDataHora + ResourceStrings.GetString(82438990) + Versão_snmp + ResourceStrings.GetString(82437526) + contador1.ToString())
                Dim contador2 As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + AtualDataHora + ResourceStrings.GetString(82438990) + Versão_snmp + ResourceStrings.GetString(82437538) + contador2.ToString())
                Dim contador3 As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + AtualDataHora + ResourceStrings.GetString(82438990) + Versão_snmp + ResourceStrings.GetString(82390642) + contador3.ToString())
                ' Adds the values at indices 14 and 15. For example, 120 and 30 give 150.
                Dim quantidadeCarta As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString()) + CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + AtualDataHora + ResourceStrings.GetString(82438990) + Versão_snmp + ResourceStrings.GetString(82437485) + quantidadeCarta.ToString())

            Catch ex As Exception
                ' The error block has a separator line, a timestamped stage message, the device
                ' address, the exception message and a closing separator. GravaLogError is then
                ' called. The other handlers follow the same pattern.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82356440))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + GetDeviceData)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Try
                ' The supply section reads indices 12 and 13. estadosGravados and Extras are
                ' always empty strings here.
                estadoAtual = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                estadosGravados = String.Empty
                Dim Extras As String = String.Empty
                Dim toner As String = _dh.Toner
                ' The level at index 13 must be numeric, or CInt throws. Then neither the detail
                ' line nor the saved supply level is written.
                nivel = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Dim cor As String = _dh.Color_Black
                ' Detail field order: name, serial, time, index 4 value, counter, state, recorded
                ' states, extras, toner, level, colour. Each field is joined by the same
                ' separator.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + AtualDataHora + ResourceStrings.GetString(82438990) + Versão_snmp + ResourceStrings.GetString(82438990) + COUNTER32.ToString() + ResourceStrings.GetString(82438990) + estadoAtual + ResourceStrings.GetString(82438990) + estadosGravados + ResourceStrings.GetString(82438990) + Extras + ResourceStrings.GetString(82438990) + toner + ResourceStrings.GetString(82438990) + nivel.ToString() + ResourceStrings.GetString(82438990) + cor)
                ' Uses the toner and black colour values from _dh, and the DataHora timestamp
                ' format.
                SaveSupplyLevel(_deviceName, _deviceSerial, DataHora, vers, machinestatus, Versão_snmp, _dh.Toner, _dh.Color_Black, estadoAtual, COUNTER32, estadosGravados, nivel)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82356364))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + GetDeviceData)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' These calls are outside the inner Try blocks, so they still run when the counter or
            ' supply stage has failed. Only an SnmpException from them is caught, by the outer
            ' handler.
            Me.Alertas = GetDeviceAlerts(GetDeviceData, Comunidade, Versao)
            Me.Eventos = Me._deviceEvents.GetDeviceAlerts(GetDeviceData, Comunidade, Versao, Versão_snmp, _deviceName, _deviceSerial, COUNTER32)

            Try
                ' The XML is written before the status is saved. If it throws, SaveInventoryReport
                ' does not run.
                WriteXMLData(GetDeviceData, Comunidade, Versao, machinestatus, vers, Versão_snmp, AtualDataHora)
                ' The inventory record gets both reply values (alert description, alert time,
                ' status date and detail, printer name) and fixed resource values (driver, print
                ' server).
                SaveInventoryReport(_deviceName, _deviceSerial, AtualDataHora, machinestatus, vers, Versão_snmp, alertdescription, alertdatetime, alertDate, machinestatusDate, machinestatusDetail, GetDeviceData, printerName, driver, servidorImpressao)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch wex As SnmpException
            ' SNMP failures land here. Every step after the failing call is skipped. If the
            ' failure came after the lists were cleared, they stay partly filled or empty.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82353827))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + GetDeviceData)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + wex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

#End Region

End Class
