' Polls one network device over SNMP for identity and status values, turns them into report lines,
' and hands the results to the class's XML writer and inventory store. Both methods follow the
' same path: build agent parameters from the community string, pick the SNMP version from the
' normalized third argument, send one Get request to UDP port 161, then read the reply's variable
' bindings by position. The detailed variant also reads counters through Web_Request, falls back
' to a summed count, records three StoreTonerPercent entries and refreshes Alertas and Eventos
' before saving. Both share the class-level _reportLines, _errorLog, _deviceName and
' _deviceSerial, clearing report buffers on entry and flushing the error log through GravaLogError
' after each failure.
Imports SnmpSharpNet
Imports System.Timers
Imports System.Management
Partial Public Class GetData

    ''' <summary>
    ''' Short poll: six values from one Get request become two report lines, one
    ''' HP_TonerOnly_BCMY_SNMP_INK_2800 call, one XML write and one inventory record.
    ''' </summary>
    Private Sub PollSnmpDevice3(ByVal NetworkAddress As String, ByVal communityName As String, ByVal PrinterModel As String)
        ' The outer handler catches only SnmpException, such as a request timeout; any other
        ' exception raised here propagates to the caller.
        Try
            ' SNMP community name
            Dim oOCT2 As New OctetString(communityName)

            ' Define agent parameters class
            Dim Paransk2 As New AgentParameters(oOCT2)

            ' Both values are fixed resource strings, passed unchanged as the last two arguments
            ' of SaveInventoryReport.
            Dim PasMoreok_SFP2 As String = ResourceStrings.GetString(82439336)
            Dim PasMoreok_SG2 As String = ResourceStrings.GetString(82439333)
            ' The timestamp is formatted once, so every report line, the XML write and the
            ' inventory record for this poll carry the same scan time.
            Dim Data_Scan As String = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))

            ' _reportLines is shared class state; clearing it here drops the lines left by the
            ' previously polled device.
            _reportLines.Clear()
            Dim result2 As Object
            ' The third argument, not a model name, selects the SNMP version; upper-casing and
            ' trimming it means letter case and surrounding spaces do not affect which Case
            ' matches.
            Dim snmpVersion2 As String = PrinterModel.ToUpper().Trim()
            Select Case snmpVersion2
                Case ResourceStrings.GetString(82414588)
                    Paransk2.Version = SnmpVersion.Ver1
                    result2 = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    Paransk2.Version = SnmpVersion.Ver2
                    result2 = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    Paransk2.Version = SnmpVersion.Ver3
                    result2 = New SnmpV3Packet
            End Select


            Dim sAgent2 As New IpAddress(NetworkAddress)
            ' SnmpSharpNet target on the standard SNMP port 161, with a 2000 ms timeout and one
            ' retry.
            Dim utarget2 As New UdpTarget(sAgent2, 161, 2000, 1)

            ' Pdu class used for all requests
            Dim pdu2 As New Pdu(PduType.Get)

            ' The order of these six bindings fixes the reply indexes 0 to 5 read below; adding,
            ' removing or reordering an OID means changing those indexes too.
            pdu2.VbList.Add(ResourceStrings.GetString(82386066))
            pdu2.VbList.Add(ResourceStrings.GetString(82368311))
            pdu2.VbList.Add(ResourceStrings.GetString(82371372))
            pdu2.VbList.Add(ResourceStrings.GetString(82439233))
            pdu2.VbList.Add(ResourceStrings.GetString(82442456))
            pdu2.VbList.Add(ResourceStrings.GetString(82439498))

            ' Make SNMP request
            Try
                ' Request returns the reply packet, which replaces the object chosen in the Select
                ' Case; the Finally block closes the UDP socket even when the request times out.
                result2 = utarget2.Request(pdu2, Paransk2)
            Finally
                utarget2.Close()
            End Try


            ' result2 is declared As Object, so Pdu, VbList and Value are resolved late-bound at
            ' run time rather than checked at compile time.
            Dim Data_Manufacturer As String = result2.Pdu.VbList(0).Value.ToString().Trim
            Dim Data_Model As String
            Dim Serial_Number As String
            ' Three fixed substrings are removed from the value's text form before HexToString
            ' decodes it; the serial number on the next line gets the same cleaning.
            Data_Model = HexToString(result2.Pdu.VbList(1).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Serial_Number = HexToString(result2.Pdu.VbList(2).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim ReportedBy2 As String = result2.Pdu.VbList(3).Value.ToString()
            Dim Location As String = result2.Pdu.VbList(4).Value.ToString()
            Dim PagesCount2 As String = ResourceStrings.GetString(82433432)
            ' The text is converted implicitly to Integer, so non-numeric text throws a cast
            ' exception that the SnmpException handler does not catch.
            Dim deviceStatus As Integer = result2.Pdu.VbList(5).Value.ToString()

            ' Both lines share the prefix of device name, device serial, scan time and model
            ' joined by the same separator resource; they differ only in the label resource before
            ' deviceStatus.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Data_Scan + ResourceStrings.GetString(82438990) + Data_Model + ResourceStrings.GetString(82436922) & deviceStatus)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Data_Scan + ResourceStrings.GetString(82438990) + Data_Model + ResourceStrings.GetString(82443870) & deviceStatus)

            ' deviceStatus is passed in both of the last two argument positions.
            HP_TonerOnly_BCMY_SNMP_INK_2800(NetworkAddress, communityName, PrinterModel, _deviceName, _deviceSerial, Data_Manufacturer, Data_Model, deviceStatus, deviceStatus)

            ' The XML write runs before the database save, so if WriteXMLData throws,
            ' SaveInventoryReport is skipped and only the error is logged.
            Try
                ' Codigo de Gravacao XML
                WriteXMLData(NetworkAddress, communityName, PrinterModel, PagesCount2, Data_Manufacturer, Data_Model, Data_Scan)
                ' Codigo para gravacao na Base de dados
                SaveInventoryReport(_deviceName, _deviceSerial, Data_Scan, PagesCount2, Data_Manufacturer, Data_Model, Serial_Number, Location, String.Empty, String.Empty, String.Empty, NetworkAddress, ReportedBy2, PasMoreok_SFP2, PasMoreok_SG2)
            Catch ex As Exception
                ' Each error block is framed by the same resource string at start and end, its
                ' inner lines carry a fresh timestamp, and GravaLogError then persists the
                ' accumulated _errorLog.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try


        Catch ex As SnmpException
            ' The SNMP failure block also records the polled address, so the log shows which
            ' device did not answer.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82391955))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + NetworkAddress)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Detailed poll: eight SNMP values plus up to five web readings feed the report lines, toner
    ''' entries, alerts, events, XML output and inventory record.
    ''' </summary>
    Private Sub PollSnmpDeviceDetailed(ByVal NetworkAddress As String, ByVal communityName As String, ByVal PrinterModel As String, ByVal isLexmark As Boolean)
        Try
            Dim serialnumber As String
            ' SNMP community name
            Dim oOCT As New OctetString(communityName)

            ' Define agent parameters class
            Dim Parans As New AgentParameters(oOCT)

            Dim PasMoreok_SFP As String = ResourceStrings.GetString(82439336)
            ' The second value comes from a different resource than the one PollSnmpDevice3 uses
            ' in the same SaveInventoryReport position.
            Dim PasMoreok_SG As String = ResourceStrings.GetString(82437233)

            Dim Data_Scan As String = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            ' A second timestamp in a different format, used only by the three StoreTonerPercent
            ' calls.
            Dim Data_Scan2 As String = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            ' Both shared buffers are reset so nothing from the previous device leaks into this
            ' poll.
            _detailLines.Clear()
            Dim IBM_packet As Object
            Dim snmpVersionName As String = PrinterModel.ToUpper().Trim()
            Select Case snmpVersionName
                Case ResourceStrings.GetString(82414588)
                    Parans.Version = SnmpVersion.Ver1
                    IBM_packet = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    Parans.Version = SnmpVersion.Ver2
                    IBM_packet = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    Parans.Version = SnmpVersion.Ver3
                    IBM_packet = New SnmpV3Packet
            End Select
            Dim sAgent As New IpAddress(NetworkAddress)
            Dim utarget As New UdpTarget(sAgent, 161, 2000, 1)

            ' Pdu class used for all requests

            Dim pdu As New Pdu(PduType.Get)
            ' Reply indexes follow this order: 0 ReportedBy, 1 contact name, 2 location, 3 status,
            ' 4 serial number, 5 model, 6 IP address text, 7 manufacturer.
            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82368311))
            pdu.VbList.Add(ResourceStrings.GetString(82370789))
            pdu.VbList.Add(ResourceStrings.GetString(82436187))
            pdu.VbList.Add(ResourceStrings.GetString(82436163))
            ' Make SNMP request
            Try
                ' Same request pattern as PollSnmpDevice3: the reply replaces the packet object,
                ' and the socket is closed whether or not the request succeeds.
                IBM_packet = utarget.Request(pdu, Parans)
            Finally
                utarget.Close()
            End Try

            Dim ReportedBy As String = IBM_packet.Pdu.VbList(0).Value.ToString()
            ' The page count saved for this device is a fixed resource string, not a value read
            ' from the device.
            Dim PagesCount As String = ResourceStrings.GetString(82433432)
            Dim Contactname As String = IBM_packet.Pdu.VbList(1).Value.ToString()
            Dim Data_Location As String = IBM_packet.Pdu.VbList(2).Value.ToString()
            Dim strMessage As String = String.Empty
            Dim PrinterStatus As String = IBM_packet.Pdu.VbList(3).Value.ToString()

            ' The raw status text is compared with five resource values; with no match, strMessage
            ' stays empty and is saved that way.
            Select Case PrinterStatus
                Case ResourceStrings.GetString(82437027)
                    strMessage = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    strMessage = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    strMessage = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    strMessage = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    strMessage = ResourceStrings.GetString(82436943)
            End Select
            ' Five substrings are stripped here, two more than PollSnmpDevice3 removes, before
            ' HexToString decodes the value.
            serialnumber = HexToString(IBM_packet.Pdu.VbList(4).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim Data_Model As String = HexToString(IBM_packet.Pdu.VbList(5).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Manufacturer is read from index 7 and the IP address text from index 6, matching the
            ' binding order above.
            Dim Data_Manufacturer As String = HexToString(IBM_packet.Pdu.VbList(7).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Data_IPAddress As String = HexToString(IBM_packet.Pdu.VbList(6).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))


            ' Counters start at zero, so a web reading that fails leaves its counter at 0, which
            ' in turn drives the fallback below.
            Dim ii As Integer = 0
            Dim itoner1 As Integer = 0
            Dim itoner2 As Integer = 0
            Dim itoner3 As Integer = 0

            Dim Web_String1 As String


            Try
                Try
                    ' The URL is built as prefix, address and suffix, and the second argument
                    ' picks the reading; the response is split on carriage returns and only its
                    ' second line (index 1) is used.
                    Dim Web_String1_arr_local As String() = Web_Request(ResourceStrings.GetString(82381403) + NetworkAddress + ResourceStrings.GetString(82375531), ResourceStrings.GetString(82313971)).Split(ControlChars.Cr)
                    Web_String1 = Web_String1_arr_local(1).Replace(ResourceStrings.GetString(82438990), String.Empty)
                    Web_String1_arr_local = Web_String1.Split(New Char() {"."c})
                    ' After the separator resource is removed, the integer part before the first
                    ' dot is kept; for example, a line reading 1234.56 gives ii = 1234. Any
                    ' failure, such as a missing second line, is swallowed and skips this report
                    ' line.
                    ii = CInt(Web_String1_arr_local(0))
                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Data_Scan + ResourceStrings.GetString(82438990) + serialnumber + ResourceStrings.GetString(82436922) & ii)
                Catch
                End Try
                Try
                    ' The next three blocks repeat the same parse for the three toner counters,
                    ' each with its own selector and report label.
                    Dim Web_String2_arr_local As String() = Web_Request(ResourceStrings.GetString(82381403) + NetworkAddress + ResourceStrings.GetString(82375531), ResourceStrings.GetString(82315443)).Split(ControlChars.Cr)
                    Dim Web_String2 As String = Web_String2_arr_local(1).Replace(ResourceStrings.GetString(82438990), String.Empty)
                    Web_String2_arr_local = Web_String2.Split(New Char() {"."c})
                    itoner1 = CInt(Web_String2_arr_local(0))
                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Data_Scan + ResourceStrings.GetString(82438990) + serialnumber + ResourceStrings.GetString(82437526) & itoner1)
                Catch
                End Try
                Try
                    Dim Web_String3_arr_local As String() = Web_Request(ResourceStrings.GetString(82381403) + NetworkAddress + ResourceStrings.GetString(82375531), ResourceStrings.GetString(82376466)).Split(ControlChars.Cr)
                    Dim Web_String3 As String = Web_String3_arr_local(1).Replace(ResourceStrings.GetString(82438990), String.Empty)
                    Web_String3_arr_local = Web_String3.Split(New Char() {"."c})
                    itoner2 = CInt(Web_String3_arr_local(0))
                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Data_Scan + ResourceStrings.GetString(82438990) + serialnumber + ResourceStrings.GetString(82437538) & itoner2)
                Catch
                End Try
                Try
                    Dim Web_String4_arr_local As String() = Web_Request(ResourceStrings.GetString(82381403) + NetworkAddress + ResourceStrings.GetString(82375531), ResourceStrings.GetString(82315345)).Split(ControlChars.Cr)
                    Dim Web_String4 As String = Web_String4_arr_local(1).Replace(ResourceStrings.GetString(82438990), String.Empty)
                    Web_String4_arr_local = Web_String4.Split(New Char() {"."c})
                    itoner3 = CInt(Web_String4_arr_local(0))
                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Data_Scan + ResourceStrings.GetString(82438990) + serialnumber + ResourceStrings.GetString(82437499) & itoner3)
                Catch
                End Try
                Try
                    ' The fifth reading uses the same parse but stays text, with no integer
                    ' conversion, before it is appended to the report.
                    Dim Web_String5_arr_local As String() = Web_Request(ResourceStrings.GetString(82381403) + NetworkAddress + ResourceStrings.GetString(82375531), ResourceStrings.GetString(82376348)).Split(ControlChars.Cr)
                    Dim Web_String5 As String = Web_String5_arr_local(1).Replace(ResourceStrings.GetString(82438990), String.Empty)
                    Web_String5_arr_local = Web_String5.Split(New Char() {"."c})
                    Dim Fuser As String = Web_String5_arr_local(0)
                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Data_Scan + ResourceStrings.GetString(82438990) + serialnumber + ResourceStrings.GetString(82437485) + Fuser)
                Catch
                End Try
                ' When the first reading left ii at 0, it becomes the sum of the three counters,
                ' for example 100 + 200 + 300 = 600, and a line with the first reading's label is
                ' added.
                Dim ytt As Boolean = ii.Equals(0)
                If ytt Then
                    ii = itoner1 + itoner2 + itoner3
                    _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Data_Scan + ResourceStrings.GetString(82438990) + serialnumber + ResourceStrings.GetString(82436922) & ii)
                End If

            Catch ex As Exception
                ' Only the fallback block lies outside the inner empty handlers, so this handler
                ' sees exceptions from there.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82376554))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + NetworkAddress)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' ii is passed as the count with 0 beside it; the three calls differ only in their
            ' resource strings and the _dh category and color fields.
            StoreTonerPercent(NetworkAddress, communityName, PrinterModel, Data_Scan2, ii, 0, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82372650), Me._dh.Toner, Me._dh.Color_Black, ReportedBy, ResourceStrings.GetString(82433432), _deviceSerial, serialnumber)

            StoreTonerPercent(NetworkAddress, communityName, PrinterModel, Data_Scan2, ii, 0, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), String.Empty, Me._dh.Document_Feeder, Me._dh.Color_Na, ReportedBy, ResourceStrings.GetString(82433432), _deviceSerial, serialnumber)

            StoreTonerPercent(NetworkAddress, communityName, PrinterModel, Data_Scan2, ii, 0, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), String.Empty, Me._dh.Clean_Document_Feeder_Rollers, Me._dh.Color_Na, ReportedBy, ResourceStrings.GetString(82433432), _deviceSerial, serialnumber)

            ' Alert generation
            Me.Alertas = GetDeviceAlerts(NetworkAddress, communityName, PrinterModel)

            'Events
            Me.Eventos = Me._deviceEvents.GetDeviceAlerts(NetworkAddress, communityName, PrinterModel, serialnumber, _deviceName, _deviceSerial, ii)

            ' As in the short poll, the XML write comes first, and a failure there also skips the
            ' database save.
            Try
                ' Codigo de Gravacao XML
                WriteXMLData(NetworkAddress, communityName, PrinterModel, PagesCount, ReportedBy, serialnumber, Data_Scan)
                ' Codigo para gravacao na Base de dados
                SaveInventoryReport(_deviceName, _deviceSerial, Data_Scan, PagesCount, ReportedBy, serialnumber, Data_Model, Data_Location, strMessage, Data_Manufacturer, Data_IPAddress, NetworkAddress, Contactname, PasMoreok_SFP, PasMoreok_SG)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' SNMP failures are logged with their own message resource, the address and the
            ' exception text, then flushed through GravaLogError.
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82375613))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + NetworkAddress)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

End Class
