Imports System.Net
Imports TorneRo.Resources.Library

Partial Public Class GetData

    Private Sub QueryPrinter17(ByVal ip As String, ByVal comunidade As String, ByVal ver As String, ByVal writeFile As Boolean)
        _logger.TraceLog(ResourceStrings.GetString(82314580) & ip, ResourceStrings.GetString(82358185))

        Dim PrinterNameLong, str_Date As String
        Dim packet As Object
        Dim xmldoc As System.Xml.XmlDocument
        Dim pdurequests As SnmpSharpNet.Pdu
        Dim StatoStampante As String
        Dim iBlackPercent, iBlackOriginal, iBlackIncrement As Integer
        Dim iColourPercent, iColourOriginal, iColourIncrement As Integer
        Dim livello_nero_Percentuale As Integer
        Dim pagineStampateNero As Integer
        Dim livello_colore_Porcentuale As Integer
        Dim Paperjam As Integer
        Dim paramentersforthedevice As SnmpSharpNet.AgentParameters
        Dim PrinterId, PrinterName, SerialNumber, statoDispositivo, PrinterNameShort As String
        Dim filexml As String
        Dim pgid, pg_type, str_time As String
        Dim oWC As System.Net.WebClient
        Dim paginaWeb As String
        Dim Tgt As SnmpSharpNet.UdpTarget

        Try
            paramentersforthedevice = New SnmpSharpNet.AgentParameters(New SnmpSharpNet.OctetString(comunidade))

            pgid = ResourceStrings.GetString(82443000)
            pg_type = ResourceStrings.GetString(82439333)
            str_Date = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            str_time = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            Select Case ver.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    paramentersforthedevice.Version = SnmpSharpNet.SnmpVersion.Ver1
                    packet = New SnmpSharpNet.SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    paramentersforthedevice.Version = SnmpSharpNet.SnmpVersion.Ver2
                    packet = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    paramentersforthedevice.Version = SnmpSharpNet.SnmpVersion.Ver3
                    packet = New SnmpSharpNet.SnmpV3Packet
            End Select

            Tgt = New SnmpSharpNet.UdpTarget(CType(New SnmpSharpNet.IpAddress(ip), System.Net.IPAddress), 161, 2000, 1)

            pdurequests = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
            pdurequests.VbList.Add(ResourceStrings.GetString(82412720))
            pdurequests.VbList.Add(ResourceStrings.GetString(82391976))
            pdurequests.VbList.Add(ResourceStrings.GetString(82439209))
            pdurequests.VbList.Add(ResourceStrings.GetString(82436139))
            pdurequests.VbList.Add(ResourceStrings.GetString(82368311))
            pdurequests.VbList.Add(ResourceStrings.GetString(82371372))
            pdurequests.VbList.Add(ResourceStrings.GetString(82314850))

            Try
                packet = Tgt.Request(pdurequests, paramentersforthedevice)
            Finally
                Tgt.Close()
            End Try
            PrinterId = CStr(packet.Pdu.VbList(0).Value.ToString)
            PrinterName = ResourceStrings.GetString(82433432)
            SerialNumber = CStr(packet.Pdu.VbList(1).Value.ToString)
            statoDispositivo = CStr(packet.Pdu.VbList(2).Value.ToString)
            PrinterNameLong = HexToString(packet.Pdu.VbList(4).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            PrinterNameShort = HexToString(packet.Pdu.VbList(5).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            _logger.TraceLog(ResourceStrings.GetString(82314580) & ip, PrinterId)
            _logger.TraceLog(ResourceStrings.GetString(82314580) & ip, PrinterName)
            _logger.TraceLog(ResourceStrings.GetString(82314580) & ip, SerialNumber)
            _logger.TraceLog(ResourceStrings.GetString(82314580) & ip, statoDispositivo)
            _logger.TraceLog(ResourceStrings.GetString(82314580) & ip, PrinterNameLong)
            _logger.TraceLog(ResourceStrings.GetString(82314580) & ip, PrinterNameShort)

            StatoStampante = String.Empty

            Select Case packet.Pdu.VbList(3).Value.ToString
                Case ResourceStrings.GetString(82437027)
                    StatoStampante = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    StatoStampante = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    StatoStampante = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    StatoStampante = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    StatoStampante = ResourceStrings.GetString(82436943)
            End Select

            _logger.TraceLog(ResourceStrings.GetString(82314580) & ip, StatoStampante)

            Try
                iBlackPercent = 0
                iBlackOriginal = 0
                iBlackIncrement = 0
                iColourPercent = 0
                iColourOriginal = 0
                iColourIncrement = 0
                pagineStampateNero = 0
                livello_colore_Porcentuale = 0
                Paperjam = 0

                Try
                    Paperjam = CInt(packet.Pdu.VbList(6).Value.ToString)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_Date & ResourceStrings.GetString(82438990) & PrinterNameLong & ResourceStrings.GetString(82381431) & CStr(Paperjam))
                Catch
                End Try

                Dim certCallback As System.Net.Security.RemoteCertificateValidationCallback = Function(sender, certificate, chain, sslPolicyErrors)
                                                                              Dim request As HttpWebRequest = TryCast(sender, HttpWebRequest)
                                                                              If request IsNot Nothing AndAlso request.RequestUri IsNot Nothing AndAlso String.Equals(request.RequestUri.Host, ip, StringComparison.OrdinalIgnoreCase) Then
                                                                                  Return True
                                                                              End If
                                                                              Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
                                                                          End Function

                oWC = New DeviceWebClient(certCallback)
                paginaWeb = oWC.DownloadString(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82370850))
                oWC.Dispose()

                If (System.IO.Directory.Exists(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82395651)).Equals(False)) Then
                    System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82395651))
                End If

                filexml = My.Application.Info.DirectoryPath + ResourceStrings.GetString(82396135) + ip + ResourceStrings.GetString(82402613) + Format(DateTime.Now, ResourceStrings.GetString(82374233)) + ResourceStrings.GetString(82414409)

                Try
                System.IO.File.WriteAllText(filexml, paginaWeb.Replace(ResourceStrings.GetString(82374220), String.Empty).Replace(ResourceStrings.GetString(82370823), String.Empty))

                xmldoc = New System.Xml.XmlDocument
                xmldoc.XmlResolver = Nothing
                xmldoc.Load(filexml)

                'nero
                iBlackPercent = CInt(xmldoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                iBlackOriginal = CInt(xmldoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                iBlackIncrement = CInt(xmldoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)
                livello_nero_Percentuale = CInt(xmldoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371193)).ChildNodes(0).InnerText)

                If _deviceName.ToUpper.Equals(ResourceStrings.GetString(82382441)) And (iBlackPercent < livello_nero_Percentuale) Then
                    iBlackPercent = livello_nero_Percentuale
                End If

                If _deviceName.ToUpper.Equals(ResourceStrings.GetString(82388431)) And (iBlackPercent < livello_nero_Percentuale) Then
                    iBlackPercent = livello_nero_Percentuale
                End If

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_Date & ResourceStrings.GetString(82438990) & PrinterNameLong & ResourceStrings.GetString(82436922) & CStr(iBlackPercent))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_Date & ResourceStrings.GetString(82438990) & PrinterNameLong & ResourceStrings.GetString(82443894) & CStr(iBlackOriginal))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_Date & ResourceStrings.GetString(82438990) & PrinterNameLong & ResourceStrings.GetString(82443870) & CStr(iBlackIncrement))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_Date & ResourceStrings.GetString(82438990) & PrinterNameLong & ResourceStrings.GetString(82443833) & CStr(iBlackIncrement + iBlackOriginal))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_Date & ResourceStrings.GetString(82438990) & PrinterNameLong & ResourceStrings.GetString(82371168) & CStr(livello_nero_Percentuale))

                'colore
                iColourPercent = CInt(xmldoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                iColourOriginal = CInt(xmldoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                iColourIncrement = CInt(xmldoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_Date & ResourceStrings.GetString(82438990) & PrinterNameLong & ResourceStrings.GetString(82437526) & CStr(iColourPercent))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_Date & ResourceStrings.GetString(82438990) & PrinterNameLong & ResourceStrings.GetString(82407848) & CStr(iColourOriginal))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_Date & ResourceStrings.GetString(82438990) & PrinterNameLong & ResourceStrings.GetString(82407824) & CStr(iColourIncrement))

                pagineStampateNero = CInt(xmldoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371112)).SelectSingleNode(ResourceStrings.GetString(82371095)).InnerText)
                livello_colore_Porcentuale = CInt(xmldoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371580)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_Date & ResourceStrings.GetString(82438990) & PrinterNameLong & ResourceStrings.GetString(82437499) & CStr(livello_colore_Porcentuale))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & str_Date & ResourceStrings.GetString(82438990) & PrinterNameLong & ResourceStrings.GetString(82437485) & CStr(pagineStampateNero))

                Finally
                    System.IO.File.Delete(filexml)
                End Try

                HP_Ink_OfficeJet_MCYK_XML(ip, str_time, PrinterId, PrinterNameLong, iBlackPercent, iBlackIncrement)

                If writeFile Then
                    WriteXMLData(ip, comunidade, ver, PrinterName, PrinterId, PrinterNameLong, str_Date)
                End If

                SaveInventoryReport(_deviceName, _deviceSerial, str_Date, PrinterName, PrinterId, PrinterNameLong, PrinterNameShort, statoDispositivo, StatoStampante, String.Empty, String.Empty, ip, SerialNumber, pgid, pg_type)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82314580) & ip, ResourceStrings.GetString(82371497) & ex.Message)
            End Try
        Catch etc As SnmpSharpNet.SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82314580) & ip, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82314580) & ip, etc.Message)
        End Try
    End Sub

End Class
