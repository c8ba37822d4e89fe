' Collects printer counters, status and supply levels over SNMP, and in one path over HTTP pages,
' and turns them into report lines and saved records. FujiFilm_SelectModel reads the model and
' runs FujiFilm_Default unless the reply equals one set value; FujiFilm_Default walks indexed SNMP
' counter and supply tables. CollectDeviceReport instead fetches four HTTP pages, splits each on
' semicolons and picks counters out by key text, using SNMP for the main count when the pages give
' none. Both report methods first clear the shared _reportLines and _detailLines fields, then fill
' them, and end by writing XML, the inventory report, alerts and events. At the top level each
' report method catches only SnmpException, so other exceptions reach the caller.
Imports System.Net
Imports System.IO
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Builds the report from the device's web pages. Each page is read inside its own Try, so a
    ''' failed request only leaves that page's counters at zero and the remaining pages are still
    ''' read. WriteLogRun is not read in this method.
    ''' </summary>
    Private Sub CollectDeviceReport(ByVal Endereco As String, ByVal Comunidade As String, ByVal VerSNMP As String, ByVal WriteLogRun As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82432458), ResourceStrings.GetString(82339181))

            ' Folder and file names are fixed resource strings here, while FujiFilm_Default picks
            ' the folder from an SNMP reply.
            Dim Path_Folder As String = ResourceStrings.GetString(82439336)
            Dim Path_File As String = ResourceStrings.GetString(82437233)

            ' Hora is stamped into every report and detail line, and Data is passed to
            ' SaveSupplyLevel, so all lines from one run share the same time.
            Dim Hora As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim Data As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both lists are class fields, so they are cleared to keep lines from a previously
            ' polled device out of this device's report.
            _reportLines.Clear()
            _detailLines.Clear()

            Dim Fabricante As String = ResourceStrings.GetString(82432458)
            Dim Sw As String = ResourceStrings.GetString(82545117)

            ' Tampa, and the Processamento, Conclusao and Pendency strings below, stay empty and
            ' are passed as they are to SaveInventoryReport.
            Dim Tampa As String = String.Empty

            Dim Telefone As String = QueryValueText(Endereco, Comunidade, VerSNMP, ResourceStrings.GetString(82442456))

            ' The status reply is mapped to a description by the Select Case below; a reply that
            ' matches none of the five cases is kept unchanged and passed on as it is.
            Dim Status As String = SendSetRequest(Endereco, Comunidade, VerSNMP, ResourceStrings.GetString(82546548))

            Select Case Status
                Case ResourceStrings.GetString(82437027)
                    Status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Status = ResourceStrings.GetString(82436943)
            End Select

            Dim ipAddress As String = QueryValueText(Endereco, Comunidade, VerSNMP, ResourceStrings.GetString(82545096))

            Dim Processamento As String = String.Empty
            Dim Conclusao As String = String.Empty
            Dim Pendency As String = String.Empty

            ' This SNMP value is the starting count; a matching line on the counter page replaces
            ' it, and it is queried again further down if it ends up zero.
            Dim Contagem_BW As Integer = QueryValueInt(Endereco, Comunidade, VerSNMP, ResourceStrings.GetString(82545064))

            Dim BW_CopyTotal, Color_Copy, Analog_ColorSend_SendByScan, Analog_ColorSend_SavedOnNetwork As Integer
            Dim Analog_ColorSend_SavedOnFTP, Analog_ColorSend_SavedOnUSB, Arquivado, Calibracao As Integer
            Dim Digitalizacoes, totalScan, CopySingle, Contagem_Liquida As Integer

            ' These explicit zeros are the values reported for any counter whose page fails or
            ' whose key text never appears.
            BW_CopyTotal = 0
            Color_Copy = 0
            Analog_ColorSend_SendByScan = 0
            Analog_ColorSend_SavedOnNetwork = 0
            Analog_ColorSend_SavedOnFTP = 0
            Analog_ColorSend_SavedOnUSB = 0
            Arquivado = 0
            Calibracao = 0
            Digitalizacoes = 0
            totalScan = 0
            CopySingle = 0
            Contagem_Liquida = 0

            Try
                _logger.TraceLog(ResourceStrings.GetString(82432458), ResourceStrings.GetString(82545347))

                ' The URL is a resource prefix, then the device address, then a page path; the
                ' same prefix and request method are used for all four pages.
                Dim TestCounter As HttpWebRequest = CType(WebRequest.Create(ResourceStrings.GetString(82381403) & Endereco & ResourceStrings.GetString(82545327)), HttpWebRequest)
                TestCounter.Method = ResourceStrings.GetString(82545281)

                Dim receive As String = String.Empty

                ' Nested Using blocks dispose the reader and the response even when ReadToEnd
                ' throws, and the whole body is logged before parsing.
                Using response As HttpWebResponse = CType(TestCounter.GetResponse, HttpWebResponse)
                    Using reader As StreamReader = New StreamReader(response.GetResponseStream)
                        receive = reader.ReadToEnd
                        _logger.TraceLog(ResourceStrings.GetString(82432458), receive)
                    End Using
                End Using

                Dim contador As String() = receive.Split(";"c) 'ponto e virgula

                ' Each segment is checked against every key, so one segment holding two keys feeds
                ' both counters, and when several segments hold the same key the last one wins.
                For Each line As String In contador

                    _logger.TraceLog(ResourceStrings.GetString(82545923), line)

                    ' RegexPantum turns the matching segment into the integer stored; the same
                    ' pattern is used for every counter on every page.
                    If line.ToString.Contains(ResourceStrings.GetString(82545258)) Then
                        Contagem_BW = RegexPantum(line)
                    End If
                    If line.ToString.Contains(ResourceStrings.GetString(82545238)) Then
                        BW_CopyTotal = RegexPantum(line)
                    End If
                    If line.ToString.Contains(ResourceStrings.GetString(82545204)) Then
                        Color_Copy = RegexPantum(line)
                    End If
                    If line.ToString.Contains(ResourceStrings.GetString(82545183)) Then
                        Analog_ColorSend_SendByScan = RegexPantum(line)
                    End If
                    If line.ToString.Contains(ResourceStrings.GetString(82545158)) Then
                        Analog_ColorSend_SavedOnNetwork = RegexPantum(line)
                    End If
                    If line.ToString.Contains(ResourceStrings.GetString(82545634)) Then
                        Analog_ColorSend_SavedOnFTP = RegexPantum(line)
                    End If
                    If line.ToString.Contains(ResourceStrings.GetString(82545613)) Then
                        Analog_ColorSend_SavedOnUSB = RegexPantum(line)
                    End If
                    If line.ToString.Contains(ResourceStrings.GetString(82545588)) Then
                        Arquivado = RegexPantum(line)
                    End If

                Next

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82432458), ResourceStrings.GetString(82545552) & ex.Message)
            End Try

            Try
                _logger.TraceLog(ResourceStrings.GetString(82432458), ResourceStrings.GetString(82545522))

                ' The image page supplies only Calibracao, which is subtracted from the main count
                ' further down.
                Dim TestImage As HttpWebRequest = CType(WebRequest.Create(ResourceStrings.GetString(82381403) & Endereco & ResourceStrings.GetString(82545503)), HttpWebRequest)
                TestImage.Method = ResourceStrings.GetString(82545281)

                Dim receiveImage As String = String.Empty

                Using response As HttpWebResponse = CType(TestImage.GetResponse, HttpWebResponse)
                    Using reader As StreamReader = New StreamReader(response.GetResponseStream)
                        receiveImage = reader.ReadToEnd
                        _logger.TraceLog(ResourceStrings.GetString(82432458), receiveImage)
                    End Using
                End Using

                Dim imageLines As String() = receiveImage.Split(";"c) 'ponto e virgula

                For Each line As String In imageLines

                    If line.ToString.Contains(ResourceStrings.GetString(82545470)) Then
                        Calibracao = RegexPantum(line)
                    End If

                Next

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82432458), ResourceStrings.GetString(82545552) & ex.Message)
            End Try

            Try
                _logger.TraceLog(ResourceStrings.GetString(82432458), ResourceStrings.GetString(82545435))

                ' Of the audit page's matches, only totalScan and CopySingle are kept, and they
                ' are added together to give Digitalizacoes.
                Dim TestAudit As HttpWebRequest = CType(WebRequest.Create(ResourceStrings.GetString(82381403) & Endereco & ResourceStrings.GetString(82545412)), HttpWebRequest)
                TestAudit.Method = ResourceStrings.GetString(82545281)

                Dim audit As String = String.Empty

                Using response As HttpWebResponse = CType(TestAudit.GetResponse, HttpWebResponse)
                    Using reader As StreamReader = New StreamReader(response.GetResponseStream)
                        audit = reader.ReadToEnd
                        _logger.TraceLog(ResourceStrings.GetString(82432458), audit)
                    End Using
                End Using

                Dim aut As String() = audit.Split(";"c) 'ponto e virgula

                For Each line As String In aut

                    If line.ToString.Contains(ResourceStrings.GetString(82545895)) Then
                        RegexPantum(line)
                    End If
                    If line.ToString.Contains(ResourceStrings.GetString(82545858)) Then
                        totalScan = RegexPantum(line)
                    End If
                    If line.ToString.Contains(ResourceStrings.GetString(82545825)) Then
                        RegexPantum(line)
                    End If
                    If line.ToString.Contains(ResourceStrings.GetString(82545800)) Then
                        CopySingle = RegexPantum(line)
                    End If

                Next

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82432458), ResourceStrings.GetString(82545552) & ex.Message)
            End Try

            ' A zero count means neither the first SNMP query nor the counter page gave a value,
            ' so SNMP is asked once more before the count is used.
            If Contagem_BW.Equals(0) Then Contagem_BW = QueryValueInt(Endereco, Comunidade, VerSNMP, ResourceStrings.GetString(82545064))
            ' Net count is the main count minus calibration pages; for example 1000 counted and 40
            ' calibration pages give 960.
            Contagem_Liquida = Contagem_BW - Calibracao
            ' Scans are copies plus scan jobs; for example CopySingle 120 and totalScan 30 give
            ' 150.
            Digitalizacoes = CopySingle + totalScan

            ' For a device whose upper-cased name equals this resource string, the net count is
            ' the full count with no calibration subtracted, and the breakdown counters are
            ' reported as zero.
            If _deviceName.ToUpper.Equals(ResourceStrings.GetString(82368035)) Then
                Contagem_Liquida = Contagem_BW
                Contagem_BW = Contagem_Liquida
                Analog_ColorSend_SendByScan = 0
                BW_CopyTotal = 0
                Color_Copy = 0
                Analog_ColorSend_SavedOnFTP = 0
                Analog_ColorSend_SavedOnUSB = 0
                Analog_ColorSend_SavedOnNetwork = 0
                Arquivado = 0
            End If

            ' Every report line has name, serial, time and IP joined by the same separator, then a
            ' per-counter label string and the value; the calibration line is still written with
            ' the parsed value even when the branch above ignores it.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Hora & ResourceStrings.GetString(82438990) & ipAddress & ResourceStrings.GetString(82436922) & Contagem_BW)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Hora & ResourceStrings.GetString(82438990) & ipAddress & ResourceStrings.GetString(82437526) & Calibracao)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Hora & ResourceStrings.GetString(82438990) & ipAddress & ResourceStrings.GetString(82437538) & Contagem_Liquida)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Hora & ResourceStrings.GetString(82438990) & ipAddress & ResourceStrings.GetString(82437485) & Digitalizacoes)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Hora & ResourceStrings.GetString(82438990) & ipAddress & ResourceStrings.GetString(82379870) & Analog_ColorSend_SendByScan)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Hora & ResourceStrings.GetString(82438990) & ipAddress & ResourceStrings.GetString(82392937) & Color_Copy)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Hora & ResourceStrings.GetString(82438990) & ipAddress & ResourceStrings.GetString(82395569) & Analog_ColorSend_SavedOnFTP)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Hora & ResourceStrings.GetString(82438990) & ipAddress & ResourceStrings.GetString(82545779) & Analog_ColorSend_SavedOnUSB)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Hora & ResourceStrings.GetString(82438990) & ipAddress & ResourceStrings.GetString(82395528) & Analog_ColorSend_SavedOnNetwork)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Hora & ResourceStrings.GetString(82438990) & ipAddress & ResourceStrings.GetString(82401323) & Arquivado)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Hora & ResourceStrings.GetString(82438990) & ipAddress & ResourceStrings.GetString(82390642) & BW_CopyTotal)

            ' Toner and drum levels default to zero, which is what gets saved if the sensors page
            ' fails or lacks the keys.
            Dim TonerLevel, DrumLevel As Integer

            TonerLevel = 0
            DrumLevel = 0

            Try
                _logger.TraceLog(ResourceStrings.GetString(82432458), ResourceStrings.GetString(82546416))

                Dim TestSensors As HttpWebRequest = CType(WebRequest.Create(ResourceStrings.GetString(82381403) & Endereco & ResourceStrings.GetString(82546395)), HttpWebRequest)
                TestSensors.Method = ResourceStrings.GetString(82545281)

                Dim APCSensors As String = String.Empty

                Using response As HttpWebResponse = CType(TestSensors.GetResponse, HttpWebResponse)
                    Using reader As StreamReader = New StreamReader(response.GetResponseStream)
                        APCSensors = reader.ReadToEnd
                        _logger.TraceLog(ResourceStrings.GetString(82432458), APCSensors)
                    End Using
                End Using

                Dim apc As String() = APCSensors.Split(";"c) 'ponto e virgula

                For Each line As String In apc

                    If line.ToString.Contains(ResourceStrings.GetString(82546360)) Then
                        TonerLevel = RegexPantum(line)
                    End If
                    If line.ToString.Contains(ResourceStrings.GetString(82546338)) Then
                        DrumLevel = RegexPantum(line)
                    End If

                Next

                ' Toner and drum are saved in separate Try blocks with empty Catch clauses, so a
                ' failure while building or saving the toner record does not stop the drum record.
                Try

                    Dim Pagtonerpreto As String = ResourceStrings.GetString(82391830)
                    Dim commandcyan As String = String.Empty
                    Dim commandmagenta As String = String.Empty
                    ' The supply name and its colour come from fields of _dh, and both are written
                    ' into the detail line and the saved record.
                    Dim pretoFuser As String = _dh.Toner
                    Dim cyanAPC As Integer = TonerLevel
                    Dim ciano As String = _dh.Color_Black
                    ' A level of -3 is stored as 1; every other level passes unchanged.
                    If cyanAPC.Equals(-3) Then
                        cyanAPC = 1
                    End If
                    ' Detail fields in order: name, serial, time, IP, main count, page label, two
                    ' empty fields, supply name, level and colour; SaveSupplyLevel below receives
                    ' the same values.
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Hora & ResourceStrings.GetString(82438990) & ipAddress & ResourceStrings.GetString(82438990) & Contagem_BW & ResourceStrings.GetString(82438990) & Pagtonerpreto & ResourceStrings.GetString(82438990) & commandcyan & ResourceStrings.GetString(82438990) & commandmagenta & ResourceStrings.GetString(82438990) & pretoFuser & ResourceStrings.GetString(82438990) & cyanAPC & ResourceStrings.GetString(82438990) & ciano)
                    SaveSupplyLevel(_deviceName, _deviceSerial, Data, Fabricante, Sw, ipAddress, pretoFuser, ciano, Pagtonerpreto, Contagem_BW, commandcyan, cyanAPC)

                Catch

                End Try

                Try

                    Dim Pagcilindro As String = ResourceStrings.GetString(82395878)
                    Dim commandDrum As String = String.Empty
                    Dim commandDrum2 As String = String.Empty
                    Dim cilindro As String = _dh.Drum_Photoconductor
                    Dim blackAPC As Integer = DrumLevel
                    Dim corCilindro As String = _dh.Color_Black
                    ' The drum level gets the same -3 to 1 rule as the toner level.
                    If blackAPC.Equals(-3) Then
                        blackAPC = 1
                    End If
                    _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Hora & ResourceStrings.GetString(82438990) & ipAddress & ResourceStrings.GetString(82438990) & Contagem_BW & ResourceStrings.GetString(82438990) & Pagcilindro & ResourceStrings.GetString(82438990) & commandDrum & ResourceStrings.GetString(82438990) & commandDrum2 & ResourceStrings.GetString(82438990) & cilindro & ResourceStrings.GetString(82438990) & blackAPC & ResourceStrings.GetString(82438990) & corCilindro)
                    SaveSupplyLevel(_deviceName, _deviceSerial, Data, Fabricante, Sw, ipAddress, cilindro, corCilindro, Pagcilindro, Contagem_BW, commandDrum, blackAPC)

                Catch

                End Try
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82432458), ResourceStrings.GetString(82545552) & ex.Message)
            End Try

            ' Alerts and events are gathered before XML and inventory are written, so a failure in
            ' those writes does not stop them.
            Alertas = GetDeviceAlerts(Endereco, Comunidade, VerSNMP)
            Eventos = Me._deviceEvents.GetDeviceAlerts(Endereco, Comunidade, VerSNMP, ipAddress, _deviceName, _deviceSerial, Contagem_BW)

            ' XML and the inventory report share one Try, so if WriteXMLData throws,
            ' SaveInventoryReport is skipped and the message is logged.
            Try
                WriteXMLData(Endereco, Comunidade, VerSNMP, Sw, Fabricante, ipAddress, Hora)
                SaveInventoryReport(_deviceName, _deviceSerial, Hora, Sw, Fabricante, ipAddress, Processamento, Telefone, Status, Conclusao, Pendency, Endereco, Tampa, Path_Folder, Path_File)
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82432458), ResourceStrings.GetString(82544904) & ex.Message)
            End Try

        Catch ex As SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82432458), ResourceStrings.GetString(82546122) & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' The model is read over SNMP, and FujiFilm_Default runs only when the reply differs from this
    ''' resource string; otherwise nothing else happens here. WriteLogRun is not passed on, and
    ''' False is given instead.
    ''' </summary>
    Public Sub FujiFilm_SelectModel(ByVal Endereco As String, ByVal Comunidade As String, ByVal VerSNMP As String, ByVal WriteLogRun As Boolean)
        _logger.TraceLog(ResourceStrings.GetString(82546317) & Endereco, ResourceStrings.GetString(82546293))

        Dim strModel As String = SendSetRequest(Endereco, Comunidade, VerSNMP, ResourceStrings.GetString(82546253))
        If Not strModel = ResourceStrings.GetString(82546227) Then
            FujiFilm_Default(Endereco, Comunidade, VerSNMP, False)
        End If
    End Sub

    ''' <summary>
    ''' Walks the device's numbered SNMP counter and supply tables instead of HTTP pages, and uses
    ''' the same report fields and the same final steps as CollectDeviceReport.
    ''' </summary>
    Public Sub FujiFilm_Default(ByVal Endereco As String, ByVal Comunidade As String, ByVal VerSNMP As String, ByVal WriteLogRun As Boolean)

        Try

            Dim Modelo As String
            Dim ipAddress As String
            Dim StatusDescricao, Status As String
            Dim sai As DeviceCountersType
            Dim ReceiveStatus As DeviceSuppliesData

            Dim ImprBW As Integer
            Dim ImprColor As Integer

            Dim Printer_BW_PrintedCopies As Integer
            Dim oid_Printer_Color_Printed As Integer

            Dim Hora As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            Dim Data As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            _detailLines.Clear()

            ' The reply must convert to an integer: any value above 1 selects the first folder
            ' string, while 1 or less selects the default folder also used by CollectDeviceReport.
            Dim Path_Folder As String = If(CInt(SendSetRequest(Endereco, Comunidade, VerSNMP, ResourceStrings.GetString(82546219))) > 1, ResourceStrings.GetString(82443000), ResourceStrings.GetString(82439336))

            Dim Path_File As String = ResourceStrings.GetString(82437233)

            Dim Sw As String = ResourceStrings.GetString(82413043)

            Modelo = SendSetRequest(Endereco, Comunidade, VerSNMP, ResourceStrings.GetString(82546253))

            ' Keeps six characters starting at index 8 of the reply, so the reply has to be at
            ' least 14 characters long.
            ipAddress = SendSetRequest(Endereco, Comunidade, VerSNMP, ResourceStrings.GetString(82546185)).Substring(8, 6)

            Dim Serie As String = SendSetRequest(Endereco, Comunidade, VerSNMP, ResourceStrings.GetString(82546679))

            Dim Tampa As String = SendSetRequest(Endereco, Comunidade, VerSNMP, ResourceStrings.GetString(82546636))

            Dim telefone As String = SendSetRequest(Endereco, Comunidade, VerSNMP, ResourceStrings.GetString(82546610))

            ' A resource substring is removed from the reply before HexToString converts it; the
            ' serial address on the next line is handled the same way.
            Dim Localizacao As String = HexToString(SendSetRequest(Endereco, Comunidade, VerSNMP, ResourceStrings.GetString(82546584)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim SNAddress As String = HexToString(SendSetRequest(Endereco, Comunidade, VerSNMP, ResourceStrings.GetString(82546574)).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ImprBW = QueryValueInt(Endereco, Comunidade, VerSNMP, ResourceStrings.GetString(82439498))

            StatusDescricao = String.Empty

            Status = SendSetRequest(Endereco, Comunidade, VerSNMP, ResourceStrings.GetString(82546548))

            ' Unlike CollectDeviceReport, an unmatched status leaves StatusDescricao empty, and
            ' the raw Status is not reported.
            Select Case Status
                Case ResourceStrings.GetString(82437027)
                    StatusDescricao = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    StatusDescricao = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    StatusDescricao = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    StatusDescricao = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    StatusDescricao = ResourceStrings.GetString(82436943)
            End Select

            oid_Printer_Color_Printed = 0

            ImprColor = 0

            ' Counter indexes 1 to 37 are added to a base OID string. Only positive values produce
            ' a report line, so counters that return zero or a negative result are skipped.
            For Numero_Contador As Integer = 1 To 37

                sai = FujiGetCounterName(Numero_Contador)

                Printer_BW_PrintedCopies = QueryValueInt(Endereco, Comunidade, VerSNMP, ResourceStrings.GetString(82546515) & Numero_Contador)

                If Printer_BW_PrintedCopies > 0 Then
                    ' Each line is formatted from a resource template with name, serial, time, IP,
                    ' the counter's type and name, and its value.
                    _reportLines.Add(String.Format(ResourceStrings.GetString(82546475), _deviceName, _deviceSerial, Hora, ipAddress, sai.Type, sai.Name, Printer_BW_PrintedCopies))

                    ' Two counters, picked by name, are kept for supply calculations; if a name
                    ' occurs at more than one index, the later index wins.
                    If sai.Name.Equals(ResourceStrings.GetString(82413821)) Then
                        oid_Printer_Color_Printed = Printer_BW_PrintedCopies
                    End If

                    If sai.Name.Equals(ResourceStrings.GetString(82413814)) Then
                        ImprColor = Printer_BW_PrintedCopies
                    End If

                End If

            Next Numero_Contador

            ' The total count from the earlier SNMP query is added after all per-counter lines,
            ' whether it is zero or not.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Hora & ResourceStrings.GetString(82438990) & ipAddress & ResourceStrings.GetString(82381431) & ImprBW)

            ' Supply slots 1 to 47 are read; a slot whose Type equals this resource string is
            ' skipped, and each other slot is passed with the two counters captured above.
            For Numero_Contador As Integer = 1 To 47

                ReceiveStatus = FujiGetSupplyData(Endereco, Comunidade, VerSNMP, Numero_Contador)

                If Not ReceiveStatus.Type = ResourceStrings.GetString(82546445) Then
                    Suprimentos_Fuji(Data, Modelo, ipAddress, oid_Printer_Color_Printed, ImprColor, ReceiveStatus.Description, ResourceStrings.GetString(82413855), ResourceStrings.GetString(82413855), ReceiveStatus.Type, ReceiveStatus.Level, ReceiveStatus.Color)
                End If

            Next Numero_Contador

            ' The writes run in a fixed order (XML, then inventory, then alerts and events), and
            ' the event lookup receives ImprBW as its count.
            WriteXMLData(Endereco, Comunidade, VerSNMP, Sw, Modelo, ipAddress, Hora)

            SaveInventoryReport(_deviceName, _deviceSerial, Hora, Sw, Modelo, ipAddress, Serie, telefone, StatusDescricao, SNAddress, Localizacao, Endereco, Tampa, Path_Folder, Path_File)

            Alertas = GetDeviceAlerts(Endereco, Comunidade, VerSNMP)
            Eventos = Me._deviceEvents.GetDeviceAlerts(Endereco, Comunidade, VerSNMP, ipAddress, _deviceName, _deviceSerial, ImprBW)

        Catch ex As SnmpException
            _logger.TraceLog(ResourceStrings.GetString(82412688), ResourceStrings.GetString(82542843) & Endereco & ResourceStrings.GetString(82411457) & ex.Message)
        End Try

    End Sub

End Class
