Imports System.Collections.Generic
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Text.RegularExpressions
Imports SnmpSharpNet

Partial Public Class GetData


    Private Shared ReadOnly _deviceHosts As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    Private Shared Function ValidateDeviceCertificate(sender As Object, certificate As X509Certificate, chain As X509Chain, policyErrors As SslPolicyErrors) As Boolean
        If policyErrors = SslPolicyErrors.None Then Return True
        Dim request As HttpWebRequest = TryCast(sender, HttpWebRequest)
        If request Is Nothing Then Return False
        SyncLock _deviceHosts
            Return _deviceHosts.Contains(request.RequestUri.Host)
        End SyncLock
    End Function

    Public Function Lexmark_PegaScanWeb(Url As String) As Integer

        Try
            SyncLock _deviceHosts
                _deviceHosts.Add(New Uri(Url).Host)
            End SyncLock


            Dim sData As String
            Dim oClientURL As WebClient
            oClientURL = New DeviceWebClient(AddressOf ValidateDeviceCertificate)

            Using oClientURL
                sData = oClientURL.DownloadString(Url).ToLower
            End Using

            Dim LineDataLexmark As ArrayList = New ArrayList
            LineDataLexmark.Clear()
            LineDataLexmark.AddRange(sData.Split(vbLf))


            ' Pegar numeros de paginas de scan no documento 
            For Each tempNumScan As Object In LineDataLexmark
                If tempNumScan.ToString.Contains("scan_total_pages") Then
                    Dim regexObj As Regex = New Regex("[-]{0,1}[0-9]*val")
                    Dim matchResult As Match = regexObj.Match(tempNumScan.ToString)
                    Return matchResult.Value.Replace("val", String.Empty)
                End If
            Next
            For Each tempNumScan As Object In LineDataLexmark
                If tempNumScan.ToString.Contains("total_scan_count") Then
                    Dim regexObj As Regex = New Regex("[-]{0,1}[0-9]*val")
                    Dim matchResult As Match = regexObj.Match(tempNumScan.ToString)
                    Return matchResult.Value.Replace("val", String.Empty)
                End If
            Next
            For Each tempNumScan As Object In LineDataLexmark
                If tempNumScan.ToString.Contains("scan_count") Then
                    Dim regexObj As Regex = New Regex("[-]{0,1}[0-9]*val")
                    Dim matchResult As Match = regexObj.Match(tempNumScan.ToString)
                    Return matchResult.Value.Replace("val", String.Empty)
                End If
            Next

            For Each tempNumScan As Object In LineDataLexmark
                If tempNumScan.ToString.Contains("numscan") Then
                    Dim regexObj As Regex = New Regex("[-]{0,1}[0-9]*val")
                    Dim matchResult As Match = regexObj.Match(tempNumScan.ToString)
                    Return matchResult.Value.Replace("val", String.Empty)
                End If
            Next


            For Each tempNumScan As Object In LineDataLexmark
                If tempNumScan.ToString.Contains("total_scans") Then
                    Dim regexObj As Regex = New Regex("[-]{0,1}[0-9]*val")
                    Dim matchResult As Match = regexObj.Match(tempNumScan.ToString)
                    Return matchResult.Value.Replace("val", String.Empty)
                End If
            Next

            For Each tempNumScan As Object In LineDataLexmark
                If tempNumScan.ToString.Contains(ResourceStrings.GetString(82380769)) Then
                    Dim regexObj As Regex = New Regex("[-]{0,1}[0-9]*val")
                    Dim matchResult As Match = regexObj.Match(tempNumScan.ToString)
                    Return matchResult.Value.Replace("val", String.Empty)
                End If
            Next
            Return 0
        Catch ex As Exception
            Return 0
        End Try

    End Function

    Public Function TradutorLexmark(_html As String) As String

        _html = _html.Replace("<val xsi:type=""xsd:string"">000", "<val xsi:type=""xsd:string"">leD")
        _html = _html.Replace("val xsi:type=""xsd:string", "val xsi:type=""xsd:string""")
        _html = _html.Replace("</val>", "</val >")

        _html = _html.Replace("<val xsi:type=""xsd:string"">000", "<val xsi:type=""xsd:string"">leD")
        _html = _html.Replace("val xsi:ty""xsd:string", "val xsi:type=""xsd:string""")
        _html = _html.Replace("</val>", "</val >")

        _html = _html.Replace("<val xsi:type=""xsd:string"">0", "<val xsi:type=""xsd:string"">leD")
        _html = _html.Replace("val xsi:type=""xsd:", "val xsi:type=""xsd:string""")
        _html = _html.Replace(ResourceStrings.GetString(82380578), "</val >")

        _html = _html.Replace(ResourceStrings.GetString(82380565), "<val xsi:type=""xsd:string"">leD")
        _html = _html.Replace(ResourceStrings.GetString(82380545), "val xsi:type=""xsd:string""")
        _html = _html.Replace(ResourceStrings.GetString(82385131), "</val >")

        _html = _html.Replace(ResourceStrings.GetString(82385113), ResourceStrings.GetString(82385108))
        _html = _html.Replace(ResourceStrings.GetString(82385088), "<val xsi:type=""xsd:string"">leD")
        _html = _html.Replace(ResourceStrings.GetString(82385084), "val xsi:type=""xsd:string""")
        _html = _html.Replace(ResourceStrings.GetString(82385051), "</val >")

        _html = _html.Replace(ResourceStrings.GetString(82385046), ResourceStrings.GetString(82385108))
        _html = _html.Replace(ResourceStrings.GetString(82385088), "<val xsi:type=""xsd:string"">leD")
        _html = _html.Replace(ResourceStrings.GetString(82385029), "val xsi:type=""xsd:string""")
        _html = _html.Replace(ResourceStrings.GetString(82384996), "</val >")

        _html = _html.Replace(ResourceStrings.GetString(82384981), "<val xsi:type=""xsd:string"">leD")
        _html = _html.Replace(ResourceStrings.GetString(82384961), "val xsi:type=""xsd:string""")
        _html = _html.Replace(ResourceStrings.GetString(82384951), "</val >")

        _html = _html.Replace(ResourceStrings.GetString(82384933), "<val xsi:type=""xsd:string"">leD")
        _html = _html.Replace(ResourceStrings.GetString(82384912), "val xsi:type=""xsd:string""")
        _html = _html.Replace(ResourceStrings.GetString(82384901), "</val >")

        _html = _html.Replace(ResourceStrings.GetString(82385396), ResourceStrings.GetString(82385108))
        _html = _html.Replace(ResourceStrings.GetString(82385379), "<val xsi:type=""xsd:string"">leD")
        _html = _html.Replace(ResourceStrings.GetString(82385360), "val xsi:type=""xsd:string""")
        _html = _html.Replace(ResourceStrings.GetString(82385342), "</val >")

        _html = _html.Replace(ResourceStrings.GetString(82385326), ResourceStrings.GetString(82385108))
        _html = _html.Replace(ResourceStrings.GetString(82385309), "<val xsi:type=""xsd:string"">leD")
        _html = _html.Replace(ResourceStrings.GetString(82385289), "val xsi:type=""xsd:string""")
        _html = _html.Replace(ResourceStrings.GetString(82385264), "</val >")

        _html = _html.Replace(ResourceStrings.GetString(82385396), ResourceStrings.GetString(82385108))
        _html = _html.Replace(ResourceStrings.GetString(82385249), "<val xsi:type=""xsd:string"">leD")
        _html = _html.Replace(ResourceStrings.GetString(82385246), "val xsi:type=""xsd:string""")
        _html = _html.Replace(ResourceStrings.GetString(82385212), "</val >")

        _html = _html.Replace(ResourceStrings.GetString(82385199), ResourceStrings.GetString(82385108))
        _html = _html.Replace(ResourceStrings.GetString(82385180), "<val xsi:type=""xsd:string"">leD")
        _html = _html.Replace(ResourceStrings.GetString(82385659), "val xsi:type=""xsd:string""")
        _html = _html.Replace(ResourceStrings.GetString(82385610), "</val >")

        _html = _html.Replace(ResourceStrings.GetString(82385599), ResourceStrings.GetString(82385108))
        _html = _html.Replace(ResourceStrings.GetString(82385309), "<val xsi:type=""xsd:string"">leD")
        _html = _html.Replace(ResourceStrings.GetString(82385582), "val xsi:type=""xsd:string""")
        _html = _html.Replace(ResourceStrings.GetString(82385521), "</val >")

        _html = _html.Replace(ResourceStrings.GetString(82385507), ResourceStrings.GetString(82385108))
        _html = _html.Replace(ResourceStrings.GetString(82385489), "<val xsi:type=""xsd:string"">leD")
        _html = _html.Replace(ResourceStrings.GetString(82385487), "val xsi:type=""xsd:string""")
        _html = _html.Replace(ResourceStrings.GetString(82385449), "</val >")

        _html = _html.Replace(ResourceStrings.GetString(82385433), ResourceStrings.GetString(82385108))
        _html = _html.Replace(ResourceStrings.GetString(82385430), "<val xsi:type=""xsd:string"">leD")
        _html = _html.Replace(ResourceStrings.GetString(82385414), "val xsi:type=""xsd:string""")
        _html = _html.Replace(ResourceStrings.GetString(82385877), "</val >")

        _html = _html.Replace(ResourceStrings.GetString(82385870), ResourceStrings.GetString(82385108))
        _html = _html.Replace(ResourceStrings.GetString(82385853), "<val xsi:type=""xsd:string"">leD")
        _html = _html.Replace(ResourceStrings.GetString(82385846), "val xsi:type=""xsd:string""")
        _html = _html.Replace(ResourceStrings.GetString(82385817), "</val >")

        _html = _html.Replace(ResourceStrings.GetString(82385810), ResourceStrings.GetString(82385108))
        _html = _html.Replace(ResourceStrings.GetString(82385807), "<val xsi:type=""xsd:string"">leD")
        _html = _html.Replace(ResourceStrings.GetString(82385784), "val xsi:type=""xsd:string""")
        _html = _html.Replace(ResourceStrings.GetString(82385773), "</val >")

        _html = _html.Replace(ResourceStrings.GetString(82385766), ResourceStrings.GetString(82385108))
        _html = _html.Replace(ResourceStrings.GetString(82385747), "<val xsi:type=""xsd:string"">leD")
        _html = _html.Replace(ResourceStrings.GetString(82385740), "val xsi:type=""xsd:string""")
        _html = _html.Replace(ResourceStrings.GetString(82385717), "</val >")

        _html = _html.Replace(ResourceStrings.GetString(82385710), ResourceStrings.GetString(82385108))
        _html = _html.Replace(ResourceStrings.GetString(82385691), "<val xsi:type=""xsd:string"">leD")
        _html = _html.Replace(ResourceStrings.GetString(82385686), "val xsi:type=""xsd:string""")
        _html = _html.Replace(ResourceStrings.GetString(82385671), "</val >")

        _html = _html.Replace(ResourceStrings.GetString(82386160), ResourceStrings.GetString(82385108))


        Return _html

    End Function

