' Polls one printer over SNMP. A single GET reads identity fields and a total page counter, and
' separate per-OID queries build page subtotals. Each figure becomes a comma-joined line in
' _reportLines, prefixed by the shared _deviceName and _deviceSerial, so those fields must be set
' before the call. Five toner and supply readings, alerts and events follow, then the XML data and
' the inventory report are written. An SnmpException anywhere in the body is recorded in _errorLog
' and flushed through GravaLogError instead of propagating.
Imports SnmpSharpNet

Partial Public Class GetData

    Private Sub PollDevice73(ByVal IP As String, ByVal Comm As String, ByVal Version As String, ByVal IsSNMPi As Boolean)

        Try
            Dim ModelName As String
            Dim Packet As Object
            Dim DateString As String
            Dim pdu As Pdu
            Dim PageCounter As Integer
            Dim DeviceClass As String
            Dim DeviceId As String
            Dim MonoPages As Integer
            Dim LookinForColor As String
            Dim TimeString As String
            Dim OIDAtPrinterVersion As String
            Dim param As AgentParameters
            Dim GroupA As Integer
            Dim GroupB As Integer
            Dim SubtotalPages As Integer
            Dim GroupTotal As Integer
            Dim CounterE As Integer
            Dim CounterF As Integer

            ' The community is wrapped as an OctetString for this one GET. QueryValueInt and the
            ' other helpers receive the raw Comm and Version and build their own requests.
            Dim CString As New OctetString(Comm)
            param = New AgentParameters(CString)
            Dim InfoA As String = ResourceStrings.GetString(82443000)
            Dim InfoB As String = ResourceStrings.GetString(82437233)
            ' Date and time are captured once, so every report line and toner record from this
            ' poll carries the same stamp even when the later queries are slow.
            DateString = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            TimeString = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Both lists are cleared at entry, so after the call they hold only this device's
            ' lines.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Matching is done after ToUpper and Trim, so " v2 " selects SNMPv2. Any other text
            ' leaves param.Version unchanged and Packet as Nothing until the response replaces it
            ' below.
            Select Case Version.ToUpper.Trim
                Case "V1"
                    param.Version = SnmpVersion.Ver1
                    Packet = New SnmpV1Packet
                Case "V2"
                    param.Version = SnmpVersion.Ver2
                    Packet = New SnmpV2Packet
                Case "V3"
                    param.Version = SnmpVersion.Ver3
                    Packet = New SnmpV3Packet
            End Select

            Dim Agent As New IpAddress(IP)

            ' The agent is reached on UDP port 161 with a 2000 ms timeout and one retry.
            Dim target As New UdpTarget(CType(Agent, System.Net.IPAddress), 161, 2000, 1)

            ' Make SNMP request
            pdu = New Pdu(PduType.Get)
            ' The order of these eight OIDs fixes the VbList indexes read below: 0 is the device
            ' id, 1 the model, 2 and 3 inventory fields, 4 the version selector, 5 the total
            ' counter, and 6 and 7 hex-encoded text.
            pdu.VbList.Add(ResourceStrings.GetString(82401073))
            pdu.VbList.Add(ResourceStrings.GetString(82392063))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82408234))
            pdu.VbList.Add(ResourceStrings.GetString(82436187))
            pdu.VbList.Add(ResourceStrings.GetString(82436163))

            Try
                ' Packet is an Object, so the VbList reads below are late-bound. Finally releases
                ' the socket even when Request throws on a timeout.
                Packet = target.Request(pdu, param)
            Finally
                target.Close()
            End Try

            DeviceClass = ResourceStrings.GetString(82408263)
            ' Fixed indexing relies on the response holding all eight bindings in request order.
            DeviceId = Packet.VbList(0).Value.ToString()

            Dim EmptyValue As String = String.Empty
            Dim Field3 As String = Packet.VbList(3).Value.ToString()
            Dim Field2 As String = Packet.VbList(2).Value.ToString()
            ModelName = Packet.VbList(1).Value.ToString()
            ' CInt throws InvalidCastException on non-numeric text, and the outer handler catches
            ' only SnmpException.
            PageCounter = CInt(Packet.VbList(5).Value.ToString())
            ' Byte pairs ":00" and ":20" and any "00:" are removed before HexToString. For
            ' example, "41:42:00:00" becomes "41:42".
            Dim EletronicModel As String = HexToString(Packet.VbList(6).Value.ToString().Replace(":00", String.Empty).Replace(":20", String.Empty).Replace("00:", String.Empty))
            Dim OIDAtPrinter As String = HexToString(Packet.VbList(7).Value.ToString().Replace(":00", String.Empty).Replace(":20", String.Empty).Replace("00:", String.Empty))

            LookinForColor = String.Empty
            OIDAtPrinterVersion = Packet.VbList(4).Value.ToString()

            ' Five known version values each pick a LookinForColor string. An unmatched value
            ' leaves it empty, and it is still passed to SaveInventoryReport.
            Select Case OIDAtPrinterVersion
                Case ResourceStrings.GetString(82437027)
                    LookinForColor = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    LookinForColor = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    LookinForColor = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    LookinForColor = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    LookinForColor = ResourceStrings.GetString(82436943)
            End Select

            ' This first line carries the total counter from index 5 after a resource-string
            ' label. The other lines use the same prefix with their own labels.
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DateString & "," & ModelName & ResourceStrings.GetString(82436922) & PageCounter)

            GroupTotal = 0
            GroupA = 0
            GroupB = 0
            MonoPages = 0
            SubtotalPages = 0
            CounterE = 0
            CounterF = 0

            ' Each QueryValueInt call is a separate SNMP request. MonoPages is the total minus
            ' SubtotalPages, so a total of 10000 with a subtotal of 2500 gives 7500. The result
            ' turns negative if the subtotal exceeds the total.
            SubtotalPages = QueryValueInt(IP, Comm, Version, ResourceStrings.GetString(82408471)) + QueryValueInt(IP, Comm, Version, ResourceStrings.GetString(82409131))
            MonoPages = PageCounter - SubtotalPages
            GroupA = QueryValueInt(IP, Comm, Version, ResourceStrings.GetString(82409081)) + QueryValueInt(IP, Comm, Version, ResourceStrings.GetString(82408883)) + QueryValueInt(IP, Comm, Version, ResourceStrings.GetString(82409047)) + QueryValueInt(IP, Comm, Version, ResourceStrings.GetString(82408997)) + QueryValueInt(IP, Comm, Version, ResourceStrings.GetString(82409459)) + QueryValueInt(IP, Comm, Version, ResourceStrings.GetString(82409409))
            GroupB = QueryValueInt(IP, Comm, Version, ResourceStrings.GetString(82409375)) + QueryValueInt(IP, Comm, Version, ResourceStrings.GetString(82408933))
            ' GroupA sums six OIDs and GroupB sums two. For example, A=300 and B=120 give
            ' GroupTotal 420.
            GroupTotal = GroupB + GroupA
            CounterE = QueryValueInt(IP, Comm, Version, ResourceStrings.GetString(82409325))
            CounterF = QueryValueInt(IP, Comm, Version, ResourceStrings.GetString(82409273))

            ' After the total line, the lines go in the order subtotal, mono, group total, B, A,
            ' F, E, for eight report lines per device.
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DateString & "," & ModelName & ResourceStrings.GetString(82443894) & SubtotalPages)
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DateString & "," & ModelName & ResourceStrings.GetString(82443870) & MonoPages)
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DateString & "," & ModelName & ResourceStrings.GetString(82380239) & GroupTotal)
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DateString & "," & ModelName & ResourceStrings.GetString(82380222) & GroupB)
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DateString & "," & ModelName & ResourceStrings.GetString(82380196) & GroupA)
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DateString & "," & ModelName & ResourceStrings.GetString(82390642) & CounterF)
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & DateString & "," & ModelName & ResourceStrings.GetString(82437485) & CounterE)

            ' Each call passes three OIDs, a supply type and a color, along with the shared
            ' TimeString, PageCounter and MonoPages. The first four use _dh.Toner with cyan,
            ' magenta, yellow and black. The fifth uses _dh.Waste_Toner with Color_Na.
            QueryTonerLevels(IP, Comm, Version, TimeString, PageCounter, MonoPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, DeviceId, DeviceClass, _deviceSerial, ModelName)
            QueryTonerLevels(IP, Comm, Version, TimeString, PageCounter, MonoPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, DeviceId, DeviceClass, _deviceSerial, ModelName)
            QueryTonerLevels(IP, Comm, Version, TimeString, PageCounter, MonoPages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, DeviceId, DeviceClass, _deviceSerial, ModelName)
            QueryTonerLevels(IP, Comm, Version, TimeString, PageCounter, MonoPages, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, DeviceId, DeviceClass, _deviceSerial, ModelName)
            QueryTonerLevels(IP, Comm, Version, TimeString, PageCounter, MonoPages, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Waste_Toner, _dh.Color_Na, DeviceId, DeviceClass, _deviceSerial, ModelName)

            ' Alertas comes from this class's GetDeviceAlerts, while Eventos comes from
            ' _deviceEvents, which also receives the model, name, serial and counter. Both
            ' overwrite whatever the previous poll stored.
            Me.Alertas = GetDeviceAlerts(IP, Comm, Version)
            Me.Eventos = _deviceEvents.GetDeviceAlerts(IP, Comm, Version, ModelName, _deviceName, _deviceSerial, PageCounter)

            ' A failure in WriteXMLData skips SaveInventoryReport. Report lines, toner levels and
            ' events gathered above are kept.
            Try
                WriteXMLData(IP, Comm, Version, DeviceClass, DeviceId, ModelName, DateString)
                ' The inventory report receives the raw fields 2 and 3, the two hex-decoded
                ' strings, LookinForColor, and InfoA and InfoB read at the start.
                SaveInventoryReport(_deviceName, _deviceSerial, DateString, DeviceClass, DeviceId, ModelName, EmptyValue, Field3, LookinForColor, OIDAtPrinter, EletronicModel, IP, Field2, InfoA, InfoB)

            Catch ex As Exception
                ' The log entry is a separator, three timestamped lines (header, IP, exception
                ' message) and a closing separator. GravaLogError then persists the collected
                ' lines.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException
            ' Same layout as the inner handler but with its own header string. It covers SNMP
            ' failures from the initial Request or from the later query and helper calls.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

End Class
