' Walks an SNMP subtree on a printer with GetNext requests, reads a page counter and a consumable
' type for each entry, and appends one formatted line per entry to the shared _reportLines list.
' As it goes, it adds each entry's counter into a copier, monochrome, total or color sum, chosen
' by the type label. After the walk, the total is replaced by a separate single query, and four
' summary lines follow. The function returns that total, or -1 when anything outside the per-entry
' handler throws.
Imports SnmpSharpNet

Partial Public Class GetData

    Function LexmarkGetCounters_826de(ByVal Endereco As String, _
                                ByVal VerSNMP As String, _
                                ByVal Comunidade As String, _
                                ByVal Revenda As String, ByVal ClienteRevenda As String, _
                                ByVal Atualizacao As String, ByVal SerialNumber As String) As Integer


        Dim VarResult As Integer

        Try

            ' The community string becomes the agent parameters, which are shared by every request
            ' in the walk.
            Dim octets As New OctetString(Comunidade)
            Dim parameters As New AgentParameters(octets)
            Dim result As Object

            ' The version text is upper-cased and trimmed before matching, so letter case and
            ' surrounding spaces in the argument do not matter.
            Select Case VerSNMP.ToUpper.Trim

                Case ResourceStrings.GetString(82414588)
                    parameters.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    parameters.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    parameters.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet

            End Select

            ' The target is UDP port 161, with a 2000 ms timeout and 1 retry.
            Dim target As New UdpTarget(New IpAddress(Endereco), 161, 2000, 1)

            Dim pdu As New Pdu(PduType.GetNext)

            Dim mib As String = ResourceStrings.GetString(82562203)

            Dim Copiadora As Integer = 0
            Dim ImpressaoPB As Integer = 0
            Dim ImpressaoTotal As Integer = 0
            Dim ImpressaoColorido As Integer = 0


            ' The loop keeps going while the current OID stays under the root prefix; because
            ' GetNext returns the following OID, the walk ends once the agent steps past the
            ' subtree.
            Do While mib.StartsWith(ResourceStrings.GetString(82562203))

                pdu.VbList.Add(mib)

                result = target.Request(pdu, parameters)

                ' Only entries whose returned OID is still under the root are processed, so the
                ' final response that steps past the subtree adds no line.
                If CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82415270), CallType.Get).ToString.StartsWith(ResourceStrings.GetString(82562203)) Then

                    Dim VarPartsMib() As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82415270), CallType.Get).ToString.Split("."c)
                    ' The last dotted component of the returned OID becomes the row index appended
                    ' to the counter and type OIDs below; for example, a returned OID ending in
                    ' ".3" gives VarId "3".
                    Dim VarId As String = VarPartsMib(VarPartsMib.Count - 1)
                    Dim tpCons As String
                    Dim ContadorTotalPaginasImpressas As Integer
                    Dim TipoConsumivel As Integer

                    ' A failure on one entry is swallowed, so the walk goes on with the next OID
                    ' and that entry adds nothing.
                    Try

                        'TOTAL GERAL DE PAGINAS IMPRESSAS
                        ContadorTotalPaginasImpressas = QueryValueInt(Endereco, Comunidade, VerSNMP, ResourceStrings.GetString(82562173) & VarId)

                        'TIPO CONSUMIVEL
                        TipoConsumivel = QueryValueInt(Endereco, Comunidade, VerSNMP, ResourceStrings.GetString(82562131) & VarId)

                        tpCons = LexmarkCountersGetType(CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString), TipoConsumivel)

                        _reportLines.Add(String.Format(ResourceStrings.GetString(82562074), Revenda, ClienteRevenda, Atualizacao, SerialNumber, tpCons, ContadorTotalPaginasImpressas))

                        ' Each category accepts either of two type labels; a type that matches
                        ' none of them is still reported but is added to no sum.
                        Dim totpb As Boolean = tpCons.Equals(ResourceStrings.GetString(82413762)) Or tpCons.Equals(ResourceStrings.GetString(82413749))

                        If totpb Then : ImpressaoPB += ContadorTotalPaginasImpressas : End If

                        Dim coda As Boolean = tpCons.Equals(ResourceStrings.GetString(82543099)) Or tpCons.Equals(ResourceStrings.GetString(82543085))

                        If coda Then : Copiadora += ContadorTotalPaginasImpressas : End If

                        Dim tottal As Boolean = tpCons.Equals(ResourceStrings.GetString(82413785)) Or tpCons.Equals(ResourceStrings.GetString(82413814))

                        If tottal Then : ImpressaoTotal += ContadorTotalPaginasImpressas : End If

                        Dim totcor As Boolean = tpCons.Equals(ResourceStrings.GetString(82413620)) Or tpCons.Equals(ResourceStrings.GetString(82413636))

                        If totcor Then : ImpressaoColorido += ContadorTotalPaginasImpressas : End If

                    Catch
                    End Try

                End If


                'atualiza a variavel mib
                mib = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82415270), CallType.Get).ToString

                ' Clearing the list keeps each request to a single varbind.
                pdu.VbList.Clear()

            Loop
            target.Close()

            ' The total built up during the walk is overwritten here by one direct query, and that
            ' value is both reported and returned.
            ImpressaoTotal = QueryValueInt(Endereco, Comunidade, VerSNMP, ResourceStrings.GetString(82439184))


            _reportLines.Add(String.Format(ResourceStrings.GetString(82562074), Revenda, ClienteRevenda, Atualizacao, SerialNumber, ResourceStrings.GetString(82413821), ImpressaoTotal))
            _reportLines.Add(String.Format(ResourceStrings.GetString(82562074), Revenda, ClienteRevenda, Atualizacao, SerialNumber, ResourceStrings.GetString(82542654), Copiadora))
            _reportLines.Add(String.Format(ResourceStrings.GetString(82562074), Revenda, ClienteRevenda, Atualizacao, SerialNumber, ResourceStrings.GetString(82413769), ImpressaoPB))
            _reportLines.Add(String.Format(ResourceStrings.GetString(82562074), Revenda, ClienteRevenda, Atualizacao, SerialNumber, ResourceStrings.GetString(82413642), ImpressaoColorido))

            VarResult = ImpressaoTotal

        Catch

            ' Any failure outside the per-entry handler, including target setup or the final
            ' query, yields -1.
            VarResult = -1

        End Try

        Return VarResult

    End Function



End Class
