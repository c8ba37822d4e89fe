Imports System.Collections.Concurrent
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Declarations"

    Private Shared ReadOnly _trustedCertificateHosts As New ConcurrentDictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
#End Region
#Region "Canon"
    Private Sub PollPrinter8(ByVal address As String, ByVal community As String, ByVal versionText As String, ByVal flag As Boolean)

        _logger.TraceLog(Resources.Printers_txt6 + address, Resources.Printers_txt1)

        Try

            Dim communityString As OctetString
            Dim agentParams As AgentParameters
            Dim detailText1 As String
            Dim detailText2 As String
            Dim timestampText As String
            Dim timeText As String

            Dim response As Object
            Dim agentAddress As SnmpSharpNet.IpAddress
            Dim target As UdpTarget
            Dim requestPdu As SnmpSharpNet.Pdu

            Dim varValue0 As String
            Dim fixedText As String
            Dim varValue1 As String
            Dim varValue2 As String
            Dim decodedValue4 As String
            Dim decodedValue5 As String
            Dim statusText As String

            Dim total1 As Integer
            Dim total2 As Integer
            Dim total3 As Integer
            Dim total4 As Integer
            Dim total5 As Integer
            Dim total6 As Integer
            Dim total7 As Integer
            Dim total8 As Integer
            Dim total9 As Integer
            Dim totalPages As Integer

            communityString = New OctetString(community)
            agentParams = New AgentParameters(communityString)
            detailText1 = Resources.Printers_txt4
            detailText2 = Resources.Printers_txt2
            timestampText = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            timeText = Format(DateTime.Now, Resources.Printers_txt3)

            _reportLines.Clear()


            Select Case versionText.ToUpper.Trim

                Case Resources.Printers_txt7

                    agentParams.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet()

                Case Resources.Printers_txt9

                    agentParams.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet()

                Case Resources.Printers_txt8

                    agentParams.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet()

            End Select

            agentAddress = New SnmpSharpNet.IpAddress(address)

            target = New UdpTarget(agentAddress, 161, 2000, 1)
            requestPdu = New SnmpSharpNet.Pdu(PduType.Get)
            requestPdu.VbList.Add(Resources.Printers_txt32)
            requestPdu.VbList.Add(Resources.Printers_txt33)
            requestPdu.VbList.Add(Resources.Printers_txt19)
            requestPdu.VbList.Add(Resources.Printers_txt21)
            requestPdu.VbList.Add(Resources.Printers_txt20)
            requestPdu.VbList.Add(Resources.Printers_txt22)
            requestPdu.VbList.Add(Resources.Printers_txt34)

            Try
                response = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            varValue0 = response.Pdu.VbList(0).Value.ToString()

            fixedText = Resources.Printers_txt31
            varValue1 = response.Pdu.VbList(1).Value.ToString()

            varValue2 = response.Pdu.VbList(2).Value.ToString()

            decodedValue4 = Me.HexToString(response.Pdu.VbList(4).Value.ToString.Replace(ControlChars.Quote, String.Empty).Replace(ControlChars.Lf, String.Empty).Replace(ControlChars.FormFeed, String.Empty).Replace(ControlChars.Cr, String.Empty).Replace(ControlChars.VerticalTab, String.Empty))
            decodedValue5 = Me.HexToString(response.Pdu.VbList(5).Value.ToString.Replace(ControlChars.Quote, String.Empty).Replace(ControlChars.Lf, String.Empty).Replace(ControlChars.FormFeed, String.Empty).Replace(ControlChars.Cr, String.Empty).Replace(ControlChars.VerticalTab, String.Empty))

            _logger.TraceLog(Resources.Printers_txt6 + address, varValue0)
            _logger.TraceLog(Resources.Printers_txt6 + address, fixedText)
            _logger.TraceLog(Resources.Printers_txt6 + address, varValue1)
            _logger.TraceLog(Resources.Printers_txt6 + address, varValue2)

            _logger.TraceLog(Resources.Printers_txt6 + address, decodedValue4)
            _logger.TraceLog(Resources.Printers_txt6 + address, decodedValue5)

            statusText = String.Empty

            Dim statusCode As String = response.Pdu.VbList(3).Value.ToString()

            Select Case statusCode

                Case Resources.Printers_txt25

                    statusText = Resources.Printers_txt23

                Case Resources.Printers_txt26

                    statusText = Resources.Printers_txt17

                Case Resources.Printers_txt27

                    statusText = Resources.Printers_txt16

                Case Resources.Printers_txt28

                    statusText = Resources.Printers_txt15

                Case ResourceStrings.GetString(82436995)

                    statusText = ResourceStrings.GetString(82436943)

            End Select


            _logger.TraceLog(Resources.Printers_txt12 + address, statusText)

            Try

                total3 = 0
                total4 = 0
                total1 = 0
                total2 = 0
                total5 = 0
                total6 = 0
                total7 = 0
                total8 = 0
                total9 = 0

                totalPages = QueryValueInt(address, community, versionText, Resources.Printers_txt37)

                Dim _resultStr As String
                If address IsNot Nothing Then
                    _trustedCertificateHosts(address) = True
                End If
                Using client As New DeviceWebClient(AddressOf ValidatePrinterCertificate)
                    _resultStr = client.DownloadString(Resources.Printers_txt39 + address + Resources.Printers_txt35)
                End Using

                _resultStr = _resultStr.ToString().Replace("<br>", "|").Replace(""""c, "'"c)
                _logger.TraceLog(Resources.Printers_txt6 + address, _resultStr)
                _logger.TraceLog(Resources.Printers_txt6 + address, "'")

                Dim _uList As New ArrayList
                Dim _line As Object
                _uList.Clear()

                _uList.AddRange(_resultStr.Split("|"c))

                For Each _line In _uList

                    _logger.TraceLog(Resources.Printers_txt6 & _line, _resultStr)

                    If _line.ToString().Contains(Resources.Printers_txt57) Then

                        Dim _toks() As String = _line.ToString().Replace(Resources.Printers_txt57, String.Empty).Replace(Resources.Printers_txt76, String.Empty).Replace(Resources.Printers_txt40, String.Empty).Split("."c)
                        total1 += CInt(_toks(0).Trim)

                    End If

                    If _line.ToString().Contains(Resources.Printers_txt58) Then

                        Dim _toks() As String = _line.ToString().Replace(Resources.Printers_txt58, String.Empty).Replace(Resources.Printers_txt76, String.Empty).Replace(Resources.Printers_txt40, String.Empty).Split("."c)
                        total2 += CInt(_toks(0).Trim)

                    End If

                    If _line.ToString().Contains(Resources.Printers_txt59) Then

                        Dim _toks() As String = _line.ToString().Replace(Resources.Printers_txt59, String.Empty).Replace(Resources.Printers_txt76, String.Empty).Replace(Resources.Printers_txt40, String.Empty).Split("."c)
                        total3 += CInt(_toks(0).Trim)

                    End If


                    If _line.ToString().Contains(Resources.Printers_txt53) Then

                        Dim _toks() As String = _line.ToString().Replace(Resources.Printers_txt53, String.Empty).Replace(Resources.Printers_txt76, String.Empty).Replace(Resources.Printers_txt40, String.Empty).Split("."c)
                        total4 += CInt(_toks(0).Trim)

                    End If

                    If _line.ToString().Contains(Resources.Printers_txt68) Then

                        Dim _toks() As String = _line.ToString().Replace(Resources.Printers_txt68, String.Empty).Replace(Resources.Printers_txt76, String.Empty).Replace(Resources.Printers_txt40, String.Empty).Split("."c)
                        total5 += CInt(_toks(0).Trim)

                    End If

                    If _line.ToString().Contains(Resources.Printers_txt50) Then

                        Dim _toks() As String = _line.ToString().Replace(Resources.Printers_txt50, String.Empty).Replace(Resources.Printers_txt76, String.Empty).Replace(Resources.Printers_txt40, String.Empty).Split("."c)
                        total6 += CInt(_toks(0).Trim)

                    End If

                    If _line.ToString().Contains(Resources.Printers_txt64) Then

                        Dim _toks() As String = _line.ToString().Replace(Resources.Printers_txt64, String.Empty).Replace(Resources.Printers_txt76, String.Empty).Replace(Resources.Printers_txt40, String.Empty).Split("."c)
                        total7 += CInt(_toks(0).Trim)

                    End If

                    If _line.ToString().Contains(Resources.Printers_txt70) Then

                        Dim _toks() As String = _line.ToString().Replace(Resources.Printers_txt70, String.Empty).Replace(Resources.Printers_txt76, String.Empty).Replace(Resources.Printers_txt40, String.Empty).Split("."c)
                        total8 += CInt(_toks(0).Trim)

                    End If

                    If _line.ToString().Contains(Resources.Printers_txt66) Then

                        Dim _toks() As String = _line.ToString().Replace(Resources.Printers_txt66, String.Empty).Replace(Resources.Printers_txt76, String.Empty).Replace(Resources.Printers_txt40, String.Empty).Split("."c)
                        total9 += CInt(_toks(0).Trim)

                    End If

                Next

                _reportLines.Add(_deviceName _
                             + Resources.Printers_txt40 _
                             + _deviceSerial _
                             + Resources.Printers_txt40 _
                             + timestampText _
                             + Resources.Printers_txt40 _
                             + decodedValue4 _
                             + Resources.Printers_txt61 _
                             + CStr(total1))

                _reportLines.Add(_deviceName _
                             + Resources.Printers_txt40 _
                             + _deviceSerial _
                             + Resources.Printers_txt40 _
                             + timestampText _
                             + Resources.Printers_txt40 _
                             + decodedValue4 _
                             + Resources.Printers_txt42 _
                             + CStr(total2))

                _reportLines.Add(_deviceName _
                             + Resources.Printers_txt40 _
                             + _deviceSerial _
                             + Resources.Printers_txt40 _
                             + timestampText _
                             + Resources.Printers_txt40 _
                             + decodedValue4 _
                             + Resources.Printers_txt41 _
                             + CStr(total4))

                _reportLines.Add(_deviceName _
                             + Resources.Printers_txt40 _
                             + _deviceSerial _
                             + Resources.Printers_txt40 _
                             + timestampText _
                             + Resources.Printers_txt40 _
                             + decodedValue4 _
                             + Resources.Printers_txt74 _
                             + CStr(total5))

                _reportLines.Add(_deviceName _
                             + Resources.Printers_txt40 _
                             + _deviceSerial _
                             + Resources.Printers_txt40 _
                             + timestampText _
                             + Resources.Printers_txt40 _
                             + decodedValue4 _
                             + Resources.Printers_txt73 _
                             + CStr(total6))

                _reportLines.Add(_deviceName _
                             + Resources.Printers_txt40 _
                             + _deviceSerial _
                             + Resources.Printers_txt40 _
                             + timestampText _
                             + Resources.Printers_txt40 _
                             + decodedValue4 _
                             + Resources.Printers_txt65 _
                             + CStr(total7))

                _reportLines.Add(_deviceName _
                             + Resources.Printers_txt40 _
                             + _deviceSerial _
                             + Resources.Printers_txt40 _
                             + timestampText _
                             + Resources.Printers_txt40 _
                             + decodedValue4 _
                             + Resources.Printers_txt71 _
                             + CStr(total8))

                _reportLines.Add(_deviceName _
                             + Resources.Printers_txt40 _
                             + _deviceSerial _
                             + Resources.Printers_txt40 _
                             + timestampText _
                             + Resources.Printers_txt40 _
                             + decodedValue4 _
                             + Resources.Printers_txt72 _
                             + CStr(total9))

                _reportLines.Add(_deviceName _
                             + Resources.Printers_txt40 _
                             + _deviceSerial _
                             + Resources.Printers_txt40 _
                             + timestampText _
                             + Resources.Printers_txt40 _
                             + decodedValue4 _
                             + ResourceStrings.GetString(82381431) _
                             + CStr(totalPages))


                StoreTonerPercent(address, community, versionText, timeText, total1, 0, Resources.Printers_txt44, Resources.Printers_txt45, Resources.Printers_txt46, Resources.Printers_txt30, _dh.Toner, _dh.Color_Black, varValue0, Resources.Printers_txt31, _deviceSerial, decodedValue4)
                WriteXMLData(address, community, versionText, fixedText, varValue0, decodedValue4, timestampText)
                SaveInventoryReport(_deviceName, _deviceSerial, timestampText, fixedText, varValue0, decodedValue4, decodedValue5, varValue2, statusText, String.Empty, String.Empty, address, varValue1, detailText1, detailText2)

                Eventos = _deviceEvents.GetDeviceAlerts(address, community, versionText, decodedValue4, _deviceName, _deviceSerial, total1)


            Catch ex As Exception

                _logger.TraceLog(Resources.Printers_txt12 + address, Resources.Printers_txt29 + ex.Message)

            End Try

        Catch ex1 As SnmpException

            _logger.TraceLog(Resources.Printers_txt12 + address, Resources.Printers_txt24)
            _logger.TraceLog(Resources.Printers_txt12 + address, ex1.Message)

        End Try

    End Sub

    Private Shared Function ValidatePrinterCertificate(ByVal sender As Object, ByVal certificate As X509Certificate, ByVal chain As X509Chain, ByVal policyErrors As SslPolicyErrors) As Boolean
        If policyErrors = SslPolicyErrors.None Then Return True
        Dim request As HttpWebRequest = TryCast(sender, HttpWebRequest)
        Return request IsNot Nothing AndAlso _trustedCertificateHosts.ContainsKey(request.RequestUri.Host)
    End Function

#End Region

End Class
