' Polls one printer over SNMP and HTTP and turns the answers into report lines and saved records.
' An SNMP Get reads six values, which are logged. The printer's ProductUsageDyn XML is then
' downloaded, saved to disk, parsed for tray, counter and marker figures, and deleted again. Each
' figure becomes a line in the shared _reportLines list, tagged with _deviceName and
' _deviceSerial. The results are then passed on to HP_Ink_OfficeJet_MCYK_XML, WriteXMLData and
' SaveInventoryReport.
Imports System.Text
Imports TorneRo.Resources.Library
Imports System.IO
Imports System.Xml
Imports SnmpSharpNet
Imports System.Net

Partial Public Class GetData

#Region "Declarations"

#End Region

#Region "Methods"

#Region "Data"

    ''' <summary>
    ''' Version is matched after ToUpper and Trim, so " v2 " selects SNMP version 2.
    ''' </summary>
    Private Sub PollPrinter7(ByVal Ip As String, ByVal Community As String, ByVal Version As String, ByVal EndPoint As Boolean)
        _logger.TraceLog("IP=" & Ip, " Dc2115_S_BW_D_DI_Read Starts")

        Try

            Dim Encoding = New OctetString(Community)
            Dim Snmp_Agent_Parameters = New AgentParameters(Encoding)
            Dim Empresa = "Empresa Ejemplo"
            Dim Departamento = "Centro de Datos"
            Dim Fecha As String = Format(DateTime.Now(), "yyyy/MM/dd")
            Dim Fecha3 As String = Format(DateTime.Now(), "MM-yyyy")
            ' The shared list is cleared first so lines from an earlier poll do not end up in this
            ' printer's report.
            _reportLines.Clear()
            ' Declared as Object, so every member access on the response below is late-bound; the
            ' packet created in the Select is replaced by the result of Target.Request.
            Dim Packet As Object
            Select Case Version.ToUpper().Trim()
                Case "V1"
                    Snmp_Agent_Parameters.Version = SnmpVersion.Ver1
                    Packet = New SnmpV1Packet
                Case "V2"
                    Snmp_Agent_Parameters.Version = SnmpVersion.Ver2
                    Packet = New SnmpV2Packet
                Case "V3"
                    Snmp_Agent_Parameters.Version = SnmpVersion.Ver3
                    Packet = New SnmpV3Packet
            End Select

            Dim IpAcrees = New SnmpSharpNet.IpAddress(Ip)
            ' Port 161, a 2000 ms timeout and one retry, so an unreachable printer blocks for a
            ' few seconds before an SnmpException reaches the outer Catch.
            Dim Target = New UdpTarget(IpAcrees, 161, 2000, 1)
            Dim Pdu As New Pdu(PduType.Get)


            ' The response is read by position (1 model, 2 SerialNumber, 3 Serial and status, 4
            ' uptime, 5 Serial1), so adding or reordering OIDs shifts every index used below.
            Pdu.VbList.Add("1.3.6.1.2.1.1.1.0")
            Pdu.VbList.Add("1.3.6.1.2.1.1.5.0")
            Pdu.VbList.Add("1.3.6.1.2.1.43.8.2.1.14.1.1")
            Pdu.VbList.Add("1.3.6.1.2.1.43.5.1.1.17.1") 'SerialNumber
            Pdu.VbList.Add("1.3.6.1.2.1.1.3.0")  '(tiempo de inicio del agente)
            Pdu.VbList.Add("1.3.6.1.2.1.25.1.6.0")
            Try
                ' Target is closed in Finally even when the request times out.
                Packet = Target.Request(Pdu, Snmp_Agent_Parameters)
            Finally
                Target.Close()
            End Try


            Dim tiempo_encendido_ = Packet.Pdu.VbList(4).Value.ToString()
            Dim NombreImpresora = "NOMBRE DE IMPRESORA"
            Dim ModeloImpresora = Packet.Pdu.VbList(1).Value.ToString()
            Dim SerialNumber = Packet.Pdu.VbList(2).Value.ToString()
            ' Serial, from index 3, prefixes every report line. Both lines apply the same
            ' stripping, so keep them in step.
            Dim Serial = HexToString(Packet.Pdu.VbList(3).Value.ToString().Replace("45-50-4E-", String.Empty).Replace("20-00", String.Empty).Replace("00-20", String.Empty).Replace("0-0-0", String.Empty).Replace("0-0-0-", String.Empty))
            ' Same stripping as Serial but applied to the value at index 5; Serial1 only reaches
            ' SaveInventoryReport.
            Dim Serial1 = HexToString(Packet.Pdu.VbList(5).Value.ToString().Replace("45-50-4E-", String.Empty).Replace("20-00", String.Empty).Replace("00-20", String.Empty).Replace("0-0-0", String.Empty).Replace("0-0-0-", String.Empty))
            _logger.TraceLog("IP=" & Ip, tiempo_encendido_)
            _logger.TraceLog("IP=" & Ip, NombreImpresora)
            _logger.TraceLog("IP=" & Ip, ModeloImpresora)
            _logger.TraceLog("IP=" & Ip, SerialNumber)
            _logger.TraceLog("IP=" & Ip, Serial)
            _logger.TraceLog("IP=" & Ip, Serial1)

            'TYPO DE ESTADOS
            Dim RespuestaE = String.Empty
            ' The index 3 value is compared as plain text; if no case matches, RespuestaE stays
            ' empty and the empty string is logged and saved.
            Dim Respuesta2 = Packet.Pdu.VbList(3).Value.ToString()
            Select Case Respuesta2
                Case "1.3.6.1.2.1.43.5.1.1.17.1.1"
                    RespuestaE = "En Linea - Espera"
                Case "1.3.6.1.2.1.43.5.1.1.17.1.4"
                    RespuestaE = "Error"
                Case "1.3.6.1.2.1.43.5.1.1.17.1.5"
                    RespuestaE = "Preparada"
                Case "1.3.6.1.2.1.43.5.1.1.17.1.6"
                    RespuestaE = "Procesando"
                Case "1.3.6.1.2.1.43.5.1.1.17.1.7"
                    RespuestaE = "No Definido"
            End Select

            _logger.TraceLog("IP=" & Ip, RespuestaE)


            Try
                ' Every figure starts at zero, so any figure not read before an error keeps zero.
                Dim Tray1 As Integer = 0
                Dim TrayMax1 As Integer = 0
                Dim TrayCurr1 As Integer = 0
                Dim Tray2 As Integer = 0
                Dim TrayMax2 As Integer = 0
                Dim TrayCurr2 As Integer = 0
                Dim TonerLevels As Integer = 0
                Dim DpmDepartment As Integer = 0
                Dim TrayTonerGeneral As Integer

                ' Inside this Try, download, file, XML and conversion errors are only logged. They
                ' skip everything after them; the saved copy is still deleted.
                Dim client As WebClient = New WebClient
                Dim HTMLCode As String
                ' The client is disposed even if the download fails; that failure goes to the
                ' inner Catch before any file is written.
                Try
                    HTMLCode = client.DownloadString("http://" & Ip & "/DevMgmt/ProductUsageDyn.xml")
                Finally
                    client.Dispose()
                End Try

                ' The folder is created if missing, so WriteAllText does not fail on a fresh
                ' install.
                If System.IO.Directory.Exists(My.Application.Info.DirectoryPath & "\files04\").Equals(False) Then
                    System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\files04\")
                End If

                ' The name holds the IP and a timestamp to the second, so each poll writes its own
                ' file.
                Dim Archivo = My.Application.Info.DirectoryPath & ResourceStrings.GetString(82396135) & Ip & "_" & Format(DateTime.Now(), "yyyy-MM-dd-HH-mm-ss") & "_.xml"
                Try
                System.IO.File.WriteAllText(Archivo, HTMLCode.Replace("<psns:", String.Empty).Replace("</psns:", String.Empty))

                Dim Doc As New XmlDocument
                ' With no resolver, external DTDs and entities in the downloaded text are not
                ' fetched.
                Doc.XmlResolver = Nothing
                Doc.Load(Archivo)


                ' InnerText is turned into an Integer by implicit conversion; non-numeric text
                ' throws and lands in the inner Catch.
                Tray1 = Doc.SelectSingleNode("PrtGeneralConfig:ProductUsageDyn").SelectSingleNode("tray1").SelectSingleNode("TrayEstimatedPagesRemaining").InnerText
                TrayMax1 = Doc.SelectSingleNode("PrtGeneralConfig:ProductUsageDyn").SelectSingleNode("tray1").SelectSingleNode("TrayMaxCap").InnerText
                TrayCurr1 = Doc.SelectSingleNode("PrtGeneralConfig:ProductUsageDyn").SelectSingleNode("tray1").SelectSingleNode("TrayCurrentLevel").InnerText


                TrayTonerGeneral = Doc.SelectSingleNode("PrtGeneralConfig:ProductUsageDyn").SelectSingleNode("Counters").ChildNodes.Item(0).InnerText

                ' For MCR or HP5215, in any case, Tray1 is raised to the counter total when lower:
                ' Tray1 40 with TrayTonerGeneral 120 becomes 120.
                If (_deviceName.ToUpper().Equals("MCR") And Tray1 < TrayTonerGeneral) Then
                    Tray1 = TrayTonerGeneral
                End If

                If (_deviceName.ToUpper().Equals("HP5215") And Tray1 < TrayTonerGeneral) Then
                    Tray1 = TrayTonerGeneral
                End If

                ' Each line is name, serial, date (yyyy/MM/dd), Serial, then a label from
                ' resources and the value.
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & Fecha & "," & Serial & ResourceStrings.GetString(82436922) & Tray1)
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & Fecha & "," & Serial & ResourceStrings.GetString(82443894) & TrayMax1)
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & Fecha & "," & Serial & ResourceStrings.GetString(82443870) & TrayCurr1)
                ' + binds tighter than &, so the sum is taken first: TrayCurr1 150 and TrayMax1
                ' 250 append "400".
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & Fecha & "," & Serial & ResourceStrings.GetString(82443833) & TrayCurr1 + TrayMax1)
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & Fecha & "," & Serial & ResourceStrings.GetString(82371168) & TrayTonerGeneral)

                ' The tray1 lines are already in the list, so a failure from here on leaves a
                ' partial report.
                Tray2 = Doc.SelectSingleNode("PrtGeneralConfig:ProductUsageDyn").SelectSingleNode("tray2").SelectSingleNode("TrayEstimatedPagesRemaining").InnerText
                TrayMax2 = Doc.SelectSingleNode("PrtGeneralConfig:ProductUsageDyn").SelectSingleNode("tray2").SelectSingleNode("TrayMaxCap").InnerText
                TrayCurr2 = Doc.SelectSingleNode("PrtGeneralConfig:ProductUsageDyn").SelectSingleNode("tray2").SelectSingleNode("TrayCurrentLevel").InnerText


                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & Fecha & "," & Serial & ResourceStrings.GetString(82437526) & Tray2)
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & Fecha & "," & Serial & ResourceStrings.GetString(82407848) & TrayMax2)
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & Fecha & "," & Serial & ResourceStrings.GetString(82407824) & TrayCurr2)


                If (_deviceName.ToUpper().Equals("HP4345")) Then
                    ' For HP4345 five marker values are summed; adding the Integer to InnerText
                    ' goes through Double, and Math.Round uses banker's rounding, so 10 + "2.5"
                    ' gives 12.
                    TonerLevels = Doc.SelectSingleNode("PrtGeneralConfig:ProductUsageDyn").SelectSingleNode("Markers").SelectSingleNode(ResourceStrings.GetString(82374811)).InnerText
                    TonerLevels = Math.Round(TonerLevels + Doc.SelectSingleNode("PrtGeneralConfig:ProductUsageDyn").SelectSingleNode("Markers").SelectSingleNode(ResourceStrings.GetString(82374835)).InnerText)
                    TonerLevels = Math.Round(TonerLevels + Doc.SelectSingleNode("PrtGeneralConfig:ProductUsageDyn").SelectSingleNode("Markers").SelectSingleNode(ResourceStrings.GetString(82378663)).InnerText)
                    TonerLevels = Math.Round(TonerLevels + Doc.SelectSingleNode("PrtGeneralConfig:ProductUsageDyn").SelectSingleNode("Markers").SelectSingleNode(ResourceStrings.GetString(82378647)).InnerText)
                    TonerLevels = Math.Round(TonerLevels + Doc.SelectSingleNode("PrtGeneralConfig:ProductUsageDyn").SelectSingleNode("Markers").SelectSingleNode("Supply4").InnerText)
                Else
                    ' Every other device uses the Supply4 marker alone.
                    TonerLevels = Doc.SelectSingleNode("PrtGeneralConfig:ProductUsageDyn").SelectSingleNode("Markers").SelectSingleNode("Supply4").InnerText
                End If

                DpmDepartment = Doc.SelectSingleNode("PrtGeneralConfig:ProductUsageDyn").SelectSingleNode("DpmDepartment").SelectSingleNode("TrayEstimatedPagesRemaining").InnerText

                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & Fecha & "," & Serial & ResourceStrings.GetString(82437499) & DpmDepartment)
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & Fecha & "," & Serial & ResourceStrings.GetString(82437485) & TonerLevels)

                Finally
                    ' The saved copy is removed whether or not parsing succeeded.
                    File.Delete(Archivo)
                End Try

                ' Reached only if the whole XML section succeeded; Tray1 is passed after any raise
                ' above, and Fecha3 is month-year.
                HP_Ink_OfficeJet_MCYK_XML(Ip, Fecha3, tiempo_encendido_, Serial, Tray1, TrayCurr1)
                WriteXMLData(Ip, Community, Version, NombreImpresora, tiempo_encendido_, Serial, Fecha)
                SaveInventoryReport(_deviceName, _deviceSerial, Fecha, NombreImpresora, tiempo_encendido_, Serial, Serial1, SerialNumber, RespuestaE, String.Empty, String.Empty, Ip, ModeloImpresora, Empresa, Departamento)


            Catch ex As Exception
                ' Only the message is logged, and the method returns normally. Non-SNMP errors
                ' before this Try are not caught by the outer handler and go to the caller.
                _logger.TraceLog("IP=" & Ip, "Error in Printer getdata error=" + ex.Message)
            End Try


        Catch ex As SnmpSharpNet.SnmpException
            ' Timeouts and SNMP failures end the poll with nothing added to _reportLines.
            _logger.TraceLog("IP=" & Ip, "SNMP Exception")
            _logger.TraceLog("IP=" & Ip, ex.Message)

        End Try
    End Sub


#End Region


#End Region

End Class
