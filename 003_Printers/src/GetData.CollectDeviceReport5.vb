Option Strict Off
Option Explicit On
Imports SnmpSharpNet
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates

Partial Public Class GetData

    Private Sub CollectDeviceReport5(ByVal host As String, ByVal community As String, ByVal snmpVersion As String, ByVal detailed As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82432440), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82432440), ResourceStrings.GetString(82379712))
            Dim xDevice_SN, xDate_Format1 As String
            Dim xModo As String = ResourceStrings.GetString(82433535)
            Dim xDevice_Model As String = ResourceStrings.GetString(82432440)
            xDevice_SN = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82357710))
            Dim xDev_Total, xDev_Color As Integer
            Dim xParam, xDate_Format2, ParamAtolador As String
            Dim Supp_Udi As String = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82439233))
            Dim Supp_Udi_Tr As String = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82442456))
            Dim xOID_Oject_Desc_Trig As String = HexToString(QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim xOID_Oject_Desc_Trig_Value As String = HexToString(QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim xFwRev As String = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82357666))
            xDate_Format1 = Format$(DateTime.Now, ResourceStrings.GetString(82439080))
            xDate_Format2 = Format$(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim xID_Alerta As String = ResourceStrings.GetString(82443000)
            Dim xError_Msg As String = ResourceStrings.GetString(82437233)
            _logger.TraceLog(ResourceStrings.GetString(82432440), ResourceStrings.GetString(82379703))
            xDev_Total = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82346648))
            Dim xPages_BW As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82352634))
            xDev_Color = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82352596))
            Dim xToner_Color As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82346689))
            Dim xToner_Black As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82352558))
            Dim xToner_Magenta As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82352349))
            Dim xToner_Waste As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82355381)) + QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82355342))
            Dim xToner_Yellow As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82352505))
            Dim xDrum_Black As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82355291))
            Dim xDrum_Color As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82355253))
            Dim xDrum_Magenta As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82352467))
            _logger.TraceLog(ResourceStrings.GetString(82432440), ResourceStrings.GetString(82379679))
            xParam = String.Empty
            ParamAtolador = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82442432))
            Select Case ParamAtolador
                Case ResourceStrings.GetString(82437027)
                    xParam = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    xParam = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    xParam = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    xParam = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    xParam = ResourceStrings.GetString(82436943)
            End Select
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + xDate_Format1 + ResourceStrings.GetString(82438990) + xDevice_SN + ResourceStrings.GetString(82436922) & xDev_Total)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + xDate_Format1 + ResourceStrings.GetString(82438990) + xDevice_SN + ResourceStrings.GetString(82443870) & xDev_Color)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + xDate_Format1 + ResourceStrings.GetString(82438990) + xDevice_SN + ResourceStrings.GetString(82443894) & xPages_BW)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + xDate_Format1 + ResourceStrings.GetString(82438990) + xDevice_SN + ResourceStrings.GetString(82437526) & xToner_Black)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + xDate_Format1 + ResourceStrings.GetString(82438990) + xDevice_SN + ResourceStrings.GetString(82437538) & xToner_Color)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + xDate_Format1 + ResourceStrings.GetString(82438990) + xDevice_SN + ResourceStrings.GetString(82437499) & xToner_Magenta)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + xDate_Format1 + ResourceStrings.GetString(82438990) + xDevice_SN + ResourceStrings.GetString(82380239) & xToner_Yellow)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + xDate_Format1 + ResourceStrings.GetString(82438990) + xDevice_SN + ResourceStrings.GetString(82380222) & xDrum_Black)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + xDate_Format1 + ResourceStrings.GetString(82438990) + xDevice_SN + ResourceStrings.GetString(82380196) & xDrum_Color)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + xDate_Format1 + ResourceStrings.GetString(82438990) + xDevice_SN + ResourceStrings.GetString(82390642) & xDrum_Magenta)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + xDate_Format1 + ResourceStrings.GetString(82438990) + xDevice_SN + ResourceStrings.GetString(82437485) & xToner_Waste)
            _logger.TraceLog(ResourceStrings.GetString(82432440), ResourceStrings.GetString(82379655))
            RecordSupplyLevels(host, community, snmpVersion, xDate_Format2, xDev_Total, xDev_Color, ResourceStrings.GetString(82351658), ResourceStrings.GetString(82346378), ResourceStrings.GetString(82346378), _dh.Toner, _dh.Color_Black, xDevice_Model, xModo, _deviceSerial, xDevice_SN)
            RecordSupplyLevels(host, community, snmpVersion, xDate_Format2, xDev_Total, xDev_Color, ResourceStrings.GetString(82351621), ResourceStrings.GetString(82353042), ResourceStrings.GetString(82353042), _dh.Toner, _dh.Color_Cyan, xDevice_Model, xModo, _deviceSerial, xDevice_SN)
            RecordSupplyLevels(host, community, snmpVersion, xDate_Format2, xDev_Total, xDev_Color, ResourceStrings.GetString(82352092), ResourceStrings.GetString(82353005), ResourceStrings.GetString(82353005), _dh.Toner, _dh.Color_Magenta, xDevice_Model, xModo, _deviceSerial, xDevice_SN)
            RecordSupplyLevels(host, community, snmpVersion, xDate_Format2, xDev_Total, xDev_Color, ResourceStrings.GetString(82352055), ResourceStrings.GetString(82352964), ResourceStrings.GetString(82352964), _dh.Toner, _dh.Color_Yellow, xDevice_Model, xModo, _deviceSerial, xDevice_SN)
            RecordSupplyLevels(host, community, snmpVersion, xDate_Format2, xDev_Total, xDev_Color, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, xDevice_Model, xModo, _deviceSerial, xDevice_SN)
            Alertas = GetDeviceAlerts(host, community, snmpVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, snmpVersion, xDevice_SN, _deviceName, _deviceSerial, xDev_Total)
            Try
                WriteXMLData(host, community, snmpVersion, xModo, xDevice_Model, xDevice_SN, xDate_Format1)
                SaveInventoryReport(_deviceName, _deviceSerial, xDate_Format1, xModo, xDevice_Model, xDevice_SN, xFwRev, Supp_Udi_Tr, xParam, xOID_Oject_Desc_Trig, xOID_Oject_Desc_Trig_Value, host, Supp_Udi, xID_Alerta, xError_Msg)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format$(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format$(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                Call GravaLogError()
            End Try
        Catch ex As SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82432440), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub



    Private Sub CollectWebDeviceReport(ByVal host As String, ByVal community As String, ByVal snmpVersion As String, ByVal detailed As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82432559), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82432559), ResourceStrings.GetString(82379712))
            Dim xDevice_SN, xDate_Format1 As String
            Dim xDev_Total As Integer
            Dim xParam As String
            Dim varBIN_Levels As ArrayList
            Dim xModo As String = ResourceStrings.GetString(82433535)
            Dim xDevice_Model As String = ResourceStrings.GetString(82432559)
            xDevice_SN = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82357710))
            Dim ParamAtolador, Supp_Name, Supp_Type As String
            Dim Supp_Level_Perc As Integer
            Dim Supp_Color, xDate_Format2 As String
            Dim varPageCount As ArrayList
            Dim Supp_Stts_Desc, Supp_Stts_Code As String
            Dim xHeaderPages, xTrailerPages As Integer
            Dim oHTTPRequest As System.Net.WebClient
            Dim Supp_Udi As String = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82439233))
            Dim Supp_Udi_Tr As String = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82442456))
            Dim xOID_Oject_Desc_Trig As String = HexToString(QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim xOID_Oject_Desc_Trig_Value As String = HexToString(QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim xFwRev As String = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82357666))
            xDate_Format1 = Format$(DateTime.Now, ResourceStrings.GetString(82439080))
            xDate_Format2 = Format$(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim xID_Alerta As String = ResourceStrings.GetString(82439336)
            Dim xError_Msg As String = ResourceStrings.GetString(82437233)
            _logger.TraceLog(ResourceStrings.GetString(82432559), ResourceStrings.GetString(82379703))
            xDev_Total = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82346648))
            Dim xToner_Color As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82352349))
            Dim xToner_Black As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82352558))
            Dim xToner_Magenta As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82346456))
            xHeaderPages = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82347338))
            xTrailerPages = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82347300))
            Dim xTotalPrinted As Integer = xTrailerPages + xHeaderPages
            Dim xPageTotal As Integer = QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82346611))
            _logger.TraceLog(ResourceStrings.GetString(82432559), ResourceStrings.GetString(82379679))
            xParam = String.Empty
            ParamAtolador = QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82442432))
            Select Case ParamAtolador
                Case ResourceStrings.GetString(82437027)
                    xParam = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    xParam = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    xParam = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    xParam = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    xParam = ResourceStrings.GetString(82436943)
            End Select
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + xDate_Format1 + ResourceStrings.GetString(82438990) + xDevice_SN + ResourceStrings.GetString(82436922) & xDev_Total)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + xDate_Format1 + ResourceStrings.GetString(82438990) + xDevice_SN + ResourceStrings.GetString(82437538) & xToner_Color)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + xDate_Format1 + ResourceStrings.GetString(82438990) + xDevice_SN + ResourceStrings.GetString(82437526) & xToner_Black)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + xDate_Format1 + ResourceStrings.GetString(82438990) + xDevice_SN + ResourceStrings.GetString(82437499) & xToner_Magenta)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + xDate_Format1 + ResourceStrings.GetString(82438990) + xDevice_SN + ResourceStrings.GetString(82390642) & xPageTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + xDate_Format1 + ResourceStrings.GetString(82438990) + xDevice_SN + ResourceStrings.GetString(82437485) & xTotalPrinted)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + xDate_Format1 + ResourceStrings.GetString(82438990) + xDevice_SN + ResourceStrings.GetString(82347720) & xTrailerPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + xDate_Format1 + ResourceStrings.GetString(82438990) + xDevice_SN + ResourceStrings.GetString(82347696) & xHeaderPages)
            _logger.TraceLog(ResourceStrings.GetString(82432559), ResourceStrings.GetString(82379655))
            RecordSupplyLevels(host, community, snmpVersion, xDate_Format2, xDev_Total, xDev_Total, ResourceStrings.GetString(82351658), ResourceStrings.GetString(82346378), ResourceStrings.GetString(82346378), _dh.Toner, _dh.Color_Black, xDevice_Model, xModo, _deviceSerial, xDevice_SN)
            Try
                Dim oCertificate As RemoteCertificateValidationCallback
                oCertificate = New RemoteCertificateValidationCallback(Function(sender As Object, certificate As X509Certificate, chain As X509Chain, sslErrors As SslPolicyErrors) sslErrors = SslPolicyErrors.None OrElse (TypeOf sender Is WebRequest AndAlso String.Equals(DirectCast(sender, WebRequest).RequestUri.Host, host, StringComparison.OrdinalIgnoreCase)))
                varPageCount = New ArrayList
                varBIN_Levels = New ArrayList
                varPageCount.Clear()
                varBIN_Levels.Clear()
                oHTTPRequest = New DeviceWebClient(oCertificate)
                Try
                    varPageCount.AddRange(oHTTPRequest.DownloadString(ResourceStrings.GetString(82381403) + host + ResourceStrings.GetString(82348025)).Replace("<"c, "|"c).Replace(">"c, "|"c).Replace(ResourceStrings.GetString(82414433), String.Empty).Split("|"c))
                Finally
                    oHTTPRequest.Dispose()
                End Try
                For Each oString As Object In varPageCount
                    If oString.ToString.ToLower.StartsWith(ResourceStrings.GetString(82347987)) Then
                        Dim Bin_Levels() As String = oString.ToString.ToLower.Replace(ResourceStrings.GetString(82347966), ResourceStrings.GetString(82414465)).Split("|"c)
                        varBIN_Levels.Add(CInt(CInt(Bin_Levels(1)) / 1.6))
                    End If
                Next
                Supp_Name = ResourceStrings.GetString(82347949)
                Supp_Stts_Desc = String.Empty
                Supp_Stts_Code = String.Empty
                Supp_Type = _dh.Drum_Photoconductor
                Supp_Level_Perc = CInt(varBIN_Levels(varBIN_Levels.Count - 2))
                Supp_Color = _dh.Color_Black
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + xDate_Format1 + ResourceStrings.GetString(82438990) + xDevice_SN + ResourceStrings.GetString(82438990) + CStr(xDev_Total) + ResourceStrings.GetString(82438990) + Supp_Name + ResourceStrings.GetString(82438990) + Supp_Stts_Desc + ResourceStrings.GetString(82438990) + Supp_Stts_Code + ResourceStrings.GetString(82438990) + Supp_Type + ResourceStrings.GetString(82438990) + CStr(Supp_Level_Perc) + ResourceStrings.GetString(82438990) + Supp_Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, xDate_Format2, xDevice_Model, xModo, xDevice_SN, Supp_Type, Supp_Color, Supp_Name, xDev_Total, CStr(_dh.Spl_Serial_Doc), Supp_Level_Perc)
                Supp_Name = ResourceStrings.GetString(82397809)
                Supp_Stts_Desc = String.Empty
                Supp_Stts_Code = String.Empty
                Supp_Type = _dh.Fuser
                Supp_Level_Perc = CInt(varBIN_Levels(varBIN_Levels.Count - 1))
                Supp_Color = _dh.Color_Na
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + xDate_Format1 + ResourceStrings.GetString(82438990) + xDevice_SN + ResourceStrings.GetString(82438990) + CStr(xDev_Total) + ResourceStrings.GetString(82438990) + Supp_Name + ResourceStrings.GetString(82438990) + Supp_Stts_Desc + ResourceStrings.GetString(82438990) + Supp_Stts_Code + ResourceStrings.GetString(82438990) + Supp_Type + ResourceStrings.GetString(82438990) + CStr(Supp_Level_Perc) + ResourceStrings.GetString(82438990) + Supp_Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, xDate_Format2, xDevice_Model, xModo, xDevice_SN, Supp_Type, Supp_Color, Supp_Name, xDev_Total, CStr(_dh.Spl_Serial_Doc), Supp_Level_Perc)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82426475), ResourceStrings.GetString(82355215))
                _logger.TraceLog(ResourceStrings.GetString(82426475), ex.Message)
            End Try
            Alertas = GetDeviceAlerts(host, community, snmpVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, snmpVersion, xDevice_SN, _deviceName, _deviceSerial, xDev_Total)
            Try
                WriteXMLData(host, community, snmpVersion, xModo, xDevice_Model, xDevice_SN, xDate_Format1)
                SaveInventoryReport(_deviceName, _deviceSerial, xDate_Format1, xModo, xDevice_Model, xDevice_SN, xFwRev, Supp_Udi_Tr, xParam, xOID_Oject_Desc_Trig, xOID_Oject_Desc_Trig_Value, host, Supp_Udi, xID_Alerta, xError_Msg)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format$(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format$(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                Call GravaLogError()
            End Try
        Catch ex As SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82426475), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub


End Class
