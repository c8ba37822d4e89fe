Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports TorneRo.Resources.Library
Partial Public Class GetData
#Region "HP"
    Private Sub CollectDeviceData4(address As String, community As String, version As String, flag As Boolean)
        Try
            Dim deviceKey As String
            Dim channelSum As Integer
            Dim readTime As String
            Dim totalPages As Integer
            Dim parts As ArrayList
            Dim infoText1, infoText2, infoText4, statusText As String
            Dim thirdCount As Integer
            Dim statusCode, pageText As String
            Dim index, sumB, sumC As Integer
            Dim tagText1 As String = ResourceStrings.GetString(82443000)
            Dim tagText2 As String = ResourceStrings.GetString(82437233)
            readTime = Format(Date.Now, ResourceStrings.GetString(82439080))
            Format(Date.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            _detailLines.Clear()

            infoText1 = QueryValueText(address, community, version, ResourceStrings.GetString(82386066))
            infoText2 = ResourceStrings.GetString(82433320)
            Dim infoText3 As String = QueryValueText(address, community, version, ResourceStrings.GetString(82439233))
            infoText4 = QueryValueText(address, community, version, ResourceStrings.GetString(82439209))
            deviceKey = QueryValueText(address, community, version, ResourceStrings.GetString(82331539))
            Dim infoText5 As String = QueryValueText(address, community, version, ResourceStrings.GetString(82337553))
            Dim infoText6 As String = QueryValueText(address, community, version, ResourceStrings.GetString(82398015))
            Dim infoText7 As String = QueryValueText(address, community, version, ResourceStrings.GetString(82397990))
            statusText = String.Empty
            statusCode = QueryValueText(address, community, version, ResourceStrings.GetString(82436139))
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
            totalPages = QueryValueInt(address, community, version, ResourceStrings.GetString(82439498))
            Dim secondCount As Integer = QueryValueInt(address, community, version, ResourceStrings.GetString(82331421))
            thirdCount = QueryValueInt(address, community, version, ResourceStrings.GetString(82335991))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82436922) & totalPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82443894) & secondCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82443870) & thirdCount)
            Try
                channelSum = CInt(QueryValueText(address, community, version, ResourceStrings.GetString(82336409)))
                channelSum += CInt(QueryValueText(address, community, version, ResourceStrings.GetString(82336368)))
                channelSum += CInt(QueryValueText(address, community, version, ResourceStrings.GetString(82336331)))
                channelSum += CInt(QueryValueText(address, community, version, ResourceStrings.GetString(82336290)))
                channelSum += CInt(QueryValueText(address, community, version, ResourceStrings.GetString(82336765)))
                channelSum += CInt(QueryValueText(address, community, version, ResourceStrings.GetString(82336724)))
                channelSum += CInt(QueryValueText(address, community, version, ResourceStrings.GetString(82336687)))
                channelSum += CInt(QueryValueText(address, community, version, ResourceStrings.GetString(82336646)))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82390617) & channelSum)
                Dim remainder As Integer
                remainder = totalPages - channelSum
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82390642) & remainder)
            Catch ex As Exception
            End Try
            Try
                _logger.TraceLog(ResourceStrings.GetString(82428668), ResourceStrings.GetString(82333857))
                Dim client As WebClient = New DeviceWebClient(Function(sender As Object, certificate As X509Certificate, chain As X509Chain, policyErrors As SslPolicyErrors) IsDeviceCertificateAccepted(sender, policyErrors, address))
                Try
                    pageText = client.DownloadString(ResourceStrings.GetString(82389888) & address & ResourceStrings.GetString(82335791))
                Finally
                    client.Dispose()
                End Try
                pageText = pageText.Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82333820))
                parts = New ArrayList
                parts.Clear()
                parts.AddRange(pageText.Split("$"c))
                index = 0
                Dim sumA, difference As Integer
                For Each item As Object In parts
                    _logger.TraceLog(ResourceStrings.GetString(82428668), ResourceStrings.GetString(82334167) & index & ResourceStrings.GetString(82414441) & item)
                    index += 1
                Next
                With parts
                    sumA = CInt(onlyNumber(.Item(221))) _
                                            + CInt(onlyNumber(.Item(227)))
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82437485) & sumA)
                    sumB = CInt(onlyNumber(.Item(197))) _
                                            + CInt(onlyNumber(.Item(203)))
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82437526) & sumB)
                    sumC = CInt(onlyNumber(.Item(209))) _
                                            + CInt(onlyNumber(.Item(215)))
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82437499) & sumC)
                    difference = totalPages - (sumB + sumC)
                    _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82437538) & difference)
                End With
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82428668), ResourceStrings.GetString(82407319) & ex.Message)
            End Try
            QueryCounters(address, community, version, infoText4, totalPages, thirdCount,
                           ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Ink_Cartridge, _dh.Color_Black, infoText1, infoText2, _deviceSerial, deviceKey)
            QueryCounters(address, community, version, infoText4, totalPages, thirdCount,
               ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Ink_Cartridge, _dh.Color_Cyan, infoText1, infoText2, _deviceSerial, deviceKey)
            QueryCounters(address, community, version, infoText4, totalPages, thirdCount,
               ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Ink_Cartridge, _dh.Color_Magenta, infoText1, infoText2, _deviceSerial, deviceKey)
            QueryCounters(address, community, version, infoText4, totalPages, thirdCount,
               ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Ink_Cartridge, _dh.Color_Yellow, infoText1, infoText2, _deviceSerial, deviceKey)
            QueryCounters(address, community, version, infoText4, totalPages, thirdCount,
               ResourceStrings.GetString(82333931), ResourceStrings.GetString(82336463), ResourceStrings.GetString(82336463), _dh.Waste_Ink, _dh.Color_Na, infoText1, infoText2, _deviceSerial, deviceKey)
            Alertas = GetDeviceAlerts(address, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(address, community, version, deviceKey, _deviceName, _deviceSerial, totalPages)
            Try
                WriteXMLData(address, community, version, infoText2, infoText1, deviceKey, readTime)
                SaveInventoryReport(_deviceName, _deviceSerial, readTime, infoText2, infoText1, deviceKey, infoText5, infoText4, statusText, infoText7, infoText6, address, infoText3, tagText1, tagText2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As Global.SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335145))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    Private Shared Function IsDeviceCertificateAccepted(sender As Object, policyErrors As SslPolicyErrors, address As String) As Boolean
        If policyErrors = SslPolicyErrors.None Then Return True
        Dim request As HttpWebRequest = TryCast(sender, HttpWebRequest)
        Return request IsNot Nothing AndAlso String.Equals(request.Address.Host, address, StringComparison.OrdinalIgnoreCase)
    End Function
#End Region
End Class
