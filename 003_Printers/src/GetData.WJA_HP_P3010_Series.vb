' Reads page counters from a printer and records them through helpers shared by the partial class.
' Most routines do this over SNMP version 1, and one reads status files from disk. Each SNMP
' routine builds one Get request for a fixed list of identifiers and sends it to a single address
' taken from resources. It closes the socket and then pulls values out of the reply by position.
' The values become one line in _reportLines, which every routine clears first, and go to
' SaveInventoryReport and then WriteXmlDataUSB; some routines also record a toner level, and every
' routine catches and logs its failures instead of rethrowing.
Imports TorneRo.Resources.Library
Imports SnmpSharpNet
Imports System.IO

Partial Public Class GetData
#Region "Declarations"

#End Region

    ''' <summary>
    ''' Reads three values in one SNMP Get and stores them. The first two reply values are cleaned
    ''' and hex-decoded into text, and the third must parse as an integer. Any failure, such as a
    ''' failed request or a non-numeric third value, lands in the outer Catch. When that happens
    ''' before the report line is added, nothing is saved and _reportLines stays empty.
    ''' </summary>
    Sub WJA_HP_P3010_Series(ByVal Parceiro As String, ByVal Cliente As String)
        ' Cleared up front so the list never carries a line from an earlier call, even when this
        ' call fails before adding its own.
        _reportLines.Clear()
        Try
            Dim PA3 As Object
            Dim pdutx3 As Pdu
            Dim Timepr3Trated As String
            ' Both format strings come from resources, and the stamp is taken once before the
            ' request, so every record written below carries the same date.
            Dim dateprint3 As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim timepr3 As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim PCopias3 As String
            Dim userName As OctetString = New OctetString(ResourceStrings.GetString(82412303))
            ' The community string comes from resources and version 1 is forced. The placeholder
            ' packet assigned just below is replaced by whatever Request returns.
            Dim param As AgentParameters = New AgentParameters(userName)
            param.Version = SnmpVersion.Ver1
            PA3 = New SnmpV1Packet
            Dim receiver As IpAddress = New IpAddress(ResourceStrings.GetString(82554207))
            ' Port 161 is the standard SNMP agent port. The next two arguments are the timeout in
            ' milliseconds and the retry count, so an unresponsive printer fails quickly with an
            ' exception from Request.
            Dim target As UdpTarget = New UdpTarget(receiver, 161, 500, 1)
            pdutx3 = New Pdu(PduType.Get)
            ' Values are read back below by position 0, 1 and 2, so reordering or inserting
            ' entries here changes which value each position returns.
            pdutx3.VbList.Add(ResourceStrings.GetString(82554191))
            pdutx3.VbList.Add(ResourceStrings.GetString(82376934))
            pdutx3.VbList.Add(ResourceStrings.GetString(82439184))
            ' Close sits in Finally so the UDP socket is released even when Request throws; the
            ' exception still reaches the outer Catch.
            Try
                PA3 = target.Request(pdutx3, param)
            Finally
                target.Close()
            End Try

            ' Late-bound CallByName steps from the reply to the item at position 0 and then to its
            ' value. Five resource substrings are removed from the value's text before HexToString
            ' decodes it. The next assignment reads position 1 the same way.
            Timepr3Trated = HexToString(CallByName(CallByName(CallByName(PA3, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))


            PCopias3 = HexToString(CallByName(CallByName(CallByName(PA3, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim printcopies3 As Integer
            ' CInt throws on non-numeric text at position 2, which skips the report line and both
            ' writers.
            printcopies3 = CInt(CallByName(CallByName(CallByName(PA3, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            ' All five routines pass this same resource string as the fourth argument to
            ' SaveInventoryReport and the second to WriteXmlDataUSB.
            Dim TonerCod As String = ResourceStrings.GetString(82433432)
            ' The line is name, serial, date and decoded text joined by one resource separator,
            ' then the integer after a second separator.
            _reportLines.Add(CStr(Me._deviceName) + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + dateprint3 + ResourceStrings.GetString(82438990) + PCopias3 + ResourceStrings.GetString(82436922) + CStr(printcopies3))
            ' The counter is saved before the XML is written. If SaveInventoryReport throws,
            ' WriteXmlDataUSB does not run.
            SaveInventoryReport(Parceiro, Cliente, dateprint3, TonerCod, Timepr3Trated, PCopias3, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name + ResourceStrings.GetString(82553817), String.Empty, ResourceStrings.GetString(82439336), ResourceStrings.GetString(82439333))
            WriteXmlDataUSB(PCopias3, TonerCod, Timepr3Trated, dateprint3)
        Catch ex As Exception
            ' Two trace entries under one category: a fixed message, then the exception text.
            Me._logger.TraceLog(ResourceStrings.GetString(82548457), ResourceStrings.GetString(82551328))
            Me._logger.TraceLog(ResourceStrings.GetString(82548457), ex.Message)
        End Try
    End Sub



    ''' <summary>
    ''' Performs the same three-value SNMP read and save as the routine above, then a best-effort
    ''' toner step. A separate query returns comma-separated text, and each entry containing a
    ''' resource substring yields a supply record. The toner step has its own empty Catch, so its
    ''' failures are silent and never undo the inventory save already made.
    ''' </summary>
    Sub ReadHpP2055dn(ByVal Parceiro As String, ByVal Cliente As String)
        _reportLines.Clear()
        Try

            Dim PA2 As Object
            Dim pdutx As Pdu

            Dim timeprint2 As String
            Dim Pages2 As String

            Dim dateprint2 As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim Pcopies2 As Integer

            Dim timepr22 As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim PModel2OID2 As String
            Dim userName As OctetString = New OctetString(ResourceStrings.GetString(82412303))
            Dim param As AgentParameters = New AgentParameters(userName)
            param.Version = SnmpVersion.Ver1
            PA2 = New SnmpV1Packet
            Dim receiver As IpAddress = New IpAddress(ResourceStrings.GetString(82554207))
            Dim target As UdpTarget = New UdpTarget(receiver, 161, 500, 1)
            pdutx = New Pdu(PduType.Get)
            pdutx.VbList.Add(ResourceStrings.GetString(82554191))
            pdutx.VbList.Add(ResourceStrings.GetString(82376934))
            pdutx.VbList.Add(ResourceStrings.GetString(82439184))
            Try
                PA2 = target.Request(pdutx, param)
            Finally
                target.Close()
            End Try

            timeprint2 = HexToString(CallByName(CallByName(CallByName(PA2, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Pages2 = HexToString(CallByName(CallByName(CallByName(PA2, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Pcopies2 = CInt(CallByName(CallByName(CallByName(PA2, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            PModel2OID2 = ResourceStrings.GetString(82433432)
            _reportLines.Add(CStr(Me._deviceName) + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + dateprint2 + ResourceStrings.GetString(82438990) + Pages2 + ResourceStrings.GetString(82436922) + CStr(Pcopies2))
            SaveInventoryReport(Parceiro, Cliente, dateprint2, PModel2OID2, timeprint2, Pages2, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name + ResourceStrings.GetString(82553817), String.Empty, ResourceStrings.GetString(82439336), ResourceStrings.GetString(82439333))
            WriteXmlDataUSB(Pages2, PModel2OID2, timeprint2, dateprint2)
            Try
                ' Uses the same address and community as the Get above plus a resource identifier;
                ' the result is hex-decoded before being split on commas.
                Dim tn2 As String = QueryValueText(ResourceStrings.GetString(82554207), ResourceStrings.GetString(82412303), ResourceStrings.GetString(82414588), ResourceStrings.GetString(82551772))
                tn2 = HexToString(tn2)
                Dim tns2 As String() = tn2.Split(","c)
                For Each tnn2 As String In tns2
                    ' The entry is lower-cased before Contains, which compares case-sensitively,
                    ' so this test can only match if the resource substring itself is lower case.
                    If tnn2.ToLower().Contains(ResourceStrings.GetString(82551734)) Then
                        ' Queried again for each matching entry, so two matching entries cost two
                        ' round trips and write two supply records.
                        Dim cblack2 As String = QueryValueText(ResourceStrings.GetString(82554207), ResourceStrings.GetString(82412303), ResourceStrings.GetString(82414588), ResourceStrings.GetString(82372650))
                        cblack2 = HexToString(cblack2)
                        ' Keeps every digit in the entry wherever it sits, so an entry such as
                        ' a1b2 gives 12. An entry with no digits gives an empty string, CInt
                        ' throws, and the empty Catch ends the whole loop.
                        Dim CBK2 As Integer = CInt(String.Concat(tnn2.Where(Function(c) Char.IsNumber(c))))
                        ' Records the level alongside the page values from the first read and the
                        ' decoded text of the second query. The time strings are the ones captured
                        ' before the SNMP request.
                        SaveSupplyLevel(Me._deviceName, Me._deviceSerial, timepr22, timeprint2, ResourceStrings.GetString(82433432), Pages2, Me._dh.Toner, Me._dh.Color_Black, ResourceStrings.GetString(82551705), Pcopies2, cblack2, CBK2)
                    End If
                Next
            Catch
            End Try
        Catch ex As Exception
            Me._logger.TraceLog(ResourceStrings.GetString(82548457), ResourceStrings.GetString(82551328))
            Me._logger.TraceLog(ResourceStrings.GetString(82548457), ex.Message)

        End Try

    End Sub


#Region "HP P2055dn HP P2055d"
    ''' <summary>
    ''' Reads seven identifiers in one SNMP Get, with traces after each stage. Positions 0 to 2 feed
    ''' the inventory save and positions 3 to 6 feed a supply record. The inventory writes and the
    ''' supply step sit in separate Try blocks, so an inventory failure is traced and the supply
    ''' step still runs. An SnmpException from anywhere in the body gets its own message.
    ''' </summary>
    Private Sub QueryPrinterStatus(ByVal Parceiro As String, ByVal Cliente As String)
        Me._logger.TraceLog(ResourceStrings.GetString(82551695), ResourceStrings.GetString(82551659))

        Try
            Me._logger.TraceLog(ResourceStrings.GetString(82551695), ResourceStrings.GetString(82437027))
            _reportLines.Clear()
            Dim PA As Object
            Dim pdutx As Pdu
            Dim dateprint As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim timepr As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim userName As OctetString = New OctetString(ResourceStrings.GetString(82412303))
            Dim param As AgentParameters = New AgentParameters(userName)
            param.Version = SnmpVersion.Ver1
            PA = New SnmpV1Packet
            Dim receiver As IpAddress = New IpAddress(ResourceStrings.GetString(82554207))
            Dim target As UdpTarget = New UdpTarget(receiver, 161, 500, 1)
            pdutx = New Pdu(PduType.Get)
            Me._logger.TraceLog(ResourceStrings.GetString(82551695), ResourceStrings.GetString(82437019))
            ' Read back below by position in this order: 0 to 2 for the inventory record, 3 for
            ' status, 4 for decoded text, and 6 over 5 for the level ratio.
            pdutx.VbList.Add(ResourceStrings.GetString(82328254))
            pdutx.VbList.Add(ResourceStrings.GetString(82390088))
            pdutx.VbList.Add(ResourceStrings.GetString(82377560))
            pdutx.VbList.Add(ResourceStrings.GetString(82442369))
            pdutx.VbList.Add(ResourceStrings.GetString(82372650))
            pdutx.VbList.Add(ResourceStrings.GetString(82442339))
            pdutx.VbList.Add(ResourceStrings.GetString(82442309))

            Try
                PA = target.Request(pdutx, param)
            Finally
                target.Close()
            End Try
            Me._logger.TraceLog(ResourceStrings.GetString(82551695), ResourceStrings.GetString(82437011))

            ' Parsed first, so a non-numeric value aborts before any of the decoded values are
            ' traced or saved.
            Dim Pcopies As Integer = CInt(CallByName(CallByName(CallByName(PA, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim timeprint As String = HexToString(CallByName(CallByName(CallByName(PA, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Unlike the other routines, the position 1 text is used raw here, without substring
            ' removal or HexToString.
            Dim Pages As String = CallByName(CallByName(CallByName(PA, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Me._logger.TraceLog(ResourceStrings.GetString(82551695), ResourceStrings.GetString(82396346) + timeprint)
            Me._logger.TraceLog(ResourceStrings.GetString(82551695), ResourceStrings.GetString(82440068) + Pages)
            Me._logger.TraceLog(ResourceStrings.GetString(82551695), ResourceStrings.GetString(82396216) + CStr(Pcopies))

            _reportLines.Add(CStr(Me._deviceName) + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + dateprint + ResourceStrings.GetString(82438990) + Pages + ResourceStrings.GetString(82436922) + CStr(Pcopies))

            ' Inventory writes get their own Try so a failure is traced and the supply step below
            ' still runs.
            Try

                SaveInventoryReport(Parceiro, Cliente, dateprint, ResourceStrings.GetString(82433432), timeprint, Pages, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name + ResourceStrings.GetString(82553817), String.Empty, ResourceStrings.GetString(82439336), ResourceStrings.GetString(82439333))
                WriteXmlDataUSB(Pages, ResourceStrings.GetString(82433432), timeprint, dateprint)
            Catch ex As Exception
                Me._logger.TraceLog(ResourceStrings.GetString(82551695), ResourceStrings.GetString(82551626) + ex.Message)
            End Try
            Me._logger.TraceLog(ResourceStrings.GetString(82551695), ResourceStrings.GetString(82551590))

            ' Initialised before the Try so the Catch below can log whatever was read before a
            ' failure, with empty text for fields not yet reached.
            Dim Status As String = String.Empty
            Dim Instance As String = String.Empty
            Dim dateprintMaintenace As String = String.Empty
            Dim PcentageLevel As Integer = 0
            Dim DataMaintenance As String = String.Empty

            Dim modeloImpressora As String = ResourceStrings.GetString(82433432)

            Try
                Status = CallByName(CallByName(CallByName(PA, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                Me._logger.TraceLog(ResourceStrings.GetString(82551695), ResourceStrings.GetString(82551554) + Status)
                Me._logger.TraceLog(ResourceStrings.GetString(82551695), ResourceStrings.GetString(82552048))
                ' Only three substrings are stripped here, fewer than the five removed from the
                ' other decoded values.
                Instance = HexToString(CallByName(CallByName(CallByName(PA, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
                Me._logger.TraceLog(ResourceStrings.GetString(82551695), ResourceStrings.GetString(82440068) + Instance)
                dateprintMaintenace = Me._dh.Toner
                DataMaintenance = Me._dh.Color_Black
                ' The level is position 6 divided by position 5, times 100. The / operator divides
                ' as Double, so 3 over 8 gives 37.5, which CInt rounds to the even 38, and 1 over
                ' 3 gives 33. A zero at position 5 yields an infinite or NaN Double, and CInt
                ' rejects it with an OverflowException that the Catch below traces.
                PcentageLevel = CInt((CInt(CallByName(CallByName(CallByName(PA, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(PA, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString())) * 100)
                Me._logger.TraceLog(ResourceStrings.GetString(82551695), ResourceStrings.GetString(82552045) + CStr(PcentageLevel))

                SaveSupplyLevel(Me._deviceName, Cliente, timepr, timeprint, modeloImpressora, Pages, dateprintMaintenace, DataMaintenance, Status, Pcopies, Instance, PcentageLevel)
            Catch ex As Exception
                ' The category text embeds the time and page values, and the messages show the
                ' status and maintenance fields as far as they were filled.
                Me._logger.TraceLog(ResourceStrings.GetString(82551373) + timeprint + ResourceStrings.GetString(82413855) + Pages, ResourceStrings.GetString(82438937) + Status + ResourceStrings.GetString(82414465) + DataMaintenance)
                Me._logger.TraceLog(ResourceStrings.GetString(82551373) + timeprint + ResourceStrings.GetString(82413855) + Pages, ResourceStrings.GetString(82439418) + timeprint + ResourceStrings.GetString(82414465) + Pages)
                Me._logger.TraceLog(ResourceStrings.GetString(82551373) + timeprint + ResourceStrings.GetString(82413855) + Pages, ex.Message)
            End Try
        Catch ex As SnmpSharpNet.SnmpException
            ' This Catch precedes the general one because VB takes the first matching Catch; in
            ' the reverse order the general handler would absorb SNMP failures.
            Me._logger.TraceLog(ResourceStrings.GetString(82551695), ResourceStrings.GetString(82552027) + ex.Message)
        Catch ex As Exception
            Me._logger.TraceLog(ResourceStrings.GetString(82551695), ex.Message)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Reads counters from text files instead of SNMP, in two passes. The first pass keeps files in
    ''' a resource folder whose content contains a resource marker. The second pass parses each kept
    ''' file's key=value lines and saves the counters if both were found, then empties the file.
    ''' Each file has its own Try, so one unreadable or malformed file does not stop the others.
    ''' </summary>
    Public Sub USB_HPLaserP1505n()
        _reportLines.Clear()
        Try

            Dim NrCopies As String = String.Empty


            Dim PCopies As Integer = 0
            Dim dateprint1 As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' A fixed resource string, not a clock value, used both as the log category and as the
            ' marker searched for in file content.
            Dim timepr As String = ResourceStrings.GetString(82415654)
            ' Only the top folder is searched with the resource pattern; a missing folder throws
            ' and ends in the outer Catch.
            Dim DirFile As String() = Directory.GetFiles(ResourceStrings.GetString(82551994), ResourceStrings.GetString(82551949))
            Dim ListFilesConLogs As New ArrayList
            ListFilesConLogs.Clear()


            For Each filename As String In DirFile
                Try
                    Me._logger.TraceLog(timepr, ResourceStrings.GetString(82551929))
                    Dim contentFile As String = My.Computer.FileSystem.ReadAllText(filename)
                    Me._logger.TraceLog(timepr, filename)
                    ' The full content of every file scanned is traced before the marker test.
                    Me._logger.TraceLog(timepr, contentFile)
                    If (contentFile.Contains(timepr)) Then
                        ListFilesConLogs.Add(filename)
                    End If
                Catch ex As Exception
                    Me._logger.TraceLog(timepr, ResourceStrings.GetString(82551911) + filename + ResourceStrings.GetString(82415561) + ex.Message)
                End Try
            Next

            For Each Filestatus As Object In ListFilesConLogs
                Try
                    ' Reset for each file so values from the previous file cannot leak into this
                    ' one. Afterwards _reportLines holds at most the line of the last file that
                    ' was saved.
                    _reportLines.Clear()
                    PCopies = 0
                    NrCopies = String.Empty
                    Dim LinesList As New ArrayList
                    LinesList.Clear()
                    Dim leitor As New StreamReader(Filestatus.ToString())
                    Dim linha As String = leitor.ReadLine
                    While linha IsNot Nothing
                        ' Lines are trimmed, so a key preceded by spaces still passes the
                        ' StartsWith tests below.
                        LinesList.Add(linha.Trim)
                        linha = leitor.ReadLine
                    End While
                    leitor.Close()
                    ' -------------------------- SEARCH
                    For Each Item As Object In LinesList
                        If Item.ToString().StartsWith(ResourceStrings.GetString(82551875)) Then
                            ' Splits(1) is the text after the first "=". A line without "="
                            ' throws, the per-file Catch logs it, and that file is then
                            ' neither saved nor deleted. If a key appears on several lines, the
                            ' last one wins.
                            Dim Splits As String() = Item.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty).Split("="c)
                            NrCopies = Splits(1)
                        End If
                        If Item.ToString().StartsWith(ResourceStrings.GetString(82551853)) Then
                            Dim Splits As String() = Item.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty).Split("="c)
                            ' CInt throws on non-numeric text, so that file also skips both the
                            ' save and the emptying step.
                            PCopies = CInt(Splits(1))
                        End If
                    Next
                    ' Both values are required. A zero or missing numeric counter, or a missing
                    ' text counter, skips the save, but the file is still emptied below.
                    If (PCopies > 0 And NrCopies <> String.Empty) Then
                        _reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + dateprint1 + ResourceStrings.GetString(82438990) + NrCopies + ResourceStrings.GetString(82436922) + CStr(PCopies))
                        ' With no partner or client parameters in this routine, device name and
                        ' serial fill those first two positions.
                        SaveInventoryReport(Me._deviceName, Me._deviceSerial, dateprint1, ResourceStrings.GetString(82433432), timepr, NrCopies, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name + ResourceStrings.GetString(82553817), String.Empty, ResourceStrings.GetString(82439336), ResourceStrings.GetString(82439333))
                        WriteXmlDataUSB(NrCopies, ResourceStrings.GetString(82433432), timepr, dateprint1)
                    End If

                    ' -------------------------- Delete
                    My.Computer.FileSystem.DeleteFile(Filestatus.ToString())
                    ' Deleting and then recreating leaves a zero-length file at the same path. A
                    ' later run finds no lines in it, so the same counters cannot be reported
                    ' twice.
                    Dim chf As FileStream = File.Create(Filestatus.ToString())
                    chf.Close()
                    chf.Dispose()
                Catch ex As Exception
                    ' The failing file's path and the message are traced; the loop then moves on
                    ' to the next kept file.
                    Me._logger.TraceLog(timepr, Filestatus.ToString())
                    Me._logger.TraceLog(timepr, ex.Message)
                End Try
            Next
        Catch ex As Exception
            ' Reached only for failures outside the per-file blocks, such as the directory
            ' listing.
            Me._logger.TraceLog(ResourceStrings.GetString(82415654), ResourceStrings.GetString(82551829) + ex.Message)
        End Try

    End Sub

#Region "HP P1102w Show White Branco /  OK"
    ''' <summary>
    ''' Performs the same three-value SNMP read and save as the first routine, then passes the
    ''' decoded values to HP_TonerOnly_Black_SNMP with the same address and community. Errors go to
    ''' _errorLog between two separator lines and are then handed to GravaLogError, instead of the
    ''' trace logger used elsewhere.
    ''' </summary>
    Public Sub WJA_Default(ByVal Parceiro As String, ByVal Cliente As String)
        _reportLines.Clear()
        Try

            Dim PA3 As Object
            Dim pdutx3 As Pdu
            Dim dateprint3 As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim timepr3 As String
            Dim PCopias3 As String
            Dim userName As OctetString = New OctetString(ResourceStrings.GetString(82412303))
            Dim param As AgentParameters = New AgentParameters(userName)
            param.Version = SnmpVersion.Ver1
            PA3 = New SnmpV1Packet
            Dim receiver As IpAddress = New IpAddress(ResourceStrings.GetString(82554207))
            Dim target As UdpTarget = New UdpTarget(receiver, 161, 500, 1)
            pdutx3 = New Pdu(PduType.Get)
            pdutx3.VbList.Add(ResourceStrings.GetString(82554191))
            pdutx3.VbList.Add(ResourceStrings.GetString(82376934))
            pdutx3.VbList.Add(ResourceStrings.GetString(82439184))
            Try
                PA3 = target.Request(pdutx3, param)
            Finally
                target.Close()
            End Try

            timepr3 = HexToString(CallByName(CallByName(CallByName(PA3, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))


            PCopias3 = HexToString(CallByName(CallByName(CallByName(PA3, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim printcopies3 As Integer
            printcopies3 = CInt(CallByName(CallByName(CallByName(PA3, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            _reportLines.Add(CStr(Me._deviceName) + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + dateprint3 + ResourceStrings.GetString(82438990) + PCopias3 + ResourceStrings.GetString(82436922) + CStr(printcopies3))

            SaveInventoryReport(Parceiro, Cliente, dateprint3, ResourceStrings.GetString(82433432), timepr3, PCopias3, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name + ResourceStrings.GetString(82553817), String.Empty, ResourceStrings.GetString(82439336), ResourceStrings.GetString(82439333))
            WriteXmlDataUSB(PCopias3, ResourceStrings.GetString(82433432), timepr3, dateprint3)
            ' Runs only after both writers return without throwing, so a save failure also skips
            ' this toner step.
            HP_TonerOnly_Black_SNMP(ResourceStrings.GetString(82554207), ResourceStrings.GetString(82412303), ResourceStrings.GetString(82414588), Parceiro, Cliente, timepr3, PCopias3, printcopies3, 0)
        Catch ex As Exception
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' Each entry takes its own DateTime.Now, so the two timestamped lines can differ
            ' slightly.
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82552309))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub
#End Region

End Class
