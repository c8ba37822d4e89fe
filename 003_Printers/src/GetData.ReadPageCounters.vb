' Polls one network printer over SNMP and turns the replies into report lines, saved counter and
' consumable records, XML and CSV output, and alert data. There are five routines, and each one
' covers a different kind of device. Each follows the same sequence: clear the shared _reportLines
' list, read text and integer values through QueryValueText and QueryValueInt, append formatted
' rows, pass counters or consumable readings to the saving helpers, write the XML and inventory
' CSV, and finally fetch device alerts and events into the Alertas and Eventos fields. Because
' every routine clears _reportLines first, the list only ever holds the rows of the routine that
' ran last. An SnmpException anywhere in a routine ends that routine in its outer handler, which
' writes a framed, timestamped entry to _errorLog and flushes it with GravaLogError.
Imports System.IO
Imports System.Text
Imports System.Data
Imports SnmpSharpNet
Imports TorneRo.Resources.Library.Util

Partial Public Class GetData

#Region "ReadPageCounters"
    ''' <summary>
    ''' Sends one Get for two identifiers and takes the device info from the second binding of that
    ''' response. It then reads a total and a partial counter, reports all three values and saves
    ''' the total with the black toner level.
    ''' </summary>
    Private Sub ReadPageCounters(ByVal Ip As String, ByVal Community As String, ByVal Version As String)

        ' The outer handler only catches SnmpException, so any other exception type raised outside
        ' the inner file-write block (a late-binding failure, an overflow in a subtraction, an
        ' error inside a helper) leaves this method and reaches the caller.
        Try

            Dim DeviceInfo As String
            Dim DateTime_Now As String
            Dim Parameters As AgentParameters
            Dim Result As Object
            Dim countTotal As Integer
            Dim RequestPdu As Pdu
            Dim ModelName As String
            Dim countPartial As Integer
            Dim countDifference As Integer
            Dim ManagementVersion As String

            ' The community string is the only credential placed in the agent parameters. The
            ' protocol version is added to them further down, based on the Version argument.
            Dim OctetOwnerString As New OctetString(Community)
            Parameters = New AgentParameters(OctetOwnerString)
            ' Each routine passes its own pair of tags as the last two arguments of
            ' SaveInventoryReport. Keep the pair together when copying this code to a new device
            ' type.
            Dim CsvTag1 As String = ResourceStrings.GetString(82443000)
            Dim CsvTag2 As String = ResourceStrings.GetString(82437233)

            ' The timestamp is taken once, before any network traffic, so every report row, the
            ' XML data and the CSV row carry the same time even though the queries below take a
            ' while.
            DateTime_Now = Format(Now, ResourceStrings.GetString(82439080))

            ' Clearing first keeps rows from the previously polled device out of this device's
            ' report.
            _reportLines.Clear()

            ' The argument is upper-cased and trimmed before comparison, so it only matches when
            ' the resource values use that same normalized form. A value that matches no case
            ' leaves Parameters.Version at its default and Result unset, and the request is still
            ' sent.
            Select Case Version.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    Parameters.Version = SnmpVersion.Ver1
                    ' In this routine, the packet object created in the Select is replaced by the
                    ' Request result before anything reads Result.
                    Result = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    Parameters.Version = SnmpVersion.Ver2
                    Result = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    Parameters.Version = SnmpVersion.Ver3
                    Result = New SnmpV3Packet()
            End Select

            Dim Agent As New SnmpSharpNet.IpAddress(Ip)
            ' SnmpSharpNet's UdpTarget arguments are the agent address, UDP port 161, a 2000 ms
            ' timeout and one retry. A silent device therefore costs roughly two timeouts before
            ' Request gives up.
            Dim Target As New UdpTarget(CType(Agent, System.Net.IPAddress), 161, 2000, 1)
            RequestPdu = New Pdu(PduType.Get)
            RequestPdu.VbList.Add(ResourceStrings.GetString(82386066))
            ' The order of these two Add calls matters: the property chain below reads the binding
            ' at index 1, which is the identifier added on this line.
            RequestPdu.VbList.Add(ResourceStrings.GetString(82387172))
            Try
                ' Result now holds the response packet returned by Request, and the CallByName
                ' chain below reads from it.
                Result = Target.Request(RequestPdu, Parameters)
            Finally
                ' Closing in Finally releases the UDP socket even when Request throws. The
                ' exception then continues to the outer handler.
                Target.Close()
            End Try

            ' The model name comes from a fixed resource string rather than from the device, so
            ' every device handled by this routine reports the same model.
            ModelName = ResourceStrings.GetString(82386683)

            ' Three late-bound property reads walk from the response object to a value, and the
            ' middle read takes the index 1 argument. A response of a different shape makes
            ' CallByName fail with an error that the SnmpException handler does not catch.
            DeviceInfo = CallByName(CallByName(CallByName(Result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' Each counter comes from its own QueryValueInt call with the same address, community
            ' and version. The values can therefore come from separate exchanges a moment apart.
            countTotal = QueryValueInt(Ip, Community, Version, ResourceStrings.GetString(82388216))
            countPartial = QueryValueInt(Ip, Community, Version, ResourceStrings.GetString(82388190))
            ' Example: a total of 15000 and a partial of 3200 give 11800. If the partial count
            ' exceeds the total, the result is negative.
            countDifference = countTotal - countPartial

            ManagementVersion = ResourceStrings.GetString(82390056)

            ' Each row is built as name, separator, serial, separator, timestamp, separator,
            ' device info, then a label resource directly followed by the number. Nothing is
            ' inserted between the device info and the label, so the label text supplies any
            ' separation the row needs.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Now & ResourceStrings.GetString(82438990) & DeviceInfo & ResourceStrings.GetString(82436922) & CStr(countTotal))

            ' This row has the same layout as the previous one but uses a different label key, so
            ' rows can only be told apart by their label.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Now & ResourceStrings.GetString(82438990) & DeviceInfo & ResourceStrings.GetString(82443894) & CStr(countPartial))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Now & ResourceStrings.GetString(82438990) & DeviceInfo & ResourceStrings.GetString(82443870) & CStr(countDifference))

            ' Saving happens before the file writes, so the toner record persists even if XML or CSV
            ' output fails.
            QueryPrinterCountersWithFallback(Ip, Community, Version, ModelName, DeviceInfo, countTotal, countDifference)

            ' The toner record is already saved before this block, so a failed XML or CSV write is
            ' logged without undoing the save. The alert step below still runs if it fails.
            Try

                'WRITE XML FILE
                WriteXMLData(Ip, Community, Version, ManagementVersion, ModelName, DeviceInfo, DateTime_Now)

                ' SaveInventoryReport takes its fields by position. This call leaves empty the slots
                ' that ReadDeviceStatus fills with its extra text values and status text.
                SaveInventoryReport(_deviceName, _deviceSerial, DateTime_Now, ManagementVersion, ModelName, DeviceInfo, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, Ip, String.Empty, CsvTag1, CsvTag2)

            Catch ex As System.Exception

                ' The error entry is framed by the same resource line before and after. Each inner
                ' line is prefixed with the current time in the format used for DateTime_Now.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError is called right after each framed block is added, so a file-write
                ' failure is flushed before the alert step runs.
                GravaLogError()

            End Try

            'DEVICE ALERTS
            Alertas = Me.GetDeviceAlerts(Ip, Community, Version)

            ' The event reader receives the device info and total counter gathered above. If the
            ' earlier reads throw, this call is never reached.
            Eventos = Me._deviceEvents.GetDeviceAlerts(Ip, Community, Version, DeviceInfo, Me._deviceName, Me._deviceSerial, countTotal)

        Catch exsnmp As SnmpSharpNet.SnmpException

            ' This handler also records the IP address, which the file-write handler does not, so
            ' SNMP failures can be traced back to a device in the log.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ip)
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exsnmp.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' After logging, the method returns normally. The caller cannot tell a failed poll
            ' from a successful one except through the error log.
            GravaLogError()

        End Try

    End Sub
#End Region

#Region "ReadConsumableLevels"
    ''' <summary>
    ''' Reads a device's total and three further counters, then records five consumables through
    ''' ReadSnmpSampleRounded, passing the total as both counter arguments each time. Unlike
    ''' ReadPageCounters and ReadCopyCounters, this routine does not call
    ''' QueryPrinterCountersWithFallback. It shares the same file-write and alert steps.
    ''' </summary>
    Private Sub ReadConsumableLevels(ByVal Ip As String, ByVal Community As String, ByVal Version As String)

        Try

            Dim DeviceInfo As String
            Dim countTotal As Integer
            Dim ModelName As String
            Dim DateTime_Now As String
            Dim RequestPdu As Pdu
            Dim DateStamp As String
            Dim Parameters As AgentParameters
            Dim Result As Object
            Dim ManagementVersion As String

            Dim OctetOwnerString As New OctetString(Community)
            Parameters = New AgentParameters(OctetOwnerString)
            ' This routine uses a different tag pair from ReadPageCounters for the inventory CSV.
            Dim CsvTag1 As String = ResourceStrings.GetString(82439336)
            Dim CsvTag2 As String = ResourceStrings.GetString(82439333)

            DateTime_Now = Format(Now, ResourceStrings.GetString(82439080))
            ' DateStamp uses a separate format from DateTime_Now. It is only passed to the
            ' consumable readings, while the report rows and files use DateTime_Now.
            DateStamp = Format(Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            Select Case Version.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    Parameters.Version = SnmpVersion.Ver1
                    Result = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    Parameters.Version = SnmpVersion.Ver2
                    Result = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    Parameters.Version = SnmpVersion.Ver3
                    Result = New SnmpV3Packet()
            End Select

            Dim Agent As New SnmpSharpNet.IpAddress(Ip)
            Dim Target As New UdpTarget(CType(Agent, System.Net.IPAddress), 161, 2000, 1)
            RequestPdu = New Pdu(PduType.Get)
            ' This request carries five identifiers. The first two are the same as those in
            ' ReadPageCounters.
            RequestPdu.VbList.Add(ResourceStrings.GetString(82386066))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82387172))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82387596))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82387112))
            RequestPdu.VbList.Add(ResourceStrings.GetString(82387072))
            Try
                ' The response is not stored. If the agent fails to answer and Request throws an
                ' SnmpException, none of the queries or writes below run.
                Target.Request(RequestPdu, Parameters)
            Finally
                Target.Close()
            End Try

            ModelName = ResourceStrings.GetString(82386637)

            ' The device info is queried again with the same identifier as the second binding sent
            ' above, rather than read from that response.
            DeviceInfo = QueryValueText(Ip, Community, Version, ResourceStrings.GetString(82387172))

            ' The total uses the same identifier as the third binding in the request above, but is
            ' fetched by its own query.
            countTotal = QueryValueInt(Ip, Community, Version, ResourceStrings.GetString(82387596))
            Dim countSecondary As Integer = QueryValueInt(Ip, Community, Version, ResourceStrings.GetString(82388052))
            Dim countTertiary As Integer = QueryValueInt(Ip, Community, Version, ResourceStrings.GetString(82393161))
            Dim countQuaternary As Integer = QueryValueInt(Ip, Community, Version, ResourceStrings.GetString(82387648))

            ManagementVersion = ResourceStrings.GetString(82390056)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Now & ResourceStrings.GetString(82438990) & DeviceInfo & ResourceStrings.GetString(82436922) & CStr(countTotal))

            ' The rows are written in the order total, tertiary, secondary, quaternary, which is
            ' not the order in which the values were read. Anything that reads rows by position
            ' depends on this order.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Now & ResourceStrings.GetString(82438990) & DeviceInfo & ResourceStrings.GetString(82379870) & CStr(countTertiary))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Now & ResourceStrings.GetString(82438990) & DeviceInfo & ResourceStrings.GetString(82380239) & CStr(countSecondary))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Now & ResourceStrings.GetString(82438990) & DeviceInfo & ResourceStrings.GetString(82437485) & CStr(countQuaternary))

            ' Each consumable call passes three resource keys, a consumable kind and a colour from
            ' _dh, plus the model, management version, serial and device info. The total is passed
            ' twice, in both counter positions.
            ReadSnmpSampleRounded(Ip, Community, Version, DateStamp, countTotal, countTotal, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, ModelName, ResourceStrings.GetString(82390056), _deviceSerial, DeviceInfo)
            ' This call and the fuser and ADF kit calls below use _dh.Color_Na, while toner and
            ' drum use black.
            ReadSnmpSampleRounded(Ip, Community, Version, DateStamp, countTotal, countTotal, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, ModelName, ResourceStrings.GetString(82390056), _deviceSerial, DeviceInfo)
            ReadSnmpSampleRounded(Ip, Community, Version, DateStamp, countTotal, countTotal, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Drum_Photoconductor, _dh.Color_Black, ModelName, ResourceStrings.GetString(82390056), _deviceSerial, DeviceInfo)
            ReadSnmpSampleRounded(Ip, Community, Version, DateStamp, countTotal, countTotal, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Fuser, _dh.Color_Na, ModelName, ResourceStrings.GetString(82390056), _deviceSerial, DeviceInfo)
            ReadSnmpSampleRounded(Ip, Community, Version, DateStamp, countTotal, countTotal, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.ADF_Maintenance_Kit, _dh.Color_Na, ModelName, ResourceStrings.GetString(82390056), _deviceSerial, DeviceInfo)

            ' Only the file writes are guarded here. As in ReadPageCounters, the alert step below
            ' runs even when XML or CSV output failed, and an SNMP error there still reaches the
            ' outer handler.
            Try

                'WRITE XML FILE
                WriteXMLData(Ip, Community, Version, ManagementVersion, ModelName, DeviceInfo, DateTime_Now)

                ' The extra text and status slots are left empty here. Only ReadDeviceStatus fills
                ' them.
                SaveInventoryReport(_deviceName, _deviceSerial, DateTime_Now, ManagementVersion, ModelName, DeviceInfo, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, Ip, String.Empty, CsvTag1, CsvTag2)

            Catch ex As System.Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            'DEVICE ALERTS
            Alertas = Me.GetDeviceAlerts(Ip, Community, Version)

            ' The total passed to the event reader is the one used for the consumable readings
            ' above.
            Eventos = Me._deviceEvents.GetDeviceAlerts(Ip, Community, Version, DeviceInfo, Me._deviceName, Me._deviceSerial, countTotal)

        Catch exsnmp As SnmpSharpNet.SnmpException

            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ip)
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exsnmp.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub
#End Region

#Region "ReadCopyCounters"
    ''' <summary>
    ''' Reads two counter pairs and a further counter, derives the difference within each pair, and
    ''' saves the first total and its difference through QueryPrinterCountersWithFallback. Its file
    ''' and alert steps are the same as in the other routines.
    ''' </summary>
    Private Sub ReadCopyCounters(ByVal Ip As String, ByVal Community As String, ByVal Version As String)

        Try

            Dim DeviceInfo As String
            Dim DateTime_Now As String
            Dim Parameters As AgentParameters
            Dim countTotal As Integer
            Dim RequestPdu As Pdu
            Dim ModelName As String
            Dim Result As Object
            Dim countPartial As Integer
            Dim countDifference As Integer
            Dim countSecondary As Integer
            Dim countSecondaryPartial As Integer
            Dim ManagementVersion As String

            Dim OctetOwnerString As New OctetString(Community)
            Parameters = New AgentParameters(OctetOwnerString)
            Dim CsvTag1 As String = ResourceStrings.GetString(82443000)
            Dim CsvTag2 As String = ResourceStrings.GetString(82439333)

            DateTime_Now = Format(Now, ResourceStrings.GetString(82439080))

            _reportLines.Clear()

            Select Case Version.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    Parameters.Version = SnmpVersion.Ver1
                    Result = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    Parameters.Version = SnmpVersion.Ver2
                    Result = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    Parameters.Version = SnmpVersion.Ver3
                    Result = New SnmpV3Packet()
            End Select

            Dim Agent As New SnmpSharpNet.IpAddress(Ip)
            Dim Target As New UdpTarget(CType(Agent, System.Net.IPAddress), 161, 2000, 1)
            RequestPdu = New Pdu(PduType.Get)
            RequestPdu.VbList.Add(ResourceStrings.GetString(82386066))
            ' The second identifier in this probe is different from the one sent by
            ' ReadPageCounters and ReadConsumableLevels.
            RequestPdu.VbList.Add(ResourceStrings.GetString(82390088))
            Try
                Target.Request(RequestPdu, Parameters)
            Finally
                Target.Close()
            End Try

            ModelName = ResourceStrings.GetString(82383292)

            ' The device info comes from a different identifier than the one in the probe request,
            ' and ReadTonerLevels queries the same identifier.
            DeviceInfo = QueryValueText(Ip, Community, Version, ResourceStrings.GetString(82387537))

            countTotal = QueryValueInt(Ip, Community, Version, ResourceStrings.GetString(82387596))
            countPartial = QueryValueInt(Ip, Community, Version, ResourceStrings.GetString(82388094))
            ' The difference is computed with checked Integer subtraction. A total of 40000 and a
            ' partial of 12500 give 27500.
            countDifference = countTotal - countPartial

            countSecondary = QueryValueInt(Ip, Community, Version, ResourceStrings.GetString(82388052))
            countSecondaryPartial = QueryValueInt(Ip, Community, Version, ResourceStrings.GetString(82387831))
            ' The second pair is derived the same way. A secondary count of 9000 and a secondary
            ' partial of 1500 give 7500. This difference only appears in the report rows.
            Dim countSecondaryDifference As Integer = countSecondary - countSecondaryPartial

            ' The quaternary counter uses the same identifier as in ReadConsumableLevels and
            ' ReadDeviceStatus, and its row uses the same label key in all three.
            Dim countQuaternary As Integer = QueryValueInt(Ip, Community, Version, ResourceStrings.GetString(82387648))

            ManagementVersion = ResourceStrings.GetString(82390056)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Now & ResourceStrings.GetString(82438990) & DeviceInfo & ResourceStrings.GetString(82436922) & CStr(countTotal))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Now & ResourceStrings.GetString(82438990) & DeviceInfo & ResourceStrings.GetString(82443894) & CStr(countPartial))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Now & ResourceStrings.GetString(82438990) & DeviceInfo & ResourceStrings.GetString(82443870) & CStr(countDifference))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Now & ResourceStrings.GetString(82438990) & DeviceInfo & ResourceStrings.GetString(82380239) & CStr(countSecondary))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Now & ResourceStrings.GetString(82438990) & DeviceInfo & ResourceStrings.GetString(82380222) & CStr(countSecondaryPartial))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Now & ResourceStrings.GetString(82438990) & DeviceInfo & ResourceStrings.GetString(82380196) & CStr(countSecondaryDifference))

            ' Seven rows are produced here, in the same order as the values were computed: primary
            ' pair and difference, then secondary pair and difference, then the quaternary count.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Now & ResourceStrings.GetString(82438990) & DeviceInfo & ResourceStrings.GetString(82437485) & CStr(countQuaternary))

            ' Only the total is saved, in the toner record. The differences and the secondary pair
            ' reach the report lines only.
            QueryPrinterCountersWithFallback(Ip, Community, Version, ModelName, DeviceInfo, countTotal, countDifference)

            ' As in the other routines, only the XML and CSV writes are guarded. Everything before
            ' this point has already been saved whether or not they succeed.
            Try

                'WRITE XML FILE
                WriteXMLData(Ip, Community, Version, ManagementVersion, ModelName, DeviceInfo, DateTime_Now)

                SaveInventoryReport(_deviceName, _deviceSerial, DateTime_Now, ManagementVersion, ModelName, DeviceInfo, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, Ip, String.Empty, CsvTag1, CsvTag2)

            Catch ex As System.Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            'DEVICE ALERTS
            Alertas = Me.GetDeviceAlerts(Ip, Community, Version)

            Eventos = Me._deviceEvents.GetDeviceAlerts(Ip, Community, Version, DeviceInfo, Me._deviceName, Me._deviceSerial, countTotal)

        Catch exsnmp As SnmpSharpNet.SnmpException

            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ip)
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exsnmp.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub
#End Region

