Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Impressoras"

    Private Sub QueryDeviceSnmp13(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal flag As Boolean)
        Dim result As Object
        Dim tonerDescription, readDate As String
        Dim requestPdu As SnmpSharpNet.Pdu
        Dim pageCount As Integer
        Dim tonerSerialName, statusValue, tonerSerialCode As String
        Dim xmlDoc As XmlDocument
        Dim lifeCount As Integer
        Dim agentParams As SnmpSharpNet.AgentParameters
        Dim deviceInfo As String
        Dim monoPages As Integer
        Dim colorPages As Integer
        Dim xmlPath, branchCode, documentCode, colorCounter, totalCounter, trayInfo As String
        Dim client As WebClient
        Dim communityString As SnmpSharpNet.OctetString
        Dim readTime As String
        Dim address As SnmpSharpNet.IpAddress
        Dim target As SnmpSharpNet.UdpTarget
        Dim tonerColor1, tonerColor2, xmlString As String
        Dim folderMissing, useLifeCount1, useLifeCount2 As Boolean

        Try
            Me.DeviceHomolog = ResourceStrings.GetString(82437252)

            communityString = New SnmpSharpNet.OctetString(community)

            'Add Parameters 
            agentParams = New SnmpSharpNet.AgentParameters(communityString)
            branchCode = ResourceStrings.GetString(82443000) 'filial
            documentCode = ResourceStrings.GetString(82439333) 'documento
            readDate = Format(Date.Now, ResourceStrings.GetString(82439080)) 'data
            readTime = Format(Date.Now, ResourceStrings.GetString(82413824)) 'hora

            'limpa arraylists
            _reportLines.Clear()
            _detailLines.Clear()

            Select Case version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588) : agentParams.Version = SnmpVersion.Ver1
                    result = New SnmpSharpNet.SnmpV1Packet()
                Case ResourceStrings.GetString(82414568) : agentParams.Version = SnmpVersion.Ver2
                    result = New SnmpSharpNet.SnmpV2Packet()
                Case ResourceStrings.GetString(82414564) : agentParams.Version = SnmpVersion.Ver3
                    result = New SnmpSharpNet.SnmpV3Packet()
            End Select

            'Add Target 
            address = New SnmpSharpNet.IpAddress(ip)
            target = New SnmpSharpNet.UdpTarget(address, 161, 2000, 1)

            'Add Pdu 
            requestPdu = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82386066)) 'status (nivel de toner)
            requestPdu.VbList.Add(ResourceStrings.GetString(82368311)) 'modelo
            requestPdu.VbList.Add(ResourceStrings.GetString(82371372)) 'bandejas
            requestPdu.VbList.Add(ResourceStrings.GetString(82439233)) 'contador total impresao - leiturageral
            requestPdu.VbList.Add(ResourceStrings.GetString(82442456)) 'contador impressoes colorida | preto e branco
            requestPdu.VbList.Add(ResourceStrings.GetString(82436187)) 'cor do toner
            requestPdu.VbList.Add(ResourceStrings.GetString(82436163)) 'cor do toner
            requestPdu.VbList.Add(ResourceStrings.GetString(82442432)) 'serial do toner

            'Make the request 
            Try
                result = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            tonerSerialName = String.Empty
            tonerSerialCode = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Select Case tonerSerialCode
                Case ResourceStrings.GetString(82437027) : tonerSerialName = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019) : tonerSerialName = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011) : tonerSerialName = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003) : tonerSerialName = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995) : tonerSerialName = ResourceStrings.GetString(82436943)
            End Select

            deviceInfo = ResourceStrings.GetString(82433432)

            '----------- CORREÇÃO DA DESCRIÇÃO DO TONER -------------------
            statusValue = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim

            'pega apenas a descricao do toner
            tonerDescription = Microsoft.VisualBasic.Left(HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim.Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty)).Trim, 14)
            ' '-------------------------------------------------------------
            colorCounter = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim
            totalCounter = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim
            tonerColor1 = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty)).Trim
            tonerColor2 = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty)).Trim
            trayInfo = Microsoft.VisualBasic.Left(HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim.Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty)).Trim, 12)

            Try
                pageCount = 0
                colorPages = 0
                monoPages = 0

                client = New DeviceWebClient(Function(sender As Object, certificate As X509Certificate, chain As X509Chain, sslErrors As SslPolicyErrors) sslErrors = SslPolicyErrors.None OrElse (TypeOf sender Is HttpWebRequest AndAlso String.Equals(DirectCast(sender, HttpWebRequest).RequestUri.Host, ip, StringComparison.OrdinalIgnoreCase)))
                Try
                    xmlString = client.DownloadString(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82370850))
                Finally
                    client.Dispose()
                End Try

                'salva local para atualizar dados
                folderMissing = Directory.Exists(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82395651)).Equals(False)
                If folderMissing Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82395651))
                End If
                xmlPath = My.Application.Info.DirectoryPath + ResourceStrings.GetString(82396135) & ip & ResourceStrings.GetString(82402613) & Format(Date.Now, ResourceStrings.GetString(82374233)) & ResourceStrings.GetString(82414409)
                Try
                File.WriteAllText(xmlPath, xmlString.Replace(ResourceStrings.GetString(82374220), String.Empty).Replace(ResourceStrings.GetString(82370823), String.Empty))

                xmlDoc = New XmlDocument
                xmlDoc.XmlResolver = Nothing
                xmlDoc.Load(xmlPath)

                pageCount = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                colorPages = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                monoPages = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)
                lifeCount = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371193)).ChildNodes(0).InnerText)

                useLifeCount1 = (_deviceName.ToUpper.Equals(ResourceStrings.GetString(82382441)) And pageCount < lifeCount)
                If useLifeCount1 Then
                    pageCount = lifeCount
                End If

                useLifeCount2 = (_deviceName.ToUpper.Equals(ResourceStrings.GetString(82388431)) And pageCount < lifeCount)
                If useLifeCount2 Then
                    pageCount = lifeCount
                End If

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & tonerDescription & ResourceStrings.GetString(82436922) & CStr(pageCount))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & tonerDescription & ResourceStrings.GetString(82443894) & CStr(colorPages))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & tonerDescription & ResourceStrings.GetString(82443870) & CStr(monoPages))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & tonerDescription & ResourceStrings.GetString(82443833) & CStr(monoPages + colorPages))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & tonerDescription & ResourceStrings.GetString(82371168) & CStr(lifeCount))
                Finally
                    File.Delete(xmlPath)
                End Try

                Call HP_Ink_OfficeJet_MCYK_XML(ip, readTime, statusValue, tonerDescription, pageCount, monoPages)
                Call WriteXMLData(ip, community, version, deviceInfo, statusValue, tonerDescription, readDate)
                Call SaveInventoryReport(_deviceName, _deviceSerial, readDate, deviceInfo, statusValue, tonerDescription, trayInfo, colorCounter, tonerSerialName, String.Empty, String.Empty, ip, totalCounter, branchCode, documentCode)
                Me.Alertas = Me.GetDeviceAlerts(ip, community, version)
                Me.Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, tonerDescription, _deviceName, _deviceSerial, pageCount)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82371335) & ip, ResourceStrings.GetString(82371497) & ex.Message)
            End Try

            Try
                Call WriteXMLData(ip, community, version, deviceInfo, statusValue, tonerDescription, readDate)
                Call SaveInventoryReport(_deviceName, _deviceSerial, readDate, deviceInfo, statusValue, tonerDescription, trayInfo, colorCounter, tonerSerialName, tonerColor2, tonerColor1, ip, totalCounter, branchCode, documentCode)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                Call GravaLogError()
            End Try

        Catch ex As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82391955))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            Call GravaLogError()
        End Try
    End Sub

    Private Sub QueryDeviceStatusXml(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal flag As Boolean)
        Try
            Me.DeviceHomolog = ResourceStrings.GetString(82437252)

            Dim result As Object
            Dim requestPdu As SnmpSharpNet.Pdu
            Dim tonerSerialName, tonerDescription, readDate, tonerSerialCode As String
            Dim agentParams As SnmpSharpNet.AgentParameters
            Dim xmlDoc As XmlDocument
            Dim itemNamespaces As XmlNamespaceManager
            Dim pageCount As Integer
            Dim deviceInfo, statusValue As String
            Dim colorPages, monoPages As Integer
            Dim listNamespaces As XmlNamespaceManager

            'Add Parameters 
            Dim communityString As New SnmpSharpNet.OctetString(community)
            agentParams = New SnmpSharpNet.AgentParameters(communityString)

            Dim branchCode As String = ResourceStrings.GetString(82443000) 'filial
            Dim documentCode As String = ResourceStrings.GetString(82439333) 'documento
            readDate = Format(Date.Now, ResourceStrings.GetString(82439080)) 'data
            _reportLines.Clear()
            _detailLines.Clear()

            Select Case version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588) : agentParams.Version = SnmpVersion.Ver1
                    result = New SnmpSharpNet.SnmpV1Packet()
                Case ResourceStrings.GetString(82414568) : agentParams.Version = SnmpVersion.Ver2
                    result = New SnmpSharpNet.SnmpV2Packet()
                Case ResourceStrings.GetString(82414564) : agentParams.Version = SnmpVersion.Ver3
                    result = New SnmpSharpNet.SnmpV3Packet()
            End Select

            'Add Target 
            Dim address As New SnmpSharpNet.IpAddress(ip)
            Dim target As New SnmpSharpNet.UdpTarget(address, 161, 2000, 1)

            'Add Pdu 
            requestPdu = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82386066)) 'status (nivel de toner)
            requestPdu.VbList.Add(ResourceStrings.GetString(82368311)) 'modelo
            requestPdu.VbList.Add(ResourceStrings.GetString(82371372)) 'bandejas
            requestPdu.VbList.Add(ResourceStrings.GetString(82439233)) 'contador total impresao - leiturageral
            requestPdu.VbList.Add(ResourceStrings.GetString(82442456)) 'contador impressoes colorida | preto e branco
            requestPdu.VbList.Add(ResourceStrings.GetString(82436187)) 'cor do toner
            requestPdu.VbList.Add(ResourceStrings.GetString(82436163)) 'cor do toner
            requestPdu.VbList.Add(ResourceStrings.GetString(82442432)) 'serial do toner
            'Make the request 
            Try
                result = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            tonerSerialName = String.Empty
            tonerSerialCode = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Select Case tonerSerialCode
                Case ResourceStrings.GetString(82437027) : tonerSerialName = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019) : tonerSerialName = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011) : tonerSerialName = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003) : tonerSerialName = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995) : tonerSerialName = ResourceStrings.GetString(82436943)
            End Select

            deviceInfo = ResourceStrings.GetString(82433432)

            '----------- CORREÇÃO DA DESCRIÇÃO DO TONER -------------------
            statusValue = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim

            'pega apenas a descricao do toner
            tonerDescription = Microsoft.VisualBasic.Left(HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim.Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty)).Trim, 10)
            '    '-------------------------------------------------------------
            Dim colorCounter As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim
            Dim totalCounter As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim
            Dim tonerColor1 As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty)).Trim
            Dim tonerColor2 As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty)).Trim
            Dim trayInfo As String = Microsoft.VisualBasic.Left(HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim.Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty)).Trim, 12)

            pageCount = 0
            colorPages = 0
            monoPages = 0
            xmlDoc = New XmlDocument()
            xmlDoc.XmlResolver = Nothing
            xmlDoc.Load(ResourceStrings.GetString(82381403) & ip & ResourceStrings.GetString(82370850))

            listNamespaces = New XmlNamespaceManager(xmlDoc.NameTable)
            itemNamespaces = New XmlNamespaceManager(xmlDoc.NameTable)
            listNamespaces.AddNamespace(ResourceStrings.GetString(82371785), ResourceStrings.GetString(82371781))
            itemNamespaces.AddNamespace(ResourceStrings.GetString(82371697), ResourceStrings.GetString(82371688))

            For Each node As XmlNode In xmlDoc.SelectNodes(ResourceStrings.GetString(82371638), listNamespaces)
                pageCount = CInt(node.SelectSingleNode(ResourceStrings.GetString(82372088), itemNamespaces).InnerText)
                colorPages = CInt(node.SelectSingleNode(ResourceStrings.GetString(82372066), itemNamespaces).InnerText)
                monoPages = CInt(node.SelectSingleNode(ResourceStrings.GetString(82372035), itemNamespaces).InnerText)
            Next

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & tonerDescription & ResourceStrings.GetString(82436922) & CStr(pageCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & tonerDescription & ResourceStrings.GetString(82443894) & CStr(colorPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readDate & ResourceStrings.GetString(82438990) & tonerDescription & ResourceStrings.GetString(82443870) & CStr(monoPages))

            Me.Alertas = Me.GetDeviceAlerts(ip, community, version)
            Me.Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, tonerDescription, _deviceName, _deviceSerial, pageCount)
            Try
                Call WriteXMLData(ip, community, version, deviceInfo, statusValue, tonerDescription, readDate)
                Call SaveInventoryReport(_deviceName, _deviceSerial, readDate, deviceInfo, statusValue, tonerDescription, trayInfo, colorCounter, tonerSerialName, tonerColor2, tonerColor1, ip, totalCounter, branchCode, documentCode)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                Call GravaLogError()
            End Try

        Catch ex As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82391955))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            Call GravaLogError()
        End Try

    End Sub

#End Region

End Class
