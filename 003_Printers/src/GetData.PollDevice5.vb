' Polls one network printer with a single SNMP GET for 23 objects and turns the reply into
' per-counter report lines, per-supply detail lines, saved supply levels and one inventory record.
' An HTTP page from the same device, split into lines, supplies two more counters. The class-level
' lists _reportLines and _detailLines are cleared at the start of each poll and then filled in
' order. Failures are appended to _errorLog and written out by GravaLogError. Each stage after the
' SNMP request has its own Try block, so a failure in one stage keeps the lines already added and
' lets the later stages run.
Imports System.Math
Imports SnmpSharpNet
Imports System.Data.SqlClient
Imports System.Text
Imports System.Net
Imports System.Convert
Imports System.Net.Sockets

Partial Public Class GetData

    ''' <summary>
    ''' comunidade is the SNMP community, versao selects the protocol version, and devip is used
    ''' both as the SNMP agent address and inside the HTTP URL. This level catches only
    ''' SnmpException, so any other exception raised outside the inner Try blocks goes to the
    ''' caller. A failed CInt on the first counter is one example.
    ''' </summary>
    Private Sub PollDevice5(ByVal devip As String, ByVal comunidade As String, ByVal versao As String)

        Try

            Dim result As Object
            Dim pdu As Pdu
            Dim nserie, data, descricao, serialDoc, toner As String
            Dim nivel As Integer
            Dim cor, obs, ver, modelo, status As String
            Dim rec As Integer
            Dim tipo As String
            Dim param As AgentParameters
            Dim hora As String
            Dim contador1 As Integer
            Dim xmlRaw As String()
            Dim contador3 As Integer

            ' The community string is wrapped for the agent parameters, and the protocol version
            ' is set on the same object further down.
            Dim ip As New OctetString(comunidade)
            param = New AgentParameters(ip)

            ' p3 and p4 are read once here and are not used until the inventory save at the end.
            Dim p3 As String = ResourceStrings.GetString(82443000)
            Dim p4 As String = ResourceStrings.GetString(82437233)

            ' Both timestamps are taken once per poll. Every report and detail line from this call
            ' therefore carries the same data value, and every supply save gets the same hora.
            data = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            hora = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Because the lists are cleared here, they only ever hold the current device's lines.
            ' A caller that needs them must read them before the next poll.
            _reportLines.Clear()
            _detailLines.Clear()
            ' versao is upper-cased and trimmed before the comparison, so case and surrounding
            ' spaces don't matter. If it matches none of the three cases, the version on param is
            ' left as the constructor set it, and result stays Nothing until the request below
            ' replaces it.
            Select Case versao.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select

            Dim agent As New SnmpSharpNet.IpAddress(devip)
            ' The agent is contacted on port 161 with a 2000 ms timeout and one retry, following
            ' UdpTarget's constructor arguments.
            Dim target = New UdpTarget(agent, 161, 2000, 1)
            ' All objects go into one GET request, and the reply keeps the order of this list. The
            ' positional reads below (0 to 22) depend on that order, so inserting or removing an
            ' entry shifts every later index.
            pdu = New Pdu(PduType.Get)
            pdu.VbList.Add(ResourceStrings.GetString(82386066))
            pdu.VbList.Add(ResourceStrings.GetString(82439233))
            pdu.VbList.Add(ResourceStrings.GetString(82442456))
            pdu.VbList.Add(ResourceStrings.GetString(82442432))
            pdu.VbList.Add(ResourceStrings.GetString(82357710))
            pdu.VbList.Add(ResourceStrings.GetString(82357666))
            pdu.VbList.Add(ResourceStrings.GetString(82436163))
            pdu.VbList.Add(ResourceStrings.GetString(82436187))
            pdu.VbList.Add(ResourceStrings.GetString(82346648))
            pdu.VbList.Add(ResourceStrings.GetString(82352847))
            pdu.VbList.Add(ResourceStrings.GetString(82352558))
            pdu.VbList.Add(ResourceStrings.GetString(82357638))
            ' This line and the next add the same resource key, so positions 12 and 13 hold the
            ' same object. The reads below take 12 and 14 and never read 13.
            pdu.VbList.Add(ResourceStrings.GetString(82346456))
            pdu.VbList.Add(ResourceStrings.GetString(82346456))
            pdu.VbList.Add(ResourceStrings.GetString(82357546))
            pdu.VbList.Add(ResourceStrings.GetString(82346419))
            pdu.VbList.Add(ResourceStrings.GetString(82346378))
            pdu.VbList.Add(ResourceStrings.GetString(82351777))
            pdu.VbList.Add(ResourceStrings.GetString(82353042))
            pdu.VbList.Add(ResourceStrings.GetString(82351736))
            pdu.VbList.Add(ResourceStrings.GetString(82353005))
            pdu.VbList.Add(ResourceStrings.GetString(82351699))
            pdu.VbList.Add(ResourceStrings.GetString(82352964))

            ' Finally closes the UDP socket whether the request returns or throws. A timeout or
            ' agent error raises SnmpException, which goes straight to the outer catch and skips
            ' the rest of the poll.
            Try
                result = target.Request(pdu, param)
            Finally
                target.Close()
            End Try

            ' Each CallByName chain uses late binding to read one element of the reply by its
            ' position and turn its value into text. Position 0 gives ver. modelo is not read from
            ' the device but taken from a fixed resource string.
            ver = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            modelo = ResourceStrings.GetString(82433409)
            Dim nome As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim id_equip As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            status = String.Empty
            tipo = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' The value at position 3 is mapped to a status text through five fixed pairs. Any
            ' other value leaves status as String.Empty, and that is what the inventory save
            ' receives.
            Select Case tipo
                Case ResourceStrings.GetString(82437027)
                    status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    status = ResourceStrings.GetString(82436943)
            End Select

            nserie = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim loc As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' Positions 6 and 7 have a resource-defined substring removed before HexToString
            ' converts them. Both results go only to SaveInventoryReport.
            Dim resHex As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim resAscii As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' contador1 is read outside the next Try, so a non-numeric value here leaves the
            ' method before any report line is added. Each report line joins device name, serial,
            ' date and nserie with the same separator key, then a label key that differs per
            ' counter, then the count.
            contador1 = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & nserie & ResourceStrings.GetString(82436922) & contador1)

            ' The remaining five counters are read together. If one fails, the ones before it are
            ' already in _reportLines and the rest are skipped. contador3 is declared at method
            ' scope because the supply block reuses it; if this block fails before reading it, it
            ' stays 0, and that 0 goes to the magenta, yellow and black saves.
            Try
                Dim contador2 As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & nserie & ResourceStrings.GetString(82443894) & contador2)

                contador3 = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & nserie & ResourceStrings.GetString(82443870) & contador3)

                Dim contador4 As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & nserie & ResourceStrings.GetString(82437526) & contador4)

                Dim contador5 As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & nserie & ResourceStrings.GetString(82437538) & contador5)

                ' Position 14 is read here, not 13, because 13 repeats the object at 12.
                Dim contador6 As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & nserie & ResourceStrings.GetString(82390642) & contador6)

            Catch ex As Exception
                ' The error entry is framed: a border line, a timestamped message, the device IP,
                ' the exception text and a closing border. GravaLogError then writes it out.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82353988))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & devip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Try

                ' The page is downloaded once with WebClient only so its raw text can be traced.
                ' The values that are parsed come from a second request to the same URL through
                ' Web_Request2, whose result is split on carriage returns by a late-bound call.
                Dim webClient As WebClient = New WebClient()
                Dim xmlText As String = webClient.DownloadString(ResourceStrings.GetString(82381403) & devip & ResourceStrings.GetString(82346555))
                _logger.TraceLog(ResourceStrings.GetString(82355896), xmlText)

                xmlRaw = CallByName(Web_Request2(ResourceStrings.GetString(82381403) & devip & ResourceStrings.GetString(82346555), ResourceStrings.GetString(82346521)), ResourceStrings.GetString(82356832), CallType.Get, Chr(13))
                Dim count_color, count_mono As Integer
                For rec = 0 To xmlRaw.Count - 1
                    ' Every split line is traced one by one, which helps match line positions to
                    ' the page when the indexes below need changing.
                    _logger.TraceLog(ResourceStrings.GetString(82430517), xmlRaw(rec))
                Next

                count_color = CInt(xmlRaw(10).Trim())
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & nserie & ResourceStrings.GetString(82437499) & count_color)
                count_mono = CInt(xmlRaw(4).Trim())
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & nserie & ResourceStrings.GetString(82437485) & count_mono)

            Catch ex As Exception
                _logger.TraceLog(devip, ResourceStrings.GetString(82357169))
                _logger.TraceLog(devip, ex.Message)
            End Try

            Try
                ' Four supplies are read from fixed position pairs, description then level: 15/16,
                ' 17/18, 19/20 and 21/22. They are tagged with the cyan, magenta, yellow and black
                ' values from _dh. Each supply is added to _detailLines and saved straight away,
                ' so a failure on one keeps the earlier supplies saved and skips the later ones.
                descricao = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                ' serialDoc and toner are re-read from _dh for each supply, so they reflect
                ' whatever _dh holds at that moment.
                serialDoc = CStr(_dh.Spl_Serial_Doc)
                obs = String.Empty
                toner = _dh.Toner
                nivel = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                cor = _dh.Color_Cyan
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & nserie & ResourceStrings.GetString(82438990) & contador1 & ResourceStrings.GetString(82438990) & descricao & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & obs & ResourceStrings.GetString(82438990) & toner & ResourceStrings.GetString(82438990) & nivel & ResourceStrings.GetString(82438990) & cor)
                SaveSupplyLevel(_deviceName, _deviceSerial, hora, ver, modelo, nserie, toner, cor, descricao, contador1, serialDoc, nivel)

                descricao = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                serialDoc = CStr(_dh.Spl_Serial_Doc)
                obs = String.Empty
                toner = _dh.Toner
                nivel = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                cor = _dh.Color_Magenta
                ' The magenta, yellow and black lines and saves carry contador3, while the cyan
                ' line and save carry contador1.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & nserie & ResourceStrings.GetString(82438990) & contador3 & ResourceStrings.GetString(82438990) & descricao & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & obs & ResourceStrings.GetString(82438990) & toner & ResourceStrings.GetString(82438990) & nivel & ResourceStrings.GetString(82438990) & cor)
                SaveSupplyLevel(_deviceName, _deviceSerial, hora, ver, modelo, nserie, toner, cor, descricao, contador3, serialDoc, nivel)

                descricao = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                serialDoc = CStr(_dh.Spl_Serial_Doc)
                obs = String.Empty
                toner = _dh.Toner
                nivel = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 20), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                cor = _dh.Color_Yellow
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & nserie & ResourceStrings.GetString(82438990) & contador3 & ResourceStrings.GetString(82438990) & descricao & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & obs & ResourceStrings.GetString(82438990) & toner & ResourceStrings.GetString(82438990) & nivel & ResourceStrings.GetString(82438990) & cor)
                SaveSupplyLevel(_deviceName, _deviceSerial, hora, ver, modelo, nserie, toner, cor, descricao, contador3, serialDoc, nivel)

                descricao = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 21), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                serialDoc = CStr(_dh.Spl_Serial_Doc)
                obs = String.Empty
                toner = _dh.Toner
                nivel = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 22), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                cor = _dh.Color_Black
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & nserie & ResourceStrings.GetString(82438990) & contador3 & ResourceStrings.GetString(82438990) & descricao & ResourceStrings.GetString(82438990) & serialDoc & ResourceStrings.GetString(82438990) & obs & ResourceStrings.GetString(82438990) & toner & ResourceStrings.GetString(82438990) & nivel & ResourceStrings.GetString(82438990) & cor)
                SaveSupplyLevel(_deviceName, _deviceSerial, hora, ver, modelo, nserie, toner, cor, descricao, contador3, serialDoc, nivel)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' This framed entry matches the counter block's entry and differs only in its
                ' message key, so the log shows which stage failed.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82350314))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & devip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' These two calls sit outside any inner Try. An exception from them other than
            ' SnmpException leaves the method before the inventory save.
            Alertas = GetDeviceAlerts(devip, comunidade, versao)
            Eventos = _deviceEvents.GetDeviceAlerts(devip, comunidade, versao, nserie, _deviceName, _deviceSerial, contador1)

            ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped for this poll.
            Try
                Me.WriteXMLData(devip, comunidade, versao, modelo, ver, nserie, data)
                ' SaveInventoryReport receives values gathered across the whole poll, including
                ' loc, id_equip, status, resHex, resAscii and nome from positions 5, 2, 3, 6, 7
                ' and 1.
                SaveInventoryReport(_deviceName, _deviceSerial, data, modelo, ver, nserie, loc, id_equip, status, resHex, resAscii, devip, nome, p3, p4)
            Catch ex As Exception
                ' Unlike the earlier framed entries, this one has no device IP line, only the
                ' message and the exception text.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' When the SNMP request fails, nothing after it runs and the lists stay as they were
            ' cleared above. This framed entry is the only record of that poll.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82350242))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & devip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

End Class
