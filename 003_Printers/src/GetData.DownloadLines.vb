Imports System.Text
Imports System.Text.RegularExpressions
Imports TorneRo.Resources.Library.Configuracoes
Imports TorneRo.Resources.Library.Dados
Imports TorneRo.Resources.Library.Utils
Imports SnmpSharpNet
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Management

Partial Public Class GetData

#Region "Variáveis"
#End Region

#Region "Métodos"

    Private Function DownloadLines(ByVal url As String) As ArrayList

        Try
            Dim json As String
            Dim wc As WebClient = New DeviceWebClient(Function(sender, certificate, chain, errors) AcceptsDeviceCertificate(sender, errors, New Uri(url).Host))
            Dim myList As ArrayList
            Dim wordsRag() As String
            Dim counterList As Integer
            json = wc.DownloadString(url)
            json = Regex.Replace(json, "<[^>]*(>|$)", String.Empty)
            json = json.Replace("/li", String.Empty)
            json = json.Replace("/ul", String.Empty)
            json = json.Replace("/dl", String.Empty)
            json = json.Replace("/dt", String.Empty)
            json = json.Replace("/dd", String.Empty)
            json = json.Replace("via Dell", String.Empty).Trim()
            json = json.Replace("Dell", String.Empty).Trim()
            json = json.Replace(ResourceStrings.GetString(82414465), String.Empty)
            json = json.Replace(ControlChars.Cr, "|"c)
            json = json.Replace("|-|", ResourceStrings.GetString(82414465))
            json = json.Replace("...", String.Empty)
            json = json.Replace("-", String.Empty)
            json = json.Replace(ResourceStrings.GetString(82414449), String.Empty)
            json = json.Replace("<", String.Empty)
            json = json.Replace(ResourceStrings.GetString(82414449), String.Empty)
            json = json.Replace("Page</br>", String.Empty)
            json = json.Replace("window.newWindow()", String.Empty)
            json = json.Replace("window.newWindow(this.href" + vbCrLf, String.Empty)
            json = json.Replace("window.newWindow(this.href", String.Empty)
            json = json.Replace("window.newWindow(this.href);", String.Empty)
            json = json.Replace("newWindow(this.href" + vbCrLf, String.Empty)
            json = json.Replace("newWindow(this.href;", String.Empty)
            json = json.Replace("newWindow(this.href)", String.Empty)
            json = json.Replace(ResourceStrings.GetString(82402064), String.Empty)
            json = json.Replace("newWindow(this.href", String.Empty)
            json = json.Replace(";", String.Empty)
            json = json.Replace("'", String.Empty)
            json = json.Replace("'*'", String.Empty)
            json = json.Replace("%20", String.Empty)
            json = json.Replace("''", String.Empty)
            json = json.Replace("(', '_blank', ')", String.Empty)
            json = json.Replace(vbCrLf + vbCrLf, String.Empty)
            json = json.Replace(ResourceStrings.GetString(82402807), String.Empty)
            json = json.Replace(ResourceStrings.GetString(82402764), String.Empty)
            json = json.Replace(ResourceStrings.GetString(82438990), String.Empty)
            json = json.Replace(ResourceStrings.GetString(82412121), String.Empty)

            Do Until json.Contains("|||") = False
                json = json.Replace("|||", ResourceStrings.GetString(82414465))
            Loop

            myList = New ArrayList
            myList.Clear()
            wordsRag = json.Split("|")
            For counterList = 0 To wordsRag.Count - 1
                If wordsRag(counterList).ToString.Trim.Equals(String.Empty) = False Then
                    myList.Add(wordsRag(counterList).Trim.ToLower)
                End If
            Next
            Return myList

        Catch ex As Exception
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & Chr(9) & url)
            _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & Chr(9) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
            Dim myList As New ArrayList
            myList.Clear()
            Return myList
        End Try

    End Function

    Private Sub QueryPrinter2(ByVal host As String, ByVal community As String, ByVal version As String)

        Dim retorn As String

        _logger.TraceLog(ResourceStrings.GetString(82412688), "Start")
        retorn = QueryValueText(host, community, version, "HTTP://")
        _logger.TraceLog(ResourceStrings.GetString(82412688), "Url Retorn   " & retorn)
        Select Case retorn
            Case "NOSNMP"
                _logger.TraceLog(ResourceStrings.GetString(82412688), "This Printer does not have SNMP Protocol")
            Case "HTTPS"
            Case Else
                QuerySnmp(host, community, version)
        End Select


    End Sub

    Private Sub QuerySnmp(ByVal host As String, ByVal community As String, ByVal version As String)
        Try
            Dim versionSnmp, datehour As String
            Dim listOid() As String
            Dim agentParameters As AgentParameters
            Dim octetStringCommunity As OctetString
            Dim pdu As Pdu
            Dim packet As Object
            octetStringCommunity = New OctetString(community)
            agentParameters = New AgentParameters(octetStringCommunity)
            Dim SheetsIsSupport As String = ResourceStrings.GetString(82439336)
            Dim ColorIsSupport As String = ResourceStrings.GetString(82439333)

            datehour = Format(Date.Now, "dd/MM/yyyy HH:mm:ss")
            _reportLines.Clear()

            versionSnmp = version.ToUpper().Trim()
            Select Case versionSnmp
                Case "SNMPV1"
                    agentParameters.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet()
                Case "SNMPV2"
                    agentParameters.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet()
                Case "SNMPV3"
                    agentParameters.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet()
            End Select

            Dim peer As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(host)
            Dim target As UdpTarget = New UdpTarget(CType(peer, System.Net.IPAddress), 161, 2000, 1)

            pdu = New Pdu(PduType.Get)
            pdu.VbList.Add("1.3.6.1.2.1.25.3.2.1.3.1")
            pdu.VbList.Add(ResourceStrings.GetString(82392063))
            pdu.VbList.Add(ResourceStrings.GetString(82392030))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82439184))

            Try
                packet = target.Request(pdu, agentParameters)
            Finally
                target.Close()
            End Try
            listOid = packet.Pdu.VbList(0).Value.ToString.Split(" ")
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + datehour +
                                  ResourceStrings.GetString(82438990) + packet.Pdu.VbList(1).Value.ToString().Replace(Chr(34), String.Empty) + "##" + packet.Pdu.VbList(5).Value.ToString())
            Try
                WriteXMLData(host, community, version, listOid(0), packet.Pdu.VbList(0).Value.ToString, packet.Pdu.VbList(1).Value.ToString(), datehour)
                SaveInventoryReport(_deviceName, _deviceSerial, datehour, listOid(0), packet.Pdu.VbList(0).Value.ToString, packet.Pdu.VbList(1).Value.ToString().Replace(Chr(34), String.Empty), packet.Pdu.VbList(2).Value.ToString(), packet.Pdu.VbList(4).Value.ToString(), String.Empty, String.Empty, String.Empty, host, packet.Pdu.VbList(3).Value.ToString(), SheetsIsSupport, ColorIsSupport)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " An error occured while the data was obtained by snmp")
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & Chr(9) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " An error occurred when obtaining data from the printer")
            _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & Chr(9) & host)
            _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & Chr(9) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub
#End Region

End Class
