Imports System.Data
Imports System.Data.SqlClient
Imports System.Text
Imports SnmpSharpNet
Imports System.Threading.Thread
Imports System.Xml
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Collections.Generic
Imports Printers.SystemVars
Imports Printers.ConnBD

Partial Public Class GetData

    Private Shared ReadOnly _deviceWebHosts As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    Private Shared Function ValidatePollDevice3Certificate(ByVal sender As Object, ByVal certificate As X509Certificate, ByVal chain As X509Chain, ByVal errors As SslPolicyErrors) As Boolean
        If errors = SslPolicyErrors.None Then Return True
        Dim request As HttpWebRequest = TryCast(sender, HttpWebRequest)
        If request Is Nothing OrElse request.Address Is Nothing Then Return False
        SyncLock _deviceWebHosts
            Return _deviceWebHosts.Contains(request.Address.Host)
        End SyncLock
    End Function

#Region "Device polling"
    Private Sub PollDevice3(ByVal ipPrinter As String, ByVal Community As String, ByVal Ver As String, ByVal blnDebug As Boolean)

        _logger.TraceLog(ResourceStrings.GetString(82326386) & ipPrinter, ResourceStrings.GetString(82358185))
        Try

            Dim SeriePrinter As String
            Dim item As Object
            Dim DateOk As String
            Dim Estado As String
            Dim Previous_Scans As Integer
            Dim Printer As String
            Dim EstadoSNMP As String
            Dim website As String
            Dim DateSupply As String
            Dim Brand As String
            Dim Previous_Copies_A4 As Integer
            Dim Previous_Mono_A4 As Integer
            Dim Previous_Double_A4 As Integer
            Dim Previous_Color_A4 As Integer
            Dim myArray As ArrayList
            Dim PrinterName As String
            Dim DeviceInfo As String
            Dim tipo As String
            Dim Previous_Mono_A3 As Integer
            Dim ImageGrayscale As String = ""
            Dim ImageMax As String = ""

            DateOk = Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss")
            DateSupply = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            Printer = QueryValueText(ipPrinter, Community, Ver, "1.3.6.1.2.1.1.1.0")

            Brand = ResourceStrings.GetString(82433432)

            PrinterName = QueryValueText(ipPrinter, Community, Ver, "1.3.6.1.2.1.43.5.1.1.16.1")

            DeviceInfo = QueryValueText(ipPrinter, Community, Ver, ResourceStrings.GetString(82442456))

            SeriePrinter = HexToString(QueryValueText(ipPrinter, Community, Ver, "1.3.6.1.2.1.43.5.1.1.17.1").Replace("0x", String.Empty).Replace("0X", String.Empty).Replace(" ", String.Empty).Replace("""", String.Empty).Replace(vbCr, String.Empty))

            tipo = HexToString(QueryValueText(ipPrinter, Community, Ver, "1.3.6.1.4.1.11.2.3.9.1.1.7.0").Replace("0x", String.Empty).Replace("0X", String.Empty).Replace(" ", String.Empty).Replace("""", String.Empty).Replace(vbCr, String.Empty))

            _logger.TraceLog(ResourceStrings.GetString(82326386) & ipPrinter, Printer)
            _logger.TraceLog(ResourceStrings.GetString(82326386) & ipPrinter, Brand)
            _logger.TraceLog(ResourceStrings.GetString(82326386) & ipPrinter, PrinterName)
            _logger.TraceLog(ResourceStrings.GetString(82326386) & ipPrinter, DeviceInfo)
            _logger.TraceLog(ResourceStrings.GetString(82326386) & ipPrinter, SeriePrinter)
            _logger.TraceLog(ResourceStrings.GetString(82326386) & ipPrinter, tipo)

            Estado = String.Empty
            EstadoSNMP = QueryValueText(ipPrinter, Community, Ver, "1.3.6.1.2.1.25.3.5.1.1.1")

            Select Case EstadoSNMP
                Case "3"
                    Estado = "0 - IDLE"
                Case "4"
                    Estado = "1 - PRINTING"
                Case "5"
                    Estado = "2 - WARMUP"
                Case "ERR_NO_EXISTE_OID_SOLICITADO"
                    Estado = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Estado = ResourceStrings.GetString(82436943)
            End Select
            _logger.TraceLog(ResourceStrings.GetString(82326386) & ipPrinter, Estado)

            Try  ' Scans / Documents

                Previous_Scans = 0
                Previous_Copies_A4 = 0
                Previous_Mono_A4 = 0
                Previous_Double_A4 = 0
                Previous_Color_A4 = 0
                Previous_Mono_A3 = 0

                Dim Scan_ADFCount As Integer = QueryValueInt(ipPrinter, Community, Ver, "1.3.6.1.2.1.44.1.1.2.1")

                Dim statusUrl As String = ResourceStrings.GetString(82381403) & ipPrinter & ResourceStrings.GetString(82375531)
                Dim statusUri As Uri = Nothing
                If Uri.TryCreate(statusUrl, UriKind.Absolute, statusUri) Then
                    SyncLock _deviceWebHosts
                        _deviceWebHosts.Add(statusUri.Host)
                    End SyncLock
                End If

                Using client As New DeviceWebClient(AddressOf ValidatePollDevice3Certificate)
                    website = client.DownloadString(statusUrl)
                End Using

                website = website.ToString.Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82319634)).Replace(Chr(34), "'"c)
                'Capturamos los datos
                _logger.TraceLog(ResourceStrings.GetString(82326386) & ipPrinter, website)

                _logger.TraceLog(ResourceStrings.GetString(82326386) & ipPrinter, "----------------------")

                'Separamos los datos a traves de las lineas
                myArray = New ArrayList
                myArray.Clear()
                myArray.AddRange(website.Split("|"c))

                For Each item In myArray
                    'Volcamos los datos en el LOG para que sea posible verlos
                    _logger.TraceLog(ResourceStrings.GetString(82326386) & item, website)

                    If item.ToString.Contains(ResourceStrings.GetString(82321349)) Then

                        Dim FullCopies As String() = item.ToString.Replace(ResourceStrings.GetString(82321349), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace("|", String.Empty).Split("."c)
                        Previous_Scans = Previous_Scans + CInt(FullCopies(0).Trim)

                    End If

                    If item.ToString.Contains(ResourceStrings.GetString(82321256)) Then
                        Dim FullCopies As String() = item.ToString.Replace(ResourceStrings.GetString(82321256), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace("|", String.Empty).Split("."c)
                        Previous_Mono_A4 = Previous_Mono_A4 + CInt(FullCopies(0).Trim)
                    End If

                    If item.ToString.Contains(ResourceStrings.GetString(82321180)) Then
                        Dim FullCopies As String() = item.ToString.Replace(ResourceStrings.GetString(82321180), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace("|", String.Empty).Split("."c)
                        Previous_Mono_A3 = Previous_Mono_A3 + CInt(FullCopies(0).Trim)
                    End If

                    If item.ToString.Contains(ResourceStrings.GetString(82317505)) Then
                        Dim FullCopies As String() = item.ToString.Replace(ResourceStrings.GetString(82317505), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace("|", String.Empty).Split("."c)
                        Previous_Copies_A4 = Previous_Copies_A4 + CInt(FullCopies(0).Trim)
                    End If

                    If item.ToString.Contains(ResourceStrings.GetString(82317779)) Then
                        Dim FullCopies As String() = item.ToString.Replace(ResourceStrings.GetString(82317779), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace("|", String.Empty).Split("."c)
                        Previous_Color_A4 = Previous_Color_A4 + CInt(FullCopies(0).Trim)
                    End If

                    If item.ToString.Contains(ResourceStrings.GetString(82320604)) Then
                        Dim FullCopies As String() = item.ToString.Replace(ResourceStrings.GetString(82320604), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace("|", String.Empty).Split("."c)
                        Previous_Double_A4 = Previous_Double_A4 + CInt(FullCopies(0).Trim)
                    End If

                Next

                _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & DateOk & "|" & SeriePrinter & ResourceStrings.GetString(82436922) & Previous_Scans)
                _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & DateOk & "|" & SeriePrinter & ResourceStrings.GetString(82437526) & Previous_Mono_A4)
                _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & DateOk & "|" & SeriePrinter & ResourceStrings.GetString(82437538) & Previous_Copies_A4)
                _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & DateOk & "|" & SeriePrinter & ResourceStrings.GetString(82380239) & Previous_Color_A4)
                _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & DateOk & "|" & SeriePrinter & ResourceStrings.GetString(82437485) & Previous_Double_A4)
                _reportLines.Add(_deviceName & "|" & _deviceSerial & "|" & DateOk & "|" & SeriePrinter & ResourceStrings.GetString(82381431) & Scan_ADFCount)

                StoreTonerPercent(ipPrinter, Community, Ver, DateSupply, Previous_Scans, 0, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, Printer, ResourceStrings.GetString(82433432), _deviceSerial, SeriePrinter)
                StoreTonerPercent(ipPrinter, Community, Ver, DateSupply, Previous_Scans, 0, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), String.Empty, _dh.Document_Feeder, _dh.Color_Na, Printer, ResourceStrings.GetString(82433432), _deviceSerial, SeriePrinter)
                StoreTonerPercent(ipPrinter, Community, Ver, DateSupply, Previous_Scans, 0, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), String.Empty, _dh.Clean_Document_Feeder_Rollers, _dh.Color_Na, Printer, ResourceStrings.GetString(82433432), _deviceSerial, SeriePrinter)

                WriteXMLData(ipPrinter, Community, Ver, Brand, Printer, SeriePrinter, DateOk) 'ESCRITURA DEL XML

                SaveInventoryReport(_deviceName, _deviceSerial, DateOk, Brand, Printer, SeriePrinter, tipo, DeviceInfo, Estado, String.Empty, String.Empty, ipPrinter, PrinterName, ImageGrayscale, ImageMax) 'SE GUARDAN LOS DATOS EN LA BBDD

                'CAPTURA DE EVENTOS
                Eventos = _deviceEvents.GetDeviceAlerts(ipPrinter, Community, Ver, SeriePrinter, _deviceName, _deviceSerial, Previous_Scans)

            Catch exC As Exception

                _logger.TraceLog(ResourceStrings.GetString(82326386) & ipPrinter, ResourceStrings.GetString(82371497) & exC.Message)

            End Try

        Catch exS As SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82326386) & ipPrinter, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82326386) & ipPrinter, exS.Message)
        End Try

    End Sub
#End Region

End Class
