' Collects printer inventory data for several HP models and passes it to the shared reporting
' members of GetData. The USB_ methods take a print queue name, Fila. They read a port value and
' an identifier from the registry. When the port is positive, they delete a registry value of the
' same name, append one line to _reportLines, then call SaveInventoryReport and WriteXmlDataUSB.
' USB_HPLaserJet_P1005 first tries an ini file through LerInformacoesHPini and falls back to the
' registry only when that yields nothing or fails. The WJA_ methods query an SNMP v1 agent at a
' fixed resource address and read response values by position, so each request's OID order and the
' indices read later must stay in step. Every method clears _reportLines on entry, so the list
' holds only the lines of the latest call.
Imports TorneRo.Prints
Imports System.IO
Imports Microsoft.Win32
Imports System.Management.ManagementObjectSearcher
Imports SnmpSharpNet
Imports System.Net
Imports System.Text
Imports TorneRo.Resources

Partial Public Class GetData

    ''' <summary>
    ''' Reads the port value and identifier for queue Fila from the registry and, when the port is
    ''' positive, records one inventory entry for it. It traces its start and the three values it
    ''' read. On failure it only traces the exception message under the same category resource.
    ''' </summary>
    Public Sub USB_HPLaserjet1018(ByVal Fila As String)
        _reportLines.Clear()
        _logger.TraceLog(ResourceStrings.GetString(82554681), ResourceStrings.GetString(82554658))
        Try
            Dim port As Integer
            Dim model As String
            ' Formatted once up front so the report line, the inventory record and the XML entry
            ' all carry the same timestamp.
            Dim timenow As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim type As String

            ' Fila is spliced between two resource strings to form the key path. When the value is
            ' missing, GetValue returns the default Nothing and CInt(Nothing) gives 0, so the port
            ' > 0 test skips the whole record. A non-numeric value makes CInt throw and lands in
            ' the Catch.
            port = CInt(My.Computer.Registry.GetValue(ResourceStrings.GetString(82553723) & Fila & ResourceStrings.GetString(82554558), ResourceStrings.GetString(82554521), Nothing))
            model = CStr(My.Computer.Registry.GetValue(ResourceStrings.GetString(82553723) & Fila, ResourceStrings.GetString(82554303), Nothing))
            type = ResourceStrings.GetString(82548659)
            _logger.TraceLog(ResourceStrings.GetString(82554681), String.Format(ResourceStrings.GetString(82554631), port, model, type))
            If port > 0 Then
                ' Opened writable because the next line deletes from it. The key sits under
                ' LocalMachine, built from Fila with the same suffix resource as the port read
                ' above.
                Dim key As RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey(ResourceStrings.GetString(82553992) & Fila & ResourceStrings.GetString(82554558), True)
                ' The False argument turns a missing value into a no-op instead of an exception.
                ' Once this value is gone, a later call that reads the same path gets 0 and
                ' records nothing until the value is written again.
                key.DeleteValue(ResourceStrings.GetString(82554521), False)
                key.Close()
                ' Fields are joined with one separator resource, and a second resource precedes
                ' the last field. Here the port number fills that last field, where the WJA
                ' methods put a page counter.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timenow & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & CStr(port))
                ' Positional arguments mix fixed resource strings and empty strings. The type
                ' string and the registry identifier go in the fifth and sixth slots, and the
                ' local machine name plus a resource suffix goes in the twelfth.
                SaveInventoryReport(_deviceName, _deviceSerial, timenow, ResourceStrings.GetString(82433432), type, model, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name & ResourceStrings.GetString(82553817), String.Empty, ResourceStrings.GetString(82439336), ResourceStrings.GetString(82439333))
                WriteXmlDataUSB(model, ResourceStrings.GetString(82433432), type, timenow)
            End If
        Catch ex As Exception
            ' Only the message is traced here; nothing is added to _errorLog and GravaLogError is
            ' not called.
            _logger.TraceLog(ResourceStrings.GetString(82554681), ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same registry flow as USB_HPLaserjet1018 with its own type resource. On failure it writes a
    ''' framed block to _errorLog holding a method-specific message resource, the Fila value and the
    ''' exception message, then calls GravaLogError.
    ''' </summary>
    Public Sub USB_HPLaserJetProfessionalP1606dn(ByVal Fila As String)
        _reportLines.Clear()
        Try
            Dim port As Integer
            Dim model As String
            Dim timenow As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim type As String

            port = CInt(My.Computer.Registry.GetValue(ResourceStrings.GetString(82553723) & Fila & ResourceStrings.GetString(82554558), ResourceStrings.GetString(82554521), Nothing))
            model = CStr(My.Computer.Registry.GetValue(ResourceStrings.GetString(82553723) & Fila, ResourceStrings.GetString(82554303), Nothing))
            type = ResourceStrings.GetString(82418942)
            If port > 0 Then
                Dim key As RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey(ResourceStrings.GetString(82553992) & Fila & ResourceStrings.GetString(82554558), True)
                key.DeleteValue(ResourceStrings.GetString(82554521), False)
                key.Close()
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timenow & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & CStr(port))
                SaveInventoryReport(_deviceName, _deviceSerial, timenow, ResourceStrings.GetString(82433432), type, model, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name & ResourceStrings.GetString(82553817), String.Empty, ResourceStrings.GetString(82439336), ResourceStrings.GetString(82439333))
                WriteXmlDataUSB(model, ResourceStrings.GetString(82433432), type, timenow)
            End If
        Catch ex As Exception
            ' The block opens and closes with the same separator resource. Each inner line is
            ' prefixed with the current time in the shared timestamp format, so each failure
            ' appears as one bounded, time-stamped group.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format$(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82550998))
            _errorLog.Add(Format$(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82554408) & Fila)
            _errorLog.Add(Format$(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub
    ''' <summary>
    ''' Same registry flow again. The resource held in color fills the slot that the sibling methods
    ''' fill with their type string, both in SaveInventoryReport and in WriteXmlDataUSB.
    ''' </summary>
    Public Sub USB_HPLaserJetProfessionalM1132MFP(ByVal Fila As String)
        _reportLines.Clear()
        Try
            Dim port As Integer
            Dim model As String
            Dim timenow As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim color As String

            port = CInt(My.Computer.Registry.GetValue(ResourceStrings.GetString(82553723) & Fila & ResourceStrings.GetString(82554558), ResourceStrings.GetString(82554521), Nothing))
            model = CStr(My.Computer.Registry.GetValue(ResourceStrings.GetString(82553723) & Fila, ResourceStrings.GetString(82554303), Nothing))
            color = ResourceStrings.GetString(82548632)
            If port > 0 Then
                Dim key As RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey(ResourceStrings.GetString(82553992) & Fila & ResourceStrings.GetString(82554558), True)
                key.DeleteValue(ResourceStrings.GetString(82554521), False)
                key.Close()
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timenow & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & CStr(port))
                SaveInventoryReport(_deviceName, _deviceSerial, timenow, ResourceStrings.GetString(82433432), color, model, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name & ResourceStrings.GetString(82553817), String.Empty, ResourceStrings.GetString(82439336), ResourceStrings.GetString(82439333))
                WriteXmlDataUSB(model, ResourceStrings.GetString(82433432), color, timenow)
            End If
        Catch ex As Exception
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format$(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82550891))
            _errorLog.Add(Format$(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82554408) & Fila)
            _errorLog.Add(Format$(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub
    ''' <summary>
    ''' Tries two sources in order. First comes an ini file read by LerInformacoesHPini, giving
    ''' model name, serial number and total pages. If that gives Nothing or throws, it uses the
    ''' port-gated registry flow of the other USB methods.
    ''' </summary>
    Public Sub USB_HPLaserJet_P1005(ByVal Fila As String)
        _reportLines.Clear()
        Dim hpPorts_Ini As String
        ' Used only by the ini branch; the registry branch formats its own timenow later.
        Dim _TimeNow As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))

        Try
            ' Two path templates are tried in order, each formatted with Fila, and the first that
            ' exists on disk is kept. When neither exists, the path becomes String.Empty and is
            ' still passed to LerInformacoesHPini.
            hpPorts_Ini = String.Format(ResourceStrings.GetString(82550798), Fila)
            If IO.File.Exists(hpPorts_Ini) Then
            Else
                hpPorts_Ini = String.Format(ResourceStrings.GetString(82551241), Fila)
                If IO.File.Exists(hpPorts_Ini) Then
                Else
                    hpPorts_Ini = String.Empty
                End If
            End If

            ' Only a non-Nothing result counts as success. Any exception in this Try is swallowed
            ' by the bare Catch below, so both a Nothing result and a failure fall through to the
            ' registry attempt.
            Dim usbInfo As PrinterUsbReport = LerInformacoesHPini(hpPorts_Ini)
            If usbInfo IsNot Nothing Then

                ' All three trace entries share one category resource, each formatting a single
                ' usbInfo field.
                _logger.TraceLog(ResourceStrings.GetString(82551189), String.Format(ResourceStrings.GetString(82551172), usbInfo.ModelName))
                _logger.TraceLog(ResourceStrings.GetString(82551189), String.Format(ResourceStrings.GetString(82551158), usbInfo.SerialNumber))
                _logger.TraceLog(ResourceStrings.GetString(82551189), String.Format(ResourceStrings.GetString(82551128), usbInfo.TotalPages))

                ' In this branch the serial number takes the identifier slot of the report line
                ' and the total page count takes the counter slot.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & _TimeNow & ResourceStrings.GetString(82438990) & usbInfo.SerialNumber & ResourceStrings.GetString(82436922) & CStr(usbInfo.TotalPages))
                ' The serial number fills the first argument and the model name the third, the
                ' same slots the registry branches use for their identifier and type string.
                WriteXmlDataUSB(usbInfo.SerialNumber, ResourceStrings.GetString(82433432), usbInfo.ModelName, _TimeNow)
                SaveInventoryReport(_deviceName, _deviceSerial, _TimeNow, ResourceStrings.GetString(82433432), usbInfo.ModelName, usbInfo.SerialNumber, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name & ResourceStrings.GetString(82553817), String.Empty, ResourceStrings.GetString(82439336), ResourceStrings.GetString(82439333))
                ' Returning here keeps the registry fallback from appending a second record for
                ' the same queue, since that branch does not clear _reportLines again.
                Exit Sub
            End If

        Catch
        End Try

        ' Reached when the ini branch found no data or failed. It runs the same port-gated
        ' registry flow as the other USB methods, including deleting the port value once read.
        Try
            Dim port As Integer
            Dim printerID As String
            Dim model As String
            Dim timenow As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            port = CInt(My.Computer.Registry.GetValue(ResourceStrings.GetString(82553723) & Fila & ResourceStrings.GetString(82554558), ResourceStrings.GetString(82554521), Nothing))
            printerID = CStr(My.Computer.Registry.GetValue(ResourceStrings.GetString(82553723) & Fila, ResourceStrings.GetString(82554303), Nothing))
            ' Here the fixed resource string is the model and the registry value is treated as a
            ' printer identifier. They go in the slots where the other methods pass the type
            ' string and the identifier.
            model = ResourceStrings.GetString(82548571)
            If port > 0 Then
                Dim key As RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey(ResourceStrings.GetString(82553992) & Fila & ResourceStrings.GetString(82554558), True)
                key.DeleteValue(ResourceStrings.GetString(82554521), False)
                key.Close()
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timenow & ResourceStrings.GetString(82438990) & printerID & ResourceStrings.GetString(82436922) & CStr(port))
                SaveInventoryReport(_deviceName, _deviceSerial, timenow, ResourceStrings.GetString(82433432), model, printerID, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name & ResourceStrings.GetString(82553817), String.Empty, ResourceStrings.GetString(82439336), ResourceStrings.GetString(82439333))
                WriteXmlDataUSB(printerID, ResourceStrings.GetString(82433432), model, timenow)
            End If
        Catch ex As Exception
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format$(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82551112))
            _errorLog.Add(Format$(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82554408) & Fila)
            _errorLog.Add(Format$(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Same port-gated registry flow with its own type resource and its own message resource in the
    ''' error block.
    ''' </summary>
    Public Sub USB_HP_LaserJetProfessionalM1212nfMFP(ByVal Fila As String)
        _reportLines.Clear()

        Try
            Dim port As Integer
            Dim model As String
            Dim timenow As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim type As String

            port = CInt(My.Computer.Registry.GetValue(ResourceStrings.GetString(82553723) & Fila & ResourceStrings.GetString(82554558), ResourceStrings.GetString(82554521), Nothing))
            model = CStr(My.Computer.Registry.GetValue(ResourceStrings.GetString(82553723) & Fila, ResourceStrings.GetString(82554303), Nothing))
            type = ResourceStrings.GetString(82418670)
            If port > 0 Then
                Dim key As RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey(ResourceStrings.GetString(82553992) & Fila & ResourceStrings.GetString(82554558), True)
                key.DeleteValue(ResourceStrings.GetString(82554521), False)
                key.Close()
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timenow & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & CStr(port))
                ' The final argument is a different resource from the one the sibling USB methods
                ' pass in this slot.
                SaveInventoryReport(_deviceName, _deviceSerial, timenow, ResourceStrings.GetString(82433432), type, model, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name & ResourceStrings.GetString(82553817), String.Empty, ResourceStrings.GetString(82439336), ResourceStrings.GetString(82437233))
                WriteXmlDataUSB(model, ResourceStrings.GetString(82433432), type, timenow)
            End If
        Catch ex As Exception
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format$(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82551551))
            _errorLog.Add(Format$(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82554408) & Fila)
            _errorLog.Add(Format$(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub


    ''' <summary>
    ''' Queries the SNMP agent at a fixed resource address for five values. It decodes the first two
    ''' to text and parses the other three as integers, then records three report lines, one
    ''' inventory record and one XML entry. Parceiro and Cliente reach only SaveInventoryReport; the
    ''' report lines still use _deviceName and _deviceSerial.
    ''' </summary>
    Public Sub WJA_CP1525nw(ByVal Parceiro As String, ByVal Cliente As String)
        _reportLines.Clear()
        Try

            Dim objPacket As Object
            Dim varBindsRequest As Pdu
            Dim dataNow As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim agentParams As AgentParameters

            Dim hostName As String
            ' The OctetString handed to AgentParameters is the SNMP community. Version is set to
            ' Ver1 to match the SnmpV1Packet used here.
            Dim hostOid As OctetString = New OctetString(ResourceStrings.GetString(82412303))

            agentParams = New AgentParameters(hostOid)
            agentParams.Version = SnmpVersion.Ver1

            ' Only a placeholder; Request below replaces it with the response packet.
            objPacket = New SnmpV1Packet

            Dim agentAddress = New SnmpSharpNet.IpAddress(ResourceStrings.GetString(82554207))
            ' Port 161 is the standard SNMP agent port. The last two arguments give a 500
            ' millisecond timeout and one retry.
            Dim targetUdp = New UdpTarget(agentAddress, 161, 500, 1)

            varBindsRequest = New Pdu(PduType.Get)

            ' The order of these Add calls fixes where each value sits in the response, and the
            ' reads below use positions 0 to 4. Adding, removing or reordering an OID shifts every
            ' later index.
            varBindsRequest.VbList.Add(ResourceStrings.GetString(82554191))
            varBindsRequest.VbList.Add(ResourceStrings.GetString(82376934))
            varBindsRequest.VbList.Add(ResourceStrings.GetString(82439184))
            varBindsRequest.VbList.Add(ResourceStrings.GetString(82370991))
            varBindsRequest.VbList.Add(ResourceStrings.GetString(82372784))

            Try
                objPacket = targetUdp.Request(varBindsRequest, agentParams)
            Finally
                ' Close sits in Finally so the UDP target is closed even when Request throws, and
                ' the exception still reaches the outer Catch.
                targetUdp.Close()
            End Try

            ' objPacket is typed Object, so the response is walked by late binding through three
            ' property names taken from resources, with the varbind index as the argument to the
            ' second. Five resource substrings are stripped from the value text before HexToString
            ' converts it.
            hostName = HexToString(CallByName(CallByName(CallByName(objPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim modelName As String = HexToString(CallByName(CallByName(CallByName(objPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' The counters are parsed from the value text with CInt. Non-numeric text throws
            ' before any report line is added, so the call records nothing and only the error
            ' block is written.
            Dim pageSum As Integer = CInt(CallByName(CallByName(CallByName(objPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim pageBlack As Integer = CInt(CallByName(CallByName(CallByName(objPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim pageColor As Integer = CInt(CallByName(CallByName(CallByName(objPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' Splitting on a space yields at least one element, so vHostName(0) exists even for a
            ' single word. For a host name of abc def it holds abc, which is uppercased to ABC
            ' where it is used.
            Dim vHostName() As String = hostName.Split(Chr(32))

            ' All three lines share the same prefix; only the resource before the number differs
            ' between the pageSum, pageBlack and pageColor lines.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataNow & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82436922) & CStr(pageSum))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataNow & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82443894) & CStr(pageBlack))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataNow & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82443870) & CStr(pageColor))
            ' The uppercased first word of the host name goes in the fourth slot, where the USB
            ' methods pass a fixed resource string. The full host name and the model fill the next
            ' two slots.
            SaveInventoryReport(Parceiro, Cliente, dataNow, vHostName(0).ToUpper, hostName, modelName, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name & ResourceStrings.GetString(82553817), String.Empty, ResourceStrings.GetString(82443000), ResourceStrings.GetString(82439333))
            WriteXmlDataUSB(modelName, vHostName(0).ToUpper, hostName, dataNow)

        Catch ex As Exception
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format$(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82551446))
            _errorLog.Add(Format$(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Reads eight SNMP values from the same fixed agent. The first three feed one report line and
    ''' the inventory record, and the rest feed a supply entry saved through SaveSupplyLevel inside
    ''' its own Try. A supply failure is therefore only traced, and the XML entry is still written.
    ''' </summary>
    Public Sub WJA_HPLaserJet400M401dne(ByVal Parceiro As String, ByVal Cliente As String)
        _reportLines.Clear()

        Try

            Dim objPacket As Object
            Dim varBindsRequest As Pdu
            Dim modelName As String
            Dim hostName As String
            Dim dataNow As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim agentParams As AgentParameters
            ' Uses its own format resource, separate from dataNow, and is passed only to
            ' SaveSupplyLevel.
            Dim hora As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            Dim hostOid As OctetString = New OctetString(ResourceStrings.GetString(82412303))

            agentParams = New AgentParameters(hostOid)
            agentParams.Version = SnmpVersion.Ver1

            objPacket = New SnmpV1Packet

            Dim agentAddress = New SnmpSharpNet.IpAddress(ResourceStrings.GetString(82554207))

            Dim targetUdp = New UdpTarget(agentAddress, 161, 500, 1)

            varBindsRequest = New Pdu(PduType.Get)

            varBindsRequest.VbList.Add(ResourceStrings.GetString(82554191))
            varBindsRequest.VbList.Add(ResourceStrings.GetString(82376934))
            varBindsRequest.VbList.Add(ResourceStrings.GetString(82439184))
            ' Eight OIDs in all, read back at positions 0 through 7.
            varBindsRequest.VbList.Add(ResourceStrings.GetString(82442369))
            varBindsRequest.VbList.Add(ResourceStrings.GetString(82372697))
            varBindsRequest.VbList.Add(ResourceStrings.GetString(82372650))
            varBindsRequest.VbList.Add(ResourceStrings.GetString(82442339))
            varBindsRequest.VbList.Add(ResourceStrings.GetString(82442309))

            Try
                objPacket = targetUdp.Request(varBindsRequest, agentParams)
            Finally
                targetUdp.Close()
            End Try

            hostName = HexToString(CallByName(CallByName(CallByName(objPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            modelName = HexToString(CallByName(CallByName(CallByName(objPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' The value at index 2 is both the page counter in the report line and the counter
            ' passed to SaveSupplyLevel.
            Dim hostAvailable As Integer = CInt(CallByName(CallByName(CallByName(objPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' This fixed resource string fills the fourth inventory slot and the second XML
            ' argument, where WJA_CP1525nw uses the host name's first word.
            Dim hostBlack As String = ResourceStrings.GetString(82433432)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataNow & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82436922) & CStr(hostAvailable))
            ' Saved before the supply block, so the inventory record is kept even if reading the
            ' supply values fails.
            SaveInventoryReport(Parceiro, Cliente, dataNow, hostBlack, hostName, modelName, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, My.Computer.Name & ResourceStrings.GetString(82553817), String.Empty, ResourceStrings.GetString(82443000), ResourceStrings.GetString(82439333))
            Dim strToner As String = String.Empty
            Dim strSupply As String = String.Empty
            Dim strCor As String = String.Empty
            Dim iPorcentagem As Integer = 0
            Dim strColor As String = String.Empty
            Dim strBrand As String = ResourceStrings.GetString(82433432)

            ' Failures inside this block are caught locally and only traced, so SaveSupplyLevel is
            ' skipped but WriteXmlDataUSB below still runs.
            Try

                ' Position 3 is kept as raw text, without the stripping and HexToString applied to
                ' the other text values.
                strToner = CallByName(CallByName(CallByName(objPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
                ' The decoded result for position 4 is discarded, but the call can still throw and
                ' end the supply block. Only three of the five substrings stripped from the host
                ' name are removed here.
                HexToString(CallByName(CallByName(CallByName(objPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
                strSupply = HexToString(CallByName(CallByName(CallByName(objPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
                strCor = _dh.Toner
                strColor = _dh.Color_Black
                ' VB's / operator divides as Double, so position 7 over position 6 gives a
                ' fraction that is scaled by 100 and rounded by CInt: 1500 over 3000 gives 0.5,
                ' then 50. CInt rounds halves to even, so 62.5 becomes 62. A zero at position 6
                ' makes the quotient infinite or NaN, so the outer CInt throws into the local
                ' Catch.
                iPorcentagem = CInt(CInt(CallByName(CallByName(CallByName(objPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(objPacket, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
                ' hostAvailable goes in as the counter. The supply text, raw toner text and
                ' percentage come from position 5, position 3 and the ratio above.
                SaveSupplyLevel(_deviceName, Cliente, hora, hostName, strBrand, modelName, strCor, strColor, strToner, hostAvailable, strSupply, iPorcentagem)

            Catch ex As Exception
                ' The trace category combines hostName and modelName, both assigned before this
                ' Try. strToner and strColor still hold String.Empty if the failure came before
                ' they were set.
                _logger.TraceLog(ResourceStrings.GetString(82551373) & hostName & ResourceStrings.GetString(82413855) & modelName, ResourceStrings.GetString(82438937) & strToner & ResourceStrings.GetString(82414465) & strColor)
                _logger.TraceLog(ResourceStrings.GetString(82551373) & hostName & ResourceStrings.GetString(82413855) & modelName, ResourceStrings.GetString(82439418) & hostName & ResourceStrings.GetString(82414465) & modelName)
                _logger.TraceLog(ResourceStrings.GetString(82551373) & hostName & ResourceStrings.GetString(82413855) & modelName, ex.Message)
            End Try

            ' Runs whether or not the supply block succeeded.
            WriteXmlDataUSB(modelName, hostBlack, hostName, dataNow)

        Catch ex As Exception
            ' A failure outside the supply block, such as an unparseable counter, is only traced.
            ' Nothing is added to _errorLog and GravaLogError is not called.
            _logger.TraceLog(ResourceStrings.GetString(82548457), ResourceStrings.GetString(82551328))
            _logger.TraceLog(ResourceStrings.GetString(82548457), ex.Message)
        End Try
    End Sub

End Class
