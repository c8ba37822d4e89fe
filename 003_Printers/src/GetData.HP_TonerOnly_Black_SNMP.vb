' Polls a printer over SNMP for two jobs: an inventory pass that turns one GET reply into four
' counter report lines, an XML record and a stored inventory report, and a supply pass that
' records the level of a single black toner cartridge. Both methods build AgentParameters from the
' community and version text, send one GET through a UdpTarget and close it, then read the reply
' by position through chains of late-bound CallByName reads whose member names come from
' ResourceStrings. Positions follow the order of the VbList.Add calls, so reordering those calls
' changes what every read returns. State such as _reportLines, _detailLines, _errorLog and _logger
' is shared with the rest of the partial class GetData.
Option Strict Off
Imports System.Data.SqlClient
Imports System.Text
Imports System.Net


Imports System.Xml.Serialization

Imports SnmpSharpNet
Imports TorneRo.Resources.Library
Imports Printers.Classes
Imports Printers.Classes.EntityClasses

Partial Public Class GetData

    ''' <summary>
    ''' Runs the inventory query for one address. Only SnmpException is caught here, so other
    ''' failures outside the inner Try (for example a CInt on a non-numeric reply value) reach the
    ''' caller.
    ''' </summary>
    Private Sub QueryPrinterSnmp(ByVal Endereco As String, ByVal Comunidade As String, ByVal VerSNMP As String)

        Try

            'Create SNMP session manager object
            Dim Param As New OctetString(Comunidade)
            ' The community string is wrapped in an OctetString because AgentParameters takes it
            ' in that form; the version is set on these parameters by the Select Case below.
            Dim AgentPar As New AgentParameters(Param)

            Dim ExtraInfo1 As String = ResourceStrings.GetString(82443000)
            Dim ExtraInfo2 As String = ResourceStrings.GetString(82439333)

            Dim SysDate As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            ' Cleared before the request is sent, so if the request fails the list stays empty
            ' instead of keeping lines from a previously polled device.
            _reportLines.Clear()

            Dim VersaoSnmp As String = VerSNMP.ToUpper.Trim
            Dim Result As Object

            ' Only AgentPar.Version matters for the request, because Result is replaced by
            ' whatever Target.Request returns.
            Select Case VersaoSnmp
                Case ResourceStrings.GetString(82414588)
                    AgentPar.Version = SnmpVersion.Ver1
                    Result = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    AgentPar.Version = SnmpVersion.Ver2
                    Result = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    AgentPar.Version = SnmpVersion.Ver3
                    Result = New SnmpV3Packet

            End Select

            Dim Device As New SnmpSharpNet.IpAddress(Endereco)
            ' Agent port 161, a 2000 ms timeout and one retry: a silent device costs a few seconds
            ' before the request fails.
            Dim Target As New UdpTarget(CType(Device, System.Net.IPAddress), 161, 2000, 1)

            Dim RequestPdu As New Pdu(PduType.Get)

            'Add Oids to the PDU.
            RequestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            ' The order of these eight Add calls defines reply positions 0 to 7, which the
            ' CallByName reads below use as indexes.
            RequestPdu.VbList.Add(ResourceStrings.GetString(82392063))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82392030))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82391976))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82372839))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82372784))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82372749))

            Try
                ' The Finally closes the UDP target even when Request throws, and the exception
                ' then continues to the outer handler.
                Result = Target.Request(RequestPdu, AgentPar)
            Finally
                Target.Close()
            End Try

            ' Reads the value at position 2. Three resource substrings are stripped from its text
            ' before HexToString decodes it into readable text.
            Dim DecodedText As String = HexToString(CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim DeviceId As String = CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            Dim DeviceAdditional As String = ResourceStrings.GetString(82433432)

            ' The total is the sum of positions 5 and 6 and leaves out position 7. For example,
            ' replies of 1200 and 300 give CounterTotal 1500, CounterA 1200 and CounterB 300.
            Dim CounterTotal As Integer = CInt(CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString()) + CInt(CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            Dim CounterA As Integer = CInt(CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            Dim CounterB As Integer = CInt(CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            Dim CounterC As Integer = CInt(CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            ' The four lines share the prefix device name, serial, date and DeviceId joined by one
            ' separator. Each line then differs only in its label string and counter value.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & SysDate & ResourceStrings.GetString(82438990) & DeviceId & ResourceStrings.GetString(82436922) & CounterTotal)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & SysDate & ResourceStrings.GetString(82438990) & DeviceId & ResourceStrings.GetString(82443894) & CounterA)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & SysDate & ResourceStrings.GetString(82438990) & DeviceId & ResourceStrings.GetString(82443870) & CounterB)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & SysDate & ResourceStrings.GetString(82438990) & DeviceId & ResourceStrings.GetString(82390642) & CounterC)

            ' The persistence calls have their own handler, so a save failure is logged as such
            ' and does not look like an SNMP failure.
            Try

                ' Positions 0 and 1 go to the XML record, with the same SysDate that is written
                ' into the report lines.
                WriteXMLData(Endereco, Comunidade, VerSNMP,
                             DeviceAdditional,
                             CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString(),
                             CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString(),
                             SysDate)

                ' Receives positions 0, 1, 4 and 3 in that order, plus the decoded text from
                ' position 2. The three empty strings fill parameters this query does not supply.
                SaveInventoryReport(_deviceName, _deviceSerial, SysDate, DeviceAdditional,
                                 CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString(),
                                 CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString(),
                                 DecodedText,
                                 CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString(),
                                 String.Empty, String.Empty, String.Empty,
                                 Endereco,
                                 CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString(),
                                 ExtraInfo1, ExtraInfo2)

            Catch ex As Exception
                ' Each error block is a separator line, timestamped message lines and a closing
                ' separator, followed by GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException

            ' Same block layout as the save-failure log, but it also records the address, so an
            ' unreachable device can be identified.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82391955))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Endereco)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    ''' <summary>
    ''' Reads one black toner supply for a device that the caller has already identified. The line
    ''' is added to _detailLines and saved through SaveSupplyLevel unless the cartridge serial
    ''' matches a specific resource value.
    ''' </summary>
    Public Sub HP_TonerOnly_Black_SNMP(ByVal Endereco As String, ByVal Comunidade As String, ByVal VerSNMP As String,
                                       ByVal Revenda As String, ByVal Cliente As String, ByVal Modelo As String,
                                       ByVal DeviceSerial As String, ByVal MonoCounter As Integer, ByVal ColorCounter As Integer)

        ' Declared before the Try so the catch handlers can log whatever SupplyName and
        ' SupplyColor held when the failure happened.
        Dim SupplyName As String = String.Empty
        Dim CartridgeSerial As String = String.Empty
        Dim SupplyInfo As String = String.Empty
        Dim SupplyType As String = String.Empty
        Dim Level As Integer = 0
        Dim SupplyColor As String = String.Empty
        Dim DeviceAdditional As String = ResourceStrings.GetString(82433432)

        Try

            'Create SNMP session manager object
            Dim Param As New OctetString(Comunidade)
            Dim AgentPar As New AgentParameters(Param)

            ' Uses a different date format resource from QueryPrinterSnmp, so the dates in the
            ' supply lines and the inventory lines are not formatted alike.
            Dim SysDate As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            Dim VersaoSnmp As String = VerSNMP.ToUpper.Trim
            Dim Result As Object

            Select Case VersaoSnmp
                Case ResourceStrings.GetString(82414588)
                    AgentPar.Version = SnmpVersion.Ver1
                    Result = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    AgentPar.Version = SnmpVersion.Ver2
                    Result = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    AgentPar.Version = SnmpVersion.Ver3
                    Result = New SnmpV3Packet

            End Select

            Dim Device As New SnmpSharpNet.IpAddress(Endereco)
            Dim Target As New UdpTarget(CType(Device, System.Net.IPAddress), 161, 2000, 1)

            Dim RequestPdu As New Pdu(PduType.Get)

            'Add Oids to the PDU.
            RequestPdu.VbList.Add(ResourceStrings.GetString(82442369))
            ' These five Add calls define reply positions 0 to 4. Position 2's OID is the same one
            ' that is re-read later if the serial comes back too short.
            RequestPdu.VbList.Add(ResourceStrings.GetString(82372697))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82372650))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82442339))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82442309))

            Try
                Result = Target.Request(RequestPdu, AgentPar)
            Finally
                Target.Close()
            End Try

            Try

                ' The inner Try keeps parsing failures separate from request failures: both are
                ' logged, but with different messages.
                SupplyName = CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()

                ' Position 1 is decoded the same way as the inventory text. If the result contains
                ' a marker substring, it is replaced by a fixed resource value.
                SupplyInfo = HexToString(CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

                If SupplyInfo.Contains(ResourceStrings.GetString(82373116)) Then
                    SupplyInfo = ResourceStrings.GetString(82392178)
                End If

                CartridgeSerial = HexToString(CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

                ' Keeps only the characters that IsCharInSetC accepts, so any separators or
                ' padding left after decoding are dropped from the serial.
                CartridgeSerial = String.Concat(Of Char)(CartridgeSerial.Where(AddressOf IsCharInSetC))

                ' A filtered serial shorter than five characters is treated as unusable, and the
                ' same OID is queried again through QueryValueText.
                If CartridgeSerial.Length < 5 Then
                    CartridgeSerial = QueryValueText(Endereco, Comunidade, VerSNMP, ResourceStrings.GetString(82372650))
                End If

                SupplyType = _dh.Toner
                SupplyColor = _dh.Color_Black

                ' The level is position 4 divided by position 3, times 100. VB's / divides as
                ' Double, so 2333/7000*100 = 33.33 gives 33, and 125/200*100 = 62.5 gives 62
                ' because CInt rounds halves to even. A zero divisor produces Infinity or NaN, and
                ' CInt then throws into the inner catch.
                Level = CInt(CInt(CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)

                ' A serial equal to this resource value skips both the detail line and the save,
                ' and only a trace entry is written.
                If Not CartridgeSerial.Equals(ResourceStrings.GetString(82373099)) Then

                    ' Eleven fields joined by the same separator as the inventory lines: reseller,
                    ' client, date, device serial, mono counter, supply name, cartridge serial,
                    ' info, type, level and color.
                    _detailLines.Add(Revenda & ResourceStrings.GetString(82438990) & Cliente & ResourceStrings.GetString(82438990) & SysDate & ResourceStrings.GetString(82438990) & DeviceSerial & ResourceStrings.GetString(82438990) & MonoCounter & ResourceStrings.GetString(82438990) & SupplyName & ResourceStrings.GetString(82438990) & CartridgeSerial & ResourceStrings.GetString(82438990) & SupplyInfo & ResourceStrings.GetString(82438990) & SupplyType & ResourceStrings.GetString(82438990) & Level & ResourceStrings.GetString(82438990) & SupplyColor)

                    SaveSupplyLevel(Revenda, Cliente, SysDate, Modelo, DeviceAdditional, DeviceSerial,
                                     SupplyType, SupplyColor, SupplyName, MonoCounter, CartridgeSerial, Level)
                Else
                    _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82373091))
                End If

            Catch ex As Exception
                ' Every trace entry uses the model and device serial as its key. The three entries
                ' record the supply, the device and the exception message.
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82438937) & SupplyName & ResourceStrings.GetString(82414465) & SupplyColor)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82439418) & Modelo & ResourceStrings.GetString(82414465) & DeviceSerial)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ex.Message)
            End Try

        Catch ex As Exception
            ' Unlike QueryPrinterSnmp, this handler catches every exception, including request
            ' timeouts, so failures never propagate from this method to its caller.
            _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82373028))
            _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ResourceStrings.GetString(82439418) & Modelo & ResourceStrings.GetString(82414465) & DeviceSerial)
            _logger.TraceLog(ResourceStrings.GetString(82438982) & Modelo & ResourceStrings.GetString(82413855) & DeviceSerial, ex.Message)
        End Try

    End Sub


End Class
