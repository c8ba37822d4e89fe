' Stand-in for the PrinterQueueWatch library, which watches the Windows print spooler. It is a plain
' spooler kept in one folder: the environment variable PRINTERQUEUEWATCH_SPOOL names it, else the folder
' "Spooler" beside the program. In it:
'   printers\<queue>.xml  <Printer><PortName/><DriverName/><DefaultDataType/><IsLocalPrinter/><KeepPrintedDocuments/></Printer>
'   ports\<port>.xml      <Port><MonitorName/><HostName/><SnmpCommunity/></Port> (HostName and SnmpCommunity for TCPMON.DLL ports)
'   jobs\<queue>\<jobid>.xml  <PrintJob><Document/><UserName/><MachineName/><DriverName/><DataType/><Printed/><InError/>
'                         <Color/><TotalPages/><PagesPrinted/><Copies/><JobSize/><PrinterResolutionX/><PaperKind/><Submitted/></PrintJob>
'   <jobid:00000>.SPL and .SHD, the job's spool files.
' A job file that appears in a watched queue raises JobAdded; write it under another name and rename it.
' Loading the folder writes the registry values that Windows' spooler and TCP/IP port monitor keep.
' Only the members that the programs call are here.
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports System.Xml
Imports Microsoft.Win32
Imports PrinterQueueWatch.SpoolerApiConstantEnumerations

Namespace SpoolerApiConstantEnumerations
    Public Enum PrinterAccessRights As Integer
        SERVER_ACCESS_ADMINISTER = &H1
    End Enum
End Namespace

Friend Module SpoolFolder
    Function Folder() As String
        Dim dir As String = Environment.GetEnvironmentVariable("PRINTERQUEUEWATCH_SPOOL")
        If String.IsNullOrEmpty(dir) Then dir = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Spooler")
        Return dir
    End Function

    Function Files(ByVal subFolder As String) As String()
        Dim dir As String = Path.Combine(Folder(), subFolder)
        If Not Directory.Exists(dir) Then Return New String() {}
        Dim found As String() = Directory.GetFiles(dir, "*.xml")
        Array.Sort(found)
        Return found
    End Function

    ' Reads the child elements of a file's root into a table; a missing file gives an empty table.
    Function Read(ByVal file As String) As Dictionary(Of String, String)
        Dim values As New Dictionary(Of String, String)
        If IO.File.Exists(file) Then
            Dim doc As New XmlDocument
            doc.Load(file)
            For Each node As XmlNode In doc.DocumentElement.ChildNodes
                If TypeOf node Is XmlElement Then values(node.Name) = node.InnerText.Trim
            Next
        End If
        Return values
    End Function

    Function Value(ByVal values As Dictionary(Of String, String), ByVal name As String) As String
        If values.ContainsKey(name) Then Return values(name)
        Return ""
    End Function

    Function Number(ByVal values As Dictionary(Of String, String), ByVal name As String, ByVal fallback As Integer) As Integer
        Dim result As Integer
        If Integer.TryParse(Value(values, name), result) Then Return result
        Return fallback
    End Function

    Function Flag(ByVal values As Dictionary(Of String, String), ByVal name As String) As Boolean
        Return Value(values, name).Equals("true", StringComparison.OrdinalIgnoreCase)
    End Function

    Sub SetRegistryValue(ByVal key As RegistryKey, ByVal name As String, ByVal value As String)
        If Not value.Equals(key.GetValue(name)) Then key.SetValue(name, value)
    End Sub
End Module

