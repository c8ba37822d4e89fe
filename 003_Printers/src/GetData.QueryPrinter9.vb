' Reads one printer's identity and status over SNMP, then fetches its usage counters over HTTP and
' turns each value into a delimited line in _reportLines. It then hands consumable readings to
' RecordDeviceMetrics, gathers alerts and events, and writes the XML and inventory output. The
' order matters: the SNMP answer supplies the description, name, serial and alert count that every
' later step reuses. Each call starts with _reportLines and _detailLines empty, and reads
' _deviceName and _deviceSerial, which this method uses but never assigns. Failures are handled in
' three zones, and each one appends a framed block to _errorLog and then calls GravaLogError.
Imports SnmpSharpNet
Imports TorneRo.Resources.Library

Partial Public Class GetData

#Region "Support Vbe6"

#End Region

#Region "Printer Counters"

  ''' <summary>
  ''' Runs the whole query for the printer at ipAddress. versionText chooses the SNMP version,
  ''' community is the read community, and flag is accepted but not read in this body.
  ''' </summary>
  Private Sub QueryPrinter9(ipAddress As String, community As String, versionText As String, flag As Boolean)

    ' The outer handler catches only SnmpException. Any other exception raised outside the two
    ' inner Try blocks reaches the caller, such as a bad cast of the alert count or too few parts
    ' in the name value.
    Try

      ' The community text is wrapped as an OctetString because AgentParameters takes that type.
      ' The SNMP version is set on it afterwards, inside the Select Case.
      Dim communityOctet As SnmpSharpNet.OctetString = New SnmpSharpNet.OctetString(community)
      Dim agentParams As AgentParameters = New AgentParameters(communityOctet)

      ' These two values are not used during the query. They are only passed through unchanged to
      ' SaveInventoryReport at the end.
      Dim extraValue1 As String = ResourceStrings.GetString(82443000)
      Dim extraValue2 As String = ResourceStrings.GetString(82437233)

      ' The time is read once, so every report line from this call carries the same timeStamp.
      ' readDate uses a different format and goes only to RecordDeviceMetrics, while the error-log
      ' entries call Now again and show the time of the failure.
      Dim timeStamp As String = Format(Now, ResourceStrings.GetString(82439080))
      Dim readDate As String = Format(Now, ResourceStrings.GetString(82413824))

      Dim response As Object

      ' Both lists are emptied first, so lines from an earlier printer never mix with this one. If
      ' SNMP fails, _reportLines stays empty.
      _reportLines.Clear()
      _detailLines.Clear()

      ' The version text is upper-cased and trimmed before matching, so " v1 " and "V1" compare
      ' the same. It must then equal one of three resource strings exactly.
      Select Case versionText.ToUpper().Trim()

        ' Each case sets the matching AgentParameters version and an empty packet of that version.
        ' The packet only fills response until target.Request replaces it.
        Case ResourceStrings.GetString(82414588)

          agentParams.Version = SnmpVersion.Ver1
          response = New SnmpV1Packet()

        Case ResourceStrings.GetString(82414568)

          agentParams.Version = SnmpVersion.Ver2
          response = New SnmpV2Packet()

        Case ResourceStrings.GetString(82414564)

          agentParams.Version = SnmpVersion.Ver3
          response = New SnmpV3Packet()

      End Select

      ' Turns the text address into the library's IpAddress so that UdpTarget can use it.
      Dim agentAddress As New SnmpSharpNet.IpAddress(ipAddress)
      ' The UDP target uses port 161, the standard SNMP agent port, with a 2000 ms timeout and 1
      ' retry. An agent that does not answer within that time raises an SnmpException, which is
      ' handled by the outer catch.
      Dim target As New UdpTarget(agentAddress, 161, 2000, 1)

      ' One Get request carries all 35 object identifiers, so the agent answers in a single round
      ' trip. The reply is read by position, indices 0 to 34, so inserting, removing or reordering
      ' an Add shifts every index read below.
      Dim requestPdu As New Pdu(PduType.[Get])
      requestPdu.VbList.Add(ResourceStrings.GetString(82401073))
      requestPdu.VbList.Add(ResourceStrings.GetString(82392063))
      requestPdu.VbList.Add(ResourceStrings.GetString(82391976))
      requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
      requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
      requestPdu.VbList.Add(ResourceStrings.GetString(82439184))
      requestPdu.VbList.Add(ResourceStrings.GetString(82439468))
      requestPdu.VbList.Add(ResourceStrings.GetString(82439425))
      requestPdu.VbList.Add(ResourceStrings.GetString(82439906))
      requestPdu.VbList.Add(ResourceStrings.GetString(82439879))
      requestPdu.VbList.Add(ResourceStrings.GetString(82439832))
      requestPdu.VbList.Add(ResourceStrings.GetString(82439805))
      requestPdu.VbList.Add(ResourceStrings.GetString(82439774))
      requestPdu.VbList.Add(ResourceStrings.GetString(82439731))
      requestPdu.VbList.Add(ResourceStrings.GetString(82439700))
      requestPdu.VbList.Add(ResourceStrings.GetString(82398913))
      requestPdu.VbList.Add(ResourceStrings.GetString(82402605))
      requestPdu.VbList.Add(ResourceStrings.GetString(82398855))
      requestPdu.VbList.Add(ResourceStrings.GetString(82398882))
      requestPdu.VbList.Add(ResourceStrings.GetString(82402574))
      requestPdu.VbList.Add(ResourceStrings.GetString(82398808))
      requestPdu.VbList.Add(ResourceStrings.GetString(82403043))
      requestPdu.VbList.Add(ResourceStrings.GetString(82403012))
      requestPdu.VbList.Add(ResourceStrings.GetString(82402969))
      requestPdu.VbList.Add(ResourceStrings.GetString(82402938))
      requestPdu.VbList.Add(ResourceStrings.GetString(82402911))
      requestPdu.VbList.Add(ResourceStrings.GetString(82402864))
      requestPdu.VbList.Add(ResourceStrings.GetString(82404748))
      requestPdu.VbList.Add(ResourceStrings.GetString(82404705))
      requestPdu.VbList.Add(ResourceStrings.GetString(82404674))
      requestPdu.VbList.Add(ResourceStrings.GetString(82404647))
      requestPdu.VbList.Add(ResourceStrings.GetString(82405115))
      requestPdu.VbList.Add(ResourceStrings.GetString(82405087))
      requestPdu.VbList.Add(ResourceStrings.GetString(82436187))
      requestPdu.VbList.Add(ResourceStrings.GetString(82436163))

      Try
        ' Blocks until the agent replies or the retries run out. Because response is declared as
        ' Object, .Pdu.VbList below is resolved by late binding at run time.
        response = target.Request(requestPdu, agentParams)
      Finally
        ' Finally closes the UDP socket even when Request throws. The exception still travels on
        ' to the outer SnmpException handler.
        target.Close()
      End Try

      ' profileName is a fixed resource string, not something read from the device.
      Dim profileName As String = ResourceStrings.GetString(82402837)
      ' The first binding holds two fields joined by a semicolon, so "A;B" gives printerName A and
      ' printerSerial B. A value with no semicolon leaves a one-element array, and reading
      ' nameParts(1) then throws an index exception.
      Dim nameParts() As String = response.Pdu.VbList(0).Value.ToString().Split(";")

      Dim printerName As String = nameParts(0)
      Dim printerSerial As String = nameParts(1)

      ' The bindings are read out of order: index 3 is the device number, 2 is the serial and 1 is
      ' the description. Keep these indices in step with the Add order above.
      Dim deviceNumber As String = response.Pdu.VbList(3).Value.ToString()
      Dim serialNumber As String = response.Pdu.VbList(2).Value.ToString()
      Dim description As String = response.Pdu.VbList(1).Value.ToString()

      ' Index 5 must be numeric text, because CInt throws on anything else. The count is written
      ' in the first report line and also passed to _deviceEvents.GetDeviceAlerts.
      Dim alertCount As Integer = CInt(response.Pdu.VbList(5).Value.ToString())
      ' Three resource-string tokens are removed before HexToString decodes the value. Indices 33
      ' and 34 get identical treatment, and the two results reach SaveInventoryReport in swapped
      ' order, hexInfo2 first.
      Dim hexInfo1 As String = HexToString(response.Pdu.VbList(33).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
      Dim hexInfo2 As String = HexToString(response.Pdu.VbList(34).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

      ' deviceType stays empty when index 4 matches none of the five codes below, and the empty
      ' string is what SaveInventoryReport then receives.
      Dim deviceType As String = String.Empty

      '' Device Type
      Select Case response.Pdu.VbList(4).Value.ToString()
        ' Each raw code from index 4 maps to its own display resource string. The first matching
        ' case wins.
        Case ResourceStrings.GetString(82437027)
          deviceType = ResourceStrings.GetString(82436987)
        Case ResourceStrings.GetString(82437019)
          deviceType = ResourceStrings.GetString(82436983)
        Case ResourceStrings.GetString(82437011)
          deviceType = ResourceStrings.GetString(82436965)
        Case ResourceStrings.GetString(82437003)
          deviceType = ResourceStrings.GetString(82436958)
        Case ResourceStrings.GetString(82436995)
          deviceType = ResourceStrings.GetString(82436943)
      End Select

      ' Every report line uses the same layout: device name, device serial, timeStamp and
      ' description joined by one separator, then a label suffix and the value. This first line
      ' records the SNMP alert count.
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82381431) & CStr(alertCount))

      ' This inner Try covers the HTTP counters and all the RecordDeviceMetrics calls. A failure
      ' anywhere in it is logged, and the method still goes on to alerts and file output.
      Try

        '' Get Printer Counters using WebRequest Object
        Dim web_counters() As String = Web_Request(ResourceStrings.GetString(82381403) & ipAddress & ResourceStrings.GetString(82409849), ResourceStrings.GetString(82407357)).Split(CChar(Chr(13)))

        ' The HTTP reply is split on carriage returns and read by fixed position. Position 30 is
        ' the total, and the highest position read is 68, so a reply with fewer than 69 parts
        ' throws and leaves only the lines already added.
        Dim totalPages As Integer = CInt(web_counters(30))
        _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82436922) & CStr(totalPages))

        ' Positions 10 and 20 hold the received and sent fax counts. Each one is parsed with CInt,
        ' so a non-numeric part stops the block at that point.
        Dim faxReceived As Integer = CInt(web_counters(10))
        _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82443894) & CStr(faxReceived))

        Dim faxSent As Integer = CInt(web_counters(20))
        _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82443870) & CStr(faxSent))

        ' Derived rather than read: for example, 120 received plus 80 sent gives a fax total of
        ' 200.
        Dim faxTotal As Integer = faxReceived + faxSent
        _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82443833) & CStr(faxTotal))

        ' Positions 25, 27 and 28 are read next. Their fixed order in the reply is what ties each
        ' position to its label.
        Dim scanned As Integer = CInt(web_counters(25))
        _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82390642) & CStr(scanned))

        Dim copied As Integer = CInt(web_counters(27))
        _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82437538) & CStr(copied))

        Dim printed As Integer = CInt(web_counters(28))
        _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82437526) & CStr(printed))

        ' The colour-related counts come from positions 60, 40 and 50, not in ascending order.
        ' They feed the adjusted values below.
        Dim colorPages As Integer = CInt(web_counters(60))
        _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82380239) & CStr(colorPages))

        Dim blackPages As Integer = CInt(web_counters(40))
        _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82380222) & CStr(blackPages))

        Dim twoColorPages As Integer = CInt(web_counters(50))
        _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82380196) & CStr(twoColorPages))

        ' The name is matched by upper-casing _deviceName and comparing it to a resource string.
        ' Only a matching device gets the three extra adjusted lines.
        If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82409739)) Then

          ' Each adjusted value is one counter minus another. For example, totalPages 1000 minus
          ' colorPages 300 gives 700. A result can be negative if the subtracted counter is
          ' larger.
          Dim adjustedTotal As Integer = totalPages - colorPages
          Dim adjustedSent As Integer = faxSent - twoColorPages
          Dim adjustedReceived As Integer = faxReceived - blackPages

          _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82379870) & CStr(adjustedTotal))
          _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82380147) & CStr(adjustedSent))
          _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82380173) & CStr(adjustedReceived))

        End If

        ' Same arithmetic and labels as the block above, applied when _deviceName matches a second
        ' resource string.
        If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82410232)) Then

          Dim adjustedTotal As Integer = totalPages - colorPages
          Dim adjustedSent As Integer = faxSent - twoColorPages
          Dim adjustedReceived As Integer = faxReceived - blackPages

          _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82379870) & CStr(adjustedTotal))
          _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82380147) & CStr(adjustedSent))
          _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82380173) & CStr(adjustedReceived))

        End If

        ' Position 29 sits between the totals read earlier. Like the others, it is parsed with
        ' CInt.
        Dim copyReceived As Integer = CInt(web_counters(29))
        _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82437499) & CStr(copyReceived))

        ' The sum of two positions: 15 at position 64 plus 5 at position 68 gives 20. This is the
        ' read that needs the reply to reach position 68.
        Dim copyPrinted As Integer = CInt(web_counters(64)) + CInt(web_counters(68))
        _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & description & ResourceStrings.GetString(82437485) & CStr(copyPrinted))

        '' Toner
        RecordDeviceMetrics(ipAddress, community, versionText, readDate, totalPages, faxSent, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), ResourceStrings.GetString(82403079), _dh.Toner, _dh.Color_Cyan, printerName, profileName, _deviceSerial, description)
        ' Every RecordDeviceMetrics call shares the same first six arguments and the same last
        ' four. Only the three resource strings, the fourth string and the two _dh members change.
        ' The calls run in order, so an exception in one skips every later call.
        RecordDeviceMetrics(ipAddress, community, versionText, readDate, totalPages, faxSent, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), ResourceStrings.GetString(82399337), _dh.Toner, _dh.Color_Magenta, printerName, profileName, _deviceSerial, description)
        RecordDeviceMetrics(ipAddress, community, versionText, readDate, totalPages, faxSent, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), ResourceStrings.GetString(82399707), _dh.Toner, _dh.Color_Yellow, printerName, profileName, _deviceSerial, description)
        RecordDeviceMetrics(ipAddress, community, versionText, readDate, totalPages, faxSent, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), ResourceStrings.GetString(82399565), _dh.Toner, _dh.Color_Black, printerName, profileName, _deviceSerial, description)

        '' Drum
        RecordDeviceMetrics(ipAddress, community, versionText, readDate, totalPages, faxSent, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), ResourceStrings.GetString(82399807), _dh.Drum_Photoconductor, _dh.Color_Cyan, printerName, profileName, _deviceSerial, description)
        ' Four calls per group, one per colour, with _dh.Drum_Photoconductor as the component. The
        ' toner and drum calls each pass their own fourth resource string.
        RecordDeviceMetrics(ipAddress, community, versionText, readDate, totalPages, faxSent, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), ResourceStrings.GetString(82400161), _dh.Drum_Photoconductor, _dh.Color_Magenta, printerName, profileName, _deviceSerial, description)
        RecordDeviceMetrics(ipAddress, community, versionText, readDate, totalPages, faxSent, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), ResourceStrings.GetString(82400019), _dh.Drum_Photoconductor, _dh.Color_Yellow, printerName, profileName, _deviceSerial, description)
        RecordDeviceMetrics(ipAddress, community, versionText, readDate, totalPages, faxSent, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), ResourceStrings.GetString(82400389), _dh.Drum_Photoconductor, _dh.Color_Black, printerName, profileName, _deviceSerial, description)

        '' Developer
        RecordDeviceMetrics(ipAddress, community, versionText, readDate, totalPages, faxSent, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), ResourceStrings.GetString(82410231), _dh.Developer, _dh.Color_Cyan, printerName, profileName, _deviceSerial, description)
        ' From this group on, every call passes the same fourth resource string. The single-part
        ' components further down pass _dh.Color_Na instead of a colour, and some wrap their
        ' component in CStr to supply a String.
        RecordDeviceMetrics(ipAddress, community, versionText, readDate, totalPages, faxSent, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), ResourceStrings.GetString(82410231), _dh.Developer, _dh.Color_Magenta, printerName, profileName, _deviceSerial, description)
        RecordDeviceMetrics(ipAddress, community, versionText, readDate, totalPages, faxSent, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), ResourceStrings.GetString(82410231), _dh.Developer, _dh.Color_Yellow, printerName, profileName, _deviceSerial, description)
        RecordDeviceMetrics(ipAddress, community, versionText, readDate, totalPages, faxSent, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), ResourceStrings.GetString(82410231), _dh.Developer, _dh.Color_Black, printerName, profileName, _deviceSerial, description)

        '' Belt
        RecordDeviceMetrics(ipAddress, community, versionText, readDate, totalPages, faxSent, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), ResourceStrings.GetString(82410231), _dh.Belt, _dh.Color_Na, printerName, profileName, _deviceSerial, description)

        '' Belt Cleaner
        RecordDeviceMetrics(ipAddress, community, versionText, readDate, totalPages, faxSent, ResourceStrings.GetString(82410064), ResourceStrings.GetString(82410037), ResourceStrings.GetString(82410006), ResourceStrings.GetString(82410231), _dh.Belt_Cleaner, _dh.Color_Na, printerName, profileName, _deviceSerial, description)

        '' Fuser
        RecordDeviceMetrics(ipAddress, community, versionText, readDate, totalPages, faxSent, ResourceStrings.GetString(82410475), ResourceStrings.GetString(82410444), ResourceStrings.GetString(82410401), ResourceStrings.GetString(82410231), _dh.Fuser, _dh.Color_Na, printerName, profileName, _deviceSerial, description)

        '' Roller Transfer
        RecordDeviceMetrics(ipAddress, community, versionText, readDate, totalPages, faxSent, ResourceStrings.GetString(82410370), ResourceStrings.GetString(82410343), ResourceStrings.GetString(82410296), ResourceStrings.GetString(82410231), CStr(_dh.Samsung_T2_Roller), _dh.Color_Na, printerName, profileName, _deviceSerial, description)

        '' Waste Toner
        RecordDeviceMetrics(ipAddress, community, versionText, readDate, totalPages, faxSent, ResourceStrings.GetString(82410269), ResourceStrings.GetString(82410750), ResourceStrings.GetString(82410707), ResourceStrings.GetString(82410231), _dh.Waste_Toner, _dh.Color_Na, printerName, profileName, _deviceSerial, description)

        '' ADF Roller
        RecordDeviceMetrics(ipAddress, community, versionText, readDate, totalPages, faxSent, ResourceStrings.GetString(82410676), ResourceStrings.GetString(82410633), ResourceStrings.GetString(82410602), ResourceStrings.GetString(82410231), CStr(_dh.Samsung_ADF_Roller), _dh.Color_Na, printerName, profileName, _deviceSerial, description)

        '' Separation Pad
        RecordDeviceMetrics(ipAddress, community, versionText, readDate, totalPages, faxSent, ResourceStrings.GetString(82410575), ResourceStrings.GetString(82410528), ResourceStrings.GetString(82410501), ResourceStrings.GetString(82410231), _dh.ADF_Retard_Pad, _dh.Color_Na, printerName, profileName, _deviceSerial, description)

        '' MP Roller
        RecordDeviceMetrics(ipAddress, community, versionText, readDate, totalPages, faxSent, ResourceStrings.GetString(82410982), ResourceStrings.GetString(82410939), ResourceStrings.GetString(82410908), ResourceStrings.GetString(82410231), CStr(_dh.Samsung_MP_Roller), _dh.Color_Na, printerName, profileName, _deviceSerial, description)

        '' Tray 1 Roller
        RecordDeviceMetrics(ipAddress, community, versionText, readDate, totalPages, faxSent, ResourceStrings.GetString(82410865), ResourceStrings.GetString(82410834), ResourceStrings.GetString(82410807), ResourceStrings.GetString(82410231), CStr(_dh.Samsung_Tray_1_Roller), _dh.Color_Na, printerName, profileName, _deviceSerial, description)

        '' Tray 2 Roller
        RecordDeviceMetrics(ipAddress, community, versionText, readDate, totalPages, faxSent, ResourceStrings.GetString(82410760), ResourceStrings.GetString(82411245), ResourceStrings.GetString(82411214), ResourceStrings.GetString(82410231), CStr(_dh.Samsung_Tray_2_Roller), _dh.Color_Na, printerName, profileName, _deviceSerial, description)

      Catch ex As Exception

        ' Each error entry sits between two copies of the same delimiter line, and the middle
        ' lines begin with a fresh timestamp. The heading here is the same resource string the
        ' SNMP handler uses, and the last two lines add the address and the exception message.
        _errorLog.Add(ResourceStrings.GetString(82438662))
        _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
        _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
        _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
        _errorLog.Add(ResourceStrings.GetString(82438662))

        ' Called after every error block, once the entries for that failure are in _errorLog.
        GravaLogError()

      End Try

      ' Reached whether or not the counter block failed, but never after an SnmpException. The
      ' events call reuses the description and alert count from the SNMP reply.
      Alertas = GetDeviceAlerts(ipAddress, community, versionText)
      Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, versionText, description, _deviceName, _deviceSerial, alertCount)

      Try

        ' Both writes share one Try, so a failure in WriteXMLData skips SaveInventoryReport.
        WriteXMLData(ipAddress, community, versionText, profileName, printerName, description, timeStamp)
        ' Receives the values gathered from SNMP plus the two pass-through strings. Note that
        ' hexInfo2 comes before hexInfo1 in the argument list.
        SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, profileName, printerName, description, printerSerial, deviceNumber, deviceType, hexInfo2, hexInfo1, ipAddress, serialNumber, extraValue1, extraValue2)

      Catch ex As Exception

        ' Same framed layout as the other handlers. The heading resource string here differs from
        ' the SNMP and counter headings, which marks this as a write failure.
        _errorLog.Add(ResourceStrings.GetString(82438662))
        _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
        _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
        _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
        _errorLog.Add(ResourceStrings.GetString(82438662))

        GravaLogError()

      End Try

    Catch ex As SnmpSharpNet.SnmpException

      ' Reached when the SNMP request or the packet setup throws SnmpException, for example on a
      ' timeout after the single retry. Nothing after that point runs, so no report lines,
      ' metrics, alerts or files are produced for this printer.
      _errorLog.Add(ResourceStrings.GetString(82438662))
      _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
      _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
      _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
      _errorLog.Add(ResourceStrings.GetString(82438662))

      GravaLogError()

    End Try

  End Sub

#End Region

End Class
