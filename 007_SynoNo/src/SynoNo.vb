' Runs as a Windows service that drives the print-accounting work from System.Timers timers. At
' start it picks a 5-second loop, or a 500 ms loop when a PASSIVEMODE file sits beside the
' executable. Other timers handle hourly compaction, a five-minute printer scan and a one-minute
' launch of TorneRoPjaSplCleaner.exe. Printer data is registered once at 10 seconds and then every
' 245 minutes. Most handlers turn their own timer off while working and back on afterwards, so the
' next interval counts from the end of the work. Compacta, reached from both the 5-second loop and
' the hourly timer, zips the PJA_ records from MakeBillingFile into the Envio folder under a lock.
Imports System.ServiceProcess
Imports System.Timers
Imports System.Threading
Imports TorneRo
Imports Ionic.Zip
Imports Microsoft.Win32

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class SynoNo
    Inherits System.ServiceProcess.ServiceBase

    Private Log As New Debug
    Public Relogio As New System.Timers.Timer
    Public Migracao As New System.Timers.Timer
    Public EnvioTmr As New System.Timers.Timer
    Public SearchNewPrinters As New System.Timers.Timer
    Public ClearPrintedJobs As New System.Timers.Timer
    Public SetPrinterData As New System.Timers.Timer
    Public SetPrinterDataInit As New System.Timers.Timer
    Public PassiveMode As New System.Timers.Timer
    ''' <summary>
    ''' A single PrintJobAccounting instance is shared by every handler, which can run on different
    ''' thread-pool threads.
    ''' </summary>
    Dim PjaClass As New PrintJobAccounting
    Dim extras As New CodigosAuxiliares
    Dim Migra As New MakeBillingFile
    ''' <summary>
    ''' Set in OnStart only in passive mode and cleared by the first PassMode tick, so
    ''' SetKeepDocuments runs once from that path.
    ''' </summary>
    Public InitKeep As Boolean
    ''' <summary>
    ''' Serializes Compacta, because Rotina and Envio can call it on different threads at the same
    ''' moment.
    ''' </summary>
    Private ReadOnly CompactaLock As New Object

    Protected Overrides Sub OnStart(ByVal args() As String)

        Log.TraceLog(My.Application.Info.AssemblyName, "Iniciando o serviço")
        Log.TraceLog(My.Application.Info.AssemblyName, "Instanciando Timers do sistema")

        ' Intervals are in milliseconds: 3600000 is one hour, (1000 * 60) * 5 is five minutes and
        ' 14700000 is 245 minutes. SetPrinterDataInit and Migracao fire only once, because their
        ' handlers switch them off.
        Relogio.Interval = 5000
        EnvioTmr.Interval = 3600000
        SearchNewPrinters.Interval = (1000 * 60) * 5
        ClearPrintedJobs.Interval = 60000
        SetPrinterData.Interval = 14700000
        SetPrinterDataInit.Interval = 10000
        PassiveMode.Interval = 500
        Migracao.Interval = 500

        AddHandler Migracao.Elapsed, AddressOf MigraUsb
        AddHandler Relogio.Elapsed, AddressOf Rotina
        AddHandler EnvioTmr.Elapsed, AddressOf Envio
        AddHandler SearchNewPrinters.Elapsed, AddressOf UpdatePrintersOnMonitor
        AddHandler ClearPrintedJobs.Elapsed, AddressOf ClearJobs
        AddHandler SetPrinterData.Elapsed, AddressOf SetData
        AddHandler SetPrinterDataInit.Elapsed, AddressOf SetDataInit
        AddHandler PassiveMode.Elapsed, AddressOf PassMode

        ' Setting Enabled to True already starts a System.Timers.Timer, so the Start calls below
        ' add nothing. Migracao runs on Enabled alone.
        Migracao.Enabled = True
        EnvioTmr.Enabled = True
        SearchNewPrinters.Enabled = True
        ClearPrintedJobs.Enabled = True
        SetPrinterData.Enabled = True
        SetPrinterDataInit.Enabled = True

        Log.TraceLog(My.Application.Info.AssemblyName, "Timers ativados")

        ' The choice between Relogio and PassiveMode is made only here, at start.
        ' UpdatePrintersOnMonitor checks the same file again on every tick.
        If System.IO.File.Exists(My.Application.Info.DirectoryPath & "\PASSIVEMODE").Equals(False) Then
            Relogio.Enabled = True
            Relogio.Start()
        Else
            PassiveMode.Enabled = True
            PassiveMode.Start()
            InitKeep = True
        End If

        EnvioTmr.Start()
        SearchNewPrinters.Start()
        ClearPrintedJobs.Start()
        SetPrinterData.Start()
        SetPrinterDataInit.Start()

        Log.TraceLog(My.Application.Info.AssemblyName, "Timers iniciados")
        Log.TraceLogExt(My.Application.Info.AssemblyName, "Serviço iniciado de forma controlada")

    End Sub

    Protected Overrides Sub OnStop()

        PjaClass.Release_Resources()

        ' Stop prevents new Elapsed events but does not wait for a handler that is already running
        ' on another thread.
        Relogio.Stop()
        EnvioTmr.Stop()
        SearchNewPrinters.Stop()
        ClearPrintedJobs.Stop()
        SetPrinterData.Stop()
        SetPrinterDataInit.Stop()
        PassiveMode.Stop()

        Relogio.Dispose()
        EnvioTmr.Dispose()
        SearchNewPrinters.Dispose()
        ClearPrintedJobs.Dispose()
        SetPrinterData.Dispose()
        SetPrinterDataInit.Dispose()
        PassiveMode.Dispose()

        Log.TraceLog(My.Application.Info.AssemblyName, "Finalizando o serviço")
        Log.TraceLogExt(My.Application.Info.AssemblyName, "Serviço finalizado de forma controlada")

    End Sub

    ''' <summary>
    ''' The normal-mode loop zips pending records and then adds printers to the monitor while
    ''' Relogio is off. A slow pass therefore delays the next tick rather than overlapping it.
    ''' </summary>
    Private Sub Rotina(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)

        Log.TraceLog(My.Application.Info.AssemblyName, "Iniciando Sub Rotina()")

        Relogio.Enabled = False

        Compacta()

        Log.TraceLog(My.Application.Info.AssemblyName, "Parando Relógio")

        PjaClass.Add_Printers_On_Monitor()

        Log.TraceLog(My.Application.Info.AssemblyName, "Ativando Relógio")

        Relogio.Enabled = True

        Log.TraceLog(My.Application.Info.AssemblyName, "Finalizando Sub Rotina()")

    End Sub

    ''' <summary>
    ''' This hourly compaction also runs in passive mode, where Rotina is never enabled. If it
    ''' coincides with Rotina, one call waits on CompactaLock.
    ''' </summary>
    Private Sub Envio(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)

        EnvioTmr.Enabled = False
        Log.TraceLog(My.Application.Info.AssemblyName, "Iniciando rotina agendada de compactação")
        Compacta()
        EnvioTmr.Enabled = True

    End Sub

    ''' <summary>
    ''' In normal mode this looks for added and removed printers. In passive mode it only reapplies
    ''' SetKeepDocuments every five minutes.
    ''' </summary>
    Private Sub UpdatePrintersOnMonitor(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)

        SearchNewPrinters.Enabled = False

        If System.IO.File.Exists(My.Application.Info.DirectoryPath & "\PASSIVEMODE").Equals(False) Then
            PjaClass.NewPrintersOnMonitor()
            PjaClass.ObsoletePrinters()
        Else
            PjaClass.SetKeepDocuments()
        End If

        SearchNewPrinters.Enabled = True

    End Sub

    ''' <summary>
    ''' Process.Start returns once the cleaner is launched and does not wait for it to exit. The
    ''' timer is re-armed at once, so a new instance can start every minute.
    ''' </summary>
    Private Sub ClearJobs(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)

        ClearPrintedJobs.Enabled = False

        Try
            Process.Start(My.Application.Info.DirectoryPath & "\TorneRoPjaSplCleaner.exe")
        Catch ex As Exception
            Log.TraceLog(My.Application.Info.AssemblyName, "Falha ao chamar TorneRoPjaCleaner.exe")
            Log.TraceLog(My.Application.Info.AssemblyName, ex.Message)
        End Try

        ClearPrintedJobs.Enabled = True

    End Sub

    Private Sub SetData(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)

        SetPrinterData.Enabled = False

        PjaClass.SetPrinterDataRegister()

        SetPrinterData.Enabled = True

    End Sub

    ''' <summary>
    ''' Calling Stop after the single call makes this a one-off registration 10 seconds after start.
    ''' SetData repeats it every 245 minutes.
    ''' </summary>
    Private Sub SetDataInit(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)

        SetPrinterDataInit.Enabled = False

        PjaClass.SetPrinterDataRegister()

        SetPrinterDataInit.Stop()

    End Sub

    ''' <summary>
    ''' Once InitKeep is cleared, the 500 ms ticks do nothing except switch the timer off and on.
    ''' </summary>
    Private Sub PassMode(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)

        PassiveMode.Enabled = False

        If InitKeep.Equals(True) Then

            PjaClass.SetKeepDocuments()

            InitKeep = False

        End If

        PassiveMode.Enabled = True

    End Sub

    ''' <summary>
    ''' Takes a snapshot of PrintJobs, zips the non-empty records into one archive, moves the
    ''' archive to Envio and then deletes the listed files.
    ''' </summary>
    Sub Compacta()

        Log.TraceLog(My.Application.Info.AssemblyName, "Iniciando a compactação das logs para envio")

        SyncLock CompactaLock
        Try

            Log.TraceLog(My.Application.Info.AssemblyName, "Verificando a existencia de arquivos para compactação...")

            ' Only names starting with PJA_ are taken. That covers .cpja files and any .pja left
            ' behind when encryption failed.
            Dim FileList() As String = IO.Directory.GetFiles(My.Application.Info.DirectoryPath & "\PJA\PrintJobs", "PJA_*")

            Log.TraceLog(My.Application.Info.AssemblyName, "Pausa (1500)")

            ' The pause comes after the listing, so files created during it are neither zipped nor
            ' deleted this time and wait for the next run.
            Thread.Sleep(1500)

            If FileList.Count > 0 Then

                Log.TraceLog(My.Application.Info.AssemblyName, "Verificado a existencia de " & FileList.Count & " para compactar")

                ' Example: partner P1, customer C2 and three files give P1_C2_PJA_, then the
                ' 17-digit stamp, then 3, then .ZIP. ToUpper applies only to the file name, not
                ' the directory. The zip is built in PrintJobs before it is moved.
                Dim FileName As String = My.Application.Info.DirectoryPath & "\PJA\PrintJobs\" & _
                    (extras.GetPartner & "_" & _
                    extras.GetCustomer("PJA") & "_" & _
                    "PJA_" & _
                    Format(DateTime.Now, "ddMMyyyyHHmmssfff") & _
                    FileList.Count & ".zip").ToUpper


                Log.TraceLog(My.Application.Info.AssemblyName, "Montando o arquivo " & FileName.ToUpper)

                ' Using disposes the archive after Save, which releases the file before File.Move
                ' below.
                Using Zipper As ZipFile = New ZipFile(FileName)

                Dim i As Integer

                For i = 0 To FileList.Count - 1

                    Dim Infor As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(FileList(i))

                    ' Zero-length files are left out of the archive, but the cleanup loop runs
                    ' over the full list and deletes them too. The second AddFile argument puts
                    ' each file at the archive root instead of under its disk path.
                    If Infor.Length > 0 Then
                        Zipper.AddFile(FileList(i), "")
                    End If

                Next

                Log.TraceLog(My.Application.Info.AssemblyName, "Salvando o arquivo " & FileName.ToUpper)

                Zipper.Save()
                End Using

                Try

                    If IO.Directory.Exists(My.Application.Info.DirectoryPath & "\Envio").Equals(False) = True Then
                        IO.Directory.CreateDirectory(My.Application.Info.DirectoryPath & "\Envio")
                    End If

                    Log.TraceLog(My.Application.Info.AssemblyName, "Movendo o arquivo " & FileName.ToUpper & " para a pasta de Envio")

                    ' Move fails if Envio already holds a file of that name. The zip then stays in
                    ' PrintJobs, and the records stay for the next run.
                    IO.File.Move(FileName, (My.Application.Info.DirectoryPath & "\Envio\" & IO.Path.GetFileName(FileName)))

                Catch ex As Exception

                    Log.TraceLog(My.Application.Info.AssemblyName, "Falha ao mover arquivo para pasta 'Envio'")
                    Log.TraceLog(My.Application.Info.AssemblyName, ex.Message)
                    ' Rethrowing sends control to the outer Catch, which logs again and skips the
                    ' deletion step.
                    Throw

                End Try


                Log.TraceLog(My.Application.Info.AssemblyName, "Iniciando a limpeza dos arquivos enviados")

                Try

                    ' A Delete that throws ends the loop. The files after it stay and are zipped
                    ' again on the next run along with any new ones.
                    For i = 0 To FileList.Count - 1
                        IO.File.Delete(FileList(i))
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

    ''' <summary>
    ''' The timer is left disabled, so the migration call happens once per service start.
    ''' </summary>
    Private Sub MigraUsb(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        Migracao.Enabled = False
        Migra.Migrate_USB_Counter()
    End Sub

    'UserService substitui o método Dispose para limpar a lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The component container is disposed only on an explicit Dispose call, and the base class
        ' is disposed in every case through Finally.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase
        ' ServiceBase.Run hands this single SynoNo instance to the Service Control Manager and
        ' blocks until the service stops. OnStart and OnStop are called from there.
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New SynoNo}
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    Private components As System.ComponentModel.IContainer

    ' O Gerenciador de Design de Componentes do Windows requer o seguinte procedimento
    ' Pode ser modificado usando o Gerenciador de Design de Componentes do Windows.  
    ' Não o modifique usando o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'SynoNo
        '
        Me.ServiceName = "SynoNo"
    End Sub

End Class
