' Polls one device over SNMP with the given host and credentials, then turns the replies into
' report lines, alert lists, an XML file and a saved inventory record. Text values such as name,
' serial, maker, model and version are read first; then page counters are converted to integers,
' traced and added to _reportLines, which is cleared at the start so it holds only this run's
' lines. Every report line begins with the class fields _deviceName and _deviceSerial, so those
' must be set before the call. Alerts are gathered after the counters because the event query
' takes the page total. Errors while writing the XML or saving are logged and the run goes on,
' while an SnmpException ends the run with a trace entry.
#Region " Imports "

Imports System.Text

Imports SnmpSharpNet

Imports System.Xml

#Region " Code Security "
#If X86 Then
Imports DOC.L
Imports DOC.SNMPScan
#Else
Imports DOCX86.L
Imports DOCX86.SNMPScan
#End If
#End Region

#End Region

Partial Public Class GetData

    '
    Private Sub ExportDeviceRecords2(ByVal AppHost As String,
                                     ByVal AppUser As String,
                                     ByVal AppPass As String,
                                     ByVal fromAddress As Boolean)
        '
        Try
            'setando os logs
            _logger.TraceLog(cstCurrMethod, ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)

            'Executa a limpeza do objeto cheio (se houver) pois serão carregados
            'nas próximas linhas
            _reportLines.Clear()
            _detailLines.Clear()
            _logger.TraceLog(cstCurrMethod, "System woke up for work!")

            'Guid ID (utilizado para saber que os dados capturados por este processo)
            Dim GUID As String = "c93486cc-2dd9-4defr-85a5-3f59090kky01dddd11dd"
            ' The method name doubles as the client value handed to both WriteXMLData and
            ' SaveInventoryReport.
            Dim cliente As String = cstCurrMethod

            'pega no OID a lista de variáveis do GVG para gerar o arquivo
            Dim pegaIP As String = QueryValueText(AppHost, AppUser, AppPass, "1.3.6.1.2.1.1.5.0")
            ' Declared here but filled only after the other counters are read.
            Dim PRINTED_IMPR As Integer
            Dim Serial As String = QueryValueText(AppHost, AppUser, AppPass, "1.3.6.1.2.1.43.5.1.1.17.1")
            Dim inventario As String = QueryValueText(AppHost, AppUser, AppPass, ResourceStrings.GetString(82442456))
            '
            Dim manufacturer As String = HexToString(QueryValueText(AppHost, AppUser, AppPass, "1.3.6.1.2.1.43.9.2.1.5.1.1").Replace(" ", String.Empty))
            Dim model As String = HexToString(QueryValueText(AppHost, AppUser, AppPass, "1.3.6.1.2.1.25.3.2.1.3.1").Replace(" ", String.Empty))
            Dim fimVersao As String() = QueryValueText(AppHost, AppUser, AppPass, "1.3.6.1.2.1.1.1.0").Replace(","c, ";"c).Split(";"c)
            ' The description is split on commas and semicolons and the second piece is taken as
            ' the version. If the text has no separator, the version is empty.
            Dim versao As String = If(fimVersao.Length > 1, fimVersao(1), String.Empty)
            '
            Dim dtColl As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' Owner and description come from fixed resource strings, not from the device.
            Dim ownerDevice As String = ResourceStrings.GetString(82443000)
            Dim deviceDescription As String = ResourceStrings.GetString(82437233)
            '
            _logger.TraceLog(cstCurrMethod, "System loading data.")
            ' If the reply is not numeric text, CInt throws an InvalidCastException, which the
            ' outer handler does not catch because it handles only SnmpException.
            Dim TotalPages As Integer = CInt(QueryValueText(AppHost, AppUser, AppPass, "1.3.6.1.2.1.43.10.2.1.4.1.1"))
            _logger.TraceLog(cstCurrMethod, "TotalPagesPrinters = " & CStr(TotalPages))
            Dim BlackPages As Integer = CInt(QueryValueText(AppHost, AppUser, AppPass, "1.3.6.1.2.1.43.10.2.1.4.1.17"))
            _logger.TraceLog(cstCurrMethod, "BlackPagesPrinters = " & CStr(BlackPages))
            Dim ColorPages As Integer = CInt(QueryValueText(AppHost, AppUser, AppPass, "1.3.6.1.2.1.43.10.2.1.4.1.20"))
            _logger.TraceLog(cstCurrMethod, "ColorPagesPrinters = " & CStr(ColorPages))
            Dim ColorPagesA3 As Integer = CInt(QueryValueText(AppHost, AppUser, AppPass, "1.3.6.1.2.1.43.10.2.1.4.1.19"))
            _logger.TraceLog(cstCurrMethod, "ColorA3PagesPrinters = " & CStr(ColorPagesA3))
            Dim ColorPagesA4 As Integer = CInt(QueryValueText(AppHost, AppUser, AppPass, ResourceStrings.GetString(82366001)))
            _logger.TraceLog(cstCurrMethod, "ColorA4PagesPrinters = " & CStr(ColorPagesA4))
            PRINTED_IMPR = CInt(QueryValueText(AppHost, AppUser, AppPass, "1.3.6.1.4.1.1602.1.11.1.4.1.7.1.2"))
            _logger.TraceLog(cstCurrMethod, ResourceStrings.GetString(82366779) & CStr(PRINTED_IMPR))
            ' Two counters are added together. For example, replies of 300 and 50 give 350. A sum
            ' past Integer.MaxValue raises an OverflowException.
            Dim totalColor As Integer = CInt(QueryValueText(AppHost, AppUser, AppPass, ResourceStrings.GetString(82369499))) +
                                        CInt(QueryValueText(AppHost, AppUser, AppPass, ResourceStrings.GetString(82369449)))
            _logger.TraceLog(cstCurrMethod, ResourceStrings.GetString(82379679))
            Dim modelCode As String = QueryValueText(AppHost, AppUser, AppPass, ResourceStrings.GetString(82442432))
            '
            Dim calc_BW_Prints As Boolean = _deviceName.ToUpper().Equals(ResourceStrings.GetString(82362617))
            ' On a match, A3 color pages are added to black and A4 color pages to color. For
            ' example, Black 1000 and A3 200 give 1200 on the BlackPagesPrinters line, while the
            ' A3 line still reports 200.
            If calc_BW_Prints Then
                BlackPages = BlackPages + ColorPagesA3
                ColorPages = ColorPages + ColorPagesA4
            End If
            ' Each line has the form name;serial;date;pegaIP;key=value, such as
            ' "P1;S9;<date>;host1;TotalA4Printers=5000". The date is the same for every line of
            ' one run.
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & dtColl & ";" & pegaIP & ";TotalA4Printers=" & CStr(TotalPages))
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & dtColl & ";" & pegaIP & ";BlackPagesPrinters=" & CStr(BlackPages))
            ' On this line and the next two, the text between pegaIP and the count comes from a
            ' resource string rather than a literal.
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & dtColl & ";" & pegaIP & ResourceStrings.GetString(82443870) & CStr(ColorPages))
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & dtColl & ";" & pegaIP & ResourceStrings.GetString(82380222) & CStr(ColorPagesA3))
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & dtColl & ";" & pegaIP & ResourceStrings.GetString(82380196) & CStr(ColorPagesA4))
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & dtColl & ";" & pegaIP & ";PRINTED_IMPR=" & CStr(PRINTED_IMPR))
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & dtColl & ";" & pegaIP & ResourceStrings.GetString(82437485) & CStr(totalColor))
            '
            _logger.TraceLog(cstCurrMethod, "gathering alerts")
            '
            '-------------Gather Alerts----------------
            Me.Alertas = GetDeviceAlerts(AppHost, AppUser, AppPass)
            '
            Me.Eventos = _deviceEvents.GetDeviceAlerts(AppHost, AppUser, AppPass,
                                                       pegaIP, _deviceName, _deviceSerial, TotalPages)
            '
            'Grava a lista no xml
            Try
                ' The XML write and the record save share one Try. If WriteXMLData throws,
                ' SaveInventoryReport is skipped and only the error log is written. Commas in maker,
                ' model and serial are turned into # before saving.
                WriteXMLData(AppHost, AppUser, AppPass,
                             GUID, cliente, pegaIP, dtColl)
                '
                'De acordo com código do cliente, grava a lista no Banco de Dados
                '-----------  BEGIN GRAVAÇÃO DO ARQUIVO    ----------------
                '-----------------------------------------------------------
                SaveInventoryReport(_deviceName,
                   _deviceSerial,
                   dtColl,
                   GUID,
                   cliente,
                   pegaIP,
                   versao,
                   inventario,
                   String.Empty,
                   manufacturer.Replace(","c, "#"c),
                   model.Replace(","c, "#"c),
                   AppHost,
                   Serial.Replace(","c, "#"c),
                   ownerDevice,
                   deviceDescription)
                '-----------------------------------------------------------
                '-----------   END GRAVAÇÃO DO ARQUIVO     ----------------
            Catch ex As Exception

                ' The "~" lines mark the start and end of one error entry. The timestamps use the
                ' same format resource as dtColl.
                _errorLog.Add("~")
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & " ERROR")
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & "  -> " & ex.Message)
                _errorLog.Add("~")
                'Add log with all errors and continue
                GravaLogError()
            End Try


        Catch ex2 As SnmpSharpNet.SnmpException

            ' Report lines added before the failure stay in _reportLines, and the XML write and
            ' the save are not reached.
            _logger.TraceLog(cstCurrMethod, "SNMP Error -> " & ex2.Message)

        End Try

    End Sub

End Class
