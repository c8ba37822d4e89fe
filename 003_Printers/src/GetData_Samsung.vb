' Polls one printer over SNMP with a single Get request for a fixed list of OIDs, then reads the
' answers by their position in the reply. Those values go to SamsungDirectAccounting, to status
' and counter lines in _reportLines, to toner and fuser percentages in _detailLines and
' SaveSupplyLevel, and finally to alerts, events, XML output and SaveInventoryReport. An extra set
' of counters is read over HTTP through Web_Request. Both line lists are shared fields that are
' cleared at the start of each poll. Failures are written to _errorLog and flushed by
' GravaLogError, and each block can fail without stopping the blocks after it.
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Text
Imports SnmpSharpNet
Partial Public Class GetData

#Region "Obtem Informações do dispositivo"
    ''' <summary>
    ''' Takes the device address, the read community and a version string that chooses the SNMP
    ''' packet type. Device name and serial come from _deviceName and _deviceSerial rather than from
    ''' parameters.
    ''' </summary>
    Private Sub PollDevice56(ByVal strIp As String, ByVal readcommunity As String, ByVal version As String, ByVal verbose As Boolean)
        Try
            Dim targetCommunity As OctetString
            Dim agentParameters As AgentParameters
            Dim dateinfo As String
            Dim datestr As String
            Dim NomeHost As String
            Dim reading As String
            Dim eReturn As Pdu
            Dim pkg As Object
            Dim resultado As String
            Dim status As String
            targetCommunity = New OctetString(readcommunity)
            agentParameters = New AgentParameters(targetCommunity)

            ' resultado and NomeHost keep these resource values for the whole poll and reach
            ' SamsungDirectAccounting and SaveInventoryReport unchanged.
            resultado = ResourceStrings.GetString(82439336)
            NomeHost = ResourceStrings.GetString(82437233)
            ' Both stamps use the same moment with different formats: datestr goes into text lines
            ' and reports, and dateinfo goes to SaveSupplyLevel.
            datestr = Format(Date.Now, ResourceStrings.GetString(82439080))
            dateinfo = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' Without this clearing, lines from the previously polled device would remain in the
            ' shared lists.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The input is upper-cased and trimmed before comparing. If nothing matches, the
            ' version stays at the AgentParameters default. pkg is replaced by the Request result
            ' below in every case.
            Select Case version.ToUpper().Trim
                Case ResourceStrings.GetString(82414588) : agentParameters.Version = SnmpVersion.Ver1 : pkg = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568) : agentParameters.Version = SnmpVersion.Ver2 : pkg = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564) : agentParameters.Version = SnmpVersion.Ver3 : pkg = New SnmpV3Packet
            End Select

            Dim agentKiok As IpAddress = New IpAddress(strIp)
            ' SnmpSharpNet target on UDP port 161 with a 2000 ms timeout and 1 retry.
            Dim target As UdpTarget = New UdpTarget(agentKiok, 161, 2000, 1)

            '' preparar a consulta 
            eReturn = New Pdu(PduType.Get)

            ' Everything after this reads the reply by index from 0 to 28, so adding, removing or
            ' reordering an entry shifts every index used below. The three OIDs at positions 12 to
            ' 14 are queried again at positions 24 to 26.
            eReturn.VbList.Add(ResourceStrings.GetString(82401073))
            eReturn.VbList.Add(ResourceStrings.GetString(82392063))
            eReturn.VbList.Add(ResourceStrings.GetString(82391976))
            eReturn.VbList.Add(ResourceStrings.GetString(82439209))
            eReturn.VbList.Add(ResourceStrings.GetString(82436139))
            eReturn.VbList.Add(ResourceStrings.GetString(82439184))
            eReturn.VbList.Add(ResourceStrings.GetString(82439468))
            eReturn.VbList.Add(ResourceStrings.GetString(82439425))
            eReturn.VbList.Add(ResourceStrings.GetString(82439906))
            eReturn.VbList.Add(ResourceStrings.GetString(82439879))
            eReturn.VbList.Add(ResourceStrings.GetString(82439832))
            eReturn.VbList.Add(ResourceStrings.GetString(82439805))
            eReturn.VbList.Add(ResourceStrings.GetString(82439774))
            eReturn.VbList.Add(ResourceStrings.GetString(82439731))
            eReturn.VbList.Add(ResourceStrings.GetString(82439700))
            eReturn.VbList.Add(ResourceStrings.GetString(82398913))
            eReturn.VbList.Add(ResourceStrings.GetString(82402605))
            eReturn.VbList.Add(ResourceStrings.GetString(82398855))
            eReturn.VbList.Add(ResourceStrings.GetString(82398882))
            eReturn.VbList.Add(ResourceStrings.GetString(82402574))
            eReturn.VbList.Add(ResourceStrings.GetString(82398808))
            eReturn.VbList.Add(ResourceStrings.GetString(82403043))
            eReturn.VbList.Add(ResourceStrings.GetString(82403012))
            eReturn.VbList.Add(ResourceStrings.GetString(82402969))
            eReturn.VbList.Add(ResourceStrings.GetString(82439774))
            eReturn.VbList.Add(ResourceStrings.GetString(82439731))
            eReturn.VbList.Add(ResourceStrings.GetString(82439700))
            eReturn.VbList.Add(ResourceStrings.GetString(82436187))
            eReturn.VbList.Add(ResourceStrings.GetString(82436163))

            Try
                ' The request is synchronous. The Finally releases the socket even when Request
                ' throws, and an SnmpException then reaches the outer Catch. pkg is late-bound, so
                ' pkg.Pdu.VbList is resolved at run time.
                pkg = target.Request(eReturn, agentParameters)
            Finally
                target.Close()
            End Try
            reading = ResourceStrings.GetString(82402837)

            ' Value 0 must contain a ';'. Otherwise tray(1) throws, and because that exception is
            ' neither inside an inner Try nor an SnmpException, it leaves the method.
            Dim tray() As String = pkg.Pdu.VbList(0).Value.ToString().Split(";"c)

            Dim oidInicio As String = tray(0)
            Dim oidFinal As String = tray(1)

            Dim comando As String = pkg.Pdu.VbList(3).Value.ToString
            Dim OidStatus As String = pkg.Pdu.VbList(2).Value.ToString
            Dim impressao As String = pkg.Pdu.VbList(1).Value.ToString

            ' Value 5 must parse as an integer. It is reused as the counter in the report, detail,
            ' supply and event calls.
            Dim inicio As Integer = CInt(pkg.Pdu.VbList(5).Value.ToString)

            ' Values 27 and 28 have three resource substrings removed before hex decoding.
            ' SaveInventoryReport later receives hexInfo2 before hexInfo1.
            Dim hexInfo1 As String = HexToString(pkg.Pdu.VbList(27).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim hexInfo2 As String = HexToString(pkg.Pdu.VbList(28).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' This runs before the status mapping. Model and start OID are trimmed here, but
            ' OidStatus is passed as received.
            SamsungDirectAccounting(impressao.Trim(), oidInicio.Trim(), OidStatus, strIp, resultado)

            status = String.Empty
            ' Value 4 is matched against five resource codes. Any other value leaves status empty,
            ' and the empty string is passed on to SaveInventoryReport.
            Select Case pkg.Pdu.VbList(4).Value.ToString
                Case ResourceStrings.GetString(82437027) : status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019) : status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011) : status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003) : status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995) : status = ResourceStrings.GetString(82436943)
            End Select

            ' Fields are joined with the same separator resource, followed by a label resource and
            ' the value-5 counter.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + datestr + ResourceStrings.GetString(82438990) + impressao + ResourceStrings.GetString(82436922) + CStr(inicio))

            Try
                ' The HTTP response is split on carriage returns only, and segments 14 to 17 and
                ' 27 are read, so at least 28 segments are needed. All five parses happen before
                ' any Add, so a parse failure adds none of these lines. The failure is only traced
                ' and the poll continues.
                Dim linhas As String() = Web_Request(ResourceStrings.GetString(82381403) + strIp + ResourceStrings.GetString(82406953), ResourceStrings.GetString(82407357)).Split(ControlChars.Cr)
                Dim valor14 As Integer = CInt(linhas(14))
                Dim valor15 As Integer = CInt(linhas(15))
                Dim valor16 As Integer = CInt(linhas(16))
                Dim valor17 As Integer = CInt(linhas(17))
                Dim valor27 As Integer = CInt(linhas(27))

                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + datestr + ResourceStrings.GetString(82438990) + impressao + ResourceStrings.GetString(82437538) + CStr(valor14))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + datestr + ResourceStrings.GetString(82438990) + impressao + ResourceStrings.GetString(82437526) + CStr(valor15))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + datestr + ResourceStrings.GetString(82438990) + impressao + ResourceStrings.GetString(82437499) + CStr(valor16))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + datestr + ResourceStrings.GetString(82438990) + impressao + ResourceStrings.GetString(82406371) + CStr(valor17))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + datestr + ResourceStrings.GetString(82438990) + impressao + ResourceStrings.GetString(82437485) + CStr(valor27))
            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82403564), ex.Message)
            End Try

            Try
                ' Value 6 has a resource substring replaced and is then split on '@'. The first
                ' part is the name and the second the part number, so a value with no '@' throws
                ' at Bandeja01(1).
                Dim Bandeja01 As String() = pkg.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82402819), ResourceStrings.GetString(82403324)).Split("@"c)
                Dim Sztr01 As String = Bandeja01(0).Trim()
                Dim Tnum01 As String = Bandeja01(1).Trim()
                ' Values 7 and 8 are maximum and current level. Wnow01 / Wmax01 gives a Double,
                ' and CInt rounds half to even: 5 / 8 * 100 = 62.5 gives 62, while 37 / 80 * 100 =
                ' 46.25 gives 46. If Wmax01 is 0, the result is not finite, CInt throws, and
                ' control goes to the Catch below.
                Dim Wmax01 As Integer = CInt(pkg.Pdu.VbList(7).Value.ToString)
                Dim Wnow01 As Integer = CInt(pkg.Pdu.VbList(8).Value.ToString)

                ' alert stays empty in this path, so that field of the detail line is always
                ' blank.
                Dim alert As String = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + datestr + ResourceStrings.GetString(82438990) + impressao + ResourceStrings.GetString(82438990) + CStr(inicio) + ResourceStrings.GetString(82438990) + Sztr01 + ResourceStrings.GetString(82438990) + Tnum01 + ResourceStrings.GetString(82438990) + alert + ResourceStrings.GetString(82437433) + CStr(CInt(Wnow01 / Wmax01 * 100)) + ResourceStrings.GetString(82436911))
                SaveSupplyLevel(_deviceName, _deviceSerial, dateinfo, oidInicio, reading, impressao, _dh.Toner, _dh.Color_Black, Sztr01, inicio, Tnum01, CInt(Wnow01 / Wmax01 * 100))

                ' The fuser uses a fixed name from resources and reads values 10 and 11. Because
                ' it shares the toner's Try, any toner failure also skips the fuser.
                Dim Sztr02 As String = ResourceStrings.GetString(82397809)
                Dim Wmax02 As Integer = CInt(pkg.Pdu.VbList(10).Value.ToString)
                Dim Wnow02 As Integer = CInt(pkg.Pdu.VbList(11).Value.ToString)

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + datestr + ResourceStrings.GetString(82438990) + impressao + ResourceStrings.GetString(82438990) + CStr(inicio) + ResourceStrings.GetString(82438990) + Sztr02 + ResourceStrings.GetString(82438990) + ResourceStrings.GetString(82438990) + ResourceStrings.GetString(82406857) + CStr(CInt(Wnow02 / Wmax02 * 100)) + ResourceStrings.GetString(82438990))
                ' The fuser is saved with an empty part number and the _dh.Fuser and _dh.Color_Na
                ' codes, using the same percentage formula as the toner.
                SaveSupplyLevel(_deviceName, _deviceSerial, dateinfo, oidInicio, reading, impressao, _dh.Fuser, _dh.Color_Na, Sztr02, inicio, String.Empty, CInt(Wnow02 / Wmax02 * 100))
            Catch ex As Exception
                ' The error block is written between two separator lines. It holds a message, the
                ' start OID with the IP, and the exception text, and is then flushed by
                ' GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82396814))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + oidInicio + ResourceStrings.GetString(82414481) + strIp)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' These calls run even when the supply block failed. The results are stored in the
            ' Alertas and Eventos members, and _deviceEvents also receives the model and the
            ' value-5 counter.
            Alertas = GetDeviceAlerts(strIp, readcommunity, version)
            Eventos = _deviceEvents.GetDeviceAlerts(strIp, readcommunity, version, impressao, _deviceName, _deviceSerial, inicio)

            Try
                ' If WriteXMLData throws, SaveInventoryReport is skipped for this poll.
                WriteXMLData(strIp, readcommunity, version, reading, oidInicio, impressao, datestr)
                ' The report receives every value gathered above, including oidFinal, comando and
                ' the mapped status.
                SaveInventoryReport(_deviceName, _deviceSerial, datestr, reading, oidInicio, impressao, oidFinal, comando, status, hexInfo2, hexInfo1, strIp, OidStatus, resultado, NomeHost)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + strIp)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82403538))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + strIp)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub
#End Region

End Class
