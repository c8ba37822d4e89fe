Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Xml
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Declarations"

#End Region

    Private Sub CollectPrinterStatus(ByVal printerAddress As String, ByVal community As String, ByVal versionText As String, ByVal extraFlag As Boolean)

        Try
            _logger.TraceLog(ResourceStrings.GetString(82427538), ResourceStrings.GetString(82379739))

            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82427538), ResourceStrings.GetString(82379712))

            '----------------------------------------------------------------

            'string variables populated through SNMP query
            Dim groupName As String
            Dim pageCount As Integer
            Dim deviceDescription, stateText As String
            Dim totalPages As Integer
            Dim readTime, stateCode, readStamp As String
            Dim partialPages As Integer
            Dim xmlContent As String = ResourceStrings.GetString(82433432)

            deviceDescription = QueryValueText(printerAddress, community, versionText, ResourceStrings.GetString(82386066))
            groupName = QueryValueText(printerAddress, community, versionText, ResourceStrings.GetString(82368311))
            Dim modelName As String = QueryValueText(printerAddress, community, versionText, ResourceStrings.GetString(82439233))
            Dim locationName As String = QueryValueText(printerAddress, community, versionText, ResourceStrings.GetString(82442456))
            Dim decodedFirst As String = HexToString(QueryValueText(printerAddress, community, versionText, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty).Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82414517), ResourceStrings.GetString(82413855)))
            Dim decodedSecond As String = HexToString(QueryValueText(printerAddress, community, versionText, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty).Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82414517), ResourceStrings.GetString(82413855)))
            Dim assetText As String = QueryValueText(printerAddress, community, versionText, ResourceStrings.GetString(82370789))

            '----------------------------------------------------------------
            readTime = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            readStamp = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim sourceTag As String = ResourceStrings.GetString(82443000)
            Dim deviceTypeTag As String = ResourceStrings.GetString(82439333)
            '----------------------------------------------------------------

            _logger.TraceLog(ResourceStrings.GetString(82427538), ResourceStrings.GetString(82379703))

            _logger.TraceLog(ResourceStrings.GetString(82427538), ResourceStrings.GetString(82379679))
            stateText = String.Empty

            stateCode = QueryValueText(printerAddress, community, versionText, ResourceStrings.GetString(82442432))
            Select Case stateCode
                Case ResourceStrings.GetString(82437027)
                    stateText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    stateText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    stateText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    stateText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    stateText = ResourceStrings.GetString(82436943)
            End Select

            '----------------------------------------------------------------------------------
            _logger.TraceLog(ResourceStrings.GetString(82427538), ResourceStrings.GetString(82379655))

            pageCount = QueryValueInt(printerAddress, community, versionText, ResourceStrings.GetString(82370678))

            If pageCount.Equals(0) Then

                pageCount = QueryValueInt(printerAddress, community, versionText, ResourceStrings.GetString(82439498))

            End If

            _logger.TraceLog(ResourceStrings.GetString(82427538), ResourceStrings.GetString(82396216) + CStr(pageCount))
            '--------------------------------------------------------------------------------------

            partialPages = QueryValueInt(printerAddress, community, versionText, ResourceStrings.GetString(82372839))

            _logger.TraceLog(ResourceStrings.GetString(82427538), ResourceStrings.GetString(82354854) + CStr(partialPages))

            '--------------------------------------------------------------------------------------
            totalPages = pageCount - partialPages
            _logger.TraceLog(ResourceStrings.GetString(82427538), ResourceStrings.GetString(82354824) + CStr(totalPages))

            '----------------------------------------------------------------

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readTime + ResourceStrings.GetString(82438990) + groupName + ResourceStrings.GetString(82436922) + CStr(pageCount))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readTime + ResourceStrings.GetString(82438990) + groupName + ResourceStrings.GetString(82443894) + CStr(partialPages))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readTime + ResourceStrings.GetString(82438990) + groupName + ResourceStrings.GetString(82443870) + CStr(totalPages))

            '----------------------------------------------------------------

            Alertas = GetDeviceAlerts(printerAddress, community, versionText)

            Eventos = _deviceEvents.GetDeviceAlerts(printerAddress, community, versionText, groupName, _deviceName, _deviceSerial, pageCount)

            '----------------------------------------------------------------
            'MIB Values - Toner counters/colors

            ' Get Toner Counters================================================================
            _logger.TraceLog(ResourceStrings.GetString(82427538), ResourceStrings.GetString(82319757))

            StoreTonerPercent(printerAddress, community, versionText, readStamp, pageCount, totalPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, deviceDescription, ResourceStrings.GetString(82433432), _deviceSerial, groupName)
            StoreTonerPercent(printerAddress, community, versionText, readStamp, pageCount, totalPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), ResourceStrings.GetString(82372912), _dh.Toner, _dh.Color_Cyan, deviceDescription, ResourceStrings.GetString(82433432), _deviceSerial, groupName)
            StoreTonerPercent(printerAddress, community, versionText, readStamp, pageCount, totalPages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), ResourceStrings.GetString(82373335), _dh.Toner, _dh.Color_Magenta, deviceDescription, ResourceStrings.GetString(82433432), _deviceSerial, groupName)
            StoreTonerPercent(printerAddress, community, versionText, readStamp, pageCount, totalPages, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), ResourceStrings.GetString(82373226), _dh.Toner, _dh.Color_Yellow, deviceDescription, ResourceStrings.GetString(82433432), _deviceSerial, groupName)

            Try

                WriteXMLData(printerAddress, community, versionText, xmlContent, deviceDescription, groupName, readTime)
                SaveInventoryReport(_deviceName, _deviceSerial, readTime, xmlContent, deviceDescription, groupName, assetText, locationName, stateText, decodedFirst, decodedSecond, printerAddress, modelName, sourceTag, deviceTypeTag)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82427538), ResourceStrings.GetString(82379631) + ex.Message)
        End Try
    End Sub

    Private Sub CollectPrinterStatusOverHttp(ByVal printerAddress As String, ByVal community As String, ByVal versionText As String, ByVal extraFlag As Boolean)

        _logger.TraceLog(ResourceStrings.GetString(82320939) + printerAddress, ResourceStrings.GetString(82358185))

        '----------------------------------------------------------------

        'string variables populated through SNMP query
        Dim groupName, readTime As String
        Dim statusXml As XmlDocument
        Dim response As Object
        Dim requestPdu As Pdu
        Dim stateText As String
        Dim pageCount As Integer
        Dim deviceDescription, xmlContent, stateCode As String
        Dim engineCount As Integer
        Dim agentParams As AgentParameters
        Dim totalCount As Integer
        Dim modelName, locationName, assetText As String
        Dim partialCount As Integer
        Dim xmlPath, sourceTag, deviceTypeTag As String
        Dim secondPageCount, secondPartialCount, secondTotalCount, otherCounter, thirdPageCount As Integer
        Dim client As WebClient
        Dim communityString As OctetString
        Dim readStamp As String
        Dim targetAddress As SnmpSharpNet.IpAddress
        Dim target As UdpTarget
        Dim pageXml As String

        Try
            communityString = New OctetString(community)
            agentParams = New AgentParameters(communityString)
            sourceTag = ResourceStrings.GetString(82443000)
            deviceTypeTag = ResourceStrings.GetString(82437233)
            readTime = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            readStamp = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            Select Case versionText.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet()
            End Select

            targetAddress = New SnmpSharpNet.IpAddress(printerAddress)
            target = New UdpTarget(CType(targetAddress, System.Net.IPAddress), 161, 2000, 1)
            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82386066))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439233))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442456))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442432))
            requestPdu.VbList.Add(ResourceStrings.GetString(82368311))
            requestPdu.VbList.Add(ResourceStrings.GetString(82371372))
            Try
                response = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            deviceDescription = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            xmlContent = ResourceStrings.GetString(82433432)
            modelName = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            locationName = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            groupName = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            assetText = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            _logger.TraceLog(ResourceStrings.GetString(82320939) + printerAddress, deviceDescription)
            _logger.TraceLog(ResourceStrings.GetString(82320939) + printerAddress, xmlContent)
            _logger.TraceLog(ResourceStrings.GetString(82320939) + printerAddress, modelName)
            _logger.TraceLog(ResourceStrings.GetString(82320939) + printerAddress, locationName)
            _logger.TraceLog(ResourceStrings.GetString(82320939) + printerAddress, groupName)
            _logger.TraceLog(ResourceStrings.GetString(82320939) + printerAddress, assetText)

            stateText = String.Empty

            stateCode = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Select Case stateCode
                Case ResourceStrings.GetString(82437027)
                    stateText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    stateText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    stateText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    stateText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    stateText = ResourceStrings.GetString(82436943)
            End Select

            Try
                pageCount = 0
                partialCount = 0
                totalCount = 0
                secondPageCount = 0
                secondPartialCount = 0
                secondTotalCount = 0
                otherCounter = 0
                thirdPageCount = 0

                Dim validation As RemoteCertificateValidationCallback = Function(sender, certificate, chain, policyErrors) _
                    policyErrors = SslPolicyErrors.None OrElse _
                    (TypeOf sender Is HttpWebRequest AndAlso _
                     String.Equals(DirectCast(sender, HttpWebRequest).RequestUri.Host, printerAddress, StringComparison.OrdinalIgnoreCase))

                client = New DeviceWebClient(validation)
                pageXml = client.DownloadString(ResourceStrings.GetString(82381403) + printerAddress + ResourceStrings.GetString(82370850))
                client.Dispose()

                If Directory.Exists(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82395651)).Equals(False) Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82395651))
                End If

                xmlPath = My.Application.Info.DirectoryPath + ResourceStrings.GetString(82396135) + printerAddress + ResourceStrings.GetString(82402613) + Format(DateTime.Now, ResourceStrings.GetString(82374233)) + ResourceStrings.GetString(82414409)
                Try
                File.WriteAllText(xmlPath, pageXml.Replace(ResourceStrings.GetString(82374220), String.Empty).Replace(ResourceStrings.GetString(82370823), String.Empty))

                statusXml = New XmlDocument()
                statusXml.XmlResolver = Nothing
                statusXml.Load(xmlPath)

                pageCount = CInt(statusXml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                partialCount = CInt(statusXml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                totalCount = CInt(statusXml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)
                engineCount = CInt(statusXml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371193)).ChildNodes(0).InnerText)

                If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82382441)) And pageCount < engineCount Then
                    pageCount = engineCount
                End If

                If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82388431)) And pageCount < engineCount Then
                    pageCount = engineCount
                End If

                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readTime + ResourceStrings.GetString(82438990) + groupName + ResourceStrings.GetString(82436922) + CStr(pageCount))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readTime + ResourceStrings.GetString(82438990) + groupName + ResourceStrings.GetString(82443894) + CStr(partialCount))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readTime + ResourceStrings.GetString(82438990) + groupName + ResourceStrings.GetString(82443870) + CStr(totalCount))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readTime + ResourceStrings.GetString(82438990) + groupName + ResourceStrings.GetString(82443833) + CStr(totalCount + partialCount))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readTime + ResourceStrings.GetString(82438990) + groupName + ResourceStrings.GetString(82371168) + CStr(engineCount))

                secondPageCount = CInt(statusXml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                secondPartialCount = CInt(statusXml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                secondTotalCount = CInt(statusXml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)

                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readTime + ResourceStrings.GetString(82438990) + groupName + ResourceStrings.GetString(82437526) + CStr(secondPageCount))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readTime + ResourceStrings.GetString(82438990) + groupName + ResourceStrings.GetString(82407848) + CStr(secondPartialCount))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readTime + ResourceStrings.GetString(82438990) + groupName + ResourceStrings.GetString(82407824) + CStr(secondTotalCount))

                otherCounter = CInt(statusXml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371112)).SelectSingleNode(ResourceStrings.GetString(82371095)).InnerText)
                thirdPageCount = CInt(statusXml.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371580)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)

                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readTime + ResourceStrings.GetString(82438990) + groupName + ResourceStrings.GetString(82437499) + CStr(thirdPageCount))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readTime + ResourceStrings.GetString(82438990) + groupName + ResourceStrings.GetString(82437485) + CStr(otherCounter))

                Finally
                    File.Delete(xmlPath)
                End Try

                HP_Ink_OfficeJet_MCYK_XML(printerAddress, readStamp, deviceDescription, groupName, pageCount, totalCount)

                WriteXMLData(printerAddress, community, versionText, xmlContent, deviceDescription, groupName, readTime)
                SaveInventoryReport(_deviceName, _deviceSerial, readTime, xmlContent, deviceDescription, groupName, assetText, locationName, stateText, String.Empty, String.Empty, printerAddress, modelName, sourceTag, deviceTypeTag)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82320939) + printerAddress, ResourceStrings.GetString(82371497) + ex.Message)
            End Try

            Try

                WriteXMLData(printerAddress, community, versionText, xmlContent, deviceDescription, groupName, readTime)
                SaveInventoryReport(_deviceName, _deviceSerial, readTime, xmlContent, deviceDescription, groupName, assetText, locationName, stateText, String.Empty, String.Empty, printerAddress, modelName, sourceTag, deviceTypeTag)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82320939) + printerAddress, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82320939) + printerAddress, ex.Message)
        End Try
    End Sub

End Class
