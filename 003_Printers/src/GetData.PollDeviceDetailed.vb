#Region "Imports"

Imports System.Net
Imports System.Net.Security
Imports SnmpSharpNet
#End Region

Partial Public Class GetData

#Region "Declarations"

#End Region

#Region "Methods"

    Private Sub PollDeviceDetailed(ByVal deviceAddress As String, ByVal community As String, ByVal version As String, ByVal detailed As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82426475), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82426475), ResourceStrings.GetString(82379712))
            Dim location, reportDate As String
            Dim totalCount As Integer
            Dim statusText As String
            Dim supplyLevels As ArrayList
            Dim reportCode As String = ResourceStrings.GetString(82433409)
            Dim modelCode As String = ResourceStrings.GetString(82426475)
            location = QueryValueText(deviceAddress, community, version, ResourceStrings.GetString(82357710))
            Dim statusCode, supplyColor, supplyType As String
            Dim supplyLevel As Integer
            Dim colorName, dateKey As String
            Dim supplyRows As ArrayList
            Dim partNumber, description As String
            Dim countA, countB As Integer
            Dim pageClient As WebClient
            Dim item As Object
            Dim serialNumber As String = QueryValueText(deviceAddress, community, version, ResourceStrings.GetString(82439233))
            Dim lifeCount As String = QueryValueText(deviceAddress, community, version, ResourceStrings.GetString(82442456))
            Dim supplyName2 As String = HexToString(QueryValueText(deviceAddress, community, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim supplyName3 As String = HexToString(QueryValueText(deviceAddress, community, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim macAddress As String = QueryValueText(deviceAddress, community, version, ResourceStrings.GetString(82357666))
            reportDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            dateKey = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim printMode As String = ResourceStrings.GetString(82439336)
            Dim homologText As String = ResourceStrings.GetString(82437233)
            _logger.TraceLog(ResourceStrings.GetString(82426475), ResourceStrings.GetString(82379703))
            totalCount = QueryValueInt(deviceAddress, community, version, ResourceStrings.GetString(82346648))
            Dim count2 As Integer = QueryValueInt(deviceAddress, community, version, ResourceStrings.GetString(82352349))
            Dim count3 As Integer = QueryValueInt(deviceAddress, community, version, ResourceStrings.GetString(82352558))
            Dim count4 As Integer = QueryValueInt(deviceAddress, community, version, ResourceStrings.GetString(82346456))
            countA = QueryValueInt(deviceAddress, community, version, ResourceStrings.GetString(82347338))
            countB = QueryValueInt(deviceAddress, community, version, ResourceStrings.GetString(82347300))
            Dim countSum As Integer = countB + countA
            Dim count5 As Integer = QueryValueInt(deviceAddress, community, version, ResourceStrings.GetString(82346611))
            _logger.TraceLog(ResourceStrings.GetString(82426475), ResourceStrings.GetString(82379679))
            statusText = String.Empty
            statusCode = QueryValueText(deviceAddress, community, version, ResourceStrings.GetString(82442432))
            If (statusCode = ResourceStrings.GetString(82437027)) Then
                statusText = ResourceStrings.GetString(82436987)
            ElseIf (statusCode = ResourceStrings.GetString(82437019)) Then
                statusText = ResourceStrings.GetString(82436983)
            ElseIf (statusCode = ResourceStrings.GetString(82437011)) Then
                statusText = ResourceStrings.GetString(82436965)
            ElseIf (statusCode = ResourceStrings.GetString(82437003)) Then
                statusText = ResourceStrings.GetString(82436958)
            ElseIf (statusCode = ResourceStrings.GetString(82436995)) Then
                statusText = ResourceStrings.GetString(82436943)
            End If
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + reportDate + ResourceStrings.GetString(82438990) + location + ResourceStrings.GetString(82436922) + CStr(totalCount))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + reportDate + ResourceStrings.GetString(82438990) + location + ResourceStrings.GetString(82437538) + CStr(count2))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + reportDate + ResourceStrings.GetString(82438990) + location + ResourceStrings.GetString(82437526) + CStr(count3))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + reportDate + ResourceStrings.GetString(82438990) + location + ResourceStrings.GetString(82437499) + CStr(count4))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + reportDate + ResourceStrings.GetString(82438990) + location + ResourceStrings.GetString(82390642) + CStr(count5))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + reportDate + ResourceStrings.GetString(82438990) + location + ResourceStrings.GetString(82437485) + CStr(countSum))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + reportDate + ResourceStrings.GetString(82438990) + location + ResourceStrings.GetString(82347720) + CStr(countB))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + reportDate + ResourceStrings.GetString(82438990) + location + ResourceStrings.GetString(82347696) + CStr(countA))
            _logger.TraceLog(ResourceStrings.GetString(82426475), ResourceStrings.GetString(82379655))
            RecordSupplyLevels(deviceAddress, community, version, dateKey, totalCount, totalCount, ResourceStrings.GetString(82351658), ResourceStrings.GetString(82346378), ResourceStrings.GetString(82346378), _dh.Toner, _dh.Color_Black, modelCode, reportCode, _deviceSerial, location)
            Try
                supplyRows = New ArrayList
                supplyLevels = New ArrayList
                supplyRows.Clear()
                supplyLevels.Clear()
                pageClient = New DeviceWebClient(Function(sender, certificate, chain, errors) errors = SslPolicyErrors.None OrElse (TypeOf sender Is HttpWebRequest AndAlso String.Equals(DirectCast(sender, HttpWebRequest).RequestUri.Host, deviceAddress, StringComparison.OrdinalIgnoreCase)))
                Try
                    supplyRows.AddRange(pageClient.DownloadString(ResourceStrings.GetString(82381403) + deviceAddress + ResourceStrings.GetString(82348025)).Replace("<"c, "|"c).Replace(">"c, "|"c).Replace(ResourceStrings.GetString(82414433), String.Empty).Split("|"c))
                Finally
                    pageClient.Dispose()
                End Try
                For Each item In supplyRows
                    If (item.ToString.ToLower.StartsWith(ResourceStrings.GetString(82347987))) Then
                        Dim parts As String() = item.ToString.ToLower.Replace(ResourceStrings.GetString(82347966), ResourceStrings.GetString(82414465)).Split("|"c)
                        supplyLevels.Add(CInt(CInt(parts(1)) / 1.6))
                    End If
                Next
                supplyColor = ResourceStrings.GetString(82347949)
                partNumber = String.Empty
                description = String.Empty
                supplyType = _dh.Drum_Photoconductor
                supplyLevel = CInt(supplyLevels(supplyLevels.Count - 2))
                colorName = _dh.Color_Black
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + reportDate + ResourceStrings.GetString(82438990) + location + ResourceStrings.GetString(82438990) + CStr(totalCount) + ResourceStrings.GetString(82438990) + supplyColor + ResourceStrings.GetString(82438990) + partNumber + ResourceStrings.GetString(82438990) + description + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) + CStr(supplyLevel) + ResourceStrings.GetString(82438990) + colorName)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateKey, modelCode, reportCode, location, supplyType, colorName, supplyColor, totalCount, CStr(_dh.Spl_Serial_Doc), supplyLevel)
                supplyColor = ResourceStrings.GetString(82397809)
                partNumber = String.Empty
                description = String.Empty
                supplyType = _dh.Fuser
                supplyLevel = CInt(supplyLevels(supplyLevels.Count - 1))
                colorName = _dh.Color_Na
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + reportDate + ResourceStrings.GetString(82438990) + location + ResourceStrings.GetString(82438990) + CStr(totalCount) + ResourceStrings.GetString(82438990) + supplyColor + ResourceStrings.GetString(82438990) + partNumber + ResourceStrings.GetString(82438990) + description + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) + CStr(supplyLevel) + ResourceStrings.GetString(82438990) + colorName)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateKey, modelCode, reportCode, location, supplyType, colorName, supplyColor, totalCount, CStr(_dh.Spl_Serial_Doc), supplyLevel)
            Catch readEx As Exception
                _logger.TraceLog(ResourceStrings.GetString(82426475), ResourceStrings.GetString(82355215))
                _logger.TraceLog(ResourceStrings.GetString(82426475), readEx.Message)
            End Try
            Alertas = GetDeviceAlerts(deviceAddress, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(deviceAddress, community, version, location, _deviceName, _deviceSerial, totalCount)
            Try
                WriteXMLData(deviceAddress, community, version, reportCode, modelCode, location, reportDate)
                SaveInventoryReport(_deviceName, _deviceSerial, reportDate, reportCode, modelCode, location, macAddress, lifeCount, statusText, supplyName2, supplyName3, deviceAddress, serialNumber, printMode, homologText)
            Catch saveEx As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + saveEx.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch snmpEx As SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82426475), ResourceStrings.GetString(82379631) + snmpEx.Message)
        End Try
    End Sub

    Private Sub PollDeviceSummary(ByVal deviceAddress As String, ByVal community As String, ByVal version As String, ByVal detailed As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82426460), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82426460), ResourceStrings.GetString(82379712))
            Dim location, reportDate, statusText, statusCode As String
            Dim totalCount As Integer
            Dim reportCode As String = ResourceStrings.GetString(82433409)
            Dim modelCode As String = ResourceStrings.GetString(82426460)
            location = QueryValueText(deviceAddress, community, version, ResourceStrings.GetString(82357710))
            Dim serialNumber As String = QueryValueText(deviceAddress, community, version, ResourceStrings.GetString(82439233))
            Dim lifeCount As String = QueryValueText(deviceAddress, community, version, ResourceStrings.GetString(82442456))
            Dim supplyName2 As String = HexToString(QueryValueText(deviceAddress, community, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim supplyName3 As String = HexToString(QueryValueText(deviceAddress, community, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim macAddress As String = QueryValueText(deviceAddress, community, version, ResourceStrings.GetString(82357666))
            reportDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim dateKey As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim printMode As String = ResourceStrings.GetString(82439336)
            Dim homologText As String = ResourceStrings.GetString(82437233)
            _logger.TraceLog(ResourceStrings.GetString(82426460), ResourceStrings.GetString(82379703))
            totalCount = QueryValueInt(deviceAddress, community, version, ResourceStrings.GetString(82346648))
            Dim count2 As Integer = QueryValueInt(deviceAddress, community, version, ResourceStrings.GetString(82352349))
            Dim count3 As Integer = QueryValueInt(deviceAddress, community, version, ResourceStrings.GetString(82352558))
            Dim count4 As Integer = QueryValueInt(deviceAddress, community, version, ResourceStrings.GetString(82346456))
            Dim countSum As Integer = QueryValueInt(deviceAddress, community, version, ResourceStrings.GetString(82355675)) + QueryValueInt(deviceAddress, community, version, ResourceStrings.GetString(82355637))
            Dim count5 As Integer = QueryValueInt(deviceAddress, community, version, ResourceStrings.GetString(82346611))
            _logger.TraceLog(ResourceStrings.GetString(82426460), ResourceStrings.GetString(82379679))
            statusText = String.Empty
            statusCode = QueryValueText(deviceAddress, community, version, ResourceStrings.GetString(82442432))
            If (statusCode = ResourceStrings.GetString(82437027)) Then
                statusText = ResourceStrings.GetString(82436987)
            ElseIf (statusCode = ResourceStrings.GetString(82437019)) Then
                statusText = ResourceStrings.GetString(82436983)
            ElseIf (statusCode = ResourceStrings.GetString(82437011)) Then
                statusText = ResourceStrings.GetString(82436965)
            ElseIf (statusCode = ResourceStrings.GetString(82437003)) Then
                statusText = ResourceStrings.GetString(82436958)
            ElseIf (statusCode = ResourceStrings.GetString(82436995)) Then
                statusText = ResourceStrings.GetString(82436943)
            End If
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + reportDate + ResourceStrings.GetString(82438990) + location + ResourceStrings.GetString(82436922) + CStr(totalCount))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + reportDate + ResourceStrings.GetString(82438990) + location + ResourceStrings.GetString(82437538) + CStr(count2))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + reportDate + ResourceStrings.GetString(82438990) + location + ResourceStrings.GetString(82437526) + CStr(count3))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + reportDate + ResourceStrings.GetString(82438990) + location + ResourceStrings.GetString(82437499) + CStr(count4))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + reportDate + ResourceStrings.GetString(82438990) + location + ResourceStrings.GetString(82390642) + CStr(count5))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + reportDate + ResourceStrings.GetString(82438990) + location + ResourceStrings.GetString(82437485) + CStr(countSum))
            _logger.TraceLog(ResourceStrings.GetString(82426460), ResourceStrings.GetString(82379655))
            RecordSupplyLevels(deviceAddress, community, version, dateKey, totalCount, totalCount, ResourceStrings.GetString(82351658), ResourceStrings.GetString(82346378), ResourceStrings.GetString(82346378), _dh.Toner, _dh.Color_Black, modelCode, reportCode, _deviceSerial, location)
            Alertas = GetDeviceAlerts(deviceAddress, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(deviceAddress, community, version, location, _deviceName, _deviceSerial, totalCount)
            Try
                WriteXMLData(deviceAddress, community, version, reportCode, modelCode, location, reportDate)
                SaveInventoryReport(_deviceName, _deviceSerial, reportDate, reportCode, modelCode, location, macAddress, lifeCount, statusText, supplyName2, supplyName3, deviceAddress, serialNumber, printMode, homologText)
            Catch saveEx As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + saveEx.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch snmpEx As SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82426460), ResourceStrings.GetString(82379631) + snmpEx.Message)
        End Try
    End Sub

#End Region

End Class
