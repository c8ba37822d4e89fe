Imports System.Xml
Imports System.Data.SqlClient
Imports System.Net.NetworkInformation
Imports System.Net
Imports System.Management
Imports System.Text.RegularExpressions
Imports System.IO.Ports
Imports System.IO
Imports System.Text
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports TorneRo.Resources.Library
Imports Microsoft.Win32
Imports SnmpSharpNet


Partial Public Class GetData

    ''' <summary>
    ''' Obtiene los contadores y atributos del dispositivo por SNMP
    ''' </summary>
    ''' <param name="Printer">Dirección IP de la impresora</param>
    ''' <param name="Community">Comunidad SNMP V1 y V2</param>
    Private Sub CollectSnmpData(ByVal Printer As String, _
                                ByVal Community As String,
                                ByVal Oids As String,
                                ByVal EnableEscan As Boolean)

        Try

            _logger.TraceLog(ResourceStrings.GetString(82431823), ResourceStrings.GetString(82379739))
            DeviceHomolog = String.Empty
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82431823), ResourceStrings.GetString(82379712))

            Dim Serial As String
            Dim FechaLectura As String
            Dim Marca As String = ResourceStrings.GetString(82433432)

            'Extrano un buen de contadores y atributos
            Dim Model As String = QueryValueText(Printer, Community, Oids, ResourceStrings.GetString(82328254))
            Serial = QueryValueText(Printer, Community, Oids, ResourceStrings.GetString(82368311))
            Dim DeviceStatus As String = QueryValueText(Printer, Community, Oids, ResourceStrings.GetString(82439233))
            Dim LifeCount As String = QueryValueText(Printer, Community, Oids, ResourceStrings.GetString(82442456))
            Dim FirmwareH As String = HexToString(QueryValueText(Printer, Community, Oids, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim PartNumberH As String = HexToString(QueryValueText(Printer, Community, Oids, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Lenguage As String = HexToString(QueryValueText(Printer, Community, Oids, ResourceStrings.GetString(82370789)).Replace(ResourceStrings.GetString(82412121), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty))
            FechaLectura = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim FechaRegistro As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim Referencia1 As String = ResourceStrings.GetString(82443000)
            Dim Referencia2 As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82431823), ResourceStrings.GetString(82379703))
            _logger.TraceLog(ResourceStrings.GetString(82431823), ResourceStrings.GetString(82379679))

            QueryValueText(Printer, Community, Oids, ResourceStrings.GetString(82442432))

            _logger.TraceLog(ResourceStrings.GetString(82431823), ResourceStrings.GetString(82379655))

            Try
                Dim Contador_Total As Integer = QueryValueInt(Printer, Community, Oids, ResourceStrings.GetString(82439498))
                ParseNumberFromBytes(QueryValueText(Printer, Community, Oids, ResourceStrings.GetString(82328201)))
                ParseNumberFromBytes(QueryValueText(Printer, Community, Oids, ResourceStrings.GetString(82328166)))
                Dim Contador_A As Integer = ParseNumberFromBytes(QueryValueText(Printer, Community, Oids, ResourceStrings.GetString(82328119)))
                ParseNumberFromBytes(QueryValueText(Printer, Community, Oids, ResourceStrings.GetString(82328071)))
                ParseNumberFromBytes(QueryValueText(Printer, Community, Oids, ResourceStrings.GetString(82328532)))
                Dim Contador_B As Integer = ParseNumberFromBytes(QueryValueText(Printer, Community, Oids, ResourceStrings.GetString(82328485)))
                Dim Contador_Principal As Integer = ParseNumberFromBytes(QueryValueText(Printer, Community, Oids, ResourceStrings.GetString(82328437)))
                Dim Contador_C As Integer = ParseNumberFromBytes(QueryValueText(Printer, Community, Oids, ResourceStrings.GetString(82328387)))
                Dim Contador_Secundario As Integer = ParseNumberFromBytes(QueryValueText(Printer, Community, Oids, ResourceStrings.GetString(82328350)))
                Dim Contador_D As Integer = ParseNumberFromBytes(QueryValueText(Printer, Community, Oids, ResourceStrings.GetString(82328813)))
                Dim Contador_E As Integer = QueryValueInt(Printer, Community, Oids, ResourceStrings.GetString(82328763))
                Dim Contador_F As Integer = ParseNumberFromBytes(QueryValueText(Printer, Community, Oids, ResourceStrings.GetString(82328713)))
                ParseNumberFromBytes(QueryValueText(Printer, Community, Oids, ResourceStrings.GetString(82328665)))
                ParseNumberFromBytes(QueryValueText(Printer, Community, Oids, ResourceStrings.GetString(82328630)))

                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + FechaLectura + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82436922) + CType(Contador_Principal, String))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + FechaLectura + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82443894) + CType(Contador_C, String))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + FechaLectura + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82443870) + CType(Contador_Secundario, String))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + FechaLectura + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82437538) + CType(Contador_B, String))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + FechaLectura + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82437526) + CType(Contador_A, String))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + FechaLectura + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82437499) + CType(Contador_F, String))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + FechaLectura + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82328583) + CType(Contador_D, String))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + FechaLectura + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82390642) + CType(Contador_E, String))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + FechaLectura + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82381431) + CType(Contador_Total, String))

                StoreTonerPercent(Printer, Community, Oids, FechaRegistro, Contador_Principal, Contador_Secundario, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), String.Empty, _dh.Toner, _dh.Color_Black, Model, Marca, _deviceSerial, Serial)
                StoreTonerPercent(Printer, Community, Oids, FechaRegistro, Contador_Principal, Contador_Secundario, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), String.Empty, _dh.Toner, _dh.Color_Cyan, Model, Marca, _deviceSerial, Serial)
                StoreTonerPercent(Printer, Community, Oids, FechaRegistro, Contador_Principal, Contador_Secundario, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), String.Empty, _dh.Toner, _dh.Color_Magenta, Model, Marca, _deviceSerial, Serial)
                StoreTonerPercent(Printer, Community, Oids, FechaRegistro, Contador_Principal, Contador_Secundario, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), String.Empty, _dh.Toner, _dh.Color_Yellow, Model, Marca, _deviceSerial, Serial)

                Alertas = GetDeviceAlerts(Printer, Community, Oids)
                Eventos = _deviceEvents.GetDeviceAlerts(Printer, Community, Oids, Serial, _deviceName, _deviceSerial, Contador_Principal)
                WriteXMLData(Printer, Community, Oids, Marca, Model, Serial, FechaLectura)
                SaveInventoryReport(_deviceName, _deviceSerial, FechaLectura, Marca, Model, Serial, Lenguage, LifeCount, String.Empty, FirmwareH.Replace(","c, "#"c), PartNumberH.Replace(","c, "#"c), Printer, DeviceStatus.Replace(","c, "#"c), Referencia1, Referencia2)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82431823), ResourceStrings.GetString(82319531) + ex.Message)
            End Try

        Catch ex As SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82431823), ResourceStrings.GetString(82379631) + ex.Message)
        End Try
    End Sub

    Private Sub CollectXmlData(ByVal Printer As String, _
                               ByVal Community As String,
                               ByVal Oids As String,
                               ByVal EnableEscan As Boolean)

        Try

            _logger.TraceLog(ResourceStrings.GetString(82428372), ResourceStrings.GetString(82379739))
            DeviceHomolog = String.Empty
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82428372), ResourceStrings.GetString(82379712))

            Dim Marca As String = ResourceStrings.GetString(82433432)

            'Extrano un buen de contadores y atributos
            Dim Model As String = HexToString(QueryValueText(Printer, Community, Oids, ResourceStrings.GetString(82328254)).Replace(ResourceStrings.GetString(82412121), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty))
            Dim Serial As String = HexToString(QueryValueText(Printer, Community, Oids, ResourceStrings.GetString(82368311)).Replace(ResourceStrings.GetString(82412121), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty))
            Dim DeviceStatus As String = QueryValueText(Printer, Community, Oids, ResourceStrings.GetString(82439233))
            Dim LifeCount As String = QueryValueText(Printer, Community, Oids, ResourceStrings.GetString(82442456))
            Dim FirmwareH As String = HexToString(QueryValueText(Printer, Community, Oids, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim PartNumberH As String = HexToString(QueryValueText(Printer, Community, Oids, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Lenguage As String = HexToString(QueryValueText(Printer, Community, Oids, ResourceStrings.GetString(82370789)).Replace(ResourceStrings.GetString(82412121), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty))
            Dim FechaLectura As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim FechaRegistro As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim Referencia1 As String = ResourceStrings.GetString(82443000)
            Dim Referencia2 As String = ResourceStrings.GetString(82437233)
            Model = Regex.Replace(Model, ResourceStrings.GetString(82329057), String.Empty).Trim
            Serial = Regex.Replace(Serial, ResourceStrings.GetString(82406660), String.Empty)

            _logger.TraceLog(ResourceStrings.GetString(82428372), ResourceStrings.GetString(82379703))
            _logger.TraceLog(ResourceStrings.GetString(82428372), ResourceStrings.GetString(82379679))

            QueryValueText(Printer, Community, Oids, ResourceStrings.GetString(82442432))

            _logger.TraceLog(ResourceStrings.GetString(82428372), ResourceStrings.GetString(82379655))

            Try
                Dim Contador_Total As Integer = QueryValueInt(Printer, Community, Oids, ResourceStrings.GetString(82439498))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + FechaLectura + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82381431) + CType(Contador_Total, String))
                StoreTonerPercent(Printer, Community, Oids, FechaRegistro, Contador_Total, Contador_Total, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), String.Empty, _dh.Toner, _dh.Color_Black, Model, Marca, _deviceSerial, Serial)

                Try
                    Dim Contador_A As Integer = 0
                    Dim Contador_B As Integer = 0
                    Dim Contador_C As Integer = 0
                    Dim Contador_D As Integer = 0

                    Dim validation As RemoteCertificateValidationCallback =
                        Function(sender As Object, certificate As X509Certificate, chain As X509Chain, errors As SslPolicyErrors)
                            If errors = SslPolicyErrors.None Then
                                Return True
                            End If
                            Dim request As HttpWebRequest = TryCast(sender, HttpWebRequest)
                            Return request IsNot Nothing AndAlso String.Equals(request.RequestUri.Host, Printer, StringComparison.OrdinalIgnoreCase) AndAlso (request.RequestUri.HostNameType = UriHostNameType.IPv4 OrElse request.RequestUri.HostNameType = UriHostNameType.IPv6)
                        End Function

                    Dim Cliente As WebClient = New DeviceWebClient(validation)
                    Dim Pagina As String = Cliente.DownloadString(ResourceStrings.GetString(82381403) + Printer + ResourceStrings.GetString(82370850))
                    Cliente.Dispose()

                    If Directory.Exists(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82395651)).Equals(False) Then
                        Directory.CreateDirectory(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82395651))
                    End If

                    Dim Archivo As String = My.Application.Info.DirectoryPath + ResourceStrings.GetString(82396135) + Printer + ResourceStrings.GetString(82402613) + Format(DateTime.Now, ResourceStrings.GetString(82374233)) + ResourceStrings.GetString(82414409)
                    Try
                    File.WriteAllText(Archivo, Pagina.Replace(ResourceStrings.GetString(82374220), String.Empty).Replace(ResourceStrings.GetString(82370823), String.Empty))

                    Dim Documento As XmlDocument = New XmlDocument()
                    Documento.XmlResolver = Nothing
                    Documento.Load(Archivo)

                    Contador_A = CInt(Documento.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + FechaLectura + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82436922) + CType(Contador_A, String))

                    Try
                        Contador_B = CInt(Documento.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                        _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + FechaLectura + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82437526) + CType(Contador_B, String))
                    Catch ex As Exception
                    End Try

                    Try
                        Contador_C = CInt(Documento.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82371112)).SelectSingleNode(ResourceStrings.GetString(82371095)).InnerText)
                        _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + FechaLectura + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82437485) + CType(Contador_C, String))
                    Catch ex As Exception
                    End Try

                    Try
                        Contador_D = CInt(Documento.SelectSingleNode(ResourceStrings.GetString(82371314)).SelectSingleNode(ResourceStrings.GetString(82329045)).SelectSingleNode(ResourceStrings.GetString(82378647)).InnerText)
                        _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + FechaLectura + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82329022) + CType(Contador_D, String))
                    Catch ex As Exception
                    End Try

                    Finally
                        File.Delete(Archivo)
                    End Try

                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82328984) + Printer, ResourceStrings.GetString(82371497) + ex.Message)
                End Try

                Alertas = GetDeviceAlerts(Printer, Community, Oids)
                Eventos = _deviceEvents.GetDeviceAlerts(Printer, Community, Oids, Serial, _deviceName, _deviceSerial, Contador_Total)
                WriteXMLData(Printer, Community, Oids, Marca, Model, Serial, FechaLectura)
                SaveInventoryReport(_deviceName, _deviceSerial, FechaLectura, Marca, Model, Serial, Lenguage, LifeCount, String.Empty, FirmwareH.Replace(","c, "#"c), PartNumberH.Replace(","c, "#"c), Printer, DeviceStatus.Replace(","c, "#"c), Referencia1, Referencia2)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82428372), ResourceStrings.GetString(82319531) + ex.Message)
            End Try

        Catch ex As SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82428372), ResourceStrings.GetString(82379631) + ex.Message)
        End Try
    End Sub
End Class
