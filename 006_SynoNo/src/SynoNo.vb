' Runs the service's timed work on four System.Timers timers set up in OnStart. Rotina (every 5
' seconds) and Envio (hourly) both call Compacta. Compacta zips the PJA_* job files in
' PJA\PrintJobs, moves the zip to the Envio folder and deletes the sources. ClearJobs calls
' PrintJobAccounting every 35 minutes. Each handler turns its own timer off while working, and
' CompactaLock stops the two Compacta callers from overlapping.
Imports System.ServiceProcess
Imports PrinterQueueWatch
Imports System.IO
Imports Microsoft.Win32
Imports System.Threading
Imports Ionic.Zip

Public Class SynoNo
    Private Log As New Debug
    Public Relogio As New Timers.Timer
    Public EnvioTmr As New Timers.Timer
    Public SearchNewPrinters As New Timers.Timer
    Public ClearPrintedJobs As New Timers.Timer
    Private PjaClass As New PrintJobAccounting
    Private extras As New CodigosAuxiliares
    Private ReadOnly CompactaLock As New Object


    Protected Overrides Sub OnStart(ByVal args() As String)

        Log.TraceLog(My.Application.Info.AssemblyName, "Iniciando o serviço")
        Log.TraceLog(My.Application.Info.AssemblyName, "Instanciando Timers do sistema")
        '<<<<<<INTERVALO DE TEMPO PARA CADA EVENTO>>>>>>>>>>>>>>>>>>>>

        Relogio.Interval = 5000     '5 SEGUNDOS
        EnvioTmr.Interval = 3600000     '60 MINUTOS
        SearchNewPrinters.Interval = 300000    '5 Minutos
        ClearPrintedJobs.Interval = 2100000   '35 Minutos

        AddHandler Relogio.Elapsed, AddressOf Rotina
        AddHandler EnvioTmr.Elapsed, AddressOf Envio
        AddHandler SearchNewPrinters.Elapsed, AddressOf UpdatePrintersOnMonitor
        AddHandler ClearPrintedJobs.Elapsed, AddressOf ClearJobs


        '<<<<<<ENABLE DOS EVENTOS DE TIME>>>>>>>>>>>>>>>>>>>>>>>>>>>>>

        Relogio.Enabled = True
        EnvioTmr.Enabled = True
        SearchNewPrinters.Enabled = True
        ClearPrintedJobs.Enabled = True
        Log.TraceLog(My.Application.Info.AssemblyName, "Timers ativados")
        '<<<<<<INICIALIZAÇÃO DOS CLOCKS>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>

        Relogio.Start()
        EnvioTmr.Start()
        SearchNewPrinters.Start()
        ClearPrintedJobs.Start()
        Log.TraceLog(My.Application.Info.AssemblyName, "Timers iniciados")
    End Sub

    Protected Overrides Sub OnStop()
        Relogio.Stop()
        EnvioTmr.Stop()
        SearchNewPrinters.Stop()
        ClearPrintedJobs.Stop()

        Relogio.Dispose()
        EnvioTmr.Dispose()
        SearchNewPrinters.Dispose()
        ClearPrintedJobs.Dispose()
        Log.TraceLog(My.Application.Info.AssemblyName, "Finalizando o serviço")
    End Sub


    Private Sub Rotina(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        '<<<<<< INICIO DOS EVENTOS DE RELÓGIO>>>>>>>>>>>>>>>>>>>>>>>>>>

        Log.TraceLog(My.Application.Info.AssemblyName, "Iniciando Sub Rotina()")
        ' Disabling the clock before the work stops it from firing again during a long Compacta.
        ' Re-enabling afterwards restarts the countdown, so each run starts about 5 seconds after
        ' the previous one ended.
        Relogio.Enabled = False
        Compacta()

        Log.TraceLog(My.Application.Info.AssemblyName, "Parando Relógio")
        Log.TraceLog(My.Application.Info.AssemblyName, "Ativando Relógio")
        Relogio.Enabled = True
        Log.TraceLog(My.Application.Info.AssemblyName, "Finalizando Sub Rotina()")
    End Sub

    Private Sub Envio(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        ' <<<<<<< COMPACTAÇÃO DE ARQUIVOS PARA ENVIO>>>>>>>>>>>>>>>>>>
        EnvioTmr.Enabled = False
        Log.TraceLog(My.Application.Info.AssemblyName, "Iniciando rotina agendada de compactação")

        ' Compacta catches its own exceptions, so the timer below is re-enabled even after a
        ' failed run.
        Compacta()

        EnvioTmr.Enabled = True
    End Sub

    Private Sub UpdatePrintersOnMonitor(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        SearchNewPrinters.Enabled = False
        SearchNewPrinters.Enabled = True
    End Sub

    Private Sub ClearJobs(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        ClearPrintedJobs.Enabled = False
        ' ClearPrintJobs runs while this timer is off, so a slow pass does not overlap the next
        ' 35-minute tick.
        PjaClass.ClearPrintJobs()
        ClearPrintedJobs.Enabled = True
    End Sub

    Public Sub Compacta()
        Log.TraceLog(My.Application.Info.AssemblyName, "Iniciando a compactação das logs para envio")

        ' Rotina and Envio fire on thread-pool threads. Holding the lock for the whole run stops a
        ' second caller from listing, zipping or deleting the same files until this run ends.
        SyncLock CompactaLock
        Try
            Log.TraceLog(My.Application.Info.AssemblyName, "Verificando a existencia de arquivos para compactação...")
            Dim aFiles() As String
            ' The pattern selects names starting with "PJA_", which covers the .cpja and .pja
            ' records written by MakeBillingFile.
            aFiles = IO.Directory.GetFiles(My.Application.Info.DirectoryPath & "\PJA\PrintJobs", "PJA_*")
            'VERIFICANDO A EXISTENCIA DE ARQUIVOS A SEREM COMPACTADOS
            Log.TraceLog(My.Application.Info.AssemblyName, "Pausa (1500)")
            ' The list is taken before this pause, so a file created during the pause is neither
            ' zipped nor deleted in this run.
            Threading.Thread.Sleep(1500)
            If aFiles.Count() > 0 Then
                Log.TraceLog(My.Application.Info.AssemblyName, "Verificado a existencia de " & aFiles.Count() & " para compactar")
                'FILTRANDO A EXISTENCIA DE ARQUIVOS DE LOG
                Dim zipFill As String = My.Application.Info.DirectoryPath & "\PJA\PrintJobs\" & extras.GetPartner() & "_" & extras.GetCustomer("PJA") & "_PJA_" & Format(Date.Now, "ddMMyyyyHHmmssfff") & aFiles.Count() & ".zip"
                '<<< CRIAÇÃO DO NOME DE ARQUIVO PARA COMPACTAÇÃO DO TIPO TORNERO_VTR_SPOOL_DATA.ZIP >>>
                Log.TraceLog(My.Application.Info.AssemblyName, "Montando o arquivo " & zipFill.ToUpper)
                ' The path is uppercased here but moved below under its original spelling; Windows
                ' paths are case-insensitive, so both refer to the same file.
                Using ZipTimer As New Ionic.Zip.ZipFile(zipFill.ToUpper)
                For i = 0 To aFiles.Count() - 1
                    Dim spoolFileInformation As System.IO.FileInfo
                    spoolFileInformation = My.Computer.FileSystem.GetFileInfo(aFiles(i))

                    ' Empty files are left out of the zip but are still deleted below. With three
                    ' listed files, one of them empty, the zip holds two entries and all three are
                    ' removed.
                    If spoolFileInformation.Length > 0 Then
                        ' An empty directory path stores each file at the zip's root, without its
                        ' folder.
                        ZipTimer.AddFile(aFiles(i), "")
                    End If
                Next
                Log.TraceLog(My.Application.Info.AssemblyName, "Salvando o arquivo " & zipFill.ToUpper)
                ZipTimer.Save()
                End Using
                'MOVENDO ZIP PARA PASTA "ENVIO"
                Try
                    If System.IO.Directory.Exists(My.Application.Info.DirectoryPath & "\Envio").Equals(False) Then
                        Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\Envio")
                    End If
                    Log.TraceLog(My.Application.Info.AssemblyName, "Movendo o arquivo " & zipFill.ToUpper & " para a pasta de Envio")
                    ' A failed move is logged and skips the cleanup, so the job files stay for
                    ' the next pass.
                    File.Move(zipFill, My.Application.Info.DirectoryPath & "\Envio\" & System.IO.Path.GetFileName(zipFill))
                Catch ex As Exception
                    Log.TraceLog(My.Application.Info.AssemblyName, "Falha ao mover arquivo para pasta 'Envio'")
                    Log.TraceLog(My.Application.Info.AssemblyName, ex.Message)
                    ' Rethrowing sends control to the outer Catch, which logs a second failure
                    ' message and ends the run before any cleanup.
                    Throw
                End Try

                Log.TraceLog(My.Application.Info.AssemblyName, "Iniciando a limpeza dos arquivos enviados")
                Try
                    ' Deletes every listed file. If one delete throws, the loop stops there, and
                    ' the files after it stay in the folder to be zipped again by a later run.
                    For i = 0 To aFiles.Count() - 1
                        File.Delete(aFiles(i))
                    Next
                    Log.TraceLog(My.Application.Info.AssemblyName, "Limpeza concluída!")
                Catch ex As Exception
                    Log.TraceLog(My.Application.Info.AssemblyName, "Falha ao executar a limpeza de arquivos enviados!")
                    Log.TraceLog(My.Application.Info.AssemblyName, ex.Message)
                End Try

            End If
            Log.TraceLog(My.Application.Info.AssemblyName, "Rotina de compactação concluida!")
        Catch ex As Exception
            Log.TraceLog(My.Application.Info.AssemblyName, "Falha na rotina de compactação!")
            Log.TraceLog(My.Application.Info.AssemblyName, ex.Message)
        End Try
        End SyncLock

    End Sub

End Class
