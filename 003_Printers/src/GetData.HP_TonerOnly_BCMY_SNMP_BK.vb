' Polls one printer over SNMP for a single toner supply and records how full it is. The three
' public methods send the same five-variable GET request and differ only in the supply index
' appended to the supply OIDs (1, 3 or 6), the colour label and which page counter they record.
' Text values in the reply pass through StripHexPairs and then HexToString, and the level is
' turned into a percentage of capacity. Each result goes to the shared _detailLines list as a
' semicolon-joined row and to SaveSupplyLevel. Failures are logged through _logger and never
' rethrown, so a caller can poll many devices in a row.
Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData

#Region "HP"
#Region "Toner Only"

#Region "CYBK"
#End Region

#Region "BCMY"
    ''' <summary>
    ''' Reads the supply at Printer MIB index 1 (black). MonoCounter is the counter written to the
    ''' output, and ColorCounter is accepted but not read. LifeCount is declared but never assigned
    ''' or read here.
    ''' </summary>
    Public Sub HP_TonerOnly_BCMY_SNMP_BK(ByVal Endereco As String, ByVal Comunidade As String, ByVal VerSNMP As String, ByVal Revenda As String, ByVal Cliente As String, ByVal Modelo As String, ByVal DeviceSerial As String, ByVal MonoCounter As Integer, ByVal ColorCounter As Integer)
        ' Declared as Object, so every member access on Response below is late-bound and resolved
        ' at run time, not checked at compile time.
        Dim Response As Object
        Dim pdu As Pdu
        Dim SN As String = String.Empty
        Dim Equipamento As String
        Dim param As AgentParameters
        Dim CurrentToner As String = String.Empty
        Dim Cor As String = String.Empty
        Dim Toner As String = String.Empty
        Dim TonerPercent As Integer = 0
        Dim LifeCount As String = String.Empty
        ' Passed unchanged to SaveSupplyLevel.
        Dim CounterDiv As String = "G"

        ' The outer handler covers building the target and sending the request, for example an
        ' unparsable address or a request that gets no reply. Such failures are logged as "Not
        ' Supported" and the method returns without adding a row.
        Try
            Dim comm As New OctetString(Comunidade)
            param = New AgentParameters(comm)
            ' Taken once per call, before the request, so the row and the saved level share the
            ' same minute-resolution timestamp.
            Dim Data_Hora As String = Format(Date.Now, "yyyy/MM/dd HH:mm")
            ' Comparison ignores case and surrounding spaces, so " v2 " selects version 2. Any
            ' other text matches no case and leaves the version as AgentParameters set it. The
            ' packet assigned here is replaced by the result of Request below.
            Select Case VerSNMP.ToUpper.Trim
                Case "V1"
                    param.Version = SnmpVersion.Ver1
                    Response = New SnmpV1Packet
                Case "V2"
                    param.Version = SnmpVersion.Ver2
                    Response = New SnmpV2Packet
                Case "V3"
                    param.Version = SnmpVersion.Ver3
                    Response = New SnmpV3Packet
            End Select
            Dim peer As New IpAddress(Endereco)
            ' SnmpSharpNet target on the standard SNMP port 161, with a 2000 ms timeout and 1
            ' retry.
            Dim target As New UdpTarget(peer, 161, 2000, 1)

            pdu = New Pdu(PduType.Get)
            ' MIB-II sysName. Its value becomes SN.
            pdu.VbList.Add("1.3.6.1.2.1.1.5.0")
            ' Printer MIB general printer name, decoded into Equipamento.
            pdu.VbList.Add("1.3.6.1.2.1.43.5.1.1.16.1")
            ' Supply description (prtMarkerSuppliesDescription) for device 1, supply 1. It is
            ' decoded into CurrentToner.
            pdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.6.1.1")
            ' Maximum capacity (prtMarkerSuppliesMaxCapacity). It is read below as VbList(3), the
            ' divisor of the percentage.
            pdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.1")
            ' Current level (prtMarkerSuppliesLevel). It is read below as VbList(4), the dividend.
            pdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.8.1.1")

            Try
                Response = target.Request(pdu, param)
            Finally
                ' Closing in Finally releases the target's socket even when Request throws. The
                ' exception still reaches the outer handler.
                target.Close()
            End Try

            Try

                ' Reply values are read by position, so they must stay in the order the OIDs were
                ' added to VbList.
                SN = Response.Pdu.VbList(0).Value.ToString
                ' Spaces are removed so the hex dump reads as continuous digit pairs before the
                ' listed pairs are stripped.
                Equipamento = HexToString(StripHexPairs(Response.Pdu.VbList(1).Value.ToString.Replace(" ", String.Empty), "13", "19", "05", "11"))

                ' If the decoded name equals either of these two OID strings, it is blanked, so
                ' the row carries an empty model field instead.
                If Equipamento.Equals("1.3.6.1.4.1.366.1.11") = True Or Equipamento.Equals("1.3.6.1.4.1.641.1.5") = True Then
                    Equipamento = String.Empty
                End If

                CurrentToner = HexToString(StripHexPairs(Response.Pdu.VbList(2).Value.ToString.Replace(" ", String.Empty), "13", "19", "05", "11"))
                Toner = _dh.Toner
                Cor = _dh.Color_Black
                ' VB "/" divides as Double, and CInt then rounds to the nearest integer. For
                ' example, level 1500 and capacity 3000 give 0.5 × 100 = 50. A capacity of 0
                ' yields an infinite or undefined Double, which CInt rejects with an exception
                ' that the handler below logs. Level -3 with capacity 3000 gives -0.1, which
                ' rounds to 0.
                TonerPercent = CInt(CInt(Response.Pdu.VbList(4).Value.ToString) / CInt(Response.Pdu.VbList(3).Value.ToString) * 100)

                ' Eleven fields in a fixed order: reseller, client, time, device serial, counter,
                ' SN, supply description, model, toner label, percent, colour. Readers of
                ' _detailLines depend on this order.
                _detailLines.Add(Revenda & ";" & Cliente & ";" & Data_Hora & ";" & DeviceSerial & ";" & MonoCounter & ";" & SN & ";" & CurrentToner & ";" & Equipamento & ";" & Toner & ";" & TonerPercent & ";" & Cor)

                SaveSupplyLevel(Revenda, Cliente, Data_Hora, Modelo, CounterDiv, DeviceSerial, Toner, Cor, SN, MonoCounter, CurrentToner, TonerPercent)

            Catch ex As Exception
                ' SN and Cor hold whatever was read before the failure. They are still empty if
                ' the first reply value could not be read.
                _logger.TraceLog("[" & Modelo & "] " & DeviceSerial, "Série [" & SN & "]; Cor [" & Cor)
                _logger.TraceLog("[" & Modelo & "] " & DeviceSerial, "Modelo [" & Modelo & "]; Serial [" & DeviceSerial)
                _logger.TraceLog("[" & Modelo & "] " & DeviceSerial, ex.Message)
            End Try


        Catch ex As Exception
            ' Reached for any failure before the reply is parsed, not only for devices lacking
            ' these OIDs.
            _logger.TraceLog("[" & Modelo & "] " & DeviceSerial, "Not Supported")
            _logger.TraceLog("[" & Modelo & "] " & DeviceSerial, "Modelo [" & Modelo & "]; Serial [" & DeviceSerial)
            _logger.TraceLog("[" & Modelo & "] " & DeviceSerial, ex.Message)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Same as the black variant except for index 3 on the supply OIDs, the cyan
    ''' colour, and ColorCounter in place of MonoCounter.
    ''' </summary>
    Public Sub HP_TonerOnly_BCMY_SNMP_CY(ByVal Endereco As String, ByVal Comunidade As String, ByVal VerSNMP As String, ByVal Revenda As String, ByVal Cliente As String, ByVal Modelo As String, ByVal DeviceSerial As String, ByVal MonoCounter As Integer, ByVal ColorCounter As Integer)
        Dim Response As Object
        Dim pdu As Pdu
        Dim SN As String = String.Empty
        Dim Equipamento As String
        Dim param As AgentParameters
        Dim CurrentToner As String = String.Empty
        Dim Cor As String = String.Empty
        Dim Toner As String = String.Empty
        Dim TonerPercent As Integer = 0
        Dim LifeCount As String = String.Empty
        Dim CounterDiv As String = "G"

        Try
            Dim comm As New OctetString(Comunidade)
            param = New AgentParameters(comm)
            Dim Data_Hora As String = Format(Date.Now, "yyyy/MM/dd HH:mm")
            Select Case VerSNMP.ToUpper.Trim
                Case "V1"
                    param.Version = SnmpVersion.Ver1
                    Response = New SnmpV1Packet
                Case "V2"
                    param.Version = SnmpVersion.Ver2
                    Response = New SnmpV2Packet
                Case "V3"
                    param.Version = SnmpVersion.Ver3
                    Response = New SnmpV3Packet
            End Select
            Dim peer As New IpAddress(Endereco)
            Dim target As New UdpTarget(peer, 161, 2000, 1)

            pdu = New Pdu(PduType.Get)
            pdu.VbList.Add("1.3.6.1.2.1.1.5.0")
            pdu.VbList.Add("1.3.6.1.2.1.43.5.1.1.16.1")
            ' Supply index 3 instead of 1. The description, capacity and level OIDs must all carry
            ' the same index, or the percentage would mix two supplies.
            pdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.6.1.3")
            pdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.3")
            pdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.8.1.3")

            Try
                Response = target.Request(pdu, param)
            Finally
                target.Close()
            End Try

            Try

                SN = Response.Pdu.VbList(0).Value.ToString
                Equipamento = HexToString(StripHexPairs(Response.Pdu.VbList(1).Value.ToString.Replace(" ", String.Empty), "13", "19", "05", "11"))

                If Equipamento.Equals("1.3.6.1.4.1.366.1.11") = True Or Equipamento.Equals("1.3.6.1.4.1.641.1.5") = True Then
                    Equipamento = String.Empty
                End If

                CurrentToner = HexToString(StripHexPairs(Response.Pdu.VbList(2).Value.ToString.Replace(" ", String.Empty), "13", "19", "05", "11"))
                Toner = _dh.Toner
                Cor = _dh.Color_Cyan
                ' Same arithmetic as the black supply, here over the capacity and level of supply
                ' 3.
                TonerPercent = CInt(CInt(Response.Pdu.VbList(4).Value.ToString) / CInt(Response.Pdu.VbList(3).Value.ToString) * 100)

                ' ColorCounter replaces MonoCounter in the row, and the same value goes to
                ' SaveSupplyLevel below.
                _detailLines.Add(Revenda & ";" & Cliente & ";" & Data_Hora & ";" & DeviceSerial & ";" & ColorCounter & ";" & SN & ";" & CurrentToner & ";" & Equipamento & ";" & Toner & ";" & TonerPercent & ";" & Cor)

                SaveSupplyLevel(Revenda, Cliente, Data_Hora, Modelo, CounterDiv, DeviceSerial, Toner, Cor, SN, ColorCounter, CurrentToner, TonerPercent)

            Catch ex As Exception
                _logger.TraceLog("[" & Modelo & "] " & DeviceSerial, "Série [" & SN & "]; Cor [" & Cor)
                _logger.TraceLog("[" & Modelo & "] " & DeviceSerial, "Modelo [" & Modelo & "]; Serial [" & DeviceSerial)
                _logger.TraceLog("[" & Modelo & "] " & DeviceSerial, ex.Message)
            End Try


        Catch ex As Exception
            _logger.TraceLog("[" & Modelo & "] " & DeviceSerial, "Not Supported")
            _logger.TraceLog("[" & Modelo & "] " & DeviceSerial, "Modelo [" & Modelo & "]; Serial [" & DeviceSerial)
            _logger.TraceLog("[" & Modelo & "] " & DeviceSerial, ex.Message)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Same as the black variant except for index 6 on the supply OIDs, the magenta
    ''' colour, and ColorCounter in place of MonoCounter.
    ''' </summary>
    Public Sub HP_TonerOnly_BCMY_SNMP_MG(ByVal Endereco As String, ByVal Comunidade As String, ByVal VerSNMP As String, ByVal Revenda As String, ByVal Cliente As String, ByVal Modelo As String, ByVal DeviceSerial As String, ByVal MonoCounter As Integer, ByVal ColorCounter As Integer)
        Dim Response As Object
        Dim pdu As Pdu
        Dim SN As String = String.Empty
        Dim Equipamento As String
        Dim param As AgentParameters
        Dim CurrentToner As String = String.Empty
        Dim Cor As String = String.Empty
        Dim Toner As String = String.Empty
        Dim TonerPercent As Integer = 0
        Dim LifeCount As String = String.Empty
        Dim CounterDiv As String = "G"

        Try
            Dim comm As New OctetString(Comunidade)
            param = New AgentParameters(comm)
            Dim Data_Hora As String = Format(Date.Now, "yyyy/MM/dd HH:mm")
            Select Case VerSNMP.ToUpper.Trim
                Case "V1"
                    param.Version = SnmpVersion.Ver1
                    Response = New SnmpV1Packet
                Case "V2"
                    param.Version = SnmpVersion.Ver2
                    Response = New SnmpV2Packet
                Case "V3"
                    param.Version = SnmpVersion.Ver3
                    Response = New SnmpV3Packet
            End Select
            Dim peer As New IpAddress(Endereco)
            Dim target As New UdpTarget(peer, 161, 2000, 1)

            pdu = New Pdu(PduType.Get)
            pdu.VbList.Add("1.3.6.1.2.1.1.5.0")
            pdu.VbList.Add("1.3.6.1.2.1.43.5.1.1.16.1")
            ' Supply index 6 for the description, capacity and level OIDs.
            pdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.6.1.6")
            pdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.6")
            pdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.8.1.6")

            Try
                Response = target.Request(pdu, param)
            Finally
                target.Close()
            End Try

            Try

                SN = Response.Pdu.VbList(0).Value.ToString
                Equipamento = HexToString(StripHexPairs(Response.Pdu.VbList(1).Value.ToString.Replace(" ", String.Empty), "13", "19", "05", "11"))

                If Equipamento.Equals("1.3.6.1.4.1.366.1.11") = True Or Equipamento.Equals("1.3.6.1.4.1.641.1.5") = True Then
                    Equipamento = String.Empty
                End If

                CurrentToner = HexToString(StripHexPairs(Response.Pdu.VbList(2).Value.ToString.Replace(" ", String.Empty), "13", "19", "05", "11"))
                Toner = _dh.Toner
                Cor = _dh.Color_Magenta
                TonerPercent = CInt(CInt(Response.Pdu.VbList(4).Value.ToString) / CInt(Response.Pdu.VbList(3).Value.ToString) * 100)

                ' Same field order as the other variants, with ColorCounter as the counter field.
                _detailLines.Add(Revenda & ";" & Cliente & ";" & Data_Hora & ";" & DeviceSerial & ";" & ColorCounter & ";" & SN & ";" & CurrentToner & ";" & Equipamento & ";" & Toner & ";" & TonerPercent & ";" & Cor)

                SaveSupplyLevel(Revenda, Cliente, Data_Hora, Modelo, CounterDiv, DeviceSerial, Toner, Cor, SN, ColorCounter, CurrentToner, TonerPercent)

            Catch ex As Exception
                _logger.TraceLog("[" & Modelo & "] " & DeviceSerial, "Série [" & SN & "]; Cor [" & Cor)
                _logger.TraceLog("[" & Modelo & "] " & DeviceSerial, "Modelo [" & Modelo & "]; Serial [" & DeviceSerial)
                _logger.TraceLog("[" & Modelo & "] " & DeviceSerial, ex.Message)
            End Try


        Catch ex As Exception
            _logger.TraceLog("[" & Modelo & "] " & DeviceSerial, "Not Supported")
            _logger.TraceLog("[" & Modelo & "] " & DeviceSerial, "Modelo [" & Modelo & "]; Serial [" & DeviceSerial)
            _logger.TraceLog("[" & Modelo & "] " & DeviceSerial, ex.Message)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Removes the given byte pairs from a hex string, read two digits at a time.
    ''' </summary>
    Private Shared Function StripHexPairs(ByVal hex As String, ByVal ParamArray pairs() As String) As String
        ' Rebuilds the string from the kept pairs instead of using String.Replace, which could
        ' match a pattern that straddles two pairs.
        Dim sb As New System.Text.StringBuilder
        ' Stepping by two keeps pair alignment. In "0131" with pair "13" listed, the pairs are
        ' "01" and "31", so nothing is removed even though "13" appears inside.
        For i As Integer = 0 To hex.Length - 1 Step 2
            ' On an odd-length input the last step takes one digit. It is kept, since a single
            ' digit never equals a two-digit pair. For example, "41130" with "13" listed returns
            ' "410".
            Dim pair As String = hex.Substring(i, Math.Min(2, hex.Length - i))
            ' Match is exact and case-sensitive.
            If Array.IndexOf(pairs, pair) < 0 Then sb.Append(pair)
        Next
        Return sb.ToString
    End Function

#End Region

#End Region
#End Region

End Class
