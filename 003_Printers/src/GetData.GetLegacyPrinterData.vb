Imports System.IO
Imports System.Xml
Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData

    Private Shared ReadOnly _printerCertificateHosts As New System.Collections.Generic.HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    Private Shared Function AcceptLegacyPrinterCertificate(ByVal sender As Object, ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain, ByVal policyErrors As System.Net.Security.SslPolicyErrors) As Boolean

        If policyErrors = System.Net.Security.SslPolicyErrors.None Then Return True

        Dim webRequest As System.Net.WebRequest = TryCast(sender, System.Net.WebRequest)

        If webRequest Is Nothing OrElse webRequest.RequestUri Is Nothing Then Return False

        SyncLock _printerCertificateHosts

            Return _printerCertificateHosts.Contains(webRequest.RequestUri.Host)

        End SyncLock

    End Function

    Private Sub GetLegacyPrinterData(ByVal address As String, ByVal community As String, ByVal versionName As String, ByVal flag As Boolean)

        _logger.TraceLog(ResourceStrings.GetString(82326769) + address, ResourceStrings.GetString(82358185))

        Try

            Dim item As Object

            Dim serialNumber As String

            Dim readTime As String

            Dim deviceId As String

            Dim response As Object

            Dim request As Pdu

            Dim readDate As String

            Dim deviceStatus As String

            Dim totalPages As Integer

            Dim statusCode As String

            Dim modelCounter, queriedValue1, queriedValue2 As Integer

            Dim pageData As String

            Dim agentParams As AgentParameters

            Dim systemVersion As String

            Dim versionKey As String

            Dim counterA, counterB, counterC, counterD, counterE As Integer

            Dim entries As ArrayList

            Dim displayName, modelName, vendorName As String

            Dim extraCounter1, extraCounter2, extraCounter3, extraCounter4, extraCounter5, extraCounter6, extraCounter7, extraCounter8, extraCounter9 As Integer

            Dim counterTokens1() As String

            Dim counterTokens2() As String

            Dim communityString As New OctetString(community)

            agentParams = New AgentParameters(communityString)

            Dim deviceType As String = ResourceStrings.GetString(82443000)

            Dim emptyMarker As String = ResourceStrings.GetString(82437233)

            readTime = Format(Date.Now(), ResourceStrings.GetString(82439080))

            readDate = Format(Date.Now(), ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            versionKey = versionName.ToUpper.Trim

            Select Case versionKey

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

            Dim agentAddress As IpAddress = New IpAddress(address)

            ' Create target

            Dim target As UdpTarget = New UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)

            ' Pdu class used for all requests

            request = New Pdu(PduType.Get)

            ' Add values to be retrieved

            request.VbList.Add(ResourceStrings.GetString(82412720))

            request.VbList.Add(ResourceStrings.GetString(82391976))

            request.VbList.Add(ResourceStrings.GetString(82439209))

            request.VbList.Add(ResourceStrings.GetString(82436139))

            request.VbList.Add(ResourceStrings.GetString(82368311))

            request.VbList.Add(ResourceStrings.GetString(82371372))

            request.VbList.Add(ResourceStrings.GetString(82314850))

            ' Make SNMP request

            Try
                response = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try

            ' Parse SNMP reply

            deviceId = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString

            systemVersion = ResourceStrings.GetString(82433432)

            displayName = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString

            modelName = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString

            serialNumber = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            vendorName = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            _logger.TraceLog(ResourceStrings.GetString(82326769) + address, deviceId)

            _logger.TraceLog(ResourceStrings.GetString(82326769) + address, systemVersion)

            _logger.TraceLog(ResourceStrings.GetString(82326769) + address, displayName)

            _logger.TraceLog(ResourceStrings.GetString(82326769) + address, modelName)

            _logger.TraceLog(ResourceStrings.GetString(82326769) + address, serialNumber)

            _logger.TraceLog(ResourceStrings.GetString(82326769) + address, vendorName)

            deviceStatus = String.Empty

            'Printer device status

            statusCode = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Select Case statusCode

                Case ResourceStrings.GetString(82437027)

                    deviceStatus = ResourceStrings.GetString(82436987) 'online

                Case ResourceStrings.GetString(82437019)

                    deviceStatus = ResourceStrings.GetString(82436983) 'warning

                Case ResourceStrings.GetString(82437011)

                    deviceStatus = ResourceStrings.GetString(82436965) 'testing

                Case ResourceStrings.GetString(82437003)

                    deviceStatus = ResourceStrings.GetString(82436958) 'down

                Case ResourceStrings.GetString(82436995)

                    deviceStatus = ResourceStrings.GetString(82436943) 'unknown

            End Select

            _logger.TraceLog(ResourceStrings.GetString(82326769) + address, deviceStatus)

            Try

                totalPages = 0

                counterA = 0

                counterB = 0

                counterC = 0

                counterD = 0

                counterE = 0

                modelCounter = 0

                extraCounter1 = 0

                extraCounter2 = 0

                extraCounter3 = 0

                extraCounter4 = 0

                extraCounter5 = 0

                queriedValue1 = QueryValueInt(address, community, versionName, ResourceStrings.GetString(82439498))

                queriedValue2 = QueryValueInt(address, community, versionName, ResourceStrings.GetString(82372784))

                Dim queriedValue3 As Integer = QueryValueInt(address, community, versionName, ResourceStrings.GetString(82372839))

                extraCounter6 = 0

                extraCounter7 = 0

                extraCounter8 = 0

                extraCounter9 = 0

                Try

                    ' Accept the printer's self-signed HTTPS certificate

                    Dim pageUri As New Uri(ResourceStrings.GetString(82381403) & address & ResourceStrings.GetString(82375531))

                    SyncLock _printerCertificateHosts

                        _printerCertificateHosts.Add(pageUri.Host)

                    End SyncLock

                    Dim client As System.Net.WebClient = New DeviceWebClient(AddressOf AcceptLegacyPrinterCertificate)

                    pageData = client.DownloadString(pageUri)

                    pageData = pageData.ToString.Replace(ResourceStrings.GetString(82319643), ResourceStrings.GetString(82319634)).Replace(""""c, "'"c)

                    _logger.TraceLog(ResourceStrings.GetString(82326769) + address, pageData)

                    _logger.TraceLog(ResourceStrings.GetString(82326769) + address, ResourceStrings.GetString(82319628))

                    entries = New ArrayList

                    entries.Clear()

                    entries.AddRange(pageData.Split(Chr(124)))

                    For Each item In entries

                        _logger.TraceLog(ResourceStrings.GetString(82326769) & item, pageData)

                        If item.ToString.Contains(ResourceStrings.GetString(82321349)) Then

                            Dim mdlToken() As String = item.ToString.Replace(ResourceStrings.GetString(82321349), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split(Chr(46))

                            totalPages = totalPages + CInt(mdlToken(0).Trim)

                        End If

                        If item.ToString.Contains(ResourceStrings.GetString(82317928)) Then

                            Dim mdlToken() As String = item.ToString.Replace(ResourceStrings.GetString(82317928), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split(Chr(46))

                            counterB = counterB + CInt(mdlToken(0).Trim)

                        End If

                        If item.ToString.Contains(ResourceStrings.GetString(82317855)) Then

                            Dim mdlToken() As String = item.ToString.Replace(ResourceStrings.GetString(82317855), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split(Chr(46))

                            counterA = counterA + CInt(mdlToken(0).Trim)

                        End If

                        If item.ToString.Contains(ResourceStrings.GetString(82321256)) Then

                            Dim mdlToken() As String = item.ToString.Replace(ResourceStrings.GetString(82321256), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split(Chr(46))

                            counterD = counterD + CInt(mdlToken(0).Trim)

                        End If

                        If item.ToString.Contains(ResourceStrings.GetString(82321180)) Then

                            Dim mdlToken() As String = item.ToString.Replace(ResourceStrings.GetString(82321180), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split(Chr(46))

                            extraCounter5 = extraCounter5 + CInt(mdlToken(0).Trim)

                        End If

                        If item.ToString.Contains(ResourceStrings.GetString(82317505)) Then

                            Dim mdlToken() As String = item.ToString.Replace(ResourceStrings.GetString(82317505), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split(Chr(46))

                            counterC = counterC + CInt(mdlToken(0).Trim)

                        End If

                        'Check the equals for the manufacturer

                        If _deviceName.Equals(ResourceStrings.GetString(82329514)) Then

                            If item.ToString.Contains(ResourceStrings.GetString(82329499)) Then

                                Dim mdlToken() As String = item.ToString.Replace(ResourceStrings.GetString(82329499), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split(Chr(46))

                                modelCounter = modelCounter + CInt(mdlToken(0).Trim)

                            End If

                        Else

                            If item.ToString.Contains(ResourceStrings.GetString(82317779)) Then

                                Dim mdlToken() As String = item.ToString.Replace(ResourceStrings.GetString(82317779), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split(Chr(46))

                                modelCounter = modelCounter + CInt(mdlToken(0).Trim)

                            End If

                        End If

                        If item.ToString.Contains(ResourceStrings.GetString(82320604)) Then

                            Dim mdlToken() As String = item.ToString.Replace(ResourceStrings.GetString(82320604), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split(Chr(46))

                            counterE = counterE + CInt(mdlToken(0).Trim)

                        End If

                        If item.ToString.Contains(ResourceStrings.GetString(82320263)) Then

                            Dim mdlToken() As String = item.ToString.Replace(ResourceStrings.GetString(82320263), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split(Chr(46))

                            extraCounter6 = extraCounter6 + CInt(mdlToken(0).Trim)

                        End If

                        If item.ToString.Contains(ResourceStrings.GetString(82320001)) Then

                            Dim mdlToken() As String = item.ToString.Replace(ResourceStrings.GetString(82320001), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split(Chr(46))

                            extraCounter7 = extraCounter7 + CInt(mdlToken(0).Trim)

                        End If

                        If item.ToString.Contains(ResourceStrings.GetString(82320107)) Then

                            Dim mdlToken() As String = item.ToString.Replace(ResourceStrings.GetString(82320107), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split(Chr(46))

                            extraCounter8 = extraCounter8 + CInt(mdlToken(0).Trim)

                        End If

                        If item.ToString.Contains(ResourceStrings.GetString(82320336)) Then

                            Dim mdlToken() As String = item.ToString.Replace(ResourceStrings.GetString(82320336), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split(Chr(46))

                            extraCounter9 = extraCounter9 + CInt(mdlToken(0).Trim)

                        End If

                        If item.ToString.Contains(ResourceStrings.GetString(82318556)) Then

                            Dim mdlToken() As String = item.ToString.Replace(ResourceStrings.GetString(82318556), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split(Chr(46))

                            extraCounter1 = extraCounter1 + CInt(mdlToken(0).Trim)

                        End If

                        If item.ToString.Contains(ResourceStrings.GetString(82318703)) Then

                            Dim mdlToken() As String = item.ToString.Replace(ResourceStrings.GetString(82318703), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split(Chr(46))

                            extraCounter2 = extraCounter2 + CInt(mdlToken(0).Trim)

                        End If

                        If item.ToString.Contains(ResourceStrings.GetString(82324537)) Then

                            counterTokens1 = item.ToString.Replace(ResourceStrings.GetString(82324537), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split(Chr(46))

                            _logger.TraceLog(ResourceStrings.GetString(82329410), CInt(counterTokens1(0).Trim).ToString)

                            extraCounter4 = extraCounter4 + CInt(counterTokens1(0).Trim)

                        End If

                        If item.ToString.Contains(ResourceStrings.GetString(82329395)) Then

                            counterTokens2 = item.ToString.Replace(ResourceStrings.GetString(82329395), String.Empty).Replace(ResourceStrings.GetString(82320021), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty).Split(Chr(46))

                            _logger.TraceLog(ResourceStrings.GetString(82329410), CInt(counterTokens2(0).Trim).ToString)

                            extraCounter3 = extraCounter3 + CInt(counterTokens2(0).Trim)

                        End If

                    Next

                Catch ex As Exception

                    _logger.TraceLog(ResourceStrings.GetString(82329558) + address, ex.Message)

                    Throw

                End Try

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82436922) & totalPages)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443894) & counterA)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443870) & counterB)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437526) & counterD)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437538) & counterC)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82380239) & modelCounter)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82437485) & counterE)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82381431) & queriedValue1)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82319590) & queriedValue3)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & readTime & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82319553) & queriedValue2)

                'Black Toner

                StoreTonerPercent(address, community, versionName, readDate, queriedValue1, queriedValue2, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), _dh.Toner, _dh.Color_Black, deviceId, ResourceStrings.GetString(82433432), _deviceSerial, serialNumber)

                'Cyan Toner

                StoreTonerPercent(address, community, versionName, readDate, queriedValue1, queriedValue2, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), ResourceStrings.GetString(82372912), _dh.Toner, _dh.Color_Cyan, deviceId, ResourceStrings.GetString(82433432), _deviceSerial, serialNumber)

                ' Magenta Toner

                StoreTonerPercent(address, community, versionName, readDate, queriedValue1, queriedValue2, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), ResourceStrings.GetString(82373335), _dh.Toner, _dh.Color_Magenta, deviceId, ResourceStrings.GetString(82433432), _deviceSerial, serialNumber)

                ' Yellow Toner

                StoreTonerPercent(address, community, versionName, readDate, queriedValue1, queriedValue2, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), ResourceStrings.GetString(82373226), _dh.Toner, _dh.Color_Yellow, deviceId, ResourceStrings.GetString(82433432), _deviceSerial, serialNumber)

                ' Fuser usage

                StoreTonerPercent(address, community, versionName, readDate, totalPages, 0, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), String.Empty, _dh.Fuser, _dh.Color_Na, deviceId, ResourceStrings.GetString(82433432), _deviceSerial, serialNumber)

                ' Document Feeder usage

                StoreTonerPercent(address, community, versionName, readDate, totalPages, 0, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), String.Empty, _dh.Document_Feeder, _dh.Color_Na, deviceId, ResourceStrings.GetString(82433432), _deviceSerial, serialNumber)

                ' Clean document feeder rollers

                StoreTonerPercent(address, community, versionName, readDate, totalPages, 0, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), String.Empty, _dh.Clean_Document_Feeder_Rollers, _dh.Color_Na, deviceId, ResourceStrings.GetString(82433432), _deviceSerial, serialNumber)

                WriteXMLData(address, community, versionName, systemVersion, deviceId, serialNumber, readTime)

                SaveInventoryReport(_deviceName, _deviceSerial, readTime, systemVersion, deviceId, serialNumber, vendorName, modelName, deviceStatus, String.Empty, String.Empty, address, displayName, deviceType, emptyMarker)

            Catch ex As Exception

                _logger.TraceLog(ResourceStrings.GetString(82329558) + address, ResourceStrings.GetString(82371497) + ex.Message)

            End Try

        Catch ex As SnmpSharpNet.SnmpException

            _logger.TraceLog(ResourceStrings.GetString(82329558) + address, ResourceStrings.GetString(82378750))

            _logger.TraceLog(ResourceStrings.GetString(82329558) + address, ex.Message)

        End Try

    End Sub

    Public Sub KyoceraDirectAccounting(ByVal Endereco As String)

        'Escreve o ficheiro de XML

        Try

            Dim xmlWriter As XmlTextWriter

            If Directory.Exists(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82326741)).Equals(False) Then

                Directory.CreateDirectory(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82326741))

            End If

            xmlWriter = New XmlTextWriter(My.Application.Info.DirectoryPath & ResourceStrings.GetString(82326696) & Endereco.Trim & ResourceStrings.GetString(82414409), Nothing)

            xmlWriter.WriteStartDocument()

            xmlWriter.Formatting = Formatting.Indented

            xmlWriter.WriteStartElement(ResourceStrings.GetString(82414402))

            'escrever o endereço do xml

            xmlWriter.WriteElementString(ResourceStrings.GetString(82391628), Endereco)

            xmlWriter.WriteEndElement()

            xmlWriter.Close()

        Catch ex2 As Exception

            _logger.TraceLog(ResourceStrings.GetString(82326670), ResourceStrings.GetString(82391607) + ex2.Message)

        End Try

    End Sub

End Class
