' Polls one printer over SNMP with a single GET, turns the reply's bindings into counter lines and
' per-supply lines, and passes the results on to save, alert and report methods. PollPrinter45
' first empties the instance buffers _reportLines and _detailLines, so after each call they hold
' only the current device's lines. The order is fixed: one request, parse by binding position, two
' extra counter queries, four supply saves, two alert collections, then XML and inventory output.
' Failures are written to _errorLog and flushed through GravaLogError. The outer handler catches
' only SnmpException.
Partial Public Class GetData

#Region "Hp Legacy Consumables"

''' <summary>
''' IPprinter is parsed as an SNMP agent address, PrintComunity is sent as the community string, and
''' SNMPversion selects the protocol version after upper-casing and trimming, so " v2c " and "V2C"
''' match the same key.
''' </summary>
Private Sub PollPrinter45(ByVal IPprinter As String, ByVal PrintComunity As String, ByVal SNMPversion As String, ByVal TesteSNMPBasic As Boolean)
    ' Only SnmpException is caught here, so an InvalidCastException from a CInt below, an
    ' out-of-range VbList index or a null reply propagates to the caller.
    Try

        ' Declared with no type, so it is Object and every .Pdu.VbList access below is late-bound;
        ' the packet built in the version switch is replaced by whatever Traget.Request returns.
        Dim Result_SNMP
        Dim TypeDevice, SupplyDescription As String
        Dim SupplyLevel, ColorCapacity As Integer
        Dim Upstream, DownStream, TonerType, TonerColor As String
        Dim DateTimePrinter, SerialNumberPrinter, StatusDevice, TypeOfDevice As String
        Dim BlackCapacity As Integer
        Dim ColorCounterSerial, BlackCounterSerial As Integer

        Dim EnterOctetString As New SnmpSharpNet.OctetString(PrintComunity)
        Dim Param As New SnmpSharpNet.AgentParameters(EnterOctetString)
        ' These two values are fixed resource text, not device data, and are passed unchanged to
        ' SaveInventoryReport.
        Dim SleepSuppValue As String = ResourceStrings.GetString(82443000)
        Dim WakeUpSuppValue As String = ResourceStrings.GetString(82437233)
        ' Both stamps are taken once, so every report, detail and save from this poll carries the
        ' same time even if the extra queries take seconds; DateTimeNow goes into lines and
        ' DateNow into SaveSupplyLevel.
        Dim DateTimeNow As String = Format(Date.Now, ResourceStrings.GetString(82439080))
        Dim DateNow As String = Format(Date.Now, ResourceStrings.GetString(82413824))
        ' Clearing before the request means a poll that fails at the request leaves both buffers
        ' empty rather than holding the previous device's lines.
        _reportLines.Clear()
        _detailLines.Clear()
        ' If the text matches none of the three keys, Param.Version keeps the AgentParameters
        ' default and Result_SNMP stays Nothing until Request assigns it.
        Select Case SNMPversion.ToUpper.Trim
            Case ResourceStrings.GetString(82414588)
                Param.Version = SnmpSharpNet.SnmpVersion.Ver1
                Result_SNMP = New SnmpSharpNet.SnmpV1Packet()
            Case ResourceStrings.GetString(82414568)
                Param.Version = SnmpSharpNet.SnmpVersion.Ver2
                Result_SNMP = New SnmpSharpNet.SnmpV2Packet()
            Case ResourceStrings.GetString(82414564)
                Param.Version = SnmpSharpNet.SnmpVersion.Ver3
                Result_SNMP = New SnmpSharpNet.SnmpV3Packet()
        End Select
        Dim IPAdress As New SnmpSharpNet.IpAddress(IPprinter)
        ' Arguments are UDP port 161, a 2000 ms timeout and 1 retry; the CType relies on
        ' SnmpSharpNet.IpAddress converting to System.Net.IPAddress.
        Dim Traget As New SnmpSharpNet.UdpTarget(CType(IPAdress, System.Net.IPAddress), 161, 2000, 1)
        ' All OIDs go in one GET, and the reply bindings come back in the order they were added;
        ' the parsing below reads positions 0 to 22 by index, so inserting, removing or reordering
        ' an OID here shifts every later index.
        Dim PDU1 As New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
        PDU1.VbList.Add(ResourceStrings.GetString(82412720))
        PDU1.VbList.Add(ResourceStrings.GetString(82347510))
        PDU1.VbList.Add(ResourceStrings.GetString(82439209))
        PDU1.VbList.Add(ResourceStrings.GetString(82436139))
        PDU1.VbList.Add(ResourceStrings.GetString(82346057))
        PDU1.VbList.Add(ResourceStrings.GetString(82346028))
        PDU1.VbList.Add(ResourceStrings.GetString(82397990))
        PDU1.VbList.Add(ResourceStrings.GetString(82398015))
        PDU1.VbList.Add(ResourceStrings.GetString(82346648))
        PDU1.VbList.Add(ResourceStrings.GetString(82352634))
        PDU1.VbList.Add(ResourceStrings.GetString(82352596))
        PDU1.VbList.Add(ResourceStrings.GetString(82352558))
        PDU1.VbList.Add(ResourceStrings.GetString(82346689))
        PDU1.VbList.Add(ResourceStrings.GetString(82352505))
        PDU1.VbList.Add(ResourceStrings.GetString(82352467))
        PDU1.VbList.Add(ResourceStrings.GetString(82439468))
        PDU1.VbList.Add(ResourceStrings.GetString(82439906))
        PDU1.VbList.Add(ResourceStrings.GetString(82439774))
        PDU1.VbList.Add(ResourceStrings.GetString(82439700))
        PDU1.VbList.Add(ResourceStrings.GetString(82398913))
        PDU1.VbList.Add(ResourceStrings.GetString(82398855))
        PDU1.VbList.Add(ResourceStrings.GetString(82398882))
        PDU1.VbList.Add(ResourceStrings.GetString(82398808))
        PDU1.VbList.Add(ResourceStrings.GetString(82352429))
        PDU1.VbList.Add(ResourceStrings.GetString(82352391))

        ' The Finally closes the UDP socket even when Request throws, and that exception then
        ' continues to the outer handler.
        Try
            Result_SNMP = Traget.Request(PDU1, Param)
        Finally
            Traget.Close()
        End Try

        DateTimePrinter = Result_SNMP.Pdu.VbList(0).Value.ToString
        ' The serial passed on to SaveSupplyLevel, WriteXMLData and SaveInventoryReport comes from a
        ' resource string, not from the device reply.
        SerialNumberPrinter = ResourceStrings.GetString(82433409)
        ' Positions 1 and 2 feed only SaveInventoryReport; they do not appear in the report or
        ' detail lines.
        Dim NameDevice As String = Result_SNMP.Pdu.VbList(1).Value.ToString
        Dim LocationDevice As String = Result_SNMP.Pdu.VbList(2).Value.ToString
        StatusDevice = String.Empty
        TypeOfDevice = Result_SNMP.Pdu.VbList(3).Value.ToString
        ' Position 3 is compared against five resource keys to pick a status text; a value
        ' matching none of them leaves StatusDevice as the empty string set just above, and that
        ' empty value is what SaveInventoryReport receives.
        Select Case TypeOfDevice
            Case ResourceStrings.GetString(82437027)
                StatusDevice = ResourceStrings.GetString(82436987)
            Case ResourceStrings.GetString(82437019)
                StatusDevice = ResourceStrings.GetString(82436983)
            Case ResourceStrings.GetString(82437011)
                StatusDevice = ResourceStrings.GetString(82436965)
            Case ResourceStrings.GetString(82437003)
                StatusDevice = ResourceStrings.GetString(82436958)
            Case ResourceStrings.GetString(82436995)
                StatusDevice = ResourceStrings.GetString(82436943)
        End Select
        TypeDevice = Result_SNMP.Pdu.VbList(4).Value.ToString
        Dim CustomerContact As String = Result_SNMP.Pdu.VbList(5).Value.ToString
        ' Every occurrence of the resource separator is removed from the value text before
        ' HexToString converts it; positions 6 and 7 are handled the same way.
        Dim PrinterDate As String = HexToString(Result_SNMP.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
        Dim NumberOfPrinter As String = HexToString(Result_SNMP.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
        ' CInt on the value text throws for non-numeric text, and that exception is not caught by
        ' this method.
        BlackCapacity = CInt(Result_SNMP.Pdu.VbList(8).Value.ToString)
        Dim CyanCounter As Integer = CInt(Result_SNMP.Pdu.VbList(9).Value.ToString)
        ColorCapacity = CInt(Result_SNMP.Pdu.VbList(10).Value.ToString)
        Dim MagentaCounter As Integer = CInt(Result_SNMP.Pdu.VbList(11).Value.ToString)
        Dim YellowCounter As Integer = CInt(Result_SNMP.Pdu.VbList(12).Value.ToString)

        ' These are two further SNMP round trips with the same community and version, made after
        ' the socket above is closed; their sum is the total, e.g. 1200 black and 300 colour give
        ' 1500. An Integer sum above 2,147,483,647 throws OverflowException under VB's default
        ' overflow checking.
        ColorCounterSerial = QueryValueInt(IPprinter, PrintComunity, SNMPversion, ResourceStrings.GetString(82352391))
        BlackCounterSerial = QueryValueInt(IPprinter, PrintComunity, SNMPversion, ResourceStrings.GetString(82352429))
        Dim TotalCounter As Integer = BlackCounterSerial + ColorCounterSerial
        ' The colour counter is read from position 14 and the mono counter from position 13, the
        ' reverse of their order in the request.
        Dim ColorCounter As Integer = CInt(Result_SNMP.Pdu.VbList(14).Value.ToString)
        Dim MonoCounter As Integer = CInt(Result_SNMP.Pdu.VbList(13).Value.ToString)

        ' Each of the ten report lines shares one prefix: device name, device serial, timestamp
        ' and TypeDevice joined by the same separator resource. A metric-specific resource and the
        ' value follow. Name and serial come from instance fields, not from the reply.
        _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DateTimeNow + ResourceStrings.GetString(82438990) + TypeDevice + ResourceStrings.GetString(82436922) + CStr(BlackCapacity))
        _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DateTimeNow + ResourceStrings.GetString(82438990) + TypeDevice + ResourceStrings.GetString(82443894) + CStr(CyanCounter))
        _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DateTimeNow + ResourceStrings.GetString(82438990) + TypeDevice + ResourceStrings.GetString(82443870) + CStr(ColorCapacity))
        _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DateTimeNow + ResourceStrings.GetString(82438990) + TypeDevice + ResourceStrings.GetString(82437526) + CStr(MagentaCounter))
        _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DateTimeNow + ResourceStrings.GetString(82438990) + TypeDevice + ResourceStrings.GetString(82437538) + CStr(YellowCounter))
        _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DateTimeNow + ResourceStrings.GetString(82438990) + TypeDevice + ResourceStrings.GetString(82380239) + CStr(MonoCounter))
        _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DateTimeNow + ResourceStrings.GetString(82438990) + TypeDevice + ResourceStrings.GetString(82390642) + CStr(ColorCounter))
        _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DateTimeNow + ResourceStrings.GetString(82438990) + TypeDevice + ResourceStrings.GetString(82437485) + CStr(TotalCounter))
        _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DateTimeNow + ResourceStrings.GetString(82438990) + TypeDevice + ResourceStrings.GetString(82347720) + CStr(BlackCounterSerial))
        _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DateTimeNow + ResourceStrings.GetString(82438990) + TypeDevice + ResourceStrings.GetString(82347696) + CStr(ColorCounterSerial))
        ' If any supply fails here, the remaining colours are skipped. Lines already added to
        ' _detailLines and SaveSupplyLevel calls already made stay in place. Alerts and file
        ' writes below still run.
        Try

            ' Each supply reads its description from one position and its level from the next:
            ' 15/16 black, 17/18 cyan, 19/20 magenta, 21/22 yellow.
            SupplyDescription = Result_SNMP.Pdu.VbList(15).Value.ToString
            ' Upstream and DownStream are always empty here but keep their column positions in the
            ' eleven-field detail line.
            Upstream = String.Empty
            DownStream = String.Empty
            TonerType = _dh.Toner
            SupplyLevel = CInt(Result_SNMP.Pdu.VbList(16).Value.ToString)
            TonerColor = _dh.Color_Black
            ' Black pairs its level with BlackCapacity, while cyan, magenta and yellow all use the
            ' single ColorCapacity value from position 10.
            _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DateTimeNow + ResourceStrings.GetString(82438990) + TypeDevice + ResourceStrings.GetString(82438990) + CStr(BlackCapacity) + ResourceStrings.GetString(82438990) + SupplyDescription + ResourceStrings.GetString(82438990) + Upstream + ResourceStrings.GetString(82438990) + DownStream + ResourceStrings.GetString(82438990) + TonerType + ResourceStrings.GetString(82438990) + CStr(SupplyLevel) + ResourceStrings.GetString(82438990) + TonerColor)
            ' Each supply is saved as soon as its line is built, so a failure on a later colour
            ' leaves earlier saves committed.
            SaveSupplyLevel(_deviceName, _deviceSerial, DateNow, DateTimePrinter, SerialNumberPrinter, TypeDevice, _dh.Toner, _dh.Color_Black, SupplyDescription, BlackCapacity, CStr(_dh.Spl_Serial_Doc), SupplyLevel)

            SupplyDescription = Result_SNMP.Pdu.VbList(17).Value.ToString
            Upstream = String.Empty
            DownStream = String.Empty
            TonerType = _dh.Toner
            SupplyLevel = CInt(Result_SNMP.Pdu.VbList(18).Value.ToString)
            TonerColor = _dh.Color_Cyan
            _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DateTimeNow + ResourceStrings.GetString(82438990) + TypeDevice + ResourceStrings.GetString(82438990) + CStr(ColorCapacity) + ResourceStrings.GetString(82438990) + SupplyDescription + ResourceStrings.GetString(82438990) + Upstream + ResourceStrings.GetString(82438990) + DownStream + ResourceStrings.GetString(82438990) + TonerType + ResourceStrings.GetString(82438990) + CStr(SupplyLevel) + ResourceStrings.GetString(82438990) + TonerColor)
            SaveSupplyLevel(_deviceName, _deviceSerial, DateNow, DateTimePrinter, SerialNumberPrinter, TypeDevice, _dh.Toner, _dh.Color_Cyan, SupplyDescription, ColorCapacity, CStr(_dh.Spl_Serial_Doc), SupplyLevel)

            SupplyDescription = Result_SNMP.Pdu.VbList(19).Value.ToString
            Upstream = String.Empty
            DownStream = String.Empty
            TonerType = _dh.Toner
            SupplyLevel = CInt(Result_SNMP.Pdu.VbList(20).Value.ToString)
            TonerColor = _dh.Color_Magenta
            _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DateTimeNow + ResourceStrings.GetString(82438990) + TypeDevice + ResourceStrings.GetString(82438990) + CStr(ColorCapacity) + ResourceStrings.GetString(82438990) + SupplyDescription + ResourceStrings.GetString(82438990) + Upstream + ResourceStrings.GetString(82438990) + DownStream + ResourceStrings.GetString(82438990) + TonerType + ResourceStrings.GetString(82438990) + CStr(SupplyLevel) + ResourceStrings.GetString(82438990) + TonerColor)
            SaveSupplyLevel(_deviceName, _deviceSerial, DateNow, DateTimePrinter, SerialNumberPrinter, TypeDevice, _dh.Toner, _dh.Color_Magenta, SupplyDescription, ColorCapacity, CStr(_dh.Spl_Serial_Doc), SupplyLevel)

            SupplyDescription = Result_SNMP.Pdu.VbList(21).Value.ToString
            Upstream = String.Empty
            DownStream = String.Empty
            TonerType = _dh.Toner
            SupplyLevel = CInt(Result_SNMP.Pdu.VbList(22).Value.ToString)
            TonerColor = _dh.Color_Yellow
            _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DateTimeNow + ResourceStrings.GetString(82438990) + TypeDevice + ResourceStrings.GetString(82438990) + CStr(ColorCapacity) + ResourceStrings.GetString(82438990) + SupplyDescription + ResourceStrings.GetString(82438990) + Upstream + ResourceStrings.GetString(82438990) + DownStream + ResourceStrings.GetString(82438990) + TonerType + ResourceStrings.GetString(82438990) + CStr(SupplyLevel) + ResourceStrings.GetString(82438990) + TonerColor)
            SaveSupplyLevel(_deviceName, _deviceSerial, DateNow, DateTimePrinter, SerialNumberPrinter, TypeDevice, _dh.Toner, _dh.Color_Yellow, SupplyDescription, ColorCapacity, CStr(_dh.Spl_Serial_Doc), SupplyLevel)
        Catch ex As Exception
            ' The log block is a separator line, a timestamped header, the printer address, the
            ' exception message and a closing separator, then GravaLogError writes it out.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82352806))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + IPprinter)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

        ' Alerts come from two sources, this class's GetDeviceAlerts and _deviceEvents, the second
        ' also given the device identity and BlackCapacity; both run after the supply block
        ' whatever its outcome.
        Alertas = GetDeviceAlerts(IPprinter, PrintComunity, SNMPversion)
        'New alerts consumables check
        Eventos = _deviceEvents.GetDeviceAlerts(IPprinter,
                                                   PrintComunity,
                                                   SNMPversion,
                                                   TypeDevice,
                                                   _deviceName,
                                                   _deviceSerial,
                                                   BlackCapacity)

        ' If WriteXMLData throws, SaveInventoryReport is skipped for this poll.
        Try
            WriteXMLData(IPprinter,
                         PrintComunity,
                         SNMPversion,
                         SerialNumberPrinter,
                         DateTimePrinter,
                         TypeDevice,
                         DateTimeNow)
            ' Both serials are passed: _deviceSerial from instance state and SerialNumberPrinter
            ' from resources. StatusDevice may be empty when position 3 matched no key.
            SaveInventoryReport(_deviceName,
                         _deviceSerial,
                         DateTimeNow,
                         SerialNumberPrinter,
                         DateTimePrinter,
                         TypeDevice,
                         CustomerContact,
                         LocationDevice,
                         StatusDevice,
                         PrinterDate,
                         NumberOfPrinter,
                         IPprinter,
                         NameDevice,
                         SleepSuppValue,
                         WakeUpSuppValue)
        Catch ex As Exception
            ' Unlike the supply handler, this block records no printer address, only the header
            ' and the exception message.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    Catch ex As SnmpSharpNet.SnmpException

        ' Reached when an SnmpException escapes, such as a request that gets no reply within the
        ' timeout and retry. Nothing after the failing step runs, so supply saves, alerts and
        ' report output are skipped for this device.
        _errorLog.Add(ResourceStrings.GetString(82438662))
        _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82352734))
        _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + IPprinter)
        _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
        _errorLog.Add(ResourceStrings.GetString(82438662))
        GravaLogError()
    End Try

End Sub


#End Region


End Class
