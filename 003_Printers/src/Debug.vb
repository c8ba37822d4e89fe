' Appends timestamped lines to size-capped files in folders beside the running executable: a
' per-service trace log and a per-device CSV page history, both written only when LogConfig.ini
' exists there, and a per-serial error log written without that check. Each method runs the same
' steps: create the folder, delete the file once it passes a byte cap, create it if absent, then
' open it for append, write one line and close it. Errors inside those steps are caught and
' dropped, so a failed write does not reach the caller.
Imports System.IO
Public Class Debug
    Sub TraceLog(ByVal ServiceName As String, ByVal TraceInfo As String)  'Trace
        Dim TraceFile As String = ServiceName + "_Trace.log"
        Dim TraceWrite As StreamWriter
        Dim sFileExists As Boolean
        Dim fifInfoFile As IO.FileInfo
        ' Each line is the local time as yyyy-MM-dd HH:mm:ss, a pipe, then the message text.
        Dim TraceLine As String = Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss") + "|" + TraceInfo

        ' Logging is switched on only by the presence of LogConfig.ini next to the executable; its
        ' contents are not read.
        sFileExists = File.Exists(My.Application.Info.DirectoryPath + "\" + "LogConfig.ini")

        If sFileExists.Equals(True) Then
            ' The empty Catch swallows any IO error, such as a locked file or missing rights, so
            ' the caller's work carries on without a trace line.
            Try
                sFileExists = Directory.Exists(My.Application.Info.DirectoryPath + "\Log\")
                If sFileExists.Equals(False) Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath + "\Log\")
                End If

                'Check if there is a log file existance
                sFileExists = File.Exists(My.Application.Info.DirectoryPath + "\Log\" + TraceFile)

                If sFileExists.Equals(True) Then
                    fifInfoFile = New IO.FileInfo(My.Application.Info.DirectoryPath + "\Log\" + TraceFile)
                    ' Past 1024000 bytes (1000 KiB) the file is deleted outright rather than
                    ' trimmed, so earlier history is lost and a fresh file follows.
                    If fifInfoFile.Length > 1024000 Then
                        fifInfoFile.Delete()
                    End If
                End If

                'Check if there is a log file existance
                sFileExists = File.Exists(My.Application.Info.DirectoryPath + "\Log\" + TraceFile)

                ' Existence is checked again because the delete above may have just removed the
                ' file; creating it empty here lets the append below find it.
                If sFileExists.Equals(False) Then
                    TraceWrite = New StreamWriter(My.Application.Info.DirectoryPath + "\Log\" + TraceFile)
                    TraceWrite.Close()
                End If

                sFileExists = File.Exists(My.Application.Info.DirectoryPath + "\Log\" + TraceFile)
                If sFileExists Then
                    TraceWrite = New StreamWriter(My.Application.Info.DirectoryPath + "\Log\" + TraceFile, True)
                    TraceWrite.WriteLine(TraceLine)
                    TraceWrite.Close()
                End If
            Catch exp As Exception
            End Try
        End If
    End Sub

    Sub TraceLogExt(ByVal ServiceName As String, ByVal TraceInfo As String)  'Trace
        ' Forwards unchanged to TraceLog, so the same LogConfig.ini switch and size cap apply.
        TraceLog(ServiceName, TraceInfo)
    End Sub

    ''' <summary>
    ''' Writes to ERR_SPL_&lt;Serial&gt;.log in the Log folder with no LogConfig.ini check, so these
    ''' lines are recorded even when tracing is off.
    ''' </summary>
    Sub SPL_Error(ByVal Serial As String, ByVal TraceInfo As String)  'Trace
        Dim TraceFile As String = "ERR_SPL_" + Serial + ".log"
        Dim TraceWrite As StreamWriter
        Dim sFileExists As Boolean
        Dim fifInfoFile As IO.FileInfo
        Dim TraceLine As String = Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss") + "|" + TraceInfo

        Try
            sFileExists = Directory.Exists(My.Application.Info.DirectoryPath + "\Log\")
            If sFileExists.Equals(False) Then
                Directory.CreateDirectory(My.Application.Info.DirectoryPath + "\Log\")
            End If

            'Check if there is a log file existance
            sFileExists = File.Exists(My.Application.Info.DirectoryPath + "\Log\" + TraceFile)

            If sFileExists.Equals(True) Then
                fifInfoFile = New IO.FileInfo(My.Application.Info.DirectoryPath + "\Log\" + TraceFile)
                ' The cap here is 102400 bytes (100 KiB), a tenth of the trace log's.
                If fifInfoFile.Length > 102400 Then
                    fifInfoFile.Delete()
                End If
            End If

            'Check if there is a log file existance
            sFileExists = File.Exists(My.Application.Info.DirectoryPath + "\Log\" + TraceFile)

            If sFileExists.Equals(False) Then
                TraceWrite = New StreamWriter(My.Application.Info.DirectoryPath + "\Log\" + TraceFile)
                TraceWrite.Close()
            End If

            sFileExists = File.Exists(My.Application.Info.DirectoryPath + "\Log\" + TraceFile)
            If sFileExists Then
                TraceWrite = New StreamWriter(My.Application.Info.DirectoryPath + "\Log\" + TraceFile, True)
                TraceWrite.WriteLine(TraceLine)
                TraceWrite.Close()
            End If
        Catch exp As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Keeps one CSV per device, named Model_Serial_SPL.csv, in the SPL folder, only when
    ''' LogConfig.ini exists.
    ''' </summary>
    Sub SPL_Trace(ByVal Model As String, ByVal Serial As String, ByVal TraceInfo As String)  'Trace
        Dim TraceFile As String = Model + "_" + Serial + "_SPL.csv"
        Dim TraceWrite As StreamWriter
        Dim sFileExists As Boolean
        Dim fifInfoFile As IO.FileInfo
        ' Only the date and a comma are prefixed; for rows to match the five-column header,
        ' TraceInfo must carry the time and the three page values as comma-separated fields.
        Dim TraceLine As String = Format(DateTime.Now, "yyyy-MM-dd") + "," + TraceInfo

        sFileExists = File.Exists(My.Application.Info.DirectoryPath + "\" + "LogConfig.ini")

        If sFileExists.Equals(True) Then
            Try
                sFileExists = Directory.Exists(My.Application.Info.DirectoryPath + "\SPL\")
                If sFileExists.Equals(False) Then
                    Directory.CreateDirectory(My.Application.Info.DirectoryPath + "\SPL\")
                End If

                'Check if there is a log file existance
                sFileExists = File.Exists(My.Application.Info.DirectoryPath + "\SPL\" + TraceFile)

                If sFileExists.Equals(True) Then
                    fifInfoFile = New IO.FileInfo(My.Application.Info.DirectoryPath + "\SPL\" + TraceFile)
                    ' Past 15360000 bytes (15000 KiB) the whole history is deleted and a new file
                    ' with a fresh header starts.
                    If fifInfoFile.Length > 15360000 Then
                        fifInfoFile.Delete()
                    End If
                End If

                'Check if there is a log file existance
                sFileExists = File.Exists(My.Application.Info.DirectoryPath + "\SPL\" + TraceFile)

                If sFileExists.Equals(False) Then
                    TraceWrite = New StreamWriter(My.Application.Info.DirectoryPath + "\SPL\" + TraceFile, True)
                    ' The header is written only when the file is newly created, so each file
                    ' begins with one header row.
                    TraceWrite.WriteLine("Date,Time,Total Pages,Color Pages,Mono Pages")
                    TraceWrite.Close()
                End If

                sFileExists = File.Exists(My.Application.Info.DirectoryPath + "\SPL\" + TraceFile)
                If sFileExists Then
                    TraceWrite = New StreamWriter(My.Application.Info.DirectoryPath + "\SPL\" + TraceFile, True)
                    TraceWrite.WriteLine(TraceLine)
                    TraceWrite.Close()
                End If
            Catch exp As Exception
            End Try
        End If
    End Sub
End Class
