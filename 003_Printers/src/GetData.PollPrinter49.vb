Imports System.Data.SqlClient

Imports System.Environment

Imports System.Net
Imports System.Text

Imports TorneRo.Resources
Imports System.Management

Imports SnmpSharpNet
Imports System.ServiceProcess
Imports System.Text.RegularExpressions

Partial Public Class GetData

    Private Sub CollectPrinterData2(ByVal hostAddress As String, ByVal community As String, ByVal versionName As String)
        Try
            Dim modelName As String
            Dim readTime As String
            Dim supplyText As String
            Dim supplyLevel As Integer
            Dim supplyColor As String
            Dim totalPages As Integer

            Dim supplySerial, supplyType, deviceKind, serialNumber, fileStamp, supplyExtra, captureMethod, captureProtocol As String

            captureMethod = ResourceStrings.GetString(82443000)
            captureProtocol = ResourceStrings.GetString(82437233)

            readTime = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            fileStamp = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            deviceKind = ResourceStrings.GetString(82433409)
            serialNumber = QueryValueText(hostAddress, community, versionName, ResourceStrings.GetString(82386066))
            modelName = QueryValueText(hostAddress, community, versionName, ResourceStrings.GetString(82357710))
            Dim deviceInfo As String = QueryValueText(hostAddress, community, versionName, ResourceStrings.GetString(82357666))
            Dim deviceLocation As String = QueryValueText(hostAddress, community, versionName, ResourceStrings.GetString(82442456))
            Dim descriptionText As String = QueryValueText(hostAddress, community, versionName, ResourceStrings.GetString(82347193))
            totalPages = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82346648))
            Dim copiedPages As Integer = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82352558))
            Dim printedPages As Integer = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82346689))
            Dim duplexCount As Integer = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82347376))
            Dim jamCount As Integer = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82347468))
            Dim fullJamCount As Integer = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82352349))
            Dim pageSizeCount As Integer = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82355882)) + QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82355847))
            Dim inOutCount As Integer = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82355792))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82436922) & CStr(totalPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82443870) & CStr(jamCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82443894) & CStr(duplexCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82437526) & CStr(copiedPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82437538) & CStr(printedPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82390642) & CStr(inOutCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82437485) & CStr(pageSizeCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82437499) & CStr(fullJamCount))
            Try
                supplyText = QueryValueText(hostAddress, community, versionName, ResourceStrings.GetString(82351658))

                supplySerial = String.Empty
                supplyExtra = String.Empty
                supplyType = _dh.Toner
                supplyLevel = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82346378))
                supplyColor = _dh.Color_Black

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & supplyText & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, fileStamp, serialNumber, deviceKind, modelName, supplyType, supplyColor, supplyText, totalPages, supplySerial, supplyLevel)

                supplyText = QueryValueText(hostAddress, community, versionName, ResourceStrings.GetString(82351621))
                supplyLevel = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82353042))
                supplyColor = _dh.Color_Cyan

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & supplyText & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, fileStamp, serialNumber, deviceKind, modelName, supplyType, supplyColor, supplyText, totalPages, supplySerial, supplyLevel)

                supplyText = QueryValueText(hostAddress, community, versionName, ResourceStrings.GetString(82352092))
                supplyLevel = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82353005))
                supplyColor = _dh.Color_Magenta

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & supplyText & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, fileStamp, serialNumber, deviceKind, modelName, supplyType, supplyColor, supplyText, totalPages, supplySerial, supplyLevel)

                supplyText = QueryValueText(hostAddress, community, versionName, ResourceStrings.GetString(82352055))
                supplyLevel = QueryValueInt(hostAddress, community, versionName, ResourceStrings.GetString(82352964))
                supplyColor = _dh.Color_Yellow

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & supplyText & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, fileStamp, serialNumber, deviceKind, modelName, supplyType, supplyColor, supplyText, totalPages, supplySerial, supplyLevel)

            Catch
            End Try

            Try
                WriteXMLData(hostAddress, community, versionName, deviceKind, serialNumber, modelName, readTime)
                SaveInventoryReport(_deviceName, _deviceSerial, readTime, deviceKind, serialNumber, modelName, deviceInfo, deviceLocation, String.Empty, String.Empty, String.Empty, hostAddress, descriptionText, captureMethod, captureProtocol)
            Catch
            End Try

        Catch ex As SnmpSharpNet.SnmpException
        End Try
    End Sub

    Private Sub PollPrinter49(ByVal hostAddress As String, ByVal community As String, ByVal versionName As String, ByVal detailed As Boolean)
        Try
            Dim result As Object
            Dim request As Pdu
            Dim model, readTime, statusText, statusCode As String
            Dim lineIndex, fieldIndex As Integer
            Dim agentParams As AgentParameters
            Dim totalPages As Integer
            Dim serialNumber, deviceKind, versionKey As String
            Dim fields As String()
            Dim pageText As String
            Dim pageLines As String()
            Dim pageSizeCount As Integer
            Dim supplyText As String
            Dim supplyLevel As Integer
            Dim communityText As New OctetString(community)
            agentParams = New AgentParameters(communityText)
            Dim captureMethod As String = ResourceStrings.GetString(82439336)
            Dim captureProtocol As String = ResourceStrings.GetString(82437233)
            readTime = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim fileStamp As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            _detailLines.Clear()
            versionKey = versionName.ToUpper().Trim()
            Select Case versionKey
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select
            Dim agentAddress As New SnmpSharpNet.IpAddress(hostAddress)
            Dim target As New UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)
            request = New Pdu(PduType.Get)
            request.VbList.Add(ResourceStrings.GetString(82386066))
            request.VbList.Add(ResourceStrings.GetString(82386131))
            request.VbList.Add(ResourceStrings.GetString(82442456))
            request.VbList.Add(ResourceStrings.GetString(82442432))
            request.VbList.Add(ResourceStrings.GetString(82357710))
            request.VbList.Add(ResourceStrings.GetString(82357666))
            request.VbList.Add(ResourceStrings.GetString(82436163))
            request.VbList.Add(ResourceStrings.GetString(82436187))
            request.VbList.Add(ResourceStrings.GetString(82346689))
            request.VbList.Add(ResourceStrings.GetString(82346456))
            request.VbList.Add(ResourceStrings.GetString(82352558))
            request.VbList.Add(ResourceStrings.GetString(82442369))
            request.VbList.Add(ResourceStrings.GetString(82346378))
            Try
                result = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try
            serialNumber = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            deviceKind = ResourceStrings.GetString(82433409)
            Dim systemName As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim deviceLocation As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            statusText = String.Empty
            statusCode = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Select Case statusCode
                Case ResourceStrings.GetString(82437027)
                    statusText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    statusText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    statusText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    statusText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    statusText = ResourceStrings.GetString(82436943)
            End Select
            model = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim deviceInfo, decodedField1, decodedField2 As String
            If model.Trim().Equals(String.Empty) Then
                model = QueryValueText(hostAddress, community, versionName, ResourceStrings.GetString(82347193))
            End If
            deviceInfo = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            decodedField1 = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            decodedField2 = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            totalPages = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & CStr(totalPages))
            Try
                Dim copiedPages As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Dim printedPages As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437538) & CStr(printedPages))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437526) & CStr(copiedPages))
                Try
                    Dim client As New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, hostAddress))
                    pageText = client.DownloadString(ResourceStrings.GetString(82381403) & hostAddress & ResourceStrings.GetString(82354785))
                    pageLines = pageText.Split(New Char() {ControlChars.Cr})
                    For lineIndex = 0 To pageLines.Count() - 1
                        _logger.TraceLog(model, ResourceStrings.GetString(82387461) & CStr(lineIndex) & ResourceStrings.GetString(82387955) & pageLines(lineIndex))
                    Next
                    pageSizeCount = 0
                    fields = Regex.Replace(pageText, ResourceStrings.GetString(82402011), ResourceStrings.GetString(82414465)).Replace(ResourceStrings.GetString(82402756), ResourceStrings.GetString(82414465)).Replace(ResourceStrings.GetString(82402756), String.Empty).Trim().Split(New Char() {"|"c})
                    For fieldIndex = 0 To fields.Count() - 1
                        If fields(fieldIndex).ToLower().Contains(ResourceStrings.GetString(82354765)) Then
                            pageSizeCount = CInt(fields(fieldIndex + 1))
                        End If
                    Next
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437485) & CStr(pageSizeCount))
                Catch ex As Exception
                End Try
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82347673))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            Try
                supplyText = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                Dim supplySerial As String = String.Empty
                Dim supplyExtra As String = String.Empty
                Dim supplyType As String = _dh.Toner
                supplyLevel = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Dim supplyColor As String = _dh.Color_Black
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82438990) & CStr(totalPages) & ResourceStrings.GetString(82438990) & supplyText & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, fileStamp, serialNumber, deviceKind, model, _dh.Toner, _dh.Color_Black, supplyText, totalPages, CStr(_dh.Spl_Serial_Doc), supplyLevel)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82347598))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            Alertas = GetDeviceAlerts(hostAddress, community, versionName)
            Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, versionName, model, _deviceName, _deviceSerial, totalPages)
            Try
                WriteXMLData(hostAddress, community, versionName, deviceKind, serialNumber, model, readTime)
                SaveInventoryReport(_deviceName, _deviceSerial, readTime, deviceKind, serialNumber, model, deviceInfo, deviceLocation, statusText, decodedField1, decodedField2, hostAddress, systemName, captureMethod, captureProtocol)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82346258))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

End Class
