Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Declarations"
#End Region

    Private Sub PollPrinter62(ByVal mvarIP_Address As String, ByVal Community As String, ByVal Version As String, ByVal PrintOrCopy As Boolean)

        _logger.TraceLog(ResourceStrings.GetString(82371335) & mvarIP_Address, ResourceStrings.GetString(82358185))

        Dim mvarSerialNumber As String
        Dim mvarStatusDateTime As String
        Dim mvarPrinterSNMPVersion As Object
        Dim mvarPrinterModel As String

        Dim mvarPrinterStatusDesc As String
        Dim mvarPrinterInfo As String
        Dim mvarPrinterDetail As String
        Dim mvarPrinterStatusCode As String
        Dim XMLstring As String
        Dim mvarStatusReasonCode As String
        Dim mvarStatusReasonCodeDescription As String

        Try
            Dim aparam As AgentParameters = New AgentParameters(New OctetString(Community))

            Dim serialnumberOID As String = ResourceStrings.GetString(82443000)
            Dim StatusReasonCodeOID As String = ResourceStrings.GetString(82439333)
            mvarStatusDateTime = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            XMLstring = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            Dim SnmpVersionText As String = Version.ToUpper().Trim

            Select Case SnmpVersionText
                Case ResourceStrings.GetString(82414588)
                    aparam.Version = SnmpVersion.Ver1
                    mvarPrinterSNMPVersion = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    aparam.Version = SnmpVersion.Ver2
                    mvarPrinterSNMPVersion = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    aparam.Version = SnmpVersion.Ver3
                    mvarPrinterSNMPVersion = New SnmpV3Packet()
            End Select

            Dim ipa As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(mvarIP_Address)

            Dim target As UdpTarget = New UdpTarget(CType(ipa, System.Net.IPAddress), 161, 2000, 1)
            ' Define Pdu class
            Dim pdu As Pdu = New Pdu(PduType.Get)

            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82368311))
            pdu.VbList.Add(ResourceStrings.GetString(82371372))
            pdu.VbList.Add(ResourceStrings.GetString(82314850))

            Try
                mvarPrinterSNMPVersion = target.Request(pdu, aparam)
            Finally
                target.Close()
            End Try

            ' PrinterStatusCode 
            mvarPrinterStatusDesc = CStr(mvarPrinterSNMPVersion.Pdu.VbList(0).Value.ToString())

            mvarPrinterModel = ResourceStrings.GetString(82433432)

            mvarPrinterInfo = CStr(mvarPrinterSNMPVersion.Pdu.VbList(1).Value.ToString())

            mvarPrinterDetail = CStr(mvarPrinterSNMPVersion.Pdu.VbList(2).Value.ToString())

            ' SerialNumber
            mvarSerialNumber = HexToString(mvarPrinterSNMPVersion.Pdu.VbList(4).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' StatusReasonCode
            mvarStatusReasonCode = HexToString(mvarPrinterSNMPVersion.Pdu.VbList(5).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            _logger.TraceLog(ResourceStrings.GetString(82371335) & mvarIP_Address, mvarPrinterStatusDesc)
            _logger.TraceLog(ResourceStrings.GetString(82371335) & mvarIP_Address, mvarPrinterModel)
            _logger.TraceLog(ResourceStrings.GetString(82371335) & mvarIP_Address, mvarPrinterInfo)
            _logger.TraceLog(ResourceStrings.GetString(82371335) & mvarIP_Address, mvarPrinterDetail)
            _logger.TraceLog(ResourceStrings.GetString(82371335) & mvarIP_Address, mvarSerialNumber)
            _logger.TraceLog(ResourceStrings.GetString(82371335) & mvarIP_Address, mvarStatusReasonCode)

            ' Code Mapping 
            mvarPrinterStatusCode = String.Empty
            mvarStatusReasonCodeDescription = CStr(mvarPrinterSNMPVersion.Pdu.VbList(3).Value.ToString())

            Select Case mvarStatusReasonCodeDescription
                Case ResourceStrings.GetString(82437027)
                    mvarPrinterStatusCode = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    mvarPrinterStatusCode = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    mvarPrinterStatusCode = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    mvarPrinterStatusCode = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    mvarPrinterStatusCode = ResourceStrings.GetString(82436943)
            End Select

            _logger.TraceLog(ResourceStrings.GetString(82371335) & mvarIP_Address, mvarPrinterStatusCode)

            Try
                Dim counterA1 As Integer = 0
                Dim counterA2 As Integer = 0
                Dim counterA3 As Integer = 0
                Dim counterB1 As Integer = 0
                Dim counterB2 As Integer = 0
                Dim counterB3 As Integer = 0
                Dim counterC As Integer = 0
                Dim counterD As Integer = 0
                Dim counterFloor As Integer

                Dim mvarSnmpCounter As Integer = CInt(mvarPrinterSNMPVersion.Pdu.VbList(6).Value.ToString())
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mvarStatusDateTime & ResourceStrings.GetString(82438990) & mvarSerialNumber & ResourceStrings.GetString(82381431) & CStr(mvarSnmpCounter))

                Dim client As WebClient = New DeviceWebClient(Function(sender As Object, certificate As X509Certificate, chain As X509Chain, policyErrors As SslPolicyErrors) policyErrors = SslPolicyErrors.None OrElse (TypeOf sender Is HttpWebRequest AndAlso String.Equals(DirectCast(sender, HttpWebRequest).RequestUri.Host, mvarIP_Address, StringComparison.OrdinalIgnoreCase)))
                Dim pageContent As String = client.DownloadString(ResourceStrings.GetString(82381403) & mvarIP_Address & ResourceStrings.GetString(82370850))
                client.Dispose()

                Dim createFolder As Boolean = Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False)
                If createFolder Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))
                End If

                Dim xmlFilePath As String = My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & mvarIP_Address & ResourceStrings.GetString(82402613) & Format(DateTime.Now, ResourceStrings.GetString(82374233)) & ResourceStrings.GetString(82414409)
                Try
                File.WriteAllText(xmlFilePath, pageContent.Replace(ResourceStrings.GetString(82374220), String.Empty).Replace(ResourceStrings.GetString(82370823), String.Empty))

                Dim xmlDoc As XmlDocument = New XmlDocument()
                xmlDoc.XmlResolver = Nothing
                xmlDoc.Load(xmlFilePath)

                counterA1 = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                counterA2 = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                counterA3 = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)
                counterFloor = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371193)).ChildNodes(0).InnerText)

                Dim useFloorA As Boolean = _deviceName.ToUpper().Equals(ResourceStrings.GetString(82382441)) And counterA1 < counterFloor
                If useFloorA Then
                    counterA1 = counterFloor
                End If
                Dim useFloorB As Boolean = _deviceName.ToUpper().Equals(ResourceStrings.GetString(82388431)) And counterA1 < counterFloor
                If useFloorB Then
                    counterA1 = counterFloor
                End If

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mvarStatusDateTime & ResourceStrings.GetString(82438990) & mvarSerialNumber & ResourceStrings.GetString(82436922) & CStr(counterA1))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mvarStatusDateTime & ResourceStrings.GetString(82438990) & mvarSerialNumber & ResourceStrings.GetString(82443894) & CStr(counterA2))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mvarStatusDateTime & ResourceStrings.GetString(82438990) & mvarSerialNumber & ResourceStrings.GetString(82443870) & CStr(counterA3))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mvarStatusDateTime & ResourceStrings.GetString(82438990) & mvarSerialNumber & ResourceStrings.GetString(82443833) & CStr(counterA3 + counterA2))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mvarStatusDateTime & ResourceStrings.GetString(82438990) & mvarSerialNumber & ResourceStrings.GetString(82371168) & CStr(counterFloor))

                counterB1 = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                counterB2 = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                counterB3 = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mvarStatusDateTime & ResourceStrings.GetString(82438990) & mvarSerialNumber & ResourceStrings.GetString(82437526) & CStr(counterB1))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mvarStatusDateTime & ResourceStrings.GetString(82438990) & mvarSerialNumber & ResourceStrings.GetString(82407848) & CStr(counterB2))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mvarStatusDateTime & ResourceStrings.GetString(82438990) & mvarSerialNumber & ResourceStrings.GetString(82407824) & CStr(counterB3))

                counterC = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371112)).SelectSingleNode(ResourceStrings.GetString(82371095)).InnerText)
                counterD = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371580)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mvarStatusDateTime & ResourceStrings.GetString(82438990) & mvarSerialNumber & ResourceStrings.GetString(82437499) & CStr(counterD))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & mvarStatusDateTime & ResourceStrings.GetString(82438990) & mvarSerialNumber & ResourceStrings.GetString(82437485) & CStr(counterC))

                Finally
                    File.Delete(xmlFilePath)
                End Try

                HP_Ink_OfficeJet_MCYK_XML(mvarIP_Address, XMLstring, mvarPrinterStatusDesc, mvarSerialNumber, counterA1, counterA3)
                WriteXMLData(mvarIP_Address, Community, Version, mvarPrinterModel, mvarPrinterStatusDesc, mvarSerialNumber, mvarStatusDateTime)
                SaveInventoryReport(_deviceName, _deviceSerial, mvarStatusDateTime, mvarPrinterModel, mvarPrinterStatusDesc, mvarSerialNumber, mvarStatusReasonCode, mvarPrinterDetail, mvarPrinterStatusCode, String.Empty, String.Empty, mvarIP_Address, mvarPrinterInfo, serialnumberOID, StatusReasonCodeOID)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82371335) & mvarIP_Address, ResourceStrings.GetString(82371497) & ex.Message)
            End Try

        Catch e As SnmpSharpNet.SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82371335) & mvarIP_Address, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82371335) & mvarIP_Address, e.Message)
        End Try

    End Sub

End Class
