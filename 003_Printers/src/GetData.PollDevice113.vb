' Polls one network device over SNMP and HTTP and records the results in the report, detail and
' error state of the partial GetData class. PollDevice113 sends a single SNMP Get for nine values
' and reads each answer by its position in the reply. It converts some of those answers and adds
' one summary line to _reportLines. It then fetches six more values over HTTP, adds a detail line
' and saves a supply record, and after that gathers alerts and events and writes the XML and the
' inventory record. The HTTP stage and the XML/inventory stage each catch their own failures, log
' them and let the method go on, while an SnmpException logs and ends the poll.
Imports SnmpSharpNet
Partial Public Class GetData

#Region "VARIÁVEIS"
#End Region

#Region "NOVOS MÉTODOS SUBMETIDOS A REVISÂO"
    ''' <summary>
    ''' The version argument is upper-cased and trimmed before it is matched. The community is
    ''' wrapped once into AgentParameters for the Get, but the alert and event lookups receive it as
    ''' a plain string.
    ''' </summary>
    Private Sub PollDevice113(ByVal ipAddress As String, community As String, version As String, saveXML As Boolean)
        Try
            Dim retorno As Object
            Dim requestPdu As Pdu
            Dim portaEtiquetada As String
            Dim enderecoMAC As String
            Dim codigoPorta As String
            Dim agent As AgentParameters

            Dim com As New OctetString(community)
            agent = New AgentParameters(com)

            ' Both revision values come from resources rather than from the device, and they are
            ' only passed on to SaveInventoryReport.
            Dim downloadSoftwareRev As String = ResourceStrings.GetString(82439336)
            Dim deviceSoftwareRev As String = ResourceStrings.GetString(82439333)
            ' Both timestamps are taken once, so every report and detail line from this poll
            ' carries the same moment, while each error line formats its own fresh DateTime.Now.
            Dim timeStamp As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim timeStampFull As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Clearing first means the lists hold only this device's lines afterwards, and they
            ' stay empty if the SNMP stage throws.
            _reportLines.Clear()
            _detailLines.Clear()

            Select Case version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agent.Version = SnmpVersion.Ver1
                    retorno = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agent.Version = SnmpVersion.Ver2
                    retorno = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agent.Version = SnmpVersion.Ver3
                    retorno = New SnmpV3Packet
            End Select

            ' The target is port 161 with a 2000 ms timeout and one retry.
            Dim target As New UdpTarget(CType(New IpAddress(ipAddress), System.Net.IPAddress), 161, 2000, 1)

            ' The order of the nine adds fixes the indexes read below: the first OID is answered
            ' at position 0 and the ninth at position 8.
            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82390088))
            requestPdu.VbList.Add(ResourceStrings.GetString(82370789))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436187))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436163))
            requestPdu.VbList.Add(ResourceStrings.GetString(82370678))

            ' Make SNMP request
            Try
                ' The Close in Finally releases the UDP socket even when Request throws, and an
                ' SnmpException then goes on to the outer Catch.
                retorno = target.Request(requestPdu, agent)
            Finally
                target.Close()
            End Try

            ' Each read walks the reply through three members, the middle one indexed by position,
            ' and takes the text of the last one. Position 0 gives the full host type.
            Dim TipoHost As String = CallByName(CallByName(CallByName(retorno, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' Only the first space-separated word is used later, as parts(0). For "AB 12 X" that
            ' word is "AB".
            Dim parts() As String = TipoHost.Split(CChar(" "))
            Dim printerName As String = CallByName(CallByName(CallByName(retorno, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim tonerBlack As String = CallByName(CallByName(CallByName(retorno, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString

            portaEtiquetada = String.Empty
            codigoPorta = CallByName(CallByName(CallByName(retorno, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' A code that matches none of the five cases leaves portaEtiquetada as the empty
            ' string set just above.
            Select Case codigoPorta
                Case ResourceStrings.GetString(82437027)
                    portaEtiquetada = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    portaEtiquetada = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    portaEtiquetada = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    portaEtiquetada = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    portaEtiquetada = ResourceStrings.GetString(82436943)
            End Select

            enderecoMAC = CallByName(CallByName(CallByName(retorno, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Five resource-defined substrings are removed before HexToString runs. The same
            ' cleanup is applied to positions 5, 7 and 6, so Status follows the eighth OID in the
            ' request and coverStatus the seventh.
            Dim trayStatus As String = HexToString(CallByName(CallByName(CallByName(retorno, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Status As String = HexToString(CallByName(CallByName(CallByName(retorno, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim coverStatus As String = HexToString(CallByName(CallByName(CallByName(retorno, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Position 8 must parse as an integer. Otherwise CInt throws InvalidCastException,
            ' which is not an SnmpException and so leaves this method.
            Dim Supplie As Integer = CInt(CallByName(CallByName(CallByName(retorno, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' The summary line is name, serial, time and MAC joined by one separator, with a
            ' different separator before the supply value.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & enderecoMAC & ResourceStrings.GetString(82436922) & Supplie)

            ' Vamos pegar alguns dados os quais julgamos desnecessário gravar em XML para nossos webservices
            Try
                ' All six requests go to the same address built from ipAddress and differ only in
                ' the second argument. Each reply is split on carriage returns and only element 1
                ' is used, so a reply with fewer than two segments throws and lands in the Catch
                ' below.
                Dim printerName_2() As String = CallByName(Web_Request(ResourceStrings.GetString(82381403) & ipAddress & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82371891)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr)
                Dim Contadores() As String = CallByName(Web_Request(ResourceStrings.GetString(82381403) & ipAddress & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82373894)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr)
                Dim Impresso() As String = CallByName(Web_Request(ResourceStrings.GetString(82381403) & ipAddress & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82372336)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr)
                Dim Borda() As String = CallByName(Web_Request(ResourceStrings.GetString(82381403) & ipAddress & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82372291)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr)
                Dim TonerNivel() As String = CallByName(Web_Request(ResourceStrings.GetString(82381403) & ipAddress & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82373981)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr)
                Dim Outros() As String = CallByName(Web_Request(ResourceStrings.GetString(82381403) & ipAddress & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82374046)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr)

                ' Added before SaveSupplyLevel, so the detail line stays even when SaveSupplyLevel fails.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & enderecoMAC & ResourceStrings.GetString(82438990) & Supplie & ResourceStrings.GetString(82438990) & printerName_2(1) & ResourceStrings.GetString(82438990) & Contadores(1) & ResourceStrings.GetString(82438990) & Impresso(1) & ResourceStrings.GetString(82438990) & _dh.Toner & ResourceStrings.GetString(82438990) & TonerNivel(1) & ResourceStrings.GetString(82438990) & _dh.Color_Black)
                ' CInt(TonerNivel(1)) must parse too. If it fails, the Catch still runs, but the
                ' detail line added above remains.
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStampFull, TipoHost, ResourceStrings.GetString(82433432), enderecoMAC, _dh.Toner, _dh.Color_Black, printerName_2(1), Supplie, Contadores(1), CInt(TonerNivel(1)))
            Catch exx As Exception
                ' Falha ao gravar DB
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' The block between the two separator lines names this HTTP/supply stage and then
                ' gives the exception text.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82375188))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exx.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError is called after each complete block is in _errorLog.
                GravaLogError()
            End Try

            ' Alerts and events are collected whether or not the HTTP stage succeeded.
            Alertas = GetDeviceAlerts(ipAddress, community, version)
            ' Besides the SNMP connection details, the event lookup receives the MAC, name, serial
            ' and supply value read in this poll.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, version, enderecoMAC, _deviceName, _deviceSerial, Supplie)
            Try
                ' WriteXMLData and SaveInventoryReport share one Try, so a failure writing XML also
                ' skips saving the equipment record.
                WriteXMLData(ipAddress, community, version, parts(0), TipoHost, enderecoMAC, timeStamp)

                ' Both the first word of the host type and the full host type are passed. The
                ' trayStatus, Status and coverStatus values passed here are the converted forms
                ' from above.
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, parts(0), TipoHost, enderecoMAC, trayStatus, tonerBlack, portaEtiquetada, Status, coverStatus, ipAddress, printerName, downloadSoftwareRev, deviceSoftwareRev)
            Catch ex As Exception
                ' Falha ao gravar DB
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' This resource message differs from the one in the HTTP stage, which tells the
                ' two failure blocks apart.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch e As SnmpException
            ' SNMP agent reported an error with the request
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' Only SNMP errors are caught here, and this block also records the polled ipAddress
            ' before the message.
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82375613))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & e.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' After an SnmpException nothing else runs, so no report, detail, alert, event, XML or
            ' inventory data is produced for this device.
            GravaLogError()
        End Try
    End Sub
#End Region

End Class
