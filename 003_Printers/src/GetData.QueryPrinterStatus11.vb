' Reads a printer's identity, supply and status values with one SNMP Get, then fetches the
' device's information XML page over HTTP to read a media count, and passes the collected values
' to the class's report and XML writers. Later steps read the SNMP reply's bindings by position,
' so the order in which OIDs are added to the request decides which value lands in which variable.
' The shared _reportLines list is cleared at the start and filled with semicolon-separated lines
' during the run. An SNMP failure ends the method with a trace entry, while failures in the HTTP
' and file steps are logged and do not stop the final report calls.
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Xml
Imports SnmpSharpNet
Imports TorneRo.Resources.Library
Partial Public Class GetData

    Private Sub QueryPrinterStatus11(ByVal printerIp As String, ByVal community As String, ByVal protocol As String, ByVal flag As Boolean)
        _logger.TraceLog("IP: " + printerIp, "Starting HP Ink OfficeJet MCYK SNMP")

        Dim request As SnmpSharpNet.Pdu
        Dim result As Object

        Try
            Dim communityString As OctetString
            Dim agentParams As AgentParameters

            communityString = New OctetString(community)
            agentParams = New SnmpSharpNet.AgentParameters(communityString)

            Dim defaultValue1 = "N/A"
            Dim defaultValue2 = "N/A"
            ' Both time strings are taken once, so every record written by this call carries the
            ' same time.
            Dim timestamp = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
            Dim monthYear As String = Format(Date.Now, "MM/yyyy")

            ' Cleared so that lines from an earlier printer query do not carry into this one's
            ' report.
            _reportLines.Clear()

            'Settings protocol manually in my case
            Select Case protocol.ToUpper.Trim
                ' An empty or blank protocol matches here, because VB string comparison treats
                ' vbNullString and "" as equal, and this selects SNMP v1. Any value other than
                ' SNMP2 or SNMP3, such as "SNMP1", matches no case and leaves the version as
                ' AgentParameters set it.
                Case Constants.vbNullString
                    agentParams.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case "SNMP2"
                    agentParams.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case "SNMP3"
                    agentParams.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select

            Dim agentAddress As New SnmpSharpNet.IpAddress(printerIp)
            ' Uses port 161, a 2000 ms timeout and one retry. A request that gets no answer ends
            ' in the outer handler, which logs SnmpException as a time-out.
            Dim target As New UdpTarget(agentAddress, 161, 2000, 1)

            request = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get) 'pdu class used for v1,v2,v3
            ' The reply's VbList keeps this order: index 0 is the serial, 1 the name, 2 the supply
            ' description, 3 the status, and 4 and 5 the supply values, as read below.
            request.VbList.Add("1.3.6.1.2.1.43.5.1.1.17")
            request.VbList.Add("1.3.6.1.2.1.43.5.1.1.16")
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.6.1.1")
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.1")
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.8.1.1")
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.2")

            'Send request and wait for response
            Dim serialNumber As String
            Try
                result = target.Request(request, agentParams)
            Finally
                ' Closed in Finally so that the UDP target is released even when Request throws.
                target.Close()
            End Try

            ' result is declared Object, so these member accesses are late-bound and are resolved
            ' at run time against the packet that Request returned.
            serialNumber = result.Pdu.VbList(0).Value.ToString
            Dim model As String = "HP Ink OfficeJet MCYK"

            Dim printerName As String = result.Pdu.VbList(1).Value.ToString
            Dim supplyDescription As String = result.Pdu.VbList(2).Value.ToString

            ' Prefix letters and NUL characters are removed before HexToString. For example,
            ' "0x4142" becomes "4142", and any other x in the text is removed as well.
            Dim supplyValue As String = HexToString(result.Pdu.VbList(4).Value.ToString.Replace("0x", String.Empty).Replace("x", String.Empty).Replace("X", String.Empty).Replace("0X", String.Empty).Replace(Chr(0), String.Empty))
            Dim supplyValue2 As String = HexToString(result.Pdu.VbList(5).Value.ToString.Replace("0x", String.Empty).Replace("x", String.Empty).Replace("X", String.Empty).Replace("0X", String.Empty).Replace(Chr(0), String.Empty))

            _logger.TraceLog("IP: " + printerIp, serialNumber)
            _logger.TraceLog("IP: " + printerIp, model)
            _logger.TraceLog("IP: " + printerIp, printerName)
            _logger.TraceLog("IP: " + printerIp, supplyDescription)
            _logger.TraceLog("IP: " + printerIp, supplyValue)
            _logger.TraceLog("IP: " + printerIp, supplyValue2)

            Dim statusText As String = String.Empty
            ' Only codes 3 to 7 get a label. Any other value leaves statusText empty, and the
            ' empty text is what gets logged and saved.
            Select Case result.Pdu.VbList(3).Value.ToString
                Case "3"
                    statusText = "Other"
                Case "4"
                    statusText = "Unknown"
                Case "5"
                    statusText = "No error"
                Case "6"
                    statusText = "Low paper"
                Case "7"
                    statusText = "No paper"
            End Select
            _logger.TraceLog("IP: " + printerIp, statusText)

            Try
                Dim mediaCount As Integer = 0
                Dim counterValue As Integer = 0

                Try
                    ' If the lookup or the conversion fails, the empty Catch skips this report
                    ' line and counterValue stays 0.
                    counterValue = CInt(result.Pdu.VbList(6).Value.ToString)
                    _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timestamp & ";" & supplyValue & ";" & counterValue)
                Catch
                End Try
                Try
                    Dim lines As String() = Web_Request("http://" & printerIp & "/hp/device/desc/deviceinformation.xml", String.Empty).Split(Chr(13))
                Catch ex As Exception
                End Try

                ' This callback checks this client's requests alone. It accepts a certificate only
                ' when there are no policy errors.
                Dim certificateCallback As New RemoteCertificateValidationCallback(Function(sender As Object, certificate As System.Security.Cryptography.X509Certificates.X509Certificate, chain As System.Security.Cryptography.X509Certificates.X509Chain, sslErrors As Net.Security.SslPolicyErrors) sslErrors = Net.Security.SslPolicyErrors.None)
                Dim client As New DeviceWebClient(certificateCallback)
                Dim xmlContent As String = client.DownloadString("http://" & printerIp & "/hp/device/desc/deviceinformation.xml")
                client.Dispose()
                ' The temp folder under the application directory holds the downloaded page so
                ' that XmlDocument can load it from disk.
                Dim tempMissing As Boolean = Directory.Exists(My.Application.Info.DirectoryPath + "\temp").Equals(False)
                If tempMissing Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath + "\temp")
                End If
                Dim xmlPath As String = My.Application.Info.DirectoryPath + "\temp" + "\" & printerIp & "_" & Format(Date.Now, "yyyyMMdd") & ".xml"
                Try
                ' Two specific characters are removed from the page text before it is saved, so
                ' the loaded XML does not contain them.
                File.WriteAllText(xmlPath, xmlContent.Replace(ChrW(8207), String.Empty).Replace(ChrW(179), String.Empty))
                Dim xmlDoc As New XmlDocument
                ' With no resolver, external DTDs and entities referenced by the page are not
                ' fetched during Load.
                xmlDoc.XmlResolver = Nothing
                xmlDoc.Load(xmlPath)
                Try
                    ' If the DPM, DeviceInformation or Distrib_Media node is missing,
                    ' SelectSingleNode returns Nothing and the chained call throws. The error is
                    ' traced, mediaCount stays 0, and the report line below is still written, with
                    ' 0.
                    mediaCount = CInt(xmlDoc.SelectSingleNode("DPM").SelectSingleNode("DeviceInformation").SelectSingleNode("Distrib_Media").InnerText)
                Catch ex As Exception
                    _logger.TraceLog("IP: " + printerIp, ex.Message)
                End Try

                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timestamp & ";" & supplyValue & ";" & mediaCount)

                Finally
                    ' The file is deleted even when saving or loading fails, so pages do not pile
                    ' up in temp.
                    File.Delete(xmlPath)
                End Try
                ' mediaCount here is the parsed value, or 0 if parsing failed.
                HP_Ink_OfficeJet_MCYK_XML_2(printerIp, monthYear, serialNumber, supplyValue, mediaCount, 0)

                WriteXMLData(printerIp, community, protocol, model, serialNumber, supplyValue, timestamp)

                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, model, serialNumber, supplyValue, supplyValue2, supplyDescription, statusText, String.Empty, String.Empty, printerIp, printerName, defaultValue1, defaultValue2)
            Catch ex As Exception
                ' A failure in the download, file or report steps lands here. The message is
                ' traced and the method goes on to the next block.
                _logger.TraceLog("IP: " + printerIp, "Erro ao buscar contador com página XML " + ex.Message)
            End Try
            Try
                ' These calls run after the block above whether it succeeded or failed, so the
                ' SNMP values reach the report even when the web page could not be read.
                WriteXMLData(printerIp, community, protocol, model, serialNumber, supplyValue, timestamp)
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, model, serialNumber, supplyValue, supplyValue2, supplyDescription, statusText, String.Empty, String.Empty, printerIp, printerName, defaultValue1, defaultValue2)
            Catch ex As Exception
                ' Failures here are written as a framed entry in _errorLog and flushed through
                ' GravaLogError instead of being traced.
                _errorLog.Add("- - - - - - Error - - - - - -")
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - Get_Data_Meter")
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - " & ex.Message)
                _errorLog.Add("- - - - - - Error - - - - - -")
                GravaLogError()
            End Try
        Catch ex As SnmpSharpNet.SnmpException
            ' Only SnmpException is caught at this level. Other exceptions raised outside the
            ' inner handlers leave the method.
            _logger.TraceLog("IP: " + printerIp, "TIME OUT!")
            _logger.TraceLog("IP: " + printerIp, ex.Message)
        End Try

    End Sub
End Class
