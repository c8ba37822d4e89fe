Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports SnmpSharpNet

Partial Public Class GetData

    Private Sub QueryDeviceStatus(ByVal deviceIPAddress As String, ByVal snmpCommunity As String, ByVal snmpVersion As String, ByVal justHostFirstScan As Boolean)
        Dim rawData As Object
        _logger.TraceLog(ResourceStrings.GetString(82329149) + deviceIPAddress, ResourceStrings.GetString(82358185))
        Try
            Dim community As New OctetString(snmpCommunity)
            Dim param As New AgentParameters(community)
            Dim extraField1 As String = ResourceStrings.GetString(82443000)
            Dim extraField2 As String = ResourceStrings.GetString(82439333)
            Dim current_year As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim current_datetime As String = Format(Date.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            Select Case snmpVersion.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver1
                    rawData = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver2
                    rawData = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver3
                    rawData = New SnmpV3Packet()
            End Select

            Dim dIpaddress As New SnmpSharpNet.IpAddress(deviceIPAddress)
            Dim ConnectionPDU As New UdpTarget(CType(dIpaddress, System.Net.IPAddress), 161, 2000, 1)

            Dim request As New Pdu(PduType.Get)
            request.VbList.Add(ResourceStrings.GetString(82412720))
            request.VbList.Add(ResourceStrings.GetString(82391976))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82368311))
            request.VbList.Add(ResourceStrings.GetString(82371372))
            request.VbList.Add(ResourceStrings.GetString(82314850))

            Try
                rawData = ConnectionPDU.Request(request, param)
            Finally
                ConnectionPDU.Close()
            End Try

            Dim Model As String = CallByName(CallByName(CallByName(rawData, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim PdlName As String = ResourceStrings.GetString(82433432)
            Dim deviceHostName As String = CallByName(CallByName(CallByName(rawData, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim deviceDateTime As String = CallByName(CallByName(CallByName(rawData, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim Pase As String = HexToString(CallByName(CallByName(CallByName(rawData, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim NomeModeloFamilia As String = HexToString(CallByName(CallByName(CallByName(rawData, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            _logger.TraceLog(ResourceStrings.GetString(82329149) + deviceIPAddress, Model)
            _logger.TraceLog(ResourceStrings.GetString(82329149) + deviceIPAddress, PdlName)
            _logger.TraceLog(ResourceStrings.GetString(82329149) + deviceIPAddress, deviceHostName)
            _logger.TraceLog(ResourceStrings.GetString(82329149) + deviceIPAddress, deviceDateTime)
            _logger.TraceLog(ResourceStrings.GetString(82329149) + deviceIPAddress, Pase)
            _logger.TraceLog(ResourceStrings.GetString(82329149) + deviceIPAddress, NomeModeloFamilia)

            Dim deviceStatus As String = String.Empty
            Dim printerState As String = CallByName(CallByName(CallByName(rawData, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Select Case printerState
                Case ResourceStrings.GetString(82437027)
                    deviceStatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    deviceStatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    deviceStatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    deviceStatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    deviceStatus = ResourceStrings.GetString(82436943)
            End Select
            _logger.TraceLog(ResourceStrings.GetString(82329149) + deviceIPAddress, deviceStatus)
            Try
                Dim totalPrintedImages As Integer = 0
                Dim totalScansSend As Integer = 0
                Dim totalPrintsFax As Integer = 0
                Dim totalDuplexImages As Integer = 0
                Dim totalCopyPrints As Integer = 0
                Dim totalPrintsViews As Integer = 0
                Dim totalImagesPrinted As Integer = 0
                Dim totalPrintedImagesAdd As Integer = 0
                Dim totalPrintedImagesAnd As Integer = 0
                Dim pullStyleUsed As Integer = 0

                Dim countClick As Integer = QueryValueInt(deviceIPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82439498))
                Dim countDbl As Integer = QueryValueInt(deviceIPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82372784))
                Dim countExtra As Integer = QueryValueInt(deviceIPAddress, snmpCommunity, snmpVersion, ResourceStrings.GetString(82372839))

                Dim ColorPCImpTotal As Integer = 0
                Dim ColorPCImpLiquido As Integer = 0
                Dim ColorPCImpDeducao As Integer = 0
                Dim MonoPC_1_ImpTotal As Integer = 0
                Dim MonoPC_1_ImpLiquido As Integer = 0
                Dim MonoPC_1_ImpDeducao As Integer = 0
                Dim MonoPCImpLiquido As Integer = 0
                Dim MonoPCImpDeducao As Integer = 0
                Dim MonoPCImpTotal As Integer = 0
                Dim MonoPC_2_ImpTotal As Integer = 0
                Dim MonoPC_2_ImpLiquido As Integer = 0
                Dim MonoPC_2_ImpDeducao As Integer = 0
                Dim MonoPC_4_ImpTotal As Integer = 0
                Dim MonoPC_4_ImpLiquido As Integer = 0
                Dim MonoPC_4_ImpDeducao As Integer = 0

                Try
                    Dim webClient As New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, deviceIPAddress))
                    Dim pageContent As String = webClient.DownloadString(ResourceStrings.GetString(82381403) + deviceIPAddress + ResourceStrings.GetString(82375531))
                    pageContent = pageContent.ToString().Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82319634)).Replace(""""c, "'"c)
                    _logger.TraceLog(ResourceStrings.GetString(82329149) + deviceIPAddress, pageContent)
                    _logger.TraceLog(ResourceStrings.GetString(82329149) + deviceIPAddress, ResourceStrings.GetString(82319628))
                    Dim pageItems As New ArrayList()
                    pageItems.Clear()
                    pageItems.AddRange(pageContent.Split(New Char() {"|"c}))

                    For Each item As Object In pageItems
                        _logger.TraceLog(CStr(ResourceStrings.GetString(82329149) & item), pageContent)

                        If item.ToString.Contains(ResourceStrings.GetString(82321349)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82321349), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            totalPrintedImages += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82317928)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82317928), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            totalPrintsFax += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82317855)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82317855), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            totalScansSend += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82321256)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82321256), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            totalCopyPrints += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82321180)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82321180), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            pullStyleUsed += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82317505)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82317505), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            totalDuplexImages += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82318236)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82318236), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            totalPrintedImagesAnd += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82318143)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82318143), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            totalPrintedImagesAnd += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82318556)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82318556), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            totalPrintedImagesAnd += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82318458)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82318458), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            totalPrintedImagesAnd += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82318361)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82318361), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            totalPrintedImagesAdd += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82318789)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82318789), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            totalPrintedImagesAdd += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82318703)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82318703), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            totalPrintedImagesAdd += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82318614)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82318614), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            totalPrintedImagesAdd += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82320604)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82320604), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            totalPrintsViews += CInt(values(0).Trim())
                        End If

                        If item.ToString.Contains(ResourceStrings.GetString(82319168)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82319168), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            ColorPCImpTotal += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82323695)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82323695), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            ColorPCImpTotal += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82323599)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82323599), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            ColorPCImpTotal += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82323499)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82323499), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            ColorPCImpTotal += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82323913)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82323913), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            ColorPCImpDeducao += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82323829)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82323829), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            ColorPCImpDeducao += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82323731)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82323731), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            ColorPCImpDeducao += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82324158)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82324158), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            ColorPCImpDeducao += CInt(values(0).Trim())
                        End If
                        ColorPCImpLiquido = ColorPCImpTotal - ColorPCImpDeducao

                        If item.ToString.Contains(ResourceStrings.GetString(82324062)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82324062), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            MonoPCImpTotal += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82324473)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82324473), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            MonoPCImpTotal += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82324389)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82324389), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            MonoPCImpTotal += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82324301)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82324301), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            MonoPCImpTotal += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82324727)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82324727), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            MonoPCImpDeducao += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82324639)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82324639), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            MonoPCImpDeducao += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82324537)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82324537), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            MonoPCImpDeducao += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82324960)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82324960), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            MonoPCImpDeducao += CInt(values(0).Trim())
                        End If
                        MonoPCImpLiquido = MonoPCImpTotal - MonoPCImpDeducao

                        If item.ToString.Contains(ResourceStrings.GetString(82324876)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82324876), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            MonoPC_1_ImpTotal += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82324779)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82324779), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            MonoPC_1_ImpTotal += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82317428)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82317428), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            MonoPC_1_ImpTotal += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82325195)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82325195), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            MonoPC_1_ImpTotal += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82325097)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82325097), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            MonoPC_1_ImpDeducao += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82325013)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82325013), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            MonoPC_1_ImpDeducao += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82325427)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82325427), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            MonoPC_1_ImpDeducao += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82325342)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82325342), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            MonoPC_1_ImpDeducao += CInt(values(0).Trim())
                        End If
                        MonoPC_1_ImpLiquido = MonoPC_1_ImpTotal - MonoPC_1_ImpDeducao

                        If item.ToString.Contains(ResourceStrings.GetString(82321662)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82321662), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            MonoPC_2_ImpTotal += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82321566)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82321566), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            MonoPC_2_ImpTotal += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82321459)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82321459), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            MonoPC_2_ImpTotal += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82321872)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82321872), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            MonoPC_2_ImpTotal += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82321779)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82321779), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            MonoPC_2_ImpDeducao += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82321680)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82321680), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            MonoPC_2_ImpDeducao += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82322099)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82322099), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            MonoPC_2_ImpDeducao += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82322003)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82322003), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            MonoPC_2_ImpDeducao += CInt(values(0).Trim())
                        End If
                        MonoPC_2_ImpLiquido = MonoPC_2_ImpTotal - MonoPC_2_ImpDeducao

                        If item.ToString.Contains(ResourceStrings.GetString(82322420)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82322420), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            MonoPC_4_ImpTotal += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82322312)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82322312), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            MonoPC_4_ImpTotal += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82322209)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82322209), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            MonoPC_4_ImpTotal += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82322626)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82322626), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            MonoPC_4_ImpTotal += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82322521)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82322521), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            MonoPC_4_ImpDeducao += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82322938)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82322938), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            MonoPC_4_ImpDeducao += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82322833)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82322833), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            MonoPC_4_ImpDeducao += CInt(values(0).Trim())
                        End If
                        If item.ToString.Contains(ResourceStrings.GetString(82322741)) Then
                            Dim values As String() = item.ToString.Replace(ResourceStrings.GetString(82322741), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split("."c)
                            MonoPC_4_ImpDeducao += CInt(values(0).Trim())
                        End If
                        MonoPC_4_ImpLiquido = MonoPC_4_ImpTotal - MonoPC_4_ImpDeducao
                    Next
                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82329149) + deviceIPAddress, ex.Message)
                    Throw
                End Try

                totalImagesPrinted = totalPrintedImagesAdd + totalPrintedImagesAnd

                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + current_year + ResourceStrings.GetString(82438990) + Pase + ResourceStrings.GetString(82436922) + CStr(totalPrintedImages))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + current_year + ResourceStrings.GetString(82438990) + Pase + ResourceStrings.GetString(82443894) + CStr(totalScansSend))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + current_year + ResourceStrings.GetString(82438990) + Pase + ResourceStrings.GetString(82443870) + CStr(totalPrintsFax))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + current_year + ResourceStrings.GetString(82438990) + Pase + ResourceStrings.GetString(82437526) + CStr(totalCopyPrints))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + current_year + ResourceStrings.GetString(82438990) + Pase + ResourceStrings.GetString(82437538) + CStr(totalDuplexImages))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + current_year + ResourceStrings.GetString(82438990) + Pase + ResourceStrings.GetString(82380239) + CStr(totalImagesPrinted))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + current_year + ResourceStrings.GetString(82438990) + Pase + ResourceStrings.GetString(82380196) + CStr(totalPrintedImagesAdd))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + current_year + ResourceStrings.GetString(82438990) + Pase + ResourceStrings.GetString(82380222) + CStr(totalPrintedImagesAnd))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + current_year + ResourceStrings.GetString(82438990) + Pase + ResourceStrings.GetString(82437485) + CStr(totalPrintsViews))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + current_year + ResourceStrings.GetString(82438990) + Pase + ResourceStrings.GetString(82381431) + CStr(countClick))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + current_year + ResourceStrings.GetString(82438990) + Pase + ResourceStrings.GetString(82319590) + CStr(countExtra))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + current_year + ResourceStrings.GetString(82438990) + Pase + ResourceStrings.GetString(82319553) + CStr(countDbl))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + current_year + ResourceStrings.GetString(82438990) + Pase + ResourceStrings.GetString(82377512) + CStr(ColorPCImpTotal))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + current_year + ResourceStrings.GetString(82438990) + Pase + ResourceStrings.GetString(82323146) + CStr(ColorPCImpDeducao))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + current_year + ResourceStrings.GetString(82438990) + Pase + ResourceStrings.GetString(82323127) + CStr(ColorPCImpLiquido))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + current_year + ResourceStrings.GetString(82438990) + Pase + ResourceStrings.GetString(82379870) + CStr(MonoPCImpTotal))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + current_year + ResourceStrings.GetString(82438990) + Pase + ResourceStrings.GetString(82380147) + CStr(MonoPCImpDeducao))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + current_year + ResourceStrings.GetString(82438990) + Pase + ResourceStrings.GetString(82380173) + CStr(MonoPCImpLiquido))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + current_year + ResourceStrings.GetString(82438990) + Pase + ResourceStrings.GetString(82317326) + CStr(MonoPC_1_ImpTotal))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + current_year + ResourceStrings.GetString(82438990) + Pase + ResourceStrings.GetString(82323089) + CStr(MonoPC_1_ImpDeducao))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + current_year + ResourceStrings.GetString(82438990) + Pase + ResourceStrings.GetString(82323066) + CStr(MonoPC_1_ImpLiquido))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + current_year + ResourceStrings.GetString(82438990) + Pase + ResourceStrings.GetString(82323044) + CStr(MonoPC_2_ImpTotal))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + current_year + ResourceStrings.GetString(82438990) + Pase + ResourceStrings.GetString(82323020) + CStr(MonoPC_2_ImpDeducao))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + current_year + ResourceStrings.GetString(82438990) + Pase + ResourceStrings.GetString(82322986) + CStr(MonoPC_2_ImpLiquido))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + current_year + ResourceStrings.GetString(82438990) + Pase + ResourceStrings.GetString(82322953) + CStr(MonoPC_4_ImpTotal))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + current_year + ResourceStrings.GetString(82438990) + Pase + ResourceStrings.GetString(82323444) + CStr(MonoPC_4_ImpDeducao))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + current_year + ResourceStrings.GetString(82438990) + Pase + ResourceStrings.GetString(82323401) + CStr(MonoPC_4_ImpLiquido))

                StoreTonerPercent(deviceIPAddress, snmpCommunity, snmpVersion, current_datetime, countClick, countDbl, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, Model, ResourceStrings.GetString(82433432), _deviceSerial, Pase)
                StoreTonerPercent(deviceIPAddress, snmpCommunity, snmpVersion, current_datetime, countClick, countDbl, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), ResourceStrings.GetString(82372912), _dh.Toner, _dh.Color_Cyan, Model, ResourceStrings.GetString(82433432), _deviceSerial, Pase)
                StoreTonerPercent(deviceIPAddress, snmpCommunity, snmpVersion, current_datetime, countClick, countDbl, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), ResourceStrings.GetString(82373335), _dh.Toner, _dh.Color_Magenta, Model, ResourceStrings.GetString(82433432), _deviceSerial, Pase)
                StoreTonerPercent(deviceIPAddress, snmpCommunity, snmpVersion, current_datetime, countClick, countDbl, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), ResourceStrings.GetString(82373226), _dh.Toner, _dh.Color_Yellow, Model, ResourceStrings.GetString(82433432), _deviceSerial, Pase)
                StoreTonerPercent(deviceIPAddress, snmpCommunity, snmpVersion, current_datetime, countClick, countDbl, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), ResourceStrings.GetString(82319038), _dh.Fuser, _dh.Color_Na, Model, ResourceStrings.GetString(82433432), _deviceSerial, Pase)
                StoreTonerPercent(deviceIPAddress, snmpCommunity, snmpVersion, current_datetime, countClick, countDbl, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), ResourceStrings.GetString(82318976), _dh.Image_Transfer_Kit, _dh.Color_Na, Model, ResourceStrings.GetString(82433432), _deviceSerial, Pase)
                StoreTonerPercent(deviceIPAddress, snmpCommunity, snmpVersion, current_datetime, countClick, countDbl, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), ResourceStrings.GetString(82318930), _dh.Waste_Toner, _dh.Color_Na, Model, ResourceStrings.GetString(82433432), _deviceSerial, Pase)

                WriteXMLData(deviceIPAddress, snmpCommunity, snmpVersion, PdlName, Model, Pase, current_year)

                SaveInventoryReport(_deviceName, _deviceSerial, current_year, PdlName, Model, Pase, NomeModeloFamilia, deviceDateTime, deviceStatus, String.Empty, String.Empty, deviceIPAddress, deviceHostName, extraField1, extraField2)

                Eventos = _deviceEvents.GetDeviceAlerts(deviceIPAddress, snmpCommunity, snmpVersion, Pase, _deviceName, _deviceSerial, totalPrintedImages)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82328955) + deviceIPAddress, ResourceStrings.GetString(82371497) + ex.Message)
            End Try
        Catch excep As SnmpSharpNet.SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82329149) + deviceIPAddress, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82329149) + deviceIPAddress, excep.Message)
        End Try
    End Sub
End Class
