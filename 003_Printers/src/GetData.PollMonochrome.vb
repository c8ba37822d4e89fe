' Polls one printer over SNMP for a given supply profile and turns the readings into report rows,
' supply samples, an XML document, an inventory record and refreshed alert lists. Each routine
' runs the same steps in order: clear the shared _reportLines list, read brand and counter values
' through QueryValueText and QueryValueInt, append comma-separated rows, pass each supply to
' ReadSnmpSample, ReadSnmpSampleRounded or ReadSnmpSampleDirect, call WriteXMLData and
' SaveInventoryReport, then replace Alertas and Eventos. The routines share instance state
' (_reportLines, _errorLog, _deviceName, _deviceSerial, _dh, _deviceEvents), so two polls running
' at once on one instance would mix their rows. An SnmpException stops the rest of a poll and is
' logged through _errorLog and GravaLogError, while XML or inventory failures are logged and the
' alert refresh still runs.
Imports System.Collections
Imports System.Net
Imports SnmpSharpNet
Imports TorneRo.Resources.Library
Partial Public Class GetData
#Region " Private Functions "
    ''' <summary>
    ''' Polls a monochrome device whose usage units come from resource 82389071. It makes three
    ''' separate SNMP reads: brand, the integer at resource 82387072 (kept as globalDeviceModelId),
    ''' and a count at resource 82390956. The 82387072 value is passed as both count arguments of
    ''' ReadSnmpSampleRounded and as the last argument of the event lookup. Nothing is returned;
    ''' results reach callers only through _reportLines, Alertas, Eventos and whatever the called
    ''' helpers store.
    ''' </summary>
    Private Sub PollMonochrome(ByVal ip As String, ByVal community As String, ByVal version As String)
        Try
            Dim globalDeviceBrand, globalDeviceName As String
            Dim globalDeviceModelId As Integer
            Dim UsageUnits, globalGeneric As String
            ' These two values only go to SaveInventoryReport, as its last two arguments.
            Dim globalTDIsystem As String = "DevMPS"
            Dim globalTDIglobalvar As String = "Network"
            ' globalDeviceName holds the poll time, not a name. It becomes the third field of
            ' every report row and is also passed to WriteXMLData and SaveInventoryReport, while
            ' TimeString below goes to the sample helper. In a custom format, "/" and ":" stand
            ' for the culture's separators, so TimeString can vary by machine locale. Because the
            ' two Now reads are separate, they can land in different seconds.
            globalDeviceName = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
            Dim TimeString As String = Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss")
            ' Clearing first keeps rows from an earlier poll on this instance from carrying over.
            ' If a later query throws, the list keeps only the rows added up to that point.
            _reportLines.Clear()
            UsageUnits = ResourceStrings.GetString(82389071)
            globalDeviceBrand = QueryValueText(ip, community, version, ResourceStrings.GetString(82390088))
            globalDeviceModelId = QueryValueInt(ip, community, version, ResourceStrings.GetString(82387072))
            Dim globalColorJobs As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82390956))
            globalGeneric = ResourceStrings.GetString(82390056)
            ' Row layout is name,serial,time,brand,label,value. For example, with name P1, serial
            ' S9, brand B and a 82387072 value of 12, the row reads
            ' "P1,S9,<time>,B,MaxLifeToner,12".
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & globalDeviceName & "," & globalDeviceBrand & "," & "MaxLifeToner" & "," & globalDeviceModelId)
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & globalDeviceName & "," & globalDeviceBrand & "," & "Color" & "," & globalColorJobs)
            ' Both count arguments get the same globalDeviceModelId. The sample is set apart by
            ' the three resource strings and is tagged with _dh.Toner and _dh.Color_Black.
            ReadSnmpSampleRounded(ip, community, version, TimeString, globalDeviceModelId, globalDeviceModelId, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, UsageUnits, ResourceStrings.GetString(82390056), _deviceSerial, globalDeviceBrand)
            ' Any exception from these two calls is logged and swallowed, so the alert refresh
            ' below still runs. WriteXMLData runs first, so if it throws, SaveInventoryReport is
            ' skipped for this poll.
            Try
                ' The fourth argument is the resource 82390056 text and the fifth is the usage
                ' units. PollAllSupplies and PollInkCartridges keep the same positions under
                ' swapped variable names.
                WriteXMLData(ip, community, version, globalGeneric, UsageUnits, globalDeviceBrand, globalDeviceName)
                ' The five empty strings fill the detail slots that only PollInkCartridges
                ' supplies. The ip and the two TDI values sit at the end of the argument list.
                SaveInventoryReport(_deviceName, _deviceSerial, globalDeviceName, globalGeneric, UsageUnits, globalDeviceBrand, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, ip, String.Empty, globalTDIsystem, globalTDIglobalvar)
            Catch ex As Exception
                _errorLog.Add("-----------------------------")
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - XMLErrorTroubleShoot.Message")
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - Error: " & ex.Message)
                _errorLog.Add("-----------------------------")
                ' GravaLogError is called right after each four-line block, so a logged failure is
                ' handed on before the poll continues.
                GravaLogError()
            End Try
            ' Both fields are overwritten, not merged, so they hold only this device's results.
            ' They are reached only when every SNMP read above succeeded.
            Alertas = GetDeviceAlerts(ip, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, globalDeviceBrand, _deviceName, _deviceSerial, globalDeviceModelId)
        Catch eBrott As SnmpSharpNet.SnmpException
            _errorLog.Add("-----------------------------")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - -eBrott.Message")
            ' The ip is logged on its own line so the failing device can be identified even when
            ' the message does not name it.
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - Error: " & ip)
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - Error: " & eBrott.Message)
            _errorLog.Add("-----------------------------")
            GravaLogError()
        End Try
    End Sub
    ''' <summary>
    ''' Same steps as PollMonochrome, line for line, except that the usage units come from resource
    ''' 82389047. Changes made to one of these three monochrome routines are not shared with the
    ''' others.
    ''' </summary>
    Private Sub PollMonochromeAlt(ByVal ip As String, ByVal community As String, ByVal version As String)
        Try
            Dim globalDeviceBrand, globalDeviceName As String
            Dim globalDeviceModelId As Integer
            Dim UsageUnits, globalGeneric As String
            Dim globalTDIsystem As String = "DevMPS"
            Dim globalTDIglobalvar As String = "Network"
            globalDeviceName = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
            Dim TimeString As String = Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss")
            _reportLines.Clear()
            ' This resource id is the only difference from PollMonochrome and
            ' PollMonochromeCounters.
            UsageUnits = ResourceStrings.GetString(82389047)
            globalDeviceBrand = QueryValueText(ip, community, version, ResourceStrings.GetString(82390088))
            globalDeviceModelId = QueryValueInt(ip, community, version, ResourceStrings.GetString(82387072))
            Dim globalColorJobs As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82390956))
            globalGeneric = ResourceStrings.GetString(82390056)
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & globalDeviceName & "," & globalDeviceBrand & "," & "MaxLifeToner" & "," & globalDeviceModelId)
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & globalDeviceName & "," & globalDeviceBrand & "," & "Color" & "," & globalColorJobs)
            ReadSnmpSampleRounded(ip, community, version, TimeString, globalDeviceModelId, globalDeviceModelId, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, UsageUnits, ResourceStrings.GetString(82390056), _deviceSerial, globalDeviceBrand)
            Try
                WriteXMLData(ip, community, version, globalGeneric, UsageUnits, globalDeviceBrand, globalDeviceName)
                SaveInventoryReport(_deviceName, _deviceSerial, globalDeviceName, globalGeneric, UsageUnits, globalDeviceBrand, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, ip, String.Empty, globalTDIsystem, globalTDIglobalvar)
            Catch ex As Exception
                _errorLog.Add("-----------------------------")
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - XMLErrorTroubleShoot.Message")
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - Error: " & ex.Message)
                _errorLog.Add("-----------------------------")
                GravaLogError()
            End Try
            Alertas = GetDeviceAlerts(ip, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, globalDeviceBrand, _deviceName, _deviceSerial, globalDeviceModelId)
        Catch eBrott As SnmpSharpNet.SnmpException
            _errorLog.Add("-----------------------------")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - -eBrott.Message")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - Error: " & ip)
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - Error: " & eBrott.Message)
            _errorLog.Add("-----------------------------")
            GravaLogError()
        End Try
    End Sub
    ''' <summary>
    ''' Same steps as PollMonochrome, except that the usage units come from resource 82389023.
    ''' </summary>
    Private Sub PollMonochromeCounters(ByVal ip As String, ByVal community As String, ByVal version As String)
        Try
            Dim globalDeviceBrand, globalDeviceName As String
            Dim globalDeviceModelId As Integer
            Dim UsageUnits, globalGeneric As String
            Dim globalTDIsystem As String = "DevMPS"
            Dim globalTDIglobalvar As String = "Network"
            globalDeviceName = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
            Dim TimeString As String = Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss")
            _reportLines.Clear()
            ' Only this resource id sets this routine apart from the other two monochrome polls.
            UsageUnits = ResourceStrings.GetString(82389023)
            globalDeviceBrand = QueryValueText(ip, community, version, ResourceStrings.GetString(82390088))
            globalDeviceModelId = QueryValueInt(ip, community, version, ResourceStrings.GetString(82387072))
            Dim globalColorJobs As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82390956))
            globalGeneric = ResourceStrings.GetString(82390056)
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & globalDeviceName & "," & globalDeviceBrand & "," & "MaxLifeToner" & "," & globalDeviceModelId)
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & globalDeviceName & "," & globalDeviceBrand & "," & "Color" & "," & globalColorJobs)
            ReadSnmpSampleRounded(ip, community, version, TimeString, globalDeviceModelId, globalDeviceModelId, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, UsageUnits, ResourceStrings.GetString(82390056), _deviceSerial, globalDeviceBrand)
            Try
                WriteXMLData(ip, community, version, globalGeneric, UsageUnits, globalDeviceBrand, globalDeviceName)
                SaveInventoryReport(_deviceName, _deviceSerial, globalDeviceName, globalGeneric, UsageUnits, globalDeviceBrand, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, ip, String.Empty, globalTDIsystem, globalTDIglobalvar)
            Catch ex As Exception
                _errorLog.Add("-----------------------------")
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - XMLErrorTroubleShoot.Message")
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - Error: " & ex.Message)
                _errorLog.Add("-----------------------------")
                GravaLogError()
            End Try
            Alertas = GetDeviceAlerts(ip, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, globalDeviceBrand, _deviceName, _deviceSerial, globalDeviceModelId)
        Catch eBrott As SnmpSharpNet.SnmpException
            _errorLog.Add("-----------------------------")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - -eBrott.Message")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - Error: " & ip)
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - Error: " & eBrott.Message)
            _errorLog.Add("-----------------------------")
            GravaLogError()
        End Try
    End Sub
    ''' <summary>
    ''' Polls toner plus a waste container. Brand is read from resource 82387172 instead of
    ''' 82390088, a waste value from resource 82387688 gets its own row, and a second sample goes
    ''' through ReadSnmpSampleDirect after the rounded toner sample.
    ''' </summary>
    Private Sub PollTonerAndWaste(ByVal ip As String, ByVal community As String, ByVal version As String)
        Try
            Dim globalDeviceBrand As String
            Dim globalDeviceModelId As Integer
            ' usageType plays the role that globalGeneric plays in the monochrome routines and
            ' holds the same resource 82390056 text.
            Dim globalDeviceName, UsageUnits, TimeString, usageType As String
            Dim globalTDIsystem As String = "DevMPS"
            Dim globalTDIglobalvar As String = "Network"
            globalDeviceName = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
            TimeString = Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss")
            _reportLines.Clear()
            UsageUnits = ResourceStrings.GetString(82388999)
            globalDeviceBrand = QueryValueText(ip, community, version, ResourceStrings.GetString(82387172))
            globalDeviceModelId = QueryValueInt(ip, community, version, ResourceStrings.GetString(82387072))
            Dim maxPrinterWasteToner As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82387688))
            usageType = ResourceStrings.GetString(82390056)
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & globalDeviceName & "," & globalDeviceBrand & "," & "MaxLifeToner" & "," & globalDeviceModelId)
            ' No comma literal is placed between the brand, the resource 82437526 text and the
            ' value. Any field separators in this row must come from that resource text.
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & globalDeviceName & "," & globalDeviceBrand & ResourceStrings.GetString(82437526) & maxPrinterWasteToner)
            ReadSnmpSampleRounded(ip, community, version, TimeString, globalDeviceModelId, globalDeviceModelId, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, UsageUnits, ResourceStrings.GetString(82390056), _deviceSerial, globalDeviceBrand)
            ' Like the toner call, this one gets globalDeviceModelId twice and the same
            ' UsageUnits. It differs in the helper used, the three resource strings and the
            ' _dh.Waste_Toner and _dh.Color_Na tags.
            ReadSnmpSampleDirect(ip, community, version, TimeString, globalDeviceModelId, globalDeviceModelId, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, UsageUnits, ResourceStrings.GetString(82390056), _deviceSerial, globalDeviceBrand)
            Try
                WriteXMLData(ip, community, version, usageType, UsageUnits, globalDeviceBrand, globalDeviceName)
                SaveInventoryReport(_deviceName, _deviceSerial, globalDeviceName, usageType, UsageUnits, globalDeviceBrand, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, ip, String.Empty, globalTDIsystem, globalTDIglobalvar)
            Catch ex As Exception
                _errorLog.Add("-----------------------------")
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - XMLErrorTroubleShoot.Message")
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - Error: " & ex.Message)
                _errorLog.Add("-----------------------------")
                GravaLogError()
            End Try
            Alertas = GetDeviceAlerts(ip, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, globalDeviceBrand, _deviceName, _deviceSerial, globalDeviceModelId)
        Catch eBrott As SnmpSharpNet.SnmpException
            _errorLog.Add("-----------------------------")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - -eBrott.Message")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - Error: " & ip)
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - Error: " & eBrott.Message)
            _errorLog.Add("-----------------------------")
            GravaLogError()
        End Try
    End Sub
    ''' <summary>
    ''' Polls a full colour supply set. It first sends one batched Get through its own UdpTarget,
    ''' then reads values again one by one through the query helpers. It derives the black toner
    ''' used, writes six rows and makes eleven ReadSnmpSample calls (toner for four colours, waste,
    ''' four drums, fuser, ADF kit) before the XML, inventory and alert steps.
    ''' </summary>
    Private Sub PollAllSupplies(ByVal ip As String, ByVal community As String, ByVal version As String)
        Try
            Dim globalDeviceBrand As String
            Dim tonerBlackLife As Integer
            Dim globalTDIusageType As String
            Dim usedBlackToner As Integer
            Dim TimeString, globalDeviceName As String
            Dim availableBlackToner As Integer
            Dim usageUnits As String
            ' The OctetString-wrapped community feeds only the batched request below. The query
            ' helpers still receive the raw community and version text.
            Dim communityString As New OctetString(community)
            Dim agentParams As New AgentParameters(communityString)
            ' Here the TDI system value comes from a resource, not the "DevMPS" literal used by
            ' the monochrome routines.
            Dim globalTDIsystem As String = ResourceStrings.GetString(82443000)
            Dim globalTDIglobalvar As String = "Network"
            globalDeviceName = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
            TimeString = Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss")
            _reportLines.Clear()
            ' The version text is matched after trimming and upper-casing, so "version 2 " selects
            ' Ver2. Any other text leaves agentParams.Version as the constructor set it.
            Select Case version.ToUpper.Trim
                Case "VERSION 1"
                    agentParams.Version = SnmpVersion.Ver1
                    Dim pkt As New SnmpV1Packet
                Case "VERSION 2"
                    agentParams.Version = SnmpVersion.Ver2
                    Dim pkt As New SnmpV2Packet
                Case "VERSION 3"
                    agentParams.Version = SnmpVersion.Ver3
                    Dim pkt As New SnmpV3Packet
            End Select
            ' The text address is parsed into SnmpSharpNet's type and then converted to
            ' System.Net.IPAddress, the type the UdpTarget constructor takes.
            Dim Dst As New SnmpSharpNet.IpAddress(ip)
            ' Uses SNMP agent port 161, a 2000 millisecond timeout and one retry.
            Dim target As New SnmpSharpNet.UdpTarget(CType(Dst, System.Net.IPAddress), 161, 2000, 1)
            ' Builds a single Get PDU with seven OIDs: three from resources, one literal, and
            ' three Printer MIB marker-supplies columns (description, maximum capacity, level) for
            ' row 1.2.
            Dim pdu3 As New SnmpSharpNet.Pdu(PduType.Get)
            pdu3.VbList.Add("1.3.6.1.2.1.2.50")
            pdu3.VbList.Add(ResourceStrings.GetString(82390088))
            pdu3.VbList.Add(ResourceStrings.GetString(82387072))
            pdu3.VbList.Add(ResourceStrings.GetString(82390916))
            pdu3.VbList.Add("1.3.6.1.2.1.43.11.1.1.6.1.2")
            pdu3.VbList.Add("1.3.6.1.2.1.43.11.1.1.8.1.2")
            pdu3.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.2")
            Dim pduResult3 As SnmpPacket
            ' If the agent does not answer after the retry, Request throws SnmpException, which
            ' reaches the outer handler and ends the poll. Finally closes the socket either way.
            Try
                pduResult3 = target.Request(pdu3, agentParams)
            Finally
                target.Close()
            End Try
            ' This resource text fills the usage slot of every ReadSnmpSample call and the fifth
            ' argument of WriteXMLData and SaveInventoryReport.
            globalTDIusageType = ResourceStrings.GetString(82389480)
            globalDeviceBrand = QueryValueText(ip, community, version, ResourceStrings.GetString(82387172))
            ' This is the same resource 82387072 that the monochrome routines store as a model id.
            ' Here it serves as the black toner life total.
            tonerBlackLife = QueryValueInt(ip, community, version, ResourceStrings.GetString(82387072))
            availableBlackToner = QueryValueInt(ip, community, version, ResourceStrings.GetString(82390916))
            ' For example, a life of 20000 with 4500 available gives 15500 used. When available
            ' exceeds life, the result is negative, and nothing clamps it.
            usedBlackToner = tonerBlackLife - availableBlackToner
            ' Each of the three values needs its own round trip. They are written out in reverse
            ' order below: value 3, then 2, then 1.
            Dim supplyValue1 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82387216))
            Dim supplyValue2 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82387112))
            Dim supplyValue3 As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82393332))
            usageUnits = ResourceStrings.GetString(82390056)
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & globalDeviceName & "," & globalDeviceBrand & "," & "MaxLifeToner" & "," & tonerBlackLife)
            ' As with the waste row in PollTonerAndWaste, separators must come from the label
            ' resource. The 82443894, 82443870 and 82437485 labels are reused by
            ' PollInkCartridges.
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & globalDeviceName & "," & globalDeviceBrand & ResourceStrings.GetString(82443894) & availableBlackToner)
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & globalDeviceName & "," & globalDeviceBrand & ResourceStrings.GetString(82443870) & usedBlackToner)
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & globalDeviceName & "," & globalDeviceBrand & ResourceStrings.GetString(82379870) & supplyValue3)
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & globalDeviceName & "," & globalDeviceBrand & ResourceStrings.GetString(82380239) & supplyValue2)
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & globalDeviceName & "," & globalDeviceBrand & ResourceStrings.GetString(82437485) & supplyValue1)
            ' Every one of the eleven calls passes tonerBlackLife and usedBlackToner as its
            ' counts, whatever supply it covers. Only the three resource strings and the _dh
            ' supply and colour pair change from call to call.
            ReadSnmpSample(ip, community, version, TimeString, tonerBlackLife, usedBlackToner, _
                                       ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, globalTDIusageType, ResourceStrings.GetString(82390056), _deviceSerial, globalDeviceBrand)
            '
            ReadSnmpSample(ip, community, version, TimeString, tonerBlackLife, usedBlackToner, _
                                       ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, globalTDIusageType, ResourceStrings.GetString(82390056), _deviceSerial, globalDeviceBrand)
            '
            ReadSnmpSample(ip, community, version, TimeString, tonerBlackLife, usedBlackToner, _
                                       ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, globalTDIusageType, ResourceStrings.GetString(82390056), _deviceSerial, globalDeviceBrand)
            '
            ReadSnmpSample(ip, community, version, TimeString, tonerBlackLife, usedBlackToner, _
                                       ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, globalTDIusageType, ResourceStrings.GetString(82390056), _deviceSerial, globalDeviceBrand)
            '
            ReadSnmpSample(ip, community, version, TimeString, tonerBlackLife, usedBlackToner, _
                                       ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, globalTDIusageType, ResourceStrings.GetString(82390056), _deviceSerial, globalDeviceBrand)
            '
            ReadSnmpSample(ip, community, version, TimeString, tonerBlackLife, usedBlackToner, _
                                       ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, globalTDIusageType, ResourceStrings.GetString(82390056), _deviceSerial, globalDeviceBrand)
            '
            ReadSnmpSample(ip, community, version, TimeString, tonerBlackLife, usedBlackToner, _
                                       ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Cyan, globalTDIusageType, ResourceStrings.GetString(82390056), _deviceSerial, globalDeviceBrand)
            '
            ReadSnmpSample(ip, community, version, TimeString, tonerBlackLife, usedBlackToner, _
                                       ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, globalTDIusageType, ResourceStrings.GetString(82390056), _deviceSerial, globalDeviceBrand)
            '
            ReadSnmpSample(ip, community, version, TimeString, tonerBlackLife, usedBlackToner, _
                                       ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, globalTDIusageType, ResourceStrings.GetString(82390056), _deviceSerial, globalDeviceBrand)
            '
            ReadSnmpSample(ip, community, version, TimeString, tonerBlackLife, usedBlackToner, _
                                       ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Fuser, _dh.Color_Na, globalTDIusageType, ResourceStrings.GetString(82390056), _deviceSerial, globalDeviceBrand)
            '
            ReadSnmpSample(ip, community, version, TimeString, tonerBlackLife, usedBlackToner, _
                                       ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.ADF_Maintenance_Kit, _dh.Color_Na, globalTDIusageType, ResourceStrings.GetString(82390056), _deviceSerial, globalDeviceBrand)
            Try
                ' usageUnits holds the resource 82390056 text and sits in the same fourth slot as
                ' globalGeneric in the monochrome routines. globalTDIusageType fills the fifth
                ' slot.
                WriteXMLData(ip, community, version, usageUnits, globalTDIusageType, globalDeviceBrand, globalDeviceName)
                SaveInventoryReport(_deviceName, _deviceSerial, globalDeviceName, usageUnits, globalTDIusageType, globalDeviceBrand, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, ip, String.Empty, globalTDIsystem, globalTDIglobalvar)
            Catch ex As Exception
                _errorLog.Add("-----------------------------")
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - XMLErrorTroubleShoot.Message")
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - Error: " & ex.Message)
                _errorLog.Add("-----------------------------")
                GravaLogError()
            End Try
            Alertas = GetDeviceAlerts(ip, community, version)
            ' tonerBlackLife goes in the slot where the other routines pass the model id. Both
            ' come from the same resource 82387072 query.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, globalDeviceBrand, _deviceName, _deviceSerial, tonerBlackLife)
        Catch eBrott As SnmpSharpNet.SnmpException
            _errorLog.Add("-----------------------------")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - -eBrott.Message")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - Error: " & ip)
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - Error: " & eBrott.Message)
            _errorLog.Add("-----------------------------")
            GravaLogError()
        End Try
    End Sub
    ''' <summary>
    ''' Polls an ink device. It reads brand from resource 82387537, three detail strings and one
    ''' integer counter. It writes four rows, three of which carry a fixed 0, and makes six
    ''' ReadSnmpSample calls for ink and waste ink. It is the only routine here that fills the
    ''' detail slots of SaveInventoryReport.
    ''' </summary>
    Private Sub PollInkCartridges(ByVal ip As String, ByVal community As String, ByVal version As String)
        Try
            Dim mono_clicks As Integer
            Dim globalDeviceBrand, globalTDIusageType, globalDeviceName, TimeString, printer_m_type, deviceType, usageUnits As String
            Dim communityString As New OctetString(community)
            Dim agentParams As New AgentParameters(communityString)
            Dim globalTDIsystem As String = ResourceStrings.GetString(82443000)
            ' Unlike the other routines, the global variable value comes from a resource instead
            ' of the "Network" literal.
            Dim globalTDIglobalvar As String = ResourceStrings.GetString(82393357)
            globalDeviceName = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
            TimeString = Format(DateTime.Now, "dd/MM/yyyy HH:mm:ss")
            _reportLines.Clear()
            globalTDIusageType = ResourceStrings.GetString(82389459)
            globalDeviceBrand = QueryValueText(ip, community, version, ResourceStrings.GetString(82387537))
            ' The three details reach SaveInventoryReport out of order: deviceDetail1 is the
            ' seventh argument, deviceDetail3 the eighth and deviceDetail2 the thirteenth, so keep
            ' the positions when editing either side.
            Dim deviceDetail1 As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82390491))
            Dim deviceDetail2 As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82439233))
            Dim deviceDetail3 As String = QueryValueText(ip, community, version, ResourceStrings.GetString(82442456))
            deviceType = String.Empty
            printer_m_type = String.Empty
            ' printer_m_type stays empty unless deviceType equals one of these resource strings.
            ' If none match, SaveInventoryReport receives an empty string.
            Select Case deviceType
                Case ResourceStrings.GetString(82437027)
                    printer_m_type = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    printer_m_type = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    printer_m_type = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    printer_m_type = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    printer_m_type = ResourceStrings.GetString(82436943)
            End Select
            ' This one counter fills the MaxLifeToner row, both count arguments of every sample
            ' call and the last argument of the event lookup.
            mono_clicks = QueryValueInt(ip, community, version, ResourceStrings.GetString(82439498))
            usageUnits = ResourceStrings.GetString(82390056)
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & globalDeviceName & "," & globalDeviceBrand & "," & "MaxLifeToner" & "," & mono_clicks)
            ' These rows use the same label resources as the available, used and supply-value-1
            ' rows in PollAllSupplies, but with a literal 0 that concatenation renders as "0".
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & globalDeviceName & "," & globalDeviceBrand & ResourceStrings.GetString(82443894) & 0)
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & globalDeviceName & "," & globalDeviceBrand & ResourceStrings.GetString(82443870) & 0)
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & globalDeviceName & "," & globalDeviceBrand & ResourceStrings.GetString(82437485) & 0)
            ' The resource triples are the same ones PollAllSupplies uses, but some are paired
            ' with different colour tags. For example, the 82437954 triple is tagged Yellow here
            ' and Magenta there, so the pairing is set per routine.
            ReadSnmpSample(ip, community, version, TimeString, mono_clicks, mono_clicks, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Ink_Cartridge, _dh.Color_Black_MB1, globalTDIusageType, ResourceStrings.GetString(82390056), _deviceSerial, globalDeviceBrand)
            ReadSnmpSample(ip, community, version, TimeString, mono_clicks, mono_clicks, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Ink_Cartridge, _dh.Color_Black, globalTDIusageType, ResourceStrings.GetString(82390056), _deviceSerial, globalDeviceBrand)
            ReadSnmpSample(ip, community, version, TimeString, mono_clicks, mono_clicks, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Ink_Cartridge, _dh.Color_Yellow, globalTDIusageType, ResourceStrings.GetString(82390056), _deviceSerial, globalDeviceBrand)
            ReadSnmpSample(ip, community, version, TimeString, mono_clicks, mono_clicks, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Ink_Cartridge, _dh.Color_Magenta, globalTDIusageType, ResourceStrings.GetString(82390056), _deviceSerial, globalDeviceBrand)
            ReadSnmpSample(ip, community, version, TimeString, mono_clicks, mono_clicks, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Ink_Cartridge, _dh.Color_Cyan, globalTDIusageType, ResourceStrings.GetString(82390056), _deviceSerial, globalDeviceBrand)
            ReadSnmpSample(ip, community, version, TimeString, mono_clicks, mono_clicks, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Waste_Ink, _dh.Color_Na, globalTDIusageType, ResourceStrings.GetString(82390056), _deviceSerial, globalDeviceBrand)
            Try
                WriteXMLData(ip, community, version, usageUnits, globalTDIusageType, globalDeviceBrand, globalDeviceName)
                ' In this call, printer_m_type and the three details fill slots that the other
                ' routines leave empty.
                SaveInventoryReport(_deviceName, _deviceSerial, globalDeviceName, usageUnits, globalTDIusageType, globalDeviceBrand, deviceDetail1, deviceDetail3, printer_m_type, String.Empty, String.Empty, ip, deviceDetail2, globalTDIsystem, globalTDIglobalvar)
            Catch ex As Exception
                _errorLog.Add("-----------------------------")
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - XMLErrorTroubleShoot.Message")
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - Error: " & ex.Message)
                _errorLog.Add("-----------------------------")
                GravaLogError()
            End Try
            Alertas = GetDeviceAlerts(ip, community, version)
            ' mono_clicks takes the slot that holds the model id in the monochrome routines.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, globalDeviceBrand, _deviceName, _deviceSerial, mono_clicks)
        Catch eBrott As SnmpSharpNet.SnmpException
            _errorLog.Add("-----------------------------")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - -eBrott.Message")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - Error: " & ip)
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & " - Error: " & eBrott.Message)
            _errorLog.Add("-----------------------------")
            GravaLogError()
        End Try
    End Sub
#End Region
End Class
