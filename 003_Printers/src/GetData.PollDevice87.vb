' Polls one printer over SNMP with a single GET carrying twenty variables, then reads the reply
' back by position through late-bound member calls whose names come from ResourceStrings.
' Positions 0 to 11 supply identity, status and four numeric levels, which become summary lines in
' _reportLines. Positions 12 to 19 supply four description and level pairs, which become lines in
' _detailLines and are each passed to SaveSupplyLevel. The poll then fetches device alerts and
' events and hands the gathered values to WriteXMLData and SaveInventoryReport. Each failure path
' writes a framed, timestamped block to _errorLog and then calls GravaLogError.
Imports System.Data.SqlClient

Imports System.Management
Imports System.Diagnostics.Eventing

Imports System.Text
Imports System.Data.OleDb

Imports SnmpSharpNet
Imports System.ComponentModel

Partial Public Class GetData

#Region "Status Detalhados"

    ''' <summary>
    ''' Version is compared after upper-casing and trimming, so surrounding spaces and letter case
    ''' in the caller's value do not matter. The outer Catch handles only SnmpException. Any other
    ''' exception raised outside the two inner Try blocks, such as a failed CInt on a level value,
    ''' propagates to the caller.
    ''' </summary>
    Private Sub PollDevice87(ByVal [IP] As String, ByVal [Community] As String, ByVal [Version] As String, ByVal [Discovery] As Boolean)

        Try
            Dim [result] As Object
            Dim [pdu] As Pdu
            Dim Status, Description, TonerUnit, Toner As String
            Dim ColorLevel As Integer
            Dim Color, DateString As String
            Dim Level1 As Integer
            Dim TonerCapacity, ErrorIndex, ErrorStatus, PrinterObjectID, ObjectIdValue As String
            Dim [param] As AgentParameters
            Dim DurationString As String
            Dim Level3 As Integer

            ' The community string is wrapped as an OctetString because AgentParameters takes that
            ' type rather than a plain String.
            Dim [Community_] As New OctetString([Community])

            ' Define AgentParameters object which holds the connection information
            param = New AgentParameters([Community_])
            ' sysName and sysLocation are fixed resource strings, not values from the device. They
            ' only reach SaveInventoryReport.
            Dim sysName As String = ResourceStrings.GetString(82443000)
            Dim sysLocation As String = ResourceStrings.GetString(82439333)
            ' Two timestamps are taken from the same moment in different formats. DateString goes
            ' into every report and detail line and into the XML and inventory calls.
            ' DurationString goes only to SaveSupplyLevel.
            DateString = Format(Date.Now, ResourceStrings.GetString(82439080))
            DurationString = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' Both lists are class-level state, so clearing them here makes them hold only this
            ' device's lines once the method returns.
            _reportLines.Clear()
            _detailLines.Clear()
            ' Each case label is a resource string. The first match sets the SNMP version on
            ' param, and param is what Target.Request later uses.
            Select Case [Version].ToUpper.Trim

                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    [result] = New SnmpV1Packet()

                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    [result] = New SnmpV2Packet()

                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    [result] = New SnmpV3Packet()
            End Select

            Dim [Agent] As New IpAddress([IP])

            ' In SnmpSharpNet's UdpTarget the arguments after the address are port 161, a 2000 ms
            ' timeout and 1 retry. An unreachable device therefore costs about two timeouts before
            ' an SnmpException reaches the outer Catch.
            Dim [Target] As New UdpTarget(CType([Agent], System.Net.IPAddress), 161, 2000, 1)

            ' The twenty entries are added in a fixed order, and every later read depends on that
            ' order. The reply is read by index 0 to 19, so inserting, removing or reordering an
            ' entry shifts every value below it.
            [pdu] = New Pdu(PduType.Get)
            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82347510))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82346057))
            pdu.VbList.Add(ResourceStrings.GetString(82346028))
            pdu.VbList.Add(ResourceStrings.GetString(82397990))
            pdu.VbList.Add(ResourceStrings.GetString(82398015))
            pdu.VbList.Add(ResourceStrings.GetString(82346648))
            pdu.VbList.Add(ResourceStrings.GetString(82352847))
            pdu.VbList.Add(ResourceStrings.GetString(82357584))
            pdu.VbList.Add(ResourceStrings.GetString(82358139))
            pdu.VbList.Add(ResourceStrings.GetString(82351658))
            pdu.VbList.Add(ResourceStrings.GetString(82346378))
            pdu.VbList.Add(ResourceStrings.GetString(82351621))
            pdu.VbList.Add(ResourceStrings.GetString(82353042))
            pdu.VbList.Add(ResourceStrings.GetString(82352092))
            pdu.VbList.Add(ResourceStrings.GetString(82353005))
            pdu.VbList.Add(ResourceStrings.GetString(82352055))
            pdu.VbList.Add(ResourceStrings.GetString(82352964))

            'Reading snmp values
            [result] = Target.Request([pdu], [param])

            ' Every read follows the same pattern: three nested CallByName calls walk from the
            ' reply object through two members, passing the index to the middle one, and then read
            ' a third member. ToString turns the result into text. Index 0 goes into ErrorIndex.
            ErrorIndex = CallByName(CallByName(CallByName([result], ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' ErrorStatus is a fixed resource string rather than a value read from the reply. It
            ' is still passed unchanged to SaveSupplyLevel, WriteXMLData and SaveInventoryReport.
            ErrorStatus = ResourceStrings.GetString(82433409)
            Dim sysContact As String = CallByName(CallByName(CallByName([result], ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim Printer_Firmware_String As String = CallByName(CallByName(CallByName([result], ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' PrinterObjectID starts empty and keeps that value when ObjectIdValue matches none of
            ' the five cases below.
            PrinterObjectID = String.Empty
            ObjectIdValue = CallByName(CallByName(CallByName([result], ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' ObjectIdValue must equal one of the resource strings exactly, because Select Case on
            ' strings compares the full text.
            Select Case ObjectIdValue
                Case ResourceStrings.GetString(82437027)
                    PrinterObjectID = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    PrinterObjectID = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    PrinterObjectID = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    PrinterObjectID = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    PrinterObjectID = ResourceStrings.GetString(82436943)
            End Select

            Status = CallByName(CallByName(CallByName([result], ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim Modell_no As String = CallByName(CallByName(CallByName([result], ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' For positions 6 and 7, a resource-defined substring is removed from the value's text
            ' before HexToString converts it. Only the converted result is kept.
            Dim PrinterManufacturer As String = HexToString(CallByName(CallByName(CallByName([result], ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim PrinterModule As String = HexToString(CallByName(CallByName(CallByName([result], ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' Positions 8 to 11 are converted with CInt. Any non-numeric text there throws outside
            ' the inner Try blocks, so no supply lines, alerts or inventory record are produced
            ' for this poll.
            Level1 = CInt(CallByName(CallByName(CallByName([result], ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' Each report line joins device name, serial, date and status with the same separator
            ' resource string, then adds a label resource string that differs per level and the
            ' level value. This gives four lines, one per level.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateString & ResourceStrings.GetString(82438990) & Status & ResourceStrings.GetString(82436922) & CStr(Level1))
            Dim Level2 As Integer = CInt(CallByName(CallByName(CallByName([result], ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateString & ResourceStrings.GetString(82438990) & Status & ResourceStrings.GetString(82443894) & CStr(Level2))
            Level3 = CInt(CallByName(CallByName(CallByName([result], ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateString & ResourceStrings.GetString(82438990) & Status & ResourceStrings.GetString(82443870) & CStr(Level3))
            Dim Level4 As Integer = CInt(CallByName(CallByName(CallByName([result], ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateString & ResourceStrings.GetString(82438990) & Status & ResourceStrings.GetString(82390642) & CStr(Level4))

            ' The four supply blocks share this single Try. If block three fails, blocks one and
            ' two have already been added and saved, block four is skipped, and execution still
            ' continues to the alert and inventory steps after the error is logged.
            Try
                'toners
                Description = CallByName(CallByName(CallByName([result], ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString
                ' TonerUnit and TonerCapacity are reset to empty in each block, so no value from
                ' an earlier block carries into the detail line or the save call.
                TonerUnit = String.Empty
                TonerCapacity = String.Empty
                Toner = _dh.Toner
                ColorLevel = CInt(CallByName(CallByName(CallByName([result], ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                Color = _dh.Color_Black
                ' A detail line holds, in order: name, serial, date, status, Level1, description,
                ' unit, capacity, toner label, this entry's level and color, all joined by the
                ' same separator.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateString & ResourceStrings.GetString(82438990) & Status & ResourceStrings.GetString(82438990) & CStr(Level1) & ResourceStrings.GetString(82438990) & Description & ResourceStrings.GetString(82438990) & TonerUnit & ResourceStrings.GetString(82438990) & TonerCapacity & ResourceStrings.GetString(82438990) & Toner & ResourceStrings.GetString(82438990) & CStr(ColorLevel) & ResourceStrings.GetString(82438990) & Color)
                SaveSupplyLevel([IP], _deviceSerial, DurationString, ErrorIndex, ErrorStatus, Status, Toner, Color, Description, Level1, TonerUnit, ColorLevel)

                ' This block is the second pair (14/15) and is tagged with _dh.Color_Cyan.
                Description = CallByName(CallByName(CallByName([result], ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString
                TonerUnit = String.Empty
                TonerCapacity = String.Empty
                Toner = _dh.Toner
                ColorLevel = CInt(CallByName(CallByName(CallByName([result], ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                Color = _dh.Color_Cyan
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateString & ResourceStrings.GetString(82438990) & Status & ResourceStrings.GetString(82438990) & CStr(Level1) & ResourceStrings.GetString(82438990) & Description & ResourceStrings.GetString(82438990) & TonerUnit & ResourceStrings.GetString(82438990) & TonerCapacity & ResourceStrings.GetString(82438990) & Toner & ResourceStrings.GetString(82438990) & CStr(ColorLevel) & ResourceStrings.GetString(82438990) & Color)
                SaveSupplyLevel([IP], _deviceSerial, DurationString, ErrorIndex, ErrorStatus, Status, Toner, Color, Description, Level3, TonerUnit, ColorLevel)

                ' This block is the third pair (16/17) and is tagged with _dh.Color_Magenta.
                Description = CallByName(CallByName(CallByName([result], ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString
                TonerUnit = String.Empty
                TonerCapacity = String.Empty
                Toner = _dh.Toner
                ColorLevel = CInt(CallByName(CallByName(CallByName([result], ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                Color = _dh.Color_Magenta
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateString & ResourceStrings.GetString(82438990) & Status & ResourceStrings.GetString(82438990) & CStr(Level1) & ResourceStrings.GetString(82438990) & Description & ResourceStrings.GetString(82438990) & TonerUnit & ResourceStrings.GetString(82438990) & TonerCapacity & ResourceStrings.GetString(82438990) & Toner & ResourceStrings.GetString(82438990) & CStr(ColorLevel) & ResourceStrings.GetString(82438990) & Color)
                SaveSupplyLevel([IP], _deviceSerial, DurationString, ErrorIndex, ErrorStatus, Status, Toner, Color, Description, Level3, TonerUnit, ColorLevel)

                ' This block is the fourth pair (18/19) and is tagged with _dh.Color_Yellow.
                Description = CallByName(CallByName(CallByName([result], ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString
                TonerUnit = String.Empty
                TonerCapacity = String.Empty
                Toner = _dh.Toner
                ColorLevel = CInt(CallByName(CallByName(CallByName([result], ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                Color = _dh.Color_Yellow
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateString & ResourceStrings.GetString(82438990) & Status & ResourceStrings.GetString(82438990) & CStr(Level1) & ResourceStrings.GetString(82438990) & Description & ResourceStrings.GetString(82438990) & TonerUnit & ResourceStrings.GetString(82438990) & TonerCapacity & ResourceStrings.GetString(82438990) & Toner & ResourceStrings.GetString(82438990) & CStr(ColorLevel) & ResourceStrings.GetString(82438990) & Color)
                SaveSupplyLevel([IP], _deviceSerial, DurationString, ErrorIndex, ErrorStatus, Status, Toner, Color, Description, Level3, TonerUnit, ColorLevel)
            Catch ex As Exception
                ' The error block starts and ends with the same framing resource string. The
                ' middle lines carry a timestamp in the DateString format, a message resource
                ' string, the device IP and the exception text.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82353158))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & [IP])
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alertas is filled from a separate query built from IP, community and version.
            ' Eventos comes from _deviceEvents, which also receives the status, identity and
            ' Level1 already read in this poll.
            Alertas = GetDeviceAlerts([IP], [Community], [Version])
            Eventos = _deviceEvents.GetDeviceAlerts([IP], [Community], [Version], Status, _deviceName, _deviceSerial, Level1)
            ' WriteXMLData runs before SaveInventoryReport. If it throws, the printer record is not saved
            ' for this poll.
            Try
                WriteXMLData([IP], [Community], [Version], ErrorStatus, ErrorIndex, Status, DateString)
                ' Besides values from the reply, this call receives the device name and serial
                ' held in class fields, the mapped PrinterObjectID and the two fixed resource
                ' strings for system name and location.
                SaveInventoryReport(_deviceName, _deviceSerial, DateString, ErrorStatus, ErrorIndex, Status, Modell_no, Printer_Firmware_String, PrinterObjectID, PrinterManufacturer, PrinterModule, [IP], sysContact, sysName, sysLocation)
            Catch ex As Exception
                ' This block has the same framing as the supply-error block but records no IP,
                ' only the message resource string and the exception text.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex_socket As SnmpSharpNet.SnmpException
            ' Reached for SnmpException from the request or from SnmpSharpNet value handling.
            ' Nothing after the failing point runs, and the lists keep only what had been added
            ' before it.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82356482))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & [IP])
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex_socket.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

#End Region

End Class
