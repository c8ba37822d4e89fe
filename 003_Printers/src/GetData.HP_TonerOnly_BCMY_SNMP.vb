' Polls one printer over SNMP for four toner supplies using a single Get request of twenty OIDs,
' then turns each group of five response values into one supply record. VerSNMP sets the request
' version, and the UDP socket is closed before any response is parsed. Each supply is parsed in
' its own Try block, so a bad value in one group is logged and the remaining groups still run.
' Each group that succeeds appends a semicolon-separated line to _detailLines and then calls
' SaveSupplyLevel. If the request itself fails, all four groups are skipped and the outer Catch
' logs the failure once.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Management


Imports System.IO.File
Imports System.Data.OleDb
Imports System.Data.SqlClient

Imports SnmpSharpNet

Partial Public Class GetData

    Sub HP_TonerOnly_BCMY_SNMP(ByVal Endereco As String, ByVal Comunidade As String, ByVal VerSNMP As String, ByVal Revenda As String, ByVal Cliente As String, ByVal Modelo As String, ByVal DeviceSerial As String, ByVal MonoCounter As Integer, ByVal ColorCounter As Integer)

        ' These locals start as empty strings rather than Nothing, so the log lines in each Catch
        ' can concatenate them even when the first read fails. They are reused across all four
        ' supply groups.
        Dim TonerSerial As String = String.Empty
        Dim TonerPN As String = String.Empty
        Dim Cor As String = String.Empty
        Dim TonerLevel As String = String.Empty
        Dim TonerPercent As Integer = 0
        Dim TonerPNExt As String = String.Empty

        Dim DeviceSerial_ As String

        DeviceSerial_ = DeviceSerial

        ' The mono counter goes only with the first group. The color counter goes with the other
        ' three groups.
        Dim VarCounterMono As Integer = MonoCounter
        Dim VarCounterColor As Integer = ColorCounter

        ' Loaded once and passed unchanged to every SaveSupplyLevel call.
        Dim ModeloFiltrado As String = ResourceStrings.GetString(82433432)

        Try
            Dim param As New AgentParameters(New OctetString(Comunidade))
            Dim respData As Object
            ' Build request PDU
            Dim getNextPdu As Pdu
            ' Taken once, so all four records of this poll share the same yyyy-MM-dd date even if
            ' the run crosses midnight.
            Dim Data2 As String = Format(Date.Now, "yyyy-MM-dd")

            ' Trimming and upper-casing let input such as " v2" match. The packet created in each
            ' branch is replaced by the object returned from peer.Request.
            Select Case VerSNMP.ToUpper.Trim
                Case "V1"
                    param.Version = SnmpVersion.Ver1
                    respData = New SnmpV1Packet
                Case "V2"
                    param.Version = SnmpVersion.Ver2
                    respData = New SnmpV2Packet
                Case "V3"
                    param.Version = SnmpVersion.Ver3
                    respData = New SnmpV3Packet
            End Select

            ' Issue request with this retry and timeout
            Dim peer As New UdpTarget(CType(New SnmpSharpNet.IpAddress(Endereco), System.Net.IPAddress), 161, 2000, 1)

            ' A plain Get reads each OID exactly, so the response list keeps the same order as the
            ' OIDs added below. The parsing relies on that order by index.
            getNextPdu = New Pdu(PduType.Get)

            ' Each supply uses five OIDs in a fixed layout: offset 0 serial, 1 part number, 2
            ' extended part number, 3 divisor and 4 dividend of the percentage. This group is read
            ' at indexes 0–4 and the later ones at 5–9, 10–14 and 15–19, so adding or reordering
            ' an OID shifts every index used below.
            getNextPdu.VbList.Add(ResourceStrings.GetString(82442369))
            getNextPdu.VbList.Add(ResourceStrings.GetString(82372697))
            getNextPdu.VbList.Add(ResourceStrings.GetString(82372650))
            getNextPdu.VbList.Add(ResourceStrings.GetString(82442339))
            getNextPdu.VbList.Add(ResourceStrings.GetString(82442309))

            getNextPdu.VbList.Add(ResourceStrings.GetString(82442279))
            getNextPdu.VbList.Add(ResourceStrings.GetString(82372975))
            getNextPdu.VbList.Add(ResourceStrings.GetString(82372912))
            getNextPdu.VbList.Add(ResourceStrings.GetString(82442745))
            getNextPdu.VbList.Add(ResourceStrings.GetString(82442715))

            getNextPdu.VbList.Add(ResourceStrings.GetString(82437954))
            getNextPdu.VbList.Add(ResourceStrings.GetString(82372866))
            getNextPdu.VbList.Add(ResourceStrings.GetString(82373335))
            getNextPdu.VbList.Add(ResourceStrings.GetString(82437924))
            getNextPdu.VbList.Add(ResourceStrings.GetString(82437894))

            getNextPdu.VbList.Add(ResourceStrings.GetString(82442932))
            getNextPdu.VbList.Add(ResourceStrings.GetString(82373273))
            getNextPdu.VbList.Add(ResourceStrings.GetString(82373226))
            getNextPdu.VbList.Add(ResourceStrings.GetString(82442902))
            getNextPdu.VbList.Add(ResourceStrings.GetString(82442856))

            Try
                ' The target built above uses port 161, a 2000 ms timeout and one retry. respData
                ' is declared As Object, so the .Pdu.VbList accesses below are late-bound. If
                ' Request throws, control goes to the outer Catch after the Finally runs.
                respData = peer.Request(getNextPdu, param)
            Finally
                ' Closing in Finally releases the socket even when Request throws.
                peer.Close()
            End Try

            Try
                ' The serial is kept as the value's plain text. The two part numbers go through
                ' HexToString after five resource-defined substrings are stripped.
                TonerSerial = respData.Pdu.VbList(0).Value.ToString
                TonerPN = HexToString(respData.Pdu.VbList(1).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

                ' A part number reading "sn+" is stored as empty, the same as a missing one.
                If TonerPN.Equals(String.Empty) Or TonerPN.Equals("sn+") Then
                    TonerPN = String.Empty
                End If

                TonerPNExt = HexToString(respData.Pdu.VbList(2).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

                Cor = _dh.Toner
                TonerLevel = _dh.Color_Black
                ' The quotient uses floating-point division and is then rounded to Integer on
                ' assignment, with halves going to the even number. For example, 37 / 120 * 100 =
                ' 30.83 gives 31, while 1 / 8 * 100 = 12.5 gives 12. A zero divisor yields
                ' Infinity or NaN, and converting either to Integer throws, so that supply is
                ' logged instead of recorded.
                TonerPercent = CInt(respData.Pdu.VbList(4).Value.ToString) / CInt(respData.Pdu.VbList(3).Value.ToString) * 100
                ' The field order is Revenda, Cliente, date, DeviceSerial, counter, TonerSerial,
                ' TonerPNExt, TonerPN, Cor, TonerPercent, TonerLevel. TonerPN appears only in this
                ' line, since SaveSupplyLevel receives TonerPNExt but not TonerPN.
                _detailLines.Add(Revenda & ";" & Cliente & ";" & Data2 & ";" & DeviceSerial & ";" & VarCounterMono & ";" & TonerSerial & ";" & TonerPNExt & ";" & TonerPN & ";" & Cor & ";" & TonerPercent & ";" & TonerLevel)
                ' The detail line is added before saving. If SaveSupplyLevel throws, the line
                ' stays in _detailLines, but the failure is logged as if it were a read error.
                SaveSupplyLevel(Revenda, Cliente, Data2, Modelo, ModeloFiltrado, DeviceSerial_, Cor, TonerLevel, TonerSerial, VarCounterMono, TonerPNExt, TonerPercent)

            Catch ex As Exception
                ' If a group fails before its own assignments, TonerSerial and TonerLevel still
                ' hold the values from the previous group (or empty for this first group). This
                ' line can therefore show an earlier supply's data.
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & "@" & DeviceSerial_, ResourceStrings.GetString(82438937) & TonerSerial & " - " & TonerLevel)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & "@" & DeviceSerial_, ResourceStrings.GetString(82439418) & Modelo & " - " & DeviceSerial_)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & "@" & DeviceSerial_, ex.Message)
            End Try

            Try
                ' The second group reads offsets 5–9 and pairs them with the color counter. Its
                ' parsing is identical to the first group's.
                TonerSerial = respData.Pdu.VbList(5).Value.ToString
                TonerPN = HexToString(respData.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

                If TonerPN.Equals(String.Empty) Or TonerPN.Equals("sn+") Then
                    TonerPN = String.Empty
                End If

                TonerPNExt = HexToString(respData.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

                Cor = _dh.Toner
                TonerLevel = _dh.Color_Cyan
                ' The divisor sits at index 8 and the dividend at index 9, matching offsets 3 and
                ' 4 of this group.
                TonerPercent = CInt(respData.Pdu.VbList(9).Value.ToString) / CInt(respData.Pdu.VbList(8).Value.ToString) * 100
                _detailLines.Add(Revenda & ";" & Cliente & ";" & Data2 & ";" & DeviceSerial & ";" & VarCounterColor & ";" & TonerSerial & ";" & TonerPNExt & ";" & TonerPN & ";" & Cor & ";" & TonerPercent & ";" & TonerLevel)
                SaveSupplyLevel(Revenda, Cliente, Data2, Modelo, ModeloFiltrado, DeviceSerial_, Cor, TonerLevel, TonerSerial, VarCounterColor, TonerPNExt, TonerPercent)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & "@" & DeviceSerial_, ResourceStrings.GetString(82438937) & TonerSerial & " - " & TonerLevel)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & "@" & DeviceSerial_, ResourceStrings.GetString(82439418) & Modelo & " - " & DeviceSerial_)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & "@" & DeviceSerial_, ex.Message)
            End Try

            Try
                ' The third group reads offsets 10–14 with the color counter and parses them the
                ' same way.
                TonerSerial = respData.Pdu.VbList(10).Value.ToString
                TonerPN = HexToString(respData.Pdu.VbList(11).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

                If TonerPN.Equals(String.Empty) Or TonerPN.Equals("sn+") Then
                    TonerPN = String.Empty
                End If

                TonerPNExt = HexToString(respData.Pdu.VbList(12).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

                Cor = _dh.Toner
                TonerLevel = _dh.Color_Magenta
                ' The divisor is index 13 and the dividend index 14. A zero divisor fails only
                ' this group.
                TonerPercent = CInt(respData.Pdu.VbList(14).Value.ToString) / CInt(respData.Pdu.VbList(13).Value.ToString) * 100
                _detailLines.Add(Revenda & ";" & Cliente & ";" & Data2 & ";" & DeviceSerial & ";" & VarCounterColor & ";" & TonerSerial & ";" & TonerPNExt & ";" & TonerPN & ";" & Cor & ";" & TonerPercent & ";" & TonerLevel)
                SaveSupplyLevel(Revenda, Cliente, Data2, Modelo, ModeloFiltrado, DeviceSerial_, Cor, TonerLevel, TonerSerial, VarCounterColor, TonerPNExt, TonerPercent)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & "@" & DeviceSerial_, ResourceStrings.GetString(82438937) & TonerSerial & " - " & TonerLevel)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & "@" & DeviceSerial_, ResourceStrings.GetString(82439418) & Modelo & " - " & DeviceSerial_)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & "@" & DeviceSerial_, ex.Message)
            End Try

            Try
                ' The fourth and last group reads offsets 15–19 with the color counter.
                TonerSerial = respData.Pdu.VbList(15).Value.ToString
                TonerPN = HexToString(respData.Pdu.VbList(16).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

                If TonerPN.Equals(String.Empty) Or TonerPN.Equals("sn+") Then
                    TonerPN = String.Empty
                End If

                TonerPNExt = HexToString(respData.Pdu.VbList(17).Value.ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

                Cor = _dh.Toner
                TonerLevel = _dh.Color_Yellow
                ' The divisor is index 18 and the dividend index 19, the final two entries of the
                ' request list.
                TonerPercent = CInt(respData.Pdu.VbList(19).Value.ToString) / CInt(respData.Pdu.VbList(18).Value.ToString) * 100
                _detailLines.Add(Revenda & ";" & Cliente & ";" & Data2 & ";" & DeviceSerial & ";" & VarCounterColor & ";" & TonerSerial & ";" & TonerPNExt & ";" & TonerPN & ";" & Cor & ";" & TonerPercent & ";" & TonerLevel)
                SaveSupplyLevel(Revenda, Cliente, Data2, Modelo, ModeloFiltrado, DeviceSerial_, Cor, TonerLevel, TonerSerial, VarCounterColor, TonerPNExt, TonerPercent)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & "@" & DeviceSerial_, ResourceStrings.GetString(82438937) & TonerSerial & " - " & TonerLevel)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & "@" & DeviceSerial_, ResourceStrings.GetString(82439418) & Modelo & " - " & DeviceSerial_)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & "@" & DeviceSerial_, ex.Message)
            End Try

        Catch ex As Exception
            ' Reached when anything before the per-supply blocks throws, such as the Request call.
            ' In that case nothing is added to _detailLines and SaveSupplyLevel is not called for
            ' any supply.
            _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & "@" & DeviceSerial_, "ERROR")
            _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & "@" & DeviceSerial_, ResourceStrings.GetString(82439418) & Modelo & " - " & DeviceSerial_)
            _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & "@" & DeviceSerial_, ex.Message)
        End Try

    End Sub


End Class
