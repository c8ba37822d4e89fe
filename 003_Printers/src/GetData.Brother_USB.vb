' Brother_USB collects page counters for a USB-attached Brother printer from up to three ini
' files. It turns each successful read into an XML entry through WriteXmlDataUSB, lines in the
' shared _reportLines list, and a SaveInventoryReport call. Five independent Try blocks run in
' order: first the Authentication.ini found next to a path stored in the registry, then
' Authentication.ini and BrotherStats.ini in the application folder, each parsed with its own keys
' and counter positions. Each block clears _reportLines before adding lines, and a block that
' succeeds deletes its source file, so a later block checking File.Exists for that same file skips
' it. An exception in one block is logged and does not stop the next.
#Region "Imports"

Imports System.IO
Imports System.Management
Imports System.Net.NetworkInformation
Imports System.Text
Imports SnmpSharpNet

#End Region


Partial Public Class GetData

#Region "Variables"

#End Region

#Region "Functions"
#Region "Brother"

#Region "Brother USB"

    ''' <summary>
    ''' Parceiro and Cliente are only passed through: they become the first two semicolon-separated
    ''' fields of every report line and go to SaveInventoryReport unchanged. Every exception is
    ''' caught and logged inside the method, so a caller cannot tell from the call whether any
    ''' counter was recorded.
    ''' </summary>
    Public Sub Brother_USB(ByVal Parceiro As String, ByVal Cliente As String)
        Try
            _logger.TraceLog("[Brother_USB]", "Start")
            _logger.TraceLog("[Brother_USB]", "Get Regex")
            ' The registry value is used as a file path, and only its directory part matters: the
            ' authentication file is expected in a Logs subfolder beneath it. If the file cannot
            ' be read, the block ends in the Catch at its bottom and the later blocks still run.
            Dim key As String = CStr(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\BROTHER\PRINTLINK\PRINT_PORTS\USB01", "APP_MODEL", Nothing))
            _logger.TraceLog("[Brother_USB]", "Check Authentication File Exists")
            Dim strAuth As String = IO.Path.GetDirectoryName(key) & "\Logs\Authentication.ini"
            _logger.TraceLog("[Brother_USB]", "Read All Lines")
            ' The whole file is read at once; each of the three scans below stops at the first
            ' line with its key (Exit For), so a repeated key further down is ignored.
            Dim lstParametrosAuth As String() = System.IO.File.ReadAllLines(strAuth)
            Dim CurrentSerial As String = String.Empty
            Dim CurrentUsage As String = String.Empty
            Dim CurrentUsageArray As String() = Nothing
            Dim ModelColor As Integer = 0
            _logger.TraceLog("[Brother_USB]", "Get Serial Number")
            For Each itmAuth As String In lstParametrosAuth
                If itmAuth.StartsWith("Serial Number") Then
                    ' The pattern =(.+) matches from the first equals sign to the end of the line,
                    ' so the key name itself is left out of the value.
                    CurrentSerial = GetRegex(itmAuth, "=(.+)")
                    Exit For
                End If
            Next
            _logger.TraceLog("[Brother_USB]", "Serial Number : " & CurrentSerial)
            _logger.TraceLog("[Brother_USB]", "Get Model Name")
            For Each itmAuth As String In lstParametrosAuth
                If itmAuth.StartsWith("AppModel") Then
                    CurrentUsage = GetRegex(itmAuth, "=(.+)")
                    Exit For
                End If
            Next
            _logger.TraceLog("[Brother_USB]", "Model Name : " & CurrentUsage)
            _logger.TraceLog("[Brother_USB]", "Get Counter")
            For Each itmAuth As String In lstParametrosAuth
                If itmAuth.StartsWith("Page Count") Then
                    ' The counter value is split on commas into an array; if no Page Count line
                    ' exists the array stays Nothing and indexing it further down throws, which
                    ' sends control to the outer Catch.
                    CurrentUsageArray = GetRegex(itmAuth, "=(.+)").Split(","c)
                    _logger.TraceLog("[Brother_USB]", "Get Counter : " & GetRegex(itmAuth, "=(.+)"))
                    Exit For
                End If
            Next
            ' Both the serial and the model must be non-empty before anything is written.
            If ((CurrentSerial <> String.Empty) And (CurrentUsage <> String.Empty)) Then
                Dim strCurrentDate As String = Format(Date.Now, "yyyy-MM-dd")
                ' Data is written only when the serial read equals one specific resource value; it
                ' is then replaced by another resource value, and any other serial ends the block
                ' without writing or logging anything.
                If (CurrentSerial.Equals(ResourceStrings.GetString(82557150))) Then
                    CurrentSerial = ResourceStrings.GetString(82423989)
                    _logger.TraceLog("[Brother_USB]", ResourceStrings.GetString(82557134))
                    For Each itmCount As String In CurrentUsageArray
                        _logger.TraceLog("[Brother_USB]", itmCount)
                    Next
                    ' The two elements are joined as text before conversion, not added: for the
                    ' comma-separated values 500,12,90,4, elements 1 and 3 give "12" & "4" =
                    ' "124", so ModelColor becomes 124. Fewer than four elements throws
                    ' IndexOutOfRangeException.
                    ModelColor = (CInt(CurrentUsageArray(1) & CurrentUsageArray(3)))
                    _logger.TraceLog("[Brother_USB]", "Counter Color : " & ModelColor)
                    ' The serial passed here is already the replacement value from the step above,
                    ' not the one read from the file.
                    WriteXmlDataUSB(CurrentUsage, ResourceStrings.GetString(82391832), CurrentSerial, strCurrentDate)
                    ' Clearing first leaves exactly one line in _reportLines for this block.
                    _reportLines.Clear()
                    ' Each report line is partner, client, date as yyyy-MM-dd and model, followed
                    ' by a resource suffix and the counter value.
                    _reportLines.Add(Parceiro & ";" & Cliente & ";" & strCurrentDate & ";" & CurrentUsage & ResourceStrings.GetString(82436922) & ModelColor)
                    ' The machine name plus a resource suffix fills the machine field; the last
                    ' argument here differs from the one passed by the later blocks.
                    SaveInventoryReport(Parceiro, Cliente, strCurrentDate, ResourceStrings.GetString(82391832), CurrentSerial, CurrentUsage, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name & ResourceStrings.GetString(82553817), String.Empty, ResourceStrings.GetString(82443000), ResourceStrings.GetString(82437233))
                    Try
                        _logger.TraceLog("[Brother_USB]", "Delete Authentication.ini")
                        ' Removing the file after saving means the next run finds no file and does
                        ' not report the same reading again; a failed delete is only logged.
                        My.Computer.FileSystem.DeleteFile(strAuth)
                    Catch ex As Exception
                        _logger.TraceLog("[Brother_USB]", "Erro Delete Authentication.ini : " & ex.Message)
                    End Try
                End If
            Else
                ' Reached when the serial or model line was missing or had no value after the
                ' equals sign.
                _logger.TraceLog("[Brother_USB]", ResourceStrings.GetString(82557016))
            End If
        Catch ex As Exception
            _logger.TraceLog("[Brother_USB]", "Error Authentication.ini : " & ex.Message)
        End Try
        ' The second block reads Authentication.ini from the application folder instead and parses
        ' each line by stripping the key text rather than with a regex.
        Try
            _reportLines.Clear()
            Dim lstContadores As New ArrayList
            lstContadores.Clear()
            Dim CurrentSerial As String = String.Empty
            Dim CurrentUsage As String = String.Empty
            Dim CurrentColorCounter As Integer = 0
            Dim strCurrentDate As String = Format(Date.Now, "yyyy-MM-dd")
            If (System.IO.File.Exists(My.Application.Info.DirectoryPath & "\Authentication.ini")) Then
                Dim reader As New StreamReader(My.Application.Info.DirectoryPath & "\Authentication.ini")
                Dim line As String = reader.ReadLine()
                ' ReadLine returns Nothing at end of file, which ends the loop; empty lines are
                ' still added as empty strings.
                Do While Not (line Is Nothing)
                    lstContadores.Add(line)
                    line = reader.ReadLine()
                Loop
                reader.Close()
                ' Unlike the first block, this loop does not stop at a match, so when a key
                ' appears more than once the last matching line wins.
                For i As Integer = 0 To (lstContadores.Count - 1)
                    If (lstContadores(i).ToString.StartsWith(ResourceStrings.GetString(82557437))) Then
                        ' Every "=" and ";" anywhere in the remainder is removed, not only the
                        ' separator: a value written as " = AB12;" after the key becomes
                        ' "S/NAB12".
                        CurrentSerial = ("S/N" & lstContadores(i).ToString.Replace(ResourceStrings.GetString(82557437), String.Empty).Replace("=", String.Empty).Replace(";", String.Empty).Trim)
                    End If
                    If (lstContadores(i).ToString.StartsWith(ResourceStrings.GetString(82557407))) Then
                        CurrentUsage = lstContadores(i).ToString.Replace(ResourceStrings.GetString(82557407), String.Empty).Replace("=", String.Empty).Replace(";", String.Empty).Trim
                    End If
                    If (lstContadores(i).ToString.StartsWith(ResourceStrings.GetString(82557378))) Then
                        ' CInt throws on non-numeric text, which abandons the whole block before
                        ' any XML or report is written; with no counter line the value stays 0.
                        CurrentColorCounter = CInt(lstContadores(i).ToString.Replace(ResourceStrings.GetString(82557378), String.Empty).Replace("=", String.Empty).Replace(";", String.Empty).Trim)
                    End If
                Next
                ' Same non-empty guard as the first block, but without the check of the serial
                ' against a resource value.
                If ((CurrentSerial <> String.Empty) And (CurrentUsage <> String.Empty)) Then
                    WriteXmlDataUSB(CurrentUsage, ResourceStrings.GetString(82391832), CurrentSerial, strCurrentDate)
                    ' One report line only, holding the single counter read above.
                    _reportLines.Add(Parceiro & ";" & Cliente & ";" & strCurrentDate & ";" & CurrentUsage & ResourceStrings.GetString(82436922) & CurrentColorCounter)
                    ' Compared with the first block, only the final argument differs.
                    SaveInventoryReport(Parceiro, Cliente, strCurrentDate, ResourceStrings.GetString(82391832), CurrentSerial, CurrentUsage, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name & ResourceStrings.GetString(82553817), String.Empty, ResourceStrings.GetString(82443000), ResourceStrings.GetString(82439333))
                    Try
                        ' A successful delete here makes the fifth block, which checks the same
                        ' file, find nothing and skip.
                        File.Delete(My.Application.Info.DirectoryPath & "\Authentication.ini")
                    Catch ex As Exception
                        _logger.TraceLog("[Brother_USB]", ResourceStrings.GetString(82557354))
                        _logger.TraceLog("[Brother_USB]", ex.Message)
                    End Try
                End If
            End If
        Catch ex As Exception
            _logger.TraceLog("[Brother_USB]", ResourceStrings.GetString(82557299))
            _logger.TraceLog("[Brother_USB]", ex.Message)
        End Try
        Try
            _reportLines.Clear()
            Dim lstContadores As New ArrayList
            lstContadores.Clear()
            Dim CurrentSerial As String = String.Empty
            Dim CurrentUsage As String = String.Empty
            Dim CurrentColorCounter As Integer = 0
            Dim strCurrentDate As String = Format(Date.Now, "yyyy-MM-dd")
            ' The third block reads BrotherStats.ini from the application folder, with the literal
            ' keys AppModel and Page Count for model and counter.
            If (System.IO.File.Exists(My.Application.Info.DirectoryPath & "\BrotherStats.ini")) Then
                Dim reader As New StreamReader(My.Application.Info.DirectoryPath & "\BrotherStats.ini")
                Dim line As String = reader.ReadLine()
                Do While Not (line Is Nothing)
                    lstContadores.Add(line)
                    line = reader.ReadLine()
                Loop
                reader.Close()
                For i As Integer = 0 To (lstContadores.Count - 1)
                    If (lstContadores(i).ToString.StartsWith(ResourceStrings.GetString(82557437))) Then
                        CurrentSerial = ("S/N" & lstContadores(i).ToString.Replace(ResourceStrings.GetString(82557437), String.Empty).Replace("=", String.Empty).Replace(";", String.Empty).Trim)
                    End If
                    If (lstContadores(i).ToString.StartsWith("AppModel")) Then
                        CurrentUsage = lstContadores(i).ToString.Replace("AppModel", String.Empty).Replace("=", String.Empty).Replace(";", String.Empty).Trim
                    End If
                    If (lstContadores(i).ToString.StartsWith("Page Count")) Then
                        ' Example: "Page Count=1500,320" loses its key and "=", leaving
                        ' "1500,320"; element 1 is "320", so the counter is 320. A line with no
                        ' comma throws.
                        Dim arrPageCount As String() = lstContadores(i).ToString.Replace("Page Count", String.Empty).Replace("=", String.Empty).Split(","c)
                        CurrentColorCounter = CInt(arrPageCount(1))
                    End If
                Next
                If ((CurrentSerial <> String.Empty) And (CurrentUsage <> String.Empty)) Then
                    WriteXmlDataUSB(CurrentUsage, ResourceStrings.GetString(82391832), CurrentSerial, strCurrentDate)
                    _reportLines.Add(Parceiro & ";" & Cliente & ";" & strCurrentDate & ";" & CurrentUsage & ResourceStrings.GetString(82436922) & CurrentColorCounter)
                    ' The second-to-last argument here differs from the one used by the two
                    ' Authentication.ini blocks in the application folder.
                    SaveInventoryReport(Parceiro, Cliente, strCurrentDate, ResourceStrings.GetString(82391832), CurrentSerial, CurrentUsage, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name & ResourceStrings.GetString(82553817), String.Empty, ResourceStrings.GetString(82439336), ResourceStrings.GetString(82439333))
                    Try
                        ' Once this delete succeeds, the fourth block finds no BrotherStats.ini
                        ' and does nothing; if this block fails before the delete, the fourth
                        ' block parses the same file again with its own rules.
                        File.Delete(My.Application.Info.DirectoryPath & "\BrotherStats.ini")
                    Catch ex As Exception
                        _logger.TraceLog("[Brother_USB]", ResourceStrings.GetString(82557209))
                        _logger.TraceLog("[Brother_USB]", ex.Message)
                    End Try
                End If
            End If
        Catch ex As Exception
            _logger.TraceLog("[Brother_USB]", ResourceStrings.GetString(82557299))
            _logger.TraceLog("[Brother_USB]", ex.Message)
        End Try
        ' The fourth block reads BrotherStats.ini with resource-defined keys, takes the first
        ' value of the counter line and collects three additional counters.
        Try
            _reportLines.Clear()
            Dim lstContadores As New ArrayList
            lstContadores.Clear()
            Dim CurrentSerial As String = String.Empty
            Dim CurrentUsage As String = String.Empty
            Dim CurrentColorCounter As Integer = 0
            Dim ExtraCounter1 As Integer = 0
            Dim ExtraCounter2 As Integer = 0
            Dim ExtraCounter3 As Integer = 0
            Dim strCurrentDate As String = Format(Date.Now, "yyyy-MM-dd")
            If (System.IO.File.Exists(My.Application.Info.DirectoryPath & "\BrotherStats.ini")) Then
                Dim reader As New StreamReader(My.Application.Info.DirectoryPath & "\BrotherStats.ini")
                Dim line As String = reader.ReadLine()
                Do While Not (line Is Nothing)
                    lstContadores.Add(line)
                    line = reader.ReadLine()
                Loop
                reader.Close()
                For i As Integer = 0 To (lstContadores.Count - 1)
                    If (lstContadores(i).ToString.StartsWith(ResourceStrings.GetString(82557437))) Then
                        CurrentSerial = ("S/N" & lstContadores(i).ToString.Replace(ResourceStrings.GetString(82557437), String.Empty).Replace("=", String.Empty).Replace(";", String.Empty).Trim)
                    End If
                    If (lstContadores(i).ToString.StartsWith(ResourceStrings.GetString(82557407))) Then
                        CurrentUsage = lstContadores(i).ToString.Replace(ResourceStrings.GetString(82557407), String.Empty).Replace("=", String.Empty).Replace(";", String.Empty).Trim
                    End If
                    If (lstContadores(i).ToString.StartsWith(ResourceStrings.GetString(82557378))) Then
                        Dim arrPageCount As String() = lstContadores(i).ToString.Replace(ResourceStrings.GetString(82557378), String.Empty).Replace("=", String.Empty).Split(","c)
                        ' Element 0 is used here, whereas the third block takes element 1 of its
                        ' Page Count line.
                        CurrentColorCounter = CInt(arrPageCount(0))
                    End If
                    If (lstContadores(i).ToString.StartsWith(ResourceStrings.GetString(82557678))) Then
                        Dim arrCounter1 As String() = lstContadores(i).ToString.Replace(ResourceStrings.GetString(82557678), String.Empty).Replace("=", String.Empty).Split(","c)
                        ' Each extra counter has its own Try, so unparsable text sets that counter
                        ' to 0 instead of abandoning the block as a bad main counter would.
                        Try
                            ExtraCounter1 = CInt(arrCounter1(0))
                        Catch ex As Exception
                            ExtraCounter1 = 0
                        End Try
                    End If
                    If (lstContadores(i).ToString.StartsWith(ResourceStrings.GetString(82557647))) Then
                        Dim arrCounter2 As String() = lstContadores(i).ToString.Replace(ResourceStrings.GetString(82557647), String.Empty).Replace("=", String.Empty).Split(","c)
                        Try
                            ExtraCounter2 = CInt(arrCounter2(0))
                        Catch ex As Exception
                            ExtraCounter2 = 0
                        End Try
                    End If
                    If (lstContadores(i).ToString.StartsWith(ResourceStrings.GetString(82557615))) Then
                        Dim arrCounter3 As String() = lstContadores(i).ToString.Replace(ResourceStrings.GetString(82557615), String.Empty).Replace("=", String.Empty).Split(","c)
                        Try
                            ExtraCounter3 = CInt(arrCounter3(0))
                        Catch ex As Exception
                            ExtraCounter3 = 0
                        End Try
                    End If
                    ' Every line of the file is logged, whether or not it matched a key.
                    _logger.TraceLog("[Brother_USB]", CStr(lstContadores(i)))
                Next
                If ((CurrentSerial <> String.Empty) And (CurrentUsage <> String.Empty)) Then
                    WriteXmlDataUSB(CurrentUsage, ResourceStrings.GetString(82391832), CurrentSerial, strCurrentDate)
                    ' Four report lines are added, in the order main counter, extra counter 2,
                    ' extra counter 3, extra counter 1, each with its own resource suffix between
                    ' model and value.
                    _reportLines.Add(Parceiro & ";" & Cliente & ";" & strCurrentDate & ";" & CurrentUsage & ResourceStrings.GetString(82436922) & CurrentColorCounter)
                    _reportLines.Add(Parceiro & ";" & Cliente & ";" & strCurrentDate & ";" & CurrentUsage & ResourceStrings.GetString(82437526) & ExtraCounter2)
                    _reportLines.Add(Parceiro & ";" & Cliente & ";" & strCurrentDate & ";" & CurrentUsage & ResourceStrings.GetString(82437538) & ExtraCounter3)
                    _reportLines.Add(Parceiro & ";" & Cliente & ";" & strCurrentDate & ";" & CurrentUsage & ResourceStrings.GetString(82437499) & ExtraCounter1)
                    ' Passes the same trailing arguments as the third block.
                    SaveInventoryReport(Parceiro, Cliente, strCurrentDate, ResourceStrings.GetString(82391832), CurrentSerial, CurrentUsage, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name & ResourceStrings.GetString(82553817), String.Empty, ResourceStrings.GetString(82439336), ResourceStrings.GetString(82439333))
                    Try
                        ' Deletes BrotherStats.ini only after all four lines and the inventory
                        ' report have been produced.
                        File.Delete(My.Application.Info.DirectoryPath & "\BrotherStats.ini")
                    Catch ex As Exception
                        _logger.TraceLog("[Brother_USB]", ResourceStrings.GetString(82557209))
                        _logger.TraceLog("[Brother_USB]", ex.Message)
                    End Try
                End If
            End If
        Catch ex As Exception
            _logger.TraceLog("[Brother_USB]", ResourceStrings.GetString(82557299))
            _logger.TraceLog("[Brother_USB]", ex.Message)
        End Try
        ' The fifth block reads the application-folder Authentication.ini again, with the literal
        ' keys of the third block; it only finds the file if the second block did not delete it.
        Try
            _reportLines.Clear()
            Dim lstContadores As New ArrayList
            lstContadores.Clear()
            Dim CurrentSerial As String = String.Empty
            Dim CurrentUsage As String = String.Empty
            Dim CurrentColorCounter As Integer = 0
            Dim strCurrentDate As String = Format(Date.Now, "yyyy-MM-dd")
            If (System.IO.File.Exists(My.Application.Info.DirectoryPath & "\Authentication.ini")) Then
                Dim reader As New StreamReader(My.Application.Info.DirectoryPath & "\Authentication.ini")
                Dim line As String = reader.ReadLine()
                Do While Not (line Is Nothing)
                    lstContadores.Add(line)
                    line = reader.ReadLine()
                Loop
                reader.Close()
                For i As Integer = 0 To (lstContadores.Count - 1)
                    If (lstContadores(i).ToString.StartsWith(ResourceStrings.GetString(82557437))) Then
                        CurrentSerial = ("S/N" & lstContadores(i).ToString.Replace(ResourceStrings.GetString(82557437), String.Empty).Replace("=", String.Empty).Replace(";", String.Empty).Trim)
                    End If
                    If (lstContadores(i).ToString.StartsWith("AppModel")) Then
                        CurrentUsage = lstContadores(i).ToString.Replace("AppModel", String.Empty).Replace("=", String.Empty).Replace(";", String.Empty).Trim
                    End If
                    If (lstContadores(i).ToString.StartsWith("Page Count")) Then
                        ' The line is split without removing the key first: "Page Count=1500,320"
                        ' gives "Page Count=1500" and "320", so element 1 is still "320" and only
                        ' element 0 carries the key text.
                        Dim arrPageCount As String() = lstContadores(i).ToString.Split(","c)
                        CurrentColorCounter = CInt(arrPageCount(1))
                    End If
                Next
                ' Same non-empty guard as the other blocks in the application folder.
                If ((CurrentSerial <> String.Empty) And (CurrentUsage <> String.Empty)) Then
                    WriteXmlDataUSB(CurrentUsage, ResourceStrings.GetString(82391832), CurrentSerial, strCurrentDate)
                    _reportLines.Add(Parceiro & ";" & Cliente & ";" & strCurrentDate & ";" & CurrentUsage & ResourceStrings.GetString(82436922) & CurrentColorCounter)
                    ' Passes the same arguments as the second block, which reads the same file.
                    SaveInventoryReport(Parceiro, Cliente, strCurrentDate, ResourceStrings.GetString(82391832), CurrentSerial, CurrentUsage, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name & ResourceStrings.GetString(82553817), String.Empty, ResourceStrings.GetString(82443000), ResourceStrings.GetString(82439333))
                    Try
                        ' Deleting the file here stops the next run from reporting the same
                        ' reading again.
                        File.Delete(My.Application.Info.DirectoryPath & "\Authentication.ini")
                    Catch ex As Exception
                        _logger.TraceLog("[Brother_USB]", ResourceStrings.GetString(82557354))
                        _logger.TraceLog("[Brother_USB]", ex.Message)
                    End Try
                End If
            End If
        Catch ex As Exception
            ' Any failure in this block, such as a non-numeric counter or a Page Count line
            ' without a comma, ends here with two log entries.
            _logger.TraceLog("[Brother_USB]", ResourceStrings.GetString(82557299))
            _logger.TraceLog("[Brother_USB]", ex.Message)
        End Try
    End Sub

#End Region

#End Region
#End Region

End Class
