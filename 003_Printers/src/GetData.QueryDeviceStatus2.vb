' Polls one printer over SNMP for status, counters and two supply levels, then fills the shared
' report and detail line lists and passes the results to the save, alert and XML routines. Both
' methods run the same steps in the same order: clear _reportLines and _detailLines, send one Get
' request with seven variables, read the reply by position, run further single-value queries
' through QueryValueText and QueryValueInt, build report lines, handle toner and then drum,
' collect alerts and events, and write XML and the inventory report. QueryDeviceStatusCompact
' reads only the total and filter counters, so it writes two report lines instead of six. An
' SnmpException that escapes the inner handlers reaches one outer handler, which appends a framed
' block to _errorLog and calls GravaLogError.
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Variables"

#End Region

#Region "SNMP"
    ''' <summary>
    ''' Full poll of one device. The values it reads stay in locals and leave the method only
    ''' through the shared line lists, SaveSupplyLevel, WriteXMLData, SaveInventoryReport and the
    ''' Alertas and Eventos fields.
    ''' </summary>
    Private Sub QueryDeviceStatus2(ByVal IP As String, ByVal ReadCommunity As String, ByVal Version As String, ByVal SetSNMP As Boolean)
        ' This level catches only SnmpSharpNet.SnmpException. Any other exception raised outside
        ' the inner Try blocks propagates to the caller, for example from CallByName,
        ' QueryValueInt or the alert calls.
        Try

            ' Every trace call in this method passes the same resource prefix joined with IP as
            ' its first argument, so all entries from one poll share that key.
            _logger.TraceLog(ResourceStrings.GetString(82344050) & IP, ResourceStrings.GetString(82339181))

            Dim NumPageIncr As String
            Dim NumPage As String

            Dim SerialNumber As String
            Dim SystemDescription As String

            Dim SerialNumberSNMP As String
            Dim DateStartSNMP As String
            Dim SystemDescriptionSNMP As String

            Dim DateActual As String

            Dim MP_BrandAndModel As String
            Dim MP_BlackAndWhite As String
            Dim MP_Colored As String

            'IP address of SNMP agent to be probed
            Dim ip_addr As IpAddress
            Dim _AgentParameters As AgentParameters
            Dim commOctetString As New SnmpSharpNet.OctetString(ReadCommunity)
            'create agent parameters class
            _AgentParameters = New AgentParameters(commOctetString)
            ' Fixed resource values that are passed unchanged to SaveInventoryReport at the end.
            ' Neither is read from the device.
            Dim SNMP_Serial_Read As String = ResourceStrings.GetString(82439336)
            Dim SNMP_BrandAndModel_Old As String = ResourceStrings.GetString(82437233)

            ' DateActual uses the same format string as the timestamps written into the error
            ' blocks below.
            DateActual = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            ' Despite its name, SerialNumberSNMP holds the current time formatted with a second
            ' pattern. It is only ever passed to SaveSupplyLevel.
            SerialNumberSNMP = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))

            ' These lists are class fields shared with the rest of GetData. Clearing them first
            ' means they hold only this device's lines. If an SnmpException occurs before the Add
            ' calls, they stay empty.
            _reportLines.Clear()
            _detailLines.Clear()

            Dim packet As Object
            ' Version is upper-cased and trimmed before matching, so case and surrounding spaces
            ' in the configured value do not matter. The branch sets the protocol version on
            ' _AgentParameters, which the request uses. The packet created here is replaced by the
            ' reply at the Request call.
            Select Case Version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    _AgentParameters.Version = SnmpSharpNet.SnmpVersion.Ver1
                    packet = New SnmpSharpNet.SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    _AgentParameters.Version = SnmpSharpNet.SnmpVersion.Ver2
                    packet = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    _AgentParameters.Version = SnmpSharpNet.SnmpVersion.Ver3
                    packet = New SnmpSharpNet.SnmpV3Packet
            End Select

            ' The SnmpSharpNet IpAddress built from IP is converted to System.Net.IPAddress for
            ' the UdpTarget constructor.
            ip_addr = New IpAddress(IP)

            Dim _UdpTarget As UdpTarget
            ' The arguments target UDP port 161 with a 2000 millisecond timeout and one retry.
            _UdpTarget = New UdpTarget(CType(ip_addr, System.Net.IPAddress), 161, 2000, 1)
            Dim _Pdu As Pdu = New Pdu(PduType.Get)

            ' Seven OIDs go into one Get request, and their order is the index used to read the
            ' reply below. Index 0 feeds StatusSNMP, 1 NumPage, 2 NumPageIncr, 3
            ' SystemDescriptionSNMP, 4 DateStartSNMP, 5 MP_BlackAndWhite and 6 MP_Colored.
            ' Inserting or reordering an entry shifts every read.
            _Pdu.VbList.Add(ResourceStrings.GetString(82386066))
            _Pdu.VbList.Add(ResourceStrings.GetString(82439233))
            _Pdu.VbList.Add(ResourceStrings.GetString(82442456))
            _Pdu.VbList.Add(ResourceStrings.GetString(82442432))
            _Pdu.VbList.Add(ResourceStrings.GetString(82339158))
            _Pdu.VbList.Add(ResourceStrings.GetString(82436163))
            _Pdu.VbList.Add(ResourceStrings.GetString(82436187))

            'make SNMP request
            Try
                ' The Finally closes the UdpTarget whether Request returns or throws. An exception
                ' from Request skips every step below up to the outer handlers.
                packet = _UdpTarget.Request(_Pdu, _AgentParameters)
            Finally
                _UdpTarget.Close()
            End Try

            _logger.TraceLog(ResourceStrings.GetString(82344050) & IP, ResourceStrings.GetString(82339106))

            Dim StatusSNMP As String
            ' packet is typed Object, so the response is read through CallByName with member names
            ' held in resource strings; a wrong name only fails at run time.
            StatusSNMP = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            _logger.TraceLog(ResourceStrings.GetString(82344050) & IP, StatusSNMP)

            ' Brand and model is a fixed resource string, not a value from the reply. It is logged
            ' here and later passed to SaveSupplyLevel, WriteXMLData and SaveInventoryReport.
            MP_BrandAndModel = ResourceStrings.GetString(82335435)
            _logger.TraceLog(ResourceStrings.GetString(82344050) & IP, MP_BrandAndModel)

            ' This uses the same three-step read as StatusSNMP, but at index 1. The value is kept
            ' as the reply's text form without parsing.
            NumPage = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            _logger.TraceLog(ResourceStrings.GetString(82344050) & IP, NumPage)

            NumPageIncr = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            _logger.TraceLog(ResourceStrings.GetString(82344050) & IP, NumPageIncr)

            ' SystemDescription starts empty, so a reply code that matches none of the five cases
            ' leaves it empty. Each matching code is replaced by its own resource text.
            SystemDescription = String.Empty
            SystemDescriptionSNMP = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Select Case SystemDescriptionSNMP
                Case ResourceStrings.GetString(82437027)
                    SystemDescription = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    SystemDescription = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    SystemDescription = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    SystemDescription = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    SystemDescription = ResourceStrings.GetString(82436943)
            End Select
            _logger.TraceLog(ResourceStrings.GetString(82344050) & IP, SystemDescription)

            ' The start date is kept as the reply's text. It becomes the fourth field of every
            ' report and detail line and is also passed to the event, XML and save calls.
            DateStartSNMP = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            _logger.TraceLog(ResourceStrings.GetString(82344050) & IP, DateStartSNMP)

            ' The serial number comes from a separate QueryValueText call with its own OID, not
            ' from the batched reply.
            SerialNumber = QueryValueText(IP, ReadCommunity, Version, ResourceStrings.GetString(82339095))
            _logger.TraceLog(ResourceStrings.GetString(82344050) & IP, SerialNumber)

            ' Index 5 is read as text and a resource-defined substring is removed from it. The
            ' remaining text is then converted by HexToString, and index 6 below is handled the
            ' same way.
            MP_BlackAndWhite = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            _logger.TraceLog(ResourceStrings.GetString(82344050) & IP, MP_BlackAndWhite)

            MP_Colored = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            _logger.TraceLog(ResourceStrings.GetString(82344050) & IP, MP_Colored)

            _logger.TraceLog(ResourceStrings.GetString(82344050) & IP, ResourceStrings.GetString(82339559))

            Dim MP_Total As Integer
            ' Each counter from here on comes from its own QueryValueInt call with a separate OID,
            ' outside the batched request.
            MP_Total = QueryValueInt(IP, ReadCommunity, Version, ResourceStrings.GetString(82338528))

            Dim MP_BlackAndWhite_ As Integer
            MP_BlackAndWhite_ = QueryValueInt(IP, ReadCommunity, Version, ResourceStrings.GetString(82337935))

            Dim MP_Colored_ As Integer
            MP_Colored_ = QueryValueInt(IP, ReadCommunity, Version, ResourceStrings.GetString(82337873))

            Dim MP_Adf As Integer
            MP_Adf = QueryValueInt(IP, ReadCommunity, Version, ResourceStrings.GetString(82338293))

            Dim MP_Scan As Integer
            MP_Scan = QueryValueInt(IP, ReadCommunity, Version, ResourceStrings.GetString(82337827))

            Dim MP_Filter As Integer
            MP_Filter = QueryValueInt(IP, ReadCommunity, Version, ResourceStrings.GetString(82439498))

            ' The device name is upper-cased and compared with a resource value. For that device,
            ' MP_Total is replaced by the filter counter. For example, total 5000 and filter 4200
            ' make the total line, every detail line, SaveSupplyLevel and the event call all see
            ' 4200.
            Dim UseFilterCount As Boolean = _deviceName.ToUpper.Equals(ResourceStrings.GetString(82317328))

            If UseFilterCount Then
                MP_Total = MP_Filter
            End If

            ' Each report line starts with four fields joined by one separator resource: name,
            ' serial, poll time and device start date. A per-counter label resource and the
            ' counter value follow. Only the label and the value differ between the six lines.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateActual & ResourceStrings.GetString(82438990) & DateStartSNMP & ResourceStrings.GetString(82436922) & MP_Total)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateActual & ResourceStrings.GetString(82438990) & DateStartSNMP & ResourceStrings.GetString(82437526) & MP_BlackAndWhite_)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateActual & ResourceStrings.GetString(82438990) & DateStartSNMP & ResourceStrings.GetString(82437538) & MP_Colored_)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateActual & ResourceStrings.GetString(82438990) & DateStartSNMP & ResourceStrings.GetString(82381431) & MP_Filter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateActual & ResourceStrings.GetString(82438990) & DateStartSNMP & ResourceStrings.GetString(82437499) & MP_Adf)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateActual & ResourceStrings.GetString(82438990) & DateStartSNMP & ResourceStrings.GetString(82437485) & MP_Scan)

            ' Toner and drum each have their own Try. A failed query or division in one is traced,
            ' and the other still runs.
            Try

                Dim LifeTimeSevicePack_B As String = String.Empty
                Dim NameSevicePack_B As String = String.Empty
                Dim ValorMax_B As String = String.Empty
                Dim Type_B As String = String.Empty
                Dim ValorAtual_B As Integer = 0
                Dim PrinterColor_B As String = String.Empty

                'Toner Black
                Type_B = _dh.Toner
                LifeTimeSevicePack_B = QueryValueText(IP, ReadCommunity, Version, ResourceStrings.GetString(82442369))
                ' The level is a percentage. The two integers are divided as Double, multiplied by
                ' 100 and implicitly converted to Integer, which rounds to nearest with ties to
                ' even. For 1500 and 6000 this gives 25. For 1 and 8 it gives 12.5, which is
                ' stored as 12. A zero divisor yields Infinity or NaN, and converting that throws
                ' OverflowException, which the Catch below handles, so no detail line or supply
                ' row is written.
                ValorAtual_B = QueryValueInt(IP, ReadCommunity, Version, ResourceStrings.GetString(82442309)) / QueryValueInt(IP, ReadCommunity, Version, ResourceStrings.GetString(82442339)) * 100
                PrinterColor_B = _dh.Color_Black
                ' NameSevicePack_B and ValorMax_B are never filled, so their detail-line fields
                ' stay empty. ValorMax_B is not passed to SaveSupplyLevel at all.
                ValorMax_B = String.Empty

                ' The detail line is added before SaveSupplyLevel, so if the CSV write throws, the
                ' line stays in _detailLines while the CSV row is missing.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateActual & ResourceStrings.GetString(82438990) & DateStartSNMP & ResourceStrings.GetString(82438990) & MP_Total & ResourceStrings.GetString(82438990) & LifeTimeSevicePack_B & ResourceStrings.GetString(82438990) & NameSevicePack_B & ResourceStrings.GetString(82438990) & ValorMax_B & ResourceStrings.GetString(82438990) & Type_B & ResourceStrings.GetString(82438990) & ValorAtual_B & ResourceStrings.GetString(82438990) & PrinterColor_B)

                ' Arguments are positional. SerialNumberSNMP here is the timestamp from above, and
                ' MP_Total may be the filter-substituted count.
                SaveSupplyLevel(_deviceName, _deviceSerial, SerialNumberSNMP, StatusSNMP, MP_BrandAndModel, DateStartSNMP, Type_B, PrinterColor_B, LifeTimeSevicePack_B, MP_Total, NameSevicePack_B, ValorAtual_B)

            Catch ex As Exception
                ' The failure is only traced, with this block's own message resource. Nothing is
                ' added to _errorLog.
                _logger.TraceLog(ResourceStrings.GetString(82344050) & IP, ResourceStrings.GetString(82340654) + ex.Message)
            End Try

            Try
                Dim LifeTimeSevicePack_P As String = String.Empty
                Dim NameSevicePack_P As String = String.Empty
                Dim ValorMax_P As String = String.Empty
                Dim Type_P As String = String.Empty
                Dim ValorAtual_P As Integer = 0
                Dim PrinterColor_P As String = String.Empty

                ' The drum block mirrors the toner block but uses its own OIDs and type. It also
                ' reports black as its colour.
                Type_P = _dh.Drum_Photoconductor
                LifeTimeSevicePack_P = QueryValueText(IP, ReadCommunity, Version, ResourceStrings.GetString(82442279))
                ' This follows the same percentage rule as toner. For example, 4500 and 5000 give
                ' 90.
                ValorAtual_P = QueryValueInt(IP, ReadCommunity, Version, ResourceStrings.GetString(82442715)) / QueryValueInt(IP, ReadCommunity, Version, ResourceStrings.GetString(82442745)) * 100
                PrinterColor_P = _dh.Color_Black
                ValorMax_P = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateActual & ResourceStrings.GetString(82438990) & DateStartSNMP & ResourceStrings.GetString(82438990) & MP_Total & ResourceStrings.GetString(82438990) & LifeTimeSevicePack_P & ResourceStrings.GetString(82438990) & NameSevicePack_P & ResourceStrings.GetString(82438990) & ValorMax_P & ResourceStrings.GetString(82438990) & Type_P & ResourceStrings.GetString(82438990) & ValorAtual_P & ResourceStrings.GetString(82438990) & PrinterColor_P)

                SaveSupplyLevel(_deviceName, _deviceSerial, SerialNumberSNMP, StatusSNMP, MP_BrandAndModel, DateStartSNMP, Type_P, PrinterColor_P, LifeTimeSevicePack_P, MP_Total, NameSevicePack_P, ValorAtual_P)


            Catch ex As Exception
                ' As with toner, the failure is traced with its own message resource and the
                ' method goes on to the alert calls.
                _logger.TraceLog(ResourceStrings.GetString(82344050) & IP, ResourceStrings.GetString(82339606) + ex.Message)
            End Try

            ' These calls run after both supply blocks, whatever their outcome, and store their
            ' results in the Alertas and Eventos fields. They sit outside any inner handler.
            Alertas = Me.GetDeviceAlerts(IP, ReadCommunity, Version)
            Eventos = _deviceEvents.GetDeviceAlerts(IP, ReadCommunity, Version, DateStartSNMP, _deviceName, _deviceSerial, MP_Total)

            Try

                ' WriteXMLData runs first; if it throws, SaveInventoryReport is skipped and this one handler
                ' records the failure.
                WriteXMLData(IP, ReadCommunity, Version, MP_BrandAndModel, StatusSNMP, DateStartSNMP, DateActual)

                ' This call receives the raw NumPage and NumPageIncr text, the mapped
                ' SystemDescription and the decoded hex counters. SerialNumber here is the queried
                ' value, unlike the timestamp given to SaveSupplyLevel.
                SaveInventoryReport(_deviceName, _deviceSerial, DateActual, MP_BrandAndModel, StatusSNMP, DateStartSNMP, SerialNumber, NumPageIncr, SystemDescription, MP_BlackAndWhite, MP_Colored, IP, NumPage, SNMP_Serial_Read, SNMP_BrandAndModel_Old)

            Catch ex As Exception
                ' The block is framed by the same resource line before and after. Between them are
                ' three timestamped lines: a message, the IP and the exception text. GravaLogError
                ' is then called.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch e As SnmpSharpNet.SnmpException
            ' This uses the same block layout with an SNMP-specific message resource. Because any
            ' SnmpException escaping the body lands here, every step after the failing one is
            ' skipped for this device.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82341804))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & e.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub
    ''' <summary>
    ''' A lighter variant of QueryDeviceStatus2 with the same request and reply handling. It reads
    ''' only the total and filter counters and writes two report lines. Its trace prefix resource
    ''' differs, so entries from the two methods can be told apart.
    ''' </summary>
    Private Sub QueryDeviceStatusCompact(ByVal IP As String, ByVal ReadCommunity As String, ByVal Version As String, ByVal SetSNMP As Boolean)
        Try

            ' Every trace call in this method uses this prefix resource joined with IP.
            _logger.TraceLog(ResourceStrings.GetString(82344037) & IP, ResourceStrings.GetString(82339181))

            Dim NumPageIncr As String
            Dim NumPage As String

            Dim SerialNumber As String
            Dim SystemDescription As String

            Dim SerialNumberSNMP As String
            Dim DateStartSNMP As String
            Dim SystemDescriptionSNMP As String

            Dim DateActual As String

            Dim MP_BrandAndModel As String
            Dim MP_BlackAndWhite As String
            Dim MP_Colored As String

            'IP address of SNMP agent to be probed
            Dim ip_addr As IpAddress
            Dim _AgentParameters As AgentParameters
            Dim commOctetString As New SnmpSharpNet.OctetString(ReadCommunity)
            'create agent parameters class
            _AgentParameters = New AgentParameters(commOctetString)
            Dim SNMP_Serial_Read As String = ResourceStrings.GetString(82439336)
            ' SNMP_BrandAndModel_Old uses a different resource value than in the full method.
            ' SNMP_Serial_Read is the same.
            Dim SNMP_BrandAndModel_Old As String = ResourceStrings.GetString(82439333)

            DateActual = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            ' As in the full method, DateActual feeds the lines and SerialNumberSNMP is a second
            ' time format that goes only to SaveSupplyLevel.
            SerialNumberSNMP = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both poll methods reset these shared lists, so after a call they hold only the lines
            ' of the method that ran last.
            _reportLines.Clear()
            _detailLines.Clear()

            Dim packet As Object
            ' Version selection matches the full method. Only the version set on _AgentParameters
            ' carries on to the request.
            Select Case Version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    _AgentParameters.Version = SnmpSharpNet.SnmpVersion.Ver1
                    packet = New SnmpSharpNet.SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    _AgentParameters.Version = SnmpSharpNet.SnmpVersion.Ver2
                    packet = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    _AgentParameters.Version = SnmpSharpNet.SnmpVersion.Ver3
                    packet = New SnmpSharpNet.SnmpV3Packet
            End Select

            ip_addr = New IpAddress(IP)

            Dim _UdpTarget As UdpTarget
            ' The target uses port 161, a 2000 millisecond timeout and one retry, the same as the
            ' full method.
            _UdpTarget = New UdpTarget(CType(ip_addr, System.Net.IPAddress), 161, 2000, 1)
            Dim _Pdu As Pdu = New Pdu(PduType.Get)


            ' The same seven OIDs in the same order as the full method, so reply indices 0 through
            ' 6 below keep their meaning.
            _Pdu.VbList.Add(ResourceStrings.GetString(82386066))
            _Pdu.VbList.Add(ResourceStrings.GetString(82439233))
            _Pdu.VbList.Add(ResourceStrings.GetString(82442456))
            _Pdu.VbList.Add(ResourceStrings.GetString(82442432))
            _Pdu.VbList.Add(ResourceStrings.GetString(82339158))
            _Pdu.VbList.Add(ResourceStrings.GetString(82436163))
            _Pdu.VbList.Add(ResourceStrings.GetString(82436187))

            Try
                ' The UdpTarget is closed on both success and failure. A failed request skips
                ' everything up to the outer handlers.
                packet = _UdpTarget.Request(_Pdu, _AgentParameters)
            Finally
                _UdpTarget.Close()
            End Try

            _logger.TraceLog(ResourceStrings.GetString(82344037) & IP, ResourceStrings.GetString(82339106))

            Dim StatusSNMP As String
            ' Indices 0 through 6 of the reply follow the OID order above and are read through the
            ' same CallByName chain.
            StatusSNMP = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            _logger.TraceLog(ResourceStrings.GetString(82344037) & IP, StatusSNMP)

            MP_BrandAndModel = ResourceStrings.GetString(82335435)
            _logger.TraceLog(ResourceStrings.GetString(82344037) & IP, MP_BrandAndModel)

            NumPage = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            _logger.TraceLog(ResourceStrings.GetString(82344037) & IP, NumPage)

            NumPageIncr = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            _logger.TraceLog(ResourceStrings.GetString(82344037) & IP, NumPageIncr)

            SystemDescription = String.Empty
            SystemDescriptionSNMP = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' This is the same five-case mapping as the full method. An unmatched code leaves
            ' SystemDescription empty.
            Select Case SystemDescriptionSNMP
                Case ResourceStrings.GetString(82437027)
                    SystemDescription = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    SystemDescription = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    SystemDescription = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    SystemDescription = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    SystemDescription = ResourceStrings.GetString(82436943)
            End Select
            _logger.TraceLog(ResourceStrings.GetString(82344037) & IP, SystemDescription)

            DateStartSNMP = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            _logger.TraceLog(ResourceStrings.GetString(82344037) & IP, DateStartSNMP)

            ' The serial number is a separate single-value query, as in the full method.
            SerialNumber = QueryValueText(IP, ReadCommunity, Version, ResourceStrings.GetString(82339095))
            _logger.TraceLog(ResourceStrings.GetString(82344037) & IP, SerialNumber)

            ' A resource substring is removed before HexToString, the same as in the full method.
            MP_BlackAndWhite = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            _logger.TraceLog(ResourceStrings.GetString(82344037) & IP, MP_BlackAndWhite)

            MP_Colored = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            _logger.TraceLog(ResourceStrings.GetString(82344037) & IP, MP_Colored)

            _logger.TraceLog(ResourceStrings.GetString(82344037) & IP, ResourceStrings.GetString(82339559))

            Dim MP_Total As Integer
            ' Only two counters are queried here. The black-and-white, colour, ADF and scan
            ' counters of the full method are not read.
            MP_Total = QueryValueInt(IP, ReadCommunity, Version, ResourceStrings.GetString(82338528))

            Dim MP_Filter As Integer
            MP_Filter = QueryValueInt(IP, ReadCommunity, Version, ResourceStrings.GetString(82439498))

            ' The same name check applies. For the matching device, total 5000 and filter 4200
            ' give two report lines that both end in 4200.
            Dim UseFilterCount As Boolean = _deviceName.ToUpper.Equals(ResourceStrings.GetString(82317328))

            If UseFilterCount Then
                MP_Total = MP_Filter
            End If

            ' Two report lines in the same layout as the full method, carrying the total and
            ' filter labels.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateActual & ResourceStrings.GetString(82438990) & DateStartSNMP & ResourceStrings.GetString(82436922) & MP_Total)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateActual & ResourceStrings.GetString(82438990) & DateStartSNMP & ResourceStrings.GetString(82381431) & MP_Filter)

            ' The toner and drum blocks match the full method, including the empty name and max
            ' fields and the positional SaveSupplyLevel arguments.
            Try

                Dim LifeTimeSevicePack_B As String = String.Empty
                Dim NameSevicePack_B As String = String.Empty
                Dim ValorMax_B As String = String.Empty
                Dim Type_B As String = String.Empty
                Dim ValorAtual_B As Integer = 0
                Dim PrinterColor_B As String = String.Empty

                'Toner Black
                Type_B = _dh.Toner
                LifeTimeSevicePack_B = QueryValueText(IP, ReadCommunity, Version, ResourceStrings.GetString(82442369))
                ' The same percentage and rounding rule applies. For example, 300 and 1000 yield
                ' 30, and a zero divisor throws inside this Try.
                ValorAtual_B = QueryValueInt(IP, ReadCommunity, Version, ResourceStrings.GetString(82442309)) / QueryValueInt(IP, ReadCommunity, Version, ResourceStrings.GetString(82442339)) * 100
                PrinterColor_B = _dh.Color_Black
                ValorMax_B = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateActual & ResourceStrings.GetString(82438990) & DateStartSNMP & ResourceStrings.GetString(82438990) & MP_Total & ResourceStrings.GetString(82438990) & LifeTimeSevicePack_B & ResourceStrings.GetString(82438990) & NameSevicePack_B & ResourceStrings.GetString(82438990) & ValorMax_B & ResourceStrings.GetString(82438990) & Type_B & ResourceStrings.GetString(82438990) & ValorAtual_B & ResourceStrings.GetString(82438990) & PrinterColor_B)

                SaveSupplyLevel(_deviceName, _deviceSerial, SerialNumberSNMP, StatusSNMP, MP_BrandAndModel, DateStartSNMP, Type_B, PrinterColor_B, LifeTimeSevicePack_B, MP_Total, NameSevicePack_B, ValorAtual_B)

            Catch ex As Exception
                ' A toner failure is traced only and does not stop the drum block.
                _logger.TraceLog(ResourceStrings.GetString(82344037) & IP, ResourceStrings.GetString(82340654) + ex.Message)
            End Try

            Try
                Dim LifeTimeSevicePack_P As String = String.Empty
                Dim NameSevicePack_P As String = String.Empty
                Dim ValorMax_P As String = String.Empty
                Dim Type_P As String = String.Empty
                Dim ValorAtual_P As Integer = 0
                Dim PrinterColor_P As String = String.Empty

                Type_P = _dh.Drum_Photoconductor
                LifeTimeSevicePack_P = QueryValueText(IP, ReadCommunity, Version, ResourceStrings.GetString(82442279))
                ' A drum failure is handled the same way. For example, 2 and 3 give 66.67, which
                ' is stored as 67.
                ValorAtual_P = QueryValueInt(IP, ReadCommunity, Version, ResourceStrings.GetString(82442715)) / QueryValueInt(IP, ReadCommunity, Version, ResourceStrings.GetString(82442745)) * 100
                PrinterColor_P = _dh.Color_Black
                ValorMax_P = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateActual & ResourceStrings.GetString(82438990) & DateStartSNMP & ResourceStrings.GetString(82438990) & MP_Total & ResourceStrings.GetString(82438990) & LifeTimeSevicePack_P & ResourceStrings.GetString(82438990) & NameSevicePack_P & ResourceStrings.GetString(82438990) & ValorMax_P & ResourceStrings.GetString(82438990) & Type_P & ResourceStrings.GetString(82438990) & ValorAtual_P & ResourceStrings.GetString(82438990) & PrinterColor_P)

                SaveSupplyLevel(_deviceName, _deviceSerial, SerialNumberSNMP, StatusSNMP, MP_BrandAndModel, DateStartSNMP, Type_P, PrinterColor_P, LifeTimeSevicePack_P, MP_Total, NameSevicePack_P, ValorAtual_P)

            Catch ex As Exception
                ' The drum failure is traced with its own message, and the method continues to the
                ' alert calls.
                _logger.TraceLog(ResourceStrings.GetString(82344037) & IP, ResourceStrings.GetString(82339606) + ex.Message)
            End Try

            ' These run regardless of the supply results and store into the shared Alertas and
            ' Eventos fields. The event call receives the possibly substituted MP_Total.
            Alertas = Me.GetDeviceAlerts(IP, ReadCommunity, Version)
            Eventos = _deviceEvents.GetDeviceAlerts(IP, ReadCommunity, Version, DateStartSNMP, _deviceName, _deviceSerial, MP_Total)

            Try

                ' The XML write comes before the inventory report, so if it throws, the report is
                ' skipped and the handler below logs once.
                WriteXMLData(IP, ReadCommunity, Version, MP_BrandAndModel, StatusSNMP, DateStartSNMP, DateActual)

                ' The inventory report receives the same argument list as the full method, except
                ' that SNMP_BrandAndModel_Old comes from a different resource.
                SaveInventoryReport(_deviceName, _deviceSerial, DateActual, MP_BrandAndModel, StatusSNMP, DateStartSNMP, SerialNumber, NumPageIncr, SystemDescription, MP_BlackAndWhite, MP_Colored, IP, NumPage, SNMP_Serial_Read, SNMP_BrandAndModel_Old)

            Catch ex As Exception
                ' This is the same framed error block as the full method, followed by
                ' GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch e As SnmpSharpNet.SnmpException
            ' An SnmpException from any unguarded step ends the poll here, with the same block
            ' layout as the full method.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82341804))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & e.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try


    End Sub


#End Region

End Class
