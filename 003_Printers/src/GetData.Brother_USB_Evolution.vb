' Reads printer counter reports that are dropped as files under the application directory and
' turns each into the same set of outputs: an XML entry through WriteXmlDataUSB, text lines in the
' shared _reportLines list, an inventory row through SaveInventoryReport and, in one path,
' AddSupplyReadings. Brother_USB_Evolution scans two fixed files for serial, model, total and
' address lines, each identified by its prefix. Brother_USB_New first tries an XML summary read by
' LerResumoXmlBrother and, failing that, walks a subdirectory whose files can each describe
' several printers. Brother_USB_Xml pulls values from another file with GetRegex, and
' Brother_USB_New hands off to it for one serial and partner combination. Source files are deleted
' after their data is recorded, so the next run does not read them again.
Imports System.IO

Partial Public Class GetData

#Region "Impresoras Brother USB"

    ''' <summary>
    ''' Runs the same parse-and-record block for two fixed report files in turn, skipping any file
    ''' that is absent. A file is recorded only when serial, model and a positive total were all
    ''' found; otherwise it stays on disk and is parsed again on the next call. An exception outside
    ''' the inner Try blocks jumps to the outer handler and abandons any remaining work, including
    ''' the second file.
    ''' </summary>
    Public Sub Brother_USB_Evolution(ByVal Parceiro As String, ByVal Cliente As String)
        Try
            If File.Exists(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82556953)) = True Then

                ' Each block clears _reportLines, so when both files exist and both succeed, the
                ' list ends up holding only the line from the second file.
                _reportLines.Clear()

                ' All lines are loaded first so that the four scans below can each walk the whole
                ' file independently and stop at their own first match.
                Dim linhas_saida As ArrayList = New ArrayList()
                linhas_saida.Clear()

                Dim NumeroSerio As String = String.Empty
                Dim ModeloImpressora As String = String.Empty
                ' Zero doubles as the "not found" marker, because the recording gate further down
                ' requires a total greater than zero.
                Dim TotalImprimido As Integer = 0

                ' Nothing assigns zz after this line, so AddSupplyReadings receives 0 for that
                ' argument.
                Dim zz As Integer = 0

                ' One timestamp is taken per file and reused for the XML entry, the report line
                ' and the inventory row so that all three match.
                Dim dtExec As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))

                Dim ipAdr As String = String.Empty

                Dim sw As StreamReader
                sw = New StreamReader(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82556953))
                Dim str As String = sw.ReadLine()

                ' ReadLine returns Nothing only at end of file, so empty lines are kept as empty
                ' strings rather than ending the loop.
                While str IsNot Nothing
                    linhas_saida.Add(str)
                    str = sw.ReadLine()
                End While

                sw.Close()

                ' Exit For makes only the first line with this prefix count; later lines with the
                ' same prefix are ignored.
                For i = 0 To linhas_saida.Count - 1

                    If linhas_saida(i).ToString().StartsWith(ResourceStrings.GetString(82557571)) = True Then

                        ' Two substrings are removed and the line is trimmed and split on commas,
                        ' and the serial is then taken from index 1. A matching line with no comma
                        ' yields a one-element array, so xIP(1) throws and the outer handler
                        ' abandons both files.
                        Dim xIP As String() = linhas_saida(i).ToString().Replace(ResourceStrings.GetString(82414433), String.Empty).Replace(ResourceStrings.GetString(82391832), String.Empty).Trim().Split(","c)
                        ' The stored serial is the extracted field with a fixed resource prefix
                        ' placed in front of it.
                        NumeroSerio = ResourceStrings.GetString(82557422) + xIP(1).Trim()
                        _logger.TraceLog(ResourceStrings.GetString(82552454), ResourceStrings.GetString(82557557) + NumeroSerio)

                        Exit For

                    End If

                Next

                For i = 0 To linhas_saida.Count - 1

                    If linhas_saida(i).ToString().StartsWith(ResourceStrings.GetString(82414828)) Then

                        ' The model is the second comma field of the first line with this prefix,
                        ' after one substring is stripped.
                        Dim xSerial As String() = linhas_saida(i).ToString().Replace(ResourceStrings.GetString(82414433), String.Empty).Trim().Split(","c)
                        ModeloImpressora = xSerial(1).Trim()
                        _logger.TraceLog(ResourceStrings.GetString(82552454), ResourceStrings.GetString(82557521) + ModeloImpressora)

                        Exit For

                    End If

                Next

                For i = 0 To linhas_saida.Count - 1

                    If linhas_saida(i).ToString().StartsWith(ResourceStrings.GetString(82557501)) Then

                        ' The total is read from index 4, the fifth comma field. For example, a
                        ' line split into "p", "a", "b", "c", " 1234" gives " 1234", which is
                        ' trimmed to 1234.
                        Dim xPagesAll As String() = linhas_saida(i).ToString().Replace(ResourceStrings.GetString(82414433), String.Empty).Trim().Split(","c)
                        Try
                            ' The trimmed String is converted implicitly to Integer. A missing
                            ' fifth field or non-numeric text throws, which is logged here and
                            ' leaves the total at 0, and that zero later blocks recording for this
                            ' file.
                            TotalImprimido = xPagesAll(4).Trim()
                        Catch ex As Exception
                            _logger.TraceLog(ResourceStrings.GetString(82552454), ResourceStrings.GetString(82557486) + ex.Message)
                            TotalImprimido = 0
                        End Try

                        _logger.TraceLog(ResourceStrings.GetString(82552454), ResourceStrings.GetString(82557949) + CStr(TotalImprimido))
                        Exit For

                    End If

                Next

                For i = 0 To linhas_saida.Count - 1

                    If linhas_saida(i).ToString().StartsWith(ResourceStrings.GetString(82557918)) Then

                        ' The stored address is the whole matching line with one substring
                        ' removed. Only the logged copy also has a second substring stripped, so
                        ' AddSupplyReadings gets the version that still contains it.
                        ipAdr = linhas_saida(i).ToString().Replace(ResourceStrings.GetString(82414433), String.Empty).Trim()
                        _logger.TraceLog(ResourceStrings.GetString(82552454), ResourceStrings.GetString(82557894) + ipAdr.Replace(ResourceStrings.GetString(82557856), String.Empty))
                        Exit For

                    End If

                Next

                ' All three conditions must hold. For example, a file whose total field failed to
                ' parse leaves TotalImprimido at 0, so nothing is written and the file is kept.
                If NumeroSerio <> String.Empty And ModeloImpressora <> String.Empty And TotalImprimido > 0 Then
                    WriteXmlDataUSB(ModeloImpressora, ResourceStrings.GetString(82391832), NumeroSerio, dtExec)
                    ' The report line joins partner, client, timestamp and model with one
                    ' separator, then appends the total after a second one.
                    _reportLines.Add(Parceiro + ResourceStrings.GetString(82438990) + Cliente + ResourceStrings.GetString(82438990) + dtExec + ResourceStrings.GetString(82438990) + ModeloImpressora + ResourceStrings.GetString(82436922) + CStr(TotalImprimido))
                    SaveInventoryReport(Parceiro, Cliente, dtExec, ResourceStrings.GetString(82391832), NumeroSerio, ModeloImpressora, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name + ResourceStrings.GetString(82553817), String.Empty, ResourceStrings.GetString(82439336), ResourceStrings.GetString(82439333))
                    ' Of the three methods, this is the only path that passes the readings to
                    ' AddSupplyReadings, together with the address found above.
                    AddSupplyReadings(NumeroSerio, ModeloImpressora, TotalImprimido, zz, ipAdr)
                    Try
                        ' Deleting after recording keeps the next call from reporting the same
                        ' counters again. If the delete fails it is only logged, so the file is
                        ' parsed and recorded again on the next call.
                        My.Computer.FileSystem.DeleteFile(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82556953))
                    Catch ex As Exception
                        _logger.TraceLog(ResourceStrings.GetString(82552454), ResourceStrings.GetString(82557835) + ex.Message)
                    End Try

                End If

            End If

            ' The second file goes through the identical sequence with its own local variables, so
            ' nothing carries over from the first block except what was already written out.
            If File.Exists(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82557253)).Equals(True) Then

                ' Clearing here discards the line the first block may have just added.
                _reportLines.Clear()

                Dim linhas_saida As ArrayList = New ArrayList()
                linhas_saida.Clear()

                Dim NumeroSerio As String = String.Empty
                Dim ModeloImpressora As String = String.Empty
                Dim TotalImprimido As Integer = 0

                Dim zz As Integer = 0

                Dim dtExec As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))

                Dim ipAdr As String = String.Empty

                Dim sw As StreamReader
                sw = New StreamReader(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82557253))
                Dim str As String = sw.ReadLine()

                While str IsNot Nothing
                    linhas_saida.Add(str)
                    str = sw.ReadLine()
                End While

                sw.Close()

                For i = 0 To linhas_saida.Count - 1

                    ' The same prefix and first-match rules as the first block apply here,
                    ' including the exception when a matching line has no comma.
                    If linhas_saida(i).ToString().StartsWith(ResourceStrings.GetString(82557571)) = True Then

                        Dim xIP As String() = linhas_saida(i).ToString().Replace(ResourceStrings.GetString(82414433), String.Empty).Replace(ResourceStrings.GetString(82391832), String.Empty).Trim().Split(","c)
                        NumeroSerio = ResourceStrings.GetString(82557422) + xIP(1).Trim()
                        _logger.TraceLog(ResourceStrings.GetString(82552454), ResourceStrings.GetString(82557557) + NumeroSerio)

                        Exit For

                    End If

                Next

                For i = 0 To linhas_saida.Count - 1

                    If linhas_saida(i).ToString().StartsWith(ResourceStrings.GetString(82414828)) Then

                        Dim xSerial As String() = linhas_saida(i).ToString().Replace(ResourceStrings.GetString(82414433), String.Empty).Trim().Split(","c)
                        ModeloImpressora = xSerial(1).Trim()
                        _logger.TraceLog(ResourceStrings.GetString(82552454), ResourceStrings.GetString(82557521) + ModeloImpressora)

                        Exit For

                    End If

                Next

                For i = 0 To linhas_saida.Count - 1

                    If linhas_saida(i).ToString().StartsWith(ResourceStrings.GetString(82557501)) Then

                        ' As in the first block, index 4 is the counter, and a failed conversion
                        ' leaves 0, which prevents the file from being recorded or deleted.
                        Dim xPagesAll As String() = linhas_saida(i).ToString().Replace(ResourceStrings.GetString(82414433), String.Empty).Trim().Split(","c)
                        Try
                            TotalImprimido = xPagesAll(4).Trim()
                        Catch ex As Exception
                            _logger.TraceLog(ResourceStrings.GetString(82552454), ResourceStrings.GetString(82557486) + ex.Message)
                            TotalImprimido = 0
                        End Try

                        _logger.TraceLog(ResourceStrings.GetString(82552454), ResourceStrings.GetString(82557949) + CStr(TotalImprimido))
                        Exit For

                    End If

                Next

                For i = 0 To linhas_saida.Count - 1

                    If linhas_saida(i).ToString().StartsWith(ResourceStrings.GetString(82557918)) Then

                        ipAdr = linhas_saida(i).ToString().Replace(ResourceStrings.GetString(82414433), String.Empty).Trim()
                        _logger.TraceLog(ResourceStrings.GetString(82552454), ResourceStrings.GetString(82557894) + ipAdr.Replace(ResourceStrings.GetString(82557856), String.Empty))
                        Exit For

                    End If

                Next

                ' The same three-part gate applies, so an incomplete second file stays on disk for
                ' the next call.
                If NumeroSerio <> String.Empty And ModeloImpressora <> String.Empty And TotalImprimido > 0 Then
                    WriteXmlDataUSB(ModeloImpressora, ResourceStrings.GetString(82391832), NumeroSerio, dtExec)
                    _reportLines.Add(Parceiro + ResourceStrings.GetString(82438990) + Cliente + ResourceStrings.GetString(82438990) + dtExec + ResourceStrings.GetString(82438990) + ModeloImpressora + ResourceStrings.GetString(82436922) + CStr(TotalImprimido))
                    SaveInventoryReport(Parceiro, Cliente, dtExec, ResourceStrings.GetString(82391832), NumeroSerio, ModeloImpressora, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name + ResourceStrings.GetString(82553817), String.Empty, ResourceStrings.GetString(82439336), ResourceStrings.GetString(82439333))
                    AddSupplyReadings(NumeroSerio, ModeloImpressora, TotalImprimido, zz, ipAdr)

                    Try
                        ' A failed delete is only logged, so this file will be read again on the
                        ' next call.
                        My.Computer.FileSystem.DeleteFile(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82557253))
                    Catch ex As Exception
                        _logger.TraceLog(ResourceStrings.GetString(82552454), ResourceStrings.GetString(82557835) + ex.Message)
                    End Try

                End If

            End If

        Catch ex As Exception
            ' Both the fixed message and the exception text are logged, and the method then
            ' returns normally, so callers get no sign that the parse failed.
            _logger.TraceLog(ResourceStrings.GetString(82552454), ResourceStrings.GetString(82557789))
            _logger.TraceLog(ResourceStrings.GetString(82552454), ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Tries the XML summary first, and if it returns a report whose model equals one of two names,
    ''' records four counters and returns. A null report, any other model, or any exception
    ''' (swallowed by the empty Catch) falls through to scanning report files in a subdirectory.
    ''' Each of those files can hold several printer records, separated by a marker line or by the
    ''' end of the file.
    ''' </summary>
    Public Sub Brother_USB_New(ByVal Parceiro As String, ByVal Cliente As String)

        If Directory.Exists(String.Empty).Equals(False) Then
            Try
                ' If the subdirectory cannot be created, the method returns before reading any
                ' data.
                Directory.CreateDirectory(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82557719))
            Catch ex As Exception
                Return
            End Try
        End If

        ' Clear datatable
        _reportLines.Clear()

        ' Read print data from printer log file.
        Dim dtExec As String
        Try
            dtExec = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' The summary path is built by formatting a resource template with the application
            ' directory as its first argument.
            Dim usbPrinterReport As PrinterUsbReport = LerResumoXmlBrother(String.Format(ResourceStrings.GetString(82558200), My.Application.Info.DirectoryPath))
            If usbPrinterReport IsNot Nothing Then

                ' Write local log entries
                _logger.TraceLog(ResourceStrings.GetString(82558162), String.Format(ResourceStrings.GetString(82551172), usbPrinterReport.ModelName))
                _logger.TraceLog(ResourceStrings.GetString(82558162), String.Format(ResourceStrings.GetString(82551158), usbPrinterReport.SerialNumber))
                _logger.TraceLog(ResourceStrings.GetString(82558162), String.Format(ResourceStrings.GetString(82551128), usbPrinterReport.TotalPages))
                _logger.TraceLog(ResourceStrings.GetString(82558162), String.Format(ResourceStrings.GetString(82558136), usbPrinterReport.ColorPages))
                _logger.TraceLog(ResourceStrings.GetString(82558162), String.Format(ResourceStrings.GetString(82558126), usbPrinterReport.MonochromePages))
                _logger.TraceLog(ResourceStrings.GetString(82558162), String.Format(ResourceStrings.GetString(82558101), usbPrinterReport.ScannedTotal))
                ' The two accepted model names get identical handling. Each emits total, color,
                ' monochrome and scanned lines, writes XML and an inventory row, then returns so
                ' the file scan below is skipped.
                If usbPrinterReport.ModelName.Equals(ResourceStrings.GetString(82432483)) Then
                    _reportLines.Add(Parceiro + ResourceStrings.GetString(82438990) + Cliente + ResourceStrings.GetString(82438990) + dtExec + ResourceStrings.GetString(82438990) + usbPrinterReport.SerialNumber + ResourceStrings.GetString(82436922) + CStr(usbPrinterReport.TotalPages))
                    _reportLines.Add(Parceiro + ResourceStrings.GetString(82438990) + Cliente + ResourceStrings.GetString(82438990) + dtExec + ResourceStrings.GetString(82438990) + usbPrinterReport.SerialNumber + ResourceStrings.GetString(82443870) + CStr(usbPrinterReport.ColorPages))
                    _reportLines.Add(Parceiro + ResourceStrings.GetString(82438990) + Cliente + ResourceStrings.GetString(82438990) + dtExec + ResourceStrings.GetString(82438990) + usbPrinterReport.SerialNumber + ResourceStrings.GetString(82443894) + CStr(usbPrinterReport.MonochromePages))
                    _reportLines.Add(Parceiro + ResourceStrings.GetString(82438990) + Cliente + ResourceStrings.GetString(82438990) + dtExec + ResourceStrings.GetString(82438990) + usbPrinterReport.SerialNumber + ResourceStrings.GetString(82437485) + CStr(usbPrinterReport.ScannedTotal))
                    WriteXmlDataUSB(usbPrinterReport.SerialNumber, ResourceStrings.GetString(82391832), usbPrinterReport.ModelName, dtExec)
                    ' This path records no supply readings. Only the XML entry, the four report
                    ' lines and the inventory row are produced.
                    SaveInventoryReport(Parceiro, Cliente, dtExec, ResourceStrings.GetString(82391832), usbPrinterReport.ModelName, usbPrinterReport.SerialNumber, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name + ResourceStrings.GetString(82553817), String.Empty, ResourceStrings.GetString(82439336), ResourceStrings.GetString(82439333))
                    Return
                End If

                ' The second accepted model is handled exactly like the first.
                If usbPrinterReport.ModelName.Equals(ResourceStrings.GetString(82425557)) Then
                    _reportLines.Add(Parceiro + ResourceStrings.GetString(82438990) + Cliente + ResourceStrings.GetString(82438990) + dtExec + ResourceStrings.GetString(82438990) + usbPrinterReport.SerialNumber + ResourceStrings.GetString(82436922) + CStr(usbPrinterReport.TotalPages))
                    _reportLines.Add(Parceiro + ResourceStrings.GetString(82438990) + Cliente + ResourceStrings.GetString(82438990) + dtExec + ResourceStrings.GetString(82438990) + usbPrinterReport.SerialNumber + ResourceStrings.GetString(82443870) + CStr(usbPrinterReport.ColorPages))
                    _reportLines.Add(Parceiro + ResourceStrings.GetString(82438990) + Cliente + ResourceStrings.GetString(82438990) + dtExec + ResourceStrings.GetString(82438990) + usbPrinterReport.SerialNumber + ResourceStrings.GetString(82443894) + CStr(usbPrinterReport.MonochromePages))
                    _reportLines.Add(Parceiro + ResourceStrings.GetString(82438990) + Cliente + ResourceStrings.GetString(82438990) + dtExec + ResourceStrings.GetString(82438990) + usbPrinterReport.SerialNumber + ResourceStrings.GetString(82437485) + CStr(usbPrinterReport.ScannedTotal))
                    WriteXmlDataUSB(usbPrinterReport.SerialNumber, ResourceStrings.GetString(82391832), usbPrinterReport.ModelName, dtExec)
                    SaveInventoryReport(Parceiro, Cliente, dtExec, ResourceStrings.GetString(82391832), usbPrinterReport.ModelName, usbPrinterReport.SerialNumber, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name + ResourceStrings.GetString(82553817), String.Empty, ResourceStrings.GetString(82439336), ResourceStrings.GetString(82439333))
                    Return
                End If
            End If

        Catch
        End Try

        Dim fileEntries As ArrayList = New ArrayList()
        fileEntries.Clear()
        ' GetFiles is outside any Try, so a missing subdirectory or inaccessible path throws out
        ' of this method to its caller.
        fileEntries.AddRange(Directory.GetFiles(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82557719), ResourceStrings.GetString(82558085)))

        ' One timestamp is shared by every record in every file of this scan.
        Dim dtExec1 As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
        ' arr_total collects one joined string per complete printer record in the current file and
        ' is cleared at the start of each file.
        Dim arr_total As ArrayList = New ArrayList()
        arr_total.Clear()
        For i = 0 To fileEntries.Count - 1
            Try
                arr_total.Clear()

                Dim NumeroSerio As String = String.Empty
                Dim ModeloImpressora As String = String.Empty
                Dim TotalImpressos As Integer = 0
                Dim TotalDCopia As Integer = 0
                Dim TotalMCopia As Integer = 0

                Dim x As Integer = 0
                Dim linhas_saida As ArrayList = New ArrayList()
                linhas_saida.Clear()

                'Read lines of text
                Dim sr1 As StreamReader
                sr1 = New StreamReader(fileEntries(i).ToString())
                Dim str1 As String = sr1.ReadLine()
                While str1 IsNot Nothing
                    linhas_saida.Add(str1)
                    str1 = sr1.ReadLine()
                End While
                sr1.Close()

                ' Unlike Brother_USB_Evolution, there is no Exit For here. Every line is examined,
                ' and a later match overwrites an earlier one until a record boundary flushes the
                ' values.
                For x = 0 To linhas_saida.Count - 1

                    Dim TestString As Boolean = linhas_saida(x).ToString().StartsWith(ResourceStrings.GetString(82557571))
                    If TestString = True Then

                        ' Here the line is split first and the substring is then removed from
                        ' field 1 alone, whereas Brother_USB_Evolution strips the whole line
                        ' before splitting.
                        Dim xSerial As String() = linhas_saida(x).ToString().Split(","c)
                        NumeroSerio = xSerial(1).ToString().Replace(ResourceStrings.GetString(82414433), String.Empty).Trim()
                        _logger.TraceLog(ResourceStrings.GetString(82552454), ResourceStrings.GetString(82396346) + NumeroSerio)

                    End If

                    ' Either of two prefixes marks the model line.
                    Dim TestString2 As Boolean = linhas_saida(x).ToString().StartsWith(ResourceStrings.GetString(82558065)) Or linhas_saida(x).ToString().StartsWith(ResourceStrings.GetString(82414828))
                    If TestString2 = True Then

                        Dim xModel As String() = linhas_saida(x).ToString().Split(","c)
                        ModeloImpressora = xModel(1).ToString().Replace(ResourceStrings.GetString(82414433), String.Empty).Trim()
                        _logger.TraceLog(ResourceStrings.GetString(82552454), ResourceStrings.GetString(82440068) + ModeloImpressora)
                    End If

                    ' The page count can come from either of two prefixes. Lines with one
                    ' particular prefix carry a list of numbers and are handled separately below.
                    Dim TestString3 As Boolean = linhas_saida(x).ToString().StartsWith(ResourceStrings.GetString(82558053)) Or linhas_saida(x).ToString().StartsWith(ResourceStrings.GetString(82557501))
                    If TestString3 = True Then
                        Dim xPages As String() = linhas_saida(x).ToString().Split(","c)
                        Dim TestString9 As Boolean = linhas_saida(x).ToString().StartsWith(ResourceStrings.GetString(82552582))
                        If TestString9 = True Then
                            ' The prefix and one substring are removed before splitting, so index
                            ' 1 holds the base total.
                            Dim newStr As String = linhas_saida(x).ToString().Replace(ResourceStrings.GetString(82552582), String.Empty).Replace(ResourceStrings.GetString(82414433), String.Empty)
                            Dim pageStr As String() = newStr.Split(","c)
                            ' Every field is logged with its index, which shows which positions
                            ' hold counters when a new layout appears.
                            For z = 0 To pageStr.Count - 1
                                _logger.TraceLog(ResourceStrings.GetString(82552454), ResourceStrings.GetString(82558026) + CStr(z) + ResourceStrings.GetString(82558022) + pageStr(z))
                            Next
                            TotalImpressos = CInt(pageStr(1))

                            ' For two specific serials, the total is the sum of indexes 1, 3, 5,
                            ' 7, 9 and 11. For example, fields a,10,b,20,c,30,d,40,e,50,f,60 give
                            ' 210. Fewer than twelve fields throws, and the per-file handler then
                            ' skips the file. The serial check uses the value already parsed, so
                            ' the serial line must come before this line within the record.
                            If NumeroSerio.Equals(ResourceStrings.GetString(82557993)) Then
                                TotalImpressos = CInt(pageStr(1)) + CInt(pageStr(3)) + CInt(pageStr(5)) + CInt(pageStr(7)) + CInt(pageStr(9)) + CInt(pageStr(11))
                            End If
                            If NumeroSerio.Equals(ResourceStrings.GetString(82557976)) Then
                                TotalImpressos = CInt(pageStr(1)) + CInt(pageStr(3)) + CInt(pageStr(5)) + CInt(pageStr(7)) + CInt(pageStr(9)) + CInt(pageStr(11))
                            End If
                        Else
                            ' For the other prefix, field 1 is converted implicitly to Integer.
                            ' Non-numeric text throws, which abandons the whole file without
                            ' deleting it.
                            TotalImpressos = xPages(1).ToString().Replace(ResourceStrings.GetString(82414433), String.Empty).Trim()
                        End If

                        _logger.TraceLog(ResourceStrings.GetString(82552454), ResourceStrings.GetString(82396216) + CStr(TotalImpressos))
                    End If

                    Dim TestString4 As Boolean = linhas_saida(x).ToString().StartsWith(ResourceStrings.GetString(82557962))
                    If TestString4 = True Then

                        Dim xColor As String() = linhas_saida(x).ToString().Split(","c)
                        ' TotalDCopia takes the second comma field of this prefix line and is
                        ' later reported with the color label.
                        TotalDCopia = xColor(1).ToString().Replace(ResourceStrings.GetString(82414433), String.Empty).Trim()
                        _logger.TraceLog(ResourceStrings.GetString(82552454), ResourceStrings.GetString(82354824) + CStr(TotalDCopia))
                    End If

                    Dim TestString5 As Boolean = linhas_saida(x).ToString().StartsWith(ResourceStrings.GetString(82558451))
                    If TestString5 = True Then

                        Dim xCopy As String() = linhas_saida(x).ToString().Split(","c)
                        ' TotalMCopia is reported later with the monochrome label.
                        TotalMCopia = xCopy(1).ToString().Replace(ResourceStrings.GetString(82414433), String.Empty).Trim()
                        _logger.TraceLog(ResourceStrings.GetString(82552454), ResourceStrings.GetString(82354854) + CStr(TotalMCopia))
                    End If

                    ' A record ends at a line containing the marker or at the file's last line.
                    ' Because the checks above run first, any values on that same line are
                    ' captured before the flush.
                    Dim TestString7 As Boolean = linhas_saida(x).ToString().Contains(ResourceStrings.GetString(82558425)) Or x.Equals(linhas_saida.Count - 1)

                    If TestString7 = True Then

                        ' Incomplete records are dropped silently, but the reset below still runs,
                        ' so partial values never leak into the next record.
                        Dim ValorOK7 As Boolean = NumeroSerio <> String.Empty And ModeloImpressora <> String.Empty And TotalImpressos > 0
                        If ValorOK7 = True Then

                            ' The five values are joined in a fixed order. The loop below splits
                            ' each entry on '|' and reads fields 0 to 4 in the same order, so the
                            ' separator used here and that split must agree.
                            arr_total.Add(NumeroSerio + ResourceStrings.GetString(82414465) + ModeloImpressora + ResourceStrings.GetString(82414465) + CStr(TotalImpressos) + ResourceStrings.GetString(82414465) + CStr(TotalMCopia) + ResourceStrings.GetString(82414465) + CStr(TotalDCopia))

                        End If
                        NumeroSerio = String.Empty
                        ModeloImpressora = String.Empty
                        TotalImpressos = 0
                        TotalDCopia = 0
                        TotalMCopia = 0
                    End If

                Next

                ' _reportLines is cleared for every record, so after this loop it holds only the
                ' three lines of the file's last record.
                For zy = 0 To arr_total.Count - 1
                    _logger.TraceLog(ResourceStrings.GetString(82552454), arr_total(zy))
                    Dim split_sep As String() = arr_total(zy).ToString.Split("|"c)
                    _reportLines.Clear()
                    NumeroSerio = split_sep(0)
                    ModeloImpressora = split_sep(1)
                    ' The counters come back from strings through implicit Integer conversion, so
                    ' they round-trip the values joined above.
                    TotalImpressos = split_sep(2)
                    TotalMCopia = split_sep(3)
                    TotalDCopia = split_sep(4)

                    WriteXmlDataUSB(ModeloImpressora, ResourceStrings.GetString(82391832), NumeroSerio, dtExec1)

                    _reportLines.Add(Parceiro + ResourceStrings.GetString(82438990) + Cliente + ResourceStrings.GetString(82438990) + dtExec1 + ResourceStrings.GetString(82438990) + ModeloImpressora + ResourceStrings.GetString(82436922) + CStr(TotalImpressos))
                    _reportLines.Add(Parceiro + ResourceStrings.GetString(82438990) + Cliente + ResourceStrings.GetString(82438990) + dtExec1 + ResourceStrings.GetString(82438990) + ModeloImpressora + ResourceStrings.GetString(82443894) + CStr(TotalMCopia))
                    _reportLines.Add(Parceiro + ResourceStrings.GetString(82438990) + Cliente + ResourceStrings.GetString(82438990) + dtExec1 + ResourceStrings.GetString(82438990) + ModeloImpressora + ResourceStrings.GetString(82443870) + CStr(TotalDCopia))
                    ' For this serial fragment and partner, the XML-based method takes over.
                    ' Return leaves the whole method, so remaining records and files are not
                    ' processed and the current file is not deleted.
                    If NumeroSerio.Contains(ResourceStrings.GetString(82558409)) And Parceiro.Equals(ResourceStrings.GetString(82368003)) Then
                        Brother_USB_Xml(Parceiro, Cliente)
                        Return
                    End If

                    ' For one serial value, the inventory row is skipped, but its XML entry and
                    ' report lines have already been produced.
                    If NumeroSerio <> ResourceStrings.GetString(82558395) Then
                        SaveInventoryReport(Parceiro, Cliente, dtExec1, ResourceStrings.GetString(82391832), NumeroSerio, ModeloImpressora, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name + ResourceStrings.GetString(82553817), String.Empty, ResourceStrings.GetString(82439336), ResourceStrings.GetString(82439333))
                    End If

                Next

                ' Only files that produced at least one complete record are deleted. Files without
                ' one stay and are rescanned on every call, and a failed delete is caught by the
                ' per-file handler below.
                If arr_total.Count > 0 Then
                    My.Computer.FileSystem.DeleteFile(fileEntries(i))
                End If
            Catch ex As Exception
                ' The handler sits inside the file loop, so a malformed file is logged and the
                ' scan continues with the next one.
                _logger.TraceLog(ResourceStrings.GetString(82552454), ex.Message)
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Reads one text file and extracts the serial, type and three counters with GetRegex, each
    ''' looked up by a resource key. Counter failures fall back to 0, while a failure reading the
    ''' file or extracting the serial or type aborts to the outer handler with nothing recorded. It
    ''' appends to _reportLines without clearing it, so when called from Brother_USB_New, the
    ''' current record's three lines stay ahead of its own.
    ''' </summary>
    Public Sub Brother_USB_Xml(ByVal Parceiro As String, ByVal Cliente As String)

        ' If the subdirectory is missing and cannot be created, the method returns before reading
        ' anything.
        If Directory.Exists(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82557719)).Equals(False) Then
            Try
                Directory.CreateDirectory(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82557719))
            Catch ex As Exception
                Return
            End Try
        End If

        Dim dtExec1 As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
        Try
            _logger.TraceLog(ResourceStrings.GetString(82558379), ResourceStrings.GetString(82558340))
            ' More recent printer, 132W, need to first scan before we can collect data.
            Dim preRegex As String = File.ReadAllText(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82558315))
            Dim regexSerial As String = GetRegex(preRegex, ResourceStrings.GetString(82558272))
            Dim regexType As String = GetRegex(preRegex, ResourceStrings.GetString(82558225))

            _logger.TraceLog(ResourceStrings.GetString(82558379), ResourceStrings.GetString(82396346) + regexSerial)
            _logger.TraceLog(ResourceStrings.GetString(82558379), ResourceStrings.GetString(82440068) + regexType)

            Dim regexTotale As Integer
            Try
                ' The GetRegex result is converted implicitly to Integer. An exception from either
                ' the extraction or the conversion leaves the counter at 0.
                regexTotale = GetRegex(preRegex, ResourceStrings.GetString(82558692))
            Catch
                regexTotale = 0
            End Try

            Dim regexColor As Integer
            Try
                regexColor = GetRegex(preRegex, ResourceStrings.GetString(82558653))
            Catch
                regexColor = 0
            End Try

            Dim regexMono As Integer
            Try
                regexMono = GetRegex(preRegex, ResourceStrings.GetString(82558604))
            Catch
                regexMono = 0
            End Try

            _logger.TraceLog(ResourceStrings.GetString(82558379), ResourceStrings.GetString(82396216) + CStr(regexTotale))
            _logger.TraceLog(ResourceStrings.GetString(82558379), ResourceStrings.GetString(82366826) + CStr(regexMono))
            _logger.TraceLog(ResourceStrings.GetString(82558379), ResourceStrings.GetString(82366847) + CStr(regexColor))

            ' There is no completeness gate here, unlike the other two methods, so the data is
            ' recorded even when every counter fell back to 0.
            WriteXmlDataUSB(regexType, ResourceStrings.GetString(82391832), regexSerial, dtExec1)

            _reportLines.Add(Parceiro + ResourceStrings.GetString(82438990) + Cliente + ResourceStrings.GetString(82438990) + dtExec1 + ResourceStrings.GetString(82438990) + regexType + ResourceStrings.GetString(82436922) + CStr(regexTotale))
            _reportLines.Add(Parceiro + ResourceStrings.GetString(82438990) + Cliente + ResourceStrings.GetString(82438990) + dtExec1 + ResourceStrings.GetString(82438990) + regexType + ResourceStrings.GetString(82443894) + CStr(regexMono))
            _reportLines.Add(Parceiro + ResourceStrings.GetString(82438990) + Cliente + ResourceStrings.GetString(82438990) + dtExec1 + ResourceStrings.GetString(82438990) + regexType + ResourceStrings.GetString(82443870) + CStr(regexColor))

            ' This inventory call passes a different resource string in the second-to-last
            ' argument than the other two methods use in that position.
            SaveInventoryReport(Parceiro, Cliente, dtExec1, ResourceStrings.GetString(82391832), regexSerial, regexType, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name + ResourceStrings.GetString(82553817), String.Empty, ResourceStrings.GetString(82443000), ResourceStrings.GetString(82439333))
            Try
                ' A failed delete is ignored without logging, so the same file is read and
                ' recorded again on the next call.
                My.Computer.FileSystem.DeleteFile(My.Application.Info.DirectoryPath + ResourceStrings.GetString(82558315))
            Catch
            End Try

        Catch e As Exception
            ' Only the exception message is logged. Report lines already appended before the
            ' failure stay in _reportLines.
            _logger.TraceLog(ResourceStrings.GetString(82558379), ResourceStrings.GetString(82558565) + e.Message)
        End Try

    End Sub

#End Region

End Class
