' Queries one printer with a single SNMP Get request, reads the reply back by position, and turns
' it into identity fields and nine counter readings. The readings become comma-separated lines in
' the class-level _reportLines list. The supply query and both alert lookups then run with values
' taken from the same reply. Finally the identity fields go, with one shared timestamp, first to
' WriteXMLData and then to SaveInventoryReport. Option Strict Off is what lets the late-bound
' result object expose Pdu without a cast.
Option Strict Off
Option Explicit On

Imports SnmpSharpNet

Imports TorneRo.Resources.Library

Partial Public Class GetData

    'Variables Públicas 

    ' Variables Privadas 

    Private Sub QueryDevice18(ByVal deviceIp As String, ByVal community As String, ByVal versionName As String, ByVal detailed As Boolean)
        _logger.TraceLog(deviceIp, "El proceso de identificación del dispositivo ha iniciado")
        Try
            Dim communityOctet As New OctetString(community)
            Dim result As Object
            _logger.TraceLog(deviceIp, "Obtuvo Cadena de estación: ")
            Dim agentParams As New AgentParameters(communityOctet)
            ' These two OIDs are never requested here. They are only logged and passed to
            ' SaveInventoryReport as stored text.
            Dim cadenaSnmpFabricante As String = "1.3.6.1.2.1.1.2.0"
            Dim cadenaSnmpSerial As String = "1.3.6.1.4.1.2385.3.1.4.21.1.10.1.1"
            ' One timestamp is shared by every report line, the XML and the save for this call.
            Dim fecha = Format(DateTime.Now(), "yyyy-MM-dd HH:mm:ss")
            ' Both class-level lists are emptied first so lines left from a previously queried
            ' device are not mixed into this device's output; DeviceHomolog is reset to its
            ' default text for the same reason.
            _detailLines.Clear()
            _reportLines.Clear()
            DeviceHomolog = "No definido"
            Dim versionText As String
            ' Upper-casing and trimming make the match ignore case and edge spaces, so " snmp v2c
            ' " selects the second case; text matching none of the three cases leaves
            ' agentParams.Version as constructed.
            versionText = versionName.ToUpper().Trim
            ' The packet object created in each case is replaced by the return value of
            ' target.Request, so only the Version setting carries into the request.
            Select Case versionText
                Case "SNMP V1"
                    agentParams.Version = SnmpVersion.Ver1
                    result = New SnmpSharpNet.SnmpV1Packet()
                    _logger.TraceLog(deviceIp, "Version de SNMP: " & versionName)
                Case "SNMP V2C"
                    agentParams.Version = SnmpVersion.Ver2
                    result = New SnmpSharpNet.SnmpV2Packet()
                    _logger.TraceLog(deviceIp, "Version de SNMP: " & versionName)
                Case "SNMP V3"
                    agentParams.Version = SnmpVersion.Ver3
                    result = New SnmpSharpNet.SnmpV3Packet()
                    _logger.TraceLog(deviceIp, "Version de SNMP: " & versionName)
            End Select

            Dim ip As IpAddress = New IpAddress(deviceIp)
            _logger.TraceLog(deviceIp, "Ingresa en la  Dirección IP: " & deviceIp)

            ' The target uses port 161, a 2000 ms timeout and one retry; a device that never
            ' answers makes Request throw, which ends in the outer Catch.
            Dim target As New UdpTarget(ip, 161, 2000, 1)
            ' Every value is later read by its position in VbList: indexes 0 to 6 feed the
            ' identity fields and indexes 7 to 15 the nine readings. Inserting, removing or
            ' reordering any Add shifts every later index. Index 13 requests the same OID as index
            ' 10.
            Dim access_info As New Pdu(PduType.Get)
            access_info.VbList.Add("1.3.6.1.2.1.1.5.0")
            access_info.VbList.Add("1.3.6.1.2.1.1.1.0")
            access_info.VbList.Add("1.3.6.1.4.1.2385.3.1.4.22.0")
            access_info.VbList.Add("1.3.6.1.2.1.43.8.2.1.10.1.1")
            access_info.VbList.Add("1.3.6.1.2.1.43.8.2.1.14.1.1")
            access_info.VbList.Add("1.3.6.1.2.1.43.10.2.1.4.1.1")
            access_info.VbList.Add(ResourceStrings.GetString(82442432))
            _logger.TraceLog(deviceIp, "Inicializa los datos para obtener la información del dispositivo")
            access_info.VbList.Add("1.3.6.1.4.1.2385.3.1.4.29.8.1.1")
            access_info.VbList.Add("1.3.6.1.4.1.2385.3.1.4.29.8.1.2")
            access_info.VbList.Add("1.3.6.1.4.1.2385.3.1.4.29.8.1.3")
            access_info.VbList.Add("1.3.6.1.4.1.2385.3.1.4.29.8.1.4")
            access_info.VbList.Add("1.3.6.1.4.1.2385.3.1.4.29.8.1.5")
            access_info.VbList.Add("1.3.6.1.4.1.2385.3.1.4.29.8.1.6")
            access_info.VbList.Add("1.3.6.1.4.1.2385.3.1.4.29.8.1.4")
            access_info.VbList.Add(ResourceStrings.GetString(82363895))
            access_info.VbList.Add(ResourceStrings.GetString(82439498))

            Try
                ' The Finally closes the UDP target whether or not Request throws.
                result = target.Request(access_info, agentParams)
            Finally
                target.Close()
            End Try
            _logger.TraceLog(deviceIp, "Envia la petición para obtener la información del dispositivo")

            Dim serialNumber As String
            ' The serial number text comes from a resource string, not from the device reply; it
            ' is only logged and passed on to the XML and the save.
            serialNumber = ResourceStrings.GetString(82364652)
            Dim hostParts As String() 'Creo el nuevo array con el separador ";"
            _logger.TraceLog(deviceIp, "Asigna Serie: " & serialNumber)
            ' The first reply value is split on ';'. For "PRN01; ModelX, v2", hostParts(0) trims
            ' to "PRN01".
            hostParts = result.Pdu.VbList(0).Value.ToString().Split(";"c)
            Dim hostName As String = hostParts(0).Trim() 'Elimino espacios en blanco de la palabra
            _logger.TraceLog(deviceIp, "Nombre Host: " & hostName)

            Dim nameDevice As String = result.Pdu.VbList(1).Value.ToString().Trim() 'Elimino espacios en blanco de la palabra
            _logger.TraceLog(deviceIp, "Modelo del Dispositivo: " & nameDevice)
            Dim description As String = result.Pdu.VbList(2).Value.ToString()
            _logger.TraceLog(deviceIp, "Descripcion del Dispositivo: " & description)
            Dim deviceDetail As String = result.Pdu.VbList(3).Value.ToString()
            _logger.TraceLog(deviceIp, ResourceStrings.GetString(82363058) & deviceDetail)

            Dim name As String
            ' Indexes 4 and 5 are not used as sent: their ToString text is passed through
            ' HexToString first.
            name = HexToString(result.Pdu.VbList(4).Value.ToString()) 'Transforma hexadecimal a Texto
            _logger.TraceLog(deviceIp, "El nombre del dispositivo es: " & name)
            Dim deviceSerialText As String = HexToString(result.Pdu.VbList(5).Value.ToString()) 'Transforma hexadecimal a Texto
            _logger.TraceLog(deviceIp, "Numero de serie del dispositivo es: " & deviceSerialText)

            ' For the same example, hostParts(1) trims to "ModelX, v2" and modelParts(0) is
            ' "ModelX". A first value without ';' makes hostParts(1) throw here, before any report
            ' line is added.
            Dim modelParts As String() = hostParts(1).Trim.Split(","c) 'Creo el nuevo array con el separador ","
            _logger.TraceLog(deviceIp, "Asigna Modelo: " & modelParts(0))
            Dim ipText = deviceIp
            _logger.TraceLog(deviceIp, "Asigna Ip: " & ipText)
            Dim deviceType As String = String.Empty
            Dim deviceTypeCode As String = result.Pdu.VbList(6).Value.ToString()
            ' Codes 1 to 4 get fixed labels, and one further code is compared with a resource
            ' string. Any other code leaves deviceType empty, and it is logged and saved that way.
            Select Case deviceTypeCode
                Case "1"
                    deviceType = "Otro"
                Case "2"
                    deviceType = "Desconocido"
                Case "3"
                    deviceType = "Servidor"
                Case "4"
                    deviceType = "Estación de trabajo"
                Case ResourceStrings.GetString(82436995)
                    deviceType = ResourceStrings.GetString(82436943)
            End Select
            _logger.TraceLog(deviceIp, ResourceStrings.GetString(82396235) & deviceType)

            ' CType from a string to Integer throws on text that is not a whole number within
            ' Integer range. That sends the method to the outer Catch before any report line is
            ' added.
            Dim readingA As Integer = CType(result.Pdu.VbList(7).Value.ToString(), Integer) 'Converte una cadena a Integer
            Dim readingV As Integer = CType(result.Pdu.VbList(8).Value.ToString(), Integer) 'Converte una cadena a Integer
            Dim readingS As Integer = CType(result.Pdu.VbList(9).Value.ToString(), Integer) 'Converte una cadena a Integer
            Dim readingB As Integer = CType(result.Pdu.VbList(10).Value.ToString(), Integer) 'Converte una cadena a Integer
            Dim readingC As Integer = CType(result.Pdu.VbList(11).Value.ToString(), Integer) 'Converte una cadena a Integer
            Dim readingD As Integer = CType(result.Pdu.VbList(12).Value.ToString(), Integer) 'Converte una cadena a Integer
            Dim readingF As Integer = CType(result.Pdu.VbList(13).Value.ToString(), Integer) 'Converte una cadena a Integer
            Dim readingG As Integer = CType(result.Pdu.VbList(14).Value.ToString(), Integer) 'Converte una cadena a Integer
            Dim readingExtra As Integer = CType(result.Pdu.VbList(15).Value.ToString(), Integer) 'Converte una cadena a Integer

            ' Each line reads deviceName,deviceSerial,fecha,nameDevice,letter,count, so a readingA
            ' of 1500 ends in ",A,1500". Lines are written in the order A, S, V, B, C, D, F, G,
            ' which swaps S and V relative to the read order. The last line's separator and label
            ' come from a resource string.
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & fecha & "," & nameDevice & ",A," & readingA)
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & fecha & "," & nameDevice & ",S," & readingS)
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & fecha & "," & nameDevice & ",V," & readingV)
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & fecha & "," & nameDevice & ",B," & readingB)
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & fecha & "," & nameDevice & ",C," & readingC)
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & fecha & "," & nameDevice & ",D," & readingD)
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & fecha & "," & nameDevice & ",F," & readingF)
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & fecha & "," & nameDevice & ",G," & readingG)
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & fecha & "," & nameDevice & ResourceStrings.GetString(82381431) & readingExtra)

            _logger.TraceLog(deviceIp, "Una vez obtenida la información del dispositivo se continua con el proceso finalización del identificación del dispositivo")

            ' This step runs only after every reading has parsed. readingV and readingS go to
            ' QuerySupplies, and readingA goes to the events lookup. Alertas comes from this
            ' class's own GetDeviceAlerts, while Eventos comes from _deviceEvents.
            QuerySupplies(deviceIp, community, versionName, nameDevice, hostName, readingV, readingS)

            Alertas = GetDeviceAlerts(deviceIp, community, versionName)
            Eventos = _deviceEvents.GetDeviceAlerts(deviceIp, community, versionName, nameDevice, _deviceName, _deviceSerial, readingA)

            ' The success message is logged before the XML write and the save, so a failure in
            ' either still appears after it in the log.
            _logger.TraceLog(deviceIp, "El proceso de identificación del dispositivo ha finalizado en forma satisfactoria")
            _logger.TraceLog(deviceIp, ResourceStrings.GetString(82362898))
            ' This inner Try stops a failure in WriteXMLData or SaveInventoryReport from reaching
            ' the outer Catch. The failure is logged with its message, and the report lines,
            ' supplies and alerts already produced stay in place.
            Try
                _logger.TraceLog(deviceIp, ResourceStrings.GetString(82363361))
                _logger.TraceLog(deviceIp, ResourceStrings.GetString(82363334) & deviceIp)
                _logger.TraceLog(deviceIp, "Obtuvo Cadena de estación: ")
                _logger.TraceLog(deviceIp, ResourceStrings.GetString(82354934) & serialNumber)
                _logger.TraceLog(deviceIp, "Nombre Host: " & hostName)
                _logger.TraceLog(deviceIp, "Modelo del Dispositivo: " & nameDevice)
                _logger.TraceLog(deviceIp, ResourceStrings.GetString(82363305) & fecha)
                _logger.TraceLog(deviceIp, ResourceStrings.GetString(82363293))
                WriteXMLData(deviceIp, community, versionName, serialNumber, hostName, nameDevice, fecha)
                _logger.TraceLog(deviceIp, ResourceStrings.GetString(82363261))
                _logger.TraceLog(deviceIp, ResourceStrings.GetString(82363223) & _deviceName)
                _logger.TraceLog(deviceIp, ResourceStrings.GetString(82363207) & _deviceSerial)
                _logger.TraceLog(deviceIp, ResourceStrings.GetString(82363305) & fecha)
                _logger.TraceLog(deviceIp, ResourceStrings.GetString(82354934) & serialNumber)
                _logger.TraceLog(deviceIp, "Nombre Host: " & hostName)
                _logger.TraceLog(deviceIp, "Modelo del Dispositivo: " & nameDevice)
                _logger.TraceLog(deviceIp, "Asigna Modelo: " & modelParts(0).Trim())
                _logger.TraceLog(deviceIp, ResourceStrings.GetString(82363058) & deviceDetail)
                _logger.TraceLog(deviceIp, ResourceStrings.GetString(82363191) & deviceType)
                _logger.TraceLog(deviceIp, "El nombre del dispositivo es: " & name)
                _logger.TraceLog(deviceIp, ResourceStrings.GetString(82396251) & deviceSerialText)
                _logger.TraceLog(deviceIp, ResourceStrings.GetString(82363334) & deviceIp)
                _logger.TraceLog(deviceIp, "Descripcion del Dispositivo: " & description)
                _logger.TraceLog(deviceIp, ResourceStrings.GetString(82363163) & cadenaSnmpFabricante)
                _logger.TraceLog(deviceIp, ResourceStrings.GetString(82363139) & cadenaSnmpSerial)
                _logger.TraceLog(deviceIp, ResourceStrings.GetString(82363636))
                ' serialNumber, hostName and nameDevice are trimmed again here. deviceDetail,
                ' name, deviceSerialText and description are passed exactly as read.
                SaveInventoryReport(_deviceName, _deviceSerial, fecha, serialNumber.Trim(), hostName.Trim(), nameDevice.Trim(), modelParts(0).Trim(), deviceDetail, deviceType, name, deviceSerialText, deviceIp, description, cadenaSnmpFabricante, cadenaSnmpSerial)
            Catch ex As Exception
                _logger.TraceLog(deviceIp, ResourceStrings.GetString(82363593))
                _logger.TraceLog(deviceIp, ex.Message)
            End Try
        Catch ex As Exception
            ' Any exception raised before the inner Try ends here, whether from the network,
            ' integer parsing or an index. Only its message is logged and nothing is rethrown, so
            ' the caller receives no exception.
            _logger.TraceLog(deviceIp, "El proceso de identificación del dispositivo esta arrojando una inconsistencia")
            _logger.TraceLog(deviceIp, ex.Message)
        End Try
    End Sub

End Class
