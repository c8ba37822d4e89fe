' Polls one printer over SNMP and turns the answers into report, detail and inventory records.
' QueryPrinter11 sends a single Get for fifteen OIDs and reads values from the response by
' position. It fills the shared _reportLines and _detailLines lists, stores toner data through
' SaveSupplyLevel, then gathers alerts and events and writes XML and inventory output.
' QueryTonerLevels does the same for one supply from three OIDs the caller gives, and it appends
' to _detailLines without clearing it. Both methods catch SnmpException at the outer level and log
' it, while other exceptions raised outside their inner Try blocks reach the caller.
Imports System.Text
Imports System.ServiceProcess
Imports System.Management
Imports System.Resources
Imports SnmpSharpNet
Imports TorneRo.Resources.Library
Imports System.Xml.XPath
Imports Microsoft.Win32


Partial Public Class GetData

#Region "Variable Declarations"

#End Region


#Region "Functions and Subs"

    ''' <summary>
    ''' Steps run in this order: request, identity and report line, toner detail and
    ''' SaveSupplyLevel, alerts and events, then XML and inventory. The toner block has its own Try,
    ''' so a toner failure still lets alerts, events and output run.
    ''' </summary>
    Private Sub QueryPrinter11(ByVal ip As String, ByVal pcommunity As String, ByVal snmpversion As String, ByVal collectinventory As Boolean)
        Try
            Dim TNPacket As Pdu
            Dim TNResponse As Object
            Dim zPrintId, zPrtStatusStr, dDtHr As String
            Dim zSerial As Integer
            Dim zPrintStatus As String
            Dim AgentParam As AgentParameters
            Dim zTonerPercent As Integer
            Dim zPrintName, zDevInfo1, zTonerLevel, zTonerStr, zTonerCapacity As String
            Dim strs() As String
            Dim zMaxTonerLevel As Integer
            Dim OctetCommunity As New OctetString(pcommunity)
            AgentParam = New AgentParameters(OctetCommunity)
            ' These two values do not come from the response; they pass unchanged to
            ' SaveInventoryReport at the end.
            Dim zDefaultLevel As String = ResourceStrings.GetString(82439336)
            Dim zDefaultCapacity As String = ResourceStrings.GetString(82439333)
            ' dDtHr stamps the report, detail and inventory records, and xXDate, in a second
            ' format, goes only to SaveSupplyLevel. Both are taken once, so every record from this
            ' call carries the same time.
            dDtHr = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim xXDate As String = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' Both shared lists are emptied first, so after this call they hold only this
            ' printer's lines until QueryTonerLevels appends more.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Upper-casing and trimming let input with lower-case letters or surrounding spaces
            ' match. If no case matches, no version is set here and the request goes out with
            ' whatever version AgentParam already carries.
            Select Case snmpversion.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    AgentParam.Version = SnmpSharpNet.SnmpVersion.Ver1
                    TNResponse = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    AgentParam.Version = SnmpSharpNet.SnmpVersion.Ver2
                    TNResponse = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    AgentParam.Version = SnmpSharpNet.SnmpVersion.Ver3
                    TNResponse = New SnmpV3Packet
            End Select

            Dim saddress As New IpAddress(ip)
            ' Port 161, a 2000 ms timeout and one retry. Using disposes the target as soon as the
            ' response is back, so all parsing below works only on TNResponse.
            Using Target As New UdpTarget(saddress, 161, 2000, 1)
            TNPacket = New Pdu(PduType.Get)

            ' Fifteen OIDs go out in one Get, so one round trip serves the whole method. The
            ' parsing below reads response positions between 0 and 14.
            TNPacket.VbList.Add(ResourceStrings.GetString(82401073))
            TNPacket.VbList.Add(ResourceStrings.GetString(82392063))
            TNPacket.VbList.Add(ResourceStrings.GetString(82391976))
            TNPacket.VbList.Add(ResourceStrings.GetString(82439209))
            TNPacket.VbList.Add(ResourceStrings.GetString(82436139))
            TNPacket.VbList.Add(ResourceStrings.GetString(82439184))
            TNPacket.VbList.Add(ResourceStrings.GetString(82439468))
            TNPacket.VbList.Add(ResourceStrings.GetString(82439425))
            TNPacket.VbList.Add(ResourceStrings.GetString(82439906))
            TNPacket.VbList.Add(ResourceStrings.GetString(82439879))
            TNPacket.VbList.Add(ResourceStrings.GetString(82439832))
            TNPacket.VbList.Add(ResourceStrings.GetString(82439805))
            TNPacket.VbList.Add(ResourceStrings.GetString(82403079))
            TNPacket.VbList.Add(ResourceStrings.GetString(82399398))
            TNPacket.VbList.Add(ResourceStrings.GetString(82399447))
            TNResponse = Target.Request(TNPacket, AgentParam)
            End Using

            zPrintName = ResourceStrings.GetString(82402837)
            ' Each value is read through three late-bound CallByName steps whose member names come
            ' from the resource table: a property of the response, an indexed member at the given
            ' position, then a property of that entry as text. Position 0 is split on ';'. Text
            ' without a ';' leaves strs with one element, so strs(1) throws
            ' IndexOutOfRangeException, which this method does not catch.
            strs = CallByName(CallByName(CallByName(TNResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString.Split(";"c)
            zDevInfo1 = strs(0)
            Dim zDevInfo2 As String = strs(1)
            Dim zDevInfo3 As String = CallByName(CallByName(CallByName(TNResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim zErrorState As String = CallByName(CallByName(CallByName(TNResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            zPrintId = CallByName(CallByName(CallByName(TNResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' CInt rounds numeric text and throws InvalidCastException on anything else. This line
            ' is outside the inner Try, so such a value stops the method and the exception reaches
            ' the caller.
            zSerial = CInt(CallByName(CallByName(CallByName(TNResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            zPrtStatusStr = String.Empty

            zPrintStatus = CallByName(CallByName(CallByName(TNResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' A status that matches none of the five cases leaves zPrtStatusStr empty from the
            ' line above, and that empty text goes to SaveInventoryReport.
            Select Case zPrintStatus
                Case ResourceStrings.GetString(82437027)
                    zPrtStatusStr = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    zPrtStatusStr = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    zPrtStatusStr = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    zPrtStatusStr = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    zPrtStatusStr = ResourceStrings.GetString(82436943)
            End Select
            ' One report line per call: device name, device serial, timestamp and print id joined
            ' by one separator, with zSerial appended after a different resource string.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dDtHr & ResourceStrings.GetString(82438990) & zPrintId & ResourceStrings.GetString(82436922) & zSerial)

            ' Reset before the Try so the catch can still print these fields; a failure leaves
            ' whatever had been assigned before it.
            zTonerLevel = String.Empty
            zTonerStr = String.Empty
            zTonerPercent = 0
            zTonerCapacity = String.Empty
            zMaxTonerLevel = 0

            Try
                zTonerStr = CallByName(CallByName(CallByName(TNResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim
                zTonerLevel = CallByName(CallByName(CallByName(TNResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString
                zTonerCapacity = CallByName(CallByName(CallByName(TNResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim
                zMaxTonerLevel = CInt(CallByName(CallByName(CallByName(TNResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                ' Position 8 is divided by position 7, times 100, then rounded by CInt with
                ' banker's rounding. So 750 and 3000 give 25, while 45 and 200 give 22.5, which
                ' rounds to 22. A zero at position 7 gives an infinite or NaN quotient, CInt
                ' throws OverflowException and the catch below records it.
                zTonerPercent = CInt((CInt(CallByName(CallByName(CallByName(TNResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(TNResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString)) * 100)
                ' Eleven fields: name, serial, timestamp, print id, zSerial, level, toner text,
                ' capacity, _dh.Toner, percent and _dh.Color_Black. QueryTonerLevels also writes
                ' eleven fields.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dDtHr & ResourceStrings.GetString(82438990) & zPrintId & ResourceStrings.GetString(82438990) & zSerial & ResourceStrings.GetString(82438990) & zTonerLevel & ResourceStrings.GetString(82438990) & zTonerStr & ResourceStrings.GetString(82438990) & zTonerCapacity & ResourceStrings.GetString(82438990) & _dh.Toner & ResourceStrings.GetString(82438990) & zTonerPercent & ResourceStrings.GetString(82438990) & _dh.Color_Black)

                ' Reached only if every read and the percent above succeeded, since any throw
                ' jumps straight to the catch.
                SaveSupplyLevel(_deviceName, _deviceSerial, xXDate, zDevInfo1, zPrintName, zPrintId, _dh.Toner, _dh.Color_Black, zTonerLevel, zSerial, zMaxTonerLevel, zTonerStr, zTonerPercent)

            Catch ex As Exception
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dDtHr & ResourceStrings.GetString(82438990) & zPrintId & ResourceStrings.GetString(82438990) & zSerial & ResourceStrings.GetString(82401048) & ex.Message & ResourceStrings.GetString(82438990) & zTonerCapacity & ResourceStrings.GetString(82438990) & _dh.Toner & ResourceStrings.GetString(82438990) & zTonerPercent & ResourceStrings.GetString(82438990) & _dh.Color_Black)
                ' Two error entries are keyed by the print id: a fixed message, then the exception
                ' text.
                _logger.SPL_Error(zPrintId, ResourceStrings.GetString(82401029))
                _logger.SPL_Error(zPrintId, ex.Message)
            End Try

            ' Both run whether or not the toner block failed. They are handed the address,
            ' community and version rather than TNResponse, and the events call also gets the ids
            ' and serial read above.
            Alertas = GetDeviceAlerts(ip, pcommunity, snmpversion)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, pcommunity, snmpversion, zPrintId, _deviceName, _deviceSerial, zSerial)

            Try
                ' WriteXMLData goes first; if it throws, SaveInventoryReport is skipped and only
                ' the error block runs. The two empty strings hold positions in the inventory
                ' record for fields this method does not fill.
                WriteXMLData(ip, pcommunity, snmpversion, zPrintName, zDevInfo1, zPrintId, dDtHr)
                SaveInventoryReport(_deviceName, _deviceSerial, dDtHr, zPrintName, zDevInfo1, zPrintId, zDevInfo2, zDevInfo3, zPrtStatusStr, String.Empty, String.Empty, ip, zErrorState, zDefaultLevel, zDefaultCapacity)
            Catch ex As Exception
                ' Error entries are framed by a separator line before and after. Each middle line
                ' carries the current time in the dDtHr format, and GravaLogError is called once
                ' the block is complete.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' Same framing as the block above, with a different message. An SnmpException from the
            ' request or from the alert calls lands here, and every step after the failing one is
            ' skipped.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405532))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Reads one supply with a Get for description, maximum and level. It turns the level into a
    ''' percentage and records a detail line plus SaveSupplyLevel. The print id is chosen by colour:
    ''' black, the alternate black and Color_Na use monoprintid, and everything else uses
    ''' coloprintid.
    ''' </summary>
    Private Sub QueryTonerLevels(ByVal ip As String, ByVal pcommunity As String, ByVal snmpversion As String, ByVal pDateTime As String, ByVal monoprintid As Integer, ByVal coloprintid As Integer, ByVal oidDesc As String, ByVal oidMax As String, ByVal oidLevel As String, ByVal pSupplyDesc As String, ByVal pColorDesc As String, ByVal pBrand As String, ByVal pModel As String, ByVal pLocation As String, ByVal pDeviceName As String)

        Try
            Dim TNResponse As Object
            Dim zTonerPercent As Integer
            Dim AgentParam As AgentParameters
            Dim TNPacket As Pdu
            Dim zTonerStr As String
            Dim zPrintId As Integer
            Dim zSupplyDesc, zDateTime, zCapacity, zColorDesc As String
            Dim OctetCommunity As New OctetString(pcommunity)
            AgentParam = New AgentParameters(OctetCommunity)
            zDateTime = pDateTime

            Select Case snmpversion.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    AgentParam.Version = SnmpSharpNet.SnmpVersion.Ver1
                    TNResponse = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    AgentParam.Version = SnmpSharpNet.SnmpVersion.Ver2
                    TNResponse = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    AgentParam.Version = SnmpSharpNet.SnmpVersion.Ver3
                    TNResponse = New SnmpV3Packet
            End Select

            Dim saddress As New IpAddress(ip)
            ' Same port, timeout and retry as QueryPrinter11. The three OIDs go out in the order
            ' description, maximum, level, which the reads below take from positions 0, 1 and 2.
            Using Target As New UdpTarget(saddress, 161, 2000, 1)
            TNPacket = New Pdu(PduType.Get)
            TNPacket.VbList.Add(oidDesc)
            TNPacket.VbList.Add(oidMax)
            TNPacket.VbList.Add(oidLevel)
            TNResponse = Target.Request(TNPacket, AgentParam)
            End Using

            If pColorDesc.Equals(_dh.Color_Black) Or pColorDesc.Equals(_dh.Color_Black_K2) Or pColorDesc.Equals(_dh.Color_Na) Then
                zPrintId = monoprintid
            Else
                zPrintId = coloprintid
            End If

            ' Cleared before the Try so the catch can log it even when the first read fails.
            zTonerStr = String.Empty

            Try
                zTonerStr = CallByName(CallByName(CallByName(TNResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
                ' zLevelStr and zCapacity stay empty. They are written as empty fields so the
                ' detail line and SaveSupplyLevel keep their positions.
                Dim zLevelStr As String = String.Empty
                zCapacity = String.Empty
                zSupplyDesc = pSupplyDesc
                zColorDesc = pColorDesc

                ' A level above zero becomes level divided by maximum times 100, so 30 of 120
                ' gives 25. A level of zero or below is kept as the raw number, so -3 stays -3. A
                ' zero maximum with a positive level makes CInt throw OverflowException, which the
                ' catch below logs.
                If CInt(CallByName(CallByName(CallByName(TNResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString) > 0 Then
                    zTonerPercent = CInt((CInt(CallByName(CallByName(CallByName(TNResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(TNResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString)) * 100)
                Else
                    zTonerPercent = CInt(CallByName(CallByName(CallByName(TNResponse, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                End If

                ' For the brand matching this resource string the percent is inverted, so 30
                ' becomes 70 and -3 becomes 103. A supply description equal to the second resource
                ' string is left as read.
                If pBrand.Equals(ResourceStrings.GetString(82424131)) And zSupplyDesc <> ResourceStrings.GetString(82397875) Then
                    zTonerPercent = 100 - zTonerPercent
                End If

                ' Eleven fields like QueryPrinter11's detail line, but in a different layout:
                ' pLocation is second, pDeviceName fourth and zPrintId fifth.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & pLocation & ResourceStrings.GetString(82438990) & zDateTime & ResourceStrings.GetString(82438990) & pDeviceName & ResourceStrings.GetString(82438990) & zPrintId & ResourceStrings.GetString(82438990) & zTonerStr & ResourceStrings.GetString(82438990) & zCapacity & ResourceStrings.GetString(82438990) & zLevelStr & ResourceStrings.GetString(82438990) & zSupplyDesc & ResourceStrings.GetString(82438990) & zTonerPercent & ResourceStrings.GetString(82438990) & zColorDesc)
                ' Twelve arguments, one fewer than the call in QueryPrinter11.
                SaveSupplyLevel(_deviceName, pLocation, zDateTime, pBrand, pModel, pDeviceName, zSupplyDesc, zColorDesc, zTonerStr, zPrintId, zCapacity, zTonerPercent)

            Catch ex As Exception
                ' All three trace entries share a header built from brand and device name. They
                ' log the toner text with the colour, then brand with device name, then the
                ' exception text.
                _logger.TraceLog(ResourceStrings.GetString(82438982) & pBrand & ResourceStrings.GetString(82413855) & pDeviceName, ResourceStrings.GetString(82438937) & zTonerStr & ResourceStrings.GetString(82414465) & pColorDesc)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & pBrand & ResourceStrings.GetString(82413855) & pDeviceName, ResourceStrings.GetString(82439418) & pBrand & ResourceStrings.GetString(82414465) & pDeviceName)
                _logger.TraceLog(ResourceStrings.GetString(82438982) & pBrand & ResourceStrings.GetString(82413855) & pDeviceName, ex.Message)
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' Only SnmpException is handled here. Parsing failures go to the inner catch, and
            ' other exceptions raised outside it reach the caller.
            _logger.TraceLog(ResourceStrings.GetString(82408284), ResourceStrings.GetString(82439368) & ex.Message)
        End Try

    End Sub

#End Region


End Class
