' Polls one printer over SNMP and turns the answers into report lines, supply-level records,
' alerts and an inventory record. A single Get request for nineteen OIDs comes first, and every
' later step reads that response by position, so this request must succeed before anything else
' runs. Further data comes from eight separate OID queries, one HTTP page and one more query for
' waste ink. Results go into the shared _reportLines and _detailLines lists and through
' SaveSupplyLevel, WriteXMLData and SaveInventoryReport. Each later stage has its own Try block,
' so a failure there writes a framed block to _errorLog, flushed by GravaLogError, and the
' remaining stages still run.
Imports System.Text
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Net
Imports System.Management
Imports SnmpSharpNet

Partial Public Class GetData
#Region "Declara??es"

#End Region

#Region "Impressoras Ricoh"

    ''' <summary>
    ''' Only SnmpException is caught at this level, so a failed CInt on the main response escapes to
    ''' the caller, while failures inside the inner Try blocks are logged or ignored locally.
    ''' update_all is not read in this body.
    ''' </summary>
    Private Sub PollDevice18(ByVal ip_address As String, ByVal comm_str As String, ByVal snmp_version As String, ByVal update_all As Boolean)
        Try
            ' Declared as Object so it can first hold the version-specific packet chosen below and
            ' later the packet returned by Request, with VbList reached through late binding. If
            ' the version string matches none of the three cases, it stays Nothing until Request
            ' replaces it.
            Dim snmpversion As Object
            Dim p As Pdu
            Dim strmodelname As String
            Dim strserialno As String
            Dim strlastrefresh As String
            Dim strLastRefreshSPL As String
            Dim coverage6 As Integer
            Dim coverage7 As Integer
            Dim strsystemname As String
            Dim strsystemurl As String
            Dim strsystemvendor As String
            Dim strsystemobjectid As String
            Dim strsystemdescription As String
            Dim straux1 As String
            Dim strauxvalue As String
            Dim varValue7 As String
            Dim intAddress As Integer
            Dim strversao As String

            ' The community string is wrapped as an OctetString so AgentParameters can use it for
            ' both the main request and its version setting.
            Dim agent_entry As OctetString = New OctetString(comm_str)
            Dim param As AgentParameters = New AgentParameters(agent_entry)
            ' These two resource values are only passed through to SaveInventoryReport at the end.
            Dim strSetDados As String = ResourceStrings.GetString(82443000)
            Dim strGetDados As String = ResourceStrings.GetString(82437233)
            ' The two formats come from separate Now calls. Report, XML and history use the first,
            ' and SaveSupplyLevel uses the second.
            strlastrefresh = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            strLastRefreshSPL = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Both lists are cleared before any network call, so a poll that fails at the Get
            ' leaves them empty rather than holding lines from an earlier device.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Upper-casing and trimming make the match ignore letter case and surrounding spaces
            ' in the configured version.
            strversao = snmp_version.ToUpper().Trim()
            Select Case strversao
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    snmpversion = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    snmpversion = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    snmpversion = New SnmpV3Packet()
            End Select

            Dim peer_address As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(ip_address)

            ' Port 161 is the standard SNMP agent port, with a 2000 ms timeout and one retry. A
            ' silent device therefore fails with an SnmpException, which is handled by the outer
            ' Catch.
            Dim target As UdpTarget = New UdpTarget(CType(peer_address, System.Net.IPAddress), 161, 2000, 1)

            ' The order of these Adds fixes the response indexes read below: 0 to 3 feed the
            ' system fields and the vendor key, 4 to 10 feed identity and counters, and 11 to 18
            ' form four name/level pairs, one per color.
            p = New Pdu(PduType.Get)
            p.VbList.Add(ResourceStrings.GetString(82386066))
            p.VbList.Add(ResourceStrings.GetString(82439233))
            p.VbList.Add(ResourceStrings.GetString(82439209))
            p.VbList.Add(ResourceStrings.GetString(82436139))
            p.VbList.Add(ResourceStrings.GetString(82331539))
            p.VbList.Add(ResourceStrings.GetString(82331496))
            p.VbList.Add(ResourceStrings.GetString(82397990))
            p.VbList.Add(ResourceStrings.GetString(82398015))
            p.VbList.Add(ResourceStrings.GetString(82439498))
            p.VbList.Add(ResourceStrings.GetString(82331421))
            p.VbList.Add(ResourceStrings.GetString(82335991))

            ' Indexes 11 and 12 give the black supply name and level, and 13 and 14 give cyan.
            p.VbList.Add(ResourceStrings.GetString(82442369))
            p.VbList.Add(ResourceStrings.GetString(82442309))
            p.VbList.Add(ResourceStrings.GetString(82442279))
            p.VbList.Add(ResourceStrings.GetString(82442715))

            ' Indexes 15 and 16 give magenta.
            p.VbList.Add(ResourceStrings.GetString(82437954))
            p.VbList.Add(ResourceStrings.GetString(82437894))

            ' Indexes 17 and 18 give yellow.
            p.VbList.Add(ResourceStrings.GetString(82442932))
            p.VbList.Add(ResourceStrings.GetString(82442856))

            Try
                ' The Finally block closes the UDP socket even when the request times out, and the
                ' exception then reaches the outer SnmpException handler.
                snmpversion = target.Request(p, param)
            Finally
                target.Close()
            End Try

            strsystemdescription = snmpversion.VbList.Item(0).Value.ToString
            ' The object ID is a fixed resource value, not read from the device.
            strsystemobjectid = ResourceStrings.GetString(82433320)
            strsystemname = snmpversion.VbList.Item(1).Value.ToString
            strsystemurl = snmpversion.VbList.Item(2).Value.ToString
            strsystemvendor = String.Empty

            ' Index 3 is compared against five resource keys. If none matches, strsystemvendor
            ' stays empty.
            strauxvalue = snmpversion.VbList.Item(3).Value.ToString

            Select Case strauxvalue
                Case ResourceStrings.GetString(82437027)
                    strsystemvendor = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    strsystemvendor = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    strsystemvendor = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    strsystemvendor = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    strsystemvendor = ResourceStrings.GetString(82436943)
            End Select

            ' straux1 is placed in every report and detail line and passed to every save call, so
            ' it acts as the per-device key in the output.
            straux1 = snmpversion.VbList.Item(4).Value.ToString
            strserialno = snmpversion.VbList.Item(5).Value.ToString

            ' Every occurrence of a resource separator is removed from the hex text before
            ' HexToString converts it, for both the model name and varValue7.
            strmodelname = HexToString(snmpversion.VbList.Item(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            varValue7 = HexToString(snmpversion.VbList.Item(7).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' CInt throws on non-numeric text. That exception is not an SnmpException, so it
            ' leaves this method without being logged here.
            coverage6 = CInt(snmpversion.VbList.Item(8).Value.ToString)
            coverage7 = CInt(snmpversion.VbList.Item(9).Value.ToString)

            intAddress = CInt(snmpversion.VbList.Item(10).Value.ToString)

            ' Every report line shares one prefix: device name, serial, refresh time and straux1,
            ' joined by the same separator. A label resource and the value come after it.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strlastrefresh & ResourceStrings.GetString(82438990) & straux1 & ResourceStrings.GetString(82436922) & coverage6)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strlastrefresh & ResourceStrings.GetString(82438990) & straux1 & ResourceStrings.GetString(82443894) & coverage7)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strlastrefresh & ResourceStrings.GetString(82438990) & straux1 & ResourceStrings.GetString(82443870) & intAddress)

            ' Eight separate queries are summed into spl_ca. Any failed query or conversion skips
            ' both lines of this block without logging, and the following blocks still run.
            Try
                Dim spl_ca As Integer
                Dim spl_cp As Integer
                spl_ca = CInt(QueryValueText(ip_address, comm_str, snmp_version, ResourceStrings.GetString(82336409)))
                spl_ca = spl_ca + CInt(QueryValueText(ip_address, comm_str, snmp_version, ResourceStrings.GetString(82336368)))
                spl_ca = spl_ca + CInt(QueryValueText(ip_address, comm_str, snmp_version, ResourceStrings.GetString(82336331)))
                spl_ca = spl_ca + CInt(QueryValueText(ip_address, comm_str, snmp_version, ResourceStrings.GetString(82336290)))
                spl_ca = spl_ca + CInt(QueryValueText(ip_address, comm_str, snmp_version, ResourceStrings.GetString(82336765)))
                spl_ca = spl_ca + CInt(QueryValueText(ip_address, comm_str, snmp_version, ResourceStrings.GetString(82336724)))
                spl_ca = spl_ca + CInt(QueryValueText(ip_address, comm_str, snmp_version, ResourceStrings.GetString(82336687)))
                spl_ca = spl_ca + CInt(QueryValueText(ip_address, comm_str, snmp_version, ResourceStrings.GetString(82336646)))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strlastrefresh & ResourceStrings.GetString(82438990) & straux1 & ResourceStrings.GetString(82390617) & spl_ca)
                ' The second value is the remainder of coverage6 after the summed counters. For
                ' example, coverage6 = 1000 and spl_ca = 300 give spl_cp = 700.
                spl_cp = coverage6 - spl_ca
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strlastrefresh & ResourceStrings.GetString(82438990) & straux1 & ResourceStrings.GetString(82390642) & spl_cp)
            Catch
            End Try

            Try
                ' The HTTP response is split at carriage returns, and fields are then picked by
                ' fixed line position. A page with fewer than 45 lines raises an
                ' IndexOutOfRangeException, which the empty Catch swallows, so none of the four
                ' lines is added.
                Dim varValue() As String = Web_Request(ResourceStrings.GetString(82389888) & ip_address & ResourceStrings.GetString(82335791), ResourceStrings.GetString(82336252)).ToString.Split(ChrW(13))
                Dim intLinha As Integer = 0
                For Each s_aux1 As String In varValue
                    ' Each line is traced with its index, which lets the positions 39, 40, 43 and
                    ' 44 be checked against a real page.
                    _logger.TraceLog(ResourceStrings.GetString(82337772), ResourceStrings.GetString(82337744) & intLinha & ResourceStrings.GetString(82337743) & s_aux1)
                    intLinha += 1
                Next
                Dim spl_task_ipp1 As Integer
                Dim spl_task_ipp2 As Integer
                Dim max_spl_task_ippp1_ippp2 As Integer
                Dim total_task_ipp As Integer
                spl_task_ipp1 = CInt(varValue(39))
                spl_task_ipp2 = CInt(varValue(40))
                max_spl_task_ippp1_ippp2 = spl_task_ipp1 + spl_task_ipp2
                total_task_ipp = CInt(varValue(43)) + CInt(varValue(44))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strlastrefresh & ResourceStrings.GetString(82438990) & straux1 & ResourceStrings.GetString(82437526) & max_spl_task_ippp1_ippp2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strlastrefresh & ResourceStrings.GetString(82438990) & straux1 & ResourceStrings.GetString(82407848) & spl_task_ipp1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strlastrefresh & ResourceStrings.GetString(82438990) & straux1 & ResourceStrings.GetString(82407824) & spl_task_ipp2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strlastrefresh & ResourceStrings.GetString(82438990) & straux1 & ResourceStrings.GetString(82437485) & total_task_ipp)
            Catch
            End Try

            ' Each of the four colors and the waste ink writes one detail line and one
            ' SaveSupplyLevel record, in order. An exception stops the remaining supplies, but
            ' records already saved stay saved.
            Try
                Dim strMARCA As String = String.Empty
                ' The serial and cartridge type come from _dh and are the same for every supply in
                ' this device.
                Dim strSerial As String = CStr(_dh.Spl_Serial_Doc)
                Dim strNivel As String = String.Empty
                Dim strCORV1 As String = _dh.Ink_Cartridge
                Dim intNivel As Integer = 0
                Dim strCOR As String = String.Empty

                ' The separator is stripped from the supply name so it cannot add extra columns to
                ' the separator-joined detail line.
                strMARCA = snmpversion.VbList.Item(11).Value.ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                intNivel = CInt(snmpversion.VbList.Item(12).Value.ToString)
                strCOR = _dh.Color_Black
                ' strNivel is always empty here, which keeps a fixed column position in the detail
                ' line.
                strNivel = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strlastrefresh & ResourceStrings.GetString(82438990) & straux1 & ResourceStrings.GetString(82438990) & coverage6 & ResourceStrings.GetString(82438990) & strMARCA & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82438990) & strNivel & ResourceStrings.GetString(82438990) & strCORV1 & ResourceStrings.GetString(82438990) & intNivel & ResourceStrings.GetString(82438990) & strCOR)
                ' SaveSupplyLevel receives the second timestamp format, not the one used in the
                ' report lines.
                SaveSupplyLevel(_deviceName, _deviceSerial, strLastRefreshSPL, strsystemdescription, strsystemobjectid, straux1, _dh.Ink_Cartridge, _dh.Color_Black, strMARCA, coverage6, strSerial, intNivel)

                strMARCA = snmpversion.VbList.Item(13).Value.ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                intNivel = CInt(snmpversion.VbList.Item(14).Value.ToString)
                strCOR = _dh.Color_Cyan
                strNivel = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strlastrefresh & ResourceStrings.GetString(82438990) & straux1 & ResourceStrings.GetString(82438990) & coverage6 & ResourceStrings.GetString(82438990) & strMARCA & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82438990) & strNivel & ResourceStrings.GetString(82438990) & strCORV1 & ResourceStrings.GetString(82438990) & intNivel & ResourceStrings.GetString(82438990) & strCOR)
                ' The cyan, magenta and yellow records pass intAddress in the position where black
                ' and waste pass coverage6.
                SaveSupplyLevel(_deviceName, _deviceSerial, strLastRefreshSPL, strsystemdescription, strsystemobjectid, straux1, _dh.Ink_Cartridge, _dh.Color_Cyan, strMARCA, intAddress, strSerial, intNivel)

                strMARCA = snmpversion.VbList.Item(15).Value.ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                intNivel = CInt(snmpversion.VbList.Item(16).Value.ToString)
                strCOR = _dh.Color_Magenta
                strNivel = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strlastrefresh & ResourceStrings.GetString(82438990) & straux1 & ResourceStrings.GetString(82438990) & coverage6 & ResourceStrings.GetString(82438990) & strMARCA & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82438990) & strNivel & ResourceStrings.GetString(82438990) & strCORV1 & ResourceStrings.GetString(82438990) & intNivel & ResourceStrings.GetString(82438990) & strCOR)
                SaveSupplyLevel(_deviceName, _deviceSerial, strLastRefreshSPL, strsystemdescription, strsystemobjectid, straux1, _dh.Ink_Cartridge, _dh.Color_Magenta, strMARCA, intAddress, strSerial, intNivel)

                strMARCA = snmpversion.VbList.Item(17).Value.ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                intNivel = CInt(snmpversion.VbList.Item(18).Value.ToString)
                strCOR = _dh.Color_Yellow
                strNivel = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strlastrefresh & ResourceStrings.GetString(82438990) & straux1 & ResourceStrings.GetString(82438990) & coverage6 & ResourceStrings.GetString(82438990) & strMARCA & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82438990) & strNivel & ResourceStrings.GetString(82438990) & strCORV1 & ResourceStrings.GetString(82438990) & intNivel & ResourceStrings.GetString(82438990) & strCOR)
                SaveSupplyLevel(_deviceName, _deviceSerial, strLastRefreshSPL, strsystemdescription, strsystemobjectid, straux1, _dh.Ink_Cartridge, _dh.Color_Yellow, strMARCA, intAddress, strSerial, intNivel)

                ' Waste ink is not among the Get results. Its level comes from a separate integer
                ' query, and its type and color come from _dh rather than from the device.
                strMARCA = _dh.Waste_Ink
                intNivel = QueryValueInt(ip_address, comm_str, snmp_version, ResourceStrings.GetString(82336463))
                strCOR = _dh.Color_Na
                strNivel = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strlastrefresh & ResourceStrings.GetString(82438990) & straux1 & ResourceStrings.GetString(82438990) & coverage6 & ResourceStrings.GetString(82438990) & strMARCA & ResourceStrings.GetString(82438990) & strSerial & ResourceStrings.GetString(82438990) & strNivel & ResourceStrings.GetString(82438990) & _dh.Waste_Ink & ResourceStrings.GetString(82438990) & intNivel & ResourceStrings.GetString(82438990) & strCOR)
                SaveSupplyLevel(_deviceName, _deviceSerial, strLastRefreshSPL, strsystemdescription, strsystemobjectid, straux1, _dh.Waste_Ink, _dh.Color_Na, strMARCA, coverage6, strSerial, intNivel)

            Catch ex As Exception
                ' The error block starts and ends with the same separator line. It holds a
                ' timestamped title, the IP and the exception message, and GravaLogError writes it
                ' out.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip_address)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' Alerts and events are read even when the supply stage failed, because that stage
            ' handles its own exceptions.
            Alertas = GetDeviceAlerts(ip_address, comm_str, snmp_version)

            ' The events helper receives straux1 and coverage6 as well as the connection data, so
            ' events can carry the same identity and counter as the report lines.
            Eventos = _deviceEvents.GetDeviceAlerts(ip_address, comm_str, snmp_version, straux1, _deviceName, _deviceSerial, coverage6)

            Try
                ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped and the
                ' error is logged under its own title.
                WriteXMLData(ip_address, comm_str, snmp_version, strsystemobjectid, strsystemdescription, straux1, strlastrefresh)
                SaveInventoryReport(_deviceName, _deviceSerial, strlastrefresh, strsystemobjectid, strsystemdescription, straux1, strserialno, strsystemurl, strsystemvendor, strmodelname, varValue7, ip_address, strsystemname, strSetDados, strGetDados)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip_address)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' SNMP agent exceptions
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' This handler covers failures from building the request, from the Get itself and from
            ' the later SNMP-based calls outside the inner Try blocks. Everything after the point
            ' of failure is skipped.
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip_address)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub


#End Region

End Class
