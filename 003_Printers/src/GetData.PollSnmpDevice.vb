Imports System.Security.Cryptography
Imports System.Text
Imports TorneRo.Resources.Library
Imports TorneRo.Resources.Library.Printers
Imports System.Data.SqlClient
Imports System.Management
Imports System.ServiceProcess
Imports System.Net
Imports System.Xml.Serialization
Imports System.Data.OleDb
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Lexmark"
    Private Sub PollSnmpDevice(ByVal strip As String, ByVal strComm As String, ByVal ver As String)
        Try
            Dim param = New OctetString(strComm)
            Dim agent = New AgentParameters(param)
            Dim strXmlTag = ResourceStrings.GetString(82439336), strXmlGroup = ResourceStrings.GetString(82437233)
            Dim dataHora = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim hora = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            _detailLines.Clear()

            Dim result As Object
            Select Case ver.ToUpper().Trim
                Case ResourceStrings.GetString(82414588)
                    agent.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agent.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agent.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select

            Dim agentip = New SnmpSharpNet.IpAddress(strip)
            Dim target = New UdpTarget(agentip, 161, 2000, 1)
            Dim pdu = New Pdu(PduType.Get)
            pdu.VbList.Add(ResourceStrings.GetString(82433742))
            pdu.VbList.Add(ResourceStrings.GetString(82439309))
            pdu.VbList.Add(ResourceStrings.GetString(82439279))
            pdu.VbList.Add(ResourceStrings.GetString(82436187))
            pdu.VbList.Add(ResourceStrings.GetString(82439233))
            pdu.VbList.Add(ResourceStrings.GetString(82436163))
            pdu.VbList.Add(ResourceStrings.GetString(82442456))
            pdu.VbList.Add(ResourceStrings.GetString(82444192))
            pdu.VbList.Add(ResourceStrings.GetString(82379559))
            pdu.VbList.Add(ResourceStrings.GetString(82379559))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82439468))
            pdu.VbList.Add(ResourceStrings.GetString(82436577))
            pdu.VbList.Add(ResourceStrings.GetString(82439425))
            pdu.VbList.Add(ResourceStrings.GetString(82439906))
            pdu.VbList.Add(ResourceStrings.GetString(82439879))
            pdu.VbList.Add(ResourceStrings.GetString(82436427))
            pdu.VbList.Add(ResourceStrings.GetString(82439832))
            pdu.VbList.Add(ResourceStrings.GetString(82439805))
            pdu.VbList.Add(ResourceStrings.GetString(82439774))
            pdu.VbList.Add(ResourceStrings.GetString(82436789))
            pdu.VbList.Add(ResourceStrings.GetString(82439731))
            pdu.VbList.Add(ResourceStrings.GetString(82439700))

            Try
                result = target.Request(pdu, agent)
            Finally
                target.Close()
            End Try
            Dim DeviceSN = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim ModeloNome = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim strWebMPCNet = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim strPcName = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim DeviceLocation = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim contador_P_B As String = String.Empty
            Dim contador_Color As String = String.Empty
            Try
                contador_P_B = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()).ToString()
            Catch
                contador_P_B = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            End Try
            Try
                contador_Color = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString()).ToString()
            Catch
                contador_Color = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            End Try

            Dim contador_Total_Impressoes As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim contador_Total_Copias As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim contador_total_Scaneamento As Integer = contador_Total_Impressoes - contador_Total_Copias

            Dim intHiPB = 0
            For intRow = 1 To 100
                intHiPB += QueryValueInt(strip, strComm, ver, ResourceStrings.GetString(82440447) + CStr(intRow))
            Next
            Dim suprimento_Level_Status As String = String.Empty
            Dim SuprimentoStatus = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Select Case SuprimentoStatus
                Case ResourceStrings.GetString(82437027)
                    suprimento_Level_Status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    suprimento_Level_Status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    suprimento_Level_Status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    suprimento_Level_Status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    suprimento_Level_Status = ResourceStrings.GetString(82436943)
            End Select

            Dim serv_location = ResourceStrings.GetString(82439669)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dataHora + ResourceStrings.GetString(82438990) + ModeloNome + ResourceStrings.GetString(82436922) + contador_Total_Impressoes.ToString())
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dataHora + ResourceStrings.GetString(82438990) + ModeloNome + ResourceStrings.GetString(82437538) + contador_total_Scaneamento.ToString())
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dataHora + ResourceStrings.GetString(82438990) + ModeloNome + ResourceStrings.GetString(82437526) + contador_Total_Copias.ToString())
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dataHora + ResourceStrings.GetString(82438990) + ModeloNome + ResourceStrings.GetString(82437485) + intHiPB.ToString())

            LexmarkGetCounters_sheets(strip, ver, strComm, _deviceName, _deviceSerial, dataHora, ModeloNome)

            PollSnmpDevice(strip, strComm, ver, hora, contador_Total_Impressoes, contador_Total_Impressoes, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82436577), _dh.ADF_Kit, _dh.Color_Na, DeviceSN, ResourceStrings.GetString(82439669), _deviceSerial, ModeloNome)
            PollSnmpDevice(strip, strComm, ver, hora, contador_Total_Impressoes, contador_Total_Impressoes, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), ResourceStrings.GetString(82436427), _dh.Drum_Photoconductor, _dh.Color_Na, DeviceSN, ResourceStrings.GetString(82439669), _deviceSerial, ModeloNome)
            PollSnmpDevice(strip, strComm, ver, hora, contador_Total_Impressoes, contador_Total_Impressoes, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), ResourceStrings.GetString(82436789), _dh.Toner, _dh.Color_Black, DeviceSN, ResourceStrings.GetString(82439669), _deviceSerial, ModeloNome)
            PollSnmpDevice(strip, strComm, ver, hora, contador_Total_Impressoes, contador_Total_Impressoes, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), ResourceStrings.GetString(82436639), _dh.Maintenance_Kit, _dh.Color_Na, DeviceSN, ResourceStrings.GetString(82439669), _deviceSerial, ModeloNome)

            Try
                WriteXMLData(strip, strComm, ver, serv_location, DeviceSN, ModeloNome, dataHora)
                SaveInventoryReport(_deviceName, _deviceSerial, dataHora, serv_location, DeviceSN, ModeloNome, strWebMPCNet, DeviceLocation, suprimento_Level_Status, contador_Color, contador_P_B, strip, strPcName, strXmlTag, strXmlGroup)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Alertas = GetDeviceAlerts(strip, strComm, ver)
            Eventos = _deviceEvents.GetDeviceAlerts(strip, strComm, ver, ModeloNome, _deviceName, _deviceSerial, contador_Total_Impressoes)
            DeviceHomolog = ResourceStrings.GetString(82433038)
        Catch e As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82437835))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + strip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + e.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    Private Sub PollDeviceCounters(ByVal strip As String, ByVal strComm As String, ByVal ver As String)
        Try
            Dim strXmlTag = ResourceStrings.GetString(82443000), strXmlGroup = ResourceStrings.GetString(82437233)
            Dim dataHora = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim hora = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            _detailLines.Clear()
            Dim DeviceSN As String = QueryValueText(strip, strComm, ver, ResourceStrings.GetString(82433742))
            Dim ModeloNome As String = QueryValueText(strip, strComm, ver, ResourceStrings.GetString(82439309))
            Dim strWebMPCNet As String = QueryValueText(strip, strComm, ver, ResourceStrings.GetString(82439279))
            Dim strPcName As String = QueryValueText(strip, strComm, ver, ResourceStrings.GetString(82439233))
            Dim DeviceLocation As String = QueryValueText(strip, strComm, ver, ResourceStrings.GetString(82442456))
            Dim contador_P_B As String = String.Empty
            Dim contador_Color As String = String.Empty

            Dim contador_Total_Impressoes As Integer = QueryValueInt(strip, strComm, ver, ResourceStrings.GetString(82444192))
            Dim contador_Total_Copias As Integer = QueryValueInt(strip, strComm, ver, ResourceStrings.GetString(82440652))
            Dim contador_total_Scaneamento As Integer = contador_Total_Impressoes - contador_Total_Copias
            Dim intHiPB = 0
            For intRow = 1 To 150
                Dim strValue As String = QueryValueText(strip, strComm, ver, ResourceStrings.GetString(82440447) & CStr(intRow))
                Try
                    intHiPB += CInt(strValue)
                Catch
                    Exit For
                End Try
            Next

            Dim suprimento_Level_Status As String = String.Empty
            Dim SuprimentoStatus As String = QueryValueText(strip, strComm, ver, ResourceStrings.GetString(82442432))
            Select Case SuprimentoStatus
                Case ResourceStrings.GetString(82437027)
                    suprimento_Level_Status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    suprimento_Level_Status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    suprimento_Level_Status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    suprimento_Level_Status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    suprimento_Level_Status = ResourceStrings.GetString(82436943)
            End Select

            Dim serv_location = ResourceStrings.GetString(82439669)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & ModeloNome & ResourceStrings.GetString(82436922) & contador_Total_Impressoes.ToString())
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & ModeloNome & ResourceStrings.GetString(82443894) & contador_total_Scaneamento.ToString())
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & ModeloNome & ResourceStrings.GetString(82443870) & contador_Total_Copias.ToString())
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataHora & ResourceStrings.GetString(82438990) & ModeloNome & ResourceStrings.GetString(82437485) & intHiPB.ToString())

            LexmarkGetCounters_sheets(strip, ver, strComm, _deviceName, _deviceSerial, dataHora, ModeloNome)

            PollSnmpDevice(strip, strComm, ver, hora, contador_Total_Impressoes, contador_Total_Copias, ResourceStrings.GetString(82436107), ResourceStrings.GetString(82436551), ResourceStrings.GetString(82436508), ResourceStrings.GetString(82436577), _dh.Toner, _dh.Color_Black, DeviceSN, serv_location, _deviceSerial, ModeloNome)
            PollSnmpDevice(strip, strComm, ver, hora, contador_Total_Impressoes, contador_Total_Copias, ResourceStrings.GetString(82436469), ResourceStrings.GetString(82436385), ResourceStrings.GetString(82436358), ResourceStrings.GetString(82436427), _dh.Toner, _dh.Color_Cyan, DeviceSN, serv_location, _deviceSerial, ModeloNome)
            PollSnmpDevice(strip, strComm, ver, hora, contador_Total_Impressoes, contador_Total_Copias, ResourceStrings.GetString(82440458), ResourceStrings.GetString(82440902), ResourceStrings.GetString(82440863), ResourceStrings.GetString(82442796), _dh.Toner, _dh.Color_Magenta, DeviceSN, serv_location, _deviceSerial, ModeloNome)
            PollSnmpDevice(strip, strComm, ver, hora, contador_Total_Impressoes, contador_Total_Copias, ResourceStrings.GetString(82441016), ResourceStrings.GetString(82441460), ResourceStrings.GetString(82441421), ResourceStrings.GetString(82443392), _dh.Toner, _dh.Color_Yellow, DeviceSN, serv_location, _deviceSerial, ModeloNome)
            PollSnmpDevice(strip, strComm, ver, hora, contador_Total_Impressoes, contador_Total_Copias, ResourceStrings.GetString(82436831), ResourceStrings.GetString(82436747), ResourceStrings.GetString(82436704), ResourceStrings.GetString(82436789), _dh.TransferModule, _dh.Color_Na, DeviceSN, serv_location, _deviceSerial, ModeloNome)
            PollSnmpDevice(strip, strComm, ver, hora, contador_Total_Impressoes, contador_Total_Copias, ResourceStrings.GetString(82440458), ResourceStrings.GetString(82440902), ResourceStrings.GetString(82440863), ResourceStrings.GetString(82442796), _dh.Imaging_Kit, _dh.Color_Na, DeviceSN, serv_location, _deviceSerial, ModeloNome)
            PollSnmpDevice(strip, strComm, ver, hora, contador_Total_Impressoes, contador_Total_Copias, ResourceStrings.GetString(82440820), ResourceStrings.GetString(82440736), ResourceStrings.GetString(82441209), ResourceStrings.GetString(82443160), _dh.Maintenance_Kit, _dh.Color_Na, DeviceSN, serv_location, _deviceSerial, ModeloNome)
            PollSnmpDevice(strip, strComm, ver, hora, contador_Total_Impressoes, contador_Total_Copias, ResourceStrings.GetString(82441182), ResourceStrings.GetString(82441098), ResourceStrings.GetString(82441059), ResourceStrings.GetString(82443028), _dh.Waste_Toner, _dh.Color_Na, DeviceSN, serv_location, _deviceSerial, ModeloNome)
            Try
                WriteXMLData(strip, strComm, ver, serv_location, DeviceSN, ModeloNome, dataHora)
                SaveInventoryReport(_deviceName, _deviceSerial, dataHora, serv_location, DeviceSN, ModeloNome, strWebMPCNet, DeviceLocation, suprimento_Level_Status, contador_Color, contador_P_B, strip, strPcName, strXmlTag, strXmlGroup)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Alertas = GetDeviceAlerts(strip, strComm, ver)
            Eventos = _deviceEvents.GetDeviceAlerts(strip, strComm, ver, ModeloNome, _deviceName, _deviceSerial, contador_Total_Impressoes)
        Catch e As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82380427))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + strip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + e.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

#End Region

    Public Function RequestDadosWeb(ByVal pstrURL As String) As String
        Try
            Dim client As New DeviceWebClient(Function() True)
            Dim strResult As String
            strResult = client.DownloadString(pstrURL)
            Return strResult
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

End Class
