Partial Public Class GetData

#Region "Atributos"


#End Region

#Region "SNMP Print"

#Region "Device Info - Chamada Periodica"

    Private Sub PollDevice115(
    ByVal DeviceIP As String,
    ByVal SnmpCommunity As String,
    ByVal SnmpVersion As String,
    ByVal IsHP As Boolean)
        Try
            Dim octClient As New SnmpSharpNet.OctetString(SnmpCommunity)
            Dim param As New SnmpSharpNet.AgentParameters(octClient)
            Dim OID_Price As String = ResourceStrings.GetString(82443000)
            Dim OID_Serial As String = ResourceStrings.GetString(82437233)

            Dim ExecutionDate As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim ExecutionDateAbrev As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim packet As Object = Nothing

            _reportLines.Clear()
            _detailLines.Clear()

            '########### DEFINA A VERSÂO DO SNMP QUE TIVER NO CADASTRO

            Select Case SnmpVersion.ToUpper.Trim
                Case ResourceStrings.GetString(82414588) : param.Version = SnmpSharpNet.SnmpVersion.Ver1
                    packet = New SnmpSharpNet.SnmpV1Packet()
                Case ResourceStrings.GetString(82414568) : param.Version = SnmpSharpNet.SnmpVersion.Ver2
                    packet = New SnmpSharpNet.SnmpV2Packet()
                Case ResourceStrings.GetString(82414564) : param.Version = SnmpSharpNet.SnmpVersion.Ver3
                    packet = New SnmpSharpNet.SnmpV3Packet()
            End Select

            '############# DADOS DE CONEXÂO SNMP #############
            Dim Ip = New SnmpSharpNet.IpAddress(DeviceIP)
            Dim Target = New SnmpSharpNet.UdpTarget(CType(Ip, System.Net.IPAddress), 161, 2000, 1)
            Dim pdu As New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            '############### MÉTODOS SNMP

            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82368311))
            pdu.VbList.Add(ResourceStrings.GetString(82370789))
            pdu.VbList.Add(ResourceStrings.GetString(82436187))
            pdu.VbList.Add(ResourceStrings.GetString(82436163))
            pdu.VbList.Add(ResourceStrings.GetString(82439184))
            pdu.VbList.Add(ResourceStrings.GetString(82372839))
            pdu.VbList.Add(ResourceStrings.GetString(82372784))


            '################# RESULTADO SNMP 

            Try
                packet = Target.Request(pdu, param)
            Finally
                Target.Close()
            End Try

            '####################### ENDEREÇAMENTO DE ARRAY - PARAMETROS QUE FORAM COLOCADOS NA VAIRAVEL PDU

            Dim Modelo As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Dim Tipo As String = ResourceStrings.GetString(82433432)

            Dim Toner As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Dim PrinterName As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Dim SerialNumber As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString _
            .Replace(ResourceStrings.GetString(82396542), String.Empty) _
            .Replace(ResourceStrings.GetString(82368270), String.Empty) _
            .Replace(ResourceStrings.GetString(82372857), String.Empty) _
            .Replace(ResourceStrings.GetString(82396521), String.Empty) _
            .Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim ColorHexa5 As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString _
            .Replace(ResourceStrings.GetString(82396542), String.Empty) _
            .Replace(ResourceStrings.GetString(82368270), String.Empty) _
            .Replace(ResourceStrings.GetString(82372857), String.Empty) _
            .Replace(ResourceStrings.GetString(82396521), String.Empty) _
            .Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim ColorHexa6 As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString _
            .Replace(ResourceStrings.GetString(82396542), String.Empty) _
            .Replace(ResourceStrings.GetString(82368270), String.Empty) _
            .Replace(ResourceStrings.GetString(82372857), String.Empty) _
            .Replace(ResourceStrings.GetString(82396521), String.Empty) _
            .Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim ColorHexa7 As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString _
            .Replace(ResourceStrings.GetString(82396542), String.Empty) _
            .Replace(ResourceStrings.GetString(82368270), String.Empty) _
            .Replace(ResourceStrings.GetString(82372857), String.Empty) _
            .Replace(ResourceStrings.GetString(82396521), String.Empty) _
            .Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim TonerLevel As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            Dim SecondLevel As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            Dim WasteLevel As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            Dim StatusText As String = String.Empty

            Dim StatusToner As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Select Case StatusToner
                Case ResourceStrings.GetString(82437027)
                    StatusText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    StatusText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    StatusText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    StatusText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    StatusText = ResourceStrings.GetString(82436943)
            End Select

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ExecutionDate & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82436922) & TonerLevel)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ExecutionDate & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82443894) & SecondLevel)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ExecutionDate & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82443870) & WasteLevel)

            Try
                Dim ExtraLevel1 As Integer = 0
                Dim ExtraLevel2 As Integer = 0
                Dim ExtraLevel3 As Integer = 0
                Dim TotalSum As Integer = 0
                Dim FourthValue As Integer = 0

                Dim client As New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, DeviceIP))
                Dim XmlText As String = client.DownloadString(ResourceStrings.GetString(82381403) & DeviceIP & ResourceStrings.GetString(82370850))
                client.Dispose()

                Dim NotExists As Boolean = System.IO.Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False)
                If NotExists Then
                    System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))
                End If

                Dim XmlPath As String = My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & DeviceIP & ResourceStrings.GetString(82402613) & Format(DateTime.Now, ResourceStrings.GetString(82374233)) & ResourceStrings.GetString(82414409)
                Try
                System.IO.File.WriteAllText(XmlPath, XmlText.Replace(ResourceStrings.GetString(82374220), String.Empty).Replace(ResourceStrings.GetString(82370823), String.Empty))

                Dim XmlDoc As New System.Xml.XmlDocument()
                XmlDoc.XmlResolver = Nothing
                XmlDoc.Load(XmlPath)

                TonerLevel = CInt(XmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                SecondLevel = CInt(XmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                WasteLevel = CInt(XmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ExecutionDate & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82443833) & (WasteLevel + SecondLevel))

                ExtraLevel1 = CInt(XmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                ExtraLevel2 = CInt(XmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                ExtraLevel3 = CInt(XmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ExecutionDate & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82437526) & ExtraLevel1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ExecutionDate & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82407848) & ExtraLevel2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ExecutionDate & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82407824) & ExtraLevel3)

                TotalSum = CInt(XmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371112)).SelectSingleNode(ResourceStrings.GetString(82374835)).InnerText)
                TotalSum = TotalSum + CInt(XmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371112)).SelectSingleNode(ResourceStrings.GetString(82374811)).InnerText)
                FourthValue = CInt(XmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371580)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ExecutionDate & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82437499) & FourthValue)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ExecutionDate & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82437485) & TotalSum)

                Finally
                    System.IO.File.Delete(XmlPath)
                End Try
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82378619) & DeviceIP, ResourceStrings.GetString(82371497) & ex.Message)
            End Try

            Try
                HP_Toner_LaserJet_XML(DeviceIP, ExecutionDateAbrev, Modelo, SerialNumber, TonerLevel, WasteLevel)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82315997))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & DeviceIP)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Alertas = GetDeviceAlerts(DeviceIP, SnmpCommunity, SnmpVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(DeviceIP, SnmpCommunity, SnmpVersion, SerialNumber, _deviceName, _deviceSerial, TonerLevel)

            Try
                WriteXMLData(DeviceIP, SnmpCommunity, SnmpVersion, Tipo, Modelo, SerialNumber, ExecutionDate)
                SaveInventoryReport(_deviceName, _deviceSerial, ExecutionDate, Tipo, Modelo, SerialNumber, ColorHexa5, PrinterName, StatusText, ColorHexa7, ColorHexa6, DeviceIP, Toner, OID_Price, OID_Serial)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & DeviceIP)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82315568))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & DeviceIP)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

#End Region

#End Region

End Class
