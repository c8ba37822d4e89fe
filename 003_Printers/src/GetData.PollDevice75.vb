Imports SnmpSharpNet

Partial Public Class GetData


#Region "Private Types"



#End Region

#Region "Private Functions"
    ''' <summary>
    ''' Reads eight values in one Get, then queries each counter and supply separately, appends the
    ''' report lines, and passes the results to WriteXMLData and SaveInventoryReport.
    ''' </summary>
    Private Sub PollDevice75(ByVal hostAddress As String, ByVal community As String, ByVal versionText As String, ByVal flag As Boolean)
        Try
            Dim descriptor As String
            Dim totalPages As Integer
            Dim oidAddress As String
            Dim totalCounter As String
            Dim printCount As Integer

            Dim sqlDate As String

            Dim result As Object
            Dim timeStamp As String
            Dim request As Pdu
            Dim statusText As String
            Dim errorState As String
            ' Construct Authentication structure
            ' SNMPv1 & SNMPv2c communities


            ' Utilização do método por OctetString
            Dim communityString As New OctetString(community)

            ' Creates an AgentParameters object with the community string.
            Dim agentParams As New AgentParameters(communityString)
            Dim colorCount As Integer
            Dim copyCount As Integer
            Dim totalPageCount As Integer
            Dim monoCount As Integer
            Dim extraCount As Integer
            Dim scannedCount As Integer
            ' sourceSystem and sourceModule go unchanged as the last two arguments to SaveInventoryReport.
            Dim sourceSystem As String = _
            "UHJpbnRlcnM="
            Dim sourceModule As String = _
            "cHJpbnRlcl9tb25pdG9yaW5n"

            ' Two renderings of the current time: timeStamp goes into the report lines, the XML
            ' and SaveInventoryReport; sqlDate goes only to the supply history calls.
            timeStamp = Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss")

            sqlDate = Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss")


            ' Limpando contadores e colors de Debug no log
            _reportLines.Clear()
            ' The lists are instance fields, so they are cleared here to keep lines from a
            ' previous poll on this instance out of this one.
            _detailLines.Clear()

            ' Versão do SNMP que será utilizada para consultar o dispositivo
            Select Case versionText.ToUpper.Trim
                ' The version text is trimmed and upper-cased before matching, so spacing and case
                ' in the setting do not matter. A value matching no case leaves agentParams at the
                ' version it was created with.
                Case ResourceStrings.GetString(82414588)
                    ' Versão 1
                    agentParams.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    ' Versão 2
                    agentParams.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    ' Versão 3
                    agentParams.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select

            ' Fim da versão do SNMP
            Dim agentAddress As New IpAddress(hostAddress)
            ' Port 161 is the standard SNMP agent port; each request waits 2000 ms and is retried
            ' once before failing.
            Dim target As New UdpTarget(agentAddress, 161, 2000, 1)

            ' Pdu class used for all requests
            request = New Pdu(PduType.Get)
            ' Aqui, dentro desta variavel podemos add quais OIDs obter (utilizando ADD)
            request.VbList.Add("1.3.6.1.2.1.43.10.2.1.4.1.1")
            request.VbList.Add("1.3.6.1.4.1.641.6.2.1.1.0")
            request.VbList.Add("1.3.6.1.4.1.2699.1.2.1.2.1.1.3.1")
            request.VbList.Add("1.3.6.1.4.1.11.2.3.9.4.2.1.1.2.3.1.3.13")
            request.VbList.Add("1.3.6.1.4.1.11.2.4.3.1.17.0")
            request.VbList.Add("1.3.6.1.2.1.43.5.1.1.17.1")
            request.VbList.Add(ResourceStrings.GetString(82436187))
            request.VbList.Add(ResourceStrings.GetString(82436163))

            ' Make SNMP request
            Try
                result = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try
            oidAddress = ResourceStrings.GetString(82408263)
            ' Indexes into VbList follow the order the OIDs were added above: 0 is the counter, 1
            ' the descriptor, 2 the serial, 3 the model, 4 the status code, 5 the page total, 6
            ' and 7 the two messages. Adding, removing or reordering an OID shifts every read
            ' below.
            totalCounter = result.Pdu.VbList(0).Value.ToString
            ' location is never filled in this method and reaches SaveInventoryReport empty.
            Dim location As String = String.Empty
            Dim model As String = result.Pdu.VbList(3).Value.ToString
            Dim serialNumber As String = result.Pdu.VbList(2).Value.ToString
            descriptor = result.Pdu.VbList(1).Value.ToString
            ' CInt throws if the page total is not numeric.
            totalPages = CInt(result.Pdu.VbList(5).Value.ToString)

            ' remove white space
            Dim message2 As String = HexToString(result.Pdu.VbList(6).Value.ToString.Replace(vbNewLine, String.Empty).Replace(vbNullChar, String.Empty).Replace(vbTab, String.Empty))
            ' remove white space
            Dim message1 As String = HexToString(result.Pdu.VbList(7).Value.ToString.Replace(vbNewLine, String.Empty).Replace(vbNullChar, String.Empty).Replace(vbTab, String.Empty))

            statusText = String.Empty
            errorState = result.Pdu.VbList(4).Value.ToString

            ' Codes outside 1 to 5 leave statusText empty, and it is passed to SaveInventoryReport as is.
            Select Case errorState
                Case "1"
                    statusText = "other"
                Case "2"
                    statusText = "unknown"
                Case "3"
                    statusText = "idle"
                Case "4"
                    statusText = "printing"
                Case "5"
                    statusText = "warmup"
            End Select

            ' Every report line has the same layout: device name, serial, timestamp and descriptor
            ' joined by the globe marker, then a marker for the counter and its value. Only that
            ' last marker and number differ between lines.
            _reportLines.Add(_deviceName + "🌍" + _deviceSerial + "🌍" + timeStamp + "🌍" + descriptor + "ðŸ““°" + CStr(totalPages))

            ' System.Counters
            totalPageCount = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82408518))
            monoCount = 0
            colorCount = 0
            printCount = 0
            copyCount = 0
            extraCount = 0
            scannedCount = 0

            ' Copy
            copyCount = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82408471)) + QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82409131))
            ' Print
            printCount = totalPages - copyCount
            ' Color
            colorCount = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82408933)) + QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82409375))
            ' Mono
            monoCount = totalPageCount - colorCount
            ' extraCount, scannedCount and faxCount are read directly; only print and mono are
            ' derived.
            extraCount = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82409325))
            ' Scanned
            scannedCount = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82409273))
            ' FAX
            Dim faxCount As Integer = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82348143))

            ' printCount is totalPages less copies, and monoCount is totalPageCount less color,
            ' two totals from different queries. With 12000 pages and 3000 copies, 9000 prints are
            ' reported; nothing keeps either difference at or above zero.
            _reportLines.Add(_deviceName + "🌍" + _deviceSerial + "🌍" + timeStamp + "🌍" + descriptor + ResourceStrings.GetString(82443894) + CStr(copyCount))
            _reportLines.Add(_deviceName + "🌍" + _deviceSerial + "🌍" + timeStamp + "🌍" + descriptor + "ðŸ–¨" + CStr(printCount))
            _reportLines.Add(_deviceName + "🌍" + _deviceSerial + "🌍" + timeStamp + "🌍" + descriptor + ResourceStrings.GetString(82380239) + CStr(totalPageCount))
            _reportLines.Add(_deviceName + "🌍" + _deviceSerial + "🌍" + timeStamp + "🌍" + descriptor + ResourceStrings.GetString(82380222) + CStr(colorCount))
            _reportLines.Add(_deviceName + "🌍" + _deviceSerial + "🌍" + timeStamp + "🌍" + descriptor + ResourceStrings.GetString(82380196) + CStr(monoCount))
            _reportLines.Add(_deviceName + "🌍" + _deviceSerial + "🌍" + timeStamp + "🌍" + descriptor + ResourceStrings.GetString(82379870) + CStr(faxCount))
            _reportLines.Add(_deviceName + "🌍" + _deviceSerial + "🌍" + timeStamp + "🌍" + descriptor + "ðŸ’¾" + CStr(scannedCount))
            _reportLines.Add(_deviceName + "🌍" + _deviceSerial + "🌍" + timeStamp + "🌍" + descriptor + ResourceStrings.GetString(82437485) + CStr(extraCount))

            ' Nivel do Toner Cyan
            QueryTonerLevels(hostAddress, community, versionText, sqlDate, totalPages, printCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, totalCounter, oidAddress, _deviceSerial, descriptor)
            '  Nivel do Toner Magenta
            QueryTonerLevels(hostAddress, community, versionText, sqlDate, totalPages, printCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, totalCounter, oidAddress, _deviceSerial, descriptor)
            '  Nivel do Toner Yellow
            QueryTonerLevels(hostAddress, community, versionText, sqlDate, totalPages, printCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, totalCounter, oidAddress, _deviceSerial, descriptor)
            '  Nivel do Toner Black
            QueryTonerLevels(hostAddress, community, versionText, sqlDate, totalPages, printCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, totalCounter, oidAddress, _deviceSerial, descriptor)

            ' Historico de atualizacoes de Imaging de Cyan.
            QueryTonerLevels(hostAddress, community, versionText, sqlDate, totalPages, printCount, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Cyan, totalCounter, oidAddress, _deviceSerial, descriptor)
            ' Historico de atualizacoes de Imaging de Magenta.
            QueryTonerLevels(hostAddress, community, versionText, sqlDate, totalPages, printCount, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, totalCounter, oidAddress, _deviceSerial, descriptor)
            ' Historico de atualizacoes de Imaging de Yellow.
            QueryTonerLevels(hostAddress, community, versionText, sqlDate, totalPages, printCount, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, totalCounter, oidAddress, _deviceSerial, descriptor)
            ' Historico de atualizacoes de Imaging de Black.
            QueryTonerLevels(hostAddress, community, versionText, sqlDate, totalPages, printCount, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.Drum_Photoconductor, _dh.Color_Black, totalCounter, oidAddress, _deviceSerial, descriptor)

            ' Historico de atualizacoes de Developer Cyan.
            QueryTonerLevels(hostAddress, community, versionText, sqlDate, totalPages, printCount, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Developer, _dh.Color_Cyan, totalCounter, oidAddress, _deviceSerial, descriptor)
            ' Historico de atualizacoes de Developer Magenta.
            QueryTonerLevels(hostAddress, community, versionText, sqlDate, totalPages, printCount, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Developer, _dh.Color_Magenta, totalCounter, oidAddress, _deviceSerial, descriptor)
            ' Historico de atualizacoes de Developer Yellow.
            QueryTonerLevels(hostAddress, community, versionText, sqlDate, totalPages, printCount, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Developer, _dh.Color_Yellow, totalCounter, oidAddress, _deviceSerial, descriptor)
            ' Historico de atualizacoes de Developer Black.
            QueryTonerLevels(hostAddress, community, versionText, sqlDate, totalPages, printCount, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), _dh.Developer, _dh.Color_Black, totalCounter, oidAddress, _deviceSerial, descriptor)

            ' Historico de atualizacões de Fuser.
            QueryTonerLevels(hostAddress, community, versionText, sqlDate, totalPages, printCount, ResourceStrings.GetString(82410064), ResourceStrings.GetString(82410037), ResourceStrings.GetString(82410006), _dh.Fuser, _dh.Color_Na, totalCounter, oidAddress, _deviceSerial, descriptor)
            ' Historico de atualizacões de Image Transfer Kit.
            QueryTonerLevels(hostAddress, community, versionText, sqlDate, totalPages, printCount, ResourceStrings.GetString(82410475), ResourceStrings.GetString(82410444), ResourceStrings.GetString(82410401), _dh.Image_Transfer_Kit, _dh.Color_Na, totalCounter, oidAddress, _deviceSerial, descriptor)
            ' Historico de atualizacões de Transfer Roller.
            QueryTonerLevels(hostAddress, community, versionText, sqlDate, totalPages, printCount, ResourceStrings.GetString(82410370), ResourceStrings.GetString(82410343), ResourceStrings.GetString(82410296), _dh.Transfer_Roller, _dh.Color_Na, totalCounter, oidAddress, _deviceSerial, descriptor)
            ' Historico de atualizacões de Ozone Filter.
            QueryTonerLevels(hostAddress, community, versionText, sqlDate, totalPages, printCount, ResourceStrings.GetString(82410269), ResourceStrings.GetString(82410750), ResourceStrings.GetString(82410707), CStr(_dh.Konica_Ozone_Filter), _dh.Color_Na, totalCounter, oidAddress, _deviceSerial, descriptor)

            ' Verifica os alerts / warnings da impressora
            Alertas = GetDeviceAlerts(hostAddress, community, versionText)

            ' The events receive totalPages as the page count, not totalPageCount.
            Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, versionText, descriptor, _deviceName, _deviceSerial, totalPages)

            ' Grava os dados no XML
            Try
                ' The XML is written before SaveInventoryReport, so if WriteXMLData throws, SaveInventoryReport is skipped for this
                ' poll; a failure in either is logged under the same WriteXMLData heading.
                WriteXMLData(hostAddress, community, versionText, oidAddress, totalCounter, descriptor, timeStamp)

                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, oidAddress, totalCounter, descriptor, location, model, statusText, message1, message2, hostAddress, serialNumber, sourceSystem, sourceModule)

            Catch ex As System.Exception
                ' Same framed block as the SNMP error below, with a different heading;
                ' GravaLogError is called right after each block.
                _errorLog.Add("∙∙━══════════************[◉_◉]************══════════━∙∙")
                _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") + " - Error Add of WriteXMLData")
                _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") + ResourceStrings.GetString(82413964) + hostAddress)
                _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add("∙∙━══════════************[◉_◉]************══════════━∙∙")

                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' Only SnmpException is handled here. A non-numeric reply makes CInt throw a different
            ' exception, which leaves this method and reaches the caller without being logged.
            _errorLog.Add("∙∙━══════════************[◉_◉]************══════════━∙∙")
            _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") + " - Error connecting device")
            _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") + ResourceStrings.GetString(82413964) + hostAddress)
            _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add("∙∙━══════════************[◉_◉]************══════════━∙∙")

            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Queries each value separately, records four counter lines and toner
    ''' histories only, then writes the XML and calls SaveInventoryReport.
    ''' </summary>
    Private Sub PollHomologDevice(ByVal hostAddress As String, ByVal community As String, ByVal versionText As String)
        Try
            _logger.TraceLog("GLib.SNMPThread.GetData", "starting")
            ' Cleared at the start so a previous device's value does not remain.
            DeviceHomolog = String.Empty

            ' Limpando contadores e colors de Debug no log
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog("GLib.SNMPThread.GetData", ResourceStrings.GetString(82379712))
            Dim descriptor As String
            Dim totalCount As Integer
            Dim oidAddress As String = ResourceStrings.GetString(82408263)
            Dim counterValue As String = QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82412659))
            descriptor = QueryValueText(hostAddress, community, versionText, "oid_total_pages")

            Dim timeStamp As String
            Dim printCount As Integer
            Dim lastStatus As String
            Dim sqlDate As String
            Dim faxCount As Integer
            Dim serialNumber As String = QueryValueText(hostAddress, community, versionText, "oid_serialnumber")
            Dim model As String = QueryValueText(hostAddress, community, versionText, "oid_model")
            ' message1, message2 and serialNumber have commas turned into '#' before they reach
            ' SaveInventoryReport, and the status argument is sent empty.
            Dim message1 As String = HexToString(QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82436163)).Replace(vbTab, String.Empty))
            Dim message2 As String = HexToString(QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82436187)).Replace(vbTab, String.Empty))

            ' Homologacao do Device
            QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim location As String = String.Empty

            'Deixa em um formato que possa ser utilizado no XML e Banco de Dados
            timeStamp = Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss")
            sqlDate = Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss")
            Dim sourceSystem As String = _
                "UHJpbnRlcnM="
            Dim sourceModule As String = _
                "cHJpbnRlcl9tb25pdG9yaW5n"

            _logger.TraceLog("GLib.SNMPThread.GetData", ResourceStrings.GetString(82379703))
            totalCount = 0

            ' These counters read 0 for a non-numeric reply.
            Dim scannedCount As Integer = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82409273))
            printCount = QueryValueInt(hostAddress, community, versionText, "oid_total")
            faxCount = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82409131))
            ' Calcula o total de Prints da impressora
            totalCount = printCount + faxCount

            ' Deixa no formato que possa se usado no XML e Banco de Dados
            _reportLines.Add(_deviceName + "🌍" + _deviceSerial + "🌍" + timeStamp + "🌍" + descriptor + "ðŸ““°" + CStr(totalCount))
            ' Here the marker that carries copyCount in PollDevice75 carries faxCount. The first
            ' line holds printCount plus faxCount, e.g. 5000 + 200 gives 5200.
            _reportLines.Add(_deviceName + "🌍" + _deviceSerial + "🌍" + timeStamp + "🌍" + descriptor + ResourceStrings.GetString(82443894) + CStr(faxCount))
            _reportLines.Add(_deviceName + "🌍" + _deviceSerial + "🌍" + timeStamp + "🌍" + descriptor + "ðŸ–¨" + CStr(printCount))
            _reportLines.Add(_deviceName + "🌍" + _deviceSerial + "🌍" + timeStamp + "🌍" + descriptor + "ðŸ’¾" + CStr(scannedCount))

            ' Qual é o Ultimo Status
            _logger.TraceLog("GLib.SNMPThread.GetData", "showing LastStatus")

            ' Pega o valor do OID e do Status
            lastStatus = QueryValueText(hostAddress, community, versionText, "oid_lastStatus")

            _logger.TraceLog("GLib.SNMPThread.GetData", "Creating histories")
            ' Histórico de Toners
            QueryCountedSupply(hostAddress, community, versionText, sqlDate, totalCount, printCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82443236), _dh.Toner, _dh.Color_Cyan, counterValue, oidAddress, _deviceSerial, descriptor)
            ' Toner only; this path records no drum, developer, fuser or other supply histories,
            ' and the total passed is totalCount.
            QueryCountedSupply(hostAddress, community, versionText, sqlDate, totalCount, printCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82443088), _dh.Toner, _dh.Color_Magenta, counterValue, oidAddress, _deviceSerial, descriptor)
            QueryCountedSupply(hostAddress, community, versionText, sqlDate, totalCount, printCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82443468), _dh.Toner, _dh.Color_Yellow, counterValue, oidAddress, _deviceSerial, descriptor)
            QueryCountedSupply(hostAddress, community, versionText, sqlDate, totalCount, printCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82443320), _dh.Toner, _dh.Color_Black, counterValue, oidAddress, _deviceSerial, descriptor)

            ' Alerts apresentados pelo dispositivos monitorados (Status Code)
            Alertas = GetDeviceAlerts(hostAddress, community, versionText)
            ' totalCount, prints plus fax, is the page count given to the events.
            Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, versionText, descriptor, _deviceName, _deviceSerial, totalCount)

            'Grava os dados no XML
            Try
                ' Grava os dados em um XML antes de preencher o banco de dados
                WriteXMLData(hostAddress, community, versionText, oidAddress, counterValue, descriptor, timeStamp)
                ' Grava no Banco de Dados
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, oidAddress, counterValue, descriptor, location, model, String.Empty, message1.Replace(","c, "#"c), message2.Replace(","c, "#"c), hostAddress, serialNumber.Replace(","c, "#"c), sourceSystem, sourceModule)
            Catch ex As System.Exception
                _errorLog.Add("∙∙━══════════************[◉_◉]************══════════━∙∙")
                _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") + " - Error Add of WriteXMLData")
                _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd HH:mm:ss") + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add("∙∙━══════════************[◉_◉]************══════════━∙∙")

                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' An SNMP failure here goes only to the trace log; it is not added to _errorLog and
            ' GravaLogError is not called.
            _logger.TraceLog(ResourceStrings.GetString(82430350), "falure - trying to get data" + ex.Message)
        End Try
    End Sub

#End Region


End Class
