' Polls one networked device over SNMP and HTTP and turns the answers into report lines, XML data
' and an inventory record for the GetData class. PollDevice61 clears the shared _reportLines and
' _detailLines lists, sends one SNMP Get for eight identifiers, and reads model, serial, MAC and
' description values from the response by late binding. It then fetches counter, sensor and toner
' values through Web_Request and appends one line per value to _reportLines. After that it calls
' WriteXMLData, the alert and event readers and SaveInventoryReport, in that order. Caught
' failures go to _errorLog and then GravaLogError, and a failed HTTP stage does not stop the final
' save.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Management
Imports System.Xml.XPath
Imports System.ServiceProcess

Imports TorneRo.Resources.Library

Partial Public Class GetData

#Region "Variáveis"

#End Region
#Region "Colher Dados Swing"

    ''' <summary>
    ''' The SNMP version comes from versao, matched case-insensitively after trimming, and community
    ''' is used as the credential. The chksnmp argument is not read in this method.
    ''' </summary>
    Private Sub PollDevice61(ByVal ip As String, ByVal community As String, ByVal versao As String, ByVal chksnmp As Boolean)

        ' Only SnmpSharpNet.SnmpException is handled at this level. Any other exception raised
        ' outside the inner Try blocks, such as a failed CInt on the uptime value or a missing ';'
        ' in the model value, reaches the caller.
        Try
            'define as variaveis
            Dim modelo, swing, macAddress, Descricao_Mac As String
            Dim SI_Data, retoqSW As String
            Dim packet As Object
            Dim inputPDU As SnmpSharpNet.Pdu
            Dim TR() As String
            Dim uptime, Contador_Paginas, Contador_Paginas2, CounterPaperDup As Integer

            'define as credenciais
            Dim credentials As SnmpSharpNet.OctetString = New SnmpSharpNet.OctetString(community)
            Dim agent As SnmpSharpNet.AgentParameters = New SnmpSharpNet.AgentParameters(credentials)

            ' Both values come straight from resources and are passed unchanged to
            ' SaveInventoryReport at the end.
            Dim ModeloSW = ResourceStrings.GetString(82443000)
            Dim SerialNumber = ResourceStrings.GetString(82437233)

            'Data de colecta
            SI_Data = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            'data de hoje
            Dim Today As String
            Today = Format(DateTime.Now, ResourceStrings.GetString(82413824))


            'Limpar colhidos
            _reportLines.Clear()
            ' Clearing both lists first means the report lines built below hold only this poll's
            ' results.
            _detailLines.Clear()

            Dim versionID As String = versao.ToUpper().Trim()
            ' Each case sets the matching SnmpVersion on agent. If versionID matches none of the
            ' three resource strings, agent keeps its default version.
            Select Case versionID
                Case ResourceStrings.GetString(82414588)
                    agent.Version = SnmpSharpNet.SnmpVersion.Ver1
                    packet = New SnmpSharpNet.SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agent.Version = SnmpSharpNet.SnmpVersion.Ver2
                    packet = New SnmpSharpNet.SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agent.Version = SnmpSharpNet.SnmpVersion.Ver3
                    packet = New SnmpSharpNet.SnmpV3Packet()
            End Select

            'cria o target com base no IP e nas credencias
            Dim peer As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(ip)
            ' The arguments are the agent port 161, a 2000 ms timeout and one retry.
            Dim target As SnmpSharpNet.UdpTarget = New SnmpSharpNet.UdpTarget(CType(peer, System.Net.IPAddress), 161, 2000, 1)

            ' One Get PDU carries all eight identifiers, so the device is queried in a single
            ' request.
            inputPDU = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
            inputPDU.VbList.Add(ResourceStrings.GetString(82401073))
            inputPDU.VbList.Add(ResourceStrings.GetString(82392063))
            inputPDU.VbList.Add(ResourceStrings.GetString(82391976))
            inputPDU.VbList.Add(ResourceStrings.GetString(82439209))
            inputPDU.VbList.Add(ResourceStrings.GetString(82436139))
            inputPDU.VbList.Add(ResourceStrings.GetString(82439184))
            inputPDU.VbList.Add(ResourceStrings.GetString(82436187))
            inputPDU.VbList.Add(ResourceStrings.GetString(82436163))

            ' Closing in Finally releases the UDP target even when Request throws.
            Try
                ' The response replaces whatever packet the version Select created.
                packet = target.Request(inputPDU, agent)
            Finally
                target.Close()
            End Try

            ' retoqSW is taken from resources and passed to both the second WriteXMLData call and
            ' SaveInventoryReport.
            retoqSW = ResourceStrings.GetString(82402837)

            ' The index argument selects a returned item. Indices 0 through 7 are used across
            ' these reads, matching the count of identifiers added above. Item 0 must contain at
            ' least one ';': for "A;B", modelo is "A" and Tamanho2 is "B". Without a ';', TR(1)
            ' throws.
            TR = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString().Split(";"c)
            modelo = TR(0)


            Dim Tamanho2 = TR(1)


            Dim serial = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim scan = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            swing = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' This value must be numeric text for CInt, otherwise an InvalidCastException is
            ' raised.
            uptime = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            ' Three resource strings are removed from the value before HexToString converts it.
            ' The same steps apply to the description at index 7.
            Dim mac_tmp = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim sysdescr = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Stays empty when the MAC value matches none of the cases, and that empty value is
            ' passed to SaveInventoryReport.
            Descricao_Mac = String.Empty

            macAddress = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' The comparison is an exact string match against five resource values, and the first
            ' match wins.
            Select Case macAddress
                Case ResourceStrings.GetString(82437027)
                    Descricao_Mac = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Descricao_Mac = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Descricao_Mac = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Descricao_Mac = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Descricao_Mac = ResourceStrings.GetString(82436943)
            End Select

            ' Every report line has the same shape: _deviceName, _deviceSerial, the collection
            ' time and swing, joined by one separator. A label string and the value follow.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & SI_Data & ResourceStrings.GetString(82438990) & swing & ResourceStrings.GetString(82381431) & uptime)

            ' The inner Catch handles every exception from the HTTP stage. The outer Catch is
            ' reached only if that handler itself throws, for example from GravaLogError.
            Try
                Try
                    ' All twelve requests use the same address, built from a prefix, the ip and a
                    ' suffix, and differ only in the second argument. All of them are made before
                    ' any value is parsed, so one failed request skips every counter, sensor and
                    ' toner line.
                    Dim dataCores = Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82404391)).ToString().Split(vbCrLf)
                    Dim dataBlack = Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82411171)).ToString().Split(vbCrLf)
                    Dim dataDuplex = Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82411120)).ToString().Split(vbCrLf)

                    Dim PB_Sensor_V = Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405831)).ToString().Split(vbCrLf)
                    Dim E_Sensor_T = Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405778)).ToString().Split(vbCrLf)
                    Dim S_Sensor_T = Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405742)).ToString().Split(vbCrLf)
                    Dim F_Sensor_T = Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405691)).ToString().Split(vbCrLf)

                    Dim Cyan_Toner = Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82406105)).ToString().Split(vbCrLf)
                    Dim Magenta_Toner = Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82406066)).ToString().Split(vbCrLf)
                    Dim Yellow_Toner = Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82406029)).ToString().Split(vbCrLf)
                    Dim Black_Toner = Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405988)).ToString().Split(vbCrLf)
                    Dim Waste_Toner = Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405899)).ToString().Split(vbCrLf)
                    Dim Transfer_Toner = Web_Request(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405951)).ToString().Split(vbCrLf)

                    ' Each response is split, and its second piece, index 1, is trimmed and
                    ' converted. A response with fewer than two pieces, or non-numeric text,
                    ' throws and lands in the inner Catch.
                    Contador_Paginas2 = CInt(dataCores(1).Trim())
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & SI_Data & ResourceStrings.GetString(82438990) & swing & ResourceStrings.GetString(82436922) & Contador_Paginas2)

                    Contador_Paginas = CInt(dataBlack(1).Trim())
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & SI_Data & ResourceStrings.GetString(82438990) & swing & ResourceStrings.GetString(82443870) & Contador_Paginas)

                    CounterPaperDup = CInt(dataDuplex(1).Trim())
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & SI_Data & ResourceStrings.GetString(82438990) & swing & ResourceStrings.GetString(82443894) & CounterPaperDup)

                    ' Only the Contador_Paginas and CounterPaperDup counters are added: 1200 and
                    ' 300 give 1500. Contador_Paginas2 is reported above but is not part of this
                    ' total.
                    Dim total_Paginas As Integer = Contador_Paginas + CounterPaperDup
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & SI_Data & ResourceStrings.GetString(82438990) & swing & ResourceStrings.GetString(82443833) & total_Paginas)

                    'Call info de página
                    WriteXMLData(ip, community, versao, Contador_Paginas, Contador_Paginas2, modelo, swing)

                    ' Sensors are read only after WriteXMLData returns; an exception there
                    ' skips them and the toner total.
                    Dim batatas = CInt(PB_Sensor_V(1).Trim())
                    ' Each sensor value gets its own report line, built in the same format as the
                    ' counters.
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & SI_Data & ResourceStrings.GetString(82438990) & swing & ResourceStrings.GetString(82437538) & batatas)

                    Dim cenoura = CInt(E_Sensor_T(1).Trim())
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & SI_Data & ResourceStrings.GetString(82438990) & swing & ResourceStrings.GetString(82437526) & cenoura)

                    Dim nabo = CInt(S_Sensor_T(1).Trim())
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & SI_Data & ResourceStrings.GetString(82438990) & swing & ResourceStrings.GetString(82437499) & nabo)

                    Dim couve = CInt(F_Sensor_T(1).Trim())
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & SI_Data & ResourceStrings.GetString(82438990) & swing & ResourceStrings.GetString(82406371) & couve)

                    ' The six toner values are summed into one figure: 20, 30, 40, 50, 10 and 5
                    ' give 155. A non-numeric value, or a sum above Integer.MaxValue, throws and
                    ' skips this line.
                    Dim total_Toners_Programa = CInt(Cyan_Toner(1).Trim()) + CInt(Magenta_Toner(1).Trim()) + CInt(Yellow_Toner(1).Trim()) + CInt(Black_Toner(1).Trim()) + CInt(Waste_Toner(1).Trim()) + CInt(Transfer_Toner(1).Trim())
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & SI_Data & ResourceStrings.GetString(82438990) & swing & ResourceStrings.GetString(82437485) & total_Toners_Programa)

                Catch ex As Exception
                    ' Each error block is written as a separator, a timestamped stage message, the
                    ' ip, the exception message and a closing separator. GravaLogError then writes
                    ' the block out.
                    _errorLog.Add(ResourceStrings.GetString(82438662))
                    _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82404860))
                    _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                    _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                    _errorLog.Add(ResourceStrings.GetString(82438662))
                    GravaLogError()
                End Try
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            'Call info de alertas
            Alertas = GetDeviceAlerts(ip, community, versao)

            'Call para info de eventos
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, versao, swing, _deviceName, _deviceSerial, uptime)

            ' This step runs even when the HTTP stage failed, because that failure was already
            ' caught. It then uses the SNMP-derived values alone.
            Try
                'chama a escrita XMLData
                WriteXMLData(ip, community, versao, retoqSW, modelo, swing, SI_Data)

                'CriaPastasEmissor
                SaveInventoryReport(_deviceName, _deviceSerial, SI_Data, retoqSW, modelo, swing, Tamanho2, serial, Descricao_Mac, sysdescr, mac_tmp, ip, scan, ModeloSW, SerialNumber)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' Only SNMP exceptions are logged here, in the same block format used above, and they
            ' reuse the stage message of the outer HTTP handler.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

#End Region

End Class
