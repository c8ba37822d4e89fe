Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Text.RegularExpressions
Imports SnmpSharpNet

Partial Public Class GetData
    Private Shared ReadOnly _printerHosts As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)


    Private Sub PollPrinter31(ByVal sIP As String, ByVal sComm As String, ByVal sVersion As String, ByVal LogAtivado As Boolean)
        DeviceHomolog = ResourceStrings.GetString(82437252)
        Try
            Dim oRequest As Object
            Dim requestPdu As Pdu
            Dim MacAddress, ephour As String
            Dim PageCount As Integer
            Dim Status, Modelo, StatusCode As String
            Dim arrData As String()
            Dim Param As AgentParameters
            Dim Marca As String
            Dim PageLines As String()
            Dim lineFilter As Regex
            Dim SupplyName, SupplyCode, s As String
            Dim TonerLevel As Integer
            Dim data_coleta, FuserName As String
            Dim FuserMax, FuserRemaining As Integer
            Dim communityString As OctetString = New OctetString(sComm)
            Param = New AgentParameters(communityString)
            Dim Ultima_alteracao As String = ResourceStrings.GetString(82439336)
            Dim Numero_serie As String = ResourceStrings.GetString(82437233)
            ephour = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            data_coleta = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            s = sVersion.ToUpper.Trim

            Select Case s
                Case ResourceStrings.GetString(82414588)
                    Param.Version = SnmpVersion.Ver1
                    oRequest = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    Param.Version = SnmpVersion.Ver2
                    oRequest = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    Param.Version = SnmpVersion.Ver3
                    oRequest = New SnmpV3Packet()
            End Select

            Dim ip As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(sIP)
            Dim Target As UdpTarget = New UdpTarget(CType(ip, System.Net.IPAddress), 161, 2000, 1)
            requestPdu = New Pdu(PduType.Get)

            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82392063))
            requestPdu.VbList.Add(ResourceStrings.GetString(82406235))
            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439184))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439468))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439425))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439906))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439879))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439832))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439805))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439774))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439731))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439700))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436187))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436163))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            Try
                oRequest = Target.Request(requestPdu, Param)
            Finally
                Target.Close()
            End Try

            Marca = ResourceStrings.GetString(82402837)
            Modelo = oRequest.Pdu.VbList(0).Value.ToString()
            Dim aux1 As String = oRequest.Pdu.VbList(2).Value.ToString().Trim()
            Dim Descricao As String = oRequest.Pdu.VbList(4).Value.ToString()
            Dim Velocidade As String = oRequest.Pdu.VbList(3).Value.ToString()
            MacAddress = oRequest.Pdu.VbList(1).Value.ToString().Trim()
            PageCount = CInt(oRequest.Pdu.VbList(5).Value.ToString())
            Dim NumeroSerie As String = HexToString(oRequest.Pdu.VbList(15).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim NomeHost As String = HexToString(oRequest.Pdu.VbList(16).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Status = String.Empty
            StatusCode = oRequest.Pdu.VbList(17).Value.ToString()

            Select Case StatusCode
                Case ResourceStrings.GetString(82437027)
                    Status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Status = ResourceStrings.GetString(82436943)
            End Select

            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ephour + ResourceStrings.GetString(82438990) + MacAddress + ResourceStrings.GetString(82436922) + CStr(PageCount))

            Try
                SyncLock _printerHosts
                    _printerHosts.Add(sIP)
                End SyncLock
                Dim client As WebClient = New DeviceWebClient(AddressOf AcceptPrinterCertificate)
                Dim pagina As String = client.DownloadString(ResourceStrings.GetString(82381403) + sIP + ResourceStrings.GetString(82406193))
                PageLines = pagina.Split(New Char() {ControlChars.Cr})
                lineFilter = New Regex(ResourceStrings.GetString(82406153))
                Dim UsageB As Integer = CInt(lineFilter.Replace(PageLines(114), String.Empty))
                Dim UsageA As Integer = CInt(lineFilter.Replace(PageLines(108), String.Empty))
                Dim UsageTotal As Integer = CInt(lineFilter.Replace(PageLines(228), String.Empty)) + CInt(lineFilter.Replace(PageLines(236), String.Empty))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ephour + ResourceStrings.GetString(82438990) + MacAddress + ResourceStrings.GetString(82406149) + CStr(UsageA))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ephour + ResourceStrings.GetString(82438990) + MacAddress + ResourceStrings.GetString(82406646) + CStr(UsageB))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ephour + ResourceStrings.GetString(82438990) + MacAddress + ResourceStrings.GetString(82406855) + CStr(UsageTotal))
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82406582))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + sIP)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Try
                Dim TonerMax As Integer = CInt(oRequest.Pdu.VbList(7).Value.ToString())
                Dim TonerRemaining As Integer = CInt(oRequest.Pdu.VbList(8).Value.ToString())
                Dim TonerExtra As String = String.Empty
                Try
                    arrData = oRequest.Pdu.VbList(6).Value.ToString().Replace(ResourceStrings.GetString(82402819), ResourceStrings.GetString(82403324)).Split(New Char() {"@"c})
                    SupplyName = arrData(0).Trim()
                    SupplyCode = arrData(1).Trim()
                Catch ex As Exception
                    SupplyName = oRequest.Pdu.VbList(6).Value.ToString()
                    SupplyCode = ResourceStrings.GetString(82406503)
                End Try
                Try
                    TonerLevel = CInt(TonerRemaining / TonerMax * 100)
                Catch ex As Exception
                    TonerLevel = 0
                End Try
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ephour + ResourceStrings.GetString(82438990) + MacAddress + ResourceStrings.GetString(82438990) + CStr(PageCount) + ResourceStrings.GetString(82438990) + SupplyName + ResourceStrings.GetString(82438990) + SupplyCode + ResourceStrings.GetString(82438990) + TonerExtra + ResourceStrings.GetString(82437433) + CStr(TonerLevel) + ResourceStrings.GetString(82436911))
                SaveSupplyLevel(_deviceName, _deviceSerial, data_coleta, Modelo, Marca, MacAddress, _dh.Toner, _dh.Color_Black, SupplyName, PageCount, SupplyCode, TonerLevel)
                FuserName = ResourceStrings.GetString(82397809)
                FuserMax = CInt(oRequest.Pdu.VbList(10).Value.ToString())
                FuserRemaining = CInt(oRequest.Pdu.VbList(11).Value.ToString())
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + ephour + ResourceStrings.GetString(82438990) + MacAddress + ResourceStrings.GetString(82438990) + CStr(PageCount) + ResourceStrings.GetString(82438990) + FuserName + ResourceStrings.GetString(82438990) + ResourceStrings.GetString(82438990) + ResourceStrings.GetString(82406857) + CStr(CInt(FuserRemaining / FuserMax * 100)) + ResourceStrings.GetString(82438990))
                SaveSupplyLevel(_deviceName, _deviceSerial, data_coleta, Modelo, Marca, MacAddress, _dh.Fuser, _dh.Color_Na, FuserName, PageCount, String.Empty, CInt(FuserRemaining / FuserMax * 100))
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82396814))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + Modelo + ResourceStrings.GetString(82414481) + sIP)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Alertas = GetDeviceAlerts(sIP, sComm, sVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(sIP, sComm, sVersion, MacAddress, _deviceName, _deviceSerial, PageCount)

            Try
                WriteXMLData(sIP, sComm, sVersion, Marca, Modelo, MacAddress, ephour)
                SaveInventoryReport(_deviceName, _deviceSerial, ephour, Marca, Modelo, MacAddress, aux1, Descricao, Status, NomeHost, NumeroSerie, sIP, Velocidade, Ultima_alteracao, Numero_serie)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + sIP)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82406582))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + sIP)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub
End Class
