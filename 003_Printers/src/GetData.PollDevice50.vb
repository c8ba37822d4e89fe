' Reads identity values and page counters from a printer over SNMP, turns each counter into a line
' in the shared _reportLines list, and passes the results to the class's status, XML, inventory,
' alert and event routines. PollDevice50 sends one Get with fourteen variable bindings and reads
' the answers by position. CollectDeviceData7 issues one query per value through QueryValueText
' and QueryValueInt, and many of those queries reuse the same OID resource strings. Both clear
' _reportLines first, stamp every line with a single CurrentTime, and give Serial and the total
' counter to _deviceEvents.GetDeviceAlerts.
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Polls all values in a single SNMP Get and reads them back by position, so the order of the
    ''' VbList.Add calls below decides which index each later read uses. An SnmpException is logged
    ''' to _errorLog and skips alerts and events, while any other exception, such as CInt on
    ''' non-numeric text, leaves the method.
    ''' </summary>
    Private Sub PollDevice50(ByVal Ip As String, ByVal Comunidade As String, ByVal Versao As String, ByVal Verbose As Boolean)
        Try
            Dim Pkt As Object
            Dim Pdu As Pdu
            Dim Serial As String
            Dim CurrentTime As String
            Dim ResponseTime As String
            Dim TimeStamp As String
            Dim TotalCounter_Pos As Integer
            Dim TotalDigitalized As Integer
            Dim TotalScanned As Integer
            Dim t1 As String

            Dim Parm As New AgentParameters(New OctetString(Comunidade))

            Dim PortName As String = ResourceStrings.GetString(82439336)
            Dim Porcentagem As String = ResourceStrings.GetString(82437233)

            ' Taken once so every report line and the inventory record from this poll share the
            ' same timestamp text; the error log lines use the same format string.
            CurrentTime = Format(Now, ResourceStrings.GetString(82439080))

            ' _reportLines is shared class state, so each poll starts from an empty list and the
            ' previous device's lines are dropped.
            _reportLines.Clear()

            ' Versao is compared upper-cased and trimmed, so case and surrounding spaces do not
            ' matter; if none of the three cases match, Parm.Version stays as the AgentParameters
            ' constructor set it.
            Select Case Versao.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    Parm.Version = SnmpVersion.Ver1
                    Pkt = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    Parm.Version = SnmpVersion.Ver2
                    Pkt = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    Parm.Version = SnmpVersion.Ver3
                    Pkt = New SnmpV3Packet
            End Select

            Dim Address As New IpAddress(Ip)
            ' Port 161 is the standard SNMP agent port; the other arguments are a 2000 ms timeout
            ' and one retry, in the order the SnmpSharpNet UdpTarget constructor takes them.
            Dim Target As New UdpTarget(Address, 161, 2000, 1)

            ' The response carries its bindings in request order, so the first OID added is index
            ' 0, the next is index 1, and so on up to index 13 for the last.
            Pdu = New Pdu(PduType.Get)
            Pdu.VbList.Add(ResourceStrings.GetString(82386066))
            Pdu.VbList.Add(ResourceStrings.GetString(82390088))
            Pdu.VbList.Add(ResourceStrings.GetString(82399042))
            Pdu.VbList.Add(ResourceStrings.GetString(82439233))
            Pdu.VbList.Add(ResourceStrings.GetString(82439209))
            Pdu.VbList.Add(ResourceStrings.GetString(82436187))
            Pdu.VbList.Add(ResourceStrings.GetString(82436163))
            Pdu.VbList.Add(ResourceStrings.GetString(82436139))
            Pdu.VbList.Add(ResourceStrings.GetString(82439498))
            Pdu.VbList.Add(ResourceStrings.GetString(82397360))
            Pdu.VbList.Add(ResourceStrings.GetString(82397317))
            Pdu.VbList.Add(ResourceStrings.GetString(82397270))
            Pdu.VbList.Add(ResourceStrings.GetString(82397211))
            Pdu.VbList.Add(ResourceStrings.GetString(82397679))

            ' Close runs in Finally so the UDP socket is released even when Request times out;
            ' that SnmpException then reaches the outer handler.
            Try
                Pkt = Target.Request(Pdu, Parm)
            Finally
                Target.Close()
            End Try

            ResponseTime = String.Empty

            ' Each read walks three members of the response by name and passes the binding index
            ' to the middle one. Here index 7, the eighth OID added, is mapped through five pairs
            ' of resource strings to ResponseTime, which stays empty when no case matches.
            Select Case CallByName(CallByName(CallByName(Pkt, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString
                Case ResourceStrings.GetString(82437027)
                    ResponseTime = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    ResponseTime = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    ResponseTime = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    ResponseTime = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    ResponseTime = ResourceStrings.GetString(82436943)
            End Select

            ' Indices 0 to 6 are kept as text: 0 is TimeStamp, 1 the device's own Serial, 2
            ' NumOfColors, and 3 to 6 the four maintenance values, in the order their OIDs were
            ' added.
            TimeStamp = CallByName(CallByName(CallByName(Pkt, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Serial = CallByName(CallByName(CallByName(Pkt, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim NumOfColors As String = CallByName(CallByName(CallByName(Pkt, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Dim Maintenance1 As String = CallByName(CallByName(CallByName(Pkt, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim Maintenance2 As String = CallByName(CallByName(CallByName(Pkt, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim Maintenance3 As String = CallByName(CallByName(CallByName(Pkt, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim Maintenance4 As String = CallByName(CallByName(CallByName(Pkt, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' Indices 8 to 13 are counters converted with CInt, so each must be numeric text
            ' within Integer range or the conversion throws.
            TotalCounter_Pos = CInt(CallByName(CallByName(CallByName(Pkt, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim Letter_Lega_Pos As Integer = CInt(CallByName(CallByName(CallByName(Pkt, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim A4Copies_Pos As Integer = CInt(CallByName(CallByName(CallByName(Pkt, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim CupTotalCounter_Pos As Integer = CInt(CallByName(CallByName(CallByName(Pkt, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            TotalDigitalized = CInt(CallByName(CallByName(CallByName(Pkt, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            TotalScanned = CInt(CallByName(CallByName(CallByName(Pkt, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            t1 = ResourceStrings.GetString(82391832)

            ' Each line joins _deviceName, _deviceSerial, CurrentTime and the polled Serial with
            ' the same separator, then appends a per-counter label and the value.
            _reportLines.Add((_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + CurrentTime + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82436922) + CStr(TotalCounter_Pos)))
            _reportLines.Add((_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + CurrentTime + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82437538) + CStr(Letter_Lega_Pos)))
            _reportLines.Add((_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + CurrentTime + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82437526) + CStr(A4Copies_Pos)))
            _reportLines.Add((_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + CurrentTime + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82437499) + CStr(CupTotalCounter_Pos)))
            _reportLines.Add((_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + CurrentTime + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82399002) + CStr(TotalDigitalized)))
            _reportLines.Add((_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + CurrentTime + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82398626) + CStr(TotalScanned)))
            ' The combined line adds the last two counters, so TotalScanned 120 and
            ' TotalDigitalized 30 give 150. CollectDeviceData7 writes the same label with the same
            ' two OIDs summed.
            _reportLines.Add((_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + CurrentTime + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82437485) + CStr(TotalScanned + TotalDigitalized)))

            QueryPrinterStatus(Ip, Comunidade, Versao)

            '** Estrutura de Servico de Comunicacao
            Try
                ' A failure writing the XML or recording the sample is logged here and polling
                ' continues, so alerts and events are still collected. If WriteXMLData throws,
                ' SaveInventoryReport is skipped.
                WriteXMLData(Ip, Comunidade, Versao, t1, TimeStamp, Serial, CurrentTime)

                ' Arguments are not in read order: Maintenance2 comes before ResponseTime, and
                ' Maintenance4 before Maintenance3 and Maintenance1. The maintenance texts are
                ' passed as read, commas included.
                SaveInventoryReport(_deviceName, _deviceSerial, CurrentTime, t1, TimeStamp, Serial, NumOfColors, Maintenance2, ResponseTime, Maintenance4, Maintenance3, Ip, Maintenance1, PortName, Porcentagem)

            Catch ex As Exception
                ' Each error block is framed by the same resource line before and after, and its
                ' inner lines are prefixed with the current time in the CurrentTime format.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alertas comes from this class's own GetDeviceAlerts, while Eventos comes from
            ' _deviceEvents, which also receives the polled Serial and TotalCounter_Pos.
            Alertas = Me.GetDeviceAlerts(Ip, Comunidade, Versao)

            Eventos = _deviceEvents.GetDeviceAlerts(Ip, Comunidade, Versao, Serial, _deviceName, _deviceSerial, TotalCounter_Pos)

        Catch ex2 As SnmpException
            ' Reached on a request timeout or another SnmpException. The Ip is logged along with
            ' the message so the failing device can be identified.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82395235))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + Ip)
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex2.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try
    End Sub

    ''' <summary>
    ''' Collects the same kind of data as PollDevice50, but each value costs its own query.
    ''' WriteXMLData has no inner handler here, so its non-SNMP exceptions propagate.
    ''' </summary>
    Private Sub CollectDeviceData7(ByVal Ip As String, ByVal Comunidade As String, ByVal Versao As String, ByVal Verbose As Boolean)

        Try
            Me._logger.TraceLog(ResourceStrings.GetString(82420732), ResourceStrings.GetString(82379739))

            ' Set before any query, so DeviceHomolog holds this value even if a later query fails.
            DeviceHomolog = ResourceStrings.GetString(82437252)

            ' A failure partway through leaves _reportLines holding only the lines added before
            ' it.
            _reportLines.Clear()
            _detailLines.Clear()

            Me._logger.TraceLog(ResourceStrings.GetString(82420732), ResourceStrings.GetString(82379712))

            Dim Serial As String
            Dim CurrentTime As String
            Dim ValorOID As String

            Dim t1 As String = ResourceStrings.GetString(82391832)

            ' TimeStamp and Serial use the OIDs at indices 0 and 1 of PollDevice50's request, and
            ' NumOfColors below uses index 2.
            Dim TimeStamp As String = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82386066))
            Serial = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82390088))

            Dim TotalCounter As Integer

            Dim Maintenance1 As String = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82439233))
            ' Maintenance2 uses a different OID from PollDevice50's index 4, while Maintenance1
            ' matches its index 3.
            Dim Maintenance2 As String = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82442456))
            ' Maintenance4 and Maintenance3 use the OIDs of PollDevice50's indices 6 and 5, but
            ' here a resource string is stripped from the text and the remainder is decoded with
            ' HexToString.
            Dim Maintenance4 As String = HexToString(QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Maintenance3 As String = HexToString(QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim NumOfColors As String = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82399042))

            CurrentTime = Format(Now, ResourceStrings.GetString(82439080))

            Dim PortName As String = ResourceStrings.GetString(82439336)
            ' Porcentagem uses a different resource string from PollDevice50, while PortName is
            ' the same.
            Dim Porcentagem As String = ResourceStrings.GetString(82439333)

            Me._logger.TraceLog(ResourceStrings.GetString(82420732), ResourceStrings.GetString(82379703))

            ' TotalCounter, Letter_Lega and A4Copies reuse PollDevice50's indices 8, 9 and 10; the
            ' counter at index 11 is not queried here.
            TotalCounter = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82439498))
            Dim A4Copies As Integer = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82397317))
            Dim Letter_Lega As Integer = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82397360))
            ' Two separate queries on the OIDs of PollDevice50's indices 12 and 13 are summed, so
            ' 30 and 120 give 150.
            Dim Total_Digitaliza As Integer = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82397211)) + QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82397679))

            Me._logger.TraceLog(ResourceStrings.GetString(82420732), ResourceStrings.GetString(82379679))

            ValorOID = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82442432))

            ' Only four lines are built here, in the order total, A4Copies, Letter_Lega, then the
            ' combined sum.
            _reportLines.Add((_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + CurrentTime + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82436922) + CStr(TotalCounter)))
            _reportLines.Add((_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + CurrentTime + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82437526) + CStr(A4Copies)))
            _reportLines.Add((_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + CurrentTime + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82437538) + CStr(Letter_Lega)))
            _reportLines.Add((_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + CurrentTime + ResourceStrings.GetString(82438990) + Serial + ResourceStrings.GetString(82437485) + CStr(Total_Digitaliza)))

            Me._logger.TraceLog(ResourceStrings.GetString(82420732), ResourceStrings.GetString(82379655))

            ' Status, alerts and events run before the XML and inventory writes, so an exception
            ' from those writes cannot prevent them; PollDevice50 runs alerts and events after.
            QueryPrinterStatus(Ip, Comunidade, Versao)

            Alertas = GetDeviceAlerts(Ip, Comunidade, Versao)
            Eventos = _deviceEvents.GetDeviceAlerts(Ip, Comunidade, Versao, Serial, _deviceName, _deviceSerial, TotalCounter)

            '** Estrutura de Servico de Comunicacao

            Call WriteXMLData(Ip, Comunidade, Versao, t1, TimeStamp, Serial, CurrentTime)

            ' Commas in the three maintenance texts become '#' before saving, which PollDevice50
            ' does not do. An empty string stands where PollDevice50 passes ResponseTime.
            Call SaveInventoryReport(_deviceName, _deviceSerial, CurrentTime, t1, TimeStamp, Serial, NumOfColors, Maintenance2, String.Empty, Maintenance4.Replace(","c, "#"c), Maintenance3.Replace(","c, "#"c), Ip, Maintenance1.Replace(","c, "#"c), PortName, Porcentagem)

        Catch ex As SnmpException

            ' Only SnmpException is caught, and it goes to _logger rather than _errorLog; any
            ' other exception reaches the caller.
            Me._logger.TraceLog(ResourceStrings.GetString(82420732), ResourceStrings.GetString(82379631) + ex.Message)
        End Try
    End Sub

End Class
