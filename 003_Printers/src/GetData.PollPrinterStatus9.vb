Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Xml
Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Variables"
#End Region

#Region "PollPrinterStatus9"
    ''' <summary>
    ''' Reads the printer data by SNMP and from its web status page
    ''' </summary>
    Private Sub PollPrinterStatus9(ByVal network As String, ByVal readcom As String, ByVal versionsnmp As String, ByVal boolean_for_store_XMLData As Boolean)
        _logger.TraceLog(ResourceStrings.GetString(82319491) & network, vbCrLf & "getHP_Toner_XML")
        Try
            Dim oReplyStr As OctetString = New OctetString(readcom)
            Dim result As Object
            ' Construct agent parameters
            Dim aparam As AgentParameters = New AgentParameters(oReplyStr)
            Dim reportField1 As String = ResourceStrings.GetString(82439336)
            Dim reportField2 As String = ResourceStrings.GetString(82437233)
            Dim totaldate As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim reportTime As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            Select Case versionsnmp.ToUpper().Trim()
                Case "V1"
                    ' Set SNMP version to 1 (or 2)
                    aparam.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case "V2"
                    ' Set SNMP version to 1 (or 2)
                    aparam.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case "V3"
                    aparam.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select
            ' Construct target
            Dim ipaddr As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(network)
            Dim target As UdpTarget = New UdpTarget(CType(ipaddr, System.Net.IPAddress), 161, 2000, 1)
            ' Pdu class used for all requests
            Dim pdu As Pdu = New Pdu(PduType.Get)
            'HP NETWORKS DATA
            pdu.VbList.Add("1.3.6.1.2.1.1.2.0")
            pdu.VbList.Add("1.3.6.1.2.1.1.5.0")
            pdu.VbList.Add("1.3.6.1.2.1.1.1.0")
            pdu.VbList.Add("1.3.6.1.2.1.43.5.1.1.1.1")
            pdu.VbList.Add("1.3.6.1.2.1.43.5.1.1.16.1")
            pdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.1")
            'HP NETWORKS DATA
            Try
                result = target.Request(pdu, aparam)
            Finally
                target.Close()
            End Try
            Dim oid As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim value As String = ResourceStrings.GetString(82433432)
            Dim serialnumber As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim totalcopies As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim model As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim blackToner As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            _logger.TraceLog(ResourceStrings.GetString(82319491) & network, oid)
            _logger.TraceLog(ResourceStrings.GetString(82319491) & network, value)
            _logger.TraceLog(ResourceStrings.GetString(82319491) & network, serialnumber)
            _logger.TraceLog(ResourceStrings.GetString(82319491) & network, totalcopies)
            _logger.TraceLog(ResourceStrings.GetString(82319491) & network, model)
            _logger.TraceLog(ResourceStrings.GetString(82319491) & network, blackToner)
            Dim typeMedia As String = String.Empty
            Dim typeMediaF As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            Select Case typeMediaF
                Case "3"
                    typeMedia = "A4"
                    Exit Select
                Case "4"
                    typeMedia = "LETTER"
                    Exit Select
                Case "6"
                    typeMedia = "LEGAL"
                    Exit Select
                Case "7"
                    typeMedia = "EXECUTIVE"
                    Exit Select
                Case ResourceStrings.GetString(82436995)
                    typeMedia = ResourceStrings.GetString(82436943)
                    Exit Select
            End Select

            _logger.TraceLog(ResourceStrings.GetString(82319491) & network, typeMedia)

            Try
                Dim total As Integer = 0
                Dim pages As Integer = 0
                Dim paperTray As Integer = 0
                Dim paperTrayExt As Integer = 0
                Dim altTotal As Integer = 0

                Dim printTotal As Integer = QueryValueInt(network, readcom, versionsnmp, ResourceStrings.GetString(82372749))

                Dim client As WebClient = New DeviceWebClient(Function(sender, certificate, chain, policyErrors) policyErrors = SslPolicyErrors.None OrElse (TypeOf sender Is HttpWebRequest AndAlso String.Equals(DirectCast(sender, HttpWebRequest).RequestUri.Host, network, StringComparison.OrdinalIgnoreCase)))
                Dim statusPage As String
                Try
                    statusPage = client.DownloadString(ResourceStrings.GetString(82381403) & network & ResourceStrings.GetString(82370850))
                Finally
                    client.Dispose()
                End Try

                If Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False) Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))
                End If

                Dim filePath As String = My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & network & ResourceStrings.GetString(82402613) & Format(DateTime.Now, ResourceStrings.GetString(82374233)) & ResourceStrings.GetString(82414409)
                Try
                File.WriteAllText(filePath, statusPage.Replace(ResourceStrings.GetString(82374220), String.Empty).Replace(ResourceStrings.GetString(82370823), String.Empty))

                Dim xmlDoc As XmlDocument = New XmlDocument()
                xmlDoc.XmlResolver = Nothing
                xmlDoc.Load(filePath)

                total = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)

                Try
                    altTotal = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371193)).ChildNodes(0).InnerText)
                Catch
                End Try

                Try
                    paperTray = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                Catch
                End Try

                Try
                    If _deviceName.Equals(ResourceStrings.GetString(82406358)) Then
                        paperTrayExt = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371112)).SelectSingleNode(ResourceStrings.GetString(82378647)).InnerText) + CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371112)).SelectSingleNode(ResourceStrings.GetString(82378663)).InnerText)
                    Else
                        paperTrayExt = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371112)).SelectSingleNode(ResourceStrings.GetString(82374835)).InnerText) + CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371112)).SelectSingleNode(ResourceStrings.GetString(82374811)).InnerText)
                    End If
                Catch
                End Try

                If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82382441)) And total < altTotal Then
                    total = altTotal
                End If

                If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82388431)) And total < altTotal Then
                    total = altTotal
                End If

                If _deviceName.Equals(ResourceStrings.GetString(82405448)) Then
                    total = total + printTotal
                End If

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & totaldate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & CStr(total))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & totaldate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437526) & CStr(paperTray))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & totaldate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437485) & CStr(paperTrayExt))

                If _deviceName.Equals(ResourceStrings.GetString(82405448)) Then
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & totaldate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82390642) & CStr(printTotal))
                End If

                Finally
                    File.Delete(filePath)
                End Try

                HP_Toner_LaserJet_XML(network, reportTime, oid, model, total, pages)
                WriteXMLData(network, readcom, versionsnmp, value, oid, model, totaldate)
                SaveInventoryReport(_deviceName, _deviceSerial, totaldate, value, oid, model, blackToner, totalcopies, typeMedia, String.Empty, String.Empty, network, serialnumber, reportField1, reportField2)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82319491) & network, ResourceStrings.GetString(82371497) & ex.Message)
            End Try
        Catch ex As SnmpException    ' SNMP agent responced with Report PDU
            _logger.TraceLog(ResourceStrings.GetString(82319491) & network, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82319491) & network, ex.Message)
        End Try
    End Sub

#End Region


End Class
