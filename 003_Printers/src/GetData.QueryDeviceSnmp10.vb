' Polls a network printer over SNMP, turns the replies into semicolon-separated counter lines in
' _reportLines, queries each consumable, collects alerts, and then writes XML data and an
' inventory record. QueryDeviceSnmp10 sends one multi-OID Get for identity and interface data,
' then fetches page counters one by one through QueryValueInt and derives color and command totals
' from their differences. ReportCachedCounters instead reads every value through separate
' QueryValueText calls and builds a shorter set of counter lines plus four toner entries. Both
' methods clear _reportLines and _detailLines first, so each poll replaces whatever the previous
' one left, and both set Alertas and Eventos before calling WriteXMLData and SaveInventoryReport.
' They read, but never set, the device context in _deviceName, _deviceSerial, _dh and
' _deviceEvents.
Imports Resources


Partial Public Class GetData

   ''' <summary>
   ''' Full poll of one device: one bulk SNMP Get for identity, location and interface values, then
   ''' per-counter queries, derived totals, the consumable queries, alerts and persistence, all
   ''' stamped with a single poll time.
   ''' </summary>
   Private Sub QueryDeviceSnmp10(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal flag As Boolean)

      ' The outer handler catches only SnmpException; any other exception, such as a failed CInt
      ' conversion below, leaves this method and reaches the caller.
      Try


         Dim deviceInfo As String
         Dim identity As String
         Dim pageCount As Int32
         Dim commandsOther As Int32
         Dim infoType As String
         Dim readDate As String
         Dim timeStamp As String
         Dim result As Object
         Dim requestPdu As SnmpSharpNet.Pdu
         Dim interfaceType As String
         Dim interfaceCode As String
         Dim agentParams As SnmpSharpNet.AgentParameters
         Dim printedTotal As Integer
         Dim printedColorCalc As Integer
         Dim printedBw As Integer
         Dim commandsTotal As Integer
         Dim copiesTotal As Integer
         Dim printedColor As Integer
         Dim copiesColor As Integer
         Dim commandsBwCalc As Integer
         Dim commandsColorCalc As Integer

         ' The community string is wrapped as an OctetString because AgentParameters carries it in
         ' that form for v1/v2 requests.
         Dim communityString As New SnmpSharpNet.OctetString(community)
         agentParams = New SnmpSharpNet.AgentParameters(communityString)
         Dim idTypeSn As String = DeviceIdType.SN
         Dim idTypeHost As String = DeviceIdType.Host
         ' Both stamps are taken once, so every report line, supply entry and saved record from
         ' this poll carries the same time even when later queries are slow.
         timeStamp = Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss")
         readDate = Format(DateTime.Now, "dd/MM/yyyy")
         ' Clearing before any query means a poll that fails at the first Get leaves both lists
         ' empty rather than holding the previous device's lines.
         Me._reportLines.Clear()
         Me._detailLines.Clear()

         ' Matching ignores case and surrounding spaces, so " snmpv2 " selects Ver2; any other
         ' text matches no case and leaves agentParams.Version unchanged.
         Select Case snmpVersion.ToUpper().Trim


            Case "SNMPV1"

               agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1
               ' The packet created in each case is replaced when target.Request assigns its reply
               ' to result, so only the Version setting carries forward from this Select.
               result = New SnmpSharpNet.SnmpV1Packet()
               Exit Select
            Case "SNMPV2"

               agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2
               result = New SnmpSharpNet.SnmpV2Packet()
               Exit Select
            Case "SNMPV3"

               agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3
               result = New SnmpSharpNet.SnmpV3Packet()
               Exit Select
         End Select

         ' The address text is parsed into an SnmpSharpNet address and cast to
         ' System.Net.IPAddress, the type UdpTarget takes.
         Dim address As New SnmpSharpNet.IpAddress(ipAddress)
         ' Standard SNMP agent port 161, a 2000 ms timeout and 1 retry, so an unreachable device
         ' costs a few seconds before Request throws.
         Dim target As New SnmpSharpNet.UdpTarget(CType(address, System.Net.IPAddress), 161, 2000, 1)
         ' All eight OIDs travel in one Get; the reply's VbList keeps the order of these Add
         ' calls, and the reads below depend on it by index (0 is the first OID added, 7 the
         ' last). Inserting or reordering an OID here means renumbering every VbList(n) read.
         requestPdu = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
         requestPdu.VbList.Add("1.3.6.1.2.1.1.4.0")
         requestPdu.VbList.Add("1.3.6.1.2.1.25.3.2.1.3.1")
         requestPdu.VbList.Add("1.3.6.1.2.1.1.1.0")
         requestPdu.VbList.Add("1.3.6.1.2.1.1.6.0")
         requestPdu.VbList.Add("1.3.6.1.2.1.2.2.1.6")
         requestPdu.VbList.Add("1.3.6.1.2.1.25.3.5.1.1.1")
         requestPdu.VbList.Add("1.3.6.1.2.1.2.2.1.2")
         requestPdu.VbList.Add("1.3.6.1.2.1.2.2.1.1")


         ' Finally closes the UDP socket even when Request times out; the resulting SnmpException
         ' then goes to the outer handler without running any of the steps below.
         Try
             result = target.Request(requestPdu, agentParams)
         Finally
             target.Close()
         End Try

         infoType = "Description"
         ' result is declared As Object, so these Pdu and VbList accesses are late-bound and
         ' resolve at run time against the returned packet.
         identity = result.Pdu.VbList(0).Value.ToString()
         Dim extraInfo As String = String.Empty
         Dim location As String = result.Pdu.VbList(3).Value.ToString()
         Dim systemDescription As String = result.Pdu.VbList(2).Value.ToString()
         deviceInfo = result.Pdu.VbList(1).Value.ToString()
         ' The value at index 5 must be numeric text; anything else makes CInt throw
         ' InvalidCastException, which the SnmpException handler does not catch.
         pageCount = CInt(result.Pdu.VbList(5).Value.ToString())
         ' Quotes and carriage returns are stripped from the raw value before HexToString converts
         ' it, so the interface name and index reach the stored record as plain text.
         Dim interfaceName As String = HexToString(result.Pdu.VbList(6).Value.ToString().Replace("""", String.Empty).Replace("", String.Empty).Replace(vbCr, String.Empty))
         Dim interfaceIndex As String = HexToString(result.Pdu.VbList(7).Value.ToString().Replace("""", String.Empty).Replace("", String.Empty).Replace(vbCr, String.Empty))
         ' An empty reply at index 0 is replaced by the literal "Unknow", which is then passed to
         ' WriteXMLData and SaveInventoryReport as the identity.
         Dim isMissing As Boolean = identity.Equals("")

         If isMissing Then
            identity = "Unknow"
         End If
         interfaceType = String.Empty
         interfaceCode = result.Pdu.VbList(4).Value.ToString()

         ' The code is compared as text, so "3" maps to "Ethernet"; a code matching no case leaves
         ' interfaceType as the empty string set just above.
         Select Case interfaceCode
            Case "1"
               interfaceType = "Other"
               Exit Select
            Case "2"
               interfaceType = ResourceStrings.GetString(82436983)
               Exit Select
            Case "3"
               interfaceType = "Ethernet"
               Exit Select
            Case "4"
               interfaceType = "Token ring"
               Exit Select
            ' This case compares against text loaded from ResourceStrings rather than a literal,
            ' so which code it matches depends on that resource entry.
            Case ResourceStrings.GetString(82436995)
               interfaceType = ResourceStrings.GetString(82436943)
               Exit Select
         End Select
         ' Every report line follows one layout: device name, serial, timestamp and device info
         ' separated by semicolons, then a fixed resource label and the counter value.
         Me._reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timeStamp & ";" & deviceInfo & ResourceStrings.GetString(82436922) & CStr(pageCount))

#Region "Total Pages"

         ' All counters start at zero, so a value that a branch below does not assign is reported
         ' as 0 rather than left undefined.
         printedTotal = 0
         printedColorCalc = 0
         printedBw = 0
         commandsOther = 0
         commandsTotal = 0
         printedColor = 0
         copiesColor = 0
         copiesTotal = 0
         commandsBwCalc = 0
         commandsColorCalc = 0

         ' commandsOther adds two separately queried counters; every QueryValueInt call opens its
         ' own SNMP request to the same device.
         commandsOther = QueryValueInt(ipAddress, community, snmpVersion, DeviceOids.Pages_Total_Commands_Color) + QueryValueInt(ipAddress, community, snmpVersion, DeviceOids.Pages_Total_Printed_Others)
         ' Example: pageCount 1000 with commandsOther 300 + 50 = 350 gives commandsTotal 650.
         commandsTotal = pageCount - commandsOther
         printedColorCalc = 0
         printedBw = QueryValueInt(ipAddress, community, snmpVersion, DeviceOids.Pages_Total_Printed_BW)
         printedTotal = QueryValueInt(ipAddress, community, snmpVersion, DeviceOids.Pages_Total_Printed)
         ' Color prints are derived rather than queried: printedTotal 400 minus printedBw 250
         ' gives printedColorCalc 150.
         printedColorCalc = printedTotal - printedBw
         copiesTotal = QueryValueInt(ipAddress, community, snmpVersion, DeviceOids.Pages_Total_Printed_Copies)
         printedColor = QueryValueInt(ipAddress, community, snmpVersion, DeviceOids.Pages_Total_Printed_Color)
         copiesColor = QueryValueInt(ipAddress, community, snmpVersion, DeviceOids.Pages_Total_Printed_Copies_Color)

         ' The device-name test ignores case, so "Printer" and "PRINTER" both take the printer
         ' branch.
         Dim isPrinter As Boolean = _deviceName.ToUpper().Equals("PRINTER")

         If isPrinter Then
            ' For printers the queried copiesTotal is discarded and recomputed. With the numbers
            ' above: copiesTotal = 1000 - 400 = 600, commandsColorCalc = 350 - 150 = 200,
            ' commandsBwCalc = 650 - 250 = 400.
            copiesTotal = pageCount - printedTotal
            commandsColorCalc = commandsOther - printedColorCalc
            commandsBwCalc = commandsTotal - printedBw
         End If

         '"Total_Printed_Commands"
         Me._reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timeStamp & ";" & deviceInfo & ResourceStrings.GetString(82443894) & CStr(commandsTotal))
         '"Total_Printed_Others"
         Me._reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timeStamp & ";" & deviceInfo & ResourceStrings.GetString(82443870) & CStr(commandsOther))
         ' These four lines are added for every device; for a non-printer copiesTotal keeps the
         ' value read from the device.
         Me._reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timeStamp & ";" & deviceInfo & ResourceStrings.GetString(82380239) & CStr(printedTotal))
         Me._reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timeStamp & ";" & deviceInfo & ResourceStrings.GetString(82380222) & CStr(printedBw))
         Me._reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timeStamp & ";" & deviceInfo & ResourceStrings.GetString(82380196) & CStr(printedColorCalc))
         Me._reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timeStamp & ";" & deviceInfo & ResourceStrings.GetString(82379870) & CStr(copiesTotal))
         ' Repeats the printer test so the two derived command lines are written only when they
         ' were computed; other devices get no line for them.
         Dim isPrinterDevice As Boolean = _deviceName.ToUpper().Equals("PRINTER")
         If isPrinterDevice Then

            Me._reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timeStamp & ";" & deviceInfo & ResourceStrings.GetString(82380173) & CStr(commandsBwCalc))

            Me._reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timeStamp & ";" & deviceInfo & ResourceStrings.GetString(82380147) & CStr(commandsColorCalc))
         End If
         '"Total_Printed_Copies_Color"
         Me._reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timeStamp & ";" & deviceInfo & ResourceStrings.GetString(82390642) & CStr(copiesColor))
         '"Total_Printed_Color"
         Me._reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timeStamp & ";" & deviceInfo & ResourceStrings.GetString(82437485) & CStr(printedColor))

#End Region

#Region "Cyan Toner"
         ' Every consumable query receives the same poll context (address, community, version,
         ' read date, page counters, identity, serial and device info); only the three resource
         ' keys and the _dh kind and color pair change from one call to the next.
         QueryTonerLevels(ipAddress, community, snmpVersion, readDate, pageCount, commandsOther, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, identity, infoType, _deviceSerial, deviceInfo)

#End Region

#Region "Magenta Toner"
         QueryTonerLevels(ipAddress, community, snmpVersion, readDate, pageCount, commandsOther, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, identity, infoType, _deviceSerial, deviceInfo)

#End Region

#Region "Yellow Toner"
         QueryTonerLevels(ipAddress, community, snmpVersion, readDate, pageCount, commandsOther, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, identity, infoType, _deviceSerial, deviceInfo)

#End Region

#Region "Black Toner"
         QueryTonerLevels(ipAddress, community, snmpVersion, readDate, pageCount, commandsOther, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, identity, infoType, _deviceSerial, deviceInfo)

#End Region

#Region "Drum - Photoconductor Cyan"
         QueryTonerLevels(ipAddress, community, snmpVersion, readDate, pageCount, commandsOther, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Cyan, identity, infoType, _deviceSerial, deviceInfo)

#End Region

#Region "Drum - Photoconductor Magenta"
         QueryTonerLevels(ipAddress, community, snmpVersion, readDate, pageCount, commandsOther, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, identity, infoType, _deviceSerial, deviceInfo)

#End Region

#Region "Drum - Photoconductor Yellow"
         QueryTonerLevels(ipAddress, community, snmpVersion, readDate, pageCount, commandsOther, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, identity, infoType, _deviceSerial, deviceInfo)

#End Region

#Region "Drum - Photoconductor Black"
         QueryTonerLevels(ipAddress, community, snmpVersion, readDate, pageCount, commandsOther, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.Drum_Photoconductor, _dh.Color_Black, identity, infoType, _deviceSerial, deviceInfo)

#End Region

#Region "Developer Cyan"
         QueryTonerLevels(ipAddress, community, snmpVersion, readDate, pageCount, commandsOther, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Developer, _dh.Color_Cyan, identity, infoType, _deviceSerial, deviceInfo)

#End Region

#Region "Developer Magenta"
         QueryTonerLevels(ipAddress, community, snmpVersion, readDate, pageCount, commandsOther, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Developer, _dh.Color_Magenta, identity, infoType, _deviceSerial, deviceInfo)

#End Region

#Region "Developer Yellow"
         QueryTonerLevels(ipAddress, community, snmpVersion, readDate, pageCount, commandsOther, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Developer, _dh.Color_Yellow, identity, infoType, _deviceSerial, deviceInfo)

#End Region

#Region "Developer Black"
         QueryTonerLevels(ipAddress, community, snmpVersion, readDate, pageCount, commandsOther, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), _dh.Developer, _dh.Color_Black, identity, infoType, _deviceSerial, deviceInfo)

#End Region

#Region "Waste_Toner"
         ' Waste toner is the one supply read through QueryStatusSupply rather than
         ' QueryTonerLevels, with the same argument layout and no color.
         QueryStatusSupply(ipAddress, community, snmpVersion, readDate, pageCount, commandsOther, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), _dh.Waste_Toner, _dh.Color_Na, identity, infoType, _deviceSerial, deviceInfo)

#End Region

#Region "Is there a fuser"
         QueryTonerLevels(ipAddress, community, snmpVersion, readDate, pageCount, commandsOther, ResourceStrings.GetString(82410064), ResourceStrings.GetString(82410037), ResourceStrings.GetString(82410006), _dh.Fuser, _dh.Color_Na, identity, infoType, _deviceSerial, deviceInfo)

#End Region

#Region "Transfer Kit"
         QueryTonerLevels(ipAddress, community, snmpVersion, readDate, pageCount, commandsOther, ResourceStrings.GetString(82410475), ResourceStrings.GetString(82410444), ResourceStrings.GetString(82410401), _dh.Image_Transfer_Kit, _dh.Color_Na, identity, infoType, _deviceSerial, deviceInfo)

#End Region

#Region "Transfer_Roller"
         QueryTonerLevels(ipAddress, community, snmpVersion, readDate, pageCount, commandsOther, ResourceStrings.GetString(82410370), ResourceStrings.GetString(82410343), ResourceStrings.GetString(82410296), _dh.Transfer_Roller, _dh.Color_Na, identity, infoType, _deviceSerial, deviceInfo)

#End Region

#Region "id_printer_supplies Konica Ozone Filter"

         ' CStr converts this _dh member to a String before passing it in the kind position that
         ' the other calls fill directly.
         QueryTonerLevels(ipAddress, community, snmpVersion, readDate, pageCount, commandsOther, ResourceStrings.GetString(82410269), ResourceStrings.GetString(82410750), ResourceStrings.GetString(82410707), CStr(_dh.Konica_Ozone_Filter), _dh.Color_Na, identity, infoType, _deviceSerial, deviceInfo)

#End Region

#Region "Device Alerts Table"
         ' Alerts come from two sources: the class's own GetDeviceAlerts into Alertas, and
         ' _deviceEvents, which also receives device info, name, serial and pageCount, into
         ' Eventos.
         Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)
         Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, deviceInfo, _deviceName, _deviceSerial, pageCount)
#End Region


         ' The XML write comes before the database update. If the XML write fails, SaveInventoryReport is
         ' skipped, the error is logged and the poll ends without rethrowing.
         Try

            'Write to .xml files
            WriteXMLData(ipAddress, community, snmpVersion, infoType, identity, deviceInfo, timeStamp)
            ' SaveInventoryReport takes name, serial, time, info type, identity, device info,
            ' extra info, location, interface type, index and name, address, system description
            ' and the two id types, in that order.
            SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, infoType, identity, deviceInfo, extraInfo, location, interfaceType, interfaceIndex, interfaceName, ipAddress, systemDescription, idTypeSn, idTypeHost)
         Catch ex As Exception


            ' A persistence failure is queued into _errorLog between two marker lines, tagged
            ' "UpdateDB" and with the device address; the poll then ends normally.
            _errorLog.Add("Printers.GetData---Return-True----")
            _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " - UpdateDB ")
            _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " - " & ipAddress)
            _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " - " & ex.Message)
            _errorLog.Add("Printers.GetData---Return-True----")
            ' GravaLogError is called only after all lines for this failure are queued, so they
            ' are handed over as one group.
            GravaLogError()
         End Try
      Catch ex As SnmpSharpNet.SnmpException

#Region "SnmpException"

         ' An SNMP failure is logged with the same marker layout but tagged "SnmpException"; no
         ' supply, alert, XML or database step runs after the failing request.
         _errorLog.Add("Printers.GetData---Return-True----")
         _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " - SnmpException ")
         _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " - " & ipAddress)
         _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " - " & ex.Message)
         _errorLog.Add("Printers.GetData---Return-True----")
         GravaLogError()

#End Region

      End Try

   End Sub

   ''' <summary>
   ''' Lighter poll that reads each value through its own QueryValueText request instead of one bulk
   ''' Get, reports six counter lines, queries only the four toners, then collects alerts and
   ''' persists like QueryDeviceSnmp10.
   ''' </summary>
   Private Sub ReportCachedCounters(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal flag As Boolean)

      Try
         _logger.TraceLog("GetData", "GetDataMinimo------------------------------")
         ' DeviceHomolog is reset along with both line lists, so this poll starts with no value
         ' left from an earlier device.
         DeviceHomolog = String.Empty

         Me._reportLines.Clear()
         Me._detailLines.Clear()

         _logger.TraceLog("GetData", "GetDataMinimo - Checking Identity------------------------------")

         Dim infoType As String = "Description"
         ' identity and deviceInfo come from SystemOids.Method and SystemOids.SN; each read is a
         ' separate round trip to the device.
         Dim identity As String = QueryValueText(ipAddress, community, snmpVersion, SystemOids.Method)
         Dim deviceInfo As String = QueryValueText(ipAddress, community, snmpVersion, SystemOids.SN)
         Dim warrantyInfo As String = QueryValueText(ipAddress, community, snmpVersion, SystemOids.Warranty)
         Dim modelInfo As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))
         ' Carriage returns are removed before HexToString, and index and name are read from the
         ' two interface OIDs also used in QueryDeviceSnmp10.
         Dim interfaceIndex As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, "1.3.6.1.2.1.2.2.1.1").Replace(vbCr, String.Empty))
         Dim interfaceName As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, "1.3.6.1.2.1.2.2.1.2").Replace(vbCr, String.Empty))
         ' Commas are turned into semicolons before splitting, so both act as separators: "a,b;c"
         ' yields three parts.
         Dim methodParts = QueryValueText(ipAddress, community, snmpVersion, SystemOids.Method).Replace(","c, ";"c).Split(";"c)
         Dim extraInfo As String = String.Empty
         Dim timeStamp As String = Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss")
         Dim readDate As String = Format(DateTime.Now, "dd/MM/yyyy")
         Dim idTypeSn As String = DeviceIdType.SN
         Dim idTypeHost As String = DeviceIdType.Host

         _logger.TraceLog("GetData", "GetDataMinimo - Checking Pages Printed------------------------------")
         Dim pageCount As Int32 = 0
         Dim pagesOther As Int32


         Dim pagesSecond As Integer


         ' Both values go through CInt, so non-numeric text throws InvalidCastException, which the
         ' SnmpException handler does not catch.
         pagesOther = CInt(QueryValueText(ipAddress, community, snmpVersion, DeviceOids.Pages_Total_Printed_Others))
         pagesSecond = CInt(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82409131)))
         ' pageCount is the sum of the two reads, for example 120 + 880 = 1000, and is later
         ' passed to the toner queries and to _deviceEvents.
         pageCount = pagesOther + pagesSecond


         Dim commandsTotal As Int32 = 0
         'Commands BW
         Dim commandsBw As Integer = CInt(QueryValueText(ipAddress, community, snmpVersion, DeviceOids.Pages_Total_Printed_BW_Copies))
         'Commands Color
         Dim commandsColor As Integer = CInt(QueryValueText(ipAddress, community, snmpVersion, DeviceOids.Pages_Total_Printed_Color_Copies))
         ' The command total is the plain sum of the black-and-white and color copy counters, for
         ' example 300 + 200 = 500.
         commandsTotal = commandsBw + commandsColor

         ' These lines reuse QueryDeviceSnmp10's layout and label keys: 82443894 carries
         ' pagesSecond, 82443870 pagesOther, 82380239 commandsTotal, 82380196 commandsBw and
         ' 82380222 commandsColor.
         Me._reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timeStamp & ";" & deviceInfo & ResourceStrings.GetString(82436922) & CStr(pageCount))

         Me._reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timeStamp & ";" & deviceInfo & ResourceStrings.GetString(82443894) & CStr(pagesSecond))

         Me._reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timeStamp & ";" & deviceInfo & ResourceStrings.GetString(82443870) & CStr(pagesOther))

         Me._reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timeStamp & ";" & deviceInfo & ResourceStrings.GetString(82380239) & CStr(commandsTotal))

         Me._reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timeStamp & ";" & deviceInfo & ResourceStrings.GetString(82380196) & CStr(commandsBw))

         Me._reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timeStamp & ";" & deviceInfo & ResourceStrings.GetString(82380222) & CStr(commandsColor))
         _logger.TraceLog("GetData", "GetDataMinimo - Checking other alerts e toners Printed------------------------------")
         Dim supplyInfo As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))

         ' Only the four toners follow, through QueryCountedSupply; pagesOther fills the position
         ' where QueryDeviceSnmp10 passes commandsOther, and each call pairs a _dh color with its
         ' own resource keys.
         _logger.TraceLog("GetData", ResourceStrings.GetString(82379655))

         'Cyan
         QueryCountedSupply(ipAddress, community, snmpVersion, readDate, pageCount, pagesOther, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82443236), _dh.Toner, _dh.Color_Cyan, identity, infoType, _deviceSerial, deviceInfo)
         'Magenta
         QueryCountedSupply(ipAddress, community, snmpVersion, readDate, pageCount, pagesOther, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82443088), _dh.Toner, _dh.Color_Magenta, identity, infoType, _deviceSerial, deviceInfo)
         'Yellow
         QueryCountedSupply(ipAddress, community, snmpVersion, readDate, pageCount, pagesOther, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82443468), _dh.Toner, _dh.Color_Yellow, identity, infoType, _deviceSerial, deviceInfo)
         'Black
         QueryCountedSupply(ipAddress, community, snmpVersion, readDate, pageCount, pagesOther, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82443320), _dh.Toner, _dh.Color_Black, identity, infoType, _deviceSerial, deviceInfo)

