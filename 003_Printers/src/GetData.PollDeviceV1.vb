' Polls one device over SNMP and turns its page counters into labelled lines in _reportLines, then
' passes supply readings, XML output, an inventory record and alert lookups on to other members of
' GetData. Each of the three poll methods has the same shape. It builds AgentParameters from the
' community and the version text, sends one Get request through a UdpTarget that is closed in a
' Finally, and then reads each value again with its own QueryValueText or QueryValueInt call. Each
' method clears _reportLines first, and every line starts with _deviceName and _deviceSerial, so
' both must be set before a call. Only an SnmpException is caught around a whole method; it is
' written to _errorLog and flushed by GravaLogError, while other exceptions leave the method.
Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData


  ''' <summary>
  ''' Reads the info text, the model, total and partial page counts and three more counters, and
  ''' writes them as report lines. Two of those counters are written only for one device name. It
  ''' then reads eleven supply samples through ReadSnmpSample before saving and collecting alerts.
  ''' </summary>
  Private Sub PollDeviceV1(ByVal hostAddress As String, ByVal community As String, ByVal versionText As String)
    ' Everything up to the alert calls is inside this Try, so an SnmpException at any step skips
    ' all later steps, including the save and the alerts.
    Try
      Dim deviceModel As String
      Dim deviceInfo As String
      Dim totalPages As Integer
      Dim remainderPages As Integer
      Dim dateText As String
      Dim timestamp As String
      Dim request As Pdu
      Dim agentParams As SnmpSharpNet.AgentParameters
      Dim versionKey As String
      Dim partialPages As Integer
      Dim sourceTag As String
      ' The community string travels in the AgentParameters with the request made through target;
      ' the later Query calls are given the raw community again and build their own requests.
      Dim communityText As New OctetString(community)
      agentParams = New SnmpSharpNet.AgentParameters(communityText)
      ' Both values are read once here and only passed through unchanged as the last two arguments
      ' of SaveInventoryReport.
      Dim reportField1 As String = ResourceStrings.GetString(82443000)
      Dim reportField2 As String = ResourceStrings.GetString(82439333)
      ' The timestamp is taken once, before any network call, so every report line and the XML and
      ' inventory records of this poll carry the same time even if the queries are slow; dateText
      ' uses another format and goes only to ReadSnmpSample.
      timestamp = (Format(Date.Now, ResourceStrings.GetString(82439080)))
      dateText = Format(Date.Now, ResourceStrings.GetString(82413824))
      ' Clearing here means _reportLines holds only this poll's lines; lines from an earlier
      ' device are dropped even if this poll later fails.
      _reportLines.Clear()
      ' Upper-casing and trimming make the match ignore case and surrounding spaces in
      ' versionText. If no case matches, Version keeps whatever value the AgentParameters
      ' constructor gave it.
      versionKey = versionText.ToUpper.Trim
      Select Case versionKey
        Case ResourceStrings.GetString(82414588)
          agentParams.Version = SnmpVersion.Ver1
          Dim v1Packet As New SnmpSharpNet.SnmpV1Packet
        Case ResourceStrings.GetString(82414568)
          agentParams.Version = SnmpVersion.Ver2
          Dim v2Packet As New SnmpSharpNet.SnmpV2Packet
        Case ResourceStrings.GetString(82414564)
          agentParams.Version = SnmpVersion.Ver3
          Dim v3Packet As New SnmpSharpNet.SnmpV3Packet
      End Select
      Dim targetAddress As New IpAddress(hostAddress)
      ' The UdpTarget arguments are port 161, a 2000 ms timeout and one retry; CType uses
      ' SnmpSharpNet's conversion from its IpAddress to System.Net.IPAddress.
      Dim target As New UdpTarget(CType(targetAddress, System.Net.IPAddress), 161, 2000, 1)
      request = New Pdu(PduType.Get)
      ' All seven objects go into a single Get PDU, so the agent answers them in one reply.
      request.VbList.Add(ResourceStrings.GetString(82386131))
      request.VbList.Add(ResourceStrings.GetString(82390088))
      request.VbList.Add(ResourceStrings.GetString(82387072))
      request.VbList.Add(ResourceStrings.GetString(82390916))
      request.VbList.Add(ResourceStrings.GetString(82390876))
      request.VbList.Add(ResourceStrings.GetString(82390836))
      request.VbList.Add(ResourceStrings.GetString(82390796))
      Try
          ' If the request fails, the Finally still closes target before the exception moves on;
          ' an SnmpException then lands in the outer Catch and the poll ends there.
          target.Request(request, agentParams)
      Finally
          ' Closing in Finally frees the UDP socket whether or not Request throws.
          target.Close()
      End Try
      ' Each Query call receives host, community and version again and does not use target, which
      ' is already closed at this point.
      deviceInfo = QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82386099))
      deviceModel = QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82387172))
      totalPages = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82387072))
      partialPages = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82390916))
      ' Derived count, e.g. total 12000 and partial 4500 give 7500; nothing stops a negative
      ' result if partial exceeds total.
      remainderPages = totalPages - partialPages
      ' counter1 is reported for every device as the last line, while counter2 and counter3 are
      ' read for every device but reported only for the name checked below.
      Dim counter1 As Integer = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82387216))
      Dim counter2 As Integer = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82387112))
      Dim counter3 As Integer = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82393332))
      sourceTag = ResourceStrings.GetString(82390056)
      ' Each line is name, serial, timestamp and model joined by the same separator string,
      ' followed by a label string and the number. CStr of an Integer adds no group separators.
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82436922) & CStr(totalPages))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82443894) & CStr(partialPages))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82443870) & CStr(remainderPages))
      ' String.Equals is an ordinal, case-sensitive comparison, so the name must match exactly.
      ' counter3 is written before counter2.
      If _deviceName.Equals(ResourceStrings.GetString(82393292)) Then
        _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82379870) & CStr(counter3))
        _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82380239) & CStr(counter2))
      End If
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437485) & CStr(counter1))
      ' The eleven calls differ only in their three resource strings and the two _dh members. The
      ' date, page counts, info text, source string, serial and model are the same in every call;
      ' the source string is fetched again instead of passing sourceTag, but it comes from the
      ' same resource id.
      ReadSnmpSample(hostAddress, community, versionText, dateText, totalPages, remainderPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, deviceInfo, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
      ReadSnmpSample(hostAddress, community, versionText, dateText, totalPages, remainderPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, deviceInfo, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
      ReadSnmpSample(hostAddress, community, versionText, dateText, totalPages, remainderPages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, deviceInfo, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
      ReadSnmpSample(hostAddress, community, versionText, dateText, totalPages, remainderPages, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, deviceInfo, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
      ReadSnmpSample(hostAddress, community, versionText, dateText, totalPages, remainderPages, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, deviceInfo, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
      ReadSnmpSample(hostAddress, community, versionText, dateText, totalPages, remainderPages, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, deviceInfo, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
      ReadSnmpSample(hostAddress, community, versionText, dateText, totalPages, remainderPages, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Cyan, deviceInfo, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
      ReadSnmpSample(hostAddress, community, versionText, dateText, totalPages, remainderPages, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, deviceInfo, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
      ReadSnmpSample(hostAddress, community, versionText, dateText, totalPages, remainderPages, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, deviceInfo, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
      ReadSnmpSample(hostAddress, community, versionText, dateText, totalPages, remainderPages, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Fuser, _dh.Color_Na, deviceInfo, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
      ReadSnmpSample(hostAddress, community, versionText, dateText, totalPages, remainderPages, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.ADF_Maintenance_Kit, _dh.Color_Na, deviceInfo, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
      ' A failure in WriteXMLData skips SaveInventoryReport. Either failure is logged and not
      ' rethrown, so polling still goes on to the alerts.
      Try
        ' Both calls sit in one Try, so a failure in either is handled in the same way and never
        ' reaches the outer Catch.
        WriteXMLData(hostAddress, community, versionText, sourceTag, deviceInfo, deviceModel, timestamp)
        ' The fifteen arguments are name, serial, timestamp, source, info and model, then five
        ' empty strings, hostAddress in twelfth place, one more empty string, and the two report
        ' fields.
        SaveInventoryReport(_deviceName, _deviceSerial, timestamp, sourceTag, deviceInfo, deviceModel, System.String.Empty, System.String.Empty, System.String.Empty, System.String.Empty, System.String.Empty, hostAddress, System.String.Empty, reportField1, reportField2)
      Catch ex As Exception
        ' The entry is framed by the same separator string before and after; the message and
        ' ex.Message each get a fresh timestamp, which can differ from the poll's timestamp.
        _errorLog.Add(ResourceStrings.GetString(82438662))
        _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
        _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
        _errorLog.Add(ResourceStrings.GetString(82438662))
        GravaLogError()
      End Try
      ' Alertas and Eventos are replaced on every poll that gets this far. _deviceEvents also
      ' receives the model, name, serial and totalPages read above.
      Alertas = GetDeviceAlerts(hostAddress, community, versionText)
      Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, versionText, deviceModel, _deviceName, _deviceSerial, totalPages)
    Catch oEx As SnmpException
      _errorLog.Add(ResourceStrings.GetString(82438662))
      _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
      _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
      _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & oEx.Message)
      _errorLog.Add(ResourceStrings.GetString(82438662))
      GravaLogError()
    End Try
  End Sub

  ''' <summary>
  ''' Follows PollDeviceV1 up to the page counts. It then reads six more values as text and converts
  ''' them with CInt. For one device name it reports two sums, each followed by its two parts; for
  ''' every other name it reports the six values in the order they were read.
  ''' </summary>
  Private Sub PollDeviceV2(ByVal hostAddress As String, ByVal community As String, ByVal versionText As String)
    Try
      Dim deviceModel, timestamp As String
      Dim totalPages As Integer
      Dim deviceInfo As String
      Dim remainderPages As Integer
      Dim dateText As String
      Dim request As Pdu
      Dim agentParams As SnmpSharpNet.AgentParameters
      Dim counterA, counterB, counterC, counterD As Integer
      Dim versionKey As String
      Dim partialPages As Integer
      Dim sourceTag As String
      Dim communityText As New OctetString(community)
      agentParams = New SnmpSharpNet.AgentParameters(communityText)

      ' As in PollDeviceV1, both fields pass unchanged to SaveInventoryReport.
      Dim reportField1 As String = ResourceStrings.GetString(82443000)
      Dim reportField2 As String = ResourceStrings.GetString(82439333)

      timestamp = (Format(Date.Now, ResourceStrings.GetString(82439080)))
      dateText = Format(Date.Now, ResourceStrings.GetString(82413824))
      ' Drops lines left by any earlier poll.
      _reportLines.Clear()
      ' Same version matching as PollDeviceV1; an unmatched text leaves Version unchanged.
      versionKey = versionText.ToUpper.Trim
      Select Case versionKey
        Case ResourceStrings.GetString(82414588)
          agentParams.Version = SnmpVersion.Ver1
          Dim v1Packet As New SnmpSharpNet.SnmpV1Packet
        Case ResourceStrings.GetString(82414568)
          agentParams.Version = SnmpVersion.Ver2
          Dim v2Packet As New SnmpSharpNet.SnmpV2Packet
        Case ResourceStrings.GetString(82414564)
          agentParams.Version = SnmpVersion.Ver3
          Dim v3Packet As New SnmpSharpNet.SnmpV3Packet
      End Select
      Dim targetAddress As New IpAddress(hostAddress)
      ' Port 161, 2000 ms timeout, one retry, as in the other poll methods.
      Dim target As New UdpTarget(CType(targetAddress, System.Net.IPAddress), 161, 2000, 1)
      request = New Pdu(PduType.Get)
      request.VbList.Add(ResourceStrings.GetString(82386131))
      request.VbList.Add(ResourceStrings.GetString(82390088))
      request.VbList.Add(ResourceStrings.GetString(82387072))
      request.VbList.Add(ResourceStrings.GetString(82390916))
      request.VbList.Add(ResourceStrings.GetString(82390876))
      request.VbList.Add(ResourceStrings.GetString(82390836))
      request.VbList.Add(ResourceStrings.GetString(82390796))
      Try
          ' A failure here reaches the outer Catch only if it is an SnmpException; target is
          ' closed first either way.
          target.Request(request, agentParams)
      Finally
          target.Close()
      End Try
      deviceInfo = QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82386099))
      deviceModel = QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82387172))
      ' totalPages comes from QueryValueInt and is used for remainderPages, the sample reads and
      ' the event call.
      totalPages = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82387072))
      partialPages = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82390916))
      remainderPages = totalPages - partialPages
      ' This reads the same object as totalPages a second time, as text. It is converted with
      ' CInt, which throws InvalidCastException on non-numeric text such as an empty string, and
      ' the outer Catch does not handle that exception.
      Dim totalText As Integer = CInt(QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82387072)))
      Dim extraCount As Integer = CInt(QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82390956)))
      ' Each of the four counters is converted the same way, so one unreadable value ends the poll
      ' before any report line is written.
      counterA = CInt(QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82390876)))
      counterB = CInt(QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82386978)))
      counterC = CInt(QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82387450)))
      counterD = CInt(QueryValueText(hostAddress, community, versionText, ResourceStrings.GetString(82387410)))
      ' Example: counterA 300 and counterC 200 give sumAC 500; sumBD is built from counterB and
      ' counterD in the same way.
      Dim sumAC As Integer = counterA + counterC
      Dim sumBD As Integer = counterB + counterD
      Dim counter1 As Integer = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82387216))
      sourceTag = ResourceStrings.GetString(82390056)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82436922) & CStr(totalPages))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82443894) & CStr(partialPages))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82443870) & CStr(remainderPages))
      ' The name compared here comes from a different resource id than the one in PollDeviceV1;
      ' the comparison is again ordinal and case-sensitive.
      If _deviceName.Equals(ResourceStrings.GetString(82393276)) Then
        ' Order is sumAC, counterC, counterA, then sumBD, counterD, counterB, so each total comes
        ' just before its two parts.
        _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82380239) & CStr(sumAC))
        _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82380196) & CStr(counterC))
        _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82380222) & CStr(counterA))
        _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82379870) & CStr(sumBD))
        _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82380147) & CStr(counterD))
        _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82380173) & CStr(counterB))
      Else
        ' For other names the six values are written in read order. totalText can differ from
        ' totalPages if the counter advanced between the two reads.
        _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82388777) & CStr(totalText))
        _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82388490) & CStr(extraCount))
        _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82388976) & CStr(counterA))
        _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82388944) & CStr(counterB))
        _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82393263) & CStr(counterC))
        _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82393231) & CStr(counterD))
      End If
      ' counter1 closes the counter lines in both branches, before the supply samples.
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437485) & CStr(counter1))
      ' These are the same eleven ReadSnmpSample calls as in PollDeviceV1, in the same order and
      ' with the same arguments.
      ReadSnmpSample(hostAddress, community, versionText, dateText, totalPages, remainderPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, deviceInfo, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
      ReadSnmpSample(hostAddress, community, versionText, dateText, totalPages, remainderPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, deviceInfo, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
      ReadSnmpSample(hostAddress, community, versionText, dateText, totalPages, remainderPages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, deviceInfo, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
      ReadSnmpSample(hostAddress, community, versionText, dateText, totalPages, remainderPages, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, deviceInfo, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
      ReadSnmpSample(hostAddress, community, versionText, dateText, totalPages, remainderPages, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, deviceInfo, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
      ReadSnmpSample(hostAddress, community, versionText, dateText, totalPages, remainderPages, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, deviceInfo, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
      ReadSnmpSample(hostAddress, community, versionText, dateText, totalPages, remainderPages, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Cyan, deviceInfo, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
      ReadSnmpSample(hostAddress, community, versionText, dateText, totalPages, remainderPages, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, deviceInfo, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
      ReadSnmpSample(hostAddress, community, versionText, dateText, totalPages, remainderPages, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, deviceInfo, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
      ReadSnmpSample(hostAddress, community, versionText, dateText, totalPages, remainderPages, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Fuser, _dh.Color_Na, deviceInfo, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
      ReadSnmpSample(hostAddress, community, versionText, dateText, totalPages, remainderPages, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.ADF_Maintenance_Kit, _dh.Color_Na, deviceInfo, ResourceStrings.GetString(82390056), _deviceSerial, deviceModel)
      ' A failure in either call is logged and not rethrown, so the alert calls still run.
      Try
        WriteXMLData(hostAddress, community, versionText, sourceTag, deviceInfo, deviceModel, timestamp)
        SaveInventoryReport(_deviceName, _deviceSerial, timestamp, sourceTag, deviceInfo, deviceModel, System.String.Empty, System.String.Empty, System.String.Empty, System.String.Empty, System.String.Empty, hostAddress, System.String.Empty, reportField1, reportField2)
      Catch ex As Exception
        ' Same log layout as the other poll methods: separator, timestamped message, timestamped
        ' exception text, separator.
        _errorLog.Add(ResourceStrings.GetString(82438662))
        _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
        _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
        _errorLog.Add(ResourceStrings.GetString(82438662))
        GravaLogError()
      End Try
      ' These run unless an SnmpException ended the method earlier.
      Alertas = GetDeviceAlerts(hostAddress, community, versionText)
      Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, versionText, deviceModel, _deviceName, _deviceSerial, totalPages)
    Catch oEx As SnmpException
      _errorLog.Add(ResourceStrings.GetString(82438662))
      _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
      _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
      _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & oEx.Message)
      _errorLog.Add(ResourceStrings.GetString(82438662))
      GravaLogError()
    End Try
  End Sub

  ''' <summary>
  ''' Polls with a different set of objects. The model comes from the reply to the first request,
  ''' and colorPages, colorPartialPages and their difference are reported for every device. Supplies
  ''' are read by QueryPrinterCountersWithFallback instead of ReadSnmpSample. supplyTag takes the
  ''' place that deviceInfo has in the other poll methods.
  ''' </summary>
  Private Sub PollDeviceV3(ByVal hostAddress As String, ByVal community As String, ByVal versionText As String)
    ' As in the other methods, an SnmpException at any step below skips every later step.
    Try
      Dim deviceModel, timestamp As String
      Dim totalPages As Integer
      Dim agentParams As AgentParameters
      ' Late-bound Object, so the model can be read below with CallByName whatever packet type
      ' Request returns.
      Dim response As Object
      Dim request As Pdu
      Dim supplyTag As String
      Dim colorPages As Integer
      Dim versionKey As String
      Dim partialPages, remainderPages, colorPartialPages As Integer
      Dim sourceTag As String
      Dim communityText As New OctetString(community)
      agentParams = New AgentParameters(communityText)

      ' Passed unchanged to SaveInventoryReport, as in the other methods.
      Dim reportField1 As String = ResourceStrings.GetString(82443000)
      Dim reportField2 As String = ResourceStrings.GetString(82439333)

      ' No dateText is taken here, because QueryPrinterCountersWithFallback has no date parameter.
      timestamp = (Format(Date.Now, ResourceStrings.GetString(82439080)))
      ' Drops lines left by any earlier poll.
      _reportLines.Clear()
      ' An unmatched version text leaves Version unchanged and response stays Nothing until
      ' Request assigns it.
      versionKey = versionText.ToUpper.Trim
      Select Case versionKey
        Case ResourceStrings.GetString(82414588)
          agentParams.Version = SnmpVersion.Ver1
          ' The packet assigned here is replaced by the Request result below; it only gives
          ' response a value of the matching type beforehand.
          response = New SnmpV1Packet
        Case ResourceStrings.GetString(82414568)
          agentParams.Version = SnmpVersion.Ver2
          response = New SnmpV2Packet
        Case ResourceStrings.GetString(82414564)
          agentParams.Version = SnmpVersion.Ver3
          response = New SnmpV3Packet
      End Select
      Dim targetAddress As New IpAddress(hostAddress)
      ' Port 161, 2000 ms timeout, one retry.
      Dim target As New UdpTarget(CType(targetAddress, System.Net.IPAddress), 161, 2000, 1)
      request = New Pdu(PduType.Get)
      ' Only two objects are requested here, and unlike the other methods the reply is kept for
      ' the model lookup below.
      request.VbList.Add(ResourceStrings.GetString(82386066))
      request.VbList.Add(ResourceStrings.GetString(82390088))
      Try
          ' The returned packet replaces the preset one; target is closed in Finally even if this
          ' throws.
          response = target.Request(request, agentParams)
      Finally
          target.Close()
      End Try
      ' supplyTag is a fixed resource string, reused for the supply query, the XML data and the
      ' inventory record.
      supplyTag = ResourceStrings.GetString(82393199)
      ' Three chained late-bound reads: a property of the reply, then a property read with index
      ' argument 1, then a property of that result, turned into text. A name that the reply type
      ' lacks raises MissingMemberException rather than SnmpException.
      deviceModel = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
      ' The page counts here come from different resource ids than in the other two methods.
      totalPages = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82387596))
      partialPages = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82388094))
      ' Example: total 12000 and partial 4500 give 7500.
      remainderPages = totalPages - partialPages
      colorPages = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82388052))
      colorPartialPages = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82387831))
      ' Example: colorPages 5000 and colorPartialPages 1200 give colorRemainder 3800.
      Dim colorRemainder As Integer = colorPages - colorPartialPages
      Dim monoPages As Integer = totalPages - colorPages
      ' counter1 again closes the counter lines, but it is read from a different resource id than
      ' in the other methods.
      Dim counter1 As Integer = QueryValueInt(hostAddress, community, versionText, ResourceStrings.GetString(82387648))
      sourceTag = ResourceStrings.GetString(82390056)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82436922) & CStr(totalPages))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82443894) & CStr(partialPages))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82443870) & CStr(remainderPages))
      ' The three colour lines are written for every device, with no name check.
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82380239) & CStr(colorPages))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82380222) & CStr(colorPartialPages))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82380196) & CStr(colorRemainder))
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437485) & CStr(counter1))
      ' Takes the place of the eleven ReadSnmpSample calls. It gets supplyTag, the model and the
      ' two page counts, but no date text.
      QueryPrinterCountersWithFallback(hostAddress, community, versionText, supplyTag, deviceModel, totalPages, remainderPages)
      Try
        ' Failures here are logged and not rethrown, so the alert calls below still run.
        WriteXMLData(hostAddress, community, versionText, sourceTag, supplyTag, deviceModel, timestamp)
        SaveInventoryReport(_deviceName, _deviceSerial, timestamp, sourceTag, supplyTag, deviceModel, System.String.Empty, System.String.Empty, System.String.Empty, System.String.Empty, System.String.Empty, hostAddress, System.String.Empty, reportField1, reportField2)
      Catch ex As Exception
        ' Same separator-framed log entry as in the other methods.
        _errorLog.Add(ResourceStrings.GetString(82438662))
        _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
        _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
        _errorLog.Add(ResourceStrings.GetString(82438662))
        GravaLogError()
      End Try
      ' Reached unless an SnmpException occurred earlier; totalPages here is the count read for
      ' this method.
      Alertas = GetDeviceAlerts(hostAddress, community, versionText)
      Eventos = _deviceEvents.GetDeviceAlerts(hostAddress, community, versionText, deviceModel, _deviceName, _deviceSerial, totalPages)
    Catch oEx As SnmpException
      _errorLog.Add(ResourceStrings.GetString(82438662))
      _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
      _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & hostAddress)
      _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & oEx.Message)
      _errorLog.Add(ResourceStrings.GetString(82438662))
      GravaLogError()
    End Try
  End Sub

End Class
