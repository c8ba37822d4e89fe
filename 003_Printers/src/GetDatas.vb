' Polls one printer over SNMP with a single Get request for sixteen variables. It turns the
' replies into page-count report lines, four supply-level detail lines and records, an XML dump
' and an inventory report, and then collects the device's alerts and events. PollDevice44 reads
' the shared fields _deviceName, _deviceSerial and _dh, and appends to the shared lists
' _reportLines, _detailLines and _errorLog, clearing only _reportLines at the start. A failure in
' the supply parsing or in the XML and inventory step is logged, and the later steps still run. An
' SnmpException anywhere in the body is logged and ends the whole poll.
Partial Public Class GetData

#Region "Variables"

#End Region

#Region "Functions"

    ''' <summary>
    ''' Gets all data from the specified printer
    ''' </summary>
    Private Sub PollDevice44(ip As String, community As String, version As String, complete As Boolean)
        ' Declared as Object so the late-bound result.Pdu reads below work for whichever packet
        ' class the version selects; the packet created in the Select Case is replaced by the one
        ' target.Request returns.
        Dim result As Object = Nothing
        Dim request As SnmpSharpNet.Pdu

        Dim Serial As String, MacAdd As String
        Dim Date1 As String, Date1_1 As String, TotalPag As Integer, PagMono As Integer, PagColor As Integer
        Dim PagDobFace As Integer, PagDup As String, PagPeq As Integer, PagOutras As Integer
        Dim Status As String, Bandejas As String, Interlock As String, AlertsLen As String, Alerts As String
        Dim ConsumData As String, SupplyDesc As String

        Try

            Dim oct As New SnmpSharpNet.OctetString(community)

            ' The agent parameters carry the community string and, after the Select Case below,
            ' the SNMP version used for the request.
            Dim aparam As New SnmpSharpNet.AgentParameters(oct)

            ' These two values are fixed resource strings passed on to SaveInventoryReport. They
            ' are not read from the device.
            Dim printer_maxprintresolution As String = ResourceStrings.GetString(82439336)
            Dim printer_availablepapersize As String = ResourceStrings.GetString(82437233)

            ' Date1 and Date1_1 are two formats of the poll time; Date1 goes into the report,
            ' detail, XML and inventory output, while Date1_1 is used only for the supply-level
            ' records.
            Date1 = Format(Date.Now, ResourceStrings.GetString(82439080))
            Date1_1 = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Only the report list is cleared per poll, so _detailLines and _errorLog keep
            ' whatever earlier calls added.
            _reportLines.Clear()
            ' The version text is upper-cased and trimmed before matching, so letter case and
            ' surrounding spaces do not matter; if none of the three cases match, aparam keeps the
            ' version it was built with.
            Select Case version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    aparam.Version = SnmpSharpNet.SnmpVersion.Ver1
                    result = New SnmpSharpNet.SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    aparam.Version = SnmpSharpNet.SnmpVersion.Ver2
                    result = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    aparam.Version = SnmpSharpNet.SnmpVersion.Ver3
                    result = New SnmpSharpNet.SnmpV3Packet
            End Select

            Dim address As New SnmpSharpNet.IpAddress(ip)
            ' Targets UDP port 161 with a 2000 ms timeout and one retry.
            Dim target As New SnmpSharpNet.UdpTarget(CType(address, System.Net.IPAddress), 161, 2000, 1)

            'Declara PDU SNMP
            request = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            ' The reply variables are read below by index 0 to 15 in this same order, so adding,
            ' removing or reordering any entry here shifts every index read after the request.
            request.VbList.Add(ResourceStrings.GetString(82386066))
            request.VbList.Add(ResourceStrings.GetString(82390088))
            request.VbList.Add(ResourceStrings.GetString(82399042))
            request.VbList.Add(ResourceStrings.GetString(82439233))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436187))
            request.VbList.Add(ResourceStrings.GetString(82436163))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82439498))
            request.VbList.Add(ResourceStrings.GetString(82397360))
            request.VbList.Add(ResourceStrings.GetString(82397317))
            request.VbList.Add(ResourceStrings.GetString(82397270))
            request.VbList.Add(ResourceStrings.GetString(82397211))
            request.VbList.Add(ResourceStrings.GetString(82397619))
            request.VbList.Add(ResourceStrings.GetString(82397679))
            request.VbList.Add(ResourceStrings.GetString(82397575))

            Try
                result = target.Request(request, aparam)
            Finally
                ' Closing in Finally releases the UDP socket even when Request throws, before the
                ' exception reaches the outer handler.
                target.Close()
            End Try

            Status = String.Empty
            ' Index 7 is matched against five known strings; any other value leaves Status empty.
            Select Case result.Pdu.VbList(7).Value.ToString
                Case ResourceStrings.GetString(82437027)
                    Status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Status = ResourceStrings.GetString(82436943)
            End Select

            ' These values are kept as raw text and passed unchanged to the supply records, the
            ' XML writer and the inventory report.
            MacAdd = result.Pdu.VbList(0).Value.ToString
            Serial = result.Pdu.VbList(1).Value.ToString
            AlertsLen = result.Pdu.VbList(2).Value.ToString
            PagDup = result.Pdu.VbList(3).Value.ToString
            Alerts = result.Pdu.VbList(4).Value.ToString
            Interlock = result.Pdu.VbList(5).Value.ToString
            Bandejas = result.Pdu.VbList(6).Value.ToString

            ' CInt throws on a non-numeric reply, and the outer handler catches only
            ' SnmpException, so such an error leaves this method without logging.
            PagColor = CInt(result.Pdu.VbList(8).Value.ToString)
            PagMono = CInt(result.Pdu.VbList(9).Value.ToString)
            PagDobFace = CInt(result.Pdu.VbList(10).Value.ToString)
            PagPeq = CInt(result.Pdu.VbList(11).Value.ToString)

            ' Example: with 1000 and 200 at indexes 12 and 13 and 50 at index 14, TotalPag is 1200
            ' and TotalPages below is 1250.
            TotalPag = CInt(result.Pdu.VbList(12).Value.ToString) + CInt(result.Pdu.VbList(13).Value.ToString)
            PagOutras = CInt(result.Pdu.VbList(14).Value.ToString)

            ConsumData = result.Pdu.VbList(15).Value.ToString
            SupplyDesc = ResourceStrings.GetString(82391832)

            Dim TotalPages As Integer = TotalPag + PagOutras

            ' Each report line joins device name, device serial, Date1 and reply serial with the
            ' same separator string, then a per-counter label string and the counter value; the
            ' five lines differ only in label and value.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Date1 + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82436922) + PagColor.ToString)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Date1 + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82437538) + PagMono.ToString)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Date1 + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82437526) + PagDobFace.ToString)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Date1 + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82395262) + PagPeq.ToString)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Date1 + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82437485) + TotalPages.ToString)


            ' Any error in the four supply blocks, such as a marker missing from ConsumData, jumps
            ' to the Catch and skips the remaining supplies, while records already saved stay
            ' saved.
            Try
                'Capacidade Maxima
                Dim Capacidade As String = ResourceStrings.GetString(82391830)
                'Nivel Atual
                Dim Current As String = String.Empty
                'Percentagem de Disponibilidade
                Dim PercDisp As String = String.Empty
                'Tipo (Preto Cor Outros)
                Dim TipoConsum As String = _dh.Toner
                ' Finds the marker in ConsumData, takes 20 characters from it, keeps characters 15
                ' to 19, removes a resource string from them and parses the rest as hexadecimal.
                ' The value is divided by 100 and the Double result is converted to Integer with
                ' round-half-to-even. Example: hex 1F40 is 8000, giving 80, and 8050 gives 80.5,
                ' which also becomes 80. A missing marker makes IndexOf return -1, and Substring
                ' then throws.
                Dim PercToner As Integer = Convert.ToInt32(ConsumData.Substring(ConsumData.IndexOf(ResourceStrings.GetString(82392312)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100
                Dim TipoCor As String = _dh.Color_Black

                ' The detail line has eleven separated fields: name, device serial, Date1, reply
                ' serial, colour page count, capacity, availability, current level, supply type,
                ' level and colour; availability and current level are empty in all four blocks.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Date1 + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82438990) + PagColor.ToString + ResourceStrings.GetString(82438990) + Capacidade + ResourceStrings.GetString(82438990) + PercDisp + ResourceStrings.GetString(82438990) + Current + ResourceStrings.GetString(82438990) + TipoConsum + ResourceStrings.GetString(82438990) + PercToner.ToString + ResourceStrings.GetString(82438990) + TipoCor)

                ' The detail line is added before the record is stored. If SaveSupplyLevel
                ' fails, the detail line remains without a matching record.
                SaveSupplyLevel(_deviceName, _deviceSerial, Date1_1, MacAdd, SupplyDesc, Serial, TipoConsum, TipoCor, Capacidade, PagColor, PercDisp, PercToner)

                ' The same variables are reset for each supply, and the four blocks differ only in
                ' supply type, capacity string, colour and the marker searched in ConsumData.
                TipoConsum = _dh.Drum_Photoconductor
                Capacidade = ResourceStrings.GetString(82392307)
                PercDisp = String.Empty
                TipoCor = _dh.Color_Black
                Current = String.Empty
                PercToner = Convert.ToInt32(ConsumData.Substring(ConsumData.IndexOf(ResourceStrings.GetString(82392291)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Date1 + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82438990) + PagColor.ToString + ResourceStrings.GetString(82438990) + Capacidade + ResourceStrings.GetString(82438990) + PercDisp + ResourceStrings.GetString(82438990) + Current + ResourceStrings.GetString(82438990) + TipoConsum + ResourceStrings.GetString(82438990) + PercToner.ToString + ResourceStrings.GetString(82438990) + TipoCor)

                ' Every supply record receives the same MacAdd, Date1_1, SupplyDesc and colour
                ' page count.
                SaveSupplyLevel(_deviceName, _deviceSerial, Date1_1, MacAdd, SupplyDesc, Serial, TipoConsum, TipoCor, Capacidade, PagColor, PercDisp, PercToner)

                TipoConsum = _dh.Laser
                Capacidade = ResourceStrings.GetString(82392282)
                PercDisp = String.Empty
                ' Laser and fuser use the not-applicable colour rather than black.
                TipoCor = _dh.Color_Na
                Current = String.Empty
                PercToner = Convert.ToInt32(ConsumData.Substring(ConsumData.IndexOf(ResourceStrings.GetString(82392269)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Date1 + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82438990) + PagColor.ToString + ResourceStrings.GetString(82438990) + Capacidade + ResourceStrings.GetString(82438990) + PercDisp + ResourceStrings.GetString(82438990) + Current + ResourceStrings.GetString(82438990) + TipoConsum + ResourceStrings.GetString(82438990) + PercToner.ToString + ResourceStrings.GetString(82438990) + TipoCor)

                SaveSupplyLevel(_deviceName, _deviceSerial, Date1_1, MacAdd, SupplyDesc, Serial, TipoConsum, TipoCor, Capacidade, PagColor, PercDisp, PercToner)

                TipoConsum = _dh.Fuser
                Capacidade = ResourceStrings.GetString(82392260)
                PercDisp = String.Empty
                TipoCor = _dh.Color_Na
                Current = String.Empty
                PercToner = Convert.ToInt32(ConsumData.Substring(ConsumData.IndexOf(ResourceStrings.GetString(82392247)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Date1 + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82438990) + PagColor.ToString + ResourceStrings.GetString(82438990) + Capacidade + ResourceStrings.GetString(82438990) + PercDisp + ResourceStrings.GetString(82438990) + Current + ResourceStrings.GetString(82438990) + TipoConsum + ResourceStrings.GetString(82438990) + PercToner.ToString + ResourceStrings.GetString(82438990) + TipoCor)

                SaveSupplyLevel(_deviceName, _deviceSerial, Date1_1, MacAdd, SupplyDesc, Serial, TipoConsum, TipoCor, Capacidade, PagColor, PercDisp, PercToner)

            Catch ex As Exception
                ' Each handled failure writes a block to _errorLog: a separator, a timestamped
                ' message, the timestamped exception text and a closing separator, followed by a
                ' call to GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82398203))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Try
                ' The XML write and the inventory save share one Try, so if WriteXMLData throws,
                ' the inventory report is not saved for this poll.
                WriteXMLData(ip, community, version, SupplyDesc, MacAdd, Serial, Date1)

                ' The last two arguments are the fixed resource strings set at the top; all other
                ' values come from the reply or from the shared device fields.
                SaveInventoryReport(_deviceName, _deviceSerial, Date1, SupplyDesc, MacAdd, Serial, AlertsLen, Alerts, Status, Bandejas, Interlock, ip, PagDup, printer_maxprintresolution, printer_availablepapersize)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Both alert fetches run even when supply parsing or saving failed above, since those
            ' errors were already handled; Alertas comes from this class's GetDeviceAlerts, while
            ' Eventos also passes the reply serial, device identity and colour page count to
            ' _deviceEvents.
            Alertas = GetDeviceAlerts(ip, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, Serial, _deviceName, _deviceSerial, PagColor)

        Catch ex As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82395235))
            ' Unlike the other two handlers, this one also records the IP address of the polled
            ' device.
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ip)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try


    End Sub

#End Region


End Class
