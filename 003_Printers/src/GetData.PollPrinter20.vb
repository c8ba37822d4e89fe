' Polls one printer over SNMP and records its counters, supply levels, alerts and inventory data.
' PollPrinter20 sends a single multi-OID Get request, reads fixed positions from the reply, and
' makes further single-value queries through QueryValueInt and QueryValueText. It also fetches a
' CGI page from the printer for trace logging. It then fills the shared _reportLines and
' _detailLines lists and passes the collected values to the save, alert and XML routines. The
' lists are cleared at the start of each poll, so they only ever hold the latest device's rows.
Imports System.Data.SqlClient
Imports SnmpSharpNet
Imports System.Net
Imports TorneRo.FuncionesUtiles
Imports System.Security
Imports TorneRo.Resources.Library.My.Resources

Partial Public Class GetData

    ''' <summary>
    ''' Each stage has its own Try block, so a failed web fetch or toner query is logged and polling
    ''' continues with the next stage. The outer handler catches only SnmpException; any other
    ''' exception raised outside the inner blocks, such as reading the reply list, reaches the
    ''' caller.
    ''' </summary>
    Private Sub PollPrinter20(ByVal ip As String, ByVal comunidad As String, ByVal version As String, ByVal imprimirdet As Boolean)
        Try
            _logger.TraceLog("FUNC GetDataSys", "inicio")
            Dim objsobSystem As OctetString
            objsobSystem = New OctetString(comunidad)
            Dim imp As Object
            Dim sStatus, estado As String
            Dim confImp, EstadoImp As Integer
            Dim sysserialnumberX As String
            Dim fecha, fechaSQL As String

            Dim agent As AgentParameters
            agent = New AgentParameters(objsobSystem)
            Dim vbUriPubNetWarmUp As String = "1.3.6.1.2.1.27.14.1.5.2"
            Dim vbUriPubNetAlertaMant As String = "1.3.6.1.2.1.27.14.1.5.3"
            ' fecha is the human-readable stamp used in the text rows and XML, while fechaSQL is
            ' the comma-separated form passed to SaveSupplyLevel.
            fecha = Format(Date.Now, "HH:mm:ss dd-MM-yyyy")
            fechaSQL = Format(Date.Now, "yyyy,MM,dd,HH,mm,ss")
            _reportLines.Clear()
            _detailLines.Clear()
            ' The version text is trimmed and upper-cased, so " v2" matches. Any other value
            ' leaves the agent's default version and imp unset until the request result is
            ' assigned to it.
            If version.ToUpper.Trim = "V1" Then
                agent.Version = SnmpVersion.Ver1
                imp = New SnmpSharpNet.SnmpV1Packet
            ElseIf version.ToUpper.Trim = "V2" Then
                agent.Version = SnmpVersion.Ver2
                imp = New SnmpSharpNet.SnmpV2Packet
            ElseIf version.ToUpper.Trim = "V3" Then
                agent.Version = SnmpVersion.Ver3
                imp = New SnmpSharpNet.SnmpV3Packet
            End If
            Dim IPAddr As SnmpSharpNet.IpAddress
            IPAddr = New SnmpSharpNet.IpAddress(ip)
            Dim destino As UdpTarget
            ' SnmpSharpNet UdpTarget arguments are the standard SNMP port 161, a 2000 ms timeout
            ' and 1 retry.
            destino = New UdpTarget(IPAddr, 161, 2000, 1)
            Dim pagesprtatotalbh As Pdu
            pagesprtatotalbh = New Pdu(PduType.[Get])
            _logger.TraceLog("FUNC GetDataSys", "1")
            ' Reply values are read back by position, so the order of these Add calls defines the
            ' indexes used below: 0 page counter, 1 system description, 2 power state, 4 status
            ' text, 5 state, 6 and 7 hex strings.
            pagesprtatotalbh.VbList.Add("1.3.6.1.2.1.43.10.2.1.4.1.1")
            pagesprtatotalbh.VbList.Add("1.3.6.1.2.1.1.1.0")
            pagesprtatotalbh.VbList.Add("1.3.6.1.2.1.27.14.1.5.1")
            pagesprtatotalbh.VbList.Add("1.3.6.1.2.1.2.2.1.6.1")
            pagesprtatotalbh.VbList.Add("1.3.6.1.2.1.1.2.0")
            pagesprtatotalbh.VbList.Add("1.2.840.10036.3.1.2.1.5.1")
            pagesprtatotalbh.VbList.Add("1.2.840.10036.2.4.4.1.1")
            pagesprtatotalbh.VbList.Add("1.2.840.10036.3.1.2.1.3.1")

            _logger.TraceLog("FUNC GetDataSys", "2")
            ' Entries from here on are requested, but their values are fetched again below through
            ' separate single queries rather than read from this reply.
            pagesprtatotalbh.VbList.Add("1.3.6.1.2.1.43.10.2.1.4.1.1")
            pagesprtatotalbh.VbList.Add("1.3.6.1.2.1.43.10.2.1.4.1.1")
            pagesprtatotalbh.VbList.Add("1.3.6.1.2.1.43.16.5.1.2.1.49")
            pagesprtatotalbh.VbList.Add("1.3.6.1.2.1.43.8.2.1.12.1.1")
            pagesprtatotalbh.VbList.Add("1.3.6.1.2.1.43.11.1.1.8.1.1")
            pagesprtatotalbh.VbList.Add("1.3.6.1.2.1.43.8.2.1.12.1.2")
            pagesprtatotalbh.VbList.Add("1.3.6.1.2.1.43.11.1.1.8.1.2")
            pagesprtatotalbh.VbList.Add("1.3.6.1.2.1.43.8.2.1.12.1.3")
            pagesprtatotalbh.VbList.Add("1.3.6.1.2.1.43.11.1.1.8.1.3")
            pagesprtatotalbh.VbList.Add("1.3.6.1.2.1.43.8.2.1.12.1.4")
            pagesprtatotalbh.VbList.Add("1.3.6.1.2.1.43.11.1.1.8.1.4")

            _logger.TraceLog("FUNC GetDataSys", "3")
            Try
                imp = destino.Request(pagesprtatotalbh, agent)
            Finally
                destino.Close()
            End Try
            _logger.TraceLog("FUNC GetDataSys", "4")

            Dim descversion = imp.VbList.Item(0).Value.ToString
            sysserialnumberX = ""
            Dim descripcion2 = imp.VbList.Item(1).Value.ToString
            Dim arearegistro2 = imp.VbList.Item(2).Value.ToString
            Dim estadoImpX As String = String.Empty
            ' Index 2 is read both as the raw value and as a label. For example, "3" becomes
            ' "sleeping", while any value outside 1 to 5 leaves estadoImpX empty.
            Dim EstadoImpXnum As String = imp.VbList.Item(2).Value.ToString
            If EstadoImpXnum = "1" Then
                estadoImpX = "other"
            ElseIf EstadoImpXnum = "2" Then
                estadoImpX = "unknown"
            ElseIf EstadoImpXnum = "3" Then
                estadoImpX = "sleeping"
            ElseIf EstadoImpXnum = "4" Then
                estadoImpX = "wakingup"
            ElseIf EstadoImpXnum = "5" Then
                estadoImpX = "warmingup"
            End If

            _logger.TraceLog("FUNC GetDataSys", "5")
            sStatus = imp.VbList.Item(4).Value.ToString
            estado = imp.VbList.Item(5).Value.ToString
            ' The reply is rendered as space-separated hex, so spaces are removed before
            ' HexToString converts it.
            Dim sspool = HexToString(imp.VbList.Item(6).Value.ToString.Replace(" ", String.Empty))
            Dim ssdev = HexToString(imp.VbList.Item(7).Value.ToString.Replace(" ", String.Empty))

            _logger.TraceLog("FUNC GetDataSys", "confImp GetDataPageCount")
            confImp = QueryValueInt(ip, comunidad, version, "1.3.6.1.2.1.43.10.2.1.4.1.1")
            EstadoImp = QueryValueInt(ip, comunidad, version, "1.3.6.1.2.1.43.16.5.1.2.1.49")

            ' The combined count adds both counters. For example, 1200 and 35 give 1235. A sum
            ' beyond Integer range throws OverflowException, which the SnmpException handler does
            ' not catch.
            Dim confImpX As Integer = confImp + EstadoImp
            Dim xscantotal As Integer = QueryValueInt(ip, comunidad, version, "1.3.6.1.2.1.43.10.2.1.4.1.1")
            _logger.TraceLog("FUNC GetDataSys", "confImpX")

            Dim datosweb As String

            Try
                _logger.TraceLog("FUNC GetDataSys", "entra web")
                Dim x As New System.Net.WebClient
                ' The page text has the literal two-character sequence "/t" replaced by a line
                ' break and is split on "$". Each piece goes only to the trace log. Any download
                ' or parse failure is logged and the poll continues.
                datosweb = x.DownloadString("http://" + ip + "/cgi-bin/get_data.cgi")
                datosweb = datosweb.Replace("/t", vbNewLine)

                Dim dataweblist As New ArrayList
                dataweblist.Clear()
                dataweblist.AddRange(datosweb.Split("$"))
                For Each wdato As Object In dataweblist
                    _logger.TraceLog("FUNC GetDataSys", ">> " & wdato)
                Next
            Catch ex As Exception
                _logger.TraceLog("FUNC GetDataSys", "Error >> " + ex.Message)
            End Try

            ' Four rows share name, serial, time and status. The doubled tab leaves one empty
            ' column before the count. The rows carry, in order, the combined count, the page
            ' counter, the second counter and a repeat of the page counter.
            _reportLines.Add(_deviceName + vbTab + _deviceSerial + vbTab + fecha + vbTab + sStatus + vbTab + vbTab + confImpX.ToString)
            _reportLines.Add(_deviceName + vbTab + _deviceSerial + vbTab + fecha + vbTab + sStatus + vbTab + vbTab + confImp.ToString)
            _reportLines.Add(_deviceName + vbTab + _deviceSerial + vbTab + fecha + vbTab + sStatus + vbTab + vbTab + EstadoImp.ToString)
            _reportLines.Add(_deviceName + vbTab + _deviceSerial + vbTab + fecha + vbTab + sStatus + vbTab + vbTab + xscantotal.ToString)

            _logger.TraceLog("FUNC GetDataSys", "tomatoners")
            Try
                _logger.TraceLog("FUNC GetDataSys", "tomatoners ENTRA")
                Dim tonerhp As String

                Dim tonerssp As String

                Dim celda As String
                Dim largo As Integer
                Dim colorX As String
                Dim tonersubtot As String

                'Toner 1
                tonerssp = String.Empty
                ' tonersubtot and celda are set once and reused unchanged for all four colour
                ' rows.
                tonersubtot = _dh.Spl_Serial_Doc

                tonerhp = String.Empty
                celda = _dh.Ink_Cartridge
                largo = 0
                colorX = String.Empty

                ' Commas in the supply text are turned into spaces, presumably to keep them from
                ' clashing with a comma-based format downstream.
                tonerssp = QueryValueText(ip, comunidad, version, "1.3.6.1.2.1.43.8.2.1.12.1.1").Replace(",", " ")
                largo = QueryValueInt(ip, comunidad, version, "1.3.6.1.2.1.43.11.1.1.8.1.1")
                colorX = _dh.Color_Black
                tonerhp = String.Empty
                ' Detail rows hold 11 tab-separated fields. tonerhp is always empty here, which
                ' keeps its column in place.
                _detailLines.Add(_deviceName + vbTab + _deviceSerial + vbTab + fecha + vbTab + sStatus + vbTab + confImpX.ToString + vbTab + tonerssp + vbTab + tonersubtot + vbTab + tonerhp + vbTab + celda + vbTab + largo.ToString + vbTab + colorX)
                ' The black row is saved with the combined count confImpX, while the cyan, magenta
                ' and yellow rows below pass EstadoImp instead.
                SaveSupplyLevel(_deviceName, _deviceSerial, fechaSQL, descversion, sysserialnumberX, sStatus, _dh.Ink_Cartridge, _dh.Color_Black, tonerssp, confImpX, tonersubtot, largo)
                'Toner 2
                tonerssp = QueryValueText(ip, comunidad, version, "1.3.6.1.2.1.43.8.2.1.12.1.2").Replace(",", " ")
                largo = QueryValueInt(ip, comunidad, version, "1.3.6.1.2.1.43.11.1.1.8.1.2")
                colorX = _dh.Color_Cyan
                tonerhp = String.Empty
                _detailLines.Add(_deviceName + vbTab + _deviceSerial + vbTab + fecha + vbTab + sStatus + vbTab + confImpX.ToString + vbTab + tonerssp + vbTab + tonersubtot + vbTab + tonerhp + vbTab + celda + vbTab + largo.ToString + vbTab + colorX)
                SaveSupplyLevel(_deviceName, _deviceSerial, fechaSQL, descversion, sysserialnumberX, sStatus, _dh.Ink_Cartridge, _dh.Color_Cyan, tonerssp, EstadoImp, tonersubtot, largo)
                'Toner 3
                tonerssp = QueryValueText(ip, comunidad, version, "1.3.6.1.2.1.43.8.2.1.12.1.3").Replace(",", " ")
                largo = QueryValueInt(ip, comunidad, version, "1.3.6.1.2.1.43.11.1.1.8.1.3")
                colorX = _dh.Color_Magenta
                tonerhp = String.Empty
                _detailLines.Add(_deviceName + vbTab + _deviceSerial + vbTab + fecha + vbTab + sStatus + vbTab + confImpX.ToString + vbTab + tonerssp + vbTab + tonersubtot + vbTab + tonerhp + vbTab + celda + vbTab + largo.ToString + vbTab + colorX)
                SaveSupplyLevel(_deviceName, _deviceSerial, fechaSQL, descversion, sysserialnumberX, sStatus, _dh.Ink_Cartridge, _dh.Color_Magenta, tonerssp, EstadoImp, tonersubtot, largo)
                'Toner 4
                tonerssp = QueryValueText(ip, comunidad, version, "1.3.6.1.2.1.43.8.2.1.12.1.4").Replace(",", " ")
                largo = QueryValueInt(ip, comunidad, version, "1.3.6.1.2.1.43.11.1.1.8.1.4")
                colorX = _dh.Color_Yellow
                tonerhp = String.Empty
                _detailLines.Add(_deviceName + vbTab + _deviceSerial + vbTab + fecha + vbTab + sStatus + vbTab + confImpX.ToString + vbTab + tonerssp + vbTab + tonersubtot + vbTab + tonerhp + vbTab + celda + vbTab + largo.ToString + vbTab + colorX)
                SaveSupplyLevel(_deviceName, _deviceSerial, fechaSQL, descversion, sysserialnumberX, sStatus, _dh.Ink_Cartridge, _dh.Color_Yellow, tonerssp, EstadoImp, tonersubtot, largo)

            Catch ex As Exception
                _logger.TraceLog("FUNC GetDataSys", "tomatoners ERROR: " + ex.Message)
            End Try
            ' Alerts are gathered by a fresh query after the toner block, whether or not that
            ' block failed.
            Alertas = GetDeviceAlerts(ip, comunidad, version)

            ' The event collector gets the same status and combined count that were written to the
            ' report rows, so both outputs describe the same poll.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, comunidad, version, sStatus, _deviceName, _deviceSerial, confImpX)

            ' If WriteXMLData throws, SaveInventoryReport is skipped for this poll.
            Try
                WriteXMLData(ip, comunidad, version, sysserialnumberX, descversion, sStatus, fecha)
                SaveInventoryReport(_deviceName, _deviceSerial, fecha, sysserialnumberX, descversion, sStatus, estado, arearegistro2, estadoImpX, sspool, ssdev, ip, descripcion2, vbUriPubNetWarmUp, vbUriPubNetAlertaMant)
            Catch ex As Exception
                _logger.TraceLog("FUNC GetDataSys", "error writexml, e30, e50: " + ex.Message)
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' An SNMP failure at any point outside the inner handlers ends the poll here. Rows
            ' already added to _reportLines or _detailLines stay in place.
            _logger.TraceLog("FUNC GetDataSys", "Error >> " + ex.Message)
        End Try
    End Sub

End Class
