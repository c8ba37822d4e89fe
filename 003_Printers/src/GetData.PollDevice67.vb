' Polls one printer over SNMP and turns the replies into counter, supply and inventory records.
' One Get request for eight entries is sent once to UDP port 161, and the reply is read through a
' late-bound property chain. More counters and supply values are then fetched one at a time
' through QueryValueInt and QueryValueText. The shared _reportLines and _detailLines lists are
' rebuilt from scratch, Alertas and Eventos are refreshed, and the XML and inventory save routines
' run last. SNMP exceptions and save failures go to _errorLog and are flushed by GravaLogError,
' while failures in the supply section are skipped silently.
Imports System.Text
Imports TorneRo.Resources
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' The parameters IP, Community and Version are passed unchanged to every follow-up query, the
    ''' alert readers and WriteXMLData. PrinterOnLan is not read anywhere in this method.
    ''' </summary>
    Private Sub PollDevice67(ByVal IP As String, ByVal Community As String, ByVal Version As String, ByVal PrinterOnLan As Boolean)
        Try
            ' Proto holds the first numeric value from the reply. It is written into every report
            ' line and detail line, and it is the base from which Column is derived.
            Dim Proto As Integer
            ' Unknown is late-bound so that the same CallByName code can read the reply whichever
            ' packet class is in play. The packet created in the version switch is replaced by the
            ' object that target.Request returns.
            Dim Unknown As Object
            Dim OctetOID As New OctetString(Community)
            Dim ap As AgentParameters = New AgentParameters(OctetOID)
            Dim Status_Ok As String = ResourceStrings.GetString(82443000)
            Dim Status_Error As String = ResourceStrings.GetString(82437233)
            ' Data and Hora both format the current time, each with its own resource format
            ' string. Data stamps the report lines and the inventory save, while Hora stamps the
            ' detail lines and the supply saves.
            Dim Data As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim Hora As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both shared lists are emptied before any work, so lines left over from a previously
            ' polled device never mix with this one's.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The version text is upper-cased and trimmed before matching, so surrounding spaces
            ' or letter case do not prevent a match.
            Select Case Version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    ap.Version = SnmpVersion.Ver1
                    Unknown = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    ap.Version = SnmpVersion.Ver2
                    Unknown = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    ap.Version = SnmpVersion.Ver3
                    Unknown = New SnmpV3Packet()
            End Select

            Dim Ip_Address As IpAddress = New IpAddress(IP)
            ' The UdpTarget arguments are agent port 161, a 2000 ms timeout and one retry. A
            ' device that does not answer in time makes Request throw, and the outer SnmpException
            ' handler logs it.
            Dim target As UdpTarget = New UdpTarget(CType(Ip_Address, System.Net.IPAddress), 161, 2000, 1)
            ' All eight entries go into one Get PDU, so a single round trip supplies every value
            ' read through Unknown below.
            Dim Pdu As Pdu = New Pdu(PduType.Get)
            Pdu.VbList.Add(ResourceStrings.GetString(82401073))
            Pdu.VbList.Add(ResourceStrings.GetString(82392063))
            Pdu.VbList.Add(ResourceStrings.GetString(82391976))
            Pdu.VbList.Add(ResourceStrings.GetString(82439209))
            Pdu.VbList.Add(ResourceStrings.GetString(82436139))
            Pdu.VbList.Add(ResourceStrings.GetString(82408234))
            Pdu.VbList.Add(ResourceStrings.GetString(82436187))
            Pdu.VbList.Add(ResourceStrings.GetString(82436163))

            Try
                ' The Finally block closes the UDP target whether or not Request succeeds, so a
                ' timeout does not leave the socket open.
                Unknown = target.Request(Pdu, ap)
            Finally
                target.Close()
            End Try

            Dim Uptime As String
            Dim DeviceKind As String = ResourceStrings.GetString(82408263)
            ' Each value read from the reply uses the same three-step property chain. Only the
            ' index passed to the middle step changes: 0 gives Uptime, 1 SysLocation, 2
            ' SysContact, 3 SysName, 4 the online code, 5 Proto, 6 the error text and 7 the status
            ' text.
            Uptime = CallByName(CallByName(CallByName(Unknown, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' SysDescr is never filled from the reply and reaches SaveInventoryReport as an empty
            ' string.
            Dim SysDescr As String = String.Empty
            Dim SysName As String = CallByName(CallByName(CallByName(Unknown, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim SysContact As String = CallByName(CallByName(CallByName(Unknown, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim SysLocation As String = CallByName(CallByName(CallByName(Unknown, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' CInt throws InvalidCastException if the value text is not numeric. The outer handler
            ' catches only SnmpException, so that error propagates to the caller.
            Proto = CInt(CallByName(CallByName(CallByName(Unknown, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' Three resource-defined substrings are removed from the value text before HexToString
            ' converts it. The status text on the next line goes through the same cleanup.
            Dim PrintError_ As String = HexToString(CallByName(CallByName(CallByName(Unknown, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim PrintStatus As String = HexToString(CallByName(CallByName(CallByName(Unknown, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Online As String = String.Empty

            ' The reply value is matched against five codes, each mapped to its own label. Any
            ' other value leaves Online empty.
            Select Case CallByName(CallByName(CallByName(Unknown, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
                Case ResourceStrings.GetString(82437027)
                    Online = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Online = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Online = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Online = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Online = ResourceStrings.GetString(82436943)
            End Select

            ' Every report line starts with the same prefix: device name, serial, Data and
            ' SysLocation joined by one separator string. A label and a number follow the prefix,
            ' and this first line carries Proto.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & SysLocation & ResourceStrings.GetString(82436922) & Proto)
            Dim Daily As Integer = 0
            Dim Bi As Integer = 0
            Dim Mono As Integer = 0
            Dim ADF As Integer = 0
            Dim Fax As Integer = 0
            Dim Column As Integer = 0
            Dim Duplex As Integer = 0
            ' Each counter below is the sum of separate QueryValueInt calls, and each call is its
            ' own query to the device. Duplex adds two entries, Bi adds six, Mono adds two, and
            ' ADF and Fax take one each.
            Duplex = QueryValueInt(IP, Community, Version, ResourceStrings.GetString(82408471)) + QueryValueInt(IP, Community, Version, ResourceStrings.GetString(82409131))
            ' Column is what remains of Proto after Duplex is subtracted. For example, Proto 1000
            ' and Duplex 150 give Column 850.
            Column = Proto - Duplex

            Bi = QueryValueInt(IP, Community, Version, ResourceStrings.GetString(82409081)) + QueryValueInt(IP, Community, Version, ResourceStrings.GetString(82408883)) + QueryValueInt(IP, Community, Version, ResourceStrings.GetString(82409047)) + _
                 QueryValueInt(IP, Community, Version, ResourceStrings.GetString(82408997)) + QueryValueInt(IP, Community, Version, ResourceStrings.GetString(82409459)) + QueryValueInt(IP, Community, Version, ResourceStrings.GetString(82409409))

            Mono = QueryValueInt(IP, Community, Version, ResourceStrings.GetString(82409375)) + QueryValueInt(IP, Community, Version, ResourceStrings.GetString(82408933))
            ' Daily combines the two groups. For example, Mono 300 and Bi 120 give Daily 420.
            Daily = Mono + Bi
            ADF = QueryValueInt(IP, Community, Version, ResourceStrings.GetString(82409325))
            Fax = QueryValueInt(IP, Community, Version, ResourceStrings.GetString(82409273))


            ' These seven lines follow the Proto line in a fixed order: Duplex, Column, Daily,
            ' Mono, Bi, Fax, ADF. That makes eight report lines in total per device.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & SysLocation & ResourceStrings.GetString(82443894) & Duplex)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & SysLocation & ResourceStrings.GetString(82443870) & Column)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & SysLocation & ResourceStrings.GetString(82380239) & Daily)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & SysLocation & ResourceStrings.GetString(82380222) & Mono)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & SysLocation & ResourceStrings.GetString(82380196) & Bi)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & SysLocation & ResourceStrings.GetString(82390642) & Fax)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & SysLocation & ResourceStrings.GetString(82437485) & ADF)

            ' Any exception in the four supply blocks is swallowed. Rows already added and saved
            ' stay in place, the remaining blocks are skipped, and polling continues with the
            ' alerts.
            Try
                ' Clearing again means _detailLines holds only this section's rows, one per supply
                ' block that completes.
                _detailLines.Clear()

                Dim SerialNumber As String = String.Empty
                Dim ID As Integer = 0

                ' SerialNumber and ID are reset before each block, so a block always starts from
                ' an empty text and zero.
                SerialNumber = String.Empty
                ID = 0

                SerialNumber = QueryValueText(IP, Community, Version, ResourceStrings.GetString(82442369))
                ID = QueryValueInt(IP, Community, Version, ResourceStrings.GetString(82443236))
                ' The detail line repeats the report prefix but uses Hora instead of Data. It then
                ' adds Proto, the queried serial text, two empty separated fields, the toner type,
                ' ID and the colour for this block.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Hora & ResourceStrings.GetString(82438990) & SysLocation & ResourceStrings.GetString(82438990) & Proto & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82438990) & ResourceStrings.GetString(82438990) & ResourceStrings.GetString(82438990) & _dh.Toner & ResourceStrings.GetString(82438990) & ID & ResourceStrings.GetString(82438990) & _dh.Color_Cyan)
                ' Each supply block writes the same row shape through SaveSupplyLevel, with Column
                ' as the counter argument. The cyan, magenta and yellow blocks differ only in
                ' their query keys and colour.
                SaveSupplyLevel(_deviceName, _deviceSerial, Hora, Uptime, DeviceKind, SysLocation, _dh.Toner, _dh.Color_Cyan, SerialNumber, Column, String.Empty, ID)

                SerialNumber = String.Empty
                ID = 0

                SerialNumber = QueryValueText(IP, Community, Version, ResourceStrings.GetString(82442279))
                ID = QueryValueInt(IP, Community, Version, ResourceStrings.GetString(82443088))
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Hora & ResourceStrings.GetString(82438990) & SysLocation & ResourceStrings.GetString(82438990) & Proto & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82438990) & ResourceStrings.GetString(82438990) & ResourceStrings.GetString(82438990) & _dh.Toner & ResourceStrings.GetString(82438990) & ID & ResourceStrings.GetString(82438990) & _dh.Color_Magenta)
                SaveSupplyLevel(_deviceName, _deviceSerial, Hora, Uptime, DeviceKind, SysLocation, _dh.Toner, _dh.Color_Magenta, SerialNumber, Column, String.Empty, ID)

                SerialNumber = String.Empty
                ID = 0

                SerialNumber = QueryValueText(IP, Community, Version, ResourceStrings.GetString(82437954))
                ID = QueryValueInt(IP, Community, Version, ResourceStrings.GetString(82443468))
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Hora & ResourceStrings.GetString(82438990) & SysLocation & ResourceStrings.GetString(82438990) & Proto & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82438990) & ResourceStrings.GetString(82438990) & ResourceStrings.GetString(82438990) & _dh.Toner & ResourceStrings.GetString(82438990) & ID & ResourceStrings.GetString(82438990) & _dh.Color_Yellow)
                SaveSupplyLevel(_deviceName, _deviceSerial, Hora, Uptime, DeviceKind, SysLocation, _dh.Toner, _dh.Color_Yellow, SerialNumber, Column, String.Empty, ID)

                SerialNumber = String.Empty
                ID = 0

                SerialNumber = QueryValueText(IP, Community, Version, ResourceStrings.GetString(82442932))
                ID = QueryValueInt(IP, Community, Version, ResourceStrings.GetString(82443320))
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Hora & ResourceStrings.GetString(82438990) & SysLocation & ResourceStrings.GetString(82438990) & Proto & ResourceStrings.GetString(82438990) & SerialNumber & ResourceStrings.GetString(82438990) & ResourceStrings.GetString(82438990) & ResourceStrings.GetString(82438990) & _dh.Toner & ResourceStrings.GetString(82438990) & ID & ResourceStrings.GetString(82438990) & _dh.Color_Black)
                ' The black block passes Proto where the three colour blocks pass Column.
                SaveSupplyLevel(_deviceName, _deviceSerial, Hora, Uptime, DeviceKind, SysLocation, _dh.Toner, _dh.Color_Black, SerialNumber, Proto, String.Empty, ID)

            Catch ex As Exception

            End Try

            ' Alertas and Eventos are assigned on the class, so the last device polled decides
            ' their contents. Only SnmpException from these calls is caught.
            Alertas = GetDeviceAlerts(IP, Community, Version)
            Eventos = _deviceEvents.GetDeviceAlerts(IP, Community, Version, SysLocation, _deviceName, _deviceSerial, Proto)

            Try
                ' WriteXMLData runs before SaveInventoryReport inside one Try, so if the XML write
                ' fails, the inventory save does not run.
                WriteXMLData(IP, Community, Version, DeviceKind, Uptime, SysLocation, Data)
                SaveInventoryReport(_deviceName, _deviceSerial, Data, DeviceKind, Uptime, SysLocation, _
                         SysDescr, SysName, Online, PrintStatus, PrintError_, IP, SysContact, Status_Ok, Status_Error)
            Catch ex As Exception
                ' The error entry is framed by the same marker line at its start and end. Between
                ' the markers are three time-stamped lines: a message, the IP and the exception
                ' text. GravaLogError then flushes the entry.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpSharpNet.SnmpException
            ' SNMP failures are logged in the same five-line framed layout as save failures but
            ' with a different message line. Nothing further is attempted for this device.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

End Class
