' Collects usage counters and inventory values from a colour laser MFP over SNMP and turns them
' into comma-separated rows in the shared _reportLines list; the first routine also reads split
' counters from an XML page fetched from the device over HTTP. Each of the three collection
' routines clears _reportLines, adds one row per counter, then calls GetDeviceAlerts,
' _deviceEvents.GetDeviceAlerts, WriteXMLData and SaveInventoryReport in that order. An
' SnmpException is written to _errorLog and flushed with GravaLogError, and an error in the two
' export calls is logged the same way. GetXmlFilePath keeps downloaded files inside the XML folder
' beside the application.
Imports System.Data.SqlClient
Imports System.Net
Imports System.Text
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports SnmpSharpNet
Imports System.IO
Imports System.ServiceProcess
Imports System.Management
Imports System.Threading
Imports System.Globalization

Partial Public Class GetData

    ' Hp Color Laser Jet MFP M277 Series - Device ID: 1038  
    Private Sub ProcessSnmpReport(ByVal NetworkAddress As String, ByVal Community As String, _
                                  ByVal Version As String, ByVal TonerAlertType As Boolean)
        ' The outer handler catches only SnmpException, so any other exception raised outside the
        ' inner Try blocks, such as a failed CInt on the page count, leaves this routine and goes
        ' to the caller.
        Try
            ' All three routines set the shared DeviceHomolog field to the same model identifier
            ' before any data is collected.
            DeviceHomolog = "HP_Color_LaserJet_Pro_MFP_M277dw"
            Dim ResultsValue As New OctetString(Community)
            Dim Parameters As New AgentParameters(ResultsValue)
            Dim Alerts As String = "No Alerts"

            ' The label and OID text in SerialNumberAdd are not queried here; the text is passed
            ' as the last argument to SaveInventoryReport.
            Dim SerialNumberAdd As String = "Info - Serial Number: 1.3.6.1.4.1.11.2.3.9.4.2.1.1.3.2.0"
            ' DataAverage holds only the day, in yyyy-MM-dd form, and every row and export of one
            ' run gets this same value, even if the run goes past midnight.
            Dim DataAverage As String = Format(DateTime.Now, "yyyy-MM-dd")

            ' Declaração de Variáveis
            Dim Result As Object

            ' Limpa o Array de dados
            _reportLines.Clear()

            ' Verifica a string de conexão
            Select Case Version.ToUpper.Trim
                ' Version is upper-cased and trimmed, so " v2 " matches V2. The packet object each
                ' branch creates is replaced by the return value of Peer.Request, so only
                ' Parameters.Version from this block affects the request.
                Case "V1"
                    Parameters.Version = SnmpVersion.Ver1
                    Result = New SnmpV1Packet
                Case "V2"
                    Parameters.Version = SnmpVersion.Ver2
                    Result = New SnmpV2Packet
                Case "V3"
                    Parameters.Version = SnmpVersion.Ver3
                    Result = New SnmpV3Packet
            End Select

            ' The UdpTarget below uses SNMP port 161, a 2000 ms timeout and one retry, so an
            ' unreachable device raises an SnmpException after a few seconds.
            Dim Target As New SnmpSharpNet.IpAddress(NetworkAddress)

            ' Define o protocolo SNMP a ser utilizado
            Dim Peer As New UdpTarget(Target, 161, 2000, 1)

            ' construct a SNMP request pdu 
            Dim Pdu As New Pdu(PduType.Get)

            'Serial
            Pdu.VbList.Add(".1.3.6.1.4.1.11.2.3.9.4.2.1.1.3.2.0")
            'Printer Model
            Pdu.VbList.Add(".1.3.6.1.2.1.25.3.2.1.3.1")
            'Page Count
            Pdu.VbList.Add(".1.3.6.1.2.1.43.10.2.1.4.1.1")
            'Alerts
            Pdu.VbList.Add(".1.3.6.1.2.1.43.18.1.1.8.1.1")
            'Status
            Pdu.VbList.Add(".1.3.6.1.2.1.25.3.5.1.1.1")
            'Toner Level Magenta 
            Pdu.VbList.Add(".1.3.6.1.2.1.43.11.1.1.9.1.5")
            'Toner Level Amarelo 
            Pdu.VbList.Add(".1.3.6.1.2.1.43.11.1.1.9.1.6")
            'Toner Level Ciano
            Pdu.VbList.Add(".1.3.6.1.2.1.43.11.1.1.9.1.4")
            'Toner Level Black
            Pdu.VbList.Add(".1.3.6.1.2.1.43.11.1.1.9.1.3")

            ' The Finally closes the UDP socket even when Request throws, and the SnmpException
            ' then reaches the outer handler. The response VbList keeps the order in which the
            ' OIDs were added above, so each index read below is a position in that list.
            Try
                Result = Peer.Request(Pdu, Parameters)
            Finally
                Peer.Close()
            End Try

            ' AlertsType starts empty and keeps that value unless one of the cases below matches;
            ' it is passed to SaveInventoryReport.
            Dim AlertsType As String = String.Empty

            Select Case Result.Pdu.VbList(7).Value.ToString
                Case ""
                    AlertsType = ""
                Case ""
                    AlertsType = ""
                Case ""
                    AlertsType = ""
                Case ""
                    AlertsType = ""
                Case ""
                    AlertsType = ""
            End Select

            ' CInt needs a purely numeric value; text such as "N/A" throws InvalidCastException,
            ' which the outer handler does not catch.
            Dim PageCount As Integer = CInt(Result.Pdu.VbList(2).Value.ToString)
            ' The colour, mono and extra counters start at 0 and are still reported as 0 when any
            ' step of the XML block fails.
            Dim PageTotalMono As Integer = 0
            Dim PageTotalColor As Integer = 0
            Dim ColeCount As Integer = 0
            ' PrinterModelAdd is a fixed label for WriteXMLData and SaveInventoryReport, not a
            ' value read from the device.
            Dim PrinterModelAdd As String = "Info - Printer Model: 1.3.6.1.2.1.25.3.2.1.3.1"
            Dim PrinterModel As String = Result.Pdu.VbList(0).Value.ToString
            Dim SerialNumber As String = Result.Pdu.VbList(1).Value.ToString
            Dim Toner_K As String = Result.Pdu.VbList(2).Value.ToString
            Dim StatusValue As String = Result.Pdu.VbList(3).Value.ToString
            Dim Toner_C As String = Result.Pdu.VbList(4).Value.ToString
            Dim Toner_Y As String = Result.Pdu.VbList(5).Value.ToString
            Dim Toner_M As String = Result.Pdu.VbList(6).Value.ToString

            ' The empty Catch absorbs every error in the download and parse steps, including the
            ' IOException from GetXmlFilePath, so the routine still writes its rows with the
            ' default counters.
            Try
                Dim Dirfile As Boolean

                ' Verifica se o diretório XML existe
                Dirfile = Directory.Exists(My.Application.Info.DirectoryPath & "\XML").Equals(False)

                ' Dirfile is True only when the XML folder is missing. The folder is created here
                ' because DownloadFile does not create directories.
                If Dirfile Then
                    System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\XML")
                End If

                ' The device serial becomes the local file name. A serial that resolves outside
                ' the XML folder throws before any download.
                Dim XmlFile As String = GetXmlFilePath(SerialNumber)

                ' This callback checks this client's requests alone, and accepts a certificate
                ' only when there are no policy errors.
                Dim request As WebClient = New DeviceWebClient(Function(sender, certificate, chain, policyErrors) policyErrors = SslPolicyErrors.None)
                ' The device's ProductUsageDyn.xml is fetched over plain HTTP to XmlFile, and
                ' DownloadFile overwrites any file already there with that name.
                request.DownloadFile("http://" & NetworkAddress & "/DevMgmt/ProductUsageDyn.xml", XmlFile)
                request.Dispose()

                ' Instanciando o arquivo
                Dim ArLinhas As New ArrayList
                ArLinhas.Clear()

                ' Bytes are decoded with the ANSI code page of the pt-BR culture, not the UTF-8
                ' default of StreamReader.
                Dim objReader As New StreamReader(XmlFile, System.Text.Encoding.GetEncoding(New CultureInfo("pt-BR").TextInfo.ANSICodePage))

                ' All lines are buffered in ArLinhas, and only the second line, index 1, is parsed
                ' below.
                Do While objReader.EndOfStream = False
                    ArLinhas.Add(objReader.ReadLine)
                Loop

                ' Encerra a leitura do arquivo
                objReader.Close()
                ' The reader must release the file before the File.Delete call further down; an
                ' open handle would make that delete fail.
                objReader.Dispose()

                ' Identifica o contador
                If ArLinhas.Count > 1 Then
                    ' The tag text is removed and the rest is split on commas, giving zero-based
                    ' fields. For example, if fields 10 and 11 are "1200" and "3400",
                    ' PageTotalMono becomes 1200 and PageTotalColor 3400. A line with fewer than
                    ' 12 fields throws at the colour read first, so both counters stay 0.
                    Dim ArContadores() As String = ArLinhas.Item(1).ToString.Replace("<MarkerLifeCount>", String.Empty).Split(",")
                    PageTotalColor = CInt(ArContadores(11).Trim)
                    PageTotalMono = CInt(ArContadores(10).Trim)
                    ' Field 64 is optional; when the split has fewer than 65 fields or the field
                    ' is not numeric, ColeCount stays 0 and the other counters are kept.
                    Try
                        ColeCount = CInt(ArContadores(64).Trim)
                    Catch
                    End Try
                    ' QueryTonerLevels runs only after the counters were parsed, and it receives
                    ' the SNMP page count together with the parsed mono total.
                    QueryTonerLevels(NetworkAddress, Community, Version, PrinterModel, SerialNumber, PageCount, PageTotalMono)
                End If

                ' Deleta o arquivo XML coletado
                Try
                    ' A failed delete is ignored. The file stays behind, and the next run for the
                    ' same serial overwrites it.
                    System.IO.File.Delete(XmlFile)
                Catch
                End Try
            Catch
            End Try

            ' Adiciona os contadores no Array
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & _
                        DataAverage & "," & _
                        SerialNumber & ",Printer.PageCount:" & CStr(PageCount))
            ' Each row is name, serial, date, device serial, then a Key:value pair, for example
            ' "P1,S1,<date>,X9,Printer.PageCountColor:3400". This routine always writes four rows,
            ' in the order total, colour, mono, extra.
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & _
                        DataAverage & "," & _
                        SerialNumber & ",Printer.PageCountColor:" & CStr(PageTotalColor))
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & _
                        DataAverage & "," & _
                        SerialNumber & ",Printer.PageCountMono:" & CStr(PageTotalMono))
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & _
                        DataAverage & "," & _
                        SerialNumber & ",Printer.PageCountCole:" & CStr(ColeCount))

            ' Identifica os alertas (e Metodo para verificar os alerts)
            Alertas = GetDeviceAlerts(NetworkAddress, Community, Version)

            ' Internal Events     
            Eventos = _deviceEvents.GetDeviceAlerts(NetworkAddress, Community, Version, SerialNumber, _deviceName, _deviceSerial, PageCount)

            ' Importar for Monitor Gráfico
            Try
                ' WriteXMLData runs before SaveInventoryReport. If it throws, SaveInventoryReport
                ' is skipped for this device and only the log entry records it.
                WriteXMLData(NetworkAddress, Community, Version, PrinterModelAdd, PrinterModel, SerialNumber, DataAverage)

                ' Importar For Monitor Gráfico 
                SaveInventoryReport(_deviceName, _deviceSerial, DataAverage, PrinterModelAdd, PrinterModel, SerialNumber, _
                                        Toner_K, Toner_C, AlertsType, Toner_Y, Toner_M, _
                                        NetworkAddress, StatusValue, Alerts, SerialNumberAdd)
            Catch ex As Exception
                ' Grava o log
                _errorLog.Add("")
                ' The blank entries before and after frame each error in the log, and
                ' GravaLogError writes out the accumulated _errorLog.
                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd") & " - " & "Error na importação do contador: ")
                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd") & " - " & ex.Message)
                _errorLog.Add("")
                GravaLogError()
            End Try
            ' ------------------------------------------------------------------

        Catch ex As SnmpException
            ' SNMP Exception - Falha na coleta 
            _errorLog.Add("")
            ' The SNMP request comes before any row is added, so on this path _reportLines stays
            ' empty after the Clear at the start.
            _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd") & " - " & "Timeout - Nao foi possivel acessar o dispositivo: ")
            _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd") & " - " & NetworkAddress)
            _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd") & " - " & ex.Message)
            _errorLog.Add("")
            GravaLogError()
        End Try
    End Sub
    ' Fim do Modelo 

    Private Sub ProcessDeviceSnapshot(ByVal NetworkAddress As String, ByVal Community As String, _
                                      ByVal Version As String, ByVal TonerAlertType As Boolean)
        ' Instead of one multi-OID PDU, every value comes from a separate QueryValueText or
        ' QueryValueInt call with the same address, community and version.
        Try
            DeviceHomolog = "HP_Color_LaserJet_Pro_MFP_M277dw"

            ' Declaração de Variáveis
            Dim Alerts As String = ""
            ' The serial label is passed unchanged to SaveInventoryReport, as in the other
            ' routines.
            Dim SerialNumberAdd As String = "Info - Serial Number: 1.3.6.1.4.1.11.2.3.9.4.2.1.1.3.2.0"
            Dim DataAverage As String = Format(DateTime.Now, "yyyy-MM-dd")

            ' Limpa o Array de dados
            _reportLines.Clear()

            ' The value from QueryValueText is kept as AlertsType unless one of the cases below
            ' replaces it.
            Dim AlertsType As String = QueryValueText(NetworkAddress, Community, Version, "")

            Select Case AlertsType
                Case ""
                    AlertsType = ""
                Case ""
                    AlertsType = ""
                Case ""
                    AlertsType = ""
                Case ""
                    AlertsType = ""
                Case ""
                    AlertsType = ""
            End Select

            ' The six integer counters are read in this fixed order. Only PageCount also goes to
            ' the internal events call.
            Dim PageCount As Integer = QueryValueInt(NetworkAddress, Community, Version, "")
            Dim Counter1 As Integer = QueryValueInt(NetworkAddress, Community, Version, "")
            Dim Counter2 As Integer = QueryValueInt(NetworkAddress, Community, Version, "")
            Dim ColeCount As Integer = QueryValueInt(NetworkAddress, Community, Version, "")
            Dim Counter3 As Integer = QueryValueInt(NetworkAddress, Community, Version, "")
            Dim Counter4 As Integer = QueryValueInt(NetworkAddress, Community, Version, "")
            Dim PrinterModelAdd As String = "Info - Printer Model: 1.3.6.1.2.1.25.3.2.1.3.1"
            Dim PrinterModel As String = QueryValueText(NetworkAddress, Community, Version, "")
            Dim SerialNumber As String = QueryValueText(NetworkAddress, Community, Version, "")
            Dim Toner_K As String = QueryValueText(NetworkAddress, Community, Version, "")
            Dim StatusValue As String = QueryValueText(NetworkAddress, Community, Version, "")
            Dim Toner_C As String = QueryValueText(NetworkAddress, Community, Version, "")
            Dim Toner_Y As String = QueryValueText(NetworkAddress, Community, Version, "")
            Dim Toner_M As String = QueryValueText(NetworkAddress, Community, Version, "")

            ' Adiciona os contadores no Array
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & _
                        DataAverage & "," & _
                        SerialNumber & ",Printer.PageCount:" & CStr(PageCount))
            ' When _deviceName is empty, only the Counter1 row comes from this branch, giving four
            ' rows in all. Otherwise Counter1, Counter3 and Counter4 rows are written, giving six.
            ' The Counter2 and extra rows follow in both cases.
            If _deviceName.Equals("") Then
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & _
                            DataAverage & "," & _
                            SerialNumber & "" & CStr(Counter1))
            Else
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & _
                            DataAverage & "," & _
                            SerialNumber & "" & CStr(Counter1))
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & _
                            DataAverage & "," & _
                            SerialNumber & "" & CStr(Counter3))
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & _
                            DataAverage & "," & _
                            SerialNumber & "" & CStr(Counter4))
            End If
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & _
                        DataAverage & "," & _
                        SerialNumber & "" & CStr(Counter2))
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & _
                        DataAverage & "," & _
                        SerialNumber & ",Printer.PageCountCole:" & CStr(ColeCount))

            ' QueryPrinterStatus runs after all rows are built and before the alert lookups, so it
            ' cannot change the rows already added.
            QueryPrinterStatus(NetworkAddress, Community, Version)

            ' Identifica os alertas (e Metodo para verificar os alerts)
            Alertas = GetDeviceAlerts(NetworkAddress, Community, Version)

            ' Internal Events     
            Eventos = _deviceEvents.GetDeviceAlerts(NetworkAddress, Community, Version, SerialNumber, _deviceName, _deviceSerial, PageCount)

            ' Importar for Monitor Gráfico
            Try
                ' As in the first routine, an exception from WriteXMLData skips
                ' SaveInventoryReport and is only logged.
                WriteXMLData(NetworkAddress, Community, Version, PrinterModelAdd, PrinterModel, SerialNumber, DataAverage)

                ' Importar For Monitor Gráfico 
                SaveInventoryReport(_deviceName, _deviceSerial, DataAverage, PrinterModelAdd, PrinterModel, SerialNumber, _
                                        Toner_K, Toner_C, AlertsType, Toner_Y, Toner_M, _
                                        NetworkAddress, StatusValue, Alerts, SerialNumberAdd)
            Catch ex As Exception
                ' Grava o log
                _errorLog.Add("")
                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd") & " - " & "Error na importação do contador: ")
                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd") & " - " & ex.Message)
                _errorLog.Add("")
                GravaLogError()
            End Try
            ' ------------------------------------------------------------------

        Catch ex As SnmpException
            ' SNMP Exception - Falha na coleta 
            _errorLog.Add("")
            ' The timeout message is logged with the device address and the exception text, framed
            ' by blank entries.
            _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd") & " - " & "Timeout - Nao foi possivel acessar o dispositivo: ")
            _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd") & " - " & NetworkAddress)
            _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd") & " - " & ex.Message)
            _errorLog.Add("")
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence as ProcessDeviceSnapshot, except that all six rows are always written, with
    ''' counters in the order total, 1, 2, 4, 3, then the extra count.
    ''' </summary>
    Private Sub ProcessDeviceSummary(ByVal NetworkAddress As String, ByVal Community As String, _
                                     ByVal Version As String, ByVal TonerAlertType As Boolean)
        Try
            DeviceHomolog = "HP_Color_LaserJet_Pro_MFP_M277dw"

            ' Declaração de Variáveis
            Dim Alerts As String = ""
            ' The serial label is passed unchanged to SaveInventoryReport, as in the other
            ' routines.
            Dim SerialNumberAdd As String = "Info - Serial Number: 1.3.6.1.4.1.11.2.3.9.4.2.1.1.3.2.0"
            Dim DataAverage As String = Format(DateTime.Now, "yyyy-MM-dd")

            ' Limpa o Array de dados
            _reportLines.Clear()

            ' The value from QueryValueText is kept as AlertsType unless one of the cases below
            ' replaces it.
            Dim AlertsType As String = QueryValueText(NetworkAddress, Community, Version, "")

            Select Case AlertsType
                Case ""
                    AlertsType = ""
                Case ""
                    AlertsType = ""
                Case ""
                    AlertsType = ""
                Case ""
                    AlertsType = ""
                Case ""
                    AlertsType = ""
            End Select

            ' The six integer counters are read in this fixed order. Only PageCount also goes to
            ' the internal events call.
            Dim PageCount As Integer = QueryValueInt(NetworkAddress, Community, Version, "")
            Dim Counter1 As Integer = QueryValueInt(NetworkAddress, Community, Version, "")
            Dim Counter2 As Integer = QueryValueInt(NetworkAddress, Community, Version, "")
            Dim ColeCount As Integer = QueryValueInt(NetworkAddress, Community, Version, "")
            Dim Counter3 As Integer = QueryValueInt(NetworkAddress, Community, Version, "")
            Dim Counter4 As Integer = QueryValueInt(NetworkAddress, Community, Version, "")
            Dim PrinterModelAdd As String = "Info - Printer Model: 1.3.6.1.2.1.25.3.2.1.3.1"
            Dim PrinterModel As String = QueryValueText(NetworkAddress, Community, Version, "")
            Dim SerialNumber As String = QueryValueText(NetworkAddress, Community, Version, "")
            Dim Toner_K As String = QueryValueText(NetworkAddress, Community, Version, "")
            Dim StatusValue As String = QueryValueText(NetworkAddress, Community, Version, "")
            Dim Toner_C As String = QueryValueText(NetworkAddress, Community, Version, "")
            Dim Toner_Y As String = QueryValueText(NetworkAddress, Community, Version, "")
            Dim Toner_M As String = QueryValueText(NetworkAddress, Community, Version, "")

            ' Adiciona os contadores no Array
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & _
                        DataAverage & "," & _
                        SerialNumber & ",Printer.PageCount:" & CStr(PageCount))
            ' The rows for Counter4 and Counter3 are written in the reverse of the order they were
            ' read.
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & _
                        DataAverage & "," & _
                        SerialNumber & "" & CStr(Counter1))
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & _
                        DataAverage & "," & _
                        SerialNumber & "" & CStr(Counter2))
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & _
                        DataAverage & "," & _
                        SerialNumber & "" & CStr(Counter4))
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & _
                        DataAverage & "," & _
                        SerialNumber & "" & CStr(Counter3))
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & _
                        DataAverage & "," & _
                        SerialNumber & ",Printer.PageCountCole:" & CStr(ColeCount))

            ' QueryPrinterStatus runs after all rows are built and before the alert lookups.
            QueryPrinterStatus(NetworkAddress, Community, Version)

            ' Identifica os alertas (e Metodo para verificar os alerts)
            Alertas = GetDeviceAlerts(NetworkAddress, Community, Version)

            ' Internal Events     
            Eventos = _deviceEvents.GetDeviceAlerts(NetworkAddress, Community, Version, SerialNumber, _deviceName, _deviceSerial, PageCount)

            ' Importar for Monitor Gráfico
            Try
                ' An exception from WriteXMLData skips SaveInventoryReport and is only logged.
                WriteXMLData(NetworkAddress, Community, Version, PrinterModelAdd, PrinterModel, SerialNumber, DataAverage)

                ' Importar For Monitor Gráfico 
                SaveInventoryReport(_deviceName, _deviceSerial, DataAverage, PrinterModelAdd, PrinterModel, SerialNumber, _
                                        Toner_K, Toner_C, AlertsType, Toner_Y, Toner_M, _
                                        NetworkAddress, StatusValue, Alerts, SerialNumberAdd)
            Catch ex As Exception
                ' Grava o log
                _errorLog.Add("")
                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd") & " - " & "Error na importação do contador: ")
                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd") & " - " & ex.Message)
                _errorLog.Add("")
                GravaLogError()
            End Try
            ' ------------------------------------------------------------------

        Catch ex As SnmpException
            ' SNMP Exception - Falha na coleta 
            _errorLog.Add("")
            ' The timeout message is logged with the device address and the exception text, framed
            ' by blank entries.
            _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd") & " - " & "Timeout - Nao foi possivel acessar o dispositivo: ")
            _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd") & " - " & NetworkAddress)
            _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd") & " - " & ex.Message)
            _errorLog.Add("")
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' GetFullPath resolves ".." segments, and Path.Combine returns a rooted FileName unchanged.
    ''' The result must begin with the XML folder plus a separator. For example, "..\app.config"
    ''' resolves to the application folder and throws. The separator also stops a sibling folder
    ''' such as "XMLold" from passing. The comparison ignores case, as Windows paths do.
    ''' </summary>
    Private Function GetXmlFilePath(ByVal FileName As String) As String
        Dim BaseDir As String = Path.GetFullPath(Path.Combine(My.Application.Info.DirectoryPath, "XML"))
        Dim FullPath As String = Path.GetFullPath(Path.Combine(BaseDir, FileName))
        If Not FullPath.StartsWith(BaseDir & Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase) Then
            Throw New IOException("Nome de arquivo fora do diretório XML: " & FileName)
        End If
        Return FullPath
    End Function

End Class
