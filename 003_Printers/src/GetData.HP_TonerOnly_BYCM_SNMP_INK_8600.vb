' Polls one printer with a single SNMP GET for twelve OIDs, laid out as four consecutive groups of
' three for black, yellow, cyan and magenta. For each group it adds a tab-separated row to
' _detailLines and calls SaveSupplyLevel, both shared with the rest of the partial class. The
' first value of a group is stored as the page total, and the third divided by the second, times
' 100, is stored as the percent. Each colour is parsed in its own Try, so one bad group does not
' stop the others. An outer Try logs a failed request.
Imports System.Data.OleDb

Partial Public Class GetData

    ''' <summary>
    ''' The black row is stored with MonoCounter and the three colour rows with ColorCounter. Modelo
    ''' and DeviceSerial also label every log line.
    ''' </summary>
    Sub HP_TonerOnly_BYCM_SNMP_INK_8600(ByVal Endereco As String, ByVal Comunidade As String, ByVal VerSNMP As String, ByVal Revenda As String, ByVal Cliente As String, ByVal Modelo As String, ByVal DeviceSerial As String, ByVal MonoCounter As Integer, ByVal ColorCounter As Integer)
        Dim TotalPgsPB As String = String.Empty
        Dim ValueOID As String = String.Empty
        ' Declared as Object, so the response is read late-bound through VbList. The packet
        ' created in the Select Case is replaced by the Request result before any read.
        Dim counterpb As Object
        Dim Result As SnmpSharpNet.Pdu
        Dim RefValueOID As String = String.Empty
        Dim Percent As Integer
        Dim ColorValueOID As String
        Dim OIDType As String
        Dim TonerType As String
        Dim dDate As String

        TonerType = String.Empty
        Percent = 0
        ColorValueOID = String.Empty
        ' This fixed literal is passed to SaveSupplyLevel for every cartridge row this method
        ' stores.
        OIDType = "OID_TYPE"

        Try
            'Declare SNMP parameters
            Dim server As New SnmpSharpNet.OctetString(Comunidade)
            Dim aparam As New SnmpSharpNet.AgentParameters(server)

            'Set SNMP version
            dDate = Format(Date.Now, "yyyy-MM-dd")
            ' Upper-casing and trimming lets an input such as " v2" match "V2". Any other value
            ' matches no case, so aparam keeps its default version.
            Select Case VerSNMP.ToUpper.Trim
                Case "V1"
                    aparam.Version = SnmpSharpNet.SnmpVersion.Ver1
                    counterpb = New SnmpSharpNet.SnmpV1Packet
                Case "V2"
                    aparam.Version = SnmpSharpNet.SnmpVersion.Ver2
                    counterpb = New SnmpSharpNet.SnmpV2Packet
                Case "V3"
                    aparam.Version = SnmpSharpNet.SnmpVersion.Ver3
                    counterpb = New SnmpSharpNet.SnmpV3Packet
            End Select

            'Construct target            
            Dim Target As New SnmpSharpNet.UdpTarget(CType(New SnmpSharpNet.IpAddress(Endereco), System.Net.IPAddress), 161, 2000, 1)

            ' Result holds the outgoing request only. The reply is read from counterpb.
            Result = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
            ' The response is read by position, so this order fixes the indexes used below. Black
            ' uses 0 to 2, yellow 3 to 5, cyan 6 to 8 and magenta 9 to 11. Inserting or reordering
            ' OIDs shifts every group.
            Result.VbList.Add("1.3.6.1.4.1.236.11.5.13.1.20.5.1.1")
            Result.VbList.Add("1.3.6.1.4.1.236.11.5.13.1.20.5.1.1.1")
            Result.VbList.Add("1.3.6.1.4.1.236.11.5.13.1.20.5.1.1.2")
            Result.VbList.Add("1.3.6.1.4.1.236.11.5.13.1.20.5.2.1")
            Result.VbList.Add("1.3.6.1.4.1.236.11.5.13.1.20.5.2.1.1")
            Result.VbList.Add("1.3.6.1.4.1.236.11.5.13.1.20.5.2.1.2")
            Result.VbList.Add("1.3.6.1.4.1.236.11.5.13.1.20.5.3.1")
            Result.VbList.Add("1.3.6.1.4.1.236.11.5.13.1.20.5.3.1.1")
            Result.VbList.Add("1.3.6.1.4.1.236.11.5.13.1.20.5.3.1.2")
            Result.VbList.Add("1.3.6.1.4.1.236.11.5.13.1.20.5.4.1")
            Result.VbList.Add("1.3.6.1.4.1.236.11.5.13.1.20.5.4.1.1")
            Result.VbList.Add("1.3.6.1.4.1.236.11.5.13.1.20.5.4.1.2")


            ' Finally closes the socket even when Request throws. That exception then reaches the
            ' outer Catch, so no row is stored for this printer.
            Try
                counterpb = Target.Request(Result, aparam)
            Finally
                Target.Close()
            End Try

            Try
                TotalPgsPB = counterpb.VbList(0).Value.ToString()
                ValueOID = String.Empty
                RefValueOID = String.Empty
                TonerType = _dh.Ink_Cartridge
                ColorValueOID = _dh.Color_Black
                ' The "/" operator yields a Double, and CInt rounds it. For example, 125 / 500 ×
                ' 100 = 25. A zero or non-numeric value makes CInt throw, and only this colour's
                ' row is skipped.
                Percent = CInt(CInt(counterpb.VbList(2).Value.ToString) / CInt(counterpb.VbList(1).Value.ToString) * 100)

                ' RefValueOID and ValueOID were just cleared, so their two columns are always
                ' empty in these rows.
                _detailLines.Add(Revenda + Chr(9) + Cliente + Chr(9) + dDate + Chr(9) + DeviceSerial + Chr(9) + MonoCounter.ToString + Chr(9) + TotalPgsPB + Chr(9) + RefValueOID + Chr(9) + ValueOID + Chr(9) + TonerType + Chr(9) + CStr(Percent) + Chr(9) + ColorValueOID)
                SaveSupplyLevel(Revenda, Cliente, dDate, Modelo, OIDType, DeviceSerial, TonerType, ColorValueOID, TotalPgsPB, MonoCounter, RefValueOID, Percent)
            Catch ex As Exception
                ' These messages show whatever TotalPgsPB and ColorValueOID held when the
                ' exception was thrown. If the group's first read fails, that is the previous
                ' group's value.
                _logger.TraceLog("Equipamento: " & Modelo & "/" & DeviceSerial, "Leitura OID Retorno: " & TotalPgsPB & "   ValueOID: " & ColorValueOID)
                _logger.TraceLog("Equipamento: " & Modelo & "/" & DeviceSerial, "SNMP Nao Retornado: " & Modelo & "   ValueOID: " & DeviceSerial)
                _logger.TraceLog("Equipamento: " & Modelo & "/" & DeviceSerial, ex.Message)
            End Try

            Try
                TotalPgsPB = counterpb.VbList(3).Value.ToString()
                ValueOID = String.Empty
                RefValueOID = String.Empty
                TonerType = _dh.Ink_Cartridge
                ColorValueOID = _dh.Color_Yellow
                Percent = CInt(CInt(counterpb.VbList(5).Value.ToString) / CInt(counterpb.VbList(4).Value.ToString) * 100)

                ' Yellow row, with the colour counter instead of the mono one.
                _detailLines.Add(Revenda + Chr(9) + Cliente + Chr(9) + dDate + Chr(9) + DeviceSerial + Chr(9) + ColorCounter.ToString + Chr(9) + TotalPgsPB + Chr(9) + RefValueOID + Chr(9) + ValueOID + Chr(9) + TonerType + Chr(9) + CStr(Percent) + Chr(9) + ColorValueOID)
                SaveSupplyLevel(Revenda, Cliente, dDate, Modelo, OIDType, DeviceSerial, TonerType, ColorValueOID, TotalPgsPB, ColorCounter, RefValueOID, Percent)
            Catch ex As Exception
                _logger.TraceLog("Equipamento: " & Modelo & "/" & DeviceSerial, "Leitura OID Retorno: " & TotalPgsPB & "   ValueOID: " & ColorValueOID)
                _logger.TraceLog("Equipamento: " & Modelo & "/" & DeviceSerial, "SNMP Nao Retornado: " & Modelo & "   ValueOID: " & DeviceSerial)
                _logger.TraceLog("Equipamento: " & Modelo & "/" & DeviceSerial, ex.Message)
            End Try

            Try
                TotalPgsPB = counterpb.VbList(6).Value.ToString()
                ValueOID = String.Empty
                RefValueOID = String.Empty
                TonerType = _dh.Ink_Cartridge
                ColorValueOID = _dh.Color_Cyan
                Percent = CInt(CInt(counterpb.VbList(8).Value.ToString) / CInt(counterpb.VbList(7).Value.ToString) * 100)

                ' Cyan row, built the same way from indexes 6 to 8.
                _detailLines.Add(Revenda + Chr(9) + Cliente + Chr(9) + dDate + Chr(9) + DeviceSerial + Chr(9) + ColorCounter.ToString + Chr(9) + TotalPgsPB + Chr(9) + RefValueOID + Chr(9) + ValueOID + Chr(9) + TonerType + Chr(9) + CStr(Percent) + Chr(9) + ColorValueOID)
                SaveSupplyLevel(Revenda, Cliente, dDate, Modelo, OIDType, DeviceSerial, TonerType, ColorValueOID, TotalPgsPB, ColorCounter, RefValueOID, Percent)
            Catch ex As Exception
                _logger.TraceLog("Equipamento: " & Modelo & "/" & DeviceSerial, "Leitura OID Retorno: " & TotalPgsPB & "   ValueOID: " & ColorValueOID)
                _logger.TraceLog("Equipamento: " & Modelo & "/" & DeviceSerial, "SNMP Nao Retornado: " & Modelo & "   ValueOID: " & DeviceSerial)
                _logger.TraceLog("Equipamento: " & Modelo & "/" & DeviceSerial, ex.Message)
            End Try

            Try
                TotalPgsPB = counterpb.VbList(9).Value.ToString()
                ValueOID = String.Empty
                RefValueOID = String.Empty
                TonerType = _dh.Ink_Cartridge
                ColorValueOID = _dh.Color_Magenta
                Percent = CInt(CInt(counterpb.VbList(11).Value.ToString) / CInt(counterpb.VbList(10).Value.ToString) * 100)

                ' Magenta row, from the last three response entries.
                _detailLines.Add(Revenda + Chr(9) + Cliente + Chr(9) + dDate + Chr(9) + DeviceSerial + Chr(9) + ColorCounter.ToString + Chr(9) + TotalPgsPB + Chr(9) + RefValueOID + Chr(9) + ValueOID + Chr(9) + TonerType + Chr(9) + CStr(Percent) + Chr(9) + ColorValueOID)
                SaveSupplyLevel(Revenda, Cliente, dDate, Modelo, OIDType, DeviceSerial, TonerType, ColorValueOID, TotalPgsPB, ColorCounter, RefValueOID, Percent)
            Catch ex As Exception
                _logger.TraceLog("Equipamento: " & Modelo & "/" & DeviceSerial, "Leitura OID Retorno: " & TotalPgsPB & "   ValueOID: " & ColorValueOID)
                _logger.TraceLog("Equipamento: " & Modelo & "/" & DeviceSerial, "SNMP Nao Retornado: " & Modelo & "   ValueOID: " & DeviceSerial)
                _logger.TraceLog("Equipamento: " & Modelo & "/" & DeviceSerial, ex.Message)
            End Try

        Catch ex As Exception
            ' Reached when the address cannot be parsed, the request times out or fails, or the
            ' socket cannot be opened. No row is written in those cases.
            _logger.TraceLog("Equipamento: " & Modelo & "/" & DeviceSerial, "Erro de Leitura SNMP. Sem resposta do Equipamento")
            _logger.TraceLog("Equipamento: " & Modelo & "/" & DeviceSerial, "SNMP Nao Retornado: " & Modelo & "   ValueOID: " & DeviceSerial)
            _logger.TraceLog("Equipamento: " & Modelo & "/" & DeviceSerial, ex.Message)
        End Try
    End Sub

End Class
