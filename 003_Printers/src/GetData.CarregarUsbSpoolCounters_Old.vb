' Collects print counts from Windows print queues and from a network printer, and records them as
' report lines, XML data and inventory reports. CarregarUsbSpoolCounters_Old goes through the
' queues that WMI returns. For each one it reads a Jobs count from the spooler's registry key,
' reports any positive count, and then deletes the Jobs value. ProcessSnmpPrinter reads a model
' name over SNMP and passes control to a routine for that model. The nine USB_ routines each read
' a count from the queue's Ports\USB001 value, delete it, and report it under a fixed model name.
' The counter routines clear the shared _reportLines before adding a line, and their failures are
' caught and logged rather than thrown.
Imports System.Management
Imports System.Net
Imports System.Xml.XPath
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports Microsoft.Win32

Partial Public Class GetData
    ''' <summary>
    ''' Refills UsbSpoolCounter with the name of each Win32_Printer instance. For each printer it
    ''' reports a positive Jobs value found under that printer's key in the spooler's Printers
    ''' registry key, then removes that value.
    ''' </summary>
    Public Sub CarregarUsbSpoolCounters_Old()
        Try
            Dim search As ManagementObjectSearcher
            Dim query As ObjectQuery
            Dim queryCollection As ManagementObjectCollection
            ' WQL query for installed printers. Each result's Name is also the subkey name used
            ' under Control\Print\Printers below.
            query = New ObjectQuery("select * from Win32_Printer")
            search = New ManagementObjectSearcher(query)

            queryCollection = search.[Get]()
            ' UsbSpoolCounter is cleared, so it lists only the printers found by this call.
            ' UsbSpoolQueue is not reset here, so it grows from whatever value it held before.
            UsbSpoolCounter.Clear()
            For Each m As ManagementObject In queryCollection
                UsbSpoolCounter.Add(m("Name"))
                ' Registry.GetValue returns Nothing when the key or the Name value is absent, and
                ' VB compares Nothing as an empty string. So only printers whose key holds a
                ' non-empty Name value are counted.
                If My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Print\Printers\" & m("Name"), "Name", Nothing) <> String.Empty Then
                    UsbSpoolQueue = UsbSpoolQueue + 1
                End If
                m.Dispose()
                ' Per-printer Try: a registry failure for one queue is logged and the loop moves
                ' on to the next printer instead of ending the scan.
                Try
                    ' Cleared on every printer. After the loop, _reportLines holds at most one
                    ' line, and only if the last printer enumerated had a positive count.
                    _reportLines.Clear()
                    Dim counter1 As String = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Print\Printers\" & m("Name"), "Name", Nothing)
                    ' A missing Jobs value comes back as Nothing and CType turns it into 0, which
                    ' skips reporting below. A stored value that cannot convert to Integer throws
                    ' into the per-printer Catch.
                    Dim counter As Integer = CType(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Print\Printers\" & m("Name"), "Jobs", Nothing), Integer)
                    _logger.TraceLog("USB Counter", "Jobs : " & counter)
                    Dim DriverName1 As String = CType(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Print\Printers\" & m("Name"), "DriverName", Nothing), String)
                    Dim Port1 As String = CType(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Print\Printers\" & m("Name"), "Port", Nothing), String)
                    ' And does not short-circuit, so both conditions are evaluated. A queue with
                    ' an empty Name value or a count of 0 or less produces no report and keeps its
                    ' Jobs value.
                    If counter1 <> String.Empty And counter > 0 Then
                        ' Timestamp in year-month-day, 24-hour form, computed once and reused for
                        ' the report line, the XML data and the inventory report so all three
                        ' carry the same time.
                        Dim datee As String = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
                        ' Semicolon-separated line of device name, device serial, timestamp, queue
                        ' name and count. For a queue named Q1 with Jobs = 12, the line ends in
                        ' ";Q1;12".
                        _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + datee + ";" + counter1 + ";" & counter)
                        WriteXmlDataUSB(counter1, Port1, DriverName1, datee)
                        ' Passes the port fourth, the driver name fifth and the queue name sixth,
                        ' with the computer name plus " 2" twelfth. The USB_ routines below fill
                        ' the same positions with their own values.
                        SaveInventoryReport(_deviceName, _deviceSerial, datee, Port1, DriverName1, counter1, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name & " 2", String.Empty)
                        'Exclui Chave de Contagem

                        Dim masterKey As RegistryKey
                        ' Opened writable because DeleteValue needs write access. If the key is
                        ' missing, OpenSubKey returns Nothing and the exception from the next line
                        ' lands in the per-printer Catch.
                        masterKey = My.Computer.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Control\Print\Printers\" & m("Name"), True)
                        ' The False argument makes deleting an absent Jobs value a no-op rather
                        ' than an error. The deletion comes after all three reports, so a failure
                        ' while reporting leaves the count in place for the next run.
                        masterKey.DeleteValue("Jobs", False)
                        masterKey.Close()
                    End If
                Catch ex As Exception
                    ' Three trace entries per failure: a fixed message, the exception text, and an
                    ' empty line as a separator.
                    _logger.TraceLog("USB Counter", "Erro para Ler Registro")
                    _logger.TraceLog("USB Counter", ex.Message)
                    _logger.TraceLog("USB Counter", "")
                End Try
            Next
            search.Dispose()
            queryCollection.Dispose()
        Catch ex As Exception
            ' Reached when the WMI query or enumeration itself fails. UsbSpoolCounter may then be
            ' empty or only partly filled.
            _logger.TraceLog("USB Counter", "Erro Interno USB Counter")
            _logger.TraceLog("USB Counter", ex.Message)
            _logger.TraceLog("USB Counter", "")
        End Try
    End Sub
    ''' <summary>
    ''' Returns the SerialNumber value from the queue's spooler key. If the key or value is absent,
    ''' GetValue yields Nothing, so the result is Nothing rather than String.Empty. String.Empty
    ''' comes back only when the read throws; callers comparing with "" treat both the same.
    ''' </summary>
    Public Function GetSerialFromReg(ByVal Fila As String) As String
        Dim MySerialNumber As String = String.Empty
        Try
            MySerialNumber = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Print\Printers\" & Fila, "SerialNumber", Nothing)
        Catch
            MySerialNumber = String.Empty
        End Try
        Return MySerialNumber
    End Function
    ''' <summary>
    ''' Identifies the printer model over SNMP and passes Parceiro and Cliente to the matching model
    ''' routine. It returns "OK" whether or not the query succeeded, so a failure shows only in the
    ''' trace log.
    ''' </summary>
    Public Function ProcessSnmpPrinter(ByVal Parceiro As String, ByVal Cliente As String) As String
        _logger.TraceLog("SNMP", "Verificando WJA")

        Try
            Dim datee As String = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
            ' SNMP version 1 with the community string "public". These agent parameters serve the
            ' single Get request below.
            Dim community As New SnmpSharpNet.OctetString("public")
            Dim aparam As SnmpSharpNet.AgentParameters = New SnmpSharpNet.AgentParameters(community)
            ' UdpTarget arguments are the address, UDP port 161 (the standard SNMP agent port), a
            ' 500 ms timeout and 1 retry. An unreachable agent surfaces as an exception once the
            ' retry is used up, and the outer Catch handles it.
            Dim target As New SnmpSharpNet.UdpTarget(New SnmpSharpNet.IpAddress("9.9.9.9"), 161, 500, 1)
            aparam.Version = SnmpSharpNet.SnmpVersion.Ver1
            Dim pdu As New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
            ' Requests the Printer MIB general printer name for device index 1. Its text is what
            ' the Select Case matches against model names.
            pdu.VbList.Add("1.3.6.1.2.1.43.5.1.1.16.1")
            Dim result As Object = New SnmpSharpNet.SnmpV1Packet()
            Try
                ' Finally closes the UDP socket even when Request throws on a timeout. The
                ' exception still propagates to the outer Catch.
                result = target.Request(pdu, aparam)
            Finally
                target.Close()
            End Try
            ' result is typed Object, so this member access is late-bound. NUL and the other
            ' listed control characters are stripped from the value's text before HexToString
            ' converts it. An empty variable list throws here into the outer Catch.
            Dim Modelo As String = HexToString(result.Pdu.VbList(0).Value.ToString.Replace(Chr(0), String.Empty).Replace(Chr(23), String.Empty).Replace(Chr(31), String.Empty).Replace(Chr(15), String.Empty).Replace(Chr(6), String.Empty))
            _logger.TraceLog("SNMP", Modelo)
            ' The CP4020 and P3010 Series labels both go to WJA_HP_P3010_Series. The 1132 MFP goes
            ' to QueryPrinterStatus, and any unlisted or empty name goes to WJA_Padrao.
            Select Case Modelo
                Case "HP CP1525nw"
                    WJA_CP1525nw(Parceiro, Cliente)
                    Exit Select
                Case "HP LaserJet 400 M401dne"
                    WJA_HPLaserJet400M401dne(Parceiro, Cliente)
                    Exit Select
                Case "HP LaserJet 1132 MFP"
                    QueryPrinterStatus(Parceiro, Cliente)
                    Exit Select
                Case "HP Color LaserJet CP4020"
                    WJA_HP_P3010_Series(Parceiro, Cliente)
                    Exit Select
                Case "HP LaserJet P3010 Series"
                    WJA_HP_P3010_Series(Parceiro, Cliente)
                    Exit Select
                Case "HP LaserJet 2055dn"
                    ReadHpP2055dn(Parceiro, Cliente)
                    Exit Select
                Case Else
                    WJA_Padrao(Parceiro, Cliente)
                    Exit Select
            End Select
            Return "OK"
        Catch ex As Exception
            ' Covers SNMP timeouts, malformed replies and exceptions from the model routines
            ' alike, since all of them run inside this Try.
            _logger.TraceLog("SNMP", "Erro ao verificar WJA")
            _logger.TraceLog("SNMP", ex.Message)
            Return "OK"
        End Try
    End Function
    ''' <summary>
    ''' Reads the count stored in the USB001 value of the queue's Ports subkey, clears it, and
    ''' records it under a fixed model name. Fila is the queue's subkey name under
    ''' Control\Print\Printers.
    ''' </summary>
    Public Sub USB_HPLaserJetProfessionalP1102w(ByVal Fila As String)
        ' Cleared outside the Try, so the list ends up empty even when the count is 0 or the read
        ' fails.
        _reportLines.Clear()
        Try
            Dim datee As String = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
            ' A missing key or value gives Nothing, which CType converts to 0. The routine then
            ' does nothing and makes no registry change.
            Dim counter As Integer = CType(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Print\Printers\" & Fila & "\Ports", "USB001", Nothing), Integer)
            ' Despite its name, port holds the queue's SerialNumber value. It becomes the queue
            ' field of the report line, the sixth inventory argument and the first XML argument.
            Dim port As String = CType(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Print\Printers\" & Fila, "SerialNumber", Nothing), String)
            Dim modelo As String = "HP LaserJet Pro P1102w"
            If counter > 0 Then
                Dim masterKey As RegistryKey
                ' The counter is deleted before anything is logged or written. An exception in
                ' SaveInventoryReport or WriteXmlDataUSB after this point leaves the counter already cleared.
                masterKey = My.Computer.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Control\Print\Printers\" & Fila & "\Ports", True)
                masterKey.DeleteValue("USB001", False)
                masterKey.Close()
                ' For a count of 7 and a SerialNumber of S1, the line ends in ";S1;7", the same
                ' layout CarregarUsbSpoolCounters_Old writes.
                _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + datee + ";" + port + ";" & counter)
                ' A fixed literal in the fourth position and the model in the fifth take the port
                ' and driver slots that CarregarUsbSpoolCounters_Old fills from the registry.
                SaveInventoryReport(_deviceName, _deviceSerial, datee, "Norvitor", modelo, port, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name & " 2", String.Empty)
                WriteXmlDataUSB(port, "Norvitor", modelo, datee)
            End If
        Catch ex As Exception
            ' Five entries framed by matching "Erro USB" markers. The timestamped middle lines
            ' carry the step, the queue name and the exception text. GravaLogError is then called
            ' on what has built up in _errorLog.
            _errorLog.Add("Erro USB	")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") + "			  Ler dados USB")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") + "			  Fila: 			" & Fila)
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") + "			  Erro: 			" + ex.Message)
            _errorLog.Add("Erro USB	")
            GravaLogError()
        End Try
    End Sub
    ''' <summary>
    ''' Same read, clear and report sequence as USB_HPLaserJetProfessionalP1102w; only the model
    ''' string differs.
    ''' </summary>
    Public Sub USB_HP_LaserJet_M1120_MFP(ByVal Fila As String)
        _reportLines.Clear()
        Try
            Dim datee As String = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
            Dim counter As Integer = CType(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Print\Printers\" & Fila & "\Ports", "USB001", Nothing), Integer)
            Dim port As String = CType(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Print\Printers\" & Fila, "SerialNumber", Nothing), String)
            ' The trailing period is part of the model text written to the inventory report and
            ' the XML, so anything matching on this name must include it.
            Dim modelo As String = "HP LaserJet M1120 MFP."
            If counter > 0 Then
                Dim masterKey As RegistryKey
                masterKey = My.Computer.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Control\Print\Printers\" & Fila & "\Ports", True)
                masterKey.DeleteValue("USB001", False)
                masterKey.Close()
                _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + datee + ";" + port + ";" & counter)
                SaveInventoryReport(_deviceName, _deviceSerial, datee, "Norvitor", modelo, port, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name & " 2", String.Empty)
                WriteXmlDataUSB(port, "Norvitor", modelo, datee)
            End If
        Catch ex As Exception
            _errorLog.Add("Erro USB	")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") + "			  Ler dados USB")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") + "			  Fila: 			" & Fila)
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") + "			  Erro: 			" + ex.Message)
            _errorLog.Add("Erro USB	")
            GravaLogError()
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as the routines above with the label "HP LaserJet 1020". The value name USB001 is
    ''' fixed and not taken from the queue's own port.
    ''' </summary>
    Public Sub USB_HP_LaserJet_1020(ByVal Fila As String)
        _reportLines.Clear()
        Try
            Dim datee As String = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
            Dim counter As Integer = CType(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Print\Printers\" & Fila & "\Ports", "USB001", Nothing), Integer)
            Dim port As String = CType(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Print\Printers\" & Fila, "SerialNumber", Nothing), String)
            Dim modelo As String = "HP LaserJet 1020"
            ' Counts of 0 or below stay in the registry untouched; only positive counts are
            ' consumed and reported.
            If counter > 0 Then
                Dim masterKey As RegistryKey
                masterKey = My.Computer.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Control\Print\Printers\" & Fila & "\Ports", True)
                masterKey.DeleteValue("USB001", False)
                masterKey.Close()
                _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + datee + ";" + port + ";" & counter)
                SaveInventoryReport(_deviceName, _deviceSerial, datee, "Norvitor", modelo, port, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name & " 2", String.Empty)
                WriteXmlDataUSB(port, "Norvitor", modelo, datee)
            End If
        Catch ex As Exception
            _errorLog.Add("Erro USB	")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") + "			  Ler dados USB")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") + "			  Fila: 			" & Fila)
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") + "			  Erro: 			" + ex.Message)
            _errorLog.Add("Erro USB	")
            GravaLogError()
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as above.
    ''' </summary>
    Public Sub USB_HP_LaserJet_M1005(ByVal Fila As String)
        _reportLines.Clear()
        Try
            Dim datee As String = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
            Dim counter As Integer = CType(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Print\Printers\" & Fila & "\Ports", "USB001", Nothing), Integer)
            Dim port As String = CType(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Print\Printers\" & Fila, "SerialNumber", Nothing), String)
            ' A single label covering three models, so reports from this routine cannot tell those
            ' models apart.
            Dim modelo As String = "HP LaserJet M1005 MFP / M1319 MFP / 2727 MFP"
            If counter > 0 Then
                Dim masterKey As RegistryKey
                masterKey = My.Computer.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Control\Print\Printers\" & Fila & "\Ports", True)
                masterKey.DeleteValue("USB001", False)
                masterKey.Close()
                _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + datee + ";" + port + ";" & counter)
                SaveInventoryReport(_deviceName, _deviceSerial, datee, "Norvitor", modelo, port, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name & " 2", String.Empty)
                WriteXmlDataUSB(port, "Norvitor", modelo, datee)
            End If
        Catch ex As Exception
            _errorLog.Add("Erro USB	")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") + "			  Ler dados USB")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") + "			  Fila: 			" & Fila)
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") + "			  Erro: 			" + ex.Message)
            _errorLog.Add("Erro USB	")
            GravaLogError()
        End Try
    End Sub
    ''' <summary>
    ''' Same sequence with the P2035 label.
    ''' </summary>
    Public Sub USB_HPLaserP2035(ByVal Fila As String)
        _reportLines.Clear()
        Try
            Dim datee As String = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
            Dim counter As Integer = CType(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Print\Printers\" & Fila & "\Ports", "USB001", Nothing), Integer)
            Dim port As String = CType(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Print\Printers\" & Fila, "SerialNumber", Nothing), String)
            Dim modelo As String = "HP LaserJet P2035"
            If counter > 0 Then
                Dim masterKey As RegistryKey
                masterKey = My.Computer.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Control\Print\Printers\" & Fila & "\Ports", True)
                ' With False, the call does not throw if the USB001 value is already absent when
                ' deletion runs.
                masterKey.DeleteValue("USB001", False)
                masterKey.Close()
                _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + datee + ";" + port + ";" & counter)
                SaveInventoryReport(_deviceName, _deviceSerial, datee, "Norvitor", modelo, port, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name & " 2", String.Empty)
                WriteXmlDataUSB(port, "Norvitor", modelo, datee)
            End If
        Catch ex As Exception
            _errorLog.Add("Erro USB	")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") + "			  Ler dados USB")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") + "			  Fila: 			" & Fila)
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") + "			  Erro: 			" + ex.Message)
            _errorLog.Add("Erro USB	")
            GravaLogError()
        End Try
    End Sub
    ''' <summary>
    ''' Counterpart of USB_HPLaserJetProfessionalP1102w without the trailing "w" in the label. For a
    ''' given Fila, both read and clear the same registry value.
    ''' </summary>
    Public Sub USB_HPLaserJetProfessionalP1102(ByVal Fila As String)
        _reportLines.Clear()
        Try
            Dim datee As String = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
            Dim counter As Integer = CType(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Print\Printers\" & Fila & "\Ports", "USB001", Nothing), Integer)
            Dim port As String = CType(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Print\Printers\" & Fila, "SerialNumber", Nothing), String)
            Dim modelo As String = "HP LaserJet Pro P1102"
            If counter > 0 Then
                Dim masterKey As RegistryKey
                masterKey = My.Computer.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Control\Print\Printers\" & Fila & "\Ports", True)
                masterKey.DeleteValue("USB001", False)
                masterKey.Close()
                _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + datee + ";" + port + ";" & counter)
                SaveInventoryReport(_deviceName, _deviceSerial, datee, "Norvitor", modelo, port, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name & " 2", String.Empty)
                WriteXmlDataUSB(port, "Norvitor", modelo, datee)
            End If
        Catch ex As Exception
            _errorLog.Add("Erro USB	")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") + "			  Ler dados USB")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") + "			  Fila: 			" & Fila)
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") + "			  Erro: 			" + ex.Message)
            _errorLog.Add("Erro USB	")
            GravaLogError()
        End Try
    End Sub
    ''' <summary>
    ''' USB_HP_LaserJet_M1005 also names the M1319 in its combined label, so the model text recorded
    ''' depends on which of the two routines the caller picks.
    ''' </summary>
    Public Sub USB_HP_LaserJet_M1319f_MFP(ByVal Fila As String)
        _reportLines.Clear()
        Try
            Dim datee As String = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
            Dim counter As Integer = CType(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Print\Printers\" & Fila & "\Ports", "USB001", Nothing), Integer)
            Dim port As String = CType(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Print\Printers\" & Fila, "SerialNumber", Nothing), String)
            Dim modelo As String = "HP LaserJet M1319f MFP"
            If counter > 0 Then
                Dim masterKey As RegistryKey
                masterKey = My.Computer.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Control\Print\Printers\" & Fila & "\Ports", True)
                masterKey.DeleteValue("USB001", False)
                masterKey.Close()
                _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + datee + ";" + port + ";" & counter)
                SaveInventoryReport(_deviceName, _deviceSerial, datee, "Norvitor", modelo, port, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name & " 2", String.Empty)
                WriteXmlDataUSB(port, "Norvitor", modelo, datee)
            End If
        Catch ex As Exception
            _errorLog.Add("Erro USB	")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") + "			  Ler dados USB")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") + "			  Fila: 			" & Fila)
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") + "			  Erro: 			" + ex.Message)
            _errorLog.Add("Erro USB	")
            GravaLogError()
        End Try
    End Sub
    ''' <summary>
    ''' Same sequence with the P1505 label.
    ''' </summary>
    Public Sub USB_HP_LaserJet_P1505(ByVal Fila As String)
        _reportLines.Clear()
        Try
            Dim datee As String = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
            Dim counter As Integer = CType(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Print\Printers\" & Fila & "\Ports", "USB001", Nothing), Integer)
            Dim port As String = CType(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Print\Printers\" & Fila, "SerialNumber", Nothing), String)
            Dim modelo As String = "HP LaserJet P1505"
            If counter > 0 Then
                Dim masterKey As RegistryKey
                masterKey = My.Computer.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Control\Print\Printers\" & Fila & "\Ports", True)
                masterKey.DeleteValue("USB001", False)
                masterKey.Close()
                ' The timestamp computed at the start is shared by the report line, the inventory
                ' report and the XML, as in the other routines.
                _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + datee + ";" + port + ";" & counter)
                SaveInventoryReport(_deviceName, _deviceSerial, datee, "Norvitor", modelo, port, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name & " 2", String.Empty)
                WriteXmlDataUSB(port, "Norvitor", modelo, datee)
            End If
        Catch ex As Exception
            _errorLog.Add("Erro USB	")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") + "			  Ler dados USB")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") + "			  Fila: 			" & Fila)
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") + "			  Erro: 			" + ex.Message)
            _errorLog.Add("Erro USB	")
            GravaLogError()
        End Try
    End Sub
    ''' <summary>
    ''' Same sequence with the 1022n label.
    ''' </summary>
    Public Sub USB_HP_LaserJet_1022n(ByVal Fila As String)
        _reportLines.Clear()
        Try
            Dim datee As String = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
            Dim counter As Integer = CType(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Print\Printers\" & Fila & "\Ports", "USB001", Nothing), Integer)
            Dim port As String = CType(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Print\Printers\" & Fila, "SerialNumber", Nothing), String)
            Dim modelo As String = "HP LaserJet 1022n"
            If counter > 0 Then
                Dim masterKey As RegistryKey
                masterKey = My.Computer.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Control\Print\Printers\" & Fila & "\Ports", True)
                masterKey.DeleteValue("USB001", False)
                masterKey.Close()
                _reportLines.Add(_deviceName + ";" + _deviceSerial + ";" + datee + ";" + port + ";" & counter)
                SaveInventoryReport(_deviceName, _deviceSerial, datee, "Norvitor", modelo, port, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name & " 2", String.Empty)
                WriteXmlDataUSB(port, "Norvitor", modelo, datee)
            End If
        Catch ex As Exception
            _errorLog.Add("Erro USB	")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") + "			  Ler dados USB")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") + "			  Fila: 			" & Fila)
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") + "			  Erro: 			" + ex.Message)
            _errorLog.Add("Erro USB	")
            ' GravaLogError runs inside the Catch, so an exception it raises leaves this routine
            ' uncaught.
            GravaLogError()
        End Try
    End Sub
End Class
