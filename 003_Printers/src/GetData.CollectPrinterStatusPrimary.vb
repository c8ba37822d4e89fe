Imports System.IO
Imports System.Net
Imports System.Xml
Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Pie & Ticket Services"

#Region "Hewlett-Packard"
#Region "HP AIO"

    Private Sub CollectPrinterStatusPrimary(ByVal iIPAddress As String, ByVal sHrDeviceindexCommunityString As String, ByVal sSnmpVersion As String, ByVal bCurrent As Boolean)
        _logger.TraceLog(ResourceStrings.GetString(82314759) & iIPAddress, ResourceStrings.GetString(82358185))
        Try
            Dim SnmpSecurity As OctetString = New OctetString(sHrDeviceindexCommunityString)
            Dim SnmpParams As AgentParameters = New AgentParameters(SnmpSecurity)
            Dim Version As String = ResourceStrings.GetString(82443000)
            Dim Alert As String = ResourceStrings.GetString(82439333)
            Dim dtNow As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim dtCreationDate As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim response As Object
            _reportLines.Clear()
            Select Case sSnmpVersion.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    SnmpParams.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    SnmpParams.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    SnmpParams.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet()
            End Select
            Dim targetIpAddress As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(iIPAddress)
            Dim target As UdpTarget = New UdpTarget(targetIpAddress, 161, 2000, 1)
            Dim Result As Pdu = New Pdu(PduType.Get)
            Result.VbList.Add(ResourceStrings.GetString(82412720))
            Result.VbList.Add(ResourceStrings.GetString(82391976))
            Result.VbList.Add(ResourceStrings.GetString(82439209))
            Result.VbList.Add(ResourceStrings.GetString(82436139))
            Result.VbList.Add(ResourceStrings.GetString(82368311))
            Result.VbList.Add(ResourceStrings.GetString(82371372))
            Result.VbList.Add(ResourceStrings.GetString(82314850))
            Try
                response = target.Request(Result, SnmpParams)
            Finally
                target.Close()
            End Try

            Dim sSerial As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim brand As String = ResourceStrings.GetString(82433432)
            Dim sModels As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim sManufacturerDescription As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim xMarkerType As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim CleanOID As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            _logger.TraceLog(ResourceStrings.GetString(82314759) & iIPAddress, sSerial)
            _logger.TraceLog(ResourceStrings.GetString(82314759) & iIPAddress, brand)
            _logger.TraceLog(ResourceStrings.GetString(82314759) & iIPAddress, sModels)
            _logger.TraceLog(ResourceStrings.GetString(82314759) & iIPAddress, sManufacturerDescription)
            _logger.TraceLog(ResourceStrings.GetString(82314759) & iIPAddress, xMarkerType)
            _logger.TraceLog(ResourceStrings.GetString(82314759) & iIPAddress, CleanOID)

            Dim brandname As String = String.Empty
            Dim Snmp_Response As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            If Snmp_Response = ResourceStrings.GetString(82437027) Then
                brandname = ResourceStrings.GetString(82436987)
            ElseIf Snmp_Response = ResourceStrings.GetString(82437019) Then
                brandname = ResourceStrings.GetString(82436983)
            ElseIf Snmp_Response = ResourceStrings.GetString(82437011) Then
                brandname = ResourceStrings.GetString(82436965)
            ElseIf Snmp_Response = ResourceStrings.GetString(82437003) Then
                brandname = ResourceStrings.GetString(82436958)
            ElseIf Snmp_Response = ResourceStrings.GetString(82436995) Then
                brandname = ResourceStrings.GetString(82436943)
            End If
            _logger.TraceLog(ResourceStrings.GetString(82314759) & iIPAddress, brandname)

            Try
                Dim TotalImpressions As Integer = 0
                Dim MonoImpressions As Integer = 0
                Dim ColorImpressions As Integer = 0
                Dim client As WebClient = New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, iIPAddress))
                Dim xmlContent As String = client.DownloadString(ResourceStrings.GetString(82381403) & iIPAddress & ResourceStrings.GetString(82370850))
                client.Dispose()
                If Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False) Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))
                End If
                Dim xmlFile As String = My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & iIPAddress & ResourceStrings.GetString(82402613) & Format(DateTime.Now, ResourceStrings.GetString(82374233)) & ResourceStrings.GetString(82414409)
                Try
                File.WriteAllText(xmlFile, xmlContent.Replace(ResourceStrings.GetString(82374220), String.Empty).Replace(ResourceStrings.GetString(82370823), String.Empty))
                Dim xmlDoc As XmlDocument = New XmlDocument()
                xmlDoc.XmlResolver = Nothing
                xmlDoc.Load(xmlFile)
                TotalImpressions = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                MonoImpressions = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                ColorImpressions = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)
                Dim LifeCount As Integer = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371193)).ChildNodes(0).InnerText)
                If _deviceName.ToUpper.Equals(ResourceStrings.GetString(82382441)) And TotalImpressions < LifeCount Then
                    TotalImpressions = LifeCount
                End If
                If _deviceName.ToUpper.Equals(ResourceStrings.GetString(82388431)) And TotalImpressions < LifeCount Then
                    TotalImpressions = LifeCount
                End If
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtNow & ResourceStrings.GetString(82438990) & xMarkerType & ResourceStrings.GetString(82436922) & TotalImpressions)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtNow & ResourceStrings.GetString(82438990) & xMarkerType & ResourceStrings.GetString(82443894) & MonoImpressions)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtNow & ResourceStrings.GetString(82438990) & xMarkerType & ResourceStrings.GetString(82443870) & ColorImpressions)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtNow & ResourceStrings.GetString(82438990) & xMarkerType & ResourceStrings.GetString(82443833) & (ColorImpressions + MonoImpressions))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtNow & ResourceStrings.GetString(82438990) & xMarkerType & ResourceStrings.GetString(82371168) & LifeCount)
                Finally
                    File.Delete(xmlFile)
                End Try
                HP_Ink_OfficeJet_MCYK_XML(iIPAddress, dtCreationDate, sSerial, xMarkerType, TotalImpressions, ColorImpressions)
                WriteXMLData(iIPAddress, sHrDeviceindexCommunityString, sSnmpVersion, brand, sSerial, xMarkerType, dtNow)
                SaveInventoryReport(_deviceName, _deviceSerial, dtNow, brand, sSerial, xMarkerType, CleanOID, sManufacturerDescription, brandname, String.Empty, String.Empty, iIPAddress, sModels, Version, Alert)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82314759) & iIPAddress, ResourceStrings.GetString(82371497) & ex.Message)
            End Try

        Catch ex As SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82314759) & iIPAddress, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82314759) & iIPAddress, ex.Message)
        End Try

    End Sub

    Private Sub CollectPrinterStatusSecondary(ByVal iIPAddress As String, ByVal sHrDeviceindexCommunityString As String, ByVal sSnmpVersion As String, ByVal bCurrent As Boolean)
        _logger.TraceLog(ResourceStrings.GetString(82315226) & iIPAddress, ResourceStrings.GetString(82358185))
        Try
            Dim SnmpSecurity As OctetString = New OctetString(sHrDeviceindexCommunityString)
            Dim SnmpParams As AgentParameters = New AgentParameters(SnmpSecurity)
            Dim Version As String = ResourceStrings.GetString(82443000)
            Dim Alert As String = ResourceStrings.GetString(82439333)
            Dim dtNow As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim dtCreationDate As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim response As Object
            _reportLines.Clear()
            Select Case sSnmpVersion.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    SnmpParams.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    SnmpParams.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    SnmpParams.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet()
            End Select
            Dim targetIpAddress As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(iIPAddress)
            Dim target As UdpTarget = New UdpTarget(targetIpAddress, 161, 2000, 1)
            Dim Result As Pdu = New Pdu(PduType.Get)
            Result.VbList.Add(ResourceStrings.GetString(82412720))
            Result.VbList.Add(ResourceStrings.GetString(82391976))
            Result.VbList.Add(ResourceStrings.GetString(82439209))
            Result.VbList.Add(ResourceStrings.GetString(82436139))
            Result.VbList.Add(ResourceStrings.GetString(82368311))
            Result.VbList.Add(ResourceStrings.GetString(82371372))
            Result.VbList.Add(ResourceStrings.GetString(82314850))
            Try
                response = target.Request(Result, SnmpParams)
            Finally
                target.Close()
            End Try

            Dim sSerial As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim brand As String = ResourceStrings.GetString(82433432)
            Dim sModels As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim sManufacturerDescription As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim xMarkerType As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim CleanOID As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            _logger.TraceLog(ResourceStrings.GetString(82315226) & iIPAddress, sSerial)
            _logger.TraceLog(ResourceStrings.GetString(82315226) & iIPAddress, brand)
            _logger.TraceLog(ResourceStrings.GetString(82315226) & iIPAddress, sModels)
            _logger.TraceLog(ResourceStrings.GetString(82315226) & iIPAddress, sManufacturerDescription)
            _logger.TraceLog(ResourceStrings.GetString(82315226) & iIPAddress, xMarkerType)
            _logger.TraceLog(ResourceStrings.GetString(82315226) & iIPAddress, CleanOID)

            Dim brandname As String = String.Empty
            Dim Snmp_Response As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            If Snmp_Response = ResourceStrings.GetString(82437027) Then
                brandname = ResourceStrings.GetString(82436987)
            ElseIf Snmp_Response = ResourceStrings.GetString(82437019) Then
                brandname = ResourceStrings.GetString(82436983)
            ElseIf Snmp_Response = ResourceStrings.GetString(82437011) Then
                brandname = ResourceStrings.GetString(82436965)
            ElseIf Snmp_Response = ResourceStrings.GetString(82437003) Then
                brandname = ResourceStrings.GetString(82436958)
            ElseIf Snmp_Response = ResourceStrings.GetString(82436995) Then
                brandname = ResourceStrings.GetString(82436943)
            End If
            _logger.TraceLog(ResourceStrings.GetString(82315226) & iIPAddress, brandname)

            Try
                Dim TotalImpressions As Integer = 0
                Dim MonoImpressions As Integer = 0
                Dim ColorImpressions As Integer = 0
                Dim client As WebClient = New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, iIPAddress))
                Dim xmlContent As String = client.DownloadString(ResourceStrings.GetString(82381403) & iIPAddress & ResourceStrings.GetString(82370850))
                client.Dispose()
                If Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False) Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))
                End If
                Dim xmlFile As String = My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & iIPAddress & ResourceStrings.GetString(82402613) & Format(DateTime.Now, ResourceStrings.GetString(82374233)) & ResourceStrings.GetString(82414409)
                Try
                File.WriteAllText(xmlFile, xmlContent.Replace(ResourceStrings.GetString(82374220), String.Empty).Replace(ResourceStrings.GetString(82370823), String.Empty))
                Dim xmlDoc As XmlDocument = New XmlDocument()
                xmlDoc.XmlResolver = Nothing
                xmlDoc.Load(xmlFile)
                TotalImpressions = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                MonoImpressions = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                ColorImpressions = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)
                Dim LifeCount As Integer = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371193)).ChildNodes(0).InnerText)
                If _deviceName.ToUpper.Equals(ResourceStrings.GetString(82382441)) And TotalImpressions < LifeCount Then
                    TotalImpressions = LifeCount
                End If
                If _deviceName.ToUpper.Equals(ResourceStrings.GetString(82388431)) And TotalImpressions < LifeCount Then
                    TotalImpressions = LifeCount
                End If
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtNow & ResourceStrings.GetString(82438990) & xMarkerType & ResourceStrings.GetString(82436922) & TotalImpressions)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtNow & ResourceStrings.GetString(82438990) & xMarkerType & ResourceStrings.GetString(82443894) & MonoImpressions)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtNow & ResourceStrings.GetString(82438990) & xMarkerType & ResourceStrings.GetString(82443870) & ColorImpressions)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtNow & ResourceStrings.GetString(82438990) & xMarkerType & ResourceStrings.GetString(82443833) & (ColorImpressions + MonoImpressions))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dtNow & ResourceStrings.GetString(82438990) & xMarkerType & ResourceStrings.GetString(82371168) & LifeCount)
                Finally
                    File.Delete(xmlFile)
                End Try
                HP_Ink_OfficeJet_MCYK_XML(iIPAddress, dtCreationDate, sSerial, xMarkerType, TotalImpressions, ColorImpressions)
                WriteXMLData(iIPAddress, sHrDeviceindexCommunityString, sSnmpVersion, brand, sSerial, xMarkerType, dtNow)
                SaveInventoryReport(_deviceName, _deviceSerial, dtNow, brand, sSerial, xMarkerType, CleanOID, sManufacturerDescription, brandname, String.Empty, String.Empty, iIPAddress, sModels, Version, Alert)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82315226) & iIPAddress, ResourceStrings.GetString(82371497) & ex.Message)
            End Try

        Catch ex As SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82315226) & iIPAddress, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82315226) & iIPAddress, ex.Message)
        End Try

    End Sub

#End Region

#End Region

#End Region

End Class
