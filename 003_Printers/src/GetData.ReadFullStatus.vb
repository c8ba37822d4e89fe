' Three polling routines for one device reached over SNMP, each taking the address, community
' string and port as strings and passing them unchanged to every query it makes. Each routine
' clears the shared _reportLines list, reads identity text and counters through QueryValueText and
' QueryValueInt, appends one formatted line per counter, then hands each consumable to a
' per-supply sample reader. After that it calls WriteXMLData and SaveInventoryReport, and finally
' refreshes Alertas and Eventos. They share _reportLines, _errorLog, _deviceName, _deviceSerial
' and _deviceEvents with the rest of the partial class, so two calls running at once on one
' instance would clear and refill the same list.
Imports SnmpSharpNet
Imports TorneRo.Resources.Library

Partial Public Class GetData

  ''' <summary>
  ''' The fullest of the three routines: besides identity text it maps a status code to text, makes
  ''' ten integer counter reads, derives two weighted totals and samples four toner, four drum and
  ''' one waste-toner supply. An SnmpException raised in the body, including in the alert reads at
  ''' the end, stops the remaining steps and goes to the outer handler. Other exception types escape
  ''' to the caller, except those from WriteXMLData and SaveInventoryReport, which the inner handler
  ''' takes.
  ''' </summary>
  Private Sub ReadFullStatus(ByVal ip As String, ByVal community As String, ByVal port As String)
    Try
      Dim modelName As String
      Dim totalPages As Int32
      Dim strTimeDate, modelText, data, statusText, statusCode, reportKind As String
      Dim doubleCountB, singleCountB, doubleCountA, singleCountA As Int32

      Dim octo As New OctetString(community)
      Dim param As New AgentParameters(octo)
      ' fixedText1 and fixedText2 are only passed through, as the last two arguments of
      ' SaveInventoryReport; ReadBasicStatus uses different keys for them.
      Dim fixedText1 As String = ResourceStrings.GetString(82443000)
      Dim fixedText2 As String = ResourceStrings.GetString(82437233)
      ' strTimeDate is taken once and reused in every report line, the XML write and the saved
      ' report, so all records from one poll carry the same timestamp. data is a second format of
      ' a separate clock read and goes only to the supply readers.
      strTimeDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
      data = Format(DateTime.Now, ResourceStrings.GetString(82413824))
      ' Cleared before any query, so lines left over from an earlier call on this instance do not
      ' carry into this poll.
      _reportLines.Clear()
      modelText = ResourceStrings.GetString(82383662)

      ' Each QueryValueText call is its own query with the same ip, community and port. If any of
      ' them raises SnmpException, everything below is skipped, including the report lines, so no
      ' lines are added for this poll.
      modelName = QueryValueText(ip, community, port, ResourceStrings.GetString(82387172))
      ' firstInfo, secondInfo and thirdInfo are read here in first, third, second order but are
      ' only forwarded to SaveInventoryReport, where only their argument positions matter.
      Dim firstInfo As String = QueryValueText(ip, community, port, ResourceStrings.GetString(82390491))
      Dim thirdInfo As String = QueryValueText(ip, community, port, ResourceStrings.GetString(82439233))
      Dim secondInfo As String = QueryValueText(ip, community, port, ResourceStrings.GetString(82442456))
      statusCode = QueryValueText(ip, community, port, ResourceStrings.GetString(82442432))
      ' Reset so that a code matching none of the five cases below leaves the text empty; that
      ' empty value is then saved as the status argument.
      statusText = String.Empty

      ' Select Case compares the returned code against each resource string in turn and stops at
      ' the first match, so if two keys ever held equal text only the earlier branch would run.
      ' Under the default Option Compare Binary the match is exact and case-sensitive. Example: a
      ' code equal to the text of key 82437011 sets statusText to the text of key 82436965.
      Select Case statusCode
        Case ResourceStrings.GetString(82437027)
          statusText = ResourceStrings.GetString(82436987)
        Case ResourceStrings.GetString(82437019)
          statusText = ResourceStrings.GetString(82436983)
        Case ResourceStrings.GetString(82437011)
          statusText = ResourceStrings.GetString(82436965)
        Case ResourceStrings.GetString(82437003)
          statusText = ResourceStrings.GetString(82436958)
        Case ResourceStrings.GetString(82436995)
          statusText = ResourceStrings.GetString(82436943)
      End Select

      ' totalPages has three uses: the first report line, both counter arguments of every supply
      ' read, and the last argument of _deviceEvents.GetDeviceAlerts.
      totalPages = QueryValueInt(ip, community, port, ResourceStrings.GetString(82387072))
      ' counter2 reads the same key as singleCountB further down, and counter5 reads the same key
      ' as totalPages. Each is its own QueryValueInt call, so the values in each pair come from
      ' separate reads of the device.
      Dim counter2 As Int32 = QueryValueInt(ip, community, port, ResourceStrings.GetString(82386978))
      Dim counter3 As Int32 = QueryValueInt(ip, community, port, ResourceStrings.GetString(82387410))
      Dim counter4 As Int32 = QueryValueInt(ip, community, port, ResourceStrings.GetString(82387216))
      ' reportKind comes from the same key that the supply readers receive inline, so both carry
      ' equal text.
      reportKind = ResourceStrings.GetString(82390056)
      Dim counter5 As Int32 = QueryValueInt(ip, community, port, ResourceStrings.GetString(82387072))
      Dim counter6 As Int32 = QueryValueInt(ip, community, port, ResourceStrings.GetString(82390956))
      doubleCountB = QueryValueInt(ip, community, port, ResourceStrings.GetString(82390876))
      singleCountB = QueryValueInt(ip, community, port, ResourceStrings.GetString(82386978))
      doubleCountA = QueryValueInt(ip, community, port, ResourceStrings.GetString(82393351))
      singleCountA = QueryValueInt(ip, community, port, ResourceStrings.GetString(82393823))
      ' Each weighted total counts the double count twice and the single count once: doubleCountA
      ' = 150 and singleCountA = 40 give 150 * 2 + 40 = 340. With Visual Basic's default integer
      ' overflow checking, a result past Int32.MaxValue raises OverflowException, which the outer
      ' handler does not catch because it takes only SnmpException.
      Dim weightedCountA As Int32 = doubleCountA * 2 + singleCountA
      Dim weightedCountB As Int32 = doubleCountB * 2 + singleCountB

      ' Every line has the same shape: device name, serial, timestamp and model joined by the
      ' separator from key 82438990, then a per-counter label string and the value, which & turns
      ' into text. A Nothing string concatenates as empty. Example with totalPages = 5120: the
      ' line ends in the label from key 82436922 followed by 5120. Lines are added in a fixed
      ' order that differs from the query order; counter4 is read early but emitted last.
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTimeDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82436922) & totalPages)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTimeDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82443894) & counter2)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTimeDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82443870) & counter3)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTimeDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388777) & counter5)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTimeDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388490) & counter6)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTimeDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388976) & doubleCountB)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTimeDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388944) & singleCountB)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTimeDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388912) & doubleCountA)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTimeDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388887) & singleCountA)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTimeDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388822) & weightedCountA)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTimeDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388842) & weightedCountB)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTimeDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82437485) & counter4)

      ' One call per consumable. Only the three key strings and the two _dh values change from
      ' call to call. data, totalPages (given twice), modelText, the reportKind key, serial and
      ' model are identical in all nine calls. The first four go through ReadSnmpSample and the
      ' remaining five through ReadSnmpSampleDirect.
      ReadSnmpSample(ip, community, port, data, totalPages, totalPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, modelText, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
      ReadSnmpSample(ip, community, port, data, totalPages, totalPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, modelText, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
      ReadSnmpSample(ip, community, port, data, totalPages, totalPages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, modelText, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
      ReadSnmpSample(ip, community, port, data, totalPages, totalPages, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, modelText, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
      ReadSnmpSampleDirect(ip, community, port, data, totalPages, totalPages, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, modelText, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
      ReadSnmpSampleDirect(ip, community, port, data, totalPages, totalPages, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Cyan, modelText, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
      ReadSnmpSampleDirect(ip, community, port, data, totalPages, totalPages, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, modelText, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
      ReadSnmpSampleDirect(ip, community, port, data, totalPages, totalPages, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, modelText, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
      ReadSnmpSampleDirect(ip, community, port, data, totalPages, totalPages, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, modelText, ResourceStrings.GetString(82390056), _deviceSerial, modelName)

      ' Record writing has its own handler, so a failure here is logged and the alert reads below
      ' still run. If WriteXMLData throws, SaveInventoryReport is skipped for this poll.
      Try
        ' Runs before SaveInventoryReport and receives the same reportKind, modelText, modelName
        ' and strTimeDate, so the XML record and the inventory report describe the same poll.
        WriteXMLData(ip, community, port, reportKind, modelText, modelName, strTimeDate)
        ' The two String.Empty arguments are left blank by all three Read methods. Argument order
        ' must match SaveInventoryReport's parameters, since all of them are strings and a swap
        ' would still compile.
        SaveInventoryReport(_deviceName, _deviceSerial, strTimeDate, reportKind, modelText, modelName, firstInfo, secondInfo, statusText, String.Empty, String.Empty, ip, thirdInfo, fixedText1, fixedText2)
      Catch ex As Exception
        ' The inner failure is logged as four entries. The key 82438662 string is added before and
        ' after the other two, which are a timestamped line from key 82439651 and a timestamped
        ' line carrying the exception message. GravaLogError is called after them.
        _errorLog.Add(ResourceStrings.GetString(82438662))
        _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) &
               (ResourceStrings.GetString(82439651)))
        ' Catching Exception here also takes SNMP failures, so an SnmpException raised inside
        ' WriteXMLData or SaveInventoryReport is logged by this block rather than by the outer
        ' one.
        _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) &
          (ResourceStrings.GetString(82413964)) & ex.Message)
        _errorLog.Add(ResourceStrings.GetString(82438662))
        GravaLogError()
      End Try

      ' Both alert reads run after the report is written. An SnmpException in the first leaves
      ' Alertas and Eventos with the values they held before this call. An SnmpException in the
      ' second updates Alertas but leaves the earlier Eventos.
      Alertas = GetDeviceAlerts(ip, community, port)
      ' _deviceEvents receives the model, device name, serial and totalPages from this poll along
      ' with the connection values.
      Eventos = _deviceEvents.GetDeviceAlerts(ip, community, port, modelName, _deviceName, _deviceSerial, totalPages)
    Catch eSnmp As SnmpException
      ' Reached from any step above except the inner block. The log gets the key 82438662 string
      ' as opener and closer, a timestamped line from key 82390052, one with the ip, and one with
      ' the SNMP message. Each timestamp is a fresh DateTime.Now, so it can differ from
      ' strTimeDate.
      _errorLog.Add(ResourceStrings.GetString(82438662))
      _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) &
             (ResourceStrings.GetString(82390052)))
      _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) &
        (ResourceStrings.GetString(82413964)) & ip)
      _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) &
        (ResourceStrings.GetString(82413964)) & eSnmp.Message)
      _errorLog.Add(ResourceStrings.GetString(82438662))
      ' The exception is not rethrown, so the caller sees a normal return whether or not the poll
      ' completed.
      GravaLogError()
    End Try
  End Sub

  ''' <summary>
  ''' A lighter variant: no status mapping, six integer counter reads, no weighted totals, and five
  ''' supplies sampled through ReadSnmpSampleRounded. Its report-line format, error handling and
  ''' closing alert reads follow the same pattern as ReadFullStatus.
  ''' </summary>
  Private Sub ReadBasicStatus(ByVal ip As String, ByVal community As String, ByVal port As String)
    Try
      Dim modelName As String
      Dim totalPages As Int32
      Dim strTimeDate, modelText, data, reportKind As String
      ' Both fixed texts use different keys from the other two routines, and so do modelText and
      ' the thirdInfo query below.
      Dim fixedText1 As String = ResourceStrings.GetString(82439336)
      Dim fixedText2 As String = ResourceStrings.GetString(82439333)

      strTimeDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
      data = Format(DateTime.Now, ResourceStrings.GetString(82413824))
      _reportLines.Clear()
      modelText = ResourceStrings.GetString(82383625)

      ' The query order differs from ReadFullStatus, but each value ends up in the same place. The
      ' order only affects how far a poll gets before an SnmpException stops it.
      modelName = QueryValueText(ip, community, port, ResourceStrings.GetString(82387172))
      totalPages = QueryValueInt(ip, community, port, ResourceStrings.GetString(82387072))
      Dim secondInfo As String = QueryValueText(ip, community, port, ResourceStrings.GetString(82442456))
      Dim firstInfo As String = QueryValueText(ip, community, port, ResourceStrings.GetString(82390491))
      ' thirdInfo uses key 82393758 here instead of the 82439233 used by the other two routines.
      Dim thirdInfo As String = QueryValueText(ip, community, port, ResourceStrings.GetString(82393758))
      Dim counter5 As Int32 = QueryValueInt(ip, community, port, ResourceStrings.GetString(82387072))
      Dim counter6 As Int32 = QueryValueInt(ip, community, port, ResourceStrings.GetString(82390956))
      Dim doubleCountB As Int32 = QueryValueInt(ip, community, port, ResourceStrings.GetString(82390876))
      Dim singleCountB As Int32 = QueryValueInt(ip, community, port, ResourceStrings.GetString(82386978))
      Dim counter4 As Int32 = QueryValueInt(ip, community, port, ResourceStrings.GetString(82387216))
      reportKind = ResourceStrings.GetString(82390056)

      ' Six lines in the same shape as ReadFullStatus, leaving out the counters this routine does
      ' not read. The labels reuse the same keys, so matching counters produce matching line text
      ' across routines.
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTimeDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82436922) & totalPages)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTimeDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388777) & counter5)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTimeDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388490) & counter6)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTimeDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388976) & doubleCountB)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTimeDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388944) & singleCountB)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTimeDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82437485) & counter4)

      ' The key triples reuse those from the four toner calls of ReadFullStatus plus its
      ' waste-toner triple. Here they are paired with Toner, Waste_Toner, Drum_Photoconductor,
      ' Fuser and ADF_Maintenance_Kit in that order, so a key triple does not identify the same
      ' supply across routines.
      ReadSnmpSampleRounded(ip, community, port, data, totalPages, totalPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, modelText, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
      ReadSnmpSampleRounded(ip, community, port, data, totalPages, totalPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, modelText, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
      ReadSnmpSampleRounded(ip, community, port, data, totalPages, totalPages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Drum_Photoconductor, _dh.Color_Black, modelText, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
      ReadSnmpSampleRounded(ip, community, port, data, totalPages, totalPages, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Fuser, _dh.Color_Na, modelText, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
      ReadSnmpSampleRounded(ip, community, port, data, totalPages, totalPages, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.ADF_Maintenance_Kit, _dh.Color_Na, modelText, ResourceStrings.GetString(82390056), _deviceSerial, modelName)

      ' Same inner handler as ReadFullStatus. The status argument of SaveInventoryReport is
      ' String.Empty because this routine reads no status code.
      Try
        WriteXMLData(ip, community, port, reportKind, modelText, modelName, strTimeDate)
        SaveInventoryReport(_deviceName, _deviceSerial, strTimeDate, reportKind, modelText, modelName, firstInfo, secondInfo, String.Empty, String.Empty, String.Empty, ip, thirdInfo, fixedText1, fixedText2)
      Catch ex As Exception
        _errorLog.Add(ResourceStrings.GetString(82438662))
        _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) &
               (ResourceStrings.GetString(82439651)))
        _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) &
          (ResourceStrings.GetString(82413964)) & ex.Message)
        _errorLog.Add(ResourceStrings.GetString(82438662))
        GravaLogError()
      End Try

      ' These are the same two alert calls as in ReadFullStatus. They run only if no SnmpException
      ' was raised earlier outside the inner block.
      Alertas = GetDeviceAlerts(ip, community, port)
      Eventos = _deviceEvents.GetDeviceAlerts(ip, community, port, modelName, _deviceName, _deviceSerial, totalPages)
    Catch eSnmp As SnmpException
      ' Same log block as the outer handler of ReadFullStatus, recording the failing ip and the
      ' SNMP message between the opening and closing entries.
      _errorLog.Add(ResourceStrings.GetString(82438662))
      _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) &
             (ResourceStrings.GetString(82390052)))
      _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) &
        (ResourceStrings.GetString(82413964)) & ip)
      _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) &
        (ResourceStrings.GetString(82413964)) & eSnmp.Message)
      _errorLog.Add(ResourceStrings.GetString(82438662))
      GravaLogError()
    End Try
  End Sub

  ''' <summary>
  ''' Same steps as ReadFullStatus with only modelText differing. Any change to the query keys, line
  ''' layout or supply list in one of them has to be repeated in the other for their records to stay
  ''' comparable.
  ''' </summary>
  Private Sub ReadExtendedStatus(ByVal ip As String, ByVal community As String, ByVal port As String)
    Try
      Dim modelName As String
      Dim totalPages As Int32
      Dim strTimeDate, modelText, data, statusText, statusCode, reportKind As String
      Dim doubleCountB, singleCountB, doubleCountA, singleCountA As Int32

      Dim octo As New OctetString(community)
      Dim param As New AgentParameters(octo)
      Dim fixedText1 As String = ResourceStrings.GetString(82443000)
      Dim fixedText2 As String = ResourceStrings.GetString(82437233)
      strTimeDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
      data = Format(DateTime.Now, ResourceStrings.GetString(82413824))
      _reportLines.Clear()
      ' This is the one value that differs from ReadFullStatus. It goes to every supply read, to
      ' WriteXMLData and to SaveInventoryReport.
      modelText = ResourceStrings.GetString(82393705)

      modelName = QueryValueText(ip, community, port, ResourceStrings.GetString(82387172))
      Dim firstInfo As String = QueryValueText(ip, community, port, ResourceStrings.GetString(82390491))
      Dim thirdInfo As String = QueryValueText(ip, community, port, ResourceStrings.GetString(82439233))
      Dim secondInfo As String = QueryValueText(ip, community, port, ResourceStrings.GetString(82442456))
      ' Same status mapping as ReadFullStatus; a code that matches no case leaves statusText
      ' empty.
      statusCode = QueryValueText(ip, community, port, ResourceStrings.GetString(82442432))
      statusText = String.Empty

      Select Case statusCode
        Case ResourceStrings.GetString(82437027)
          statusText = ResourceStrings.GetString(82436987)
        Case ResourceStrings.GetString(82437019)
          statusText = ResourceStrings.GetString(82436983)
        Case ResourceStrings.GetString(82437011)
          statusText = ResourceStrings.GetString(82436965)
        Case ResourceStrings.GetString(82437003)
          statusText = ResourceStrings.GetString(82436958)
        Case ResourceStrings.GetString(82436995)
          statusText = ResourceStrings.GetString(82436943)
      End Select

      totalPages = QueryValueInt(ip, community, port, ResourceStrings.GetString(82387072))
      Dim counter2 As Int32 = QueryValueInt(ip, community, port, ResourceStrings.GetString(82386978))
      Dim counter3 As Int32 = QueryValueInt(ip, community, port, ResourceStrings.GetString(82387410))
      Dim counter4 As Int32 = QueryValueInt(ip, community, port, ResourceStrings.GetString(82387216))
      reportKind = ResourceStrings.GetString(82390056)
      Dim counter5 As Int32 = QueryValueInt(ip, community, port, ResourceStrings.GetString(82387072))
      Dim counter6 As Int32 = QueryValueInt(ip, community, port, ResourceStrings.GetString(82390956))
      doubleCountB = QueryValueInt(ip, community, port, ResourceStrings.GetString(82390876))
      singleCountB = QueryValueInt(ip, community, port, ResourceStrings.GetString(82386978))
      doubleCountA = QueryValueInt(ip, community, port, ResourceStrings.GetString(82393351))
      singleCountA = QueryValueInt(ip, community, port, ResourceStrings.GetString(82393823))
      ' Same weighting as in ReadFullStatus, e.g. doubleCountB = 800 and singleCountB = 75 give
      ' 800 * 2 + 75 = 1675. An overflow here is not handled by the SnmpException catch.
      Dim weightedCountA As Int32 = doubleCountA * 2 + singleCountA
      Dim weightedCountB As Int32 = doubleCountB * 2 + singleCountB

      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTimeDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82436922) & totalPages)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTimeDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82443894) & counter2)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTimeDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82443870) & counter3)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTimeDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388777) & counter5)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTimeDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388490) & counter6)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTimeDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388976) & doubleCountB)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTimeDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388944) & singleCountB)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTimeDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388912) & doubleCountA)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTimeDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388887) & singleCountA)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTimeDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388822) & weightedCountA)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTimeDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82388842) & weightedCountB)
      _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTimeDate & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82437485) & counter4)

      ' Same nine supply reads as ReadFullStatus, each carrying this routine's modelText.
      ReadSnmpSample(ip, community, port, data, totalPages, totalPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, modelText, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
      ReadSnmpSample(ip, community, port, data, totalPages, totalPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, modelText, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
      ReadSnmpSample(ip, community, port, data, totalPages, totalPages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, modelText, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
      ReadSnmpSample(ip, community, port, data, totalPages, totalPages, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, modelText, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
      ReadSnmpSampleDirect(ip, community, port, data, totalPages, totalPages, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, modelText, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
      ReadSnmpSampleDirect(ip, community, port, data, totalPages, totalPages, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Cyan, modelText, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
      ReadSnmpSampleDirect(ip, community, port, data, totalPages, totalPages, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, modelText, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
      ReadSnmpSampleDirect(ip, community, port, data, totalPages, totalPages, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, modelText, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
      ReadSnmpSampleDirect(ip, community, port, data, totalPages, totalPages, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, modelText, ResourceStrings.GetString(82390056), _deviceSerial, modelName)

      Try
        WriteXMLData(ip, community, port, reportKind, modelText, modelName, strTimeDate)
        ' Same argument order as in ReadFullStatus, including statusText in the ninth position.
        SaveInventoryReport(_deviceName, _deviceSerial, strTimeDate, reportKind, modelText, modelName, firstInfo, secondInfo, statusText, String.Empty, String.Empty, ip, thirdInfo, fixedText1, fixedText2)
      Catch ex As Exception
        _errorLog.Add(ResourceStrings.GetString(82438662))
        _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) &
               (ResourceStrings.GetString(82439651)))
        _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) &
          (ResourceStrings.GetString(82413964)) & ex.Message)
        _errorLog.Add(ResourceStrings.GetString(82438662))
        GravaLogError()
      End Try

      Alertas = GetDeviceAlerts(ip, community, port)
      Eventos = _deviceEvents.GetDeviceAlerts(ip, community, port, modelName, _deviceName, _deviceSerial, totalPages)
    Catch eSnmp As SnmpException
      _errorLog.Add(ResourceStrings.GetString(82438662))
      _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) &
             (ResourceStrings.GetString(82390052)))
      _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) &
        (ResourceStrings.GetString(82413964)) & ip)
      _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) &
        (ResourceStrings.GetString(82413964)) & eSnmp.Message)
      _errorLog.Add(ResourceStrings.GetString(82438662))
      ' As in the other routines, the exception is absorbed after logging and the method returns
      ' normally.
      GravaLogError()
    End Try
  End Sub

End Class
