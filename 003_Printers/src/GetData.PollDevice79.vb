' Polls one printer over SNMP with a single Get request and spreads the reply across report lines,
' supply-level records and an inventory report. PollDevice79 builds agent parameters from the
' community and version text, sends nineteen OIDs in one PDU, then reads the reply by position
' through late-bound calls. It shares state with the rest of GetData: it clears and refills
' _reportLines and _detailLines, reads _deviceName, _deviceSerial and _dh, assigns Alertas and
' Eventos, and appends to _errorLog before calling GravaLogError. The counter, supply and report
' stages each have their own handler, so a failure inside one of them is logged and the later
' stages still run.
Imports TorneRo.Resources
Imports SnmpSharpNet
Imports System.Net
Imports System.Xml.Serialization
Imports System.Text
Imports System.Management

Partial Public Class GetData
    ''' <summary>
    ''' The outer handler catches only SnmpException. Any other exception raised outside the three
    ''' inner handlers, such as a failed CInt on the total counter, leaves this method and goes to
    ''' the caller.
    ''' </summary>
    Private Sub PollDevice79(ByVal host As String, ByVal community As String, ByVal versionText As String, ByVal flag As Boolean)
        ' Declared outside the Try so it keeps its default of 0 when reading the mono counter
        ' fails. The cyan, magenta and yellow supply records then receive 0 as their counter.
        Dim countertotalcolor As Integer
        Try
            Dim ls As Object
            Dim lp As OctetString = New OctetString(community)
            Dim param As AgentParameters = New AgentParameters(lp)
            ' identificador and maxacesso are only passed through unchanged to SaveInventoryReport
            ' at the end.
            Dim identificador As String = ResourceStrings.GetString(82443000)
            Dim maxacesso As String = ResourceStrings.GetString(82439333)
            ' Two formats of the clock are built. logDate goes into the report lines, the detail
            ' lines and WriteXMLData, while DB_DataSaida is used only by SaveSupplyLevel. Each one
            ' reads Date.Now on its own.
            Dim logDate As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim DB_DataSaida As String = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' Both lists are emptied first so that they hold only this device's lines after the
            ' poll.
            _reportLines.Clear()
            _detailLines.Clear()
            ' The version text is upper-cased and trimmed before matching, so letter case and
            ' surrounding spaces do not matter. If no case matches, param keeps its default
            ' version and ls stays Nothing until the request assigns it.
            Select Case versionText.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    ls = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    ls = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    ls = New SnmpV3Packet()
            End Select
            Dim peer As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(host)
            ' The agent is reached on UDP port 161 with a 2000 ms timeout and one retry.
            Dim target As UdpTarget = New UdpTarget(peer, 161, 2000, 1)
            ' All nineteen OIDs travel in one Get PDU. Each value is later read by its position in
            ' the reply, so the order of these Add calls fixes which index holds which value
            ' below.
            Dim requestPdu As Pdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82347510))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346057))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346028))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397990))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398015))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346648))
            requestPdu.VbList.Add(ResourceStrings.GetString(82352847))
            requestPdu.VbList.Add(ResourceStrings.GetString(82347468))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439468))
            requestPdu.VbList.Add(ResourceStrings.GetString(82353677))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439774))
            requestPdu.VbList.Add(ResourceStrings.GetString(82350096))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398913))
            requestPdu.VbList.Add(ResourceStrings.GetString(82350570))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398882))
            requestPdu.VbList.Add(ResourceStrings.GetString(82350532))
            Try
                ' Close sits in Finally so the UDP socket is released even when Request throws,
                ' for example on a timeout. The exception then propagates to the outer handler.
                ls = target.Request(requestPdu, param)
            Finally
                target.Close()
            End Try
            ' Each value is read through a chain of three late-bound CallByName calls. The middle
            ' call takes the position, which ranges from 0 to 18 and follows the order in which
            ' the entries were added to the request. A failure anywhere in the chain is not caught
            ' by an inner handler.
            Dim fabric As String = CallByName(CallByName(CallByName(ls, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim maquina_desc As String = ResourceStrings.GetString(82433409)
            ' Positions 1 and 2 are not used in any calculation here. They are only forwarded to
            ' SaveInventoryReport.
            Dim modelo As String = CallByName(CallByName(CallByName(ls, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim sn As String = CallByName(CallByName(CallByName(ls, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim monocopy As String = String.Empty
            Dim color As String = CallByName(CallByName(CallByName(ls, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' The value at position 3 is matched against five resource strings to choose monocopy.
            ' If none of them matches, monocopy stays empty and is saved that way.
            Select Case color
                Case ResourceStrings.GetString(82437027)
                    monocopy = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    monocopy = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    monocopy = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    monocopy = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    monocopy = ResourceStrings.GetString(82436943)
            End Select
            Dim maquina As String = CallByName(CallByName(CallByName(ls, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim fw As String = CallByName(CallByName(CallByName(ls, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Every occurrence of a resource-defined substring is removed from the value's text
            ' before HexToString converts it. Position 7 on the next line is handled the same way.
            Dim textoHex1 As String = HexToString(CallByName(CallByName(CallByName(ls, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim textoHex2 As String = HexToString(CallByName(CallByName(CallByName(ls, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' The total counter is converted with CInt outside any inner Try. Text that is not
            ' numeric makes this method exit with the exception, before any report line has been
            ' added.
            Dim counterTotal As Integer = CInt(CallByName(CallByName(CallByName(ls, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim countermono As Integer
            ' Each report line joins the device name, serial, log date and machine with the same
            ' separator, then appends a label and the counter. This first line is added even if
            ' the mono counter that follows cannot be read.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + logDate + ResourceStrings.GetString(82438990) + maquina + ResourceStrings.GetString(82436922) + CStr(counterTotal))
            Try
                ' If position 9 cannot be converted, the mono and colour lines are both skipped.
                ' The handler below logs the failure and the supply stage still runs.
                countermono = CInt(CallByName(CallByName(CallByName(ls, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + logDate + ResourceStrings.GetString(82438990) + maquina + ResourceStrings.GetString(82443894) + CStr(countermono))
                ' The colour count is derived by subtraction. For example, a total of 1500 and a
                ' mono count of 1200 give a colour count of 300.
                countertotalcolor = counterTotal - countermono
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + logDate + ResourceStrings.GetString(82438990) + maquina + ResourceStrings.GetString(82443870) + CStr(countertotalcolor))
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82350494))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + host)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            Try
                ' Each of the four supplies uses a pair of positions: 11/12, 13/14, 15/16 and
                ' 17/18. The first of the pair is kept as text and the second is converted to an
                ' integer level.
                Dim levelstoner As String = CallByName(CallByName(CallByName(ls, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString
                Dim cor_das_tampinhas As String = String.Empty
                Dim namecor As String = String.Empty
                Dim Toner As String = _dh.Toner
                Dim leveltonervalor As Integer = CInt(CallByName(CallByName(CallByName(ls, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                ' The colour label comes from _dh and not from the device. The detail line and the
                ' saved record are therefore tagged by position, whatever the printer reports.
                Dim levelstonerdesc_color As String = _dh.Color_Black
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + logDate + ResourceStrings.GetString(82438990) + maquina + ResourceStrings.GetString(82438990) + CStr(counterTotal) + ResourceStrings.GetString(82438990) + levelstoner + ResourceStrings.GetString(82438990) + cor_das_tampinhas + ResourceStrings.GetString(82438990) + namecor + ResourceStrings.GetString(82438990) + Toner + ResourceStrings.GetString(82438990) + CStr(leveltonervalor) + ResourceStrings.GetString(82438990) + levelstonerdesc_color)
                ' The black record is saved with counterTotal. The cyan, magenta and yellow
                ' records that follow are saved with countertotalcolor instead.
                SaveSupplyLevel(_deviceName, _deviceSerial, DB_DataSaida, fabric, maquina_desc, maquina, Toner, levelstonerdesc_color, levelstoner, counterTotal, cor_das_tampinhas, leveltonervalor)
                ' The variables are reassigned for the next supply. cor_das_tampinhas and namecor
                ' are reset to empty each time, so they are always empty in every detail line and
                ' saved record.
                levelstoner = CallByName(CallByName(CallByName(ls, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString
                cor_das_tampinhas = String.Empty
                namecor = String.Empty
                Toner = _dh.Toner
                ' If any CInt in this block fails, the remaining supplies are skipped. The
                ' supplies before it have already been added to _detailLines and saved.
                leveltonervalor = CInt(CallByName(CallByName(CallByName(ls, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                levelstonerdesc_color = _dh.Color_Cyan
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + logDate + ResourceStrings.GetString(82438990) + maquina + ResourceStrings.GetString(82438990) + CStr(counterTotal) + ResourceStrings.GetString(82438990) + levelstoner + ResourceStrings.GetString(82438990) + cor_das_tampinhas + ResourceStrings.GetString(82438990) + namecor + ResourceStrings.GetString(82438990) + Toner + ResourceStrings.GetString(82438990) + CStr(leveltonervalor) + ResourceStrings.GetString(82438990) + levelstonerdesc_color)
                SaveSupplyLevel(_deviceName, _deviceSerial, DB_DataSaida, fabric, maquina_desc, maquina, Toner, levelstonerdesc_color, levelstoner, countertotalcolor, cor_das_tampinhas, leveltonervalor)
                levelstoner = CallByName(CallByName(CallByName(ls, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString
                cor_das_tampinhas = String.Empty
                namecor = String.Empty
                Toner = _dh.Toner
                leveltonervalor = CInt(CallByName(CallByName(CallByName(ls, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                levelstonerdesc_color = _dh.Color_Magenta
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + logDate + ResourceStrings.GetString(82438990) + maquina + ResourceStrings.GetString(82438990) + CStr(counterTotal) + ResourceStrings.GetString(82438990) + levelstoner + ResourceStrings.GetString(82438990) + cor_das_tampinhas + ResourceStrings.GetString(82438990) + namecor + ResourceStrings.GetString(82438990) + Toner + ResourceStrings.GetString(82438990) + CStr(leveltonervalor) + ResourceStrings.GetString(82438990) + levelstonerdesc_color)
                SaveSupplyLevel(_deviceName, _deviceSerial, DB_DataSaida, fabric, maquina_desc, maquina, Toner, levelstonerdesc_color, levelstoner, countertotalcolor, cor_das_tampinhas, leveltonervalor)
                levelstoner = CallByName(CallByName(CallByName(ls, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString
                cor_das_tampinhas = String.Empty
                namecor = String.Empty
                Toner = _dh.Toner
                leveltonervalor = CInt(CallByName(CallByName(CallByName(ls, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                levelstonerdesc_color = _dh.Color_Yellow
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + logDate + ResourceStrings.GetString(82438990) + maquina + ResourceStrings.GetString(82438990) + CStr(counterTotal) + ResourceStrings.GetString(82438990) + levelstoner + ResourceStrings.GetString(82438990) + cor_das_tampinhas + ResourceStrings.GetString(82438990) + namecor + ResourceStrings.GetString(82438990) + Toner + ResourceStrings.GetString(82438990) + CStr(leveltonervalor) + ResourceStrings.GetString(82438990) + levelstonerdesc_color)
                SaveSupplyLevel(_deviceName, _deviceSerial, DB_DataSaida, fabric, maquina_desc, maquina, Toner, levelstonerdesc_color, levelstoner, countertotalcolor, cor_das_tampinhas, leveltonervalor)
            Catch ex As Exception
                ' Every handler writes the same framed block to _errorLog: a separator, a
                ' timestamped stage message, the host where available, the exception message and a
                ' closing separator. It then calls GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82350402))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + host)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' Alerts and events are fetched even when the counter or supply stage failed. Eventos
            ' also receives counterTotal, which was read successfully by this point.
            Alertas = GetDeviceAlerts(host, community, versionText)
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, versionText, maquina, _deviceName, _deviceSerial, counterTotal)
            ' The XML and machine data share one Try. If WriteXMLData throws, SaveInventoryReport is
            ' skipped for this device.
            Try
                WriteXMLData(host, community, versionText, maquina_desc, fabric, maquina, logDate)
                SaveInventoryReport(_deviceName, _deviceSerial, logDate, maquina_desc, fabric, maquina, fw, sn, monocopy, textoHex1, textoHex2, host, modelo, identificador, maxacesso)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch excecao As SnmpException
            ' Reached when the SNMP request or an SnmpException anywhere in the method fails.
            ' Nothing after the point of failure runs, so Alertas, Eventos and the inventory
            ' report are not updated for this host.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82350840))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + host)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + excecao.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub
End Class
