' Reads one printer's status, counters and supply levels over SNMP and turns them into
' tab-separated report lines, detail lines and saved records. CollectDeviceData14 first sends an
' empty Get request whose reply is discarded, so its only effect is to raise an SnmpException when
' the agent does not answer. That exception, or any other SnmpException not caught inside, sends
' control to ProcessDeviceData2. It then reads identity and counter values through QueryValueText
' and QueryValueInt, derives waste and adjusted toner figures, and fills the class-level
' _reportLines and _detailLines lists, which it clears first. Each consumable is read in its own
' Try block, so one failing OID skips only that supply before alerts, events, XML data and the
' inventory report are written.
Imports SnmpSharpNet
Imports System.Text
Imports Microsoft.VisualBasic.FileIO
Imports TorneRo.Resources.Library
Imports System.ComponentModel

Partial Public Class GetData


    ''' <summary>
    ''' Work runs in a fixed order: probe, identity reads, counter reads, report lines, one detail
    ''' block per supply, alerts and events, then persistence. Exceptions other than SnmpException
    ''' that occur outside the inner Try blocks leave the method to the caller. Examples are a
    ''' Nothing version or _deviceName, or a failure in the alert and event calls.
    ''' </summary>
    Private Sub CollectDeviceData14(host As String, community As String, version As String, retry As Boolean)
        ' Only SnmpException is caught at this level, and it leads to the ProcessDeviceData2
        ' fallback at the end.
        Try
            _logger.TraceLog("Init_Printers_HP_Universal", "Init_Printers_HP_Universal")
            ' DeviceHomolog is assigned before any network call, so it is already set when the
            ' fallback path is taken.
            DeviceHomolog = "0000"
            Dim supplyDescription As String
            Dim sourceName As String
            Dim supplyPart As String
            Dim supplyColor As String
            Dim supplyInfo As String
            Dim supplyName As String
            Dim supplyLevel As Integer
            Dim parts As String()
            Dim readTime As String
            Dim supplySerial As String
            Dim sector As String
            Dim blackToner As Integer
            Dim printerName As String
            Dim magentaToner As Integer
            Dim readDate As String
            Dim supplyType As String
            Dim blackDrum As Integer
            Dim cyanDrum As Integer
            Dim tonerType As String
            Dim agentParams As AgentParameters
            Dim cyanToner As Integer
            Dim dataType As String
            Dim tonerEstimated As Integer
            Dim drumTotal As Integer

            ' Construct a target
            '*-------------------------------------------------
            Dim targetPara As New OctetString(community)
            ' agentParams is used only by the probe request below. The query helpers receive host,
            ' community and version separately and are never given this object.
            agentParams = New AgentParameters(targetPara)

            ' These OID strings are not queried in this method; they are passed unchanged to
            ' SaveInventoryReport at the end.
            Dim engineBootsOid As String = "1.3.6.1.6.3.10.2.1.3.0"
            Dim engineTimeOid As String = "1.3.6.1.6.3.10.2.1.2.0"
            ' readDate stamps the report lines and the inventory record, while readTime stamps the
            ' detail lines and SaveSupplyLevel. Both use the same zero-padded 24-hour pattern but
            ' come from separate Now calls.
            readDate = Format(System.DateTime.Now, "yyyy-MM-dd HH:mm:ss")
            readTime = Format(System.DateTime.Now, "yyyy-MM-dd HH:mm:ss")

            ' Both lists are shared state of GetData; clearing them here keeps lines from an
            ' earlier device out of this device's output.
            _reportLines.Clear()
            _detailLines.Clear()
            ' The text is upper-cased and trimmed first, so " v2c " selects version 2c. A value
            ' other than V1, V2C or V3 leaves agentParams.Version as the constructor set it. A
            ' Nothing version throws a NullReferenceException that the SnmpException handler does
            ' not catch.
            Select Case version.ToUpper.Trim()
                Case "V1"
                    '*-------------------------------------------------
                    agentParams.Version = SnmpVersion.Ver1
                    Dim pkt1 As SnmpV1Packet = New SnmpV1Packet()
                Case "V2C"
                    '*-------------------------------------------------
                    agentParams.Version = SnmpVersion.Ver2
                    Dim pkt2 As SnmpV2Packet = New SnmpV2Packet()
                Case "V3"
                    '*-------------------------------------------------
                    agentParams.Version = SnmpVersion.Ver3
                    Dim pkt3 As SnmpV3Packet = New SnmpV3Packet()
            End Select

            '*-------------------------------------------------
            Dim agent As New IpAddress(host)
            ' Port 161 is the standard SNMP agent port. SnmpSharpNet's UdpTarget takes the timeout
            ' in milliseconds and a retry count, so the probe waits up to 2000 ms and tries once
            ' more.
            Dim target As UdpTarget = New UdpTarget(agent, 161, 2000, 1)
            ' The Get PDU carries no variable bindings. When no reply arrives, SnmpSharpNet raises
            ' an SnmpException, which jumps straight to the fallback handler.
            Dim pdu As New Pdu(PduType.Get)
            Try
                target.Request(pdu, agentParams)
            Finally
                ' Closing in Finally releases the UDP socket whether or not the request throws,
                ' before the exception continues outward.
                target.Close()
            End Try
            '-------------------------------------------------|
            '* End of SNMP Request Handling
            '-------------------------------------------------|
            _logger.TraceLog(ResourceStrings.GetString(82360780), "OID ListObj")
            ' dataType and sourceName label the XML data, the inventory record, every
            ' SaveSupplyLevel call and the failure log entries.
            dataType = "Toner"
            sourceName = "Init_Printers_HP_Universal"

            '*-------------------------------------------------
            printerName = QueryValueText(host, community, version, "1.3.6.1.2.1.43.5.1.1.16.1")
            Dim pageCount As String = QueryValueText(host, community, version, "1.3.6.1.2.1.43.10.2.1.4.1.1")
            Dim printerStatus As String = QueryValueText(host, community, version, "1.3.6.1.2.1.25.3.5.1.1.1")
            Dim statusDetail As String = QueryValueText(host, community, version, "1.3.6.1.2.1.25.3.5.1.1.7")
            Dim services As String = QueryValueText(host, community, version, "1.3.6.1.2.1.1.7.0")
            ' emptyValue fills one of the inventory report columns with an empty string.
            Dim emptyValue As String = String.Empty

            '*-------------------------------------------------
            _logger.TraceLog("Init_Printers_HP_Universal", "Init_OID_ListObj")
            ' Each counter is a separate SNMP round trip through QueryValueInt. The results feed
            ' the report lines, the waste arithmetic below and the counter column of the detail
            ' lines.
            blackToner = QueryValueInt(host, community, version, "1.3.6.1.2.1.42.2.1.1.1.5.1.1")
            cyanToner = QueryValueInt(host, community, version, "1.3.6.1.2.1.42.2.1.1.1.4.1.1")
            ' magentaToner, blackDrum and cyanDrum come from a different OID branch than
            ' blackToner and cyanToner.
            magentaToner = QueryValueInt(host, community, version, "1.3.6.1.2.1.19015.2.2.2.2.1.4.1")
            blackDrum = QueryValueInt(host, community, version, "1.3.6.1.2.1.19015.2.2.2.2.1.3.1")
            cyanDrum = QueryValueInt(host, community, version, "1.3.6.1.2.1.19015.2.2.2.2.1.4.2")
            ' tonerEstimated and drumEstimated are read from the same resource-string OID by two
            ' separate queries, so they differ only if the device's value changes between the
            ' reads.
            tonerEstimated = QueryValueInt(host, community, version, ResourceStrings.GetString(82439498))
            Dim drumEstimated As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82439498))

            '*-------------------------------------------------
            drumTotal = cyanDrum + blackDrum
            Dim blackWaste As Integer = blackToner - drumTotal
            Dim cyanWaste As Integer = cyanToner - blackDrum
            Dim magentaWaste As Integer = magentaToner - cyanDrum

            '*-------------------------------------------------
            _logger.TraceLog("Init_Printers_HP_Universal", "OID_TONER_TYPE")
            tonerType = QueryValueText(host, community, version, "1.3.6.1.2.1.19015.2.2.2.2.1.1.1")

            ' The comparison upper-cases the name first, so "hpuni" also matches. A Nothing
            ' _deviceName throws here and leaves the method, because it is not an SnmpException.
            Dim isUniversal As Boolean = _deviceName.ToUpper.Equals("HPUNI")
            ' For HPUNI devices the drum readings are added onto the toner values. With the
            ' numbers above, blackToner becomes 110, cyanToner 80 and magentaToner 80. These
            ' adjusted values flow into the report lines, the detail counter column,
            ' SaveSupplyLevel and the event call, but not into the waste figures already computed.
            If isUniversal Then
                blackToner = blackToner + drumTotal
                magentaToner = magentaToner + cyanDrum
                cyanToner = cyanToner + blackDrum
            End If
            '*-------------------------------------------------
            _reportLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & readDate & vbTab & printerName & vbTab & "Black Toner %" & vbTab & CStr(blackToner))
            _reportLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & readDate & vbTab & printerName & vbTab & "Cyan    Toner %" & vbTab & CStr(cyanToner))
            _reportLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & readDate & vbTab & printerName & vbTab & "Magenta Toner %" & vbTab & CStr(magentaToner))
            _reportLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & readDate & vbTab & printerName & vbTab & "Black Drum %" & vbTab & CStr(blackDrum))
            _reportLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & readDate & vbTab & printerName & vbTab & "Cyan    Drum %" & vbTab & CStr(cyanDrum))
            ' The Magenta Drum row reports drumTotal, the sum of the cyan and black drum readings,
            ' rather than a reading of its own.
            _reportLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & readDate & vbTab & printerName & vbTab & "Magenta Drum %" & vbTab & CStr(cyanDrum + blackDrum))
            _reportLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & readDate & vbTab & printerName & vbTab & "Black Waste %" & vbTab & CStr(blackWaste))
            _reportLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & readDate & vbTab & printerName & vbTab & "Cyan    Waste %" & vbTab & CStr(cyanWaste))
            _reportLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & readDate & vbTab & printerName & vbTab & "Magenta Waste %" & vbTab & CStr(magentaWaste))
            _reportLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & readDate & vbTab & printerName & vbTab & "Toner Estimated %" & vbTab & CStr(tonerEstimated))
            ' This row uses blackToner after any HPUNI adjustment; with blackToner 110 and
            ' tonerEstimated 40 it shows 70.
            _reportLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & readDate & vbTab & printerName & vbTab & "Waste Toner Estimated %" & vbTab & CStr(blackToner - tonerEstimated))
            _reportLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & readDate & vbTab & printerName & vbTab & "Drum Toner Estimated %" & vbTab & CStr(drumEstimated))

            '*-------------------------------------------------
            _logger.TraceLog("Init_Printers_HP_Universal", "Init_Toner_ListObj")
            ' The bare Catch at the end of this Try swallows anything thrown outside the
            ' per-supply blocks, so the alert, event and save steps still run.
            Try
                supplyPart = String.Empty
                supplySerial = String.Empty
                supplyInfo = String.Empty
                supplyName = String.Empty
                supplyColor = String.Empty
                supplyLevel = 0
                ' For every detail line and SaveSupplyLevel call, sector is the device serial and
                ' supplyDescription is the printer name. supplyType stays "Toner" for every block,
                ' drums and fuser included, because nothing reassigns it.
                sector = _deviceSerial 'Setor
                supplyDescription = printerName 'DescrSuprimento
                supplyType = "Toner" 'TipoSuprimento
                ' Each supply block follows one pattern. It reads a descriptor text and splits it
                ' into a part number and optional info. It computes a percentage as numerator /
                ' denominator * 100 from two readings, then adds a detail line and saves it. Any
                ' exception inside a block is logged, no line or save happens for that supply, and
                ' the next block still runs.
                Try
                    ' Every "?" is turned into a carriage return and every comma into a space
                    ' before the text is split on semicolons. For example, "AB12;lot,7" becomes
                    ' {"AB12", "lot 7"}. Split always yields at least one element, so parts(0)
                    ' exists; if QueryValueText returned Nothing, Replace would throw and this
                    ' block's Catch would log it.
                    parts = QueryValueText(host, community, version, "1.3.6.1.4.1.236.11.5.27.1.2.1.6.1.1").Replace("?", Chr(13)).Replace(","c, " "c).Split(";"c)
                    supplyPart = parts(0)
                    supplySerial = String.Empty
                    Try
                        ' A descriptor with no semicolon has only one element, so parts(1) raises
                        ' IndexOutOfRangeException and the info falls back to empty.
                        supplyInfo = parts(1)
                    Catch
                        supplyInfo = String.Empty
                    End Try
                    'Valores
                    supplyName = Me._dh.Toner
                    supplyColor = Me._dh.Color_Black
                    ' VB's / is floating-point division, so readings 30 and 120 give 0.25 * 100 =
                    ' 25 before CInt, and CInt rounds halves to even, so 12.5 becomes 12. A zero
                    ' denominator makes the quotient infinite or NaN, CInt then throws
                    ' OverflowException, and the Catch skips this supply.
                    supplyLevel = CInt(QueryValueInt(host, community, version, "1.3.6.1.4.1.236.11.5.27.1.2.1.14.1.1") / QueryValueInt(host, community, version, "1.3.6.1.4.1.236.11.5.27.1.2.1.15.1.1") * 100)
                    ' Detail line layout: device name, sector, readTime, description, counter,
                    ' part, info, serial, supply name, level, color. The counter column is
                    ' whichever report value the block passes, and the same value goes to
                    ' SaveSupplyLevel.
                    _detailLines.Add(_deviceName & vbTab & sector & vbTab & readTime & vbTab & supplyDescription & vbTab & CStr(blackToner) & vbTab & supplyPart & vbTab & supplyInfo & vbTab & supplySerial & vbTab & supplyName & vbTab & CStr(supplyLevel) & vbTab & supplyColor)
                    ' SaveSupplyLevel receives the same counter value as the detail line, here
                    ' blackToner.
                    SaveSupplyLevel(_deviceName, sector, readTime, sourceName, supplyType, supplyDescription, supplyName, supplyColor, supplyPart, blackToner, supplyInfo, supplyLevel)
                Catch ex As Exception
                    '*-------------------------------------------------
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, "No Exist " & supplyPart & " - " & supplyColor)
                    ' Each failure writes three trace entries under the same source and
                    ' description key: the supply that was missed, the failed OID read and the
                    ' exception message.
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, "Error Get OID " & sourceName & " - " & supplyDescription)
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, ex.Message)
                End Try

                Try
                    ' The cyan toner block mirrors the black one but passes magentaToner as the
                    ' counter to both the detail line and SaveSupplyLevel.
                    parts = QueryValueText(host, community, version, "1.3.6.1.4.1.236.11.5.27.1.2.1.6.1.2").Replace("?", Chr(13)).Replace(","c, " "c).Split(";"c)
                    supplyPart = parts(0)
                    supplySerial = String.Empty
                    Try
                        supplyInfo = parts(1)
                    Catch
                        supplyInfo = String.Empty
                    End Try
                    'Valores
                    supplyName = Me._dh.Toner
                    supplyColor = Me._dh.Color_Cyan
                    supplyLevel = CInt(QueryValueInt(host, community, version, "1.3.6.1.4.1.236.11.5.27.1.2.1.14.1.2") / QueryValueInt(host, community, version, "1.3.6.1.4.1.236.11.5.27.1.2.1.15.1.2") * 100)
                    _detailLines.Add(_deviceName & vbTab & sector & vbTab & readTime & vbTab & supplyDescription & vbTab & CStr(magentaToner) & vbTab & supplyPart & vbTab & supplyInfo & vbTab & supplySerial & vbTab & supplyName & vbTab & CStr(supplyLevel) & vbTab & supplyColor)
                    SaveSupplyLevel(_deviceName, sector, readTime, sourceName, supplyType, supplyDescription, supplyName, supplyColor, supplyPart, magentaToner, supplyInfo, supplyLevel)
                Catch ex As Exception
                    '*-------------------------------------------------
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, "No Exist " & supplyPart & " - " & supplyColor)
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, "Error Get OID " & sourceName & " - " & supplyDescription)
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, ex.Message)
                End Try

                Try
                    ' The magenta toner descriptor and its two level readings come from a
                    ' different OID branch than the other toner blocks; the handling is otherwise
                    ' identical.
                    parts = QueryValueText(host, community, version, "1.3.6.1.4.1.236.11.5.11.76.2.1.1.1.12.1").Replace("?", Chr(13)).Replace(","c, " "c).Split(";"c)
                    supplyPart = parts(0)
                    supplySerial = String.Empty
                    Try
                        supplyInfo = parts(1)
                    Catch
                        supplyInfo = String.Empty
                    End Try
                    'Valores
                    supplyName = Me._dh.Toner
                    supplyColor = Me._dh.Color_Magenta
                    supplyLevel = CInt(QueryValueInt(host, community, version, "1.3.6.1.4.1.236.11.5.11.76.2.1.1.1.14.1") / QueryValueInt(host, community, version, "1.3.6.1.4.1.236.11.5.11.76.2.1.1.1.15.1") * 100)
                    _detailLines.Add(_deviceName & vbTab & sector & vbTab & readTime & vbTab & supplyDescription & vbTab & CStr(magentaToner) & vbTab & supplyPart & vbTab & supplyInfo & vbTab & supplySerial & vbTab & supplyName & vbTab & CStr(supplyLevel) & vbTab & supplyColor)
                    SaveSupplyLevel(_deviceName, sector, readTime, sourceName, supplyType, supplyDescription, supplyName, supplyColor, supplyPart, magentaToner, supplyInfo, supplyLevel)
                Catch ex As Exception
                    '*-------------------------------------------------
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, "No Exist " & supplyPart & " - " & supplyColor)
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, "Error Get OID " & sourceName & " - " & supplyDescription)
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, ex.Message)
                End Try
                Try
                    ' Yellow toner uses index 4 of the first toner branch and, like cyan and
                    ' magenta, passes magentaToner as the counter.
                    parts = QueryValueText(host, community, version, "1.3.6.1.4.1.236.11.5.27.1.2.1.6.1.4").Replace("?", Chr(13)).Replace(","c, " "c).Split(";"c)
                    supplyPart = parts(0)
                    supplySerial = String.Empty
                    Try
                        supplyInfo = parts(1)
                    Catch
                        supplyInfo = String.Empty
                    End Try
                    'Valores
                    supplyName = Me._dh.Toner
                    supplyColor = Me._dh.Color_Yellow
                    supplyLevel = CInt(QueryValueInt(host, community, version, "1.3.6.1.4.1.236.11.5.27.1.2.1.14.1.4") / QueryValueInt(host, community, version, "1.3.6.1.4.1.236.11.5.27.1.2.1.15.1.4") * 100)
                    _detailLines.Add(_deviceName & vbTab & sector & vbTab & readTime & vbTab & supplyDescription & vbTab & CStr(magentaToner) & vbTab & supplyPart & vbTab & supplyInfo & vbTab & supplySerial & vbTab & supplyName & vbTab & CStr(supplyLevel) & vbTab & supplyColor)
                    SaveSupplyLevel(_deviceName, sector, readTime, sourceName, supplyType, supplyDescription, supplyName, supplyColor, supplyPart, magentaToner, supplyInfo, supplyLevel)
                Catch ex As Exception
                    '*-------------------------------------------------
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, "No Exist " & supplyPart & " - " & supplyColor)
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, "Error Get OID " & sourceName & " - " & supplyDescription)
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, ex.Message)
                End Try

                '*-------------------------------------------------
                Try
                    ' The drum, fuser, waste and transfer blocks keep only parts(0). Their
                    ' supplyInfo is always empty, so a semicolon in their descriptor has no effect
                    ' beyond cutting the part number.
                    parts = QueryValueText(host, community, version, "1.3.6.1.4.1.41778.5.1.2.1.1.2.1").Replace("?", Chr(13)).Replace(","c, " "c).Split(";"c)
                    supplyPart = parts(0)
                    supplySerial = String.Empty
                    supplyInfo = String.Empty
                    'Valores
                    supplyName = Me._dh.Drum_Photoconductor
                    supplyColor = Me._dh.Color_Black
                    ' The drum percentage comes from a different OID branch than the descriptor
                    ' text. A failure in either read skips the whole supply, because both are
                    ' inside the same Try.
                    supplyLevel = CInt(QueryValueInt(host, community, version, "1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.2.16.1") / QueryValueInt(host, community, version, "1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.2.36.1") * 100)
                    _detailLines.Add(_deviceName & vbTab & sector & vbTab & readTime & vbTab & supplyDescription & vbTab & CStr(blackToner) & vbTab & supplyPart & vbTab & supplyInfo & vbTab & supplySerial & vbTab & supplyName & vbTab & CStr(supplyLevel) & vbTab & supplyColor)
                    SaveSupplyLevel(_deviceName, sector, readTime, sourceName, supplyType, supplyDescription, supplyName, supplyColor, supplyPart, blackToner, supplyInfo, supplyLevel)
                Catch ex As Exception
                    '*-------------------------------------------------
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, "No Exist " & supplyPart & " - " & supplyColor)
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, "Error Get OID " & sourceName & " - " & supplyDescription)
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, ex.Message)
                End Try
                Try
                    parts = QueryValueText(host, community, version, "1.3.6.1.4.1.41778.5.1.2.1.1.2.2").Replace("?", Chr(13)).Replace(","c, " "c).Split(";"c)
                    supplyPart = parts(0)
                    supplySerial = String.Empty
                    supplyInfo = String.Empty
                    'Valores
                    supplyName = Me._dh.Drum_Photoconductor
                    supplyColor = Me._dh.Color_Cyan
                    supplyLevel = CInt(QueryValueInt(host, community, version, "1.3.6.1.4.1.11.2.3.9.4.2.1.3.1.1.60.1") / QueryValueInt(host, community, version, "1.3.6.1.4.1.11.2.3.9.4.2.1.3.1.1.64.1") * 100)
                    ' The black and cyan drums pass blackToner as the counter, while the magenta
                    ' and yellow drums pass magentaToner.
                    _detailLines.Add(_deviceName & vbTab & sector & vbTab & readTime & vbTab & supplyDescription & vbTab & CStr(blackToner) & vbTab & supplyPart & vbTab & supplyInfo & vbTab & supplySerial & vbTab & supplyName & vbTab & CStr(supplyLevel) & vbTab & supplyColor)
                    SaveSupplyLevel(_deviceName, sector, readTime, sourceName, supplyType, supplyDescription, supplyName, supplyColor, supplyPart, blackToner, supplyInfo, supplyLevel)
                Catch ex As Exception
                    '*-------------------------------------------------
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, "No Exist " & supplyPart & " - " & supplyColor)
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, "Error Get OID " & sourceName & " - " & supplyDescription)
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, ex.Message)
                End Try

                Try
                    ' The magenta drum's descriptor is read from the same branch as its level
                    ' readings, unlike the other three drums.
                    parts = QueryValueText(host, community, version, "1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.2.34.1").Replace("?", Chr(13)).Replace(","c, " "c).Split(";"c)
                    supplyPart = parts(0)
                    supplySerial = String.Empty
                    supplyInfo = String.Empty
                    'Valores
                    supplyName = Me._dh.Drum_Photoconductor
                    supplyColor = Me._dh.Color_Magenta
                    supplyLevel = CInt(QueryValueInt(host, community, version, "1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.2.52.1") / QueryValueInt(host, community, version, "1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.2.68.1") * 100)
                    _detailLines.Add(_deviceName & vbTab & sector & vbTab & readTime & vbTab & supplyDescription & vbTab & CStr(magentaToner) & vbTab & supplyPart & vbTab & supplyInfo & vbTab & supplySerial & vbTab & supplyName & vbTab & CStr(supplyLevel) & vbTab & supplyColor)
                    SaveSupplyLevel(_deviceName, sector, readTime, sourceName, supplyType, supplyDescription, supplyName, supplyColor, supplyPart, magentaToner, supplyInfo, supplyLevel)
                Catch ex As Exception
                    '*-------------------------------------------------
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, "No Exist " & supplyPart & " - " & supplyColor)
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, "Error Get OID " & sourceName & " - " & supplyDescription)
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, ex.Message)
                End Try

                Try
                    parts = QueryValueText(host, community, version, "1.3.6.1.4.1.41778.5.1.2.1.1.2.4").Replace("?", Chr(13)).Replace(","c, " "c).Split(";"c)
                    supplyPart = parts(0)
                    supplySerial = String.Empty
                    supplyInfo = String.Empty
                    'Valores
                    supplyName = Me._dh.Drum_Photoconductor
                    supplyColor = Me._dh.Color_Yellow
                    supplyLevel = CInt(QueryValueInt(host, community, version, "1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.2.70.1") / QueryValueInt(host, community, version, "1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.2.84.1") * 100)
                    _detailLines.Add(_deviceName & vbTab & sector & vbTab & readTime & vbTab & supplyDescription & vbTab & CStr(magentaToner) & vbTab & supplyPart & vbTab & supplyInfo & vbTab & supplySerial & vbTab & supplyName & vbTab & CStr(supplyLevel) & vbTab & supplyColor)
                    SaveSupplyLevel(_deviceName, sector, readTime, sourceName, supplyType, supplyDescription, supplyName, supplyColor, supplyPart, magentaToner, supplyInfo, supplyLevel)
                Catch ex As Exception
                    '*-------------------------------------------------
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, "No Exist " & supplyPart & " - " & supplyColor)
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, "Error Get OID " & sourceName & " - " & supplyDescription)
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, ex.Message)
                End Try

                '*-------------------------------------------------
                Try
                    ' The fuser, waste toner and both transfer parts use Color_Na as their color
                    ' column.
                    parts = QueryValueText(host, community, version, "1.3.6.1.4.1.41778.5.1.2.1.1.2.10").Replace("?", Chr(13)).Replace(","c, " "c).Split(";"c)
                    supplyPart = parts(0)
                    supplySerial = String.Empty
                    supplyInfo = String.Empty
                    'Valores
                    supplyName = Me._dh.Fuser
                    supplyColor = Me._dh.Color_Na
                    supplyLevel = CInt(QueryValueInt(host, community, version, "1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.3.12.1") / QueryValueInt(host, community, version, "1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.3.26.1") * 100)
                    ' The fuser passes magentaToner as its counter; the waste toner and transfer
                    ' parts below pass blackToner.
                    _detailLines.Add(_deviceName & vbTab & sector & vbTab & readTime & vbTab & supplyDescription & vbTab & CStr(magentaToner) & vbTab & supplyPart & vbTab & supplyInfo & vbTab & supplySerial & vbTab & supplyName & vbTab & CStr(supplyLevel) & vbTab & supplyColor)
                    SaveSupplyLevel(_deviceName, sector, readTime, sourceName, supplyType, supplyDescription, supplyName, supplyColor, supplyPart, magentaToner, supplyInfo, supplyLevel)
                Catch ex As Exception
                    '*-------------------------------------------------
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, "No Exist " & supplyPart & " - " & supplyColor)
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, "Error Get OID " & sourceName & " - " & supplyDescription)
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, ex.Message)
                End Try
                Try
                    ' The waste toner block reads its descriptor from the same branch as the drums
                    ' and fuser, with index 13.
                    parts = QueryValueText(host, community, version, "1.3.6.1.4.1.41778.5.1.2.1.1.2.13").Replace("?", Chr(13)).Replace(","c, " "c).Split(";"c)
                    supplyPart = parts(0)
                    supplySerial = String.Empty
                    supplyInfo = String.Empty
                    'Valores
                    supplyName = Me._dh.Waste_Toner
                    supplyColor = Me._dh.Color_Na
                    supplyLevel = CInt(QueryValueInt(host, community, version, "1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.2.79.1") / QueryValueInt(host, community, version, "1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.2.87.1") * 100)
                    _detailLines.Add(_deviceName & vbTab & sector & vbTab & readTime & vbTab & supplyDescription & vbTab & CStr(blackToner) & vbTab & supplyPart & vbTab & supplyInfo & vbTab & supplySerial & vbTab & supplyName & vbTab & CStr(supplyLevel) & vbTab & supplyColor)
                    SaveSupplyLevel(_deviceName, sector, readTime, sourceName, supplyType, supplyDescription, supplyName, supplyColor, supplyPart, blackToner, supplyInfo, supplyLevel)
                Catch ex As Exception
                    '*-------------------------------------------------
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, "No Exist " & supplyPart & " - " & supplyColor)
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, "Error Get OID " & sourceName & " - " & supplyDescription)
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, ex.Message)
                End Try
                Try
                    ' The transfer belt cleaner and second bias transfer roll read both the
                    ' descriptor and the level from the same numeric branch used for the drum and
                    ' fuser levels.
                    parts = QueryValueText(host, community, version, "1.3.6.1.4.1.11.2.3.9.4.2.1.4.1.3.15.1").Replace("?", Chr(13)).Replace(","c, " "c).Split(";"c)
                    supplyPart = parts(0)
                    supplySerial = String.Empty
                    supplyInfo = String.Empty
                    'Valores
                    supplyName = CStr(Me._dh.Xerox_Transfer_Belt_Cleaner)
                    supplyColor = Me._dh.Color_Na
                    supplyLevel = CInt(QueryValueInt(host, community, version, "1.3.6.1.4.1.11.2.3.9.4.2.1.3.1.1.3.1") / QueryValueInt(host, community, version, "1.3.6.1.4.1.11.2.3.9.4.2.1.3.1.1.17.1") * 100)
                    _detailLines.Add(_deviceName & vbTab & sector & vbTab & readTime & vbTab & supplyDescription & vbTab & CStr(blackToner) & vbTab & supplyPart & vbTab & supplyInfo & vbTab & supplySerial & vbTab & supplyName & vbTab & CStr(supplyLevel) & vbTab & supplyColor)
                    SaveSupplyLevel(_deviceName, sector, readTime, sourceName, supplyType, supplyDescription, supplyName, supplyColor, supplyPart, blackToner, supplyInfo, supplyLevel)
                Catch ex As Exception
                    '*-------------------------------------------------
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, "No Exist " & supplyPart & " - " & supplyColor)
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, "Error Get OID " & sourceName & " - " & supplyDescription)
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, ex.Message)
                End Try
                Try
                    ' The percentage here is still numerator / denominator * 100, so a zero
                    ' denominator is rejected by CInt as in the other blocks.
                    parts = QueryValueText(host, community, version, "1.3.6.1.4.1.11.2.3.9.4.2.1.3.1.1.35.1").Replace("?", Chr(13)).Replace(","c, " "c).Split(";"c)
                    supplyPart = parts(0)
                    supplySerial = String.Empty
                    supplyInfo = String.Empty
                    'Valores
                    supplyName = CStr(Me._dh.Xerox_Second_Bias_Transfer_Roll)
                    supplyColor = Me._dh.Color_Na
                    supplyLevel = CInt(QueryValueInt(host, community, version, "1.3.6.1.4.1.11.2.3.9.4.2.1.3.1.1.37.1") / QueryValueInt(host, community, version, "1.3.6.1.4.1.11.2.3.9.4.2.1.3.1.1.36.1") * 100)
                    _detailLines.Add(_deviceName & vbTab & sector & vbTab & readTime & vbTab & supplyDescription & vbTab & CStr(blackToner) & vbTab & supplyPart & vbTab & supplyInfo & vbTab & supplySerial & vbTab & supplyName & vbTab & CStr(supplyLevel) & vbTab & supplyColor)
                    SaveSupplyLevel(_deviceName, sector, readTime, sourceName, supplyType, supplyDescription, supplyName, supplyColor, supplyPart, blackToner, supplyInfo, supplyLevel)
                Catch ex As Exception
                    '*-------------------------------------------------
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, "No Exist " & supplyPart & " - " & supplyColor)
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, "Error Get OID " & sourceName & " - " & supplyDescription)
                    _logger.TraceLog("Toner (" & sourceName & ")" & " - " & supplyDescription, ex.Message)
                End Try

            Catch
            End Try
            '-------------------------------------------------|
            '* End of SNMP Request Handling
            '-------------------------------------------------|
            Me.Alertas = GetDeviceAlerts(host, community, version)
            ' Alerts and events run outside any inner Try. A non-SNMP failure here leaves the
            ' method before the XML and inventory writes. The event call receives blackToner after
            ' any HPUNI adjustment.
            Me.Eventos = Me._deviceEvents.GetDeviceAlerts(host, community, version, printerName, Me._deviceName, Me._deviceSerial, blackToner)

            '*-------------------------------------------------
            Try
                ' Write failures here are logged and not rethrown, so the method still ends
                ' normally. Carriage returns and tabs are stripped from statusDetail and services
                ' before SaveInventoryReport, so they cannot break a tab- or line-based record. A Nothing
                ' statusDetail or services throws inside this Try and ends up in the error log.
                WriteXMLData(host, community, version, dataType, sourceName, printerName, readDate)
                '*-------------------------------------------------
                SaveInventoryReport(_deviceName, _deviceSerial, readDate, dataType, sourceName, printerName, emptyValue, printerStatus, String.Empty, statusDetail.Replace(Chr(13), String.Empty).Replace(vbTab, String.Empty), services.Replace(Chr(13), String.Empty).Replace(vbTab, String.Empty), host, pageCount, engineBootsOid, engineTimeOid)
            Catch ex As Exception
                ' The error entry is framed by two "Error:" markers with two timestamped lines
                ' between them, and then GravaLogError runs.
                _errorLog.Add("Error:")
                _errorLog.Add(Format(System.DateTime.Now, "yyyy-MM-dd HH:mm:ss") & " - Write_XML_FileNew_003 ")
                ' Only the exception message is recorded; the stack trace is not added to
                ' _errorLog.
                _errorLog.Add(Format(System.DateTime.Now, "yyyy-MM-dd HH:mm:ss") & " - Err.Description : " & ex.Message)
                _errorLog.Add("Error:")
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' Reached when the probe or any step not caught inside raises an SnmpException. Lines
            ' already added to _reportLines and _detailLines are not cleared by this method before
            ' the fallback runs.
            _logger.TraceLog("Init_Printers_HP_Universal", "Error Get Printer Data " & ex.Message)
            ' ProcessDeviceData2 receives the same host, community and version, with False as its
            ' last argument.
            ProcessDeviceData2(host, community, version, False)
        End Try

    End Sub

End Class