Public Class Port
    Private ReadOnly _name As String
    Private ReadOnly _values As Dictionary(Of String, String)

    Friend Sub New(ByVal file As String)
        _name = Path.GetFileNameWithoutExtension(file)
        _values = Read(file)
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property MonitorName As String
        Get
            Return Value(_values, "MonitorName")
        End Get
    End Property

    ' The Standard TCP/IP Port monitor keeps each port's address and community in the registry.
    Friend Sub WriteRegistry()
        If Value(_values, "HostName") = "" Then Return
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey("SYSTEM\CurrentControlSet\Control\Print\Monitors\Standard TCP/IP Port\Ports\" & _name)
            SetRegistryValue(key, "HostName", Value(_values, "HostName"))
            SetRegistryValue(key, "SNMP Community", Value(_values, "SnmpCommunity"))
        End Using
    End Sub
End Class

Public Class PortCollection
    Inherits List(Of Port)
End Class

Public Class PrinterDriver
    Private ReadOnly _defaultDataType As String

    Friend Sub New(ByVal defaultDataType As String)
        _defaultDataType = defaultDataType
    End Sub

    Public ReadOnly Property DefaultDataType As String
        Get
            Return _defaultDataType
        End Get
    End Property
End Class

Public Class PrinterInformation
    Implements IDisposable

    Private ReadOnly _name As String
    Private ReadOnly _file As String
    Private ReadOnly _values As Dictionary(Of String, String)

    Public Sub New(ByVal DeviceName As String, ByVal DesiredAccess As PrinterAccessRights, ByVal GetJobs As Boolean)
        _name = DeviceName
        _file = Path.Combine(Path.Combine(Folder(), "printers"), DeviceName & ".xml")
        If Not File.Exists(_file) Then Throw New Win32Exception(1801, "The printer name is invalid: " & DeviceName)
        _values = Read(_file)
    End Sub

    Public ReadOnly Property PrinterName As String
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property PortName As String
        Get
            Return Value(_values, "PortName")
        End Get
    End Property

    Public ReadOnly Property IsLocalPrinter As Boolean
        Get
            Return Flag(_values, "IsLocalPrinter")
        End Get
    End Property

    Public ReadOnly Property PrinterDriver As PrinterDriver
        Get
            Return New PrinterDriver(Value(_values, "DefaultDataType"))
        End Get
    End Property

    Friend ReadOnly Property DriverName As String
        Get
            Return Value(_values, "DriverName")
        End Get
    End Property

    ' Kept in the printer's file, so a later PrinterInformation of the same queue reads it back.
    Public Property KeepPrintedDocuments As Boolean
        Get
            Return Flag(_values, "KeepPrintedDocuments")
        End Get
        Set(ByVal value As Boolean)
            Dim doc As New XmlDocument
            doc.Load(_file)
            Dim node As XmlNode = doc.DocumentElement.SelectSingleNode("KeepPrintedDocuments")
            If node Is Nothing Then node = doc.DocumentElement.AppendChild(doc.CreateElement("KeepPrintedDocuments"))
            node.InnerText = value.ToString.ToLower
            doc.Save(_file)
            _values("KeepPrintedDocuments") = node.InnerText
        End Set
    End Property

    Public ReadOnly Property PrintJobs As PrintJobCollection
        Get
            Dim jobs As New PrintJobCollection
            For Each file As String In Files(Path.Combine("jobs", _name))
                jobs.Add(New PrintJob(file, _name))
            Next
            Return jobs
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

Public Class PrinterInformationCollection
    Inherits List(Of PrinterInformation)
End Class

Public Class PrintJobCollection
    Inherits List(Of PrintJob)

    Public ReadOnly Property ItemByJobId(ByVal JobId As Integer) As PrintJob
        Get
            Return Find(Function(job) job.JobId = JobId)
        End Get
    End Property
End Class

Public Class PrintJob
    Implements IDisposable

    Private ReadOnly _file As String
    Private ReadOnly _printerName As String
    Private ReadOnly _jobId As Integer
    Private _values As Dictionary(Of String, String)
    Private _submitted As Date

    Friend Sub New(ByVal file As String, ByVal printerName As String)
        _file = file
        _printerName = printerName
        _jobId = CInt(Path.GetFileNameWithoutExtension(file))
        _submitted = IO.File.GetLastWriteTime(file)
        _values = Read(file)
    End Sub

    ''' <summary>Reads the job's file again; a job already deleted keeps its last values.</summary>
    Public Sub Update()
        If File.Exists(_file) Then _values = Read(_file)
    End Sub

    ''' <summary>Removes the job and its spool files from the queue.</summary>
    Public Sub Delete()
        File.Delete(_file)
        For Each spool As String In {"", "FP"}
            For Each extension As String In {".SPL", ".SHD"}
                File.Delete(Path.Combine(Folder(), spool & _jobId.ToString("00000") & extension))
            Next
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub

    Public ReadOnly Property JobId As Integer
        Get
            Return _jobId
        End Get
    End Property

    Public ReadOnly Property PrinterName As String
        Get
            Return _printerName
        End Get
    End Property

    Public ReadOnly Property Document As String
        Get
            Return Value(_values, "Document")
        End Get
    End Property

    Public ReadOnly Property UserName As String
        Get
            Return Value(_values, "UserName")
        End Get
    End Property

    Public ReadOnly Property MachineName As String
        Get
            Return Value(_values, "MachineName")
        End Get
    End Property

    ' A job without its own driver name prints with its queue's driver.
    Public ReadOnly Property DriverName As String
        Get
            Dim name As String = Value(_values, "DriverName")
            If name = "" Then
                Try
                    name = New PrinterInformation(_printerName, PrinterAccessRights.SERVER_ACCESS_ADMINISTER, False).DriverName
                Catch ex As Win32Exception
                End Try
            End If
            Return name
        End Get
    End Property

    Public ReadOnly Property DataType As String
        Get
            Return Value(_values, "DataType")
        End Get
    End Property

    Public ReadOnly Property Printed As Boolean
        Get
            Return Flag(_values, "Printed")
        End Get
    End Property

    Public ReadOnly Property InError As Boolean
        Get
            Return Flag(_values, "InError")
        End Get
    End Property

    Public ReadOnly Property Color As Boolean
        Get
            Return Flag(_values, "Color")
        End Get
    End Property

    Public ReadOnly Property TotalPages As Integer
        Get
            Return Number(_values, "TotalPages", 0)
        End Get
    End Property

    Public ReadOnly Property PagesPrinted As Integer
        Get
            Return Number(_values, "PagesPrinted", 0)
        End Get
    End Property

    Public ReadOnly Property Copies As Integer
        Get
            Return Number(_values, "Copies", 1)
        End Get
    End Property

    Public ReadOnly Property JobSize As Integer
        Get
            Return Number(_values, "JobSize", 0)
        End Get
    End Property

    Public ReadOnly Property PrinterResolutionX As Integer
        Get
            Return Number(_values, "PrinterResolutionX", 0)
        End Get
    End Property

    Public ReadOnly Property PaperKind As System.Drawing.Printing.PaperKind
        Get
            Dim kind As System.Drawing.Printing.PaperKind = System.Drawing.Printing.PaperKind.Custom
            [Enum].TryParse(Value(_values, "PaperKind"), kind)
            Return kind
        End Get
    End Property

    ' The time the job was queued; without a Submitted value, the time its file was written.
    Public ReadOnly Property Submitted As Date
        Get
            Dim time As Date
            If Date.TryParse(Value(_values, "Submitted"), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, time) Then Return time
            Return _submitted
        End Get
    End Property
End Class

Public Class PrintJobEventArgs
    Inherits EventArgs

    Private ReadOnly _printJob As PrintJob

    Public Sub New(ByVal job As PrintJob)
        _printJob = job
    End Sub

    Public ReadOnly Property PrintJob As PrintJob
        Get
            Return _printJob
        End Get
    End Property
End Class

Public Class PrintServer
    ' Each call reads the folder again, so queues added or removed are seen on the next pass.
    Public ReadOnly Property Printers As PrinterInformationCollection
        Get
            Dim list As New PrinterInformationCollection
            Try
                Using key As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion\Print\Printers")
                    SetRegistryValue(key, "DefaultSpoolDirectory", Folder())
                    For Each file As String In Files("printers")
                        key.CreateSubKey(Path.GetFileNameWithoutExtension(file)).Close()
                    Next
                End Using
            Catch ex As Exception
                ' The registry is the spooler's bookkeeping; the queues are listed without it.
            End Try
            For Each file As String In Files("printers")
                list.Add(New PrinterInformation(Path.GetFileNameWithoutExtension(file), PrinterAccessRights.SERVER_ACCESS_ADMINISTER, False))
            Next
            Return list
        End Get
    End Property

    Public ReadOnly Property Ports As PortCollection
        Get
            Dim list As New PortCollection
            For Each file As String In Files("ports")
                Dim item As New Port(file)
                Try
                    item.WriteRegistry()
                Catch ex As Exception
                End Try
                list.Add(item)
            Next
            Return list
        End Get
    End Property
End Class

''' <summary>
''' Watches the queues given to AddPrinter: every job file that appears there afterwards raises
''' JobAdded once, on a thread of its own, as the spooler's notifications arrive apart from the caller;
''' one queue's jobs are raised one after another, as the spooler delivers them.
''' </summary>
Public Class PrinterMonitorComponent
    Inherits Component

    Public Delegate Sub PrintJobEventHandler(ByVal sender As Object, ByVal e As PrintJobEventArgs)
    Public Event JobAdded As PrintJobEventHandler

    Private ReadOnly _watched As New Dictionary(Of String, HashSet(Of String))
    Private ReadOnly _queueLocks As New Dictionary(Of String, Object)
    Private _poll As Timer
    Private _monitorPrinterChangeEvent As Boolean = True

    Public Property MonitorPrinterChangeEvent As Boolean
        Get
            Return _monitorPrinterChangeEvent
        End Get
        Set(ByVal value As Boolean)
            _monitorPrinterChangeEvent = value
        End Set
    End Property

    Public Sub AddPrinter(ByVal DeviceName As String)
        SyncLock _watched
            If _watched.ContainsKey(DeviceName) Then Return
            _watched(DeviceName) = New HashSet(Of String)(Files(Path.Combine("jobs", DeviceName)))
            If Not _queueLocks.ContainsKey(DeviceName) Then _queueLocks(DeviceName) = New Object
            If _poll Is Nothing Then _poll = New Timer(AddressOf Poll, Nothing, 250, 250)
        End SyncLock
    End Sub

    Public Sub Disconnect()
        SyncLock _watched
            If _poll IsNot Nothing Then _poll.Dispose()
            _poll = Nothing
            _watched.Clear()
        End SyncLock
    End Sub

    Private Sub Poll(ByVal state As Object)
        SyncLock _watched
            For Each queue As String In New List(Of String)(_watched.Keys)
                Dim current As New HashSet(Of String)(Files(Path.Combine("jobs", queue)))
                For Each file As String In New List(Of String)(current)
                    If Not _watched(queue).Contains(file) Then
                        Try
                            Dim args As New PrintJobEventArgs(New PrintJob(file, queue))
                            Dim queueLock As Object = _queueLocks(queue)
                            Dim notify As New Thread(Sub()
                                                         SyncLock queueLock
                                                             RaiseEvent JobAdded(Me, args)
                                                         End SyncLock
                                                     End Sub)
                            notify.IsBackground = True
                            notify.Start()
                        Catch ex As Exception
                            ' A job removed or half written between listing and reading is skipped.
                            current.Remove(file)
                        End Try
                    End If
                Next
                _watched(queue) = current
            Next
        End SyncLock
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Disconnect()
        MyBase.Dispose(disposing)
    End Sub
End Class
