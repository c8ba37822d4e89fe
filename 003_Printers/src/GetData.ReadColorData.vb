' Reads one printer over SNMP and turns its identity, page counters and supply levels into report
' lines, supply records, alerts and an inventory entry, with one reader each for color, monochrome
' and solid ink devices. The color reader sends a single Get carrying seventeen OIDs and picks
' values from the reply by position, while the other two ask for each value with its own
' QueryValueText or QueryValueInt call. Each reader follows the same order: clear _reportLines and
' _detailLines, read identity and counters, add counter lines to _reportLines, call
' PollPrinterStatus once per supply, collect alerts and events, then call WriteXMLData and
' SaveInventoryReport. The name and serial written into every line come from the shared fields
' _deviceName and _deviceSerial, not from the values read here.
Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Declaração de Variavéis"

#End Region

#Region "XeroxHrrs"

    ''' <summary>
    ''' Reads a color device with one SNMP Get. Values are taken from the reply by their position in
    ''' the request list, so adding, removing or reordering any VbList.Add call below shifts every
    ''' index read afterwards.
    ''' </summary>
    Private Sub ReadColorData(Address As String, Community As String, DeviceType As String, HrDev As Boolean)

        ' Only SnmpException is caught at this level. Other exceptions, such as a failed CInt on a
        ' counter, leave the method for the caller unless they come from the inner Try around the
        ' output calls.
        Try

            ' The first TraceLog argument is the same key later stored in Origin_Contador. The
            ' five stage messages use the same key sequence as the monochrome and solid ink
            ' readers, so traces line up across device families.
            _logger.TraceLog(ResourceStrings.GetString(82360884), ResourceStrings.GetString(82379739))

            '//////////////////////////////////////////////// Variáveis //////////////////////////////////////////////////////////////////////////////////////////////////////////////////

            Dim dtData As String
            Dim pdu As Pdu
            Dim SnmpMsg As Object
            Dim Origin As String
            Dim Origin_Contador As String
            Dim Contador_Total As Integer
            Dim Contador_PB As Integer
            Dim Date_Processed As String
            Dim dtCol As String
            Dim Device_Status As String

            '############################################### Define SNMP Version
            Dim agent As AgentParameters = New AgentParameters(New OctetString(Community))

            ' The solid ink reader uses this same DeviceKind key, while the monochrome reader uses
            ' a different one.
            Dim DeviceKind As String = ResourceStrings.GetString(82443000)
            Dim AppVersion As String = ResourceStrings.GetString(82437233)

            ' dtCol uses the same format key as the timestamps in the error blocks. Date_Processed
            ' uses a second format and is passed only to PollPrinterStatus.
            dtCol = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Date_Processed = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Clearing both buffers first keeps lines from a previous device read out of this one.
            _reportLines.Clear()
            _detailLines.Clear()

            ' DeviceType is upper-cased and trimmed, so case and surrounding spaces in the
            ' caller's value do not affect the match. When no case matches, agent.Version keeps
            ' the value AgentParameters gave it at construction. The packet created in each branch
            ' is replaced by the Request result later, so the lasting effect of this block is the
            ' version set on agent.
            Select Case DeviceType.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    agent.Version = SnmpVersion.Ver1
                    SnmpMsg = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agent.Version = SnmpVersion.Ver2
                    SnmpMsg = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agent.Version = SnmpVersion.Ver3
                    SnmpMsg = New SnmpV3Packet
            End Select

            '############################################### Get IP Address
            Dim ipaddr As IpAddress = New IpAddress(Address)

            ' Port 161 is the standard SNMP agent port. The last two arguments are the timeout in
            ' milliseconds and the retry count, so an unreachable device holds this call for a few
            ' seconds before the request gives up.
            Dim target_Gets As UdpTarget = New UdpTarget(ipaddr, 161, 2000, 1)
            ' Response varbinds come back in request order. Index 0 is the first Add below.
            pdu = New Pdu(PduType.Get)

            pdu.VbList.Add(ResourceStrings.GetString(82365051))
            ' This is index 1 in the reply, which is read back as dtData.
            pdu.VbList.Add(ResourceStrings.GetString(82392063))
            pdu.VbList.Add(ResourceStrings.GetString(82392030))
            ' Indexes 3 to 7 follow in order: model (this one), serial, description, info, and the
            ' status read at index 7.
            pdu.VbList.Add(ResourceStrings.GetString(82391976))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82397990))
            pdu.VbList.Add(ResourceStrings.GetString(82398015))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82401073))

            '###################### Contadores
            pdu.VbList.Add(ResourceStrings.GetString(82365557))
            ' The counter OIDs take indexes 9 through 16 in the reply. The one added just above is
            ' 9 (total), this one is 10 (color), then 11 (PB), 12 (cyan), 13 (magenta) and 14
            ' (yellow). The last two, 15 and 16, are summed into TotalContador_PB_COLOR.
            pdu.VbList.Add(ResourceStrings.GetString(82365784))
            pdu.VbList.Add(ResourceStrings.GetString(82365748))
            pdu.VbList.Add(ResourceStrings.GetString(82366053))
            pdu.VbList.Add(ResourceStrings.GetString(82366001))
            pdu.VbList.Add(ResourceStrings.GetString(82366089))
            pdu.VbList.Add(ResourceStrings.GetString(82369499))
            pdu.VbList.Add(ResourceStrings.GetString(82369449))

            Try
                ' Request blocks until a reply arrives or the retries run out. The Finally closes
                ' the UDP target in both cases, including when Request throws.
                SnmpMsg = target_Gets.Request(pdu, agent)
            Finally
                target_Gets.Close()
            End Try

            _logger.TraceLog(ResourceStrings.GetString(82360884), ResourceStrings.GetString(82379712))

            Origin = ResourceStrings.GetString(82364652)
            Origin_Contador = ResourceStrings.GetString(82360884)

            ' SnmpMsg is declared Object, so Pdu and VbList are resolved by late binding at run
            ' time.
            dtData = SnmpMsg.Pdu.VbList(1).Value.ToString()
            Dim DevModel As String = SnmpMsg.Pdu.VbList(3).Value.ToString()
            Dim DevSerialNum As String = SnmpMsg.Pdu.VbList(4).Value.ToString()
            ' The raw value has the 82412121 text removed before HexToString decodes it. The
            ' decoded text then has two more strings removed. One of them, 82438990, is the
            ' separator used to build the report lines below, so the description and info cannot
            ' add stray separators.
            Dim DevDescription As String = HexToString(SnmpMsg.Pdu.VbList(5).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty)).Replace(ResourceStrings.GetString(82438990), String.Empty).Replace(ResourceStrings.GetString(82414314), String.Empty)
            Dim DevInfo As String = HexToString(SnmpMsg.Pdu.VbList(6).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty)).Replace(ResourceStrings.GetString(82438990), String.Empty).Replace(ResourceStrings.GetString(82414314), String.Empty)

            _logger.TraceLog(ResourceStrings.GetString(82360884), ResourceStrings.GetString(82379703))

            '##################Contadores
            Contador_Total = CInt(SnmpMsg.Pdu.VbList(9).Value.ToString())
            ' CInt throws on a value that is not numeric or lies outside the Integer range. That
            ' exception is not an SnmpException, so neither handler in this method logs it.
            Dim Contador_Color As Integer = CInt(SnmpMsg.Pdu.VbList(10).Value.ToString())
            Contador_PB = CInt(SnmpMsg.Pdu.VbList(11).Value.ToString())
            Dim Contador_Ciano As Integer = CInt(SnmpMsg.Pdu.VbList(12).Value.ToString())
            Dim Contador_Magenta As Integer = CInt(SnmpMsg.Pdu.VbList(13).Value.ToString())
            Dim Contador_Yellow As Integer = CInt(SnmpMsg.Pdu.VbList(14).Value.ToString())

            '################# Contador PB + Color
            Dim TotalContador_PB_COLOR As Integer = CInt(SnmpMsg.Pdu.VbList(15).Value.ToString()) + CInt(SnmpMsg.Pdu.VbList(16).Value.ToString())

            _logger.TraceLog(ResourceStrings.GetString(82360884), ResourceStrings.GetString(82379679))

            Device_Status = SnmpMsg.Pdu.VbList(7).Value.ToString()

            Select Case Device_Status
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            ' Each line is name, serial, collection time and device date joined by the separator
            ' key, followed by a label key for the counter and then its value. With a total of
            ' 48210, the first line ends with the total label and then 48210.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dtCol + ResourceStrings.GetString(82438990) + dtData + ResourceStrings.GetString(82436922) + CStr(Contador_Total))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dtCol + ResourceStrings.GetString(82438990) + dtData + ResourceStrings.GetString(82443894) + CStr(Contador_Color))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dtCol + ResourceStrings.GetString(82438990) + dtData + ResourceStrings.GetString(82443870) + CStr(Contador_PB))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dtCol + ResourceStrings.GetString(82438990) + dtData + ResourceStrings.GetString(82380222) + CStr(Contador_Ciano))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dtCol + ResourceStrings.GetString(82438990) + dtData + ResourceStrings.GetString(82380196) + CStr(Contador_Magenta))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dtCol + ResourceStrings.GetString(82438990) + dtData + ResourceStrings.GetString(82380239) + CStr(Contador_Yellow))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dtCol + ResourceStrings.GetString(82438990) + dtData + ResourceStrings.GetString(82437485) + CStr(TotalContador_PB_COLOR))

            ' Each PollPrinterStatus call passes the same context plus three resource keys and a
            ' supply kind and color from _dh. The context is address, community, version,
            ' processing date, the total and PB counters, both origins, the serial and the device
            ' date. The calls run in this order: five toners (yellow, magenta, cyan, black, second
            ' black), four drums, the fuser and the waste toner collector.
            _logger.TraceLog(ResourceStrings.GetString(82360884), ResourceStrings.GetString(82379655))

            '############## Toner
            PollPrinterStatus(Address, Community, DeviceType, Date_Processed, Contador_Total, Contador_PB, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Yellow, Origin_Contador, Origin, _deviceSerial, dtData)
            PollPrinterStatus(Address, Community, DeviceType, Date_Processed, Contador_Total, Contador_PB, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, Origin_Contador, Origin, _deviceSerial, dtData)
            PollPrinterStatus(Address, Community, DeviceType, Date_Processed, Contador_Total, Contador_PB, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Cyan, Origin_Contador, Origin, _deviceSerial, dtData)
            PollPrinterStatus(Address, Community, DeviceType, Date_Processed, Contador_Total, Contador_PB, ResourceStrings.GetString(82369959), ResourceStrings.GetString(82369912), ResourceStrings.GetString(82369885), _dh.Toner, _dh.Color_Black, Origin_Contador, Origin, _deviceSerial, dtData)
            PollPrinterStatus(Address, Community, DeviceType, Date_Processed, Contador_Total, Contador_PB, ResourceStrings.GetString(82369854), ResourceStrings.GetString(82369811), ResourceStrings.GetString(82370292), _dh.Toner, _dh.Color_Black_K2, Origin_Contador, Origin, _deviceSerial, dtData)

            '##################### Reveladores (OPC)
            PollPrinterStatus(Address, Community, DeviceType, Date_Processed, Contador_Total, Contador_PB, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, Origin_Contador, Origin, _deviceSerial, dtData)
            PollPrinterStatus(Address, Community, DeviceType, Date_Processed, Contador_Total, Contador_PB, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Yellow, Origin_Contador, Origin, _deviceSerial, dtData)
            PollPrinterStatus(Address, Community, DeviceType, Date_Processed, Contador_Total, Contador_PB, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, Origin_Contador, Origin, _deviceSerial, dtData)
            PollPrinterStatus(Address, Community, DeviceType, Date_Processed, Contador_Total, Contador_PB, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Cyan, Origin_Contador, Origin, _deviceSerial, dtData)

            '##################### Fusor
            PollPrinterStatus(Address, Community, DeviceType, Date_Processed, Contador_Total, Contador_PB, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), _dh.Fuser, _dh.Color_Na, Origin_Contador, Origin, _deviceSerial, dtData)

            '#################### Coletor de toner
            PollPrinterStatus(Address, Community, DeviceType, Date_Processed, Contador_Total, Contador_PB, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, Origin_Contador, Origin, _deviceSerial, dtData)

            ' Two alert sources are stored. GetDeviceAlerts in this class gets only address,
            ' community and version. _deviceEvents also receives the device date, name, serial and
            ' total counter.
            Alertas = GetDeviceAlerts(Address, Community, DeviceType)
            Eventos = _deviceEvents.GetDeviceAlerts(Address, Community, DeviceType, dtData, _deviceName, _deviceSerial, Contador_Total)

            ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped and the
            ' failure goes to _errorLog instead of the SNMP handler.
            Try

                ' The location and the field after the serial go to SaveInventoryReport empty
                ' here. Description, info and model are passed without the comma-to-# replacement
                ' that the other two readers apply.
                WriteXMLData(Address, Community, DeviceType, Origin, Origin_Contador, dtData, dtCol)

                '################################## Grava Status / Contador / Toners
                SaveInventoryReport(_deviceName, _deviceSerial, dtCol, Origin, Origin_Contador, dtData, String.Empty, DevSerialNum, String.Empty, DevDescription, DevInfo, Address, DevModel, DeviceKind, AppVersion)

            Catch ex As Exception

                ' The block is framed by the same border line before and after. Entries build up
                ' in _errorLog, and GravaLogError is called once the block is complete.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

        Catch exs As SnmpException

            ' Unlike the output-failure block, this SNMP block records the device address, so an
            ' unreachable device can be identified in the log.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82365114))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + Address)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + exs.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try
    End Sub


    ''' <summary>
    ''' Reads a monochrome device with one query per value, so each value is its own
    ''' round trip and no index mapping applies. The total and the two summed counter OIDs use the
    ''' same resource keys as ReadColorData.
    ''' </summary>
    Private Sub ReadMonochromeData(Address As String, Community As String, DeviceType As String, HrDev As Boolean)
        ' The SnmpException handler here only writes a trace. It adds nothing to _errorLog and
        ' does not call GravaLogError, unlike the color reader.
        Try

            _logger.TraceLog(ResourceStrings.GetString(82361579), ResourceStrings.GetString(82379739))

            ' The monochrome and solid ink readers set DeviceHomolog to the same key. The color
            ' reader does not set it.
            DeviceHomolog = ResourceStrings.GetString(82437252)

            ' Clearing both buffers first keeps lines from a previous device out of this read.
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82361579), ResourceStrings.GetString(82379712))

            Dim dtData As String
            Dim dtCol As String
            Dim Contador_Total As Integer
            Dim Device_Status As String
            Dim Origin As String = ResourceStrings.GetString(82364652)
            Dim Origin_Contador As String = ResourceStrings.GetString(82361579)

            ' Each query carries the same address, community and version. The order of the calls
            ' is the order in which the device is asked, and each value may reflect a slightly
            ' different moment on the device.
            dtData = QueryValueText(Address, Community, DeviceType, ResourceStrings.GetString(82390088))

            Dim Date_Processed As String
            Dim DevModel As String = QueryValueText(Address, Community, DeviceType, ResourceStrings.GetString(82439233))
            Dim DevSerialNum As String = QueryValueText(Address, Community, DeviceType, ResourceStrings.GetString(82442456))
            ' Only the 82412121 resource is stripped before decoding here. Commas are handled
            ' later, when the values are passed to SaveInventoryReport.
            Dim DevDescription As String = HexToString(QueryValueText(Address, Community, DeviceType, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim DevInfo As String = HexToString(QueryValueText(Address, Community, DeviceType, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Commas become semicolons before the split, so both act as field breaks. For example,
            ' "A;B,C" splits into A, B and C, and B is kept.
            Dim LocationParts As String() = QueryValueText(Address, Community, DeviceType, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            ' Only the second field is kept. A location without a comma or semicolon yields a
            ' one-element array, and DevLocation is then empty.
            Dim DevLocation As String = If(LocationParts.Length > 1, LocationParts(1), String.Empty)

            ' Both timestamps are taken after the identity queries, so they mark the time those
            ' replies were in, not the start of the method.
            dtCol = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Date_Processed = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' The DeviceKind key differs from the one used by the color and solid ink readers.
            Dim DeviceKind As String = ResourceStrings.GetString(82439336)
            Dim AppVersion As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82361579), ResourceStrings.GetString(82379703))

            '##################Contadores
            Contador_Total = QueryValueInt(Address, Community, DeviceType, ResourceStrings.GetString(82365557))
            Dim Contador_Print As Integer = QueryValueInt(Address, Community, DeviceType, ResourceStrings.GetString(82366386))
            Dim Contador_Copy As Integer = QueryValueInt(Address, Community, DeviceType, ResourceStrings.GetString(82365965))
            ' The two counters summed here use the same keys as indexes 15 and 16 of the color
            ' reader. For example, 52000 and 800 give 52800.
            Dim TotalContador As Integer = QueryValueInt(Address, Community, DeviceType, ResourceStrings.GetString(82369499)) + QueryValueInt(Address, Community, DeviceType, ResourceStrings.GetString(82369449))

            _logger.TraceLog(ResourceStrings.GetString(82361579), ResourceStrings.GetString(82379679))

            Device_Status = QueryValueText(Address, Community, DeviceType, ResourceStrings.GetString(82442432))

            Select Case Device_Status
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            ' The monochrome report has four lines: total, print, copy and the summed counter. It
            ' has no color or PB lines.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dtCol + ResourceStrings.GetString(82438990) + dtData + ResourceStrings.GetString(82436922) + CStr(Contador_Total))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dtCol + ResourceStrings.GetString(82438990) + dtData + ResourceStrings.GetString(82437526) + CStr(Contador_Print))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dtCol + ResourceStrings.GetString(82438990) + dtData + ResourceStrings.GetString(82437538) + CStr(Contador_Copy))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dtCol + ResourceStrings.GetString(82438990) + dtData + ResourceStrings.GetString(82437485) + CStr(TotalContador))

            ' No PB counter is read here, so Contador_Total fills both counter arguments of
            ' PollPrinterStatus. A total of 52000 is passed twice. One toner and one drum are
            ' polled, both black.
            _logger.TraceLog(ResourceStrings.GetString(82361579), ResourceStrings.GetString(82379655))

            '############## Toner
            PollPrinterStatus(Address, Community, DeviceType, Date_Processed, Contador_Total, Contador_Total, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, Origin_Contador, Origin, _deviceSerial, dtData)

            '##################### Reveladores (OPC)
            PollPrinterStatus(Address, Community, DeviceType, Date_Processed, Contador_Total, Contador_Total, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, Origin_Contador, Origin, _deviceSerial, dtData)

            ' This is the same pair of alert sources as in the color reader.
            Alertas = GetDeviceAlerts(Address, Community, DeviceType)
            Eventos = _deviceEvents.GetDeviceAlerts(Address, Community, DeviceType, dtData, _deviceName, _deviceSerial, Contador_Total)

            Try

                WriteXMLData(Address, Community, DeviceType, Origin, Origin_Contador, dtData, dtCol)
                ' DevLocation needs no '#' replacement, because commas were turned into split
                ' points and no field can hold one.
                SaveInventoryReport(_deviceName, _deviceSerial, dtCol, Origin, Origin_Contador, dtData, DevLocation, DevSerialNum, String.Empty, DevDescription.Replace(","c, "#"c), DevInfo.Replace(","c, "#"c), Address, DevModel.Replace(","c, "#"c), DeviceKind, AppVersion)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

        Catch exs As SnmpException

            ' The trace adds the exception message to the failure key. A device that stops
            ' answering partway leaves whatever _reportLines already holds.
            _logger.TraceLog(ResourceStrings.GetString(82361579), ResourceStrings.GetString(82379631) + exs.Message)

        End Try

    End Sub


    ''' <summary>
    ''' Reads a solid ink device with per-value queries like the monochrome reader. It records color
    ''' and PB counters like the color reader, plus copy, print and sheet counts, and polls
    ''' Solid_Ink supplies instead of toners.
    ''' </summary>
    Private Sub ReadSolidInkData(Address As String, Community As String, DeviceType As String, HrDev As Boolean)

        ' There is no inner Try around the output calls here. A non-SNMP exception from
        ' WriteXMLData or SaveInventoryReport goes to the caller, and an SnmpException is only
        ' traced.
        Try

            _logger.TraceLog(ResourceStrings.GetString(82361558), ResourceStrings.GetString(82379739))

            ' This is the same DeviceHomolog key as the monochrome reader.
            DeviceHomolog = ResourceStrings.GetString(82437252)

            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82361558), ResourceStrings.GetString(82379712))

            Dim dtData As String
            Dim Origin As String = ResourceStrings.GetString(82364652)
            ' Origin_Contador matches the trace category key used throughout this method.
            Dim Origin_Contador As String = ResourceStrings.GetString(82361558)

            dtData = QueryValueText(Address, Community, DeviceType, ResourceStrings.GetString(82390088))

            Dim dtCol As String
            Dim Contador_Total As Integer
            Dim Contador_PB As Integer
            Dim Date_Processed As String
            Dim Device_Status As String
            Dim DevModel As String = QueryValueText(Address, Community, DeviceType, ResourceStrings.GetString(82439233))
            Dim DevSerialNum As String = QueryValueText(Address, Community, DeviceType, ResourceStrings.GetString(82442456))
            Dim DevDescription As String = HexToString(QueryValueText(Address, Community, DeviceType, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim DevInfo As String = HexToString(QueryValueText(Address, Community, DeviceType, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' The location follows the same split rule as the monochrome reader: commas and
            ' semicolons break fields, and only the second field is kept.
            Dim LocationParts As String() = QueryValueText(Address, Community, DeviceType, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(";"c)
            Dim DevLocation As String = If(LocationParts.Length > 1, LocationParts(1), String.Empty)

            dtCol = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Date_Processed = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' The DeviceKind key matches the color reader.
            Dim DeviceKind As String = ResourceStrings.GetString(82443000)
            Dim AppVersion As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82361558), ResourceStrings.GetString(82379703))

            '##################Contadores
            Contador_Total = QueryValueInt(Address, Community, DeviceType, ResourceStrings.GetString(82365557))
            Dim Contador_Color As Integer = QueryValueInt(Address, Community, DeviceType, ResourceStrings.GetString(82365784))
            Contador_PB = QueryValueInt(Address, Community, DeviceType, ResourceStrings.GetString(82365748))
            ' The copy and print counters use different keys from the monochrome reader, and their
            ' report labels below differ as well.
            Dim Contador_Copy As Integer = QueryValueInt(Address, Community, DeviceType, ResourceStrings.GetString(82363507))
            Dim Contador_Print As Integer = QueryValueInt(Address, Community, DeviceType, ResourceStrings.GetString(82363895))
            Dim Contador_Sheets As Integer = QueryValueInt(Address, Community, DeviceType, ResourceStrings.GetString(82369724))

            _logger.TraceLog(ResourceStrings.GetString(82361558), ResourceStrings.GetString(82379679))

            Device_Status = QueryValueText(Address, Community, DeviceType, ResourceStrings.GetString(82442432))

            Select Case Device_Status
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select

            ' Six lines are written: total, color, PB, copy, print and sheets. There is no summed
            ' counter line here.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dtCol + ResourceStrings.GetString(82438990) + dtData + ResourceStrings.GetString(82436922) + CStr(Contador_Total))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dtCol + ResourceStrings.GetString(82438990) + dtData + ResourceStrings.GetString(82443894) + CStr(Contador_Color))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dtCol + ResourceStrings.GetString(82438990) + dtData + ResourceStrings.GetString(82443870) + CStr(Contador_PB))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dtCol + ResourceStrings.GetString(82438990) + dtData + ResourceStrings.GetString(82363843) + CStr(Contador_Copy))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dtCol + ResourceStrings.GetString(82438990) + dtData + ResourceStrings.GetString(82363823) + CStr(Contador_Print))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dtCol + ResourceStrings.GetString(82438990) + dtData + ResourceStrings.GetString(82363787) + CStr(Contador_Sheets))

            ' Contador_PB is passed in the second counter slot, as in the color reader. Four
            ' Solid_Ink calls run first in the order black, cyan, magenta, yellow, followed by the
            ' waste collector and the cleaning unit.
            _logger.TraceLog(ResourceStrings.GetString(82361558), ResourceStrings.GetString(82379655))

            '############## Solid Ink
            PollPrinterStatus(Address, Community, DeviceType, Date_Processed, Contador_Total, Contador_PB, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Solid_Ink, _dh.Color_Black, Origin_Contador, Origin, _deviceSerial, dtData)
            PollPrinterStatus(Address, Community, DeviceType, Date_Processed, Contador_Total, Contador_PB, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Solid_Ink, _dh.Color_Cyan, Origin_Contador, Origin, _deviceSerial, dtData)
            PollPrinterStatus(Address, Community, DeviceType, Date_Processed, Contador_Total, Contador_PB, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Solid_Ink, _dh.Color_Magenta, Origin_Contador, Origin, _deviceSerial, dtData)
            PollPrinterStatus(Address, Community, DeviceType, Date_Processed, Contador_Total, Contador_PB, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Solid_Ink, _dh.Color_Yellow, Origin_Contador, Origin, _deviceSerial, dtData)

            '#################### Coletor
            PollPrinterStatus(Address, Community, DeviceType, Date_Processed, Contador_Total, Contador_PB, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), CStr(_dh.Xerox_Waste_Tray), _dh.Color_Na, Origin_Contador, Origin, _deviceSerial, dtData)

            '#################### Unidade de limpeza
            PollPrinterStatus(Address, Community, DeviceType, Date_Processed, Contador_Total, Contador_PB, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Cleaner_Unit, _dh.Color_Na, Origin_Contador, Origin, _deviceSerial, dtData)

            ' This is the same pair of alert sources as in the other readers, with the total
            ' counter passed to _deviceEvents.
            Alertas = GetDeviceAlerts(Address, Community, DeviceType)
            Eventos = _deviceEvents.GetDeviceAlerts(Address, Community, DeviceType, dtData, _deviceName, _deviceSerial, Contador_Total)

            ' WriteXMLData runs before SaveInventoryReport. If it throws, the inventory call is
            ' skipped.
            WriteXMLData(Address, Community, DeviceType, Origin, Origin_Contador, dtData, dtCol)
            SaveInventoryReport(_deviceName, _deviceSerial, dtCol, Origin, Origin_Contador, dtData, DevLocation, DevSerialNum, String.Empty, DevDescription.Replace(","c, "#"c), DevInfo.Replace(","c, "#"c), Address, DevModel.Replace(","c, "#"c), DeviceKind, AppVersion)

        Catch exs As SnmpException

            ' As in the monochrome reader, an SNMP failure is only traced with its message and is
            ' not written to _errorLog.
            _logger.TraceLog(ResourceStrings.GetString(82361558), ResourceStrings.GetString(82379631) + exs.Message)

        End Try
    End Sub


#End Region


End Class