#Region "SNMP"

    Private Sub PollSnmpDevice(prn2ip As String, community As String, ServicePrinterGet As String, ModelPrinterTemp As String, _
                         NServer As Integer, modImpressora2 As Integer, OID1 As String, OID2 As String, OID3 As String, _
                         OID5 As String, clrModo As String, clrColor As String, Cliente As String, _
                         Cidade As String, label1 As String, TcpIpTemp As String)
        Try

            'Parâmetros SNMP

            Dim peer As OctetString
            Dim param As AgentParameters
            Dim requestPdu As Pdu
            Dim resVb As Object


            peer = New OctetString(community)

            param = New AgentParameters(peer)
            'Modo SNMP
            Select Case ServicePrinterGet.ToUpper.Trim
                Case "VERSION 1"
                    param.Version = SnmpVersion.Ver1
                    resVb = New SnmpV1Packet()
                Case "VERSION 2C"
                    param.Version = SnmpVersion.Ver2
                    resVb = New SnmpV2Packet()
                Case "VERSION 3"
                    param.Version = SnmpVersion.Ver3
                    resVb = New SnmpV3Packet()
            End Select

            Dim ipResult = New SnmpSharpNet.IpAddress(prn2ip)
            ' IP SNMP COMUNITY GET
            Dim target = New UdpTarget(CType(ipResult, System.Net.IPAddress), 161, 2000, 1)
            Try

            ' Área de trabalho PDU
            requestPdu = New Pdu(PduType.Get)

            requestPdu.VbList.Add(OID1)
            requestPdu.VbList.Add(OID2)
            requestPdu.VbList.Add(OID3)

            'Faça solicitação SNMP
            resVb = target.Request(requestPdu, param)
            Finally
                target.Close()
            End Try
            Dim BLACK As Integer
            If clrColor.Equals(_dh.Color_Black) Or clrColor.Equals(_dh.Color_Black_K2) Or clrColor.Equals(_dh.Color_Na) Then
                BLACK = NServer
            Else
                BLACK = modImpressora2
            End If
            'Teste se há exceções do agente.
            Dim strOut As String = String.Empty
            Try
                strOut = CallByName(CallByName(CallByName(resVb, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()

                Dim serialOID4 As String = String.Empty
                Dim MODELOD5 As String
                Try
                    MODELOD5 = QueryValueText(prn2ip, community, ServicePrinterGet, OID5)
                Catch
                    MODELOD5 = String.Empty
                End Try
                Dim ModImpressoraType As Integer = CInt(CInt(CallByName(CallByName(CallByName(resVb, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(resVb, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)

                _detailLines.Add(_deviceName + "|" + label1 + "|" + ModelPrinterTemp + "|" + TcpIpTemp + "|" + CStr(BLACK) + "|" + strOut + "|" + MODELOD5 + "|" + serialOID4 + "|" + clrModo + "|" + CStr(ModImpressoraType) + "|" + clrColor)
                SaveSupplyLevel(_deviceName, label1, ModelPrinterTemp, Cliente, Cidade, TcpIpTemp, clrModo, clrColor, strOut, BLACK, MODELOD5, ModImpressoraType)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82438982) + Cliente + ResourceStrings.GetString(82413855) + TcpIpTemp, "GET SNMP -> " + strOut + " -> " + clrColor)
                _logger.TraceLog(ResourceStrings.GetString(82438982) + Cliente + ResourceStrings.GetString(82413855) + TcpIpTemp, ResourceStrings.GetString(82439418) + Cliente + " -> " + TcpIpTemp)
                _logger.TraceLog(ResourceStrings.GetString(82438982) + Cliente + ResourceStrings.GetString(82413855) + TcpIpTemp, ex.Message)
            End Try

        Catch snmpEx As SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82386157), ResourceStrings.GetString(82439368) + snmpEx.Message)
        End Try
    End Sub


#End Region


End Class
