Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports TorneRo.Resources.Library
Imports System.Data.SqlClient
Imports System.IO.Ports
Imports System.Xml
Imports System.Management
Imports System.IO
Imports System.Environment
Imports SnmpSharpNet
Imports System.ServiceProcess

Partial Public Class GetData


    ''' <summary>
    ''' Gets HP toner xml based data
    ''' </summary>
    ''' <param name="IpAddr">The ip address of the device</param>
    ''' <param name="Community">The community of the device</param>
    ''' <param name="SnmpVer">The firmware/smnp version of the device</param>
    Private Sub QueryPrinter2(ByVal IpAddr As String, ByVal Community As String, ByVal SnmpVer As String, ByVal FirstTimes As Boolean)
        _logger.TraceLog("GetHPTonerXMLData - " & IpAddr, "Constructing get data strings")
        Try
            Dim Octet As New OctetString(Community)
            Dim Parameters As AgentParameters = New AgentParameters(Octet)
            Dim Pkt As Object
            Dim Version As String = "V1"
            Dim ScanSource As String = ""
            Dim DateString As String = Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss")
            Dim DateStringXml As String = Format(DateTime.Now, "yyyyMMdd_HHmmss")
            _reportLines.Clear()
            Select Case SnmpVer.ToUpper.Trim
                Case "V1"
                    Parameters.Version = SnmpVersion.Ver1
                    Pkt = New SnmpV1Packet
                Case "V2"
                    Parameters.Version = SnmpVersion.Ver2
                    Pkt = New SnmpV2Packet
                Case "V3"
                    Parameters.Version = SnmpVersion.Ver3
                    Pkt = New SnmpV3Packet
            End Select
            Dim Ip As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(IpAddr)
            Dim Trgt As UdpTarget = New UdpTarget(Ip, 161, 2000, 1)
            Dim Pdu As Pdu = New Pdu(PduType.Get)
            Pdu.VbList.Add("1.3.6.1.2.1.43.10.2.1.4.1.1") 'Page count
            Pdu.VbList.Add("1.3.6.1.2.1.43.8.2.1.9.1.1")
            Pdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.6.1.1") 'Toner Colour
            Pdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.7.1.1")
            Pdu.VbList.Add("1.3.6.1.2.1.43.5.1.1.17.1") 'SERIAL NUMBER
            Pdu.VbList.Add("1.3.6.1.2.1.1.1.0") 'MODEL
            Try
                Pkt = Trgt.Request(Pdu, Parameters)
            Finally
                Trgt.Close()
            End Try
            Dim TotalPages As String = QueryValueText(IpAddr, Community, SnmpVer, "1.3.6.1.2.1.43.10.2.1.4.1.1")
            Dim SupplyType1 As String = "TONER GENERAL"
            Dim TonerColour As String = QueryValueText(IpAddr, Community, SnmpVer, "1.3.6.1.2.1.43.11.1.1.6.1.1")
            Dim TonerCapacity As String = QueryValueText(IpAddr, Community, SnmpVer, "1.3.6.1.2.1.43.11.1.1.8.1.1")
            Dim SerialNo As String = HexToString(QueryValueText(IpAddr, Community, SnmpVer, "1.3.6.1.2.1.43.5.1.1.17.1").Replace("M: HEX-STRING: ", String.Empty).Replace("M: Hex-STRING: ", String.Empty).Replace("M: STRING: ", String.Empty).Replace("M: HEX-Message: ", String.Empty).Replace("M: STRING: ", String.Empty))
            Dim ModelNo As String = HexToString(QueryValueText(IpAddr, Community, SnmpVer, "1.3.6.1.2.1.1.1.0").Replace("M: HEX-STRING: ", String.Empty).Replace("M: Hex-STRING: ", String.Empty).Replace("M: STRING: ", String.Empty).Replace("M: HEX-Message: ", String.Empty).Replace("M: STRING: ", String.Empty))
            Dim TonerAlarm As Boolean = ModelNo.Equals("noSuchObject")
            If TonerAlarm = True Then
                ModelNo = String.Empty
            End If

            _logger.TraceLog("GetHPTonerXMLData - " & IpAddr, TotalPages)
            _logger.TraceLog("GetHPTonerXMLData - " & IpAddr, SupplyType1)
            _logger.TraceLog("GetHPTonerXMLData - " & IpAddr, TonerColour)
            _logger.TraceLog("GetHPTonerXMLData - " & IpAddr, TonerCapacity)
            _logger.TraceLog("GetHPTonerXMLData - " & IpAddr, SerialNo)
            _logger.TraceLog("GetHPTonerXMLData - " & IpAddr, ModelNo)
            Dim Scantype As String = String.Empty
            Select Case SnmpVer.ToUpper.Trim
                Case "V1"
                    Scantype = "SNMP V1"
                Case "V2"
                    Scantype = "SNMP V2c"
                Case "V3"
                    Scantype = "SNMP V3"
                Case "V23"
                    Scantype = "SNMP V2c BULK"
                Case "V4"
                    Scantype = "HTTPS"
            End Select
            _logger.TraceLog("GetHPTonerXMLData - " & IpAddr, Scantype)
            Try
                Dim Bmono As Integer = 0
                Dim Bcmyk As Integer = 0
                Dim Tonerk As Integer = 0
                Dim Tonerc As Integer = 0

                'DOWNLOAD HTTPS XML DOCUMENT
                Dim certCallback As RemoteCertificateValidationCallback = New RemoteCertificateValidationCallback(
                Function(sender As Object,
                    cert As X509Certificate,
                    chain As X509Chain,
                    policyErrors As SslPolicyErrors)
                    If policyErrors = SslPolicyErrors.None Then
                        Return True
                    End If
                    Dim request As HttpWebRequest = TryCast(sender, HttpWebRequest)
                    Return request IsNot Nothing AndAlso request.RequestUri IsNot Nothing AndAlso
                        String.Equals(request.RequestUri.Scheme, Uri.UriSchemeHttps, StringComparison.OrdinalIgnoreCase) AndAlso
                        String.Equals(request.RequestUri.AbsolutePath, "/DevMgmt/ConsumableConfigDyn.xml", StringComparison.OrdinalIgnoreCase)
                End Function)

                Dim client As New DeviceWebClient(certCallback)
                Dim content As String
                Try
                    content = client.DownloadString("https://" & IpAddr & "/DevMgmt/ConsumableConfigDyn.xml")
                Finally
                    client.Dispose()
                End Try
                If Directory.Exists(My.Application.Info.DirectoryPath + "\Info") = False Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath + "\Info")
                End If
                Dim ImagePath = My.Application.Info.DirectoryPath + "\Info\" + IpAddr + "_" + Format(DateTime.Now, "yyyyMMdd_HHmmss") + ".txt"
                Try
                File.WriteAllText(ImagePath, content.Replace("</html>", String.Empty).Replace("<html>", String.Empty))
                Dim doc = New XmlDocument()
                doc.XmlResolver = Nothing
                doc.Load(ImagePath)

                'Sets the page printed
                Bmono = QueryValueInt(IpAddr, Community, SnmpVer, "1.3.6.1.2.1.43.10.2.1.4.1.1")
                Dim TonerLevel As Integer = QueryValueInt(IpAddr, Community, SnmpVer, "1.3.6.1.2.1.43.11.1.1.9.1.1")

                'Attempt to reads the total page count
                Dim Totalpages1 As Integer
                Try
                    Totalpages1 = doc.SelectSingleNode("ConsumableConfigDyn").SelectSingleNode("consumableInfo").ChildNodes(0).InnerText
                Catch ex As Exception

                End Try

                'Attempt to reads the Toner Black level
                Try
                    Tonerk = doc.SelectSingleNode("ConsumableConfigDyn").SelectSingleNode("consumableRawSupplyInfoList").SelectSingleNode("consumableLifeCountCyan").InnerText
                Catch ex As Exception

                End Try

                'Attempt to reads the Toner C level
                Try
                    Tonerc = CInt(doc.SelectSingleNode("ConsumableConfigDyn").SelectSingleNode("consumableLifeCountInfo").SelectSingleNode("consumableTotalLifeCountOfUsage").InnerText) + CInt(doc.SelectSingleNode("ConsumableConfigDyn").SelectSingleNode("consumableLifeCountInfo").SelectSingleNode("consumableTotalLifeCountOfFeeds").InnerText)
                Catch ex As Exception
                End Try


                If Me._deviceName.ToUpper.Equals("KONICAMINOLTA") = True And Bmono < Totalpages1 Then
                    Bmono = Totalpages1
                End If

                If Me._deviceName.ToUpper.Equals("MINOLTA CLIENT") = True And Bmono < Totalpages1 Then
                    Bmono = Totalpages1
                End If



                _reportLines.Add(Me._deviceName + "," + Me._deviceSerial + "," + DateString + "," + SerialNo + "," + SupplyType1.ToString + "," + CStr(Bmono))
                _reportLines.Add(Me._deviceName + "," + Me._deviceSerial + "," + DateString + "," + SerialNo + "," + TonerColour.ToString + "," + CStr(Tonerk))
                _reportLines.Add(Me._deviceName + "," + Me._deviceSerial + "," + DateString + "," + SerialNo + "," + TonerCapacity.ToString + "," + CStr(Tonerc))
                _reportLines.Add(Me._deviceName + "," + Me._deviceSerial + "," + DateString + "," + SerialNo + "," + CStr(TonerLevel))

                Finally
                    File.Delete(ImagePath)
                End Try

                HP_Toner_LaserJet_XML(IpAddr, DateStringXml, TotalPages, SerialNo, Bmono, Bcmyk)
                WriteXMLData(IpAddr, Community, SnmpVer, SupplyType1, TotalPages, SerialNo, DateString)
                SaveInventoryReport(Me._deviceName, Me._deviceSerial, DateString, SupplyType1, TotalPages, SerialNo, ModelNo, TonerCapacity, Scantype, String.Empty, String.Empty, IpAddr, TonerColour, Version, ScanSource)

            Catch ex As Exception
                _logger.TraceLog("UiOperations - " & IpAddr, "An error has occured with the machine below" & ex.Message)
            End Try
        Catch ex As SnmpException
            _logger.TraceLog("UiOperations - " & IpAddr, "The machine below could not be connected")
            _logger.TraceLog("UiOperations - " & IpAddr, ex.Message)
        End Try
    End Sub

End Class