#Region "Device Alerts Table"
         ' Alerts are gathered exactly as in QueryDeviceSnmp10, with pageCount here being the sum
         ' of the two page reads.
         Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)
         Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, deviceInfo, _deviceName, _deviceSerial, pageCount)
#End Region

         ' As in QueryDeviceSnmp10, the XML write runs first, and a failure there skips
         ' SaveInventoryReport.
         Try
            'Write to .xml files
            WriteXMLData(ipAddress, community, snmpVersion, infoType, identity, deviceInfo, timeStamp)

            ' Arguments follow SaveInventoryReport's parameter order as used in QueryDeviceSnmp10. In this
            ' call, modelInfo takes the location position, an empty string takes the interface
            ' type position and warrantyInfo takes the system description position. Commas in the
            ' index, name and warranty values become '#', so these stored values never contain a
            ' comma.
            SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, infoType, identity, deviceInfo, extraInfo, modelInfo, String.Empty, interfaceIndex.Replace(","c, "#"c), interfaceName.Replace(","c, "#"c), ipAddress, warrantyInfo.Replace(","c, "#"c), idTypeSn, idTypeHost)
         Catch ex As Exception

            ' Unlike QueryDeviceSnmp10, this failure record does not include the device address,
            ' only the "UpdateDB" tag and the exception message.
            _errorLog.Add("Printers.GetData---Return-True----")
            _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " - UpdateDB ")
            _errorLog.Add(Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss") & " - " & ex.Message)
            _errorLog.Add("Printers.GetData---Return-True----")
            GravaLogError()
         End Try
      Catch ex As SnmpSharpNet.SnmpException

         ' An SNMP failure here is only traced through _logger; nothing is added to _errorLog and
         ' GravaLogError is not called.
         _logger.TraceLog(ResourceStrings.GetString(82425023), "GetDataMinimo - SnmpException---" & ex.Message)

      End Try

   End Sub

End Class
