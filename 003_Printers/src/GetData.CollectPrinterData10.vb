' Reads one printer's inventory, counters and consumable data over SNMP using SnmpSharpNet. There
' are two variants, a six-OID GET for CollectPrinterData10 and an eight-OID GET for
' CollectColorPrinterData2, and both follow the same order. They normalise the SNMP version, build
' the agent and UDP target, and send one GET. Then they read the reply by position, query further
' counters one by one through QueryValueInt, and append formatted lines to _reportLines. Each
' component is then handed to PollDeviceCounters or QueryTonerLevels, followed by WriteXMLData and
' then SaveInventoryReport. Both methods clear the shared _reportLines and _detailLines at entry,
' and both write failures into _errorLog before calling GravaLogError.
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Collects one printer through a single six-entry GET, builds five report lines from the reply
    ''' and from separate counter queries, then passes eight components to PollDeviceCounters before
    ''' saving. The reply entries are read by position, so the fields taken from positions 0 to 5
    ''' depend on the order of the OIDs added below.
    ''' </summary>
    Private Sub CollectPrinterData10(ByVal Printer_Address As String, ByVal Printer_ReadCommunity As String, ByVal Printer_SNMPVersion As String, ByVal IgnoreBlackDrum As Boolean)
        ' The outer handler catches only SnmpException. Other exception types raised in this block
        ' but outside the inner Try, for example by CInt on non-numeric text, leave the method and
        ' reach the caller.
        Try
            ' DeviceHomolog is set at entry, before any network work, so it holds this value even
            ' when the SNMP request later fails.
            DeviceHomolog = ResourceStrings.GetString(82437252)
            Dim Warnings As Integer
            Dim AddressDev As String
            Dim response As Object
            Dim SerialNumber, PrinterModel, ReadDate, Printer_LastRead As String
            Dim requestPdu As Pdu
            Dim Device_Status As String
            Dim agent As AgentParameters
            ' The read community is wrapped in an OctetString, which becomes the credential of the
            ' AgentParameters sent with the GET below.
            Dim rpOc As New OctetString(Printer_ReadCommunity)
            agent = New AgentParameters(rpOc)
            Dim DeviceGroup As String = ResourceStrings.GetString(82439336)
            Dim DeviceKind As String = ResourceStrings.GetString(82439333)
            ' Both timestamps are taken once from DateTime.Now with different format strings, so
            ' every report line and component call of this read carries the same time. The error
            ' log lines take a fresh time each.
            Printer_LastRead = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ReadDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Clearing both lists at entry means they hold only this device's output afterwards.
            ' Anything a caller needs from an earlier device must be consumed before the next
            ' call.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Create SNMP packet class and set the SNMP version
            Select Case Printer_SNMPVersion.ToUpper.Trim
                ' The version text is upper-cased and trimmed first, so letter case and
                ' surrounding spaces in the setting do not affect the match. Each case sets
                ' agent.Version and puts a packet of that version in response. Request below
                ' replaces response with the actual reply. If no case matches, agent keeps the
                ' version it was constructed with.
                Case ResourceStrings.GetString(82414588)
                    agent.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agent.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agent.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet
            End Select

            ' Construct target
            Dim address As New IpAddress(Printer_Address)
            ' The target sends to UDP port 161, the standard SNMP agent port, waiting 2000 ms per
            ' attempt with 1 retry. An unresponsive printer therefore holds this call for a few
            ' seconds before the request fails.
            Dim target As New UdpTarget(CType(address, System.Net.IPAddress), 161, 2000, 1)

            ' Create "GET" PDU
            requestPdu = New Pdu(PduType.Get)
            ' Six OIDs are added in this order, and the reads below select reply entries by
            ' position 0 to 5. Inserting, removing or reordering an OID here shifts every position
            ' used afterwards.
            requestPdu.VbList.Add(ResourceStrings.GetString(82386066))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439233))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442456))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442432))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439498))
            requestPdu.VbList.Add(ResourceStrings.GetString(82390088))

            ' Make SNMP request
            Try
                ' The Finally closes the target whether Request returns or throws, so the UDP
                ' socket is released before the outer Catch runs.
                response = target.Request(requestPdu, agent)
            Finally
                target.Close()
            End Try

            ' Each read is a late-bound chain on the reply: a property of the reply, then an
            ' indexed property given the position, then a property of that entry, converted with
            ' ToString. Position 0 becomes SerialNumber. PrinterModel is a fixed resource string,
            ' not a value read from the device.
            SerialNumber = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            PrinterModel = ResourceStrings.GetString(82408263)
            ' Positions 1 and 2 become the description and the name, which are only passed on to
            ' SaveInventoryReport.
            Dim PrinterDescription As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim PrinterName As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Device_Status starts empty, so a reply value that matches none of the five cases
            ' below is saved as an empty status.
            Device_Status = String.Empty
            ' The text at position 3 is compared with five resource strings, and each match maps
            ' to its own status text.
            Select Case CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                Case ResourceStrings.GetString(82437027)
                    Device_Status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Device_Status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Device_Status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Device_Status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Device_Status = ResourceStrings.GetString(82436943)
            End Select
            ' Position 5 becomes AddressDev, which appears in every report line prefix and is
            ' passed to every component call and to both save routines.
            AddressDev = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' These three values stay empty in this method and are passed empty to
            ' SaveInventoryReport, whereas CollectColorPrinterData2 fills both Hex values from the
            ' reply.
            Dim HexInfo1 As String = String.Empty
            Dim HexInfo2 As String = String.Empty
            Dim AssetInfo As String = String.Empty
            ' Warnings comes from position 4 converted with CInt. Text that is not a whole number
            ' raises InvalidCastException, which the SnmpException handler does not catch.
            Warnings = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            ' Each QueryValueInt call is a separate request with the same address, community and
            ' version, independent of the GET above. These four lines make five round trips in
            ' sequence.
            Dim TotalImpT As Integer = QueryValueInt(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ResourceStrings.GetString(82408471))
            Dim TotalImpCor As Integer = QueryValueInt(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ResourceStrings.GetString(82409131))
            ' The mono figure is the sum of two counters: for example, 1200 and 300 give 1500.
            Dim TotalImpMono As Integer = QueryValueInt(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ResourceStrings.GetString(82409375)) + QueryValueInt(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ResourceStrings.GetString(82408933))
            Dim Firmware As Integer = QueryValueInt(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ResourceStrings.GetString(82409325))

            ' Every report line has the same shape: device name, device serial, last-read time and
            ' AddressDev joined by one separator string, then a label string and the value. All
            ' lines of one read therefore share the same leading fields.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Printer_LastRead & ResourceStrings.GetString(82438990) & AddressDev & ResourceStrings.GetString(82436922) & CStr(Warnings))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Printer_LastRead & ResourceStrings.GetString(82438990) & AddressDev & ResourceStrings.GetString(82437526) & CStr(TotalImpT))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Printer_LastRead & ResourceStrings.GetString(82438990) & AddressDev & ResourceStrings.GetString(82437538) & CStr(TotalImpCor))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Printer_LastRead & ResourceStrings.GetString(82438990) & AddressDev & ResourceStrings.GetString(82380239) & CStr(TotalImpMono))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Printer_LastRead & ResourceStrings.GetString(82438990) & AddressDev & ResourceStrings.GetString(82437485) & CStr(Firmware))

            ' Eight calls follow, one per component, each with three OID resource strings, a
            ' component value and a colour value. The final Boolean is False only in this first
            ' call and True in the other seven. The calls run one after another, so a slow reply
            ' delays the rest.
            PollDeviceCounters(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ReadDate, Warnings, Warnings, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, SerialNumber, PrinterModel, _deviceSerial, AddressDev, False)
            PollDeviceCounters(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ReadDate, Warnings, Warnings, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, SerialNumber, PrinterModel, _deviceSerial, AddressDev, True)
            PollDeviceCounters(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ReadDate, Warnings, Warnings, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Developing_Unit, _dh.Color_Black, SerialNumber, PrinterModel, _deviceSerial, AddressDev, True)
            PollDeviceCounters(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ReadDate, Warnings, Warnings, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Developer, _dh.Color_Black, SerialNumber, PrinterModel, _deviceSerial, AddressDev, True)
            PollDeviceCounters(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ReadDate, Warnings, Warnings, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Fuser, _dh.Color_Na, SerialNumber, PrinterModel, _deviceSerial, AddressDev, True)
            PollDeviceCounters(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ReadDate, Warnings, Warnings, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Transfer_Roller, _dh.Color_Na, SerialNumber, PrinterModel, _deviceSerial, AddressDev, True)
            PollDeviceCounters(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ReadDate, Warnings, Warnings, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), CStr(_dh.Konica_Ozone_Filter), _dh.Color_Na, SerialNumber, PrinterModel, _deviceSerial, AddressDev, True)
            PollDeviceCounters(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ReadDate, Warnings, Warnings, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Paper_Dust, _dh.Color_Na, SerialNumber, PrinterModel, _deviceSerial, AddressDev, True)

            ' Inner Try so that an XML or save failure is logged under its own message and does
            ' not stop the caller. WriteXMLData runs first, so if it throws, SaveInventoryReport is
            ' skipped.
            Try
                WriteXMLData(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, PrinterModel, SerialNumber, AddressDev, Printer_LastRead)
                ' SaveInventoryReport runs only after WriteXMLData returns. It receives the reply
                ' fields together with DeviceGroup and DeviceKind, which were fixed at method
                ' entry.
                SaveInventoryReport(_deviceName, _deviceSerial, Printer_LastRead, PrinterModel, SerialNumber, AddressDev, AssetInfo, PrinterName, Device_Status, HexInfo1, HexInfo2, Printer_Address, PrinterDescription, DeviceGroup, DeviceKind)
            Catch ex As Exception
                ' The error block is enclosed between two copies of the same marker string, and
                ' each inner line starts with the current time. This block records the exception
                ' message but not the printer address, unlike the SNMP handler below.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            'Error in SNMP transaction
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' This block is reached by any SnmpException raised in the outer Try, whether from the
            ' GET or from a later call there that lets one escape. It logs a fixed message, the
            ' address and the exception text, each with a timestamp, between two marker lines,
            ' then calls GravaLogError.
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392920))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Printer_Address)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    ''' <summary>
    ''' Collects one colour printer through a single eight-entry GET, derives total and mono
    ''' remaining figures by subtraction, and writes nine report lines. It then makes sixteen
    ''' QueryTonerLevels calls, gathers alerts and events, and saves with the same error handling as
    ''' CollectPrinterData10.
    ''' </summary>
    Private Sub CollectColorPrinterData2(ByVal Printer_Address As String, ByVal Printer_ReadCommunity As String, ByVal Printer_SNMPVersion As String, ByVal IgnoreBlackDrum As Boolean)
        Try
            Dim AddressDev As String
            Dim Warnings As Integer
            Dim PrinterModel, SerialNumber As String
            Dim RemainingTotal As Integer
            Dim ReadDate As String
            Dim response As Object
            Dim Printer_LastRead As String
            Dim requestPdu As Pdu
            Dim Device_Status As String
            Dim agent As AgentParameters
            Dim MonoPrinted, PrintTotal As Integer
            Dim MonoTotal, MonoRemaining, Firmware, SecondaryCounter As Integer
            Dim rpOc As New OctetString(Printer_ReadCommunity)
            agent = New AgentParameters(rpOc)
            ' DeviceGroup and DeviceKind come from different resource strings than in
            ' CollectPrinterData10, so records saved by the two routines carry different group and
            ' kind values.
            Dim DeviceGroup As String = ResourceStrings.GetString(82443000)
            Dim DeviceKind As String = ResourceStrings.GetString(82437233)
            Printer_LastRead = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ReadDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()
            _detailLines.Clear()

            ' Create SNMP packet class and set the SNMP version
            Select Case Printer_SNMPVersion.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agent.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agent.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agent.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet
            End Select

            ' Construct target
            Dim address As New IpAddress(Printer_Address)
            Dim target As New UdpTarget(CType(address, System.Net.IPAddress), 161, 2000, 1)

            ' Create "GET" PDU
            requestPdu = New Pdu(PduType.Get)
            ' Eight OIDs are read below by positions 0 to 7. The mapping differs from
            ' CollectPrinterData10: here position 1 is the address, 2 the description, 3 the name,
            ' 4 the status and 5 Warnings.
            requestPdu.VbList.Add(ResourceStrings.GetString(82401073))
            requestPdu.VbList.Add(ResourceStrings.GetString(82392063))
            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82408234))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436187))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436163))

            ' Make SNMP request
            Try
                response = target.Request(requestPdu, agent)
            Finally
                target.Close()
            End Try

            PrinterModel = ResourceStrings.GetString(82408263)
            ' Position 0 becomes SerialNumber, read with the same late-bound chain as in
            ' CollectPrinterData10.
            SerialNumber = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim AssetInfo As String = String.Empty
            Dim PrinterName As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim PrinterDescription As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            AddressDev = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Warnings = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            ' Positions 6 and 7 are read as text, three resource-defined substrings are removed by
            ' successive Replace calls, and HexToString converts what remains. Position 6 fills
            ' HexInfo2 and position 7 fills HexInfo1.
            Dim HexInfo2 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim HexInfo1 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' The status mapping is the same five cases as in CollectPrinterData10, applied to
            ' position 4. Unmatched text leaves the status empty.
            Device_Status = String.Empty
            Select Case CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                Case ResourceStrings.GetString(82437027)
                    Device_Status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Device_Status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Device_Status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Device_Status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Device_Status = ResourceStrings.GetString(82436943)
            End Select

            ' The Warnings line is added before any counter query, so it is always the first entry
            ' in _reportLines for this device.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Printer_LastRead & ResourceStrings.GetString(82438990) & AddressDev & ResourceStrings.GetString(82436922) & CStr(Warnings))
            MonoTotal = QueryValueInt(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ResourceStrings.GetString(82408518))
            MonoRemaining = 0
            MonoPrinted = 0
            RemainingTotal = 0
            PrintTotal = 0
            Firmware = 0
            SecondaryCounter = 0
            ' PrintTotal adds two counters, and RemainingTotal subtracts it from Warnings. For
            ' example, Warnings 50000 with counters 30000 and 12000 gives 50000 − 42000 = 8000.
            ' The result is not clamped, so counters above Warnings give a negative value.
            PrintTotal = QueryValueInt(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ResourceStrings.GetString(82408471)) + QueryValueInt(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ResourceStrings.GetString(82409131))
            RemainingTotal = Warnings - PrintTotal
            ' MonoPrinted adds two counters, and MonoRemaining subtracts it from MonoTotal. For
            ' example, 20000 − (5000 + 3000) = 12000, also without clamping.
            MonoPrinted = QueryValueInt(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ResourceStrings.GetString(82408933)) + QueryValueInt(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ResourceStrings.GetString(82409375))
            MonoRemaining = MonoTotal - MonoPrinted
            Firmware = QueryValueInt(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ResourceStrings.GetString(82409325))
            ' SecondaryCounter and ExtraCounter are single queries reported unchanged, each
            ' costing its own round trip like the calls above.
            SecondaryCounter = QueryValueInt(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ResourceStrings.GetString(82409273))
            Dim ExtraCounter As Integer = QueryValueInt(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ResourceStrings.GetString(82348143))

            ' Eight lines follow the Warnings line in a fixed order: total, remaining, mono total,
            ' mono printed, mono remaining, extra, secondary and firmware. All use the shared
            ' prefix.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Printer_LastRead & ResourceStrings.GetString(82438990) & AddressDev & ResourceStrings.GetString(82443894) & CStr(PrintTotal))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Printer_LastRead & ResourceStrings.GetString(82438990) & AddressDev & ResourceStrings.GetString(82443870) & CStr(RemainingTotal))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Printer_LastRead & ResourceStrings.GetString(82438990) & AddressDev & ResourceStrings.GetString(82380239) & CStr(MonoTotal))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Printer_LastRead & ResourceStrings.GetString(82438990) & AddressDev & ResourceStrings.GetString(82380222) & CStr(MonoPrinted))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Printer_LastRead & ResourceStrings.GetString(82438990) & AddressDev & ResourceStrings.GetString(82380196) & CStr(MonoRemaining))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Printer_LastRead & ResourceStrings.GetString(82438990) & AddressDev & ResourceStrings.GetString(82379870) & CStr(ExtraCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Printer_LastRead & ResourceStrings.GetString(82438990) & AddressDev & ResourceStrings.GetString(82390642) & CStr(SecondaryCounter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Printer_LastRead & ResourceStrings.GetString(82438990) & AddressDev & ResourceStrings.GetString(82437485) & CStr(Firmware))

            ' Sixteen calls follow: toner, drum and developer for each of four colours, then four
            ' components without a colour. Each call receives Warnings and RemainingTotal, so both
            ' must be computed before this point.
            QueryTonerLevels(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ReadDate, Warnings, RemainingTotal, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, SerialNumber, PrinterModel, _deviceSerial, AddressDev)
            QueryTonerLevels(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ReadDate, Warnings, RemainingTotal, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, SerialNumber, PrinterModel, _deviceSerial, AddressDev)
            QueryTonerLevels(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ReadDate, Warnings, RemainingTotal, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, SerialNumber, PrinterModel, _deviceSerial, AddressDev)
            QueryTonerLevels(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ReadDate, Warnings, RemainingTotal, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, SerialNumber, PrinterModel, _deviceSerial, AddressDev)
            QueryTonerLevels(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ReadDate, Warnings, RemainingTotal, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Cyan, SerialNumber, PrinterModel, _deviceSerial, AddressDev)
            QueryTonerLevels(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ReadDate, Warnings, RemainingTotal, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, SerialNumber, PrinterModel, _deviceSerial, AddressDev)
            QueryTonerLevels(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ReadDate, Warnings, RemainingTotal, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, SerialNumber, PrinterModel, _deviceSerial, AddressDev)
            QueryTonerLevels(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ReadDate, Warnings, RemainingTotal, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.Drum_Photoconductor, _dh.Color_Black, SerialNumber, PrinterModel, _deviceSerial, AddressDev)
            QueryTonerLevels(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ReadDate, Warnings, RemainingTotal, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Developer, _dh.Color_Cyan, SerialNumber, PrinterModel, _deviceSerial, AddressDev)
            QueryTonerLevels(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ReadDate, Warnings, RemainingTotal, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Developer, _dh.Color_Magenta, SerialNumber, PrinterModel, _deviceSerial, AddressDev)
            QueryTonerLevels(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ReadDate, Warnings, RemainingTotal, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Developer, _dh.Color_Yellow, SerialNumber, PrinterModel, _deviceSerial, AddressDev)
            QueryTonerLevels(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ReadDate, Warnings, RemainingTotal, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), _dh.Developer, _dh.Color_Black, SerialNumber, PrinterModel, _deviceSerial, AddressDev)
            QueryTonerLevels(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ReadDate, Warnings, RemainingTotal, ResourceStrings.GetString(82410064), ResourceStrings.GetString(82410037), ResourceStrings.GetString(82410006), _dh.Fuser, _dh.Color_Na, SerialNumber, PrinterModel, _deviceSerial, AddressDev)
            QueryTonerLevels(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ReadDate, Warnings, RemainingTotal, ResourceStrings.GetString(82410475), ResourceStrings.GetString(82410444), ResourceStrings.GetString(82410401), _dh.Image_Transfer_Kit, _dh.Color_Na, SerialNumber, PrinterModel, _deviceSerial, AddressDev)
            QueryTonerLevels(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ReadDate, Warnings, RemainingTotal, ResourceStrings.GetString(82410370), ResourceStrings.GetString(82410343), ResourceStrings.GetString(82410296), _dh.Transfer_Roller, _dh.Color_Na, SerialNumber, PrinterModel, _deviceSerial, AddressDev)
            QueryTonerLevels(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, ReadDate, Warnings, RemainingTotal, ResourceStrings.GetString(82410269), ResourceStrings.GetString(82410750), ResourceStrings.GetString(82410707), CStr(_dh.Konica_Ozone_Filter), _dh.Color_Na, SerialNumber, PrinterModel, _deviceSerial, AddressDev)

            ' Two separate alert sources are queried. Alertas comes from this class's
            ' GetDeviceAlerts with the connection settings only, while Eventos comes from
            ' _deviceEvents, which also receives AddressDev, device name, serial and Warnings.
            ' Both are assigned before the save block, so they hold this device's values even if
            ' saving fails.
            Alertas = GetDeviceAlerts(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, AddressDev, _deviceName, _deviceSerial, Warnings)

            ' This is the same guarded XML-then-save sequence as in CollectPrinterData10: if
            ' WriteXMLData throws, SaveInventoryReport is skipped and the failure is logged.
            Try
                WriteXMLData(Printer_Address, Printer_ReadCommunity, Printer_SNMPVersion, PrinterModel, SerialNumber, AddressDev, Printer_LastRead)
                SaveInventoryReport(_deviceName, _deviceSerial, Printer_LastRead, PrinterModel, SerialNumber, AddressDev, AssetInfo, PrinterName, Device_Status, HexInfo1, HexInfo2, Printer_Address, PrinterDescription, DeviceGroup, DeviceKind)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                ' Unlike the matching handler in CollectPrinterData10, this save-failure block
                ' also records Printer_Address.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Printer_Address)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            'Error in SNMP transaction
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' The fixed message here differs from the one in CollectPrinterData10's SNMP handler,
            ' so SNMP failures from the two routines can be told apart in the log.
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Printer_Address)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

End Class
