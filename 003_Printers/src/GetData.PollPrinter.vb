' Asks a device over SNMP for one identifying value and calls the routine chosen for that reply.
' PollPrinter sends a single GET, keeps the reply's text up to the first semicolon, and shortens
' it to a known prefix through a long chain of StartsWith tests. A Select Case on that prefix then
' calls one of many routines, each with the same ip, community and version. The prefix chain must
' run before the Select Case, and a prefix only leads to a routine when some Case holds the same
' string. Trace entries go through _logger, while SNMP failures are added to _errorLog and then
' GravaLogError is called.
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Get Data"

#Region "Snmp V1/V2C"

  ''' <summary>
  ''' Runs one identification round for the device at ip and returns nothing. Its effect is the
  ''' routine it dispatches to, plus log entries. The version text sets the SNMP version of the
  ''' request, and the reply to one GET decides which routine runs. Every routine receives the
  ''' unchanged ip, community and version arguments with False as the fourth. Only SnmpException is
  ''' caught here, so any other exception, including one raised inside a dispatched routine, leaves
  ''' this method to the caller.
  ''' </summary>
  Private Sub PollPrinter(ByVal ip As String, ByVal [community] As String, ByVal version As String)
    Try

      ' Written before any network work, so a trace shows that a poll started even when the
      ' request fails. The second trace entry further down uses the same first argument, so the
      ' two can be paired in the log.
      _logger.TraceLog(ResourceStrings.GetString(82360461), ResourceStrings.GetString(82360433))

      Dim oPartnerIp As OctetString
      Dim paramsV1 As AgentParameters
      ' Declared As Object because the version switch assigns one of three packet classes. The
      ' pkt.Pdu access further down is therefore late-bound: it compiles only with Option Strict
      ' Off and is resolved at run time against whatever object Request returns.
      Dim pkt As Object
      Dim versaoDes As String

      ' The community text is wrapped as an OctetString, the form AgentParameters takes it in, and
      ' is sent exactly as given, with no trimming or case change. Unlike the version argument, it
      ' is not normalized anywhere in this method.
      oPartnerIp = New OctetString([community])

      paramsV1 = New AgentParameters(oPartnerIp)

      ' Upper-casing and trimming make the version test independent of letter case and surrounding
      ' spaces; a mixed-case value with a trailing space compares equal to its uppercase trimmed
      ' form. The three case strings must therefore be stored uppercase without spaces, or they
      ' can never match. Only versaoDes is normalized; the routines called later still receive the
      ' original version argument.
      versaoDes = version.ToUpper.Trim

      ' When the text matches none of the three cases, paramsV1.Version keeps whatever value
      ' AgentParameters had after construction, and no packet is assigned. The request further
      ' down is still built and sent in that case.
      Select Case versaoDes
        Case ResourceStrings.GetString(82414588)
          paramsV1.Version = SnmpVersion.Ver1
          pkt = New SnmpV1Packet

        Case ResourceStrings.GetString(82414568)
          paramsV1.Version = SnmpVersion.Ver2
          pkt = New SnmpV2Packet

        Case ResourceStrings.GetString(82414564)
          ' This branch still uses the community-based AgentParameters built above. No user name
          ' or key settings are made anywhere in this method.
          paramsV1.Version = SnmpVersion.Ver3
          pkt = New SnmpV3Packet

      End Select


      Dim agentIp As New SnmpSharpNet.IpAddress(ip)
      ' Targets UDP port 161, the standard SNMP agent port, with a 2000 ms timeout and one retry.
      ' An unanswered host can therefore hold this call for about two timeouts, roughly 4 seconds,
      ' before Request gives up. CType converts the SnmpSharpNet address to the framework
      ' IPAddress type.
      Dim target As New UdpTarget(CType(agentIp, System.Net.IPAddress), 161, 2000, 1)

      Dim pdu01 As New Pdu(PduType.Get)

      ' The PDU carries exactly one object identifier, read from the resources. The reply is read
      ' only at index 0, so this single entry decides the whole dispatch.
      pdu01.VbList.Add(ResourceStrings.GetString(82412659))

      ' The Finally closes the UDP target whether Request returns or throws. A thrown exception
      ' then keeps moving outward, and one of type SnmpException reaches the handler at the end of
      ' the method. On success, pkt holds the packet returned by Request.
      Try
          pkt = target.Request(pdu01, paramsV1)
      Finally
          target.Close()
      End Try

      ' Only the text form of the first variable binding's value is used; its SNMP type plays no
      ' part. Index 0 matches the single identifier added to the PDU above.
      Dim x As String = pkt.Pdu.VbList(0).Value.ToString()

      ' Split always returns at least one element, so s01(0) exists even when the text has no
      ' semicolon. "abc" gives "abc", while "abc;def;ghi" also gives "abc", and the later pieces
      ' are never read.
      Dim s01() = x.Split(";"c)

      ' Only the text before the first semicolon identifies the device. Leading spaces are kept,
      ' so text that starts with a space fails every prefix test that follows unless a prefix
      ' itself starts with one.
      Dim valor01 As String = s01(0)


      ' Each line is an independent If, not an ElseIf chain, so every line is tested in order
      ' against the current value. A match replaces the value with the prefix itself, so each
      ' later line tests the shortened text. If the value starts with P1 and P1 starts with a
      ' later prefix P2, the value ends as P2: the last matching line wins. StartsWith with a
      ' single string argument compares case-sensitively under the current culture.
      If valor01.StartsWith(ResourceStrings.GetString(82360393)) Then valor01 = ResourceStrings.GetString(82360393)
      If valor01.StartsWith(ResourceStrings.GetString(82360369)) Then valor01 = ResourceStrings.GetString(82360369)
      If valor01.StartsWith(ResourceStrings.GetString(82360346)) Then valor01 = ResourceStrings.GetString(82360346)
      If valor01.StartsWith(ResourceStrings.GetString(82360327)) Then valor01 = ResourceStrings.GetString(82360327)
      If valor01.StartsWith(ResourceStrings.GetString(82360800)) Then valor01 = ResourceStrings.GetString(82360800)
      If valor01.StartsWith(ResourceStrings.GetString(82360780)) Then valor01 = ResourceStrings.GetString(82360780)
      If valor01.StartsWith(ResourceStrings.GetString(82360744)) Then valor01 = ResourceStrings.GetString(82360744)
      If valor01.StartsWith(ResourceStrings.GetString(82360725)) Then valor01 = ResourceStrings.GetString(82360725)
      If valor01.StartsWith(ResourceStrings.GetString(82360701)) Then valor01 = ResourceStrings.GetString(82360701)
      If valor01.StartsWith(ResourceStrings.GetString(82360665)) Then valor01 = ResourceStrings.GetString(82360665)
      If valor01.StartsWith(ResourceStrings.GetString(82360644)) Then valor01 = ResourceStrings.GetString(82360644)
      If valor01.StartsWith(ResourceStrings.GetString(82360608)) Then valor01 = ResourceStrings.GetString(82360608)
      If valor01.StartsWith(ResourceStrings.GetString(82360588)) Then valor01 = ResourceStrings.GetString(82360588)
      If valor01.StartsWith(ResourceStrings.GetString(82361064)) Then valor01 = ResourceStrings.GetString(82361064)
      If valor01.StartsWith(ResourceStrings.GetString(82361047)) Then valor01 = ResourceStrings.GetString(82361047)
      If valor01.StartsWith(ResourceStrings.GetString(82361010)) Then valor01 = ResourceStrings.GetString(82361010)
      If valor01.StartsWith(ResourceStrings.GetString(82408122)) Then valor01 = ResourceStrings.GetString(82408122)
      If valor01.StartsWith(ResourceStrings.GetString(82360990)) Then valor01 = ResourceStrings.GetString(82360990)
      If valor01.StartsWith(ResourceStrings.GetString(82360961)) Then valor01 = ResourceStrings.GetString(82360961)
      If valor01.StartsWith(ResourceStrings.GetString(82360939)) Then valor01 = ResourceStrings.GetString(82360939)
      If valor01.StartsWith(ResourceStrings.GetString(82360904)) Then valor01 = ResourceStrings.GetString(82360904)
      If valor01.StartsWith(ResourceStrings.GetString(82360884)) Then valor01 = ResourceStrings.GetString(82360884)
      If valor01.StartsWith(ResourceStrings.GetString(82360858)) Then valor01 = ResourceStrings.GetString(82360858)
      If valor01.StartsWith(ResourceStrings.GetString(82360838)) Then valor01 = ResourceStrings.GetString(82360838)
      If valor01.StartsWith(ResourceStrings.GetString(82361314)) Then valor01 = ResourceStrings.GetString(82361314)
      If valor01.StartsWith(ResourceStrings.GetString(82361295)) Then valor01 = ResourceStrings.GetString(82361295)
      If valor01.StartsWith(ResourceStrings.GetString(82361256)) Then valor01 = ResourceStrings.GetString(82361256)
      If valor01.StartsWith(ResourceStrings.GetString(82361237)) Then valor01 = ResourceStrings.GetString(82361237)
      ' Reordering these lines changes results only where one prefix begins with another. Two
      ' prefixes of the same text are always prefixes of each other, so where no prefixes overlap,
      ' at most one line fires and the order does not matter.
      If valor01.StartsWith(ResourceStrings.GetString(82361201)) Then valor01 = ResourceStrings.GetString(82361201)
      If valor01.StartsWith(ResourceStrings.GetString(82361181)) Then valor01 = ResourceStrings.GetString(82361181)
      If valor01.StartsWith(ResourceStrings.GetString(82361144)) Then valor01 = ResourceStrings.GetString(82361144)
      If valor01.StartsWith(ResourceStrings.GetString(82361122)) Then valor01 = ResourceStrings.GetString(82361122)
      If valor01.StartsWith(ResourceStrings.GetString(82361102)) Then valor01 = ResourceStrings.GetString(82361102)
      If valor01.StartsWith(ResourceStrings.GetString(82361579)) Then valor01 = ResourceStrings.GetString(82361579)
      If valor01.StartsWith(ResourceStrings.GetString(82361558)) Then valor01 = ResourceStrings.GetString(82361558)
      If valor01.StartsWith(ResourceStrings.GetString(82361522)) Then valor01 = ResourceStrings.GetString(82361522)
      If valor01.StartsWith(ResourceStrings.GetString(82361498)) Then valor01 = ResourceStrings.GetString(82361498)
      If valor01.StartsWith(ResourceStrings.GetString(82361478)) Then valor01 = ResourceStrings.GetString(82361478)
      If valor01.StartsWith(ResourceStrings.GetString(82361443)) Then valor01 = ResourceStrings.GetString(82361443)
      If valor01.StartsWith(ResourceStrings.GetString(82361423)) Then valor01 = ResourceStrings.GetString(82361423)
      If valor01.StartsWith(ResourceStrings.GetString(82361399)) Then valor01 = ResourceStrings.GetString(82361399)
      If valor01.StartsWith(ResourceStrings.GetString(82361360)) Then valor01 = ResourceStrings.GetString(82361360)
      ' To route new reply text, a line here must shorten it to a string that also appears as a
      ' Case below. A prefix added here without a matching Case leaves the value matching nothing.
      ' A Case added without a line here matches only a reply whose text before the semicolon is
      ' exactly that string.
      If valor01.StartsWith(ResourceStrings.GetString(82361852)) Then valor01 = ResourceStrings.GetString(82361852)
      If valor01.StartsWith(ResourceStrings.GetString(82361816)) Then valor01 = ResourceStrings.GetString(82361816)
      If valor01.StartsWith(ResourceStrings.GetString(82361797)) Then valor01 = ResourceStrings.GetString(82361797)
      If valor01.StartsWith(ResourceStrings.GetString(82361761)) Then valor01 = ResourceStrings.GetString(82361761)
      If valor01.StartsWith(ResourceStrings.GetString(82361737)) Then valor01 = ResourceStrings.GetString(82361737)
      If valor01.StartsWith(ResourceStrings.GetString(82361714)) Then valor01 = ResourceStrings.GetString(82361714)
      If valor01.StartsWith(ResourceStrings.GetString(82361694)) Then valor01 = ResourceStrings.GetString(82361694)
      If valor01.StartsWith(ResourceStrings.GetString(82361658)) Then valor01 = ResourceStrings.GetString(82361658)
      If valor01.StartsWith(ResourceStrings.GetString(82361636)) Then valor01 = ResourceStrings.GetString(82361636)
      If valor01.StartsWith(ResourceStrings.GetString(82361600)) Then valor01 = ResourceStrings.GetString(82361600)
      If valor01.StartsWith(ResourceStrings.GetString(82362093)) Then valor01 = ResourceStrings.GetString(82362093)
      If valor01.StartsWith(ResourceStrings.GetString(82362076)) Then valor01 = ResourceStrings.GetString(82362076)
      If valor01.StartsWith(ResourceStrings.GetString(82362050)) Then valor01 = ResourceStrings.GetString(82362011)
      If valor01.StartsWith(ResourceStrings.GetString(82361994)) Then valor01 = ResourceStrings.GetString(82361994)
      If valor01.StartsWith(ResourceStrings.GetString(82361972)) Then valor01 = ResourceStrings.GetString(82361972)
      If valor01.StartsWith(ResourceStrings.GetString(82361936)) Then valor01 = ResourceStrings.GetString(82361936)
      If valor01.StartsWith(ResourceStrings.GetString(82361917)) Then valor01 = ResourceStrings.GetString(82361917)
      If valor01.StartsWith(ResourceStrings.GetString(82361881)) Then valor01 = ResourceStrings.GetString(82361881)
      If valor01.StartsWith(ResourceStrings.GetString(82361858)) Then valor01 = ResourceStrings.GetString(82361858)
      If valor01.StartsWith(ResourceStrings.GetString(82362350)) Then valor01 = ResourceStrings.GetString(82362350)
      If valor01.StartsWith(ResourceStrings.GetString(82362315)) Then valor01 = ResourceStrings.GetString(82362315)
      If valor01.StartsWith(ResourceStrings.GetString(82362295)) Then valor01 = ResourceStrings.GetString(82362295)
      If valor01.StartsWith(ResourceStrings.GetString(82362259)) Then valor01 = ResourceStrings.GetString(82362259)
      If valor01.StartsWith(ResourceStrings.GetString(82362236)) Then valor01 = ResourceStrings.GetString(82362236)
      If valor01.StartsWith(ResourceStrings.GetString(82362200)) Then valor01 = ResourceStrings.GetString(82362200)
      If valor01.StartsWith(ResourceStrings.GetString(82362181)) Then valor01 = ResourceStrings.GetString(82362181)
      If valor01.StartsWith(ResourceStrings.GetString(82362144)) Then valor01 = ResourceStrings.GetString(82362144)
      If valor01.StartsWith(ResourceStrings.GetString(82362125)) Then valor01 = ResourceStrings.GetString(82362125)
      If valor01.StartsWith(ResourceStrings.GetString(82358506)) Then valor01 = ResourceStrings.GetString(82358506)
      If valor01.StartsWith(ResourceStrings.GetString(82358487)) Then valor01 = ResourceStrings.GetString(82358487)
      If valor01.StartsWith(ResourceStrings.GetString(82358448)) Then valor01 = ResourceStrings.GetString(82358448)
      If valor01.StartsWith(ResourceStrings.GetString(82358429)) Then valor01 = ResourceStrings.GetString(82358429)
      If valor01.StartsWith(ResourceStrings.GetString(82358404)) Then valor01 = ResourceStrings.GetString(82358404)
      ' Here too the stored string differs from the tested prefix. The stored one is what the
      ' 82358358 case matches (its reader is in no file, so it runs nothing), and the tested
      ' identifier appears in no case.
      If valor01.StartsWith(ResourceStrings.GetString(82358373)) Then valor01 = ResourceStrings.GetString(82358358)
      If valor01.StartsWith(ResourceStrings.GetString(82358329)) Then valor01 = ResourceStrings.GetString(82358329)
      If valor01.StartsWith(ResourceStrings.GetString(82358304)) Then valor01 = ResourceStrings.GetString(82358304)
      If valor01.StartsWith(ResourceStrings.GetString(82358284)) Then valor01 = ResourceStrings.GetString(82358284)
      If valor01.StartsWith(ResourceStrings.GetString(82358760)) Then valor01 = ResourceStrings.GetString(82358760)
      If valor01.StartsWith(ResourceStrings.GetString(82358740)) Then valor01 = ResourceStrings.GetString(82358740)
      If valor01.StartsWith(ResourceStrings.GetString(82358716)) Then valor01 = ResourceStrings.GetString(82358716)
      If valor01.StartsWith(ResourceStrings.GetString(82358680)) Then valor01 = ResourceStrings.GetString(82358680)
      If valor01.StartsWith(ResourceStrings.GetString(82358660)) Then valor01 = ResourceStrings.GetString(82358660)
      If valor01.StartsWith(ResourceStrings.GetString(82358639)) Then valor01 = ResourceStrings.GetString(82358639)
      If valor01.StartsWith(ResourceStrings.GetString(82358600)) Then valor01 = ResourceStrings.GetString(82358600)
      If valor01.StartsWith(ResourceStrings.GetString(82358580)) Then valor01 = ResourceStrings.GetString(82358580)
      If valor01.StartsWith(ResourceStrings.GetString(82358553)) Then valor01 = ResourceStrings.GetString(82358553)
      If valor01.StartsWith(ResourceStrings.GetString(82358529)) Then valor01 = ResourceStrings.GetString(82358529)
      If valor01.StartsWith(ResourceStrings.GetString(82359021)) Then valor01 = ResourceStrings.GetString(82359021)
      If valor01.StartsWith(ResourceStrings.GetString(82358997)) Then valor01 = ResourceStrings.GetString(82358997)
      If valor01.StartsWith(ResourceStrings.GetString(82358963)) Then valor01 = ResourceStrings.GetString(82358963)
      If valor01.StartsWith(ResourceStrings.GetString(82358943)) Then valor01 = ResourceStrings.GetString(82358943)
      If valor01.StartsWith(ResourceStrings.GetString(82358907)) Then valor01 = ResourceStrings.GetString(82358907)
      If valor01.StartsWith(ResourceStrings.GetString(82358887)) Then valor01 = ResourceStrings.GetString(82358887)
      If valor01.StartsWith(ResourceStrings.GetString(82358851)) Then valor01 = ResourceStrings.GetString(82358851)
      If valor01.StartsWith(ResourceStrings.GetString(82358831)) Then valor01 = ResourceStrings.GetString(82358831)
      If valor01.StartsWith(ResourceStrings.GetString(82358795)) Then valor01 = ResourceStrings.GetString(82358795)
      If valor01.StartsWith(ResourceStrings.GetString(82359287)) Then valor01 = ResourceStrings.GetString(82359287)
      If valor01.StartsWith(ResourceStrings.GetString(82359249)) Then valor01 = ResourceStrings.GetString(82359249)
      If valor01.StartsWith(ResourceStrings.GetString(82359232)) Then valor01 = ResourceStrings.GetString(82359232)
      If valor01.StartsWith(ResourceStrings.GetString(82359212)) Then valor01 = ResourceStrings.GetString(82359212)
      If valor01.StartsWith(ResourceStrings.GetString(82359177)) Then valor01 = ResourceStrings.GetString(82359177)
      If valor01.StartsWith(ResourceStrings.GetString(82359157)) Then valor01 = ResourceStrings.GetString(82359157)
      If valor01.StartsWith(ResourceStrings.GetString(82359132)) Then valor01 = ResourceStrings.GetString(82359132)
      ' Text that starts with none of these prefixes passes through the chain unchanged. The
      ' Select Case then compares the raw text before the semicolon, and an exact match is the
      ' only way such text reaches a routine.
      If valor01.StartsWith(ResourceStrings.GetString(82359097)) Then valor01 = ResourceStrings.GetString(82359097)
      If valor01.StartsWith(ResourceStrings.GetString(82359087)) Then valor01 = ResourceStrings.GetString(82359087)
      If valor01.StartsWith(ResourceStrings.GetString(82359051)) Then valor01 = ResourceStrings.GetString(82359051)
      If valor01.StartsWith(ResourceStrings.GetString(82359546)) Then valor01 = ResourceStrings.GetString(82359546)
      If valor01.StartsWith(ResourceStrings.GetString(82359514)) Then valor01 = ResourceStrings.GetString(82359514)
      If valor01.StartsWith(ResourceStrings.GetString(82359495)) Then valor01 = ResourceStrings.GetString(82359495)
      If valor01.StartsWith(ResourceStrings.GetString(82359456)) Then valor01 = ResourceStrings.GetString(82359456)
      If valor01.StartsWith(ResourceStrings.GetString(82359434)) Then valor01 = ResourceStrings.GetString(82359434)
      If valor01.StartsWith(ResourceStrings.GetString(82359415)) Then valor01 = ResourceStrings.GetString(82359415)
      If valor01.StartsWith(ResourceStrings.GetString(82359377)) Then valor01 = ResourceStrings.GetString(82359377)
      If valor01.StartsWith(ResourceStrings.GetString(82359351)) Then valor01 = ResourceStrings.GetString(82359351)
      If valor01.StartsWith(ResourceStrings.GetString(82359315)) Then valor01 = ResourceStrings.GetString(82359315)
      If valor01.StartsWith(ResourceStrings.GetString(82359805)) Then valor01 = ResourceStrings.GetString(82359805)
      If valor01.StartsWith(ResourceStrings.GetString(82359782)) Then valor01 = ResourceStrings.GetString(82359782)
      If valor01.StartsWith(ResourceStrings.GetString(82359747)) Then valor01 = ResourceStrings.GetString(82359747)
      If valor01.StartsWith(ResourceStrings.GetString(82359727)) Then valor01 = ResourceStrings.GetString(82359727)
      If valor01.StartsWith(ResourceStrings.GetString(82359691)) Then valor01 = ResourceStrings.GetString(82359691)
      If valor01.StartsWith(ResourceStrings.GetString(82359671)) Then valor01 = ResourceStrings.GetString(82359671)
      If valor01.StartsWith(ResourceStrings.GetString(82359632)) Then valor01 = ResourceStrings.GetString(82359632)
      If valor01.StartsWith(ResourceStrings.GetString(82359612)) Then valor01 = ResourceStrings.GetString(82359612)
      If valor01.StartsWith(ResourceStrings.GetString(82359577)) Then valor01 = ResourceStrings.GetString(82359577)
      If valor01.StartsWith(ResourceStrings.GetString(82359554)) Then valor01 = ResourceStrings.GetString(82359554)
      If valor01.StartsWith(ResourceStrings.GetString(82360042)) Then valor01 = ResourceStrings.GetString(82360042)
      If valor01.StartsWith(ResourceStrings.GetString(82360022)) Then valor01 = ResourceStrings.GetString(82360022)
      If valor01.StartsWith(ResourceStrings.GetString(82359987)) Then valor01 = ResourceStrings.GetString(82359987)
      If valor01.StartsWith(ResourceStrings.GetString(82359967)) Then valor01 = ResourceStrings.GetString(82359967)
      If valor01.StartsWith(ResourceStrings.GetString(82359928)) Then valor01 = ResourceStrings.GetString(82359928)
      If valor01.StartsWith(ResourceStrings.GetString(82359896)) Then valor01 = ResourceStrings.GetString(82359896)
      If valor01.StartsWith(ResourceStrings.GetString(82359877)) Then valor01 = ResourceStrings.GetString(82359877)
      If valor01.StartsWith(ResourceStrings.GetString(82359854)) Then valor01 = ResourceStrings.GetString(82359854)
      If valor01.StartsWith(ResourceStrings.GetString(82359819)) Then valor01 = ResourceStrings.GetString(82359819)
      ' As the last line, this test can still override any earlier result whose text starts with
      ' its string.
      If valor01.StartsWith(ResourceStrings.GetString(82360309)) Then valor01 = ResourceStrings.GetString(82360309)

      ' Logs the normalized value, not the raw reply, so the trace shows exactly the text the
      ' Select Case is about to compare. Once a reply has been shortened, the rest of its text
      ' before the semicolon cannot be recovered from this entry.
      _logger.TraceLog(ResourceStrings.GetString(82360461), ResourceStrings.GetString(82396346) & valor01)

      ' Each case compares the whole normalized value for equality, and Select Case runs only the
      ' first case that matches. A value that matches no case runs no routine and logs no error;
      ' the trace entry just above is the only record of it. The cases 82360286 and 82360175
      ' (whose readers are in no file, so they run nothing), QueryDevice17, PollDevice106,
      ' PollDevice107 and QueryPrinterStatus10 use strings that no StartsWith line assigns. They
      ' match only when the text before the first semicolon is exactly that string.
      Select Case valor01

        ' The Case list is ordered independently of the prefix lines above. Moving a Case changes
        ' behaviour only when two resource strings hold equal text.
        Case ResourceStrings.GetString(82361237)
          ' Each routine gets the original version argument, not the uppercased versaoDes, plus
          ' the literal False. Any version comparison inside a routine therefore sees the caller's
          ' text exactly as it was passed in.
          CollectExtendedData(ip, [community], version, False)

        Case ResourceStrings.GetString(82360286)

        Case ResourceStrings.GetString(82360255)
          QueryDevice17(ip, [community], version, False)

        Case ResourceStrings.GetString(82360219)
          PollDevice106(ip, [community], version, False)

        Case ResourceStrings.GetString(82360199)
          PollDevice107(ip, [community], version, False)

        Case ResourceStrings.GetString(82360393)
          PollDeviceSimple(ip, [community], version, False)

        Case ResourceStrings.GetString(82360175)

        Case ResourceStrings.GetString(82360369)
          QueryDevice18(ip, [community], version, False)

        Case ResourceStrings.GetString(82360327)
          ProcessInkDeviceAlt(ip, [community], version, False)

        Case ResourceStrings.GetString(82360800)
          CollectBasicData(ip, [community], version, False)

        Case ResourceStrings.GetString(82360150)
          QueryPrinterStatus10(ip, [community], version, False)

        Case ResourceStrings.GetString(82360780)
          CollectDeviceStatus2(ip, [community], version, False)

        Case ResourceStrings.GetString(82360744)
          ReportColorDevice(ip, [community], version, False)

        ' An empty Case. A value shortened to this prefix by its line above stops here, so no
        ' routine runs and Select Case does not fall through to later cases. The trace entry
        ' written just before the Select Case is the only record of the value.
        Case ResourceStrings.GetString(82360725)

        Case ResourceStrings.GetString(82360701)
          QueryDevice19(ip, [community], version, False)

        Case ResourceStrings.GetString(82360665)
          PollDevice108(ip, [community], version, False)

        Case ResourceStrings.GetString(82360644)
          CollectDeviceData14(ip, [community], version, False)

        Case ResourceStrings.GetString(82360608)
          QueryDeviceSnmp12(ip, [community], version, False)

        Case ResourceStrings.GetString(82360588)
          PollDevice109(ip, [community], version, False)

        Case ResourceStrings.GetString(82361064)
          PollSnmpDevice14(ip, [community], version, False)

        Case ResourceStrings.GetString(82361010)
          PollPrinterStatus6(ip, [community], version, False)

        Case ResourceStrings.GetString(82408122)
          ReadFuserSupplyReport(ip, [community], version, False)

        Case ResourceStrings.GetString(82360990)
          PollDevice110(ip, [community], version, False)

        Case ResourceStrings.GetString(82360961)
          PollPrinterStatus7(ip, [community], version, False)

        Case ResourceStrings.GetString(82360939)
          PollPrinter54(ip, [community], version, False)

        Case ResourceStrings.GetString(82360904)
          PollSnmpDevice15(ip, [community], version, False)

        Case ResourceStrings.GetString(82360884)
          ReadColorData(ip, [community], version, False)

        Case ResourceStrings.GetString(82360858)
          CollectColorLaser(ip, [community], version, False)

        Case ResourceStrings.GetString(82360838)
          CollectSolidInk(ip, [community], version, False)

        Case ResourceStrings.GetString(82361314)
          CollectMonochrome(ip, [community], version, False)

        Case ResourceStrings.GetString(82361295)
          CollectMonoWithDrum(ip, [community], version, False)

        Case ResourceStrings.GetString(82361256)
          CollectLegacyData(ip, [community], version, False)

        Case ResourceStrings.GetString(82360346)
          ProcessInkDevice(ip, [community], version, False)

        Case ResourceStrings.GetString(82361201)
          ProcessTonerDevice(ip, [community], version, False)

        Case ResourceStrings.GetString(82361181)
          ReportAllSupplies(ip, [community], version, False)

        Case ResourceStrings.GetString(82361144)
          ReportTonerLevels(ip, [community], version, False)

        Case ResourceStrings.GetString(82361122)
          ReportSupplyCounters(ip, [community], version, False)

        Case ResourceStrings.GetString(82361102)
          ReportTransferRollerStatus(ip, [community], version, False)

        Case ResourceStrings.GetString(82361579)
          ReadMonochromeData(ip, [community], version, False)

        Case ResourceStrings.GetString(82361558)
          ReadSolidInkData(ip, [community], version, False)

        Case ResourceStrings.GetString(82361522)
          CollectDeviceData15(ip, [community], version, False)

        Case ResourceStrings.GetString(82361498)
          CollectCounterData2(ip, [community], version, False)

        Case ResourceStrings.GetString(82361478)
          QueryDeviceSupplies2(ip, [community], version, False)

        Case ResourceStrings.GetString(82361443)
          ReadFullSupplyReport(ip, [community], version, False)

        Case ResourceStrings.GetString(82361423)
          ReadBasicCounters(ip, [community], version, False)

        Case ResourceStrings.GetString(82361399)
          ReadTransferKitReport(ip, [community], version, False)

        Case ResourceStrings.GetString(82361047)
          CollectTonerCounters(ip, [community], version, False)

        Case ResourceStrings.GetString(82361360)
          CollectBlackTonerCounters(ip, [community], version, False)

        Case ResourceStrings.GetString(82361852)
          CollectTonerAndDrumCounters(ip, [community], version, False)

        Case ResourceStrings.GetString(82361816)
          CollectSolidInkCounters(ip, [community], version, False)

        Case ResourceStrings.GetString(82361797)
          CollectPageCountersAndSupplies(ip, [community], version, False)

        Case ResourceStrings.GetString(82361761)
          CollectBasicPageCount(ip, [community], version, False)

        Case ResourceStrings.GetString(82361737)
          CollectAlternateSupplies(ip, [community], version, False)

        Case ResourceStrings.GetString(82361714)
          CollectCounterSupplies(ip, [community], version, False)

        Case ResourceStrings.GetString(82361694)
          CollectFullSupplyReport(ip, [community], version, False)

        Case ResourceStrings.GetString(82361658)
          ReportMonoDevice(ip, [community], version, False)

        Case ResourceStrings.GetString(82361636)
          ReportSolidInkDevice(ip, [community], version, False)

        Case ResourceStrings.GetString(82361600)
          ReportImageTransferDevice(ip, [community], version, False)

        Case ResourceStrings.GetString(82362093)
          BuildFullReport(ip, [community], version, False)

        Case ResourceStrings.GetString(82362076)
          BuildCounterReport2(ip, [community], version, False)

        ' Reached in two ways. The prefix chain rewrites a value that begins with the string under
        ' identifier 82362050 to the 82362011 string. A reply whose text before the semicolon is
        ' exactly the 82362011 string also lands here.
        Case ResourceStrings.GetString(82362011)
          BuildBlackReport(ip, [community], version, False)

        Case ResourceStrings.GetString(82361994)
          BuildTonerReport(ip, [community], version, False)

        Case ResourceStrings.GetString(82361972)
          ReadMonochromeSupplies(ip, [community], version, False)

        Case ResourceStrings.GetString(82361936)
          ReadColorSupplies(ip, [community], version, False)

        Case ResourceStrings.GetString(82361917)
          ReadBasicSupplies(ip, [community], version, False)

        Case ResourceStrings.GetString(82361881)
          ReadExtendedCounters(ip, [community], version, False)

        Case ResourceStrings.GetString(82361858)
          CollectStatusFull(ip, [community], version, False)

        Case ResourceStrings.GetString(82362350)
          CollectStatusBasic(ip, [community], version, False)

        Case ResourceStrings.GetString(82362315)
          CollectStatusWithAdjust(ip, [community], version, False)

        Case ResourceStrings.GetString(82362295)
          CollectStatusMinimal(ip, [community], version, False)

        Case ResourceStrings.GetString(82362259)
          ReadDeviceCountersFull(ip, [community], version, False)

        Case ResourceStrings.GetString(82362236)
          ReadDeviceCountersDelta(ip, [community], version, False)

        Case ResourceStrings.GetString(82362200)
          ReadDeviceCountersTotal(ip, [community], version, False)

        Case ResourceStrings.GetString(82362181)
          CollectFullStatus(ip, [community], version, False)

        ' The chosen routine is called directly, so its call completes before PollPrinter returns.
        ' The time spent per device includes both the request above and that routine's own work.
        Case ResourceStrings.GetString(82362144)
          CollectBasicStatus(ip, [community], version, False)

        Case ResourceStrings.GetString(82362125)
          CollectStatusWithCounters(ip, [community], version, False)

        Case ResourceStrings.GetString(82358506)
          CollectColorStatus(ip, [community], version, False)

        Case ResourceStrings.GetString(82358487)
          ProcessColorPrinter(ip, [community], version, False)

        Case ResourceStrings.GetString(82358448)
          ProcessMonochromePrinter(ip, [community], version, False)

        Case ResourceStrings.GetString(82358429)
          ProcessColorImageUnitPrinter(ip, [community], version, False)

        Case ResourceStrings.GetString(82358404)
          ProcessCounterOnlyPrinter(ip, [community], version, False)

        Case ResourceStrings.GetString(82358358)

        ' Also empty. Values normalized to this prefix, or to the one in the next Case, stop here
        ' with no routine called and nothing logged beyond the trace entry.
        Case ResourceStrings.GetString(82358329)

        Case ResourceStrings.GetString(82358304)

        Case ResourceStrings.GetString(82358284)
          ReadPrinterWithFuser(ip, [community], version, False)

        Case ResourceStrings.GetString(82358760)
          ReadColorPrinterSupplies(ip, [community], version, False)

        Case ResourceStrings.GetString(82358740)
          ReadMonoPrinterCounters(ip, [community], version, False)

        Case ResourceStrings.GetString(82358716)
          ReadPageCounterPrinter(ip, [community], version, False)

        Case ResourceStrings.GetString(82358680)
          ReadLegacyPrinterCounters(ip, [community], version, False)

        Case ResourceStrings.GetString(82358639)
          ProcessDeviceFullA(ip, [community], version, False)

        Case ResourceStrings.GetString(82358600)
          ProcessDeviceBasic(ip, [community], version, False)

        Case ResourceStrings.GetString(82358580)
          ProcessDeviceCorotron(ip, [community], version, False)

        Case ResourceStrings.GetString(82358553)
          ProcessDeviceMono(ip, [community], version, False)

        Case ResourceStrings.GetString(82358529)
          ReadBasicSupplies2(ip, [community], version, False)

        ' The whole Select Case sits inside the outer Try. An SnmpException thrown inside any
        ' dispatched routine is therefore caught by the same handler below and logged with this
        ' ip.
        Case ResourceStrings.GetString(82359021)
          ReadTonerAndDrumLevelsParsed(ip, [community], version, False)

        Case ResourceStrings.GetString(82358997)
          ReadAllSupplies(ip, [community], version, False)

        Case ResourceStrings.GetString(82358963)
          ReadTonerAndDrumLevels(ip, [community], version, False)

        Case ResourceStrings.GetString(82358943)
          ReportPrinterStatus(ip, [community], version, False)

        Case ResourceStrings.GetString(82358907)
          ReportPrinterStatusExtended(ip, [community], version, False)

        Case ResourceStrings.GetString(82358887)
          ReportPrinterStatusBasic(ip, [community], version, False)

        Case ResourceStrings.GetString(82358851)
          ReadFullReport(ip, [community], version, False)

        Case ResourceStrings.GetString(82358831)
          ReadBasicReport(ip, [community], version, False)

        Case ResourceStrings.GetString(82358795)
          ReadAlternateReport(ip, [community], version, False)

        Case ResourceStrings.GetString(82359287)
          ExportDeviceRecords2(ip, [community], version, False)

        ' Empty as well. A value shortened to this prefix by its line above ends the Select Case
        ' here without calling anything.
        Case ResourceStrings.GetString(82359249)

        Case ResourceStrings.GetString(82359232)
          CollectStandardReport(ip, [community], version, False)

        Case ResourceStrings.GetString(82359212)
          CollectReportWithTransferRoller(ip, [community], version, False)

        Case ResourceStrings.GetString(82359177)
          CollectColorReport(ip, [community], version, False)

        Case ResourceStrings.GetString(82359157)
          CollectMonoReport(ip, [community], version, False)

        Case ResourceStrings.GetString(82359132)
          CollectBasicReport3(ip, [community], version, False)

        Case ResourceStrings.GetString(82359097)
          ReportFullSupplies(ip, [community], version, False)

        Case ResourceStrings.GetString(82359087)
          ReportTonerSupplies(ip, [community], version, False)

        Case ResourceStrings.GetString(82359051)
          ReportBasicCounters(ip, [community], version, False)

        Case ResourceStrings.GetString(82359546)
          ReportExtendedCounters(ip, [community], version, False)

        Case ResourceStrings.GetString(82359514)
          CollectMonoSupplies2(ip, [community], version, False)

        Case ResourceStrings.GetString(82359495)
          CollectColorSupplies2(ip, [community], version, False)

        Case ResourceStrings.GetString(82359456)
          CollectFullSupplyDetails(ip, [community], version, False)

        Case ResourceStrings.GetString(82359434)
          CollectBasicSupplies2(ip, [community], version, False)

        Case ResourceStrings.GetString(82359415)
          ProcessFullReport(ip, [community], version, False)

        Case ResourceStrings.GetString(82359377)
          ProcessTonerReport(ip, [community], version, False)

        Case ResourceStrings.GetString(82359351)
          ProcessCounterReport(ip, [community], version, False)

        Case ResourceStrings.GetString(82359315)
          WriteFullReport2(ip, [community], version, False)

        Case ResourceStrings.GetString(82359805)
          WriteTonerReport(ip, [community], version, False)

        Case ResourceStrings.GetString(82359782)
          WriteConsumablesReport(ip, [community], version, False)

        Case ResourceStrings.GetString(82359747)
          WriteCounterReport(ip, [community], version, False)

        Case ResourceStrings.GetString(82359727)
          CollectStandardReport2(ip, [community], version, False)

        Case ResourceStrings.GetString(82359691)
          CollectBasicReport4(ip, [community], version, False)

        Case ResourceStrings.GetString(82359671)
          CollectMixedReport(ip, [community], version, False)

        Case ResourceStrings.GetString(82359632)
          CollectFullColorReport(ip, [community], version, False)

        Case ResourceStrings.GetString(82359612)
          CollectFullDeviceData(ip, [community], version, False)

        Case ResourceStrings.GetString(82359577)
          CollectColorDeviceData(ip, [community], version, False)

        Case ResourceStrings.GetString(82359554)
          CollectBasicDeviceData(ip, [community], version, False)

        Case ResourceStrings.GetString(82360042)
          CollectMonochromeDeviceData(ip, [community], version, False)

        Case ResourceStrings.GetString(82360022)
          CollectSimpleDeviceData(ip, [community], version, False)

        Case ResourceStrings.GetString(82359987)
          CollectCounterData3(ip, [community], version, False)

        Case ResourceStrings.GetString(82359967)
          CollectMonoCounterData(ip, [community], version, False)

        Case ResourceStrings.GetString(82359928)
          CollectPageCountData(ip, [community], version, False)

        Case ResourceStrings.GetString(82359896)
          CollectDataWithErrorLog(ip, [community], version, False)

        Case ResourceStrings.GetString(82359877)
          CollectSupplyLevels(ip, [community], version, False)

        Case ResourceStrings.GetString(82359854)
          CollectMonochromeStatus(ip, [community], version, False)

        Case ResourceStrings.GetString(82359819)
          CollectColorStatus2(ip, [community], version, False)

        ' The last Case. A value that matches nothing here leaves the Select Case silently, and
        ' the method returns normally without touching _errorLog.
        Case ResourceStrings.GetString(82360309)
          CollectXeroxStatus(ip, [community], version, False)

      End Select

    Catch excpt As SnmpException

      ' Only an SnmpException reaches this handler. The same separator entry opens and closes the
      ' block. Between them, three timestamped lines record a fixed message, the ip and the
      ' exception message, with the last two sharing the same resource text after the time.
      _errorLog.Add(ResourceStrings.GetString(82438662))
      ' Format with a date pattern string renders Date.Now as text. Each line reads Date.Now
      ' again, so the three timestamps can differ slightly if the clock ticks between them.
      _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82360114))
      _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
      _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & excpt.Message)
      _errorLog.Add(ResourceStrings.GetString(82438662))
      ' Called only after all five entries are in _errorLog, so it sees the whole block. The
      ' exception is not rethrown, so the caller gets a normal return after an SNMP failure and
      ' learns of it only through these log entries.
      GravaLogError()
    End Try
  End Sub

#End Region

#End Region

End Class
