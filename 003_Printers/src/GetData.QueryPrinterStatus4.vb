Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Data.SqlClient
Imports System.Management
Imports SnmpSharpNet
Imports TorneRo.Resources
Imports System.ServiceProcess
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates

Partial Public Class GetData

#Region "Get Data Final"

    Private Sub QueryPrinterStatus4(ByVal deviceIp As String, ByVal community As String, ByVal versionText As String, ByVal flag As Boolean)
        Try
            Dim response As Object
            Dim requestPdu As Pdu

            Dim dateText As String
            Dim supplyText As String

            Dim serialText As String

            Dim lifeCount As Integer
            Dim totalCount As Integer
            Dim thirdCount As Integer
            Dim supplyLevel As Integer

            Dim pageValues As ArrayList

            Dim supplySerial As String
            Dim supplyExtra As String
            Dim supplyColor As String
            Dim modelText As String
            Dim brandText As String
            Dim statusText As String
            Dim statusCode As String

            Dim timeText As String

            Dim supplyType As String
            Dim pageText As String

            Dim index As Integer
            Dim secondSum As Integer
            Dim thirdSum As Integer

            Dim communityOctets As New OctetString(community)
            Dim agentParams As New AgentParameters(communityOctets)

            Dim firstCode As String = ResourceStrings.GetString(82443000)
            Dim secondCode As String = ResourceStrings.GetString(82437233)

            dateText = Format(Date.Now, ResourceStrings.GetString(82439080))
            timeText = Format(Date.Now, ResourceStrings.GetString(82413824))

            Me._reportLines.Clear()
            Me._detailLines.Clear()

            Select Case versionText.ToUpper().Trim()

                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet()

                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet()

                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet()

            End Select

            Dim deviceAddress As New SnmpSharpNet.IpAddress(deviceIp)
            Dim target As New UdpTarget(CType(deviceAddress, System.Net.IPAddress), 161, 2000, 1)

            requestPdu = New Pdu(PduType.Get)

            requestPdu.VbList.Add(ResourceStrings.GetString(82386066))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439233))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82331539))
            requestPdu.VbList.Add(ResourceStrings.GetString(82337553))

            requestPdu.VbList.Add(ResourceStrings.GetString(82397990))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398015))

            requestPdu.VbList.Add(ResourceStrings.GetString(82439498))
            requestPdu.VbList.Add(ResourceStrings.GetString(82331421))
            requestPdu.VbList.Add(ResourceStrings.GetString(82335991))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442369))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442309))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442279))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442715))
            requestPdu.VbList.Add(ResourceStrings.GetString(82437954))

            requestPdu.VbList.Add(ResourceStrings.GetString(82437894))

            requestPdu.VbList.Add(ResourceStrings.GetString(82442932))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442856))

            Try
                response = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            modelText = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            brandText = ResourceStrings.GetString(82433320)
            Dim infoText1 As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim infoText2 As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            statusText = String.Empty
            statusCode = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()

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

            serialText = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            Dim infoText5 As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim decodedText6 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim decodedText7 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

            totalCount = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim secondCount As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            thirdCount = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & serialText & ResourceStrings.GetString(82436922) & totalCount)
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & serialText & ResourceStrings.GetString(82443894) & secondCount)
            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & serialText & ResourceStrings.GetString(82443870) & thirdCount)

            Try

                lifeCount = CInt(QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82336409)))
                lifeCount += CInt(QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82336368)))
                lifeCount += CInt(QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82336331)))
                lifeCount += CInt(QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82336290)))
                lifeCount += CInt(QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82336765)))
                lifeCount += CInt(QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82336724)))
                lifeCount += CInt(QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82336687)))
                lifeCount += CInt(QueryValueText(deviceIp, community, versionText, ResourceStrings.GetString(82336646)))

                Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & serialText & ResourceStrings.GetString(82390617) & lifeCount)

                Dim countDifference As Integer = totalCount - lifeCount
                Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & serialText & ResourceStrings.GetString(82390642) & countDifference)

            Catch ex As Exception

            End Try

            Try

                _logger.TraceLog(ResourceStrings.GetString(82431288), ResourceStrings.GetString(82333857))

                Dim certCallback As RemoteCertificateValidationCallback =
                    Function(sender As Object, certificate As X509Certificate, chain As X509Chain, policyErrors As SslPolicyErrors)
                        If policyErrors = SslPolicyErrors.None Then Return True
                        Dim webRequest As HttpWebRequest = TryCast(sender, HttpWebRequest)
                        Return webRequest IsNot Nothing AndAlso String.Equals(webRequest.RequestUri.Host, deviceIp, StringComparison.OrdinalIgnoreCase)
                    End Function
                Dim wClient As New DeviceWebClient(certCallback)
                pageText = wClient.DownloadString(ResourceStrings.GetString(82389888) & deviceIp & ResourceStrings.GetString(82335791))
                pageText = pageText.Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82333820))

                pageValues = New ArrayList
                pageValues.Clear()
                pageValues.AddRange(pageText.Split("$"c))

                index = 0

                For Each item As Object In pageValues
                    _logger.TraceLog(ResourceStrings.GetString(82431288), ResourceStrings.GetString(82334167) & index & ResourceStrings.GetString(82414441) & item)
                    index += 1
                Next

                Dim firstSum As Integer = CInt(onlyNumber(CStr(pageValues(221)))) + CInt(onlyNumber(CStr(pageValues(227))))
                Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & serialText & ResourceStrings.GetString(82437485) & firstSum)

                secondSum = CInt(onlyNumber(CStr(pageValues(197)))) + CInt(onlyNumber(CStr(pageValues(203))))
                Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & serialText & ResourceStrings.GetString(82437526) & secondSum)

                thirdSum = CInt(onlyNumber(CStr(pageValues(209)))) + CInt(onlyNumber(CStr(pageValues(215))))
                Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & serialText & ResourceStrings.GetString(82437499) & thirdSum)

                Dim remainderCount As Integer = totalCount - (secondSum + thirdSum)
                Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & serialText & ResourceStrings.GetString(82437538) & remainderCount)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82431288), ResourceStrings.GetString(82407319) & ex.Message)
            End Try

            Try

                supplyText = String.Empty
                supplySerial = CStr(_dh.Spl_Serial_Doc)
                supplyExtra = String.Empty

                supplyType = _dh.Ink_Cartridge

                supplyLevel = 0
                supplyColor = String.Empty

                supplyText = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                supplyLevel = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                supplyColor = _dh.Color_Black
                supplyExtra = String.Empty
                Me._detailLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & serialText & ResourceStrings.GetString(82438990) & totalCount & ResourceStrings.GetString(82438990) & supplyText & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)

                Me.SaveSupplyLevel(Me._deviceName, Me._deviceSerial, timeText, modelText, brandText, serialText, _dh.Ink_Cartridge, _dh.Color_Black, supplyText, totalCount, supplySerial, supplyLevel)

                supplyText = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                supplyLevel = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                supplyColor = _dh.Color_Cyan
                supplyExtra = String.Empty
                Me._detailLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & serialText & ResourceStrings.GetString(82438990) & totalCount & ResourceStrings.GetString(82438990) & supplyText & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)

                Me.SaveSupplyLevel(Me._deviceName, Me._deviceSerial, timeText, modelText, brandText, serialText, _dh.Ink_Cartridge, _dh.Color_Cyan, supplyText, thirdCount, supplySerial, supplyLevel)

                supplyText = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                supplyLevel = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                supplyColor = _dh.Color_Magenta
                supplyExtra = String.Empty
                Me._detailLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & serialText & ResourceStrings.GetString(82438990) & totalCount & ResourceStrings.GetString(82438990) & supplyText & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)

                Me.SaveSupplyLevel(Me._deviceName, Me._deviceSerial, timeText, modelText, brandText, serialText, _dh.Ink_Cartridge, _dh.Color_Magenta, supplyText, thirdCount, supplySerial, supplyLevel)

                supplyText = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                supplyLevel = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                supplyColor = _dh.Color_Yellow
                supplyExtra = String.Empty
                Me._detailLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & serialText & ResourceStrings.GetString(82438990) & totalCount & ResourceStrings.GetString(82438990) & supplyText & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyExtra & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)

                Me.SaveSupplyLevel(Me._deviceName, Me._deviceSerial, timeText, modelText, brandText, serialText, _dh.Ink_Cartridge, _dh.Color_Yellow, supplyText, thirdCount, supplySerial, supplyLevel)

            Catch ex As Exception

                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82334079))
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceIp)
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                Me._errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

            Me.Alertas = Me.GetDeviceAlerts(deviceIp, community, versionText)
            Me.Eventos = _deviceEvents.GetDeviceAlerts(deviceIp, community, versionText, serialText, _deviceName, _deviceSerial, totalCount)

            Try

                Me.WriteXMLData(deviceIp, community, versionText, brandText, modelText, serialText, dateText)
                Me.SaveInventoryReport(Me._deviceName, Me._deviceSerial, dateText, brandText, modelText, serialText, infoText5, infoText2, statusText, decodedText6, decodedText7, deviceIp, infoText1, firstCode, secondCode)

            Catch ex As Exception

                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceIp)
                Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                Me._errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

        Catch ex As SnmpException

            Me._errorLog.Add(ResourceStrings.GetString(82438662))
            Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82333995))
            Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceIp)
            Me._errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            Me._errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

    End Sub

#End Region

End Class
