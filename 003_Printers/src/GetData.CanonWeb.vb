' Polls one Canon device over HTTP for its page counters and records them. CanonWeb picks at most
' one branch by exact model name. That branch downloads the device's XML and saves a stripped copy
' to a temporary file under Prints. It loads that file, reads eight counters and appends
' comma-joined lines to the shared _reportLines list, then deletes the file. After that it calls
' SaveInventoryReport and WriteXmlDataCanonWeb. It relies on the class fields _deviceName,
' _deviceSerial, _reportLines and _logger, and a Modelo ending in DUPLEX also shows results and
' errors in message boxes.
Partial Public Class GetData

#Region "Canon"

    ''' <summary>
    ''' Serial must be non-blank for any branch to run. Endereco is inserted verbatim both as the
    ''' host in the URL and as the file-name prefix. Each branch compares Modelo with a different
    ''' exact, case-sensitive string, so at most one branch runs. Any other value makes the call do
    ''' nothing beyond the DUPLEX parsing.
    ''' </summary>
    Public Sub CanonWeb(Serial As String, Endereco As String, Modelo As String)

        ' Set only by the DUPLEX form of Modelo. It decides whether results and errors are also
        ' shown in message boxes; recording and logging happen either way.
        Dim IsDuplex As Boolean = False
        ' One timestamp is shared by every report line, the inventory record and the XML write of
        ' a poll, so they all carry the same value.
        Dim DataAtuals As String
        Dim checaSeExisteDir As Boolean

        Dim docxml As System.Xml.XmlDocument

        ' This counter is added to Black_copys for the first report line and reported alone in the
        ' last one.
        Dim BlackPrints As Integer = 0

        ' The counters are reset at the start of each branch. Every counter is read before any
        ' report line is added, so a failed read never leaves partial values in the report.
        Dim fullcolor_prints As Integer = 0
        Dim singlecolor_prints As Integer = 0
        Dim black_prints As Integer = 0
        Dim color As Integer = 0

        Dim Fullcolor_copys As Integer = 0
        Dim Singlecolor_copys As Integer = 0
        Dim Black_copys As Integer = 0

        ' The temporary path is assigned before the inner Try, so the Finally always has a path to
        ' delete.
        Dim nomedoarquivo As String

        ' A Modelo such as "MF418.Front desk.ABC123.DUPLEX" packs model, device name and device
        ' serial into dot-separated parts. Without the suffix, _deviceName and _deviceSerial keep
        ' whatever values the class already holds.
        If (Modelo.EndsWith("DUPLEX")) Then

            IsDuplex = True
            Dim partnumber As String()

            ' Parts 0, 1 and 2 become model, name and serial, so the name cannot contain a dot. A
            ' value like "MF418.DUPLEX" has only two parts, and indexing part 2 throws
            ' IndexOutOfRangeException outside any Try, so the exception reaches the caller.
            partnumber = (Modelo.Split("."))
            Modelo = partnumber(0)
            ' These are class fields, so the values stay set after the call and feed every report
            ' line and SaveInventoryReport.
            _deviceSerial = partnumber(2)

            _deviceName = partnumber(1)

        End If

        ' A blank or whitespace-only Serial skips the branch with no log entry.
        If (Modelo.Equals("MF418") And Not Serial.Trim() = String.Empty) Then

            Try

                BlackPrints = 0
                fullcolor_prints = 0
                singlecolor_prints = 0
                black_prints = 0
                color = 0

                Fullcolor_copys = 0
                Singlecolor_copys = 0
                Black_copys = 0

                ' The timestamp layout comes from a stored pattern in ResourceStrings; the file
                ' name below reads DateTime.Now again with a different pattern.
                DataAtuals = Format(DateTime.Now, ResourceStrings.GetString(82439080))

                'Make the webClient Object
                Dim myString As String
                ' An unreachable host or an HTTP error status makes DownloadString throw before
                ' the temporary file exists. Control then goes straight to the outer Catch, so
                ' nothing is recorded for the device.
                Using client As New System.Net.WebClient()
                'Make the webClient Object

                'Download the data 

                myString = client.DownloadString("http://" + Endereco + "/devices/deviceinformation.xml")
                'Close the connection.
                client.Dispose()
                End Using
                'Close the connection.

                'Write the data to the file...
                checaSeExisteDir = System.IO.Directory.Exists(My.Application.Info.DirectoryPath + "\" + "Prints")
                ' The Prints folder under the application directory is created on first use, so
                ' WriteAllText below has a folder to write into.
                If (checaSeExisteDir.Equals(False)) Then
                    System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath + "\" + "Prints")
                End If


                ' The path has the form Prints\<address>Data<time>.xml: the address is used as is,
                ' followed by a second timestamp in another stored format.
                nomedoarquivo = My.Application.Info.DirectoryPath + "\" + "Prints" + "\" + Endereco + "Data" + Format(DateTime.Now, ResourceStrings.GetString(82374233)) + ".xml"


                Try
                ' Every "xmlns=" and then every "dd:" substring is removed from the whole text
                ' before saving. The node names queried below carry no prefix and use no namespace
                ' manager, so they depend on this stripping.
                System.IO.File.WriteAllText(nomedoarquivo, myString.Replace("xmlns=", String.Empty).Replace("dd:", String.Empty))

                'Write the data to the file...
                'open the xml file
                docxml = New System.Xml.XmlDocument()
                ' With no resolver, external DTDs or entities referenced by the device's XML are
                ' not fetched while loading.
                docxml.XmlResolver = Nothing
                ' The document is loaded from the file just written rather than from the string,
                ' so the saved copy and the parsed document are the same text.
                docxml.Load(nomedoarquivo)


                ' Each counter is read by a three-level path: the FirmwareInformation root, a
                ' group element and a counter element, with the last two names taken from
                ' ResourceStrings. If an element is absent, SelectSingleNode returns Nothing and
                ' the next member access throws. Non-numeric text makes CInt throw. In both cases
                ' control jumps to Finally and then to the outer Catch before any report line is
                ' added.
                BlackPrints = CInt(docxml.SelectSingleNode("FirmwareInformation").SelectSingleNode(ResourceStrings.GetString(82390421)).SelectSingleNode(ResourceStrings.GetString(82390399)).InnerText)
                fullcolor_prints = CInt(docxml.SelectSingleNode("FirmwareInformation").SelectSingleNode(ResourceStrings.GetString(82390421)).SelectSingleNode(ResourceStrings.GetString(82390371)).InnerText)
                singlecolor_prints = CInt(docxml.SelectSingleNode("FirmwareInformation").SelectSingleNode(ResourceStrings.GetString(82390421)).SelectSingleNode(ResourceStrings.GetString(82390356)).InnerText)
                Black_copys = CInt(docxml.SelectSingleNode("FirmwareInformation").SelectSingleNode(ResourceStrings.GetString(82390421)).SelectSingleNode(ResourceStrings.GetString(82390328)).InnerText)
                ' The first four reads share one group element; this read and the remaining three
                ' each use their own group.
                black_prints = CInt(docxml.SelectSingleNode("FirmwareInformation").SelectSingleNode(ResourceStrings.GetString(82390303)).SelectSingleNode(ResourceStrings.GetString(82390276)).InnerText)
                Singlecolor_copys = CInt(docxml.SelectSingleNode("FirmwareInformation").SelectSingleNode(ResourceStrings.GetString(82390724)).SelectSingleNode(ResourceStrings.GetString(82390698)).InnerText)
                Fullcolor_copys = CInt(docxml.SelectSingleNode("FirmwareInformation").SelectSingleNode(ResourceStrings.GetString(82390672)).SelectSingleNode(ResourceStrings.GetString(82390659)).InnerText)
                ' color gets its own report line in every branch, including MF446X.
                color = CInt(docxml.SelectSingleNode("FirmwareInformation").SelectSingleNode(ResourceStrings.GetString(82390775)).SelectSingleNode(ResourceStrings.GetString(82390738)).InnerText)

                ' Each line joins device name, device serial, timestamp and Serial with commas,
                ' then appends a stored label and the value with nothing between them. This first
                ' value is a sum: BlackPrints 1200 and Black_copys 300 give 1500.
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DataAtuals & "," & Serial & ResourceStrings.GetString(82436922) & CStr(BlackPrints + Black_copys))
                ' The following lines each report one counter unchanged, appended to the shared
                ' list in this order.
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DataAtuals & "," & Serial & ResourceStrings.GetString(82443894) & CStr(fullcolor_prints))
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DataAtuals & "," & Serial & ResourceStrings.GetString(82443870) & CStr(singlecolor_prints))
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DataAtuals & "," & Serial & ResourceStrings.GetString(82437526) & CStr(black_prints))
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DataAtuals & "," & Serial & ResourceStrings.GetString(82437499) & CStr(Singlecolor_copys))
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DataAtuals & "," & Serial & ResourceStrings.GetString(82437485) & CStr(Fullcolor_copys))
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DataAtuals & "," & Serial & ResourceStrings.GetString(82437538) & CStr(color))
                ' The last line repeats BlackPrints alone, so it also appears apart from the sum
                ' in the first line.
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DataAtuals & "," & Serial & ResourceStrings.GetString(82443833) & CStr(BlackPrints))

                Finally
                    ' Runs whether parsing succeeded or failed, so the temporary copy is removed
                    ' in both cases. File.Delete does not throw when the file is absent.
                    System.IO.File.Delete(nomedoarquivo)
                End Try

                ' Reached only when all eight counters were read, because any earlier failure
                ' jumps to the Catch. It passes the shared name and serial, timestamp, model,
                ' Serial and address. The other text arguments are empty, plus the literal "1" and
                ' two stored strings.
                SaveInventoryReport(_deviceName, _deviceSerial, DataAtuals, ResourceStrings.GetString(82390056), Modelo, Serial, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, Endereco, String.Empty, "1", ResourceStrings.GetString(82437233))

                ' Called after the inventory record with the same timestamp, model and address, so
                ' both outputs describe the same poll.
                WriteXmlDataCanonWeb(Serial, ResourceStrings.GetString(82390056), Modelo, DataAtuals, Endereco)

                ' Only the DUPLEX form of Modelo shows the counters in a message box, again with
                ' BlackPrints plus Black_copys first. Otherwise the poll shows nothing on screen.
                If (IsDuplex.Equals(True)) Then

                    MsgBox("Total de pages " & CStr(BlackPrints + Black_copys) & vbTab _
                                       & "Full Color " & CStr(fullcolor_prints) & vbTab _
                                       & "Color " & CStr(singlecolor_prints) & vbTab _
                                       & "Black " & CStr(black_prints) _
                                       & ResourceStrings.GetString(82555287) & CStr(Black_copys) _
                                       & ResourceStrings.GetString(82555271) & CStr(Singlecolor_copys) _
                                       & ResourceStrings.GetString(82555250) & CStr(Fullcolor_copys) _
                                       & ResourceStrings.GetString(82555232) & CStr(color) _
                                       & ResourceStrings.GetString(82555217) & CStr(BlackPrints) _
                                       & ResourceStrings.GetString(82411457) _
                                       , vbOKOnly)
                End If

            Catch ex As Exception

                ' Failures from the download, the file, the XML reads and the two recording calls
                ' all land here. The user sees them only in DUPLEX mode.
                If (IsDuplex.Equals(True)) Then

                    MsgBox(" Erro: " & ex.Message, vbOKOnly)

                End If

                ' Every failure is logged with the device address and is not rethrown, so the
                ' method returns normally after a failed poll.
                _logger.TraceLog("Canon Web Copy,Print and Scan error: " & Endereco, " " & ex.Message)

            End Try

        End If

        ' Same steps as the MF418 branch: same URL, temporary file, counter paths, eight report
        ' lines and recording calls.
        If (Modelo.Equals("MF426DW") And Not Serial.Trim() = String.Empty) Then

            Try

                BlackPrints = 0
                fullcolor_prints = 0
                singlecolor_prints = 0
                black_prints = 0
                color = 0

                Fullcolor_copys = 0
                Singlecolor_copys = 0
                Black_copys = 0

                DataAtuals = Format(DateTime.Now, ResourceStrings.GetString(82439080))

                'Make the webClient Object
                Dim myString As String
                Using client As New System.Net.WebClient()
                'Make the webClient Object

                'Download the data 
                myString = client.DownloadString("http://" + Endereco + "/devices/deviceinformation.xml")

                'Close the connection.
                client.Dispose()
                End Using
                'Close the connection.

                'Write the data to the file...
                checaSeExisteDir = System.IO.Directory.Exists(My.Application.Info.DirectoryPath + "\" + "Prints")
                If (checaSeExisteDir.Equals(False)) Then
                    System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath + "\" + "Prints")
                End If


                nomedoarquivo = My.Application.Info.DirectoryPath + "\" + "Prints" + "\" + Endereco + "Data" + Format(DateTime.Now, ResourceStrings.GetString(82374233)) + ".xml"


                Try
                System.IO.File.WriteAllText(nomedoarquivo, myString.Replace("xmlns=", String.Empty).Replace("dd:", String.Empty))

                'Write the data to the file...
                'open the xml file
                docxml = New System.Xml.XmlDocument()
                docxml.XmlResolver = Nothing
                docxml.Load(nomedoarquivo)


                ' The counter paths are identical to the MF418 branch, so any change to the device
                ' XML layout must be repeated in every branch.
                BlackPrints = CInt(docxml.SelectSingleNode("FirmwareInformation").SelectSingleNode(ResourceStrings.GetString(82390421)).SelectSingleNode(ResourceStrings.GetString(82390399)).InnerText)
                fullcolor_prints = CInt(docxml.SelectSingleNode("FirmwareInformation").SelectSingleNode(ResourceStrings.GetString(82390421)).SelectSingleNode(ResourceStrings.GetString(82390371)).InnerText)
                singlecolor_prints = CInt(docxml.SelectSingleNode("FirmwareInformation").SelectSingleNode(ResourceStrings.GetString(82390421)).SelectSingleNode(ResourceStrings.GetString(82390356)).InnerText)
                Black_copys = CInt(docxml.SelectSingleNode("FirmwareInformation").SelectSingleNode(ResourceStrings.GetString(82390421)).SelectSingleNode(ResourceStrings.GetString(82390328)).InnerText)
                black_prints = CInt(docxml.SelectSingleNode("FirmwareInformation").SelectSingleNode(ResourceStrings.GetString(82390303)).SelectSingleNode(ResourceStrings.GetString(82390276)).InnerText)
                Singlecolor_copys = CInt(docxml.SelectSingleNode("FirmwareInformation").SelectSingleNode(ResourceStrings.GetString(82390724)).SelectSingleNode(ResourceStrings.GetString(82390698)).InnerText)
                Fullcolor_copys = CInt(docxml.SelectSingleNode("FirmwareInformation").SelectSingleNode(ResourceStrings.GetString(82390672)).SelectSingleNode(ResourceStrings.GetString(82390659)).InnerText)
                color = CInt(docxml.SelectSingleNode("FirmwareInformation").SelectSingleNode(ResourceStrings.GetString(82390775)).SelectSingleNode(ResourceStrings.GetString(82390738)).InnerText)

                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DataAtuals & "," & Serial & ResourceStrings.GetString(82436922) & CStr(BlackPrints + Black_copys))
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DataAtuals & "," & Serial & ResourceStrings.GetString(82443894) & CStr(fullcolor_prints))
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DataAtuals & "," & Serial & ResourceStrings.GetString(82443870) & CStr(singlecolor_prints))
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DataAtuals & "," & Serial & ResourceStrings.GetString(82437526) & CStr(black_prints))
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DataAtuals & "," & Serial & ResourceStrings.GetString(82437499) & CStr(Singlecolor_copys))
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DataAtuals & "," & Serial & ResourceStrings.GetString(82437485) & CStr(Fullcolor_copys))
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DataAtuals & "," & Serial & ResourceStrings.GetString(82437538) & CStr(color))
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DataAtuals & "," & Serial & ResourceStrings.GetString(82443833) & CStr(BlackPrints))

                Finally
                    ' The temporary copy is deleted on both success and failure, as in the first
                    ' branch.
                    System.IO.File.Delete(nomedoarquivo)
                End Try

                SaveInventoryReport(_deviceName, _deviceSerial, DataAtuals, ResourceStrings.GetString(82390056), Modelo, Serial, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, Endereco, String.Empty, "1", ResourceStrings.GetString(82437233))

                WriteXmlDataCanonWeb(Serial, ResourceStrings.GetString(82390056), Modelo, DataAtuals, Endereco)

                If (IsDuplex.Equals(True)) Then

                    MsgBox("Total de pages " & CStr(BlackPrints + Black_copys) & vbTab _
                                       & "Full Color " & CStr(fullcolor_prints) & vbTab _
                                       & "Color " & CStr(singlecolor_prints) & vbTab _
                                       & "Black " & CStr(black_prints) _
                                       & ResourceStrings.GetString(82555287) & CStr(Black_copys) _
                                       & ResourceStrings.GetString(82555271) & CStr(Singlecolor_copys) _
                                       & ResourceStrings.GetString(82555250) & CStr(Fullcolor_copys) _
                                       & ResourceStrings.GetString(82555232) & CStr(color) _
                                       & ResourceStrings.GetString(82555217) & CStr(BlackPrints) _
                                       & ResourceStrings.GetString(82411457) _
                                       , vbOKOnly)
                End If

            Catch ex As Exception

                If (IsDuplex.Equals(True)) Then

                    MsgBox(" Erro: " & ex.Message, vbOKOnly)

                End If

                _logger.TraceLog("Canon Web Copy,Print and Scan error: " & Endereco, " " & ex.Message)

            End Try

        End If


        ' MF446X reads all eight counters like the other branches, so its XML must still contain
        ' every path. It reports only five of them and passes a different final string to
        ' SaveInventoryReport.
        If (Modelo.Equals("MF446X") And Not Serial.Trim() = String.Empty) Then

            Try

                BlackPrints = 0
                fullcolor_prints = 0
                singlecolor_prints = 0
                black_prints = 0
                color = 0

                Fullcolor_copys = 0
                Singlecolor_copys = 0
                Black_copys = 0

                DataAtuals = Format(DateTime.Now, ResourceStrings.GetString(82439080))

                'Make the webClient Object
                Dim myString As String
                Using client As New System.Net.WebClient()
                'Make the webClient Object

                'Download the data 
                myString = client.DownloadString("http://" + Endereco + "/devices/deviceinformation.xml")

                'Close the connection.
                client.Dispose()
                End Using
                'Close the connection.

                'Write the data to the file...
                checaSeExisteDir = System.IO.Directory.Exists(My.Application.Info.DirectoryPath + "\" + "Prints")
                If (checaSeExisteDir.Equals(False)) Then
                    System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath + "\" + "Prints")
                End If


                nomedoarquivo = My.Application.Info.DirectoryPath + "\" + "Prints" + "\" + Endereco + "Data" + Format(DateTime.Now, ResourceStrings.GetString(82374233)) + ".xml"

                Try
                ' Same namespace stripping as the other branches; the unprefixed paths below
                ' depend on it.
                System.IO.File.WriteAllText(nomedoarquivo, myString.Replace("xmlns=", String.Empty).Replace("dd:", String.Empty))

                'Write the data to the file...
                'open the xml file
                docxml = New System.Xml.XmlDocument()
                docxml.XmlResolver = Nothing
                docxml.Load(nomedoarquivo)


                BlackPrints = CInt(docxml.SelectSingleNode("FirmwareInformation").SelectSingleNode(ResourceStrings.GetString(82390421)).SelectSingleNode(ResourceStrings.GetString(82390399)).InnerText)
                fullcolor_prints = CInt(docxml.SelectSingleNode("FirmwareInformation").SelectSingleNode(ResourceStrings.GetString(82390421)).SelectSingleNode(ResourceStrings.GetString(82390371)).InnerText)
                singlecolor_prints = CInt(docxml.SelectSingleNode("FirmwareInformation").SelectSingleNode(ResourceStrings.GetString(82390421)).SelectSingleNode(ResourceStrings.GetString(82390356)).InnerText)
                Black_copys = CInt(docxml.SelectSingleNode("FirmwareInformation").SelectSingleNode(ResourceStrings.GetString(82390421)).SelectSingleNode(ResourceStrings.GetString(82390328)).InnerText)
                black_prints = CInt(docxml.SelectSingleNode("FirmwareInformation").SelectSingleNode(ResourceStrings.GetString(82390303)).SelectSingleNode(ResourceStrings.GetString(82390276)).InnerText)
                Singlecolor_copys = CInt(docxml.SelectSingleNode("FirmwareInformation").SelectSingleNode(ResourceStrings.GetString(82390724)).SelectSingleNode(ResourceStrings.GetString(82390698)).InnerText)
                Fullcolor_copys = CInt(docxml.SelectSingleNode("FirmwareInformation").SelectSingleNode(ResourceStrings.GetString(82390672)).SelectSingleNode(ResourceStrings.GetString(82390659)).InnerText)
                color = CInt(docxml.SelectSingleNode("FirmwareInformation").SelectSingleNode(ResourceStrings.GetString(82390775)).SelectSingleNode(ResourceStrings.GetString(82390738)).InnerText)

                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DataAtuals & "," & Serial & ResourceStrings.GetString(82436922) & CStr(BlackPrints + Black_copys))
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DataAtuals & "," & Serial & ResourceStrings.GetString(82443894) & CStr(fullcolor_prints))
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DataAtuals & "," & Serial & ResourceStrings.GetString(82443870) & CStr(singlecolor_prints))
                ' black_prints, Singlecolor_copys and Fullcolor_copys are read but not added to
                ' the report in this branch, though the DUPLEX message box still shows them.
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DataAtuals & "," & Serial & ResourceStrings.GetString(82437538) & CStr(color))
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DataAtuals & "," & Serial & ResourceStrings.GetString(82443833) & CStr(BlackPrints))

                Finally
                    System.IO.File.Delete(nomedoarquivo)
                End Try

                ' The last argument is ResourceStrings 82439333 here, where the other three
                ' branches pass 82437233.
                SaveInventoryReport(_deviceName, _deviceSerial, DataAtuals, ResourceStrings.GetString(82390056), Modelo, Serial, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, Endereco, String.Empty, "1", ResourceStrings.GetString(82439333))

                WriteXmlDataCanonWeb(Serial, ResourceStrings.GetString(82390056), Modelo, DataAtuals, Endereco)

                If (IsDuplex.Equals(True)) Then

                    MsgBox("Total de pages " & CStr(BlackPrints + Black_copys) & vbTab _
                                       & "Full Color " & CStr(fullcolor_prints) & vbTab _
                                       & "Color " & CStr(singlecolor_prints) & vbTab _
                                       & "Black " & CStr(black_prints) _
                                       & ResourceStrings.GetString(82555287) & CStr(Black_copys) _
                                       & ResourceStrings.GetString(82555271) & CStr(Singlecolor_copys) _
                                       & ResourceStrings.GetString(82555250) & CStr(Fullcolor_copys) _
                                       & ResourceStrings.GetString(82555232) & CStr(color) _
                                       & ResourceStrings.GetString(82555217) & CStr(BlackPrints) _
                                       & ResourceStrings.GetString(82411457) _
                                       , vbOKOnly)
                End If

            Catch ex As Exception

                If (IsDuplex.Equals(True)) Then

                    MsgBox(" Erro: " & ex.Message, vbOKOnly)

                End If

                _logger.TraceLog("Canon Web Copy,Print and Scan error: " & Endereco, " " & ex.Message)

            End Try

        End If


        ' MF421DW matches the MF418 branch step for step, including all eight report lines; only
        ' its log prefix differs.
        If (Modelo.Equals("MF421DW") And Not Serial.Trim() = String.Empty) Then

            Try

                BlackPrints = 0
                fullcolor_prints = 0
                singlecolor_prints = 0
                black_prints = 0
                color = 0

                Fullcolor_copys = 0
                Singlecolor_copys = 0
                Black_copys = 0

                DataAtuals = Format(DateTime.Now, ResourceStrings.GetString(82439080))

                'Make the webClient Object
                Dim myString As String
                Using client As New System.Net.WebClient()
                'Make the webClient Object

                'Download the data 
                myString = client.DownloadString("http://" + Endereco + "/devices/deviceinformation.xml")

                'Close the connection.
                client.Dispose()
                End Using
                'Close the connection.

                'Write the data to the file...
                checaSeExisteDir = System.IO.Directory.Exists(My.Application.Info.DirectoryPath + "\" + "Prints")
                If (checaSeExisteDir.Equals(False)) Then
                    System.IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath + "\" + "Prints")
                End If


                ' Same temporary path scheme as the other branches. Because the branches are
                ' exclusive, at most one such file is created per call.
                nomedoarquivo = My.Application.Info.DirectoryPath + "\" + "Prints" + "\" + Endereco + "Data" + Format(DateTime.Now, ResourceStrings.GetString(82374233)) + ".xml"

                Try
                System.IO.File.WriteAllText(nomedoarquivo, myString.Replace("xmlns=", String.Empty).Replace("dd:", String.Empty))

                'Write the data to the file...
                'open the xml file
                docxml = New System.Xml.XmlDocument()
                docxml.XmlResolver = Nothing
                docxml.Load(nomedoarquivo)


                BlackPrints = CInt(docxml.SelectSingleNode("FirmwareInformation").SelectSingleNode(ResourceStrings.GetString(82390421)).SelectSingleNode(ResourceStrings.GetString(82390399)).InnerText)
                fullcolor_prints = CInt(docxml.SelectSingleNode("FirmwareInformation").SelectSingleNode(ResourceStrings.GetString(82390421)).SelectSingleNode(ResourceStrings.GetString(82390371)).InnerText)
                singlecolor_prints = CInt(docxml.SelectSingleNode("FirmwareInformation").SelectSingleNode(ResourceStrings.GetString(82390421)).SelectSingleNode(ResourceStrings.GetString(82390356)).InnerText)
                Black_copys = CInt(docxml.SelectSingleNode("FirmwareInformation").SelectSingleNode(ResourceStrings.GetString(82390421)).SelectSingleNode(ResourceStrings.GetString(82390328)).InnerText)
                black_prints = CInt(docxml.SelectSingleNode("FirmwareInformation").SelectSingleNode(ResourceStrings.GetString(82390303)).SelectSingleNode(ResourceStrings.GetString(82390276)).InnerText)
                Singlecolor_copys = CInt(docxml.SelectSingleNode("FirmwareInformation").SelectSingleNode(ResourceStrings.GetString(82390724)).SelectSingleNode(ResourceStrings.GetString(82390698)).InnerText)
                Fullcolor_copys = CInt(docxml.SelectSingleNode("FirmwareInformation").SelectSingleNode(ResourceStrings.GetString(82390672)).SelectSingleNode(ResourceStrings.GetString(82390659)).InnerText)
                color = CInt(docxml.SelectSingleNode("FirmwareInformation").SelectSingleNode(ResourceStrings.GetString(82390775)).SelectSingleNode(ResourceStrings.GetString(82390738)).InnerText)

                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DataAtuals & "," & Serial & ResourceStrings.GetString(82436922) & CStr(BlackPrints + Black_copys))
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DataAtuals & "," & Serial & ResourceStrings.GetString(82443894) & CStr(fullcolor_prints))
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DataAtuals & "," & Serial & ResourceStrings.GetString(82443870) & CStr(singlecolor_prints))
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DataAtuals & "," & Serial & ResourceStrings.GetString(82437526) & CStr(black_prints))
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DataAtuals & "," & Serial & ResourceStrings.GetString(82437499) & CStr(Singlecolor_copys))
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DataAtuals & "," & Serial & ResourceStrings.GetString(82437485) & CStr(Fullcolor_copys))
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DataAtuals & "," & Serial & ResourceStrings.GetString(82437538) & CStr(color))
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DataAtuals & "," & Serial & ResourceStrings.GetString(82443833) & CStr(BlackPrints))

                Finally
                    System.IO.File.Delete(nomedoarquivo)
                End Try

                SaveInventoryReport(_deviceName, _deviceSerial, DataAtuals, ResourceStrings.GetString(82390056), Modelo, Serial, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, Endereco, String.Empty, "1", ResourceStrings.GetString(82437233))

                WriteXmlDataCanonWeb(Serial, ResourceStrings.GetString(82390056), Modelo, DataAtuals, Endereco)

                If (IsDuplex.Equals(True)) Then

                    MsgBox("Total de pages " & CStr(BlackPrints + Black_copys) & vbTab _
                                       & "Full Color " & CStr(fullcolor_prints) & vbTab _
                                       & "Color " & CStr(singlecolor_prints) & vbTab _
                                       & "Black " & CStr(black_prints) _
                                       & ResourceStrings.GetString(82555287) & CStr(Black_copys) _
                                       & ResourceStrings.GetString(82555271) & CStr(Singlecolor_copys) _
                                       & ResourceStrings.GetString(82555250) & CStr(Fullcolor_copys) _
                                       & ResourceStrings.GetString(82555232) & CStr(color) _
                                       & ResourceStrings.GetString(82555217) & CStr(BlackPrints) _
                                       & ResourceStrings.GetString(82411457) _
                                       , vbOKOnly)
                End If

            Catch ex As Exception

                If (IsDuplex.Equals(True)) Then

                    MsgBox(" Erro: " & ex.Message, vbOKOnly)

                End If

                ' The log prefix here comes from ResourceStrings rather than the literal used by
                ' the other branches; the address and message follow as elsewhere.
                _logger.TraceLog(ResourceStrings.GetString(82555604) & Endereco, " " & ex.Message)

            End Try

        End If

    End Sub

#End Region

End Class
