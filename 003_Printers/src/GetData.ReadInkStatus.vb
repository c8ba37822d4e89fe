' Reads a network printer's counters in two ways and turns them into report lines and export
' calls. It sends one SNMP Get for six OIDs, then downloads the device's /Device XML page over
' HTTP. Both methods follow the same order: clear _reportLines, pick the SNMP version from the
' flag, query, and map reply values by position. Next they save the page to a file under the debug
' folder, parse it, and add comma-joined lines. Last they delete the file and call the XML export,
' WriteXMLData and SaveInventoryReport. ReadInkStatus also reads scan, other totals and a tray
' entry, while ReadInkStatusBasic stops after the mono count.
Imports TorneRo.Resources.Library
Imports System.IO
Imports System.Net
Imports System.Xml
Imports SnmpSharpNet

Partial Public Class GetData


#Region "Declaration Area"

#End Region

#Region "Data Functions"
    ''' <summary>
    ''' Fills _reportLines for one device and passes the SNMP and XML values to the three export
    ''' methods. Those calls run only if every step before them succeeded. The first log line uses
    ''' the same prefix key plus the IP as every later trace in this method, so all entries for one
    ''' device share a tag.
    ''' </summary>
    Private Sub ReadInkStatus(ByVal fipIPAddress As String, ByVal fipCommunity As String, ByVal VersionFlag As String, ByVal pblnDebug As Boolean)
        _logger.TraceLog(ResourceStrings.GetString(82314496) + fipIPAddress, ResourceStrings.GetString(82358185))
        Try

            ' Counters default to 0. They are reset again inside the inner Try, so a value is
            ' always defined before the XML is parsed.
            Dim fprint_total_01A As Integer
            Dim fprint_total_01B As Integer
            Dim fprint_total_01C As Integer
            Dim fprint_total_02A As Integer

            Dim fScan_total_01A As Integer
            Dim fScan_total_01B As Integer
            Dim fScan_total_01C As Integer

            Dim fprint_total_03A As Integer
            Dim fprint_total_04A As Integer

            Dim fSlide_data_a As Integer
            Dim fSlide_data_b As Integer
            Dim fprint_bd As Integer

            Dim X As Integer
            Dim fStringDataFile As String

            Dim ResultCode As String
            Dim ResultModel As String
            Dim ResultTotalPrint As String
            Dim ResultCodeTotalPrint As String
            Dim ResultFirmware As String
            Dim ResultDateTime As String
            Dim ResultDate As String
            Dim ResultTimeLim As String

            ' The community string from the caller authenticates the SNMP request. It is wrapped
            ' as an OctetString because AgentParameters takes that type.
            Dim PgIn As New OctetString(fipCommunity) 'default
            Dim myAgent As New AgentParameters(PgIn)

            ' These two resource values are only passed through to SaveInventoryReport; nothing
            ' else here reads them.
            Dim strOid As String = ResourceStrings.GetString(82443000)
            Dim strKey As String = ResourceStrings.GetString(82439333)

            Dim fDatetimereceiveExport As String
            ' Both timestamps come from separate Date.Now calls with different resource formats.
            ' The first goes into every report line and SaveInventoryReport, the second only into
            ' the XML export.
            fDatetimereceiveExport = Format(Date.Now, ResourceStrings.GetString(82439080))

            Dim fDatetimeexportxml As String
            fDatetimeexportxml = Format(Date.Now, ResourceStrings.GetString(82413824))

            Dim ipResult As Object

            ' _reportLines is shared class state. Clearing it first keeps lines from an earlier
            ' device out of this read.
            _reportLines.Clear()
            ' The flag is upper-cased and trimmed before an exact string match. If no case
            ' matches, myAgent keeps the AgentParameters default version and ipResult stays
            ' Nothing until Request replaces it.
            Select Case VersionFlag.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    myAgent.Version = SnmpVersion.Ver1
                    ipResult = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    myAgent.Version = SnmpVersion.Ver2
                    ipResult = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    myAgent.Version = SnmpVersion.Ver3
                    ipResult = New SnmpV3Packet
            End Select


            ' Building the IpAddress from the raw string happens before any Try that catches
            ' general exceptions. A bad address leaves the method unless it raises SnmpException.
            Dim ipaddressAg As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(fipIPAddress)
            ' The target sends to UDP port 161 with a 2000 ms timeout and 1 retry, per the
            ' SnmpSharpNet UdpTarget constructor.
            Dim targetAg As UdpTarget = New UdpTarget(ipaddressAg, 161, 2000, 1)
            Dim pkAg As New Pdu(PduType.Get)
            ' The six OIDs go out in this order, and the reply is read back by index 0 to 5 in the
            ' same order. Reordering these lines changes which value lands in which Result
            ' variable.
            pkAg.VbList.Add(".1.3.6.1.2.1.43.10.2.1.4.1")
            pkAg.VbList.Add(".1.3.6.1.2.1.43.13.4.1.4")
            pkAg.VbList.Add(".1.3.6.1.2.1.43.5.1.1.17.1")
            pkAg.VbList.Add(".1.3.6.1.2.1.25.1.2.0")
            pkAg.VbList.Add(".1.3.6.1.2.1.2.2.1.2")
            pkAg.VbList.Add(".1.3.6.1.2.1.4.20.1.1")

            Try
                ' ipResult is declared Object, so the reply and the later .Pdu.VbList calls are
                ' bound at run time. The Finally closes the UDP socket even when Request throws.
                ipResult = targetAg.Request(pkAg, myAgent)
            Finally
                targetAg.Close()
            End Try

            ' Index 0 is the first OID, index 1 the second, and so on. ResultModel is a fixed
            ' resource string, not a value from the device.
            ResultTotalPrint = ipResult.Pdu.VbList(0).Value.ToString
            ResultModel = ResourceStrings.GetString(82433432)
            ResultCodeTotalPrint = ipResult.Pdu.VbList(1).Value.ToString
            ResultFirmware = ipResult.Pdu.VbList(2).Value.ToString
            ' The Replace chain removes zero runs longest first before HexToString sees the text.
            ' For example, "41" followed by eight zeros becomes "41". A run of nine zeros leaves a
            ' single "0", and runs of three or fewer stay as they are.
            ResultDate = HexToString(ipResult.Pdu.VbList(4).Value.ToString.Replace("00000000", String.Empty).Replace("0000000", String.Empty).Replace("000000", String.Empty).Replace("00000", String.Empty).Replace("0000", String.Empty))
            ResultTimeLim = HexToString(ipResult.Pdu.VbList(5).Value.ToString.Replace("00000000", String.Empty).Replace("0000000", String.Empty).Replace("000000", String.Empty).Replace("00000", String.Empty).Replace("0000", String.Empty))

            _logger.TraceLog(ResourceStrings.GetString(82314496) + fipIPAddress, ResultTotalPrint)
            _logger.TraceLog(ResourceStrings.GetString(82314496) + fipIPAddress, ResultModel)
            _logger.TraceLog(ResourceStrings.GetString(82314496) + fipIPAddress, ResultCodeTotalPrint)
            _logger.TraceLog(ResourceStrings.GetString(82314496) + fipIPAddress, ResultFirmware)
            _logger.TraceLog(ResourceStrings.GetString(82314496) + fipIPAddress, ResultDate)
            _logger.TraceLog(ResourceStrings.GetString(82314496) + fipIPAddress, ResultTimeLim)

            ResultCode = String.Empty

            ' An unmatched value leaves ResultCode empty, and the empty string is passed on to
            ' SaveInventoryReport.
            ResultDateTime = ipResult.Pdu.VbList(3).Value.ToString
            ' The fourth reply value is compared as text against five fixed resource strings. Only
            ' an exact match sets ResultCode.
            Select Case ResultDateTime
                Case ResourceStrings.GetString(82437027)
                    ResultCode = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    ResultCode = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    ResultCode = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    ResultCode = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    ResultCode = ResourceStrings.GetString(82436943)
            End Select

            _logger.TraceLog(ResourceStrings.GetString(82314496) + fipIPAddress, ResultCode)

            Try
                ' These are zeroed inside the Try, before any download, so a failed run never
                ' carries counts from an earlier read.
                fprint_total_01A = 0
                fprint_total_01B = 0
                fprint_total_01C = 0
                fScan_total_01A = 0
                fScan_total_01B = 0
                fScan_total_01C = 0
                fprint_total_03A = 0
                fprint_total_04A = 0
                fSlide_data_a = 0
                fSlide_data_b = 0
                fprint_bd = 0

                Dim Client = New WebClient()
                Dim PageContent As String
                Try
                    ' The page is fetched with plain HTTP at /Device on the same IP. The Finally
                    ' disposes the WebClient whether or not the download succeeds.
                    PageContent = Client.DownloadString("http://" + fipIPAddress + "/Device")
                Finally
                    Client.Dispose()
                End Try

                ' IsExists is True when the debug folder is missing, and only then is it created.
                Dim IsExists = Directory.Exists(My.Application.Info.DirectoryPath & "\" & "debug").Equals(False)
                If (IsExists) Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\" & "debug")
                End If
                ' The file name is the IP plus a timestamp to the second. "hh" is the 12-hour
                ' hour, so 02:05:09 and 14:05:09 give the same name part.
                fStringDataFile = My.Application.Info.DirectoryPath & "\debug\" & fipIPAddress & "." + Format(Date.Now, "yyyyMMddhhmmss") + ".xml"
                Try
                ' Two exact-text patterns are stripped before saving: an upper-case XML
                ' declaration and every at="" attribute text. The file is then loaded from disk
                ' rather than from the string.
                IO.File.WriteAllText(fStringDataFile, PageContent.Replace("<?XML version=""1.0"" ?>", String.Empty).Replace("at=""""", String.Empty))

                Dim myDoc As New XmlDocument()
                ' With no resolver, XmlDocument does not fetch external DTDs or entities while
                ' loading.
                myDoc.XmlResolver = Nothing
                myDoc.Load(fStringDataFile)

                ' A missing node throws NullReferenceException and non-numeric text throws
                ' InvalidCastException. Either one jumps to the Catch at the end, which skips all
                ' export calls; the temp file is still deleted. Lines already added stay in
                ' _reportLines.
                fprint_total_01A = CInt(myDoc.SelectSingleNode("Device").SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                fprint_total_01B = CInt(myDoc.SelectSingleNode("Device").SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                fprint_total_01C = CInt(myDoc.SelectSingleNode("Device").SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)
                ' The total is the InnerText of the first child under its parent node. The mono,
                ' color simplex and color duplex values are three named children of one other
                ' parent node.
                fprint_total_02A = CInt(myDoc.SelectSingleNode("Device").SelectSingleNode(ResourceStrings.GetString(82371193)).ChildNodes(0).InnerText)

                ' For device names PRINT or NETCOPY (any case), a mono count below the total is
                ' raised to it. For example, mono 120 and total 150 report mono as 150. And
                ' evaluates both sides, which has no side effect here.
                If (_deviceName.ToUpper.Equals("PRINT") And fprint_total_01A < fprint_total_02A) Then
                    fprint_total_01A = fprint_total_02A
                End If

                If (_deviceName.ToUpper.Equals("NETCOPY") And fprint_total_01A < fprint_total_02A) Then
                    fprint_total_01A = fprint_total_02A
                End If

                ' Each line is name, serial, receive time, ResultDate, label and count, joined by
                ' commas.
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & fDatetimereceiveExport & "," & ResultDate & "," & "PRINT_Mono" & "," & fprint_total_01A)
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & fDatetimereceiveExport & "," & ResultDate & "," & "PRINT_ColorSimplex" & "," & fprint_total_01B)
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & fDatetimereceiveExport & "," & ResultDate & "," & "PRINT_ColorDuplex" & "," & fprint_total_01C)
                ' In VB, + binds tighter than &, so the two color counts are added before being
                ' joined. For example, duplex 30 and simplex 40 give ",70".
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & fDatetimereceiveExport & "," & ResultDate & "," & "PRINT_Color" & "," & fprint_total_01C + fprint_total_01B)
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & fDatetimereceiveExport & "," & ResultDate & "," & "PRINT_Total" & "," & fprint_total_02A)

                'SCAN
                fScan_total_01A = CInt(myDoc.SelectSingleNode("Device").SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                ' The scan counts reuse the same three child names as the print counts, but under
                ' a different parent node.
                fScan_total_01B = CInt(myDoc.SelectSingleNode("Device").SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)
                fScan_total_01C = CInt(myDoc.SelectSingleNode("Device").SelectSingleNode(ResourceStrings.GetString(82371149)).SelectSingleNode(ResourceStrings.GetString(82371216)).InnerText)

                ' Here the resource string supplies all text between ResultDate and the count,
                ' unlike the print lines, which build the label inline.
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & fDatetimereceiveExport & "," & ResultDate & ResourceStrings.GetString(82437526) & fScan_total_01A)
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & fDatetimereceiveExport & "," & ResultDate & ResourceStrings.GetString(82407848) & fScan_total_01B)
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & fDatetimereceiveExport & "," & ResultDate & ResourceStrings.GetString(82407824) & fScan_total_01C)

                fprint_total_03A = CInt(myDoc.SelectSingleNode("Device").SelectSingleNode(ResourceStrings.GetString(82371112)).SelectSingleNode(ResourceStrings.GetString(82371095)).InnerText)
                fprint_total_04A = CInt(myDoc.SelectSingleNode("Device").SelectSingleNode(ResourceStrings.GetString(82371580)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)

                ' The fprint_total_04A line is added before the fprint_total_03A line, although
                ' the values were read in the opposite order.
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & fDatetimereceiveExport & "," & ResultDate & ResourceStrings.GetString(82437499) & fprint_total_04A)
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & fDatetimereceiveExport & "," & ResultDate & ResourceStrings.GetString(82437485) & fprint_total_03A)

                Try
                    ' Scans children of the print-count parent by index. Past the last child,
                    ' ChildNodes(X) returns Nothing, so the next SelectSingleNode throws. The
                    ' inner Catch logs it and moves on, up to X = 1000.
                    For X = 0 To 1000
                        Try

                            _logger.TraceLog(ResourceStrings.GetString(82314496) + fipIPAddress, myDoc.SelectSingleNode("Device").SelectSingleNode(ResourceStrings.GetString(82371288)).ChildNodes(X).SelectSingleNode("ID").InnerText)
                            ' The first child whose ID text is exactly UpperTray supplies the tray
                            ' figures. A child without an ID element throws and is logged like an
                            ' out-of-range index.
                            If myDoc.SelectSingleNode("Device").SelectSingleNode(ResourceStrings.GetString(82371288)).ChildNodes(X).SelectSingleNode("ID").InnerText.Equals("UpperTray") Then

                                fSlide_data_a = CInt(myDoc.SelectSingleNode("Device").SelectSingleNode(ResourceStrings.GetString(82371288)).ChildNodes(X).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)
                                fSlide_data_b = CInt(myDoc.SelectSingleNode("Device").SelectSingleNode(ResourceStrings.GetString(82371288)).ChildNodes(X).SelectSingleNode(ResourceStrings.GetString(82371252)).InnerText)

                                ' fprint_bd is the first tray value minus the second. For example,
                                ' 500 and 180 give 320, and the result can be negative.
                                fprint_bd = fSlide_data_a - fSlide_data_b
                                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & fDatetimereceiveExport & "," & ResultDate & ResourceStrings.GetString(82380239) & fSlide_data_a)
                                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & fDatetimereceiveExport & "," & ResultDate & ResourceStrings.GetString(82380222) & fSlide_data_b)
                                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & fDatetimereceiveExport & "," & ResultDate & ResourceStrings.GetString(82380196) & fprint_bd)

                                ' Stops at the first match, so later UpperTray entries are never
                                ' read and at most three tray lines are added.
                                Exit For
                            End If
                        Catch ex As Exception
                            ' Errors for one index are logged with the message and do not stop the
                            ' loop.
                            _logger.TraceLog(ResourceStrings.GetString(82314496) + fipIPAddress, ResourceStrings.GetString(82314924) + ex.Message)
                        End Try
                    Next

                Catch ex As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82314496) + fipIPAddress, ResourceStrings.GetString(82314911) + ex.Message)
                End Try

                Finally
                    ' Runs whether parsing succeeded or failed, so the saved XML file never
                    ' outlives this call.
                    System.IO.File.Delete(fStringDataFile)
                End Try

                ' Reached only if parsing finished without an exception. It receives the possibly
                ' raised mono count and the duplex count, not the simplex one.
                HP_Ink_OfficeJet_MCYK_XML(fipIPAddress, fDatetimeexportxml, ResultTotalPrint, ResultDate, fprint_total_01A, fprint_total_01C)
                ' WriteXMLData gets the SNMP-side values and the receive timestamp, but no XML
                ' counters.
                WriteXMLData(fipIPAddress, fipCommunity, VersionFlag, ResultModel, ResultTotalPrint, ResultDate, fDatetimereceiveExport)

                ' SaveInventoryReport gets every SNMP-derived value, the two pass-through resource
                ' strings and two empty strings in fixed positions. ResultCode may be empty.
                SaveInventoryReport(_deviceName, _deviceSerial, fDatetimereceiveExport, ResultModel, ResultTotalPrint, ResultDate, ResultTimeLim, ResultFirmware, ResultCode, String.Empty, String.Empty, fipIPAddress, ResultCodeTotalPrint, strOid, strKey)

            Catch ex As Exception
                ' Any non-SNMP failure from the download onward ends up here. It is logged with a
                ' resource prefix and the message and then swallowed.
                _logger.TraceLog(ResourceStrings.GetString(82314496) + fipIPAddress, ResourceStrings.GetString(82371497) + ex.Message)

            End Try

        Catch Err As SnmpException
            ' Only SnmpException is caught at this level. It logs a fixed resource message and
            ' then the exception text.
            _logger.TraceLog(ResourceStrings.GetString(82314496) + fipIPAddress, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82314496) + fipIPAddress, Err.Message)

        End Try
    End Sub
    ''' <summary>
    ''' Same SNMP query and mapping as ReadInkStatus, but it uses its own log-prefix key and reads
    ''' only the mono count from the XML page. fprint_total_01C is never assigned beyond 0, so the
    ''' XML export always receives 0 for it.
    ''' </summary>
    Private Sub ReadInkStatusBasic(ByVal fipIPAddress As String, ByVal fipCommunity As String, ByVal VersionFlag As String, ByVal pblnDebug As Boolean)
        _logger.TraceLog(ResourceStrings.GetString(82314894) + fipIPAddress, ResourceStrings.GetString(82358185))

        Try
            Dim fprint_total_01A As Integer
            Dim fprint_total_01C As Integer
            Dim fStringDataFile As String

            Dim ResultCode As String
            Dim ResultModel As String
            Dim ResultTotalPrint As String
            Dim ResultCodeTotalPrint As String
            Dim ResultFirmware As String
            Dim ResultDateTime As String
            Dim ResultDate As String
            Dim ResultTimeLim As String

            Dim PgIn As New OctetString(fipCommunity) 'default
            Dim myAgent As New AgentParameters(PgIn)

            Dim strOid As String = ResourceStrings.GetString(82443000)
            Dim strKey As String = ResourceStrings.GetString(82439333)

            Dim fDatetimereceiveExport As String
            fDatetimereceiveExport = Format(Date.Now, ResourceStrings.GetString(82439080))

            Dim fDatetimeexportxml As String
            fDatetimeexportxml = Format(Date.Now, ResourceStrings.GetString(82413824))

            Dim ipResult As Object

            ' As in ReadInkStatus, clearing the shared list means at most one line is left in it
            ' after a successful run.
            _reportLines.Clear()
            Select Case VersionFlag.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    myAgent.Version = SnmpVersion.Ver1
                    ipResult = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    myAgent.Version = SnmpVersion.Ver2
                    ipResult = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    myAgent.Version = SnmpVersion.Ver3
                    ipResult = New SnmpV3Packet
            End Select


            Dim ipaddressAg As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(fipIPAddress)
            Dim targetAg As UdpTarget = New UdpTarget(ipaddressAg, 161, 2000, 1)
            Dim pkAg As New Pdu(PduType.Get)
            pkAg.VbList.Add(".1.3.6.1.2.1.43.10.2.1.4.1")
            pkAg.VbList.Add(".1.3.6.1.2.1.43.13.4.1.4")
            pkAg.VbList.Add(".1.3.6.1.2.1.43.5.1.1.17.1")
            pkAg.VbList.Add(".1.3.6.1.2.1.25.1.2.0")
            pkAg.VbList.Add(".1.3.6.1.2.1.2.2.1.2")
            pkAg.VbList.Add(".1.3.6.1.2.1.4.20.1.1")

            Try
                ' The reply indexes below depend on these six OIDs staying in the same order.
                ipResult = targetAg.Request(pkAg, myAgent)
            Finally
                targetAg.Close()
            End Try

            ResultTotalPrint = ipResult.Pdu.VbList(0).Value.ToString
            ResultModel = ResourceStrings.GetString(82433432)
            ResultCodeTotalPrint = ipResult.Pdu.VbList(1).Value.ToString
            ResultFirmware = ipResult.Pdu.VbList(2).Value.ToString
            ResultDate = HexToString(ipResult.Pdu.VbList(4).Value.ToString.Replace("00000000", String.Empty).Replace("0000000", String.Empty).Replace("000000", String.Empty).Replace("00000", String.Empty).Replace("0000", String.Empty))
            ResultTimeLim = HexToString(ipResult.Pdu.VbList(5).Value.ToString.Replace("00000000", String.Empty).Replace("0000000", String.Empty).Replace("000000", String.Empty).Replace("00000", String.Empty).Replace("0000", String.Empty))

            _logger.TraceLog(ResourceStrings.GetString(82314894) + fipIPAddress, ResultTotalPrint)
            _logger.TraceLog(ResourceStrings.GetString(82314894) + fipIPAddress, ResultModel)
            _logger.TraceLog(ResourceStrings.GetString(82314894) + fipIPAddress, ResultCodeTotalPrint)
            _logger.TraceLog(ResourceStrings.GetString(82314894) + fipIPAddress, ResultFirmware)
            _logger.TraceLog(ResourceStrings.GetString(82314894) + fipIPAddress, ResultDate)
            _logger.TraceLog(ResourceStrings.GetString(82314894) + fipIPAddress, ResultTimeLim)

            ResultCode = String.Empty

            ResultDateTime = ipResult.Pdu.VbList(3).Value.ToString
            Select Case ResultDateTime
                Case ResourceStrings.GetString(82437027)
                    ResultCode = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    ResultCode = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    ResultCode = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    ResultCode = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    ResultCode = ResourceStrings.GetString(82436943)
            End Select

            _logger.TraceLog(ResourceStrings.GetString(82314894) + fipIPAddress, ResultCode)

            Try
                fprint_total_01A = 0
                ' Only the mono counter is read later; this value stays 0 and is passed as-is to
                ' the XML export.
                fprint_total_01C = 0

                Dim Client = New WebClient()
                ' Dispose runs only if DownloadString returns. A failed download goes straight to
                ' the Catch below.
                Dim PageContent = Client.DownloadString("http://" + fipIPAddress + "/Device")
                Client.Dispose()

                Dim IsExists = Directory.Exists(My.Application.Info.DirectoryPath & "\" & "debug").Equals(False)
                If (IsExists) Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\" & "debug")
                End If
                fStringDataFile = My.Application.Info.DirectoryPath & "\debug\" & fipIPAddress & "." + Format(Date.Now, "yyyyMMddhhmmss") + ".xml"
                Try
                IO.File.WriteAllText(fStringDataFile, PageContent.Replace("<?XML version=""1.0"" ?>", String.Empty).Replace("at=""""", String.Empty))

                Dim myDoc As New XmlDocument()
                myDoc.XmlResolver = Nothing
                myDoc.Load(fStringDataFile)

                ' A missing node or non-numeric text jumps to the Catch. That skips every export
                ' call; the temp file is still deleted.
                fprint_total_01A = CInt(myDoc.SelectSingleNode("Device").SelectSingleNode(ResourceStrings.GetString(82371288)).SelectSingleNode(ResourceStrings.GetString(82371279)).InnerText)

                ' The mono count is written as read; unlike ReadInkStatus, it is not raised to a
                ' total.
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & fDatetimereceiveExport & "," & ResultDate & "," & "PRINT_Mono" & "," & fprint_total_01A)

                Finally
                    ' The XML file is deleted whether or not the parse above succeeded.
                    System.IO.File.Delete(fStringDataFile)
                End Try

                ' These three export calls receive the same arguments as in ReadInkStatus,
                ' including the 0 duplex count.
                HP_Ink_OfficeJet_MCYK_XML(fipIPAddress, fDatetimeexportxml, ResultTotalPrint, ResultDate, fprint_total_01A, fprint_total_01C)
                WriteXMLData(fipIPAddress, fipCommunity, VersionFlag, ResultModel, ResultTotalPrint, ResultDate, fDatetimereceiveExport)

                SaveInventoryReport(_deviceName, _deviceSerial, fDatetimereceiveExport, ResultModel, ResultTotalPrint, ResultDate, ResultTimeLim, ResultFirmware, ResultCode, String.Empty, String.Empty, fipIPAddress, ResultCodeTotalPrint, strOid, strKey)

            Catch ex As Exception
                _logger.TraceLog(ResourceStrings.GetString(82314894) + fipIPAddress, ResourceStrings.GetString(82371497) + ex.Message)

            End Try

        Catch Err As SnmpException
            ' SNMP failures are logged under this method's own prefix key, with the same fixed
            ' message as ReadInkStatus.
            _logger.TraceLog(ResourceStrings.GetString(82314894) + fipIPAddress, ResourceStrings.GetString(82378750))
            _logger.TraceLog(ResourceStrings.GetString(82314894) + fipIPAddress, Err.Message)

        End Try
    End Sub

#End Region

End Class
