' Gathers printer data for the accounting service. GetPrinters walks every queue returned by
' GetLocalNetworkVisiblePrinters and returns their names. It also sets HoldNewJobs on queues whose
' port is USB and passes each driver name to ServiceConfiguration. GetDeviceInfo decides where a
' queue's model, serial and address come from, based on its port and driver name. It records in
' spoolCounter whether the queue is counted through the registry USB counter that MakeBillingFile
' maintains.
Imports Microsoft.Win32
Imports System.Management
Imports PrinterQueueWatch
Imports System.Drawing.Printing
Imports System.Text
Imports System.IO
Imports System.Security.Cryptography


Public Class GetInfo
    Private trace As New Debug
    Public NeedTrace As Boolean
    Dim result As String
    Dim MyDoc As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
    Dim strPrinterName As String
    Dim intJobID As Integer
    Dim strDocName As String
    Dim strSizeName As String
    Dim strTimeSubmitted As String
    ''' <summary>
    ''' Set by GetDeviceInfo: True for USB ports and False in the final Else branch. The driver-name
    ''' branch leaves it at whatever the previous call stored.
    ''' </summary>
    Dim spoolCounter As Boolean = False





    Public Function GetPrinters() As Collections.Generic.IList(Of String)

        Dim print As GetInfo


        Dim tree As New Collections.Generic.List(Of String)


        Dim queue As PrinterQueueWatch.IPrinterQueue

        Dim cartucho As String


        For Each queue In PrinterQueueWatch.PrinterQueue.GetLocalNetworkVisiblePrinters(False)

            Dim PortName As String = queue.GetSingleValue(Of String)("Port Name")
            Dim DriverName As String = queue.GetSingleValue(Of String)("Driver Name")
            Dim Status As Integer = queue.GetSingleValue(Of Integer)("Status")
            Dim ShareName As String = queue.GetSingleValue(Of String)("Share Name")
            tree.Add(queue.GetSingleValue(Of String)("Printer Name"))


            ' Contains is case-sensitive, so a port named "usb001" would not match here.
            If (PortName.Contains("USB") = True) Then

                queue.HoldNewJobs = 3

            End If

            Call ServiceConfiguration(DriverName)

        Next
        Return tree
    End Function

    ''' <summary>
    ''' The If/ElseIf order decides the source. "USB001" contains "USB00" and takes the file branch,
    ''' and so does "USB010" through "USB01". "USB020" matches neither and falls to the registry
    ''' branch. Because the string parameters are ByVal, the values assigned here stay inside this
    ''' call; only spoolCounter is kept on the instance.
    ''' </summary>
    Public Sub GetDeviceInfo(ByVal Port As String, ByVal Driver As String, ByVal DeviceModel As String, ByVal DeviceSerial As String, ByVal DeviceAddress As String, ByVal QueueName As String)

        'O if abaixo define o que fazere para outras portas USB
        If Port.Contains("USB00") = True Or Port.Contains("USB01") = True _
            Or Port.Contains("USB002") = True Or Port.Contains("USB003") = True _
          Or Port.Contains("USB004") = True Or Port.Contains("USB005") = True Then

            ' Cleared first so that a missing tools file leaves the value blank instead of keeping
            ' what the caller passed in.
            DeviceModel = ""
            DeviceSerial = ""
            DeviceAddress = ""

            ' For port "USB001" the model file is "<assembly
            ' folder>\HpTools\DEVICE_MODEL_USB001.xml"; the ID and address files follow the same
            ' pattern.
            Dim FileHpModel As String = MyDoc & "\HpTools\DEVICE_MODEL_" & Port & ".xml"
            Dim FileHpId As String = MyDoc & "\HpTools\DEVICE_ID_" & Port & ".xml"
            Dim FileHpAddress As String = MyDoc & "\HpTools\DEVICE_ADDRESS_" & Port & ".xml"

            If File.Exists(FileHpModel) = True Then

                Dim lenght As Integer = 0
                ' The file is read as UTF-16 (Encoding.Unicode), and only its first line becomes
                ' the value.
                Dim ReadModelFile = My.Computer.FileSystem.OpenTextFileReader(FileHpModel, System.Text.Encoding.Unicode)
                Try

                If My.Computer.FileSystem.GetFileInfo(FileHpModel).Length > 2000 Then
                    lenght = 2000
                Else
                    lenght = My.Computer.FileSystem.GetFileInfo(FileHpModel).Length
                End If

                DeviceModel = ReadModelFile.ReadLine()
                Finally
                ' Closing in Finally releases the file even when ReadLine throws.
                ReadModelFile.Close()
                End Try
            End If

            If File.Exists(FileHpId) = True Then

                Dim lenght As Integer = 0
                Dim ReadModelId = My.Computer.FileSystem.OpenTextFileReader(FileHpId, System.Text.Encoding.Unicode)
                Try

                If My.Computer.FileSystem.GetFileInfo(FileHpId).Length > 2000 Then
                    lenght = 2000
                Else
                    lenght = My.Computer.FileSystem.GetFileInfo(FileHpId).Length
                End If

                DeviceSerial = ReadModelId.ReadLine()
                Finally
                ReadModelId.Close()
                End Try

            End If

            If File.Exists(FileHpAddress) = True Then

                Dim lenght As Integer = 0
                Dim ReadModelIp = My.Computer.FileSystem.OpenTextFileReader(FileHpAddress, System.Text.Encoding.Unicode)
                Try

                If My.Computer.FileSystem.GetFileInfo(FileHpAddress).Length > 2000 Then
                    lenght = 2000
                Else
                    lenght = My.Computer.FileSystem.GetFileInfo(FileHpAddress).Length
                End If

                DeviceAddress = ReadModelIp.ReadLine()
                Finally
                ReadModelIp.Close()
                End Try
            End If

            spoolCounter = True

        ElseIf Port.Contains("USB") = True Then

            Dim FileHpModel As String = MyDoc & "\HpTools\DEVICE_MODEL_" & Port & ".xml"
            Dim FileHpId As String = MyDoc & "\HpTools\DEVICE_ID_" & Port & ".xml"
            Dim FileHpAddress As String = MyDoc & "\HpTools\DEVICE_ADDRESS_" & Port & ".xml"


            ' Reads the Model and Serial values that IncrementoContadadorUSB stores under
            ' UsbCounter\<port>. Registry.GetValue gives Nothing when the key or the value is
            ' absent.
            DeviceModel = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion\Print\TorneRo\UsbCounter\" & Port, "Model", Nothing)
            DeviceSerial = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion\Print\TorneRo\UsbCounter\" & Port, "Serial", Nothing)
            DeviceAddress = "Local"
            trace.TraceLog("USB_Counter_Log", "Implementing Counter")

            trace.TraceLog("USB_Counter_Log", "Done Implementing Counter")
            spoolCounter = True

        ElseIf Driver.Contains("Brother") = True Then

        Else
            ' Reached by ports without "USB" whose driver name fails the previous test; they get
            ' blank values and no USB counting.
            DeviceModel = ""
            DeviceSerial = ""
            DeviceAddress = ""
            spoolCounter = False
        End If

    End Sub




    Private Sub ServiceConfiguration(ByVal DriverQueue As String)

    End Sub


End Class
