' Polls one printer with a single SNMP Get of six values, then reads three page and toner counters
' from text the printer returns through Web_Request, and records the results. The SNMP reply is
' read by position through late-bound CallByName; two of its entries are hex-cleaned and decoded
' with HexToString, and one is mapped to a colour type. The counters become three lines in the
' shared _reportLines list, which is cleared at the start so only this printer's lines remain. The
' counters and SNMP values then go to HP_Ink_OfficeJet_MCYK_XML, WriteXMLData and
' SaveInventoryReport, in that order. SNMP failures are only traced, and save failures are written
' to _errorLog.
Imports System.Net

Imports SnmpSharpNet


Partial Public Class GetData


#Region "Php Web"


    ''' <summary>
    ''' Versao is trimmed and upper-cased before it is matched, so the caller's case and padding do
    ''' not matter; Community is used as the SNMP community string for every protocol version.
    ''' </summary>
    Private Sub PollPrinter10(ByVal IP_Imp As String, ByVal Community As String, ByVal Versao As String, ByVal PrevPrinter As Boolean)

        _logger.TraceLog(ResourceStrings.GetString(82326323) & IP_Imp, ResourceStrings.GetString(82358185))

        Try
            Dim result As Object
            Dim requestPdu As Pdu
            Dim decodedValue4, TipoCor, monoDat_Hp, contadores_traducao_tipo As String
            Dim agentParams As AgentParameters
            Dim modelo, defaultText As String
            Dim counterTotal As Integer
            Dim value1, value2, decodedValue5 As String
            Dim PgSizeArr() As String
            Dim counterToner As Integer

            Dim communityString As OctetString = New OctetString(Community)
            agentParams = New AgentParameters(communityString)
            Dim PrivCommunity As String = ResourceStrings.GetString(82443000)
            Dim PublicCommunity As String = ResourceStrings.GetString(82439333)
            ' Each timestamp is taken once, so all three report lines, WriteXMLData and
            ' SaveInventoryReport share the same monoDat_Hp value. The error-log entries below
            ' format a fresh Date.Now instead.
            monoDat_Hp = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim Modelo60 As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' _reportLines is class state shared with other poll methods, so it is emptied before
            ' this printer's lines are added.
            _reportLines.Clear()
            ' If Versao matches none of the three cases, agentParams keeps the library's default
            ' version and result stays Nothing until the request assigns it.
            Select Case Versao.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select

            Dim agentIp As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(IP_Imp)
            ' Targets the standard SNMP agent port 161 with a 2000 ms timeout and one retry.
            Dim target As UdpTarget = New UdpTarget(CType(agentIp, System.Net.IPAddress), 161, 2000, 1)

            ' All six OIDs go in one Get request. SNMP returns the variable bindings in request
            ' order, so positions 0 to 5 below match the order of these Add calls.
            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82368311))
            requestPdu.VbList.Add(ResourceStrings.GetString(82371372))

            Try
                result = target.Request(requestPdu, agentParams)
            Finally
                ' Closing in Finally frees the UDP socket even when Request throws, for example on
                ' a timeout.
                target.Close()
            End Try

            ' Each reply value is reached by chaining three late-bound member reads: a member of
            ' the reply, an indexed member at the binding position (0 here), then a member of that
            ' entry, turned into text with ToString.
            modelo = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            defaultText = ResourceStrings.GetString(82433432)
            value1 = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            value2 = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Positions 4 and 5 have several substrings stripped from their text before
            ' HexToString decodes what remains. decodedValue4 becomes part of every report line
            ' and is passed to all three later calls.
            decodedValue4 = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            decodedValue5 = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            _logger.TraceLog(ResourceStrings.GetString(82326323) & IP_Imp, modelo)
            _logger.TraceLog(ResourceStrings.GetString(82326323) & IP_Imp, defaultText)
            _logger.TraceLog(ResourceStrings.GetString(82326323) & IP_Imp, value1)
            _logger.TraceLog(ResourceStrings.GetString(82326323) & IP_Imp, value2)
            _logger.TraceLog(ResourceStrings.GetString(82326323) & IP_Imp, decodedValue4)
            _logger.TraceLog(ResourceStrings.GetString(82326323) & IP_Imp, decodedValue5)

            TipoCor = String.Empty
            contadores_traducao_tipo = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Position 3 selects one of five TipoCor values. A reply matching none of them leaves
            ' TipoCor empty, and that empty value is what gets logged and saved.
            Select Case contadores_traducao_tipo
                Case ResourceStrings.GetString(82437027)
                    TipoCor = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    TipoCor = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    TipoCor = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    TipoCor = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    TipoCor = ResourceStrings.GetString(82436943)
            End Select

            _logger.TraceLog(ResourceStrings.GetString(82326323) & IP_Imp, TipoCor)

            Dim PgPrintArr(), TnrKArr() As String
            Dim counterPrinted As Integer

            ' Only the second argument of Web_Request depends on _deviceName; the URL is built the
            ' same way for every device.
            If _deviceName.Equals(ResourceStrings.GetString(82405380)) Then
                PgSizeArr = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & IP_Imp & ResourceStrings.GetString(82370850), ResourceStrings.GetString(82314309)), ResourceStrings.GetString(82356832), CallType.Method, ControlChars.Cr), String())
            Else
                PgSizeArr = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & IP_Imp & ResourceStrings.GetString(82370850), ResourceStrings.GetString(82316418)), ResourceStrings.GetString(82356832), CallType.Method, ControlChars.Cr), String())
            End If
            ' Each response is split on carriage returns, and the counters are then read from
            ' fixed positions in the resulting arrays.
            PgPrintArr = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & IP_Imp & ResourceStrings.GetString(82370850), ResourceStrings.GetString(82314744)), ResourceStrings.GetString(82356832), CallType.Method, ControlChars.Cr), String())
            TnrKArr = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & IP_Imp & ResourceStrings.GetString(82370850), ResourceStrings.GetString(82314683)), ResourceStrings.GetString(82356832), CallType.Method, ControlChars.Cr), String())

            ' Dots are turned into commas before CInt, so how the number is read depends on the
            ' current culture's separators. A response with too few lines, or non-numeric text at
            ' the expected position, throws an exception that the SnmpException handler does not
            ' catch.
            counterTotal = CInt(PgSizeArr(1).Trim.Replace("."c, ","c))
            counterPrinted = CInt(PgPrintArr(2).Trim.Replace("."c, ","c))
            counterToner = CInt(TnrKArr(2).Trim.Replace("."c, ","c))

            ' The three lines share the same name, serial, timestamp and decodedValue4 prefix and
            ' differ only in the separator text and the counter they end with.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & monoDat_Hp & ResourceStrings.GetString(82438990) & decodedValue4 & ResourceStrings.GetString(82436922) & counterTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & monoDat_Hp & ResourceStrings.GetString(82438990) & decodedValue4 & ResourceStrings.GetString(82443894) & counterPrinted)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & monoDat_Hp & ResourceStrings.GetString(82438990) & decodedValue4 & ResourceStrings.GetString(82443870) & counterToner)

            ' Receives the Modelo60 timestamp, not monoDat_Hp, along with the total and toner
            ' counters.
            HP_Ink_OfficeJet_MCYK_XML(IP_Imp, Modelo60, modelo, decodedValue4, counterTotal, counterToner)

            ' Only the XML write and the inventory save are guarded here, so a failure in either
            ' is logged and the method still ends normally.
            Try
                WriteXMLData(IP_Imp, Community, Versao, defaultText, modelo, decodedValue4, monoDat_Hp)
                '
                SaveInventoryReport(_deviceName, _deviceSerial, monoDat_Hp, defaultText, modelo, decodedValue4, decodedValue5, value2, TipoCor, _
                String.Empty, String.Empty, IP_Imp, value1, PrivCommunity, PublicCommunity)
            Catch ex As Exception
                ' The error is written as a block: a separator line, two timestamped lines (the
                ' second carrying the exception message), and a closing separator. GravaLogError
                ' is then called after the entries are added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch snmpEx As SnmpException
            ' An SNMP failure, such as a timeout, is traced with the printer address and the
            ' exception message, and nothing is added for that printer after the point of failure.
            _logger.TraceLog(ResourceStrings.GetString(82314347) & IP_Imp, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82314347) & IP_Imp, snmpEx.Message)
        End Try

    End Sub

#End Region

End Class
