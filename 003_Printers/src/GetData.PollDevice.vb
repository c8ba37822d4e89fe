' Polls printers over SNMP using the SnmpSharpNet library. PollDevice sends one GET for a single
' scalar OID to UDP port 161. It treats the returned text as a device identifier and passes the
' same host, community and version to one of many collection routines, falling back to
' QueryCounters when nothing matches. ProcessCounters makes one five-OID GET for a supply, derives
' a percentage level, and records it both as a pipe-delimited line in _detailLines and through
' SaveSupplyLevel. Option Strict Off is required because responses are held in an Object and their
' Pdu members are resolved by late binding at run time.
Option Strict Off
Option Explicit On
Imports SnmpSharpNet
Imports System.Net.Sockets
Imports Resources
Imports System.Text

Partial Public Class GetData

    ''' <summary>
    ''' Identifies the device with one GET, then delegates all further collection to the routine
    ''' chosen for it. Only SnmpException is handled here. Any other exception, including one thrown
    ''' by the chosen routine, propagates to the caller.
    ''' </summary>
    Private Sub PollDevice(ByVal host As String, ByVal comunnity As String, ByVal version As String)

        Try
            Dim Server As String
            Dim valueReturned As Object
            Dim Op As OctetString
            Dim PU As AgentParameters

            ' The community string becomes the credential sent with every request built from PU.
            Op = New OctetString(comunnity)
            PU = New AgentParameters(Op)

            ' Matching ignores case and surrounding spaces, so " v2c " selects version 2. If no
            ' case matches, PU.Version is left as constructed and valueReturned stays Nothing
            ' until Request assigns it. The packet object created in each branch is replaced by
            ' the result of Request, so only the version setting carries forward.
            Select Case version.ToUpper.Trim
                Case "V1"
                    PU.Version = SnmpVersion.Ver1
                    valueReturned = New SnmpV1Packet

                Case "V2C"
                    PU.Version = SnmpVersion.Ver2
                    valueReturned = New SnmpV2Packet
                Case "V3"
                    PU.Version = SnmpVersion.Ver3
                    valueReturned = New SnmpV3Packet
            End Select

            Dim SW As IpAddress = New IpAddress(host)
            ' Standard SNMP agent port 161, a 2000 ms timeout and one retry, so an unresponsive
            ' host fails after roughly two attempts.
            Dim Target As UdpTarget = New UdpTarget(SW, 161, 2000, 1)

            ' Pdu class used for all requests
            Dim Pdu As Pdu = New Pdu(PduType.Get)

            ' Make the request
            Pdu.VbList.Add("1.3.6.1.2.1.1.5.0")
            Try
                ' A timeout or protocol failure here raises SnmpException and goes straight to the
                ' outer handler, so no routine is dispatched.
                valueReturned = Target.Request(Pdu, PU)
            Finally
                ' Closing in Finally releases the UDP socket whether or not the request succeeded.
                Target.Close()
            End Try

            ' Reads the first and only variable of the reply as text. This is resolved late
            ' because valueReturned is typed Object.
            Server = valueReturned.Pdu.VbList(0).Value.ToString
            _logger.TraceLog("getNameServer", Server)

            ' Exact, case-sensitive string comparison against resource strings. The first matching
            ' Case wins, and several keys share a handler, such as QueryCounters or
            ' QueryDeviceCounters2.
            Select Case Server
                Case ResourceStrings.GetString(82433672)
                    CollectPrinterStatus3(host, comunnity, version, False)
                Case ResourceStrings.GetString(82433660)
                    QueryDeviceStandard(host, comunnity, version, False)
                Case ResourceStrings.GetString(82433635)
                    QueryDeviceDetailed(host, comunnity, version, False)
                Case ResourceStrings.GetString(82433622)
                    QueryCounters(host, comunnity, version)
                Case ResourceStrings.GetString(82433597)
                    QueryCounters(host, comunnity, version)
                Case ResourceStrings.GetString(82433571)
                    QueryCounters(host, comunnity, version)
                Case ResourceStrings.GetString(82433544)
                    QueryCounters(host, comunnity, version)
                Case ResourceStrings.GetString(82434045)
                    QueryDeviceCounters2(host, comunnity, version)
                Case ResourceStrings.GetString(82434016)
                    QueryDeviceCounters2(host, comunnity, version)
                Case ResourceStrings.GetString(82434007)
                    QueryCounters(host, comunnity, version)
                Case ResourceStrings.GetString(82433981)
                    QueryCounters(host, comunnity, version)
                Case ResourceStrings.GetString(82433955)
                    PollDevice42(host, comunnity, version, False)
                Case ResourceStrings.GetString(82433943)
                    PollDevice43(host, comunnity, version, False)
                Case ResourceStrings.GetString(82433915)
                    PollDevice2(host, comunnity, version)
                Case ResourceStrings.GetString(82433900)
                    QueryDeviceCounters(host, comunnity, version)
                Case ResourceStrings.GetString(82433875)
                    PollDevice44(host, comunnity, version, False)
                Case ResourceStrings.GetString(82433860)
                    QueryCounters(host, comunnity, version)
                Case ResourceStrings.GetString(82433834)
                    QueryCounters(host, comunnity, version)
                Case ResourceStrings.GetString(82433808)
                    QueryCounters(host, comunnity, version)
                Case ResourceStrings.GetString(82433798)
                    PollDevice3(host, comunnity, version)
                Case ResourceStrings.GetString(82438378)
                    CollectSupplyCounters(host, comunnity, version)
                Case ResourceStrings.GetString(82438355)
                    CollectSupplyCountersHex(host, comunnity, version)
                Case ResourceStrings.GetString(82438342)
                    PollDevice45(host, comunnity, version, False)
                Case ResourceStrings.GetString(82438317)
                    QueryCounters(host, comunnity, version)
                Case ResourceStrings.GetString(82438289)
                    PollDevice46(host, comunnity, version, False)
                Case ResourceStrings.GetString(82438277)
                    PollDeviceSafe(host, comunnity, version, False)
                Case ResourceStrings.GetString(82438249)
                    CollectSnmpData2(host, comunnity, version, False)
                Case ResourceStrings.GetString(82438236)
                    CollectSnmpDataLegacy(host, comunnity, version, False)
                Case ResourceStrings.GetString(82438211)
                    PollDevice47(host, comunnity, version, False)
                Case ResourceStrings.GetString(82438198)
                    QueryCounters(host, comunnity, version)
                Case ResourceStrings.GetString(82438166)
                    QueryDeviceWithFile(host, comunnity, version, False)
                Case ResourceStrings.GetString(82438651)
                    ReadPrinterData(host, comunnity, version)
                Case ResourceStrings.GetString(82438636)
                    ReadPrinterDataAlt(host, comunnity, version)
                Case ResourceStrings.GetString(82438609)
                    QueryCounters(host, comunnity, version)
                Case ResourceStrings.GetString(82438599)
                    QueryDeviceSnmp4(host, comunnity, version, False)
                Case ResourceStrings.GetString(82438570)
                    CollectDeviceData(host, comunnity, version)
                Case ResourceStrings.GetString(82438546)
                    CollectPrinterData(host, comunnity, version)
                Case ResourceStrings.GetString(82438534)
                    CollectFullCounters(host, comunnity, version)
                Case ResourceStrings.GetString(82438508)
                    CollectBasicCounters(host, comunnity, version)
                Case ResourceStrings.GetString(82438484)
                    CollectMinimalCounters(host, comunnity, version)
                Case ResourceStrings.GetString(82438458)
                    PollDeviceOverSnmp(host, comunnity, version, False)
                Case ResourceStrings.GetString(82438446)
                    CollectCounters(host, comunnity, version)
                Case ResourceStrings.GetString(82438420)
                    ReadPrinterCounters(host, comunnity, version)
                Case ResourceStrings.GetString(82438904)
                    CollectMonoCounters(host, comunnity, version)
                Case ResourceStrings.GetString(82438880)
                    CollectColorCounters(host, comunnity, version)
                Case ResourceStrings.GetString(82438856)
                    PollDeviceExtended(host, comunnity, version, False)
                Case ResourceStrings.GetString(82438832)
                    PollSnmpDevice(host, comunnity, version)
                Case ResourceStrings.GetString(82438808)
                    PollDeviceCounters(host, comunnity, version)
                Case ResourceStrings.GetString(82438785)
                    CollectDeviceData(host, comunnity, version)
                Case ResourceStrings.GetString(82438774)
                    CollectDeviceData7(host, comunnity, version, False)
                Case ResourceStrings.GetString(82438749)
                    CollectDeviceData2(host, comunnity, version)
                Case ResourceStrings.GetString(82438725)
                    ImportDeviceReport(host, comunnity, version, False)
                Case ResourceStrings.GetString(82438696)
                    CollectDeviceData3(host, comunnity, version)
                Case ResourceStrings.GetString(82438672)
                    QueryDeviceSnmp6(host, comunnity, version, False)
                ' Any identifier not listed, including an empty reply value, is handled by the
                ' generic counter routine.
                Case Else
                    QueryCounters(host, comunnity, version)
            End Select
        Catch ex As SnmpException
            ' The entries are bracketed by marker lines and then flushed by GravaLogError. "HH" is
            ' a 24-hour clock.
            _errorLog.Add("Erro de Comunicação SNMP")
            ' Each line calls DateTime.Now separately, so consecutive entries can carry different
            ' seconds if the clock ticks between them.
            _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss") + " Erro de comunicação Snmp")
            _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss") + " Impressora:" + host)
            _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss") + " Impressora:" + ex.Message)
            _errorLog.Add("Erro de Comunicação SNMP")
            GravaLogError()
        End Try
    End Sub


    ''' <summary>
    ''' Reads one supply's status in a single request, then writes a detail line and a saved supply
    ''' level. Parsing or saving failures are logged and swallowed, so the method returns normally.
    ''' SnmpException is also caught. Other exceptions raised before the inner Try, such as a
    ''' Nothing strtipodoc, propagate.
    ''' </summary>
    Private Sub ProcessCounters(ByVal host As String, ByVal comunnity As String, ByVal version As String, ByVal tipoimp As String _
                        , ByVal contadormp As Integer, ByVal contadormc As Integer, ByVal point As String, ByVal strStatusCount As String _
                        , ByVal stintStatusType As String, ByVal strcontador As String, ByVal strtipodoc As String, ByVal strmachine As String _
                        , ByVal modo As String, ByVal strIPAddress As String, ByVal IDImpressora As String _
                        , ByVal stintStatusUnit As String, ByVal strStatusValue As String)

        Try
            Dim valueReturned As Object
            Dim tempo, status02, strvalue, tipocont As String
            Dim contact1 As Int32
            Dim notestatus As String
            Dim tipo As String
            Dim valortoner As Int32

            Dim Op As OctetString = New OctetString(comunnity)
            Dim PU As AgentParameters = New AgentParameters(Op)

            tipo = tipoimp

            ' Same version mapping as PollDevice. Unmatched text leaves the version unset here
            ' too.
            Select Case version.ToUpper.Trim
                Case "V1"
                    PU.Version = SnmpVersion.Ver1
                    valueReturned = New SnmpV1Packet

                Case "V2C"
                    PU.Version = SnmpVersion.Ver2
                    valueReturned = New SnmpV2Packet
                Case "V3"
                    PU.Version = SnmpVersion.Ver3
                    valueReturned = New SnmpV3Packet
            End Select

            Dim SW As IpAddress = New IpAddress(host)
            Dim Target As UdpTarget = New UdpTarget(SW, 161, 2000, 1)

            ' Pdu class used for all requests
            Dim Pdu As Pdu = New Pdu(PduType.Get)

            ' Make the request
            Pdu.VbList.Add(point)
            ' The order added fixes the reply indices read below: 0 point, 1 strStatusCount, 2
            ' stintStatusType, 3 stintStatusUnit, 4 strStatusValue. Reordering these lines would
            ' misassign every derived field.
            Pdu.VbList.Add(strStatusCount)
            Pdu.VbList.Add(stintStatusType)
            Pdu.VbList.Add(stintStatusUnit)
            Pdu.VbList.Add(strStatusValue)

            Try
                valueReturned = Target.Request(Pdu, PU)
            Finally
                Target.Close()
            End Try

            Dim valcor As Boolean
            ' Or evaluates all three comparisons. A type equal to any of the three _dh colour
            ' values uses the mono counter contadormp. Every other type uses contadormc.
            valcor = strtipodoc.Equals(_dh.Color_Black) Or strtipodoc.Equals(_dh.Color_Black_K2) Or strtipodoc.Equals(_dh.Color_Na)

            If valcor = True Then
                contact1 = contadormp
            Else
                contact1 = contadormc
            End If

            ' Pre-set so the trace log in the inner Catch can print it even when HexToString
            ' fails.
            tempo = String.Empty

            Try
                tempo = HexToString(valueReturned.Pdu.VbList(0).Value.ToString.Trim())
                status02 = valueReturned.Pdu.VbList(4).Value.ToString.Trim
                ' Index 3 has its own guard, so an unreadable value yields an empty note instead
                ' of discarding the whole record. Index 4, read just above, has no such guard.
                Try
                    notestatus = valueReturned.Pdu.VbList(3).Value.ToString.Trim
                Catch
                    notestatus = String.Empty
                End Try

                strvalue = strcontador
                tipocont = strtipodoc
                ' Index 2 divided by index 1, times 100. The "/" operator divides as Double. For
                ' example, 750 and 1000 give 0.75 × 100 = 75. Halves round to even, so 1 and 8
                ' give 12.5 → 12. A zero at index 1 gives Infinity or NaN, CInt throws, and the
                ' inner Catch logs it with no line added.
                valortoner = CInt(CInt(valueReturned.Pdu.VbList(2).Value.ToString) / CInt(valueReturned.Pdu.VbList(1).Value.ToString) * 100)
                ' Eleven pipe-delimited fields in a fixed order. A value containing "|" would
                ' shift every later field. This line is added before SaveSupplyLevel runs, so
                ' it stays in _detailLines even if saving throws.
                _detailLines.Add(_deviceName + "|" + strIPAddress + "|" + tipo + "|" + IDImpressora + "|" + CStr(contact1) + "|" + tempo + "|" + notestatus + "|" + status02 + "|" + strvalue + "|" + CStr(valortoner) + "|" + tipocont)
                SaveSupplyLevel(_deviceName, strIPAddress, tipo, strmachine, modo, IDImpressora, strvalue, tipocont, tempo, contact1, notestatus, valortoner)
            Catch ex As Exception
                _logger.TraceLog("PRINTING:" + strmachine + ResourceStrings.GetString(82413855) + IDImpressora, "STATUS COUNT: " + tempo + " - " + strtipodoc)
                _logger.TraceLog("PRINTING:" + strmachine + ResourceStrings.GetString(82413855) + IDImpressora, ResourceStrings.GetString(82439418) + strmachine + " - " + IDImpressora)
                _logger.TraceLog("PRINTING:" + strmachine + ResourceStrings.GetString(82413855) + IDImpressora, ex.Message)
            End Try

        Catch ex As SnmpException
            ' Unlike PollDevice, this path writes only to the trace logger and does not use
            ' _errorLog or GravaLogError.
            _logger.TraceLog(ResourceStrings.GetString(82439406), "Erro de comunicação Snmp" + ex.Message)
        End Try
    End Sub

End Class
