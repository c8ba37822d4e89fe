' Polls one printer over SNMP, turns its counters into delimited report lines and passes the
' results on to consumable, XML and database writers. Each method clears the shared _reportLines
' and _detailLines, sends one Get request for six fixed identifiers, reads the answers by
' position, then reads more counters one at a time through QueryValueInt. Both then call
' QueryTonerLevels, write XML with WriteXMLData and store the record with SaveInventoryReport, in
' that order. SNMP failures and failures while writing are added to _errorLog and flushed by
' GravaLogError, and the method then returns normally.
Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Handles the model family with a single tracked consumable. It writes six counter lines,
    ''' including a net total, and queries one consumable.
    ''' </summary>
    Private Sub QueryPrinterBasic(ByVal host As String, ByVal community As String, ByVal version As String,
                   ByVal extended As Boolean)
        ' The outer handler catches only SnmpException. Any other exception type raised outside
        ' the inner Try propagates to the caller.
        Try
            '[EN] Konica Minolta new model
            '[PT] Konica Minolta novo modelo
            DeviceHomolog = String.Empty

            ' Req starts as an empty packet for the chosen version. It is then replaced by the
            ' object that Target.Request returns, and because it is declared As Object every later
            ' read goes through late binding.
            Dim Req As Object
            Dim pagina As String
            Dim data As String
            Dim Pdu As Pdu
            Dim status As String
            Dim ErrNumber As Integer
            Dim AgentParam As AgentParameters
            Dim deviceName As String
            Dim modelName As String
            Dim HR As Integer
            Dim scan As Integer
            Dim faxp As Integer

            ' The community string becomes the credential carried by AgentParameters, whichever
            ' version branch is taken below.
            Dim octets As New OctetString(community)

            AgentParam = New AgentParameters(octets)

            ' These two fixed resource values are passed unchanged to SaveInventoryReport.
            Dim totalcol As String = ResourceStrings.GetString(82439336)
            Dim totalpret As String = ResourceStrings.GetString(82439333)
            ' data and horario are both read from the clock at call time but use different format
            ' resources. data stamps every report line and the XML and database records, while
            ' horario goes only to QueryTonerLevels.
            data = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim horario As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Clearing the shared lists first means they hold only this device's lines after the
            ' call. A caller must therefore use them before polling the next device.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The version text is upper-cased and trimmed before comparison, so letter case and
            ' surrounding spaces do not matter. A value that matches none of the three cases
            ' leaves AgentParam at its default version.
            Select Case version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    ' Set SNMP version to 1 (0)
                    AgentParam.Version = SnmpVersion.Ver1
                    ' Construct the SNMP packet
                    Req = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    ' Set SNMP version to 2 (1)
                    AgentParam.Version = SnmpVersion.Ver2
                    ' Construct the SNMP packet
                    Req = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    ' Set SNMP version to 3
                    AgentParam.Version = SnmpVersion.Ver3
                    ' Construct the SNMP packet
                    Req = New SnmpV3Packet
            End Select

            ' Construct target
            Dim peer As New IpAddress(host)

            ' Construct a unicast target using proper
            ' SNMP version indicated on AgentParam.Version
            Dim Target As New UdpTarget(peer, 161, 2000, 1)

            ' The six identifiers are added in a fixed order, and the reply is read back by
            ' positions 0 through 5 in that same order. Inserting, removing or reordering an Add
            ' shifts every positional read below.
            Pdu = New Pdu(PduType.Get)

            Pdu.VbList.Add(ResourceStrings.GetString(82386066))
            Pdu.VbList.Add(ResourceStrings.GetString(82439233))
            Pdu.VbList.Add(ResourceStrings.GetString(82442456))
            Pdu.VbList.Add(ResourceStrings.GetString(82442432))
            Pdu.VbList.Add(ResourceStrings.GetString(82439498))
            Pdu.VbList.Add(ResourceStrings.GetString(82390088))

            ' Make SNMP request
            Try
                ' The target sends to UDP port 161 with a 2000 ms timeout and one retry. Closing
                ' it in Finally releases the target even when Request throws, and that exception
                ' still reaches the outer SnmpException handler.
                Req = Target.Request(Pdu, AgentParam)
            Finally
                Target.Close()
            End Try

            ' Each value is read by walking three members chosen by name at run time: a member of
            ' the reply, an indexed item at the given position, and a member of that item, then
            ' ToString. Position 0 gives deviceName, 1 hostName, 2 deviceLocation, 3 the status
            ' code and 5 pagina.
            deviceName = CallByName(CallByName(CallByName(Req, ResourceStrings.GetString(82414544), CallType.Get),
                                               ResourceStrings.GetString(82414538), CallType.Get, 0),
                                    ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' modelName comes from a fixed resource and not from the device, so every device
            ' handled here reports the same model text.
            modelName = ResourceStrings.GetString(82408263)
            Dim hostName As String = CallByName(CallByName(CallByName(Req, ResourceStrings.GetString(82414544), CallType.Get),
                                                           ResourceStrings.GetString(82414538), CallType.Get, 1),
                                                ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim deviceLocation As String = CallByName(CallByName(CallByName(Req, ResourceStrings.GetString(82414544), CallType.Get),
                                                                 ResourceStrings.GetString(82414538), CallType.Get, 2),
                                                      ResourceStrings.GetString(82414521), CallType.Get).ToString
            CallByName(CallByName(CallByName(Req, ResourceStrings.GetString(82414544), CallType.Get),
                                  ResourceStrings.GetString(82414538), CallType.Get, 4),
                       ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' status starts empty and stays empty when the reply at position 3 matches none of the
            ' five resource codes. An unlisted code is therefore saved as an empty status.
            status = String.Empty
            Select Case CallByName(CallByName(CallByName(Req, ResourceStrings.GetString(82414544), CallType.Get),
                                              ResourceStrings.GetString(82414538), CallType.Get, 3),
                                   ResourceStrings.GetString(82414521), CallType.Get).ToString
                Case ResourceStrings.GetString(82437027)
                    status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    status = ResourceStrings.GetString(82436943)
            End Select

            ' pagina is put verbatim into every report line and passed to all three writers, so
            ' whatever text the device returns at position 5 appears there unchanged.
            pagina = CallByName(CallByName(CallByName(Req, ResourceStrings.GetString(82414544), CallType.Get),
                                           ResourceStrings.GetString(82414538), CallType.Get, 5),
                                ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' These three stay empty in this method and are passed to SaveInventoryReport as empty
            ' strings.
            Dim statustext As String = String.Empty
            Dim notes As String = String.Empty
            Dim serial As String = String.Empty

            ErrNumber = 0

            ' Each QueryValueInt call uses the same host, community and version as the Get above.
            ' The fax figure is the sum of two separate counters.
            HR = QueryValueInt(host, community, version, ResourceStrings.GetString(82408471))
            scan = QueryValueInt(host, community, version, ResourceStrings.GetString(82409131))
            Dim other As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82409325))
            faxp = QueryValueInt(host, community, version, ResourceStrings.GetString(82408933)) + QueryValueInt(host, community, version, ResourceStrings.GetString(82409375))
            ' The totals are derived as ErrNumber = HR + scan and netTotal = ErrNumber - faxp. For
            ' example, HR 1200, scan 300 and fax counters 40 and 10 give ErrNumber 1500 and
            ' netTotal 1450.
            ErrNumber = HR + scan
            Dim netTotal As Integer = ErrNumber - faxp

            'Adiciona os dados no Array 
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + pagina +
                   ResourceStrings.GetString(82436922) + CStr(ErrNumber))
            ' Each line joins the fields _deviceName and _deviceSerial with data and pagina, using
            ' the same separator resource, then adds a per-counter label and the number. The six
            ' lines come in the order total, HR, scan, fax, net, other.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + pagina +
                   ResourceStrings.GetString(82437526) + CStr(HR))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + pagina +
                   ResourceStrings.GetString(82437538) + CStr(scan))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + pagina +
                   ResourceStrings.GetString(82380239) + CStr(faxp))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + pagina +
                   ResourceStrings.GetString(82379870) + CStr(netTotal))
            ' After this last counter line, QueryTonerLevels receives ErrNumber for both of its
            ' count arguments, together with one trio of resource keys, so only one consumable is
            ' queried on this path.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + pagina +
                   ResourceStrings.GetString(82437485) + CStr(other))

            'vai para os itens de consumíveis
            QueryTonerLevels(host, community, version, horario, ErrNumber, ErrNumber,
                             ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309),
                             _dh.Toner, _dh.Color_Black, deviceName, modelName, _deviceSerial, pagina)

            ' XML is written before the database. If WriteXMLData throws, SaveInventoryReport is skipped
            ' for this device. Any exception type is caught here, logged and flushed, and the
            ' method then returns normally.
            Try
                ' WriteXMLData gets the model, device name, page text and date read above.
                ' SaveInventoryReport also gets the two fixed totals, the host address, and the
                ' hostName and location read from the device.
                WriteXMLData(host, community, version, modelName, deviceName, pagina, data)

                SaveInventoryReport(_deviceName, _deviceSerial, data, modelName, deviceName, pagina, serial, deviceLocation,
                              status, statustext, notes, host, hostName, totalcol, totalpret)

            Catch ex0 As Exception

                ' The failure entry is framed by two separator lines, with a timestamped fixed
                ' message and a timestamped exception message between them. GravaLogError is
                ' called only after the whole entry has been added.
                _errorLog.Add(ResourceStrings.GetString(82438662))

                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) +
                       ResourceStrings.GetString(82439651))

                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) +
                       ResourceStrings.GetString(82413964) +
                       ex0.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

        Catch ex As SnmpException

            ' The SNMP failure entry puts the host on its own timestamped line before the
            ' exception message, so the failing device can be identified. On this path no XML or
            ' database record is written for the device.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) +
                   ResourceStrings.GetString(82392920))

            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) +
                   ResourceStrings.GetString(82413964) +
                   host)

            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) +
                   ResourceStrings.GetString(82413964) +
                   ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()
        End Try
    End Sub
    ''' <summary>
    ''' Handles the model family with several tracked consumables. It writes five counter lines,
    ''' with no net total, and queries eight consumables, each with its own trio of resource keys.
    ''' </summary>
    Private Sub QueryPrinterFull(ByVal host As String, ByVal community As String, ByVal version As String,
                   ByVal extended As Boolean)
        Try
            '[EN] Konica Minolta Old model
            '[PT] Modelo antigo Konica Minolta
            DeviceHomolog = ResourceStrings.GetString(82437252)

            Dim ErrNumber As Integer
            Dim pagina As String
            Dim Req As Object
            Dim deviceName As String, modelName As String, horario As String, data As String
            Dim Pdu As Pdu
            Dim status As String
            Dim AgentParam As AgentParameters
            Dim contpb As Integer, contcr As Integer
            ' The setup matches QueryPrinterBasic: the community credential, the two fixed totals,
            ' the two timestamps and the cleared shared lists, all before any request is sent.
            Dim octets As New OctetString(community)
            AgentParam = New AgentParameters(octets)

            Dim totalcol As String = ResourceStrings.GetString(82439336)
            Dim totalpret As String = ResourceStrings.GetString(82439333)
            data = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            horario = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            _detailLines.Clear()

            ' Version selection, the target settings and the six-identifier Get mirror
            ' QueryPrinterBasic, so each position read below means the same thing in both methods.
            Select Case version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    ' Set SNMP version to 1 (0)
                    AgentParam.Version = SnmpVersion.Ver1
                    ' Construct the SNMP packet
                    Req = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    ' Set SNMP version to 2 (1)
                    AgentParam.Version = SnmpVersion.Ver2
                    ' Construct the SNMP packet
                    Req = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    ' Set SNMP version to 3
                    AgentParam.Version = SnmpVersion.Ver3
                    ' Construct the SNMP packet
                    Req = New SnmpV3Packet
            End Select

            ' Construct target

            Dim peer As New IpAddress(host)

            ' Construct a unicast target using proper
            ' SNMP version indicated on AgentParam.Version
            Dim Target As New UdpTarget(peer, 161, 2000, 1)

            Pdu = New Pdu(PduType.Get)

            Pdu.VbList.Add(ResourceStrings.GetString(82386066))
            Pdu.VbList.Add(ResourceStrings.GetString(82439233))
            Pdu.VbList.Add(ResourceStrings.GetString(82442456))
            Pdu.VbList.Add(ResourceStrings.GetString(82442432))
            Pdu.VbList.Add(ResourceStrings.GetString(82439498))
            Pdu.VbList.Add(ResourceStrings.GetString(82390088))

            ' Make SNMP request
            Try
                ' As in QueryPrinterBasic, the target is closed whether or not Request succeeds,
                ' and an SnmpException from Request skips straight to the outer handler.
                Req = Target.Request(Pdu, AgentParam)
            Finally
                Target.Close()
            End Try

            deviceName = CallByName(CallByName(CallByName(Req, ResourceStrings.GetString(82414544), CallType.Get),
                                               ResourceStrings.GetString(82414538), CallType.Get, 0),
                                    ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' modelName is again a fixed resource, so both paths produce the same model text.
            modelName = ResourceStrings.GetString(82408263)
            Dim hostName As String = CallByName(CallByName(CallByName(Req, ResourceStrings.GetString(82414544), CallType.Get),
                                                           ResourceStrings.GetString(82414538), CallType.Get, 1),
                                                ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim deviceLocation As String = CallByName(CallByName(CallByName(Req, ResourceStrings.GetString(82414544), CallType.Get),
                                                                 ResourceStrings.GetString(82414538), CallType.Get, 2),
                                                      ResourceStrings.GetString(82414521), CallType.Get).ToString
            CallByName(CallByName(CallByName(Req, ResourceStrings.GetString(82414544), CallType.Get),
                                  ResourceStrings.GetString(82414538), CallType.Get, 4),
                       ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' The status mapping is the same five-way mapping as in QueryPrinterBasic, and status
            ' stays empty when no code matches.
            status = String.Empty
            Select Case CallByName(CallByName(CallByName(Req, ResourceStrings.GetString(82414544), CallType.Get),
                                              ResourceStrings.GetString(82414538), CallType.Get, 3),
                                   ResourceStrings.GetString(82414521), CallType.Get).ToString
                Case ResourceStrings.GetString(82437027)
                    status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    status = ResourceStrings.GetString(82436943)
            End Select

            pagina = CallByName(CallByName(CallByName(Req, ResourceStrings.GetString(82414544), CallType.Get),
                                           ResourceStrings.GetString(82414538), CallType.Get, 5),
                                ResourceStrings.GetString(82414521), CallType.Get).ToString

            Dim statustext As String = String.Empty
            Dim notes As String = String.Empty
            Dim serial As String = String.Empty

            ' ErrNumber is first parsed from position 4 with CInt, which throws a non-SNMP
            ' exception that propagates to the caller if the text is not numeric. The value is
            ' then replaced by contpb + contcr, and only that sum reaches the report and
            ' QueryTonerLevels.
            ErrNumber = CInt(CallByName(CallByName(CallByName(Req, ResourceStrings.GetString(82414544), CallType.Get),
                                                   ResourceStrings.GetString(82414538), CallType.Get, 4),
                                        ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' The same five resource keys are read as in QueryPrinterBasic. Here the first two go
            ' into contpb and contcr and the third into hr, which is written under the label
            ' QueryPrinterBasic uses for its third value.
            contpb = QueryValueInt(host, community, version, ResourceStrings.GetString(82408471))
            contcr = QueryValueInt(host, community, version, ResourceStrings.GetString(82409131))
            Dim hr As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82409325))
            Dim Faxp As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82408933)) +
                                  QueryValueInt(host, community, version, ResourceStrings.GetString(82409375))
            ' For example, contpb 800 and contcr 450 give ErrNumber 1250. On this path the fax
            ' figure is reported but never subtracted.
            ErrNumber = contpb + contcr

            'Adiciona os dados no Array 
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + pagina +
                   ResourceStrings.GetString(82436922) + CStr(ErrNumber))
            ' The five lines follow the same layout and labels as in QueryPrinterBasic, in the
            ' order total, contpb, contcr, fax, hr.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + pagina +
                   ResourceStrings.GetString(82437526) + CStr(contpb))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + pagina +
                   ResourceStrings.GetString(82437538) + CStr(contcr))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + pagina +
                   ResourceStrings.GetString(82380239) + CStr(Faxp))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + data + ResourceStrings.GetString(82438990) + pagina +
                   ResourceStrings.GetString(82437485) + CStr(hr))

            'vai para os itens de consumíveis
            QueryTonerLevels(host, community, version, horario, ErrNumber, ErrNumber,
                             ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309),
                             _dh.Toner, _dh.Color_Black, deviceName, modelName, _deviceSerial, pagina)
            ' Each further call repeats the same device data and totals, with a different trio of
            ' resource keys and a different consumable type. The first three of the eight calls
            ' use Color_Black and the last five use Color_Na. Three of the types are converted
            ' with CStr before they are passed.
            QueryTonerLevels(host, community, version, horario, ErrNumber, ErrNumber,
                             ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715),
                             _dh.Drum_Photoconductor, _dh.Color_Black, deviceName, modelName, _deviceSerial, pagina)
            QueryTonerLevels(host, community, version, horario, ErrNumber, ErrNumber,
                             ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894),
                             _dh.Developer, _dh.Color_Black, deviceName, modelName, _deviceSerial, pagina)
            QueryTonerLevels(host, community, version, horario, ErrNumber, ErrNumber,
                             ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236),
                             _dh.Fuser, _dh.Color_Na, deviceName, modelName, _deviceSerial, pagina)
            QueryTonerLevels(host, community, version, horario, ErrNumber, ErrNumber,
                             ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088),
                             CStr(_dh.Konica_Imaging_Unit), _dh.Color_Na, deviceName, modelName, _deviceSerial, pagina)
            QueryTonerLevels(host, community, version, horario, ErrNumber, ErrNumber,
                             ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468),
                             _dh.Transfer_Roller, _dh.Color_Na, deviceName, modelName, _deviceSerial, pagina)
            QueryTonerLevels(host, community, version, horario, ErrNumber, ErrNumber,
                             ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320),
                             CStr(_dh.Konica_Ozone_Filter), _dh.Color_Na, deviceName, modelName, _deviceSerial, pagina)
            QueryTonerLevels(host, community, version, horario, ErrNumber, ErrNumber,
                             ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700),
                             CStr(_dh.Konica_Toner_Filter), _dh.Color_Na, deviceName, modelName, _deviceSerial, pagina)
            Try
                ' The order is the same as in QueryPrinterBasic: if WriteXMLData throws,
                ' SaveInventoryReport is skipped and the exception is logged instead.
                WriteXMLData(host, community, version, modelName, deviceName, pagina, data)

                SaveInventoryReport(_deviceName, _deviceSerial, data, modelName, deviceName, pagina, serial, deviceLocation,
                              status, statustext, notes, host, hostName, totalcol, totalpret)

            Catch ex0 As Exception
                ' The entry is framed by separator lines and holds a fixed timestamped message and
                ' the exception text. It is written by GravaLogError, and the method then returns
                ' normally.
                _errorLog.Add(ResourceStrings.GetString(82438662))

                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) +
                       ResourceStrings.GetString(82439651))

                _errorLog.Add(
                    Format(DateTime.Now, ResourceStrings.GetString(82439080)) +
                    ResourceStrings.GetString(82413964) + ex0.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' This entry has the same four-part layout as the SNMP entry in QueryPrinterBasic,
            ' with the host on its own timestamped line, and it is flushed the same way.
            _errorLog.Add(ResourceStrings.GetString(82438662))

            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) +
                   ResourceStrings.GetString(82392920))

            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) +
                   ResourceStrings.GetString(82413964) + host)
            _errorLog.Add(
                Format(DateTime.Now, ResourceStrings.GetString(82439080)) +
                ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()
        End Try
    End Sub

End Class