#Region "ReadTonerLevels"
    ''' <summary>
    ''' Reads the device info and a single total, then records toner and drum readings through
    ''' ReadSnmpSampleRounded. No probe request is sent first, so an unreachable device is first
    ''' detected by QueryValueText raising an SnmpException.
    ''' </summary>
    Private Sub ReadTonerLevels(ByVal Ip As String, ByVal Community As String, ByVal Version As String)

        Try

            Dim DeviceInfo As String
            Dim countTotal As Integer
            Dim ModelName As String
            Dim DateTime_Now As String
            Dim DateStamp As String
            Dim ManagementVersion As String

            Dim CsvTag1 As String = ResourceStrings.GetString(82439336)
            Dim CsvTag2 As String = ResourceStrings.GetString(82439333)

            DateTime_Now = Format(Now, ResourceStrings.GetString(82439080))
            DateStamp = Format(Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            ModelName = ResourceStrings.GetString(82383243)

            ' The device info comes from the same identifier that ReadCopyCounters uses for its
            ' device info.
            DeviceInfo = QueryValueText(Ip, Community, Version, ResourceStrings.GetString(82387537))

            countTotal = QueryValueInt(Ip, Community, Version, ResourceStrings.GetString(82387596))

            ManagementVersion = ResourceStrings.GetString(82390056)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Now & ResourceStrings.GetString(82438990) & DeviceInfo & ResourceStrings.GetString(82436922) & CStr(countTotal))

            ' Only one report row is added before these readings, so the report for this routine
            ' holds the total alone.
            ReadSnmpSampleRounded(Ip, Community, Version, DateStamp, countTotal, countTotal, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, ModelName, ResourceStrings.GetString(82390056), _deviceSerial, DeviceInfo)
            ' The three resource keys in this call are the same ones that ReadConsumableLevels
            ' passes for its waste toner reading, combined here with the drum kind and black
            ' colour.
            ReadSnmpSampleRounded(Ip, Community, Version, DateStamp, countTotal, countTotal, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, ModelName, ResourceStrings.GetString(82390056), _deviceSerial, DeviceInfo)

            Try

                'WRITE XML FILE
                WriteXMLData(Ip, Community, Version, ManagementVersion, ModelName, DeviceInfo, DateTime_Now)

                ' The status and extra-info slots are left empty, as in the other counter
                ' routines.
                SaveInventoryReport(_deviceName, _deviceSerial, DateTime_Now, ManagementVersion, ModelName, DeviceInfo, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, Ip, String.Empty, CsvTag1, CsvTag2)

            Catch ex As System.Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            'DEVICE ALERTS
            Alertas = Me.GetDeviceAlerts(Ip, Community, Version)

            Eventos = Me._deviceEvents.GetDeviceAlerts(Ip, Community, Version, DeviceInfo, Me._deviceName, Me._deviceSerial, countTotal)

        Catch exsnmp As SnmpSharpNet.SnmpException

            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ip)
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exsnmp.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub
#End Region

#Region "ReadDeviceStatus"
    ''' <summary>
    ''' Reads three extra text values and a status code, maps the code to a status text, reads four
    ''' counters, and saves the total. It is the only routine that fills the extra-info and status
    ''' slots of the inventory CSV.
    ''' </summary>
    Private Sub ReadDeviceStatus(ByVal Ip As String, ByVal Community As String, ByVal Version As String)

        Try

            Dim DeviceInfo As String
            Dim DateTime_Now As String
            Dim StatusText As String
            Dim StatusCode As String
            Dim countTotal As Integer
            Dim ModelName As String
            Dim ManagementVersion As String

            Dim OctetOwnerString As New OctetString(Community)
            Dim Parameters As New AgentParameters(OctetOwnerString)
            Dim CsvTag1 As String = ResourceStrings.GetString(82439336)
            Dim CsvTag2 As String = ResourceStrings.GetString(82437233)

            DateTime_Now = Format(Now, ResourceStrings.GetString(82439080))

            _reportLines.Clear()

            ModelName = ResourceStrings.GetString(82386613)

            DeviceInfo = QueryValueText(Ip, Community, Version, ResourceStrings.GetString(82387172))
            ' Each text value comes from a separate QueryValueText call. An SnmpException in any
            ' of them skips every later step, including saving and file output.
            Dim ExtraInfo1 As String = QueryValueText(Ip, Community, Version, ResourceStrings.GetString(82390491))
            Dim ExtraInfo2 As String = QueryValueText(Ip, Community, Version, ResourceStrings.GetString(82439233))
            Dim ExtraInfo3 As String = QueryValueText(Ip, Community, Version, ResourceStrings.GetString(82442456))
            ' The status code is compared as text, so its exact string form, including case and
            ' any padding, must equal one of the resource keys below for it to match.
            StatusCode = QueryValueText(Ip, Community, Version, ResourceStrings.GetString(82442432))

            ' The status text starts empty so that an unrecognized code still produces a defined,
            ' empty status slot in the CSV instead of an unassigned variable.
            StatusText = String.Empty

            ' Five codes each map to one status text. Any other code, including an empty reply,
            ' leaves StatusText empty.
            Select Case StatusCode
                Case ResourceStrings.GetString(82437027)
                    StatusText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    StatusText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    StatusText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    StatusText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    StatusText = ResourceStrings.GetString(82436943)
            End Select

            ' The total and the next counter use the same identifiers as the total and partial in
            ' ReadPageCounters, but no difference is computed from them here.
            countTotal = QueryValueInt(Ip, Community, Version, ResourceStrings.GetString(82388216))
            Dim countSecondary As Integer = QueryValueInt(Ip, Community, Version, ResourceStrings.GetString(82388190))
            Dim countTertiary As Integer = QueryValueInt(Ip, Community, Version, ResourceStrings.GetString(82388148))
            Dim countQuaternary As Integer = QueryValueInt(Ip, Community, Version, ResourceStrings.GetString(82387648))

            ManagementVersion = ResourceStrings.GetString(82390056)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Now & ResourceStrings.GetString(82438990) & DeviceInfo & ResourceStrings.GetString(82436922) & CStr(countTotal))

            ' These three rows use label keys that differ from those in the other routines, even
            ' for counters read from identifiers that other routines also use.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Now & ResourceStrings.GetString(82438990) & DeviceInfo & ResourceStrings.GetString(82437526) & CStr(countSecondary))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Now & ResourceStrings.GetString(82438990) & DeviceInfo & ResourceStrings.GetString(82437538) & CStr(countTertiary))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTime_Now & ResourceStrings.GetString(82438990) & DeviceInfo & ResourceStrings.GetString(82437485) & CStr(countQuaternary))

            ' The total is passed in both counter positions, while ReadPageCounters and
            ' ReadCopyCounters pass the computed difference as the second value.
            QueryPrinterCountersWithFallback(Ip, Community, Version, ModelName, DeviceInfo, countTotal, countTotal)

            Try

                'WRITE XML FILE
                WriteXMLData(Ip, Community, Version, ManagementVersion, ModelName, DeviceInfo, DateTime_Now)

                ' The slots are filled by position and not in numeric order: ExtraInfo1 and
                ' ExtraInfo3 go into the two slots after the device info, StatusText into the
                ' third, and ExtraInfo2 into the slot after the IP address. The two slots after
                ' StatusText stay empty.
                SaveInventoryReport(_deviceName, _deviceSerial, DateTime_Now, ManagementVersion, ModelName, DeviceInfo, ExtraInfo1, ExtraInfo3, StatusText, String.Empty, String.Empty, Ip, ExtraInfo2, CsvTag1, CsvTag2)

            Catch ex As System.Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            'DEVICE ALERTS
            Alertas = Me.GetDeviceAlerts(Ip, Community, Version)

            ' As in the other routines, the alert and event readers run after the file writes,
            ' whether or not those writes succeeded, and only if no SnmpException was raised
            ' earlier.
            Eventos = Me._deviceEvents.GetDeviceAlerts(Ip, Community, Version, DeviceInfo, Me._deviceName, Me._deviceSerial, countTotal)

        Catch exsnmp As SnmpSharpNet.SnmpException

            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ip)
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exsnmp.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub
#End Region

End Class
