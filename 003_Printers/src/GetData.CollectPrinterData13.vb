Imports System.Net
Imports System.Net.Security
Imports System.Management
Imports System.IO
Imports System.Text
Imports System.Web
Imports System.Xml
Imports System.Net.Mail
Imports System.Net.Mime
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml.Serialization
Imports System.Data.SqlClient
Imports TorneRoDataLayer
Imports TorneRo.Shared
Imports TorneRo.Shared.Interface
Imports TorneRo.Resources
Imports SnmpSharpNet
Imports SNMP = SnmpSharpNet

Partial Public Class GetData

#Region "Declarations"


#End Region


#Region "DATA RETRIEVAL"

    Private Sub CollectPrinterData13(ByVal sIpAddress As String, ByVal sCommunity As String, ByVal sSnmpVersion As String, ByVal bPrintOIDAddress As Boolean)
        _logger.TraceLog(ResourceStrings.GetString(82371544) + sIpAddress, ResourceStrings.GetString(82358185))
        Try
            Dim serial As String
            Dim result As Object

            Dim ocPhysicalserial As New OctetString(sCommunity)
            Dim params As New AgentParameters(ocPhysicalserial)
            Dim tblName As String = ResourceStrings.GetString(82443000)
            Dim tblOID As String = ResourceStrings.GetString(82439333)
            Dim GetHistoricalDateTime As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim DatabaseInsertDate As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()

            ' Set SNMP version
            Select Case sSnmpVersion.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    params.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    params.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    params.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet
            End Select

            ' Construct target
            Dim target As New UdpTarget(CType(New SNMP.IpAddress(sIpAddress), System.Net.IPAddress), 161, 2000, 1)
            Dim pdu As New Pdu(PduType.Get)

            ' you can fill value of pdu object manually.
            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82368311))
            pdu.VbList.Add(ResourceStrings.GetString(82371372))
            Try
                result = target.Request(pdu, params)
            Finally
                target.Close()
            End Try
            Dim BlackModelNumber As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim PrinterName As String = ResourceStrings.GetString(82433432)
            Dim ColorModelNumber As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim BlackTotalImpressions As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString

            serial = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim BlackTonerRemaining As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))


            _logger.TraceLog(ResourceStrings.GetString(82371544) + sIpAddress, BlackModelNumber)
            _logger.TraceLog(ResourceStrings.GetString(82371544) + sIpAddress, PrinterName)
            _logger.TraceLog(ResourceStrings.GetString(82371544) + sIpAddress, ColorModelNumber)
            _logger.TraceLog(ResourceStrings.GetString(82371544) + sIpAddress, BlackTotalImpressions)
            _logger.TraceLog(ResourceStrings.GetString(82371544) + sIpAddress, serial)
            _logger.TraceLog(ResourceStrings.GetString(82371544) + sIpAddress, BlackTonerRemaining)

            'PRINTER STATUS
            Dim PrinterStatus As String = String.Empty
            Dim StatusCode As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Select Case StatusCode
                Case ResourceStrings.GetString(82437027)
                    PrinterStatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    PrinterStatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    PrinterStatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    PrinterStatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    PrinterStatus = ResourceStrings.GetString(82436943)
            End Select
            _logger.TraceLog(ResourceStrings.GetString(82371544) + sIpAddress, PrinterStatus)

            Try

                Dim PagesLifetimeTotal As Integer = 0
                Dim PagesLifetimeBlack As Integer = 0
                Dim PagesLifetimeColor As Integer = 0
                Dim SecondTotal As Integer = 0
                Dim SecondBlack As Integer = 0
                Dim SecondColor As Integer = 0
                Dim ThirdCount As Integer = 0
                Dim FourthTotal As Integer = 0

                Dim validation As RemoteCertificateValidationCallback = Function(sender As Object, certificate As X509Certificate, chain As X509Chain, policyErrors As SslPolicyErrors)
                                                                              If policyErrors = SslPolicyErrors.None Then
                                                                                  Return True
                                                                              End If
                                                                              If TypeOf sender Is HttpWebRequest Then
                                                                                  Dim parsedAddress As System.Net.IPAddress = Nothing
                                                                                  Dim printerAddress As System.Net.IPAddress = Nothing
                                                                                  Return System.Net.IPAddress.TryParse(DirectCast(sender, HttpWebRequest).RequestUri.Host, parsedAddress) AndAlso System.Net.IPAddress.TryParse(sIpAddress, printerAddress) AndAlso parsedAddress.Equals(printerAddress)
                                                                              End If
                                                                              Return False
                                                                          End Function
                Dim client As New DeviceWebClient(validation)
                Dim reportContent As String = client.DownloadString(ResourceStrings.GetString(82381403) & sIpAddress & ResourceStrings.GetString(82370850))
                client.Dispose()
                Dim folderMissing As Boolean = Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651)).Equals(False)
                If folderMissing Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82395651))
                End If
                Dim XMLfile As String = My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & sIpAddress & ResourceStrings.GetString(82402613) & Format(DateTime.Now, ResourceStrings.GetString(82374233)) & ResourceStrings.GetString(82414409)
                Try
                File.WriteAllText(XMLfile, reportContent.Replace(ResourceStrings.GetString(82374220), String.Empty).Replace(ResourceStrings.GetString(82370823), String.Empty))
                Dim xmlDoc As New XmlDocument
                xmlDoc.XmlResolver = Nothing
                xmlDoc.Load(XMLfile)

                PagesLifetimeTotal = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                PagesLifetimeBlack = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                PagesLifetimeColor = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & GetHistoricalDateTime & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82436922) & PagesLifetimeTotal)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & GetHistoricalDateTime & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82443894) & PagesLifetimeBlack)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & GetHistoricalDateTime & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82443870) & PagesLifetimeColor)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & GetHistoricalDateTime & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82443833) & (PagesLifetimeColor + PagesLifetimeBlack))

                SecondTotal = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                SecondBlack = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                SecondColor = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & GetHistoricalDateTime & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437526) & SecondTotal)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & GetHistoricalDateTime & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82407848) & SecondBlack)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & GetHistoricalDateTime & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82407824) & SecondColor)

                ThirdCount = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371112)).SelectSingleNode(ResourceStrings.GetString(82371095)).InnerText)
                FourthTotal = CInt(xmlDoc.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371580)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & GetHistoricalDateTime & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437499) & FourthTotal)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & GetHistoricalDateTime & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437485) & ThirdCount)

                Finally
                    File.Delete(XMLfile)
                End Try

                HP_Ink_OfficeJet_MCYK_XML(sIpAddress, DatabaseInsertDate, BlackModelNumber, serial, PagesLifetimeTotal, PagesLifetimeColor)
                WriteXMLData(sIpAddress, sCommunity, sSnmpVersion, PrinterName, BlackModelNumber, serial, GetHistoricalDateTime)

                SaveInventoryReport(_deviceName, _deviceSerial, GetHistoricalDateTime, PrinterName, BlackModelNumber, serial, BlackTonerRemaining, BlackTotalImpressions, PrinterStatus, String.Empty, String.Empty, sIpAddress, ColorModelNumber, tblName, tblOID)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82371544) + sIpAddress, ResourceStrings.GetString(82371497) + ex.Message)
            End Try

        Catch ex As SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82371544) + sIpAddress, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82371544) + sIpAddress, ex.Message)
        End Try
    End Sub

#End Region

End Class
