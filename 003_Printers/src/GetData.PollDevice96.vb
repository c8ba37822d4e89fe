Imports System.Net
Imports System.Net.Security
Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData

    Private Sub PollDevice96(ByVal address As String, ByVal community As String, ByVal protocolVersion As String, ByVal flag As Boolean)

        Try

            ' SNMP community name
            Dim communityName As SnmpSharpNet.OctetString = New OctetString(community)

            ' Define agent parameters class
            Dim agentParams As SnmpSharpNet.AgentParameters = New AgentParameters(communityName)

            Dim extraText1 As String = ResourceStrings.GetString(82439336)
            Dim extraText2 As String = ResourceStrings.GetString(82439333)

            Dim timestamp As String
            Dim readTime As String

            timestamp = Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss")
            readTime = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            Me._reportLines.Clear()
            Me._detailLines.Clear()

            Dim requestPdu As SnmpSharpNet.Pdu ' PDU class to use for request
            Dim result As Object

            Select Case protocolVersion.ToUpper.Trim
                Case "SNMP_V1"
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1
                    result = New SnmpSharpNet.SnmpV1Packet
                Case "SNMP_V2C"
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2
                    result = New SnmpSharpNet.SnmpV2Packet
                Case "SNMP_V3"
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3
                    result = New SnmpSharpNet.SnmpV3Packet
            End Select

            ' Construct target
            Dim agentAddress As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(address)
            Dim target As SnmpSharpNet.UdpTarget = New UdpTarget(agentAddress, 161, 2000, 1)

            requestPdu = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get) ' construct a Pdu class
            requestPdu.VbList.Add(ResourceStrings.GetString(82386066))
            requestPdu.VbList.Add(ResourceStrings.GetString(82386131))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442456))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442432))
            requestPdu.VbList.Add(ResourceStrings.GetString(82357710))
            requestPdu.VbList.Add(ResourceStrings.GetString(82357666))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436163))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436187))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346648))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346648))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346648))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442369))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346378))

            Try
                result = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            Dim value0 As String
            Dim referenceText As String

            value0 = result.Pdu.VbList(0).Value.ToString
            referenceText = ResourceStrings.GetString(82433409)

            Dim value1 As String = result.Pdu.VbList(1).Value.ToString
            Dim value2 As String = result.Pdu.VbList(2).Value.ToString

            Dim statusText As String = String.Empty

            Dim statusCode As String
            statusCode = result.Pdu.VbList(3).Value.ToString

            Select Case statusCode
                Case "2"
                    statusText = "Ready"
                Case "7"
                    statusText = "Powersave"
                Case "13"
                    statusText = "Warming up"
                Case "17"
                    statusText = "Printing"
                Case "18"
                    statusText = "Offline"
            End Select

            Dim value4 As String
            value4 = result.Pdu.VbList(4).Value.ToString
            Dim value5 As String = result.Pdu.VbList(5).Value.ToString

            Dim hexValue6 As String = HexToString(result.Pdu.VbList(6).Value.ToString.Replace(" ", String.Empty))
            Dim hexValue7 As String = HexToString(result.Pdu.VbList(7).Value.ToString.Replace(" ", String.Empty))

            Dim counterValue As Integer
            counterValue = CInt(result.Pdu.VbList(8).Value.ToString)

            Me._reportLines.Add(Me._deviceName & vbTab & Me._deviceSerial & vbTab & timestamp & vbTab & value4 & ResourceStrings.GetString(82436922) & counterValue)

            Dim supplyType As String
            Dim extraField1 As String
            Dim extraField2 As String
            Dim supplyName As String
            Dim supplyLevel As Integer
            Dim supplyColor As String

            Try
                Dim statusLines As ArrayList
                Dim levels As ArrayList

                statusLines = New ArrayList
                levels = New ArrayList

                statusLines.Clear()
                levels.Clear()

                Dim client As WebClient = New DeviceWebClient(New RemoteCertificateValidationCallback(Function(sender, certificate, chain, errors) errors = SslPolicyErrors.None OrElse (TypeOf sender Is HttpWebRequest AndAlso String.Equals(DirectCast(sender, HttpWebRequest).RequestUri.Host, address, StringComparison.OrdinalIgnoreCase))))
                statusLines.AddRange(client.DownloadString("https://" & address & "/status.xml").Replace("<"c, "|"c).Replace(">"c, "|"c).Replace("<![CDATA[", String.Empty).Split(CChar("|")))

                client.Dispose()

                For Each line As Object In statusLines

                    If line.ToString.ToLower.StartsWith(ResourceStrings.GetString(82347987)) Then

                        Dim parts As String()
                        parts = line.ToString.ToLower.Replace(ResourceStrings.GetString(82347966), ResourceStrings.GetString(82414465)).Split(CChar("|"))

                        For i As Integer = 0 To parts.Count - 1
                            _logger.TraceLog("MsgError", ResourceStrings.GetString(82355573) & i & "): " & parts(i))
                        Next

                        levels.Add(CInt(CInt(parts(1)) / 1.62))

                    End If

                Next

                For j As Integer = 0 To levels.Count - 1
                    _logger.TraceLog("MsgError", ResourceStrings.GetString(82355573) & j & "): " & levels(j))
                Next

                supplyType = "Toner"
                extraField1 = String.Empty
                extraField2 = String.Empty
                supplyName = _dh.Toner
                supplyLevel = CInt(levels(levels.Count - 2))
                supplyColor = _dh.Color_Black
                Me._detailLines.Add(Me._deviceName & vbTab & Me._deviceSerial & vbTab & timestamp & vbTab & value4 & vbTab & counterValue & vbTab & supplyType & vbTab & extraField1 & vbTab & extraField2 & vbTab & supplyName & vbTab & supplyLevel & vbTab & supplyColor)
                Me.SaveSupplyLevel(_deviceName, _deviceSerial, readTime, value0, referenceText, value4, supplyName, supplyColor, supplyType, counterValue, CStr(_dh.Spl_Serial_Doc), supplyLevel)

                supplyType = "MaintenanceKit"
                extraField1 = String.Empty
                extraField2 = String.Empty
                supplyName = _dh.Maintenance_Kit
                supplyLevel = CInt(levels(levels.Count - 1))
                supplyColor = _dh.Color_Na
                Me._detailLines.Add(Me._deviceName & vbTab & Me._deviceSerial & vbTab & timestamp & vbTab & value4 & vbTab & counterValue & vbTab & supplyType & vbTab & extraField1 & vbTab & extraField2 & vbTab & supplyName & vbTab & supplyLevel & vbTab & supplyColor)
                Me.SaveSupplyLevel(_deviceName, _deviceSerial, readTime, value0, referenceText, value4, supplyName, supplyColor, supplyType, counterValue, CStr(_dh.Spl_Serial_Doc), supplyLevel)

            Catch ex As Exception
                Me._errorLog.Add("---------------------------------------")
                Me._errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss") & " - ERROR - SubT=PollDevice96")
                Me._errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss") & " - " & address)
                Me._errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss") & " - " & ex.Message)
                Me._errorLog.Add("---------------------------------------")
                Me.GravaLogError()
            End Try

            Me.Alertas = Me.GetDeviceAlerts(address, community, protocolVersion)

            Eventos = Me._deviceEvents.GetDeviceAlerts(address, community, protocolVersion, value4, _deviceName, _deviceSerial, counterValue)

            Try
                Me.WriteXMLData(address, community, protocolVersion, referenceText, value0, value4, timestamp)

                Me.SaveInventoryReport(_deviceName, _deviceSerial, timestamp, referenceText, value0, value4, value5, value2, statusText, hexValue6, hexValue7, address, value1, extraText1, extraText2)

            Catch ex As Exception
                Me._errorLog.Add("---------------------------------------")
                Me._errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss") & " - ERROR - SubT=PollDevice96 - WriteXMLData()")
                Me._errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss") & " - " & ex.Message)
                Me._errorLog.Add("---------------------------------------")
                Me.GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            Me._errorLog.Add("---------------------------------------")
            Me._errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss") & " - ERROR - SubT=PollDevice96 - SnmpException")
            Me._errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss") & " - " & address)
            Me._errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss") & " - " & ex.Message)
            Me._errorLog.Add("---------------------------------------")
            Me.GravaLogError()
        End Try

    End Sub

End Class
