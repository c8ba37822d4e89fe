' These routines each print a device display name and obtain a name and a count for the given
' device key. They then hand both to a nine-argument bk call, together with a formatted current
' time and bg, bh and bi; the call's first argument is a table string chosen by the routine. The
' count is polled from the string bk returns for the key plus an argument built from bc, bb and
' table entries. The name comes from a second such query, from the third backslash-separated
' segment of a registry value, or is left empty. Polling loops sleep one second between
' unsuccessful passes, and because probedName and probedCount are module fields, a routine that
' finds nothing can pass on values set by the routine called before it. Every routine catches
' exceptions and passes a message to errorLog.ak, so an exception raised before the final bk call
' means that call is skipped.
Partial Module DeviceProbe
    ''' <summary>
    ''' State is shared by all routines in this module. probedName and probedCount hold the name and count between
    ''' calls, and bg, bh and bi are passed unchanged to every record write.
    ''' </summary>
    Private errorLog As ErrorLogger
    ''' <summary>
    ''' bb has two uses: Split takes it as a character set, ending a piece at any of its characters,
    ''' and as a string it is part of the composed query argument. bc appears only in that argument.
    ''' </summary>
    Private bb() As Char, bc() As Char
    Private probedName As String
    Private probedCount As Integer, bg As Integer, bh As Integer, bi As Integer

    ''' <summary>
    ''' Echoes every piece of the 65067490 query and takes the name from pieces containing
    ''' av(65062328). It then polls the 65067512 query for a count and passes both on with tag
    ''' av(65061017). Unlike the WaitForNameField routines, it reads the name before the count and
    ''' does not retry the name query.
    ''' </summary>
    Sub ScanDeviceLines(ByVal deviceKey As String, ByVal deviceName As String)
        Console.ForegroundColor = ConsoleColor.White
        Console.Write(StringTable.av(65062379))
        Console.ForegroundColor = ConsoleColor.Cyan
        Console.WriteLine(deviceName)

        Try
            Dim ReadTime As String
            Dim NPPDbStr As String
            Dim niStrArr As String()
            ' The argument is always concatenated as bc, av(65067935), bb, the query entry, bb,
            ' bc, av(65067125). Every routine in the module builds this same shape and changes
            ' only the middle entry.
            NPPDbStr = bk(deviceKey, New [String](bc) & StringTable.av(65067935) & New [String](bb) & StringTable.av(65067490) & New [String](bb) & New [String](bc) & StringTable.av(65067125))

            ' Both entries are stripped before splitting, so neither can remain inside a piece or
            ' inside the extracted name.
            NPPDbStr = NPPDbStr.Replace(StringTable.av(65062344), String.Empty).Replace(StringTable.av(65062336), String.Empty)
            For Each niStr As String In NPPDbStr.Split(bb)
                Console.WriteLine(niStr)
                ' probedName is not cleared in this method. When no line matches, the record stores the
                ' value left by the previous call.
                If niStr.Contains(StringTable.av(65062328)) Then
                    ' The name is the text between the first and second "=". A matching piece with
                    ' no "=" throws IndexOutOfRangeException, which jumps to the outer Catch and
                    ' skips the final bk call. When several pieces match, the last one wins.
                    niStrArr = niStr.Split("=")
                    probedName = niStrArr(1).Trim
                    Console.ForegroundColor = ConsoleColor.White
                    Console.Write(StringTable.av(65061153))
                    Console.ForegroundColor = ConsoleColor.Cyan
                    Console.WriteLine(probedName)
                End If
            Next

            ' probedCount is not cleared before this wait. A positive count left by an earlier call ends
            ' the wait on the first pass.
            For iii = 0 To 10
                Try
                    ' Every piece of this result is echoed and tried as a number, not only the
                    ' piece after a marker as in the vbCr-split routines.
                    For Each poStr As String In bk(deviceKey, New [String](bc) & StringTable.av(65067935) & New [String](bb) & StringTable.av(65067512) & New [String](bb) & New [String](bc) & StringTable.av(65067125)).Split(bb)
                        Console.Write(poStr)
                        Try
                            ' Non-numeric pieces throw and are ignored. Only pieces that parse
                            ' update probedCount, and a later parse overwrites an earlier one.
                            probedCount = CInt(poStr)
                            Console.Write(StringTable.av(65061151) & poStr)
                        Catch
                        End Try
                    Next
                Catch
                End Try
                ' Only a count above zero counts as success. When every pass fails, probedCount keeps
                ' whatever it held before and is still written.
                If probedCount > 0 Then
                    Exit For
                End If
                Threading.Thread.Sleep(1000)
                ' Together with the For step, this adds two per pass, so iii takes 0, 2, 4, 6, 8
                ' and 10. That gives six queries and up to six one-second sleeps.
                iii += 1
            Next

            ' The timestamp is taken after the wait, so it marks when polling ended, not when the
            ' routine started.
            ReadTime = Format(Date.Now, StringTable.av(65065206))
            Console.ForegroundColor = ConsoleColor.White

            '写库操作
            bk(StringTable.av(65061017), deviceName, probedName, probedCount, bg, bh, bi, ReadTime, deviceKey)

            Console.WriteLine()
        Catch ex As Exception
            ' Exceptions reach this point from the name query, from a matching piece without "=",
            ' or from the final bk call. Failed count queries and parses are absorbed by their own
            ' Try blocks.
            errorLog.ak(StringTable.av(65061484), StringTable.av(65061131) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Polls the 65067512 query until a positive count appears, then polls the 65067490 query until
    ''' a non-empty name appears, and passes both on with tag av(65064029). When the count phase
    ''' runs out of passes, the routine still moves on to the name phase.
    ''' </summary>
    Sub WaitForNameField(ByVal deviceKey As String, ByVal deviceName As String)
        Console.ForegroundColor = ConsoleColor.White
        Console.Write(StringTable.av(65062379))
        Console.ForegroundColor = ConsoleColor.Cyan
        Console.WriteLine(deviceName)

        Try
            Dim ReadTime As String
            Dim poStrArr As String()
            Dim niStrArr As String()
            probedName = String.Empty
            ' probedCount is not reset here, so a positive count from a previous device passes the check
            ' below immediately. probedName is cleared above so that a stale name cannot end the second
            ' wait early.
            For ii = 0 To 10
                Try
                    poStrArr = bk(deviceKey, New [String](bc) & StringTable.av(65067935) & New [String](bb) & StringTable.av(65067512) & New [String](bb) & New [String](bc) & StringTable.av(65067125)).Split(vbCr)
                    ' Because of the extra i += 1 below, only even indices are tested. With pieces
                    ' marker, "12", the count becomes 12. With pieces "hdr", marker, "12", the
                    ' marker sits at index 1, is never examined, and no count is read.
                    For i = 0 To poStrArr.Count - 1
                        If poStrArr(i).Contains(StringTable.av(65067512)) Then
                            Try
                                ' The count must be the piece right after the marker. If the
                                ' marker is the last piece, i + 1 is out of range; if the next
                                ' piece is not numeric, CInt fails. Both errors are swallowed, and
                                ' scanning resumes two pieces further on.
                                probedCount = CInt(poStrArr(i + 1))
                                Console.WriteLine(StringTable.av(65061151) & probedCount)
                                ' This exits only the line scan. The probedCount check below decides
                                ' whether to query again.
                                Exit For
                            Catch
                            End Try
                        End If
                        i += 1
                    Next
                Catch
                End Try
                If probedCount > 0 Then
                    Exit For
                End If
                Threading.Thread.Sleep(1000)
                ' With the For step, ii moves by two, so there are at most six passes: 0, 2, 4, 6,
                ' 8 and 10.
                ii += 1
            Next

            For xxx = 0 To 10
                Try
                    For Each poStr As String In bk(deviceKey, New [String](bc) & StringTable.av(65067935) & New [String](bb) & StringTable.av(65067490) & New [String](bb) & New [String](bc) & StringTable.av(65067125)).Split(bb)
                        ' Only pieces that start with av(65061583) are used. The value is the text
                        ' between the first and second "=", with av(65062344) removed and trimmed;
                        ' for example, a piece ending in "= abc =x" yields "abc". A piece without
                        ' "=" throws inside the inner Try and is skipped.
                        If poStr.StartsWith(StringTable.av(65061583)) Then
                            Try
                                niStrArr = poStr.Split("=")
                                probedName = niStrArr(1).Replace(StringTable.av(65062344), String.Empty).Trim
                                ' An empty value does not stop the scan, so a later matching piece
                                ' in the same result can still supply the name.
                                If probedName <> String.Empty Then
                                    Console.WriteLine(StringTable.av(65061348) + probedName)
                                    Exit For
                                End If
                            Catch

                            End Try
                        End If
                    Next
                Catch
                End Try
                ' When all passes fail, probedName stays empty and the record is written with an empty
                ' name.
                If probedName <> String.Empty Then
                    Exit For
                End If
                Threading.Thread.Sleep(1000)
                ' xxx also moves by two per pass, so the name is queried at most six times.
                xxx += 1
            Next

            ' When no positive count and no name turn up, the two waits sleep twelve times, so
            ' this timestamp falls at least twelve seconds after the start.
            ReadTime = Format(Date.Now, StringTable.av(65065206))
            Console.ForegroundColor = ConsoleColor.White
            '写库操作
            bk(StringTable.av(65064029), deviceName, probedName, probedCount, bg, bh, bi, ReadTime, deviceKey)
            Console.WriteLine()
        Catch ex As Exception
            ' Only failures outside the inner Try blocks land here, such as a failure in the final
            ' bk call.
            errorLog.ak(StringTable.av(65061484), StringTable.av(65061330) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same two polling phases as WaitForNameField and passes the results on with the same
    ''' tag, av(65064029). Only the error message entry, av(65061301), differs.
    ''' </summary>
    Sub WaitForNameFieldRetry(ByVal deviceKey As String, ByVal deviceName As String)
        Console.ForegroundColor = ConsoleColor.White
        Console.Write(StringTable.av(65062379))
        Console.ForegroundColor = ConsoleColor.Cyan
        Console.WriteLine(deviceName)

        Try
            Dim ReadTime As String
            Dim poStrArr As String()
            Dim niStrArr As String()
            probedName = String.Empty
            For ii = 0 To 10
                Try
                    poStrArr = bk(deviceKey, New [String](bc) & StringTable.av(65067935) & New [String](bb) & StringTable.av(65067512) & New [String](bb) & New [String](bc) & StringTable.av(65067125)).Split(vbCr)
                    For i = 0 To poStrArr.Count - 1
                        If poStrArr(i).Contains(StringTable.av(65067512)) Then
                            Try
                                probedCount = CInt(poStrArr(i + 1))
                                Console.WriteLine(StringTable.av(65061151) & probedCount)
                                Exit For
                            Catch
                            End Try
                        End If
                        i += 1
                    Next
                Catch
                End Try
                If probedCount > 0 Then
                    Exit For
                End If
                Threading.Thread.Sleep(1000)
                ii += 1
            Next

            ' The name phase runs whether or not the count phase found a positive count.
            For xxx = 0 To 10
                Try
                    For Each poStr As String In bk(deviceKey, New [String](bc) & StringTable.av(65067935) & New [String](bb) & StringTable.av(65067490) & New [String](bb) & New [String](bc) & StringTable.av(65067125)).Split(bb)
                        If poStr.StartsWith(StringTable.av(65061583)) Then
                            Try
                                niStrArr = poStr.Split("=")
                                probedName = niStrArr(1).Replace(StringTable.av(65062344), String.Empty).Trim
                                If probedName <> String.Empty Then
                                    Console.WriteLine(StringTable.av(65061348) + probedName)
                                    Exit For
                                End If
                            Catch

                            End Try
                        End If
                    Next
                Catch
                End Try
                If probedName <> String.Empty Then
                    Exit For
                End If
                Threading.Thread.Sleep(1000)
                xxx += 1
            Next

            ReadTime = Format(Date.Now, StringTable.av(65065206))
            Console.ForegroundColor = ConsoleColor.White
            '写库操作
            bk(StringTable.av(65064029), deviceName, probedName, probedCount, bg, bh, bi, ReadTime, deviceKey)
            Console.WriteLine()
        Catch ex As Exception
            errorLog.ak(StringTable.av(65061484), StringTable.av(65061301) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Matches WaitForNameField step for step, including the tag av(65064029) and the error message
    ''' entry av(65061330).
    ''' </summary>
    Sub WaitForNameFieldBackup(ByVal deviceKey As String, ByVal deviceName As String)
        Console.ForegroundColor = ConsoleColor.White
        Console.Write(StringTable.av(65062379))
        Console.ForegroundColor = ConsoleColor.Cyan
        Console.WriteLine(deviceName)

        Try
            Dim ReadTime As String
            Dim poStrArr As String()
            Dim niStrArr As String()
            probedName = String.Empty
            For ii = 0 To 10
                Try
                    poStrArr = bk(deviceKey, New [String](bc) & StringTable.av(65067935) & New [String](bb) & StringTable.av(65067512) & New [String](bb) & New [String](bc) & StringTable.av(65067125)).Split(vbCr)
                    For i = 0 To poStrArr.Count - 1
                        If poStrArr(i).Contains(StringTable.av(65067512)) Then
                            Try
                                probedCount = CInt(poStrArr(i + 1))
                                Console.WriteLine(StringTable.av(65061151) & probedCount)
                                Exit For
                            Catch

                            End Try
                        End If
                        i += 1
                    Next
                Catch
                End Try
                If probedCount > 0 Then
                    Exit For
                End If
                Threading.Thread.Sleep(1000)
                ii += 1
            Next

            ' As in the count phase, a piece is examined only if it starts with the av(65061583)
            ' entry. Pieces that fail to split into at least two parts are ignored.
            For xxx = 0 To 10
                Try
                    For Each poStr As String In bk(deviceKey, New [String](bc) & StringTable.av(65067935) & New [String](bb) & StringTable.av(65067490) & New [String](bb) & New [String](bc) & StringTable.av(65067125)).Split(bb)
                        If poStr.StartsWith(StringTable.av(65061583)) Then
                            Try
                                niStrArr = poStr.Split("=")
                                probedName = niStrArr(1).Replace(StringTable.av(65062344), String.Empty).Trim
                                If probedName <> String.Empty Then
                                    Console.WriteLine(StringTable.av(65061348) + probedName)
                                    Exit For
                                End If
                            Catch

                            End Try
                        End If
                    Next
                Catch
                End Try
                If probedName <> String.Empty Then
                    Exit For
                End If
                Threading.Thread.Sleep(1000)
                xxx += 1
            Next

            ReadTime = Format(Date.Now, StringTable.av(65065206))
            Console.ForegroundColor = ConsoleColor.White

            '写库操作
            bk(StringTable.av(65064029), deviceName, probedName, probedCount, bg, bh, bi, ReadTime, deviceKey)

            Console.WriteLine()
        Catch ex As Exception
            errorLog.ak(StringTable.av(65061484), StringTable.av(65061330) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Takes the name from the registry and a count from the 65067512 query, prints deviceName,
    ''' probedName and probedCount, and passes them on with tag av(65065168).
    ''' </summary>
    Sub ReadRegistryDetails(ByVal deviceKey As String, ByVal deviceName As String)
        Console.WriteLine(StringTable.av(65061258) + deviceName)

        Try
            Dim ReadTime As String
            Dim oRegistry As String
            Dim NPPDbStr As String
            Dim niStrArr As String()
            Dim T As Integer

            ' The value av(65061118) is read under the key formed by av(65060950) followed by
            ' deviceKey, with String.Empty as the default, and the result is assigned directly to
            ' a String.
            oRegistry = EnvironmentAccess.eq().Registry.GetValue(StringTable.av(65060950) & deviceKey, StringTable.av(65061118), _
                                                    String.Empty)

            oRegistry = oRegistry.Replace(StringTable.av(65062344), String.Empty).Replace(StringTable.av(65062336), String.Empty)
            ' The name is the third backslash-separated segment; for example, "a\b\c\d" gives "c".
            ' A value with fewer than three segments throws IndexOutOfRangeException, which goes
            ' to the outer Catch and skips the final bk call.
            niStrArr = oRegistry.Split("\")
            probedName = niStrArr(2)

            For T = 0 To 10
                Try

                    ' This result is split on bb rather than vbCr. Each piece is checked both for
                    ' the av(65062316) marker and as a bare number.
                    NPPDbStr = bk(deviceKey, New [String](bc) & StringTable.av(65067935) & New [String](bb) & StringTable.av(65067512) & New [String](bb) & New [String](bc) & StringTable.av(65067125))

                    NPPDbStr = NPPDbStr.Replace(StringTable.av(65062344), String.Empty).Replace(StringTable.av(65062336), String.Empty)
                    For Each niStr As String In NPPDbStr.Split(bb)
                        ' The text after "=" is converted implicitly to Integer. If it is not
                        ' numeric, the exception goes to the Catch for the whole pass, and the
                        ' remaining pieces of that result are abandoned.
                        If niStr.Contains(StringTable.av(65062316)) Then
                            niStrArr = niStr.Split("=")
                            probedCount = niStrArr(1).Trim
                            ' Setting T to 11 ends the loop after this pass: the T + 1 below makes
                            ' it 12, and Next makes it 13, which is past the limit of 10.
                            T = 11
                        End If
                        Try
                            ' Every line that parses as a whole number overwrites probedCount, so the last
                            ' numeric line wins. The loop also ends here even when that number is
                            ' zero.
                            probedCount = CInt(niStr)
                            T = 11
                        Catch

                        End Try
                    Next
                Catch
                End Try

                ' Without a hit, this step plus Next moves T by two, so the query runs on passes
                ' 0, 2, 4, 6, 8 and 10.
                T = T + 1

                ' The sleep always runs, so even a first-pass success costs one second before the
                ' loop ends.
                Threading.Thread.Sleep(1000)

            Next
            ' probedCount is printed as it stands, so if no pass found a number it shows the value
            ' left by an earlier routine.
            ReadTime = Format(Date.Now, StringTable.av(65065206))
            Console.WriteLine()
            Console.ForegroundColor = ConsoleColor.White
            Console.Write(StringTable.av(65062301))
            Console.ForegroundColor = ConsoleColor.Cyan
            Console.WriteLine(deviceName)
            Console.ForegroundColor = ConsoleColor.White
            Console.Write(StringTable.av(65062284))
            Console.ForegroundColor = ConsoleColor.Cyan
            Console.WriteLine(probedName)
            Console.ForegroundColor = ConsoleColor.White
            Console.Write(StringTable.av(65061499))
            Console.ForegroundColor = ConsoleColor.Cyan
            Console.WriteLine(probedCount)
            Console.ForegroundColor = ConsoleColor.White

            '写库操作
            bk(StringTable.av(65065168), deviceName, probedName, probedCount, bg, bh, bi, ReadTime, deviceKey)

            Console.WriteLine()
        Catch ex As Exception
            ' This message is prefixed with deviceName; the other routines' messages use only
            ' table entries.
            errorLog.ak(StringTable.av(65061484), deviceName + StringTable.av(65061093) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the name from the same registry value as ReadRegistryDetails and shortens it when it
    ''' has the prefix. It then polls the 65067512 query piece by piece for a positive count and
    ''' passes both on with tag av(65065168).
    ''' </summary>
    Sub ReadRegistryPrefixed(ByVal deviceKey As String, ByVal deviceName As String)
        Console.ForegroundColor = ConsoleColor.White
        Console.Write(StringTable.av(65062379))
        Console.ForegroundColor = ConsoleColor.Cyan
        Console.WriteLine(deviceName)

        Try
            Dim ReadTime As String
            Dim oRegistry As String
            Dim poStrArr As String()
            Dim niStrArr As String()
            Dim T As Integer

            oRegistry = EnvironmentAccess.eq().Registry.GetValue(StringTable.av(65060950) & deviceKey, StringTable.av(65061118), _
                                                    String.Empty)

            oRegistry = oRegistry.Replace(StringTable.av(65062344), String.Empty).Replace(StringTable.av(65062336), String.Empty)
            niStrArr = oRegistry.Split("\")
            probedName = niStrArr(2)

            ' probedName is taken from the third path segment. Only a value that starts with the prefix is
            ' shortened.
            If probedName.StartsWith(StringTable.av(65076841)) Then
                ' Substring(2, Length - 2) keeps everything from the third character on; for
                ' example, "abcde" becomes "cde".
                probedName = probedName.Substring(2, probedName.Length - 2)
            End If

            For T = 0 To 10
                Try
                    ' Unlike ReadRegistryDetails, this loop uses the vbCr split with a marker
                    ' piece, and only a positive count ends the polling.
                    poStrArr = bk(deviceKey, New [String](bc) & StringTable.av(65067935) & New [String](bb) & StringTable.av(65067512) & New [String](bb) & New [String](bc) & StringTable.av(65067125)).Split(vbCr)
                    For i = 0 To poStrArr.Count - 1
                        If poStrArr(i).Contains(StringTable.av(65067512)) Then
                            Try
                                probedCount = CInt(poStrArr(i + 1))
                                Console.WriteLine(StringTable.av(65061151) & probedCount)
                                Exit For
                            Catch

                            End Try
                        End If
                        i += 1
                    Next
                Catch
                End Try
                If probedCount > 0 Then
                    Exit For
                End If
                Threading.Thread.Sleep(1000)
                ' T moves by two per pass, so there are at most six count queries.
                T += 1
            Next
            ReadTime = Format(Date.Now, StringTable.av(65065206))
            Console.ForegroundColor = ConsoleColor.White
            '写库操作
            bk(StringTable.av(65065168), deviceName, probedName, probedCount, bg, bh, bi, ReadTime, deviceKey)

            Console.WriteLine()
        Catch ex As Exception
            ' The message entry av(65076834) is the same one used by ProbeCountOnly.
            errorLog.ak(StringTable.av(65061484), StringTable.av(65076834) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Polls the 65067512 query for a positive count only and passes it on with tag av(65065168).
    ''' </summary>
    Sub ProbeCountOnly(ByVal deviceKey As String, ByVal deviceName As String)
        Console.ForegroundColor = ConsoleColor.White
        Console.Write(StringTable.av(65062379))
        Console.ForegroundColor = ConsoleColor.Cyan
        Console.WriteLine(deviceName)

        Try
            Dim ReadTime As String
            Dim poStrArr As String()
            ' probedName is emptied and never set in this method, so the record always carries an empty
            ' name.
            probedName = String.Empty
            ' ii moves by two per pass, so there are at most six queries, and a marker piece at an
            ' odd index is never examined.
            For ii = 0 To 10
                Try
                    poStrArr = bk(deviceKey, New [String](bc) & StringTable.av(65067935) & New [String](bb) & StringTable.av(65067512) & New [String](bb) & New [String](bc) & StringTable.av(65067125)).Split(vbCr)
                    For i = 0 To poStrArr.Count - 1
                        If poStrArr(i).Contains(StringTable.av(65067512)) Then
                            Try
                                probedCount = CInt(poStrArr(i + 1))
                                Console.WriteLine(StringTable.av(65061151) & probedCount)
                                Exit For
                            Catch
                            End Try
                        End If
                        i += 1
                    Next
                Catch
                End Try
                If probedCount > 0 Then
                    Exit For
                End If
                Threading.Thread.Sleep(1000)
                ii += 1
            Next
            ' The record is written even when no positive count was found. In that case probedCount keeps
            ' its earlier value.
            ReadTime = Format(Date.Now, StringTable.av(65065206))
            Console.ForegroundColor = ConsoleColor.White
            '写库操作
            bk(StringTable.av(65065168), deviceName, probedName, probedCount, bg, bh, bi, ReadTime, deviceKey)
            Console.WriteLine()
        Catch ex As Exception
            errorLog.ak(StringTable.av(65061484), StringTable.av(65076834) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same steps and tag as ProbeCountOnly; only the error message entry av(65076793) differs.
    ''' </summary>
    Sub ProbeCountWithError(ByVal deviceKey As String, ByVal deviceName As String)
        Console.ForegroundColor = ConsoleColor.White
        Console.Write(StringTable.av(65062379))
        Console.ForegroundColor = ConsoleColor.Cyan
        Console.WriteLine(deviceName)

        Try
            Dim ReadTime As String
            Dim poStrArr As String()
            probedName = String.Empty
            ' A positive probedCount left by an earlier routine ends this loop after a single
            ' query, and that query's result replaces the old count only if a following piece
            ' parses.
            For ii = 0 To 10
                Try
                    poStrArr = bk(deviceKey, New [String](bc) & StringTable.av(65067935) & New [String](bb) & StringTable.av(65067512) & New [String](bb) & New [String](bc) & StringTable.av(65067125)).Split(vbCr)
                    For i = 0 To poStrArr.Count - 1
                        If poStrArr(i).Contains(StringTable.av(65067512)) Then
                            Try
                                probedCount = CInt(poStrArr(i + 1))
                                Console.WriteLine(StringTable.av(65061151) & probedCount)
                                Exit For
                            Catch
                            End Try
                        End If
                        i += 1
                    Next
                Catch
                End Try
                If probedCount > 0 Then
                    Exit For
                End If
                Threading.Thread.Sleep(1000)
                ii += 1
            Next

            ' The name argument is always empty here because of the reset at the start of the
            ' routine.
            ReadTime = Format(Date.Now, StringTable.av(65065206))
            Console.ForegroundColor = ConsoleColor.White
            '写库操作
            bk(StringTable.av(65065168), deviceName, probedName, probedCount, bg, bh, bi, ReadTime, deviceKey)

            Console.WriteLine()
        Catch ex As Exception
            errorLog.ak(StringTable.av(65061484), StringTable.av(65076793) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Matches ProbeCountWithError exactly, including the error message entry av(65076793).
    ''' </summary>
    Sub ProbeCountRetry(ByVal deviceKey As String, ByVal deviceName As String)
        Console.ForegroundColor = ConsoleColor.White
        Console.Write(StringTable.av(65062379))
        Console.ForegroundColor = ConsoleColor.Cyan
        Console.WriteLine(deviceName)

        Try
            Dim ReadTime As String
            Dim poStrArr As String()
            probedName = String.Empty
            For ii = 0 To 10
                Try
                    poStrArr = bk(deviceKey, New [String](bc) & StringTable.av(65067935) & New [String](bb) & StringTable.av(65067512) & New [String](bb) & New [String](bc) & StringTable.av(65067125)).Split(vbCr)
                    For i = 0 To poStrArr.Count - 1
                        If poStrArr(i).Contains(StringTable.av(65067512)) Then
                            Try
                                probedCount = CInt(poStrArr(i + 1))
                                Console.WriteLine(StringTable.av(65061151) & probedCount)
                                Exit For
                            Catch
                            End Try
                        End If
                        i += 1
                    Next
                Catch
                End Try
                ' A parsed zero or negative count does not stop the polling; only a value above
                ' zero does.
                If probedCount > 0 Then
                    Exit For
                End If
                Threading.Thread.Sleep(1000)
                ii += 1
            Next

            ReadTime = Format(Date.Now, StringTable.av(65065206))
            Console.ForegroundColor = ConsoleColor.White
            '写库操作
            bk(StringTable.av(65065168), deviceName, probedName, probedCount, bg, bh, bi, ReadTime, deviceKey)

            Console.WriteLine()
        Catch ex As Exception
            errorLog.ak(StringTable.av(65061484), StringTable.av(65076793) & ex.Message)
        End Try
    End Sub

End Module
