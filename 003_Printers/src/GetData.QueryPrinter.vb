' Works out what kind of printer answers at one address over SNMP, then hands the work to a
' collector chosen for that kind. QueryPrinter sends one Get request as a probe. It then calls
' QueryValueText with several keys kept in resources, moving from one key to another when an
' answer is blank or a sentinel. The text it settles on is logged and shortened to a canonical
' label by an ordered chain of prefix and substring rules. A Select Case matches that label and
' calls a collector, passing each the same address, community and version strings. Only
' SnmpException is caught and logged here.
Imports System.Net

Partial Public Class GetData
#Region "Functions"

    ''' <summary>
    ''' Takes the printer address as text, the community string and a version word. It returns
    ''' nothing; its results show up only through the collector it calls and the trace log. The
    ''' version word decides both the agent version and the packet class built before the probe.
    ''' </summary>
    Private Sub QueryPrinter(ByVal strIPAddr As String, ByVal strSnmpCommunity As String, ByVal strVersions As String)

        ' The outer Try covers the whole method, so an SnmpException from the probe, from any
        ' QueryValueText call or from the chosen collector ends the method with one log line.
        ' Other exception types are not caught here and reach the caller.
        Try
            Dim strVendor As String
            ' The community text is wrapped in an OctetString, the form AgentParameters takes.
            ' This agent object serves only the probe request; the later lookups get the raw
            ' community and version strings again.
            Dim objOctet As New SnmpSharpNet.OctetString(strSnmpCommunity)
            Dim ObjAgent As New SnmpSharpNet.AgentParameters(objOctet)
            ' Declared without a type, so it is late-bound. It first holds a freshly built packet,
            ' is then replaced by whatever Request returns, and its members are resolved at run
            ' time.
            Dim objResult
            Dim objPdu As SnmpSharpNet.Pdu
            ' Records whether the first QueryValueText answer got past every sentinel check; that
            ' decides whether the second key is still queried afterwards.
            Dim IsVendor As Boolean

            ' The version word is upper-cased and trimmed before matching, so " v2 " selects the
            ' Ver2 branch. Each branch sets the agent version together with a matching packet
            ' object.
            Select Case strVersions.ToUpper.Trim
                Case Is = "V1"
                    ObjAgent.Version = SnmpSharpNet.SnmpVersion.Ver1
                    objResult = New SnmpSharpNet.SnmpV1Packet
                Case Is = "V2"
                    ObjAgent.Version = SnmpSharpNet.SnmpVersion.Ver2
                    objResult = New SnmpSharpNet.SnmpV2Packet
                Case Is = "V3"
                    ObjAgent.Version = SnmpSharpNet.SnmpVersion.Ver3
                    objResult = New SnmpSharpNet.SnmpV3Packet
            End Select
            ' The address text is parsed into the library's IpAddress and then converted to
            ' System.Net.IPAddress, the type the UdpTarget constructor takes; that conversion is
            ' why System.Net is imported.
            Dim objIpAddr As New SnmpSharpNet.IpAddress(strIPAddr)
            ' UdpTarget gets port 161, the standard SNMP agent port, a 2000 millisecond timeout
            ' and one retry. An address that does not answer therefore costs up to two 2000 ms
            ' waits before Request gives up.
            Dim objTrgt As New SnmpSharpNet.UdpTarget(CType(objIpAddr, IPAddress), 161, 2000, 1)
            ' A Get PDU with a single variable binding. Its key comes from resource 82386131, the
            ' same key the later fallback chain uses as its third choice.
            objPdu = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
            objPdu.VbList.Add(ResourceStrings.GetString(82386131))

            ' Starts true, and each sentinel check that swaps in the second key's answer clears
            ' it.
            IsVendor = True
            ' The Finally closes the UDP target whether or not Request throws, so the socket is
            ' released before any exception moves on to the outer Catch.
            Try
                ' If this probe throws an SnmpException, control jumps to the outer Catch, and
                ' none of the lookups, the normalization or the dispatch below runs.
                objResult = objTrgt.Request(objPdu, ObjAgent)
            Finally
                objTrgt.Close()
            End Try

            ' Pdu, VbList and Value are resolved at run time on whatever object Request returned,
            ' and the first binding's value is converted to text.
            strVendor = objResult.Pdu.VbList(0).Value.ToString

            'retrieve the segment from names vendor
            strVendor = QueryValueText(strIPAddr, strSnmpCommunity, strVersions, ResourceStrings.GetString(82386099))

            ' The sentinel checks run one after another on the current value. A match swaps in the
            ' answer for the second key (resource 82386099 is the first key, 82386066 the second)
            ' and clears IsVendor. Because the later checks test that new answer, a second-key
            ' answer that is itself a sentinel triggers the remaining checks, and these query the
            ' same second key again.
            If strVendor.Equals(ResourceStrings.GetString(82414517)) Then
                strVendor = QueryValueText(strIPAddr, strSnmpCommunity, strVersions, ResourceStrings.GetString(82386066))
                IsVendor = False
            End If
            If strVendor.Equals(ResourceStrings.GetString(82386035)) Then
                strVendor = QueryValueText(strIPAddr, strSnmpCommunity, strVersions, ResourceStrings.GetString(82386066))
                IsVendor = False
            End If
            ' Trim makes an answer of only spaces count as blank here. The later second-key check
            ' compares without Trim.
            If strVendor.Trim.Equals(String.Empty) Then
                strVendor = QueryValueText(strIPAddr, strSnmpCommunity, strVersions, ResourceStrings.GetString(82386066))
                IsVendor = False
            End If
            ' The literal matches the name of the SNMPv2 noSuchInstance exception value, which an
            ' agent returns when it holds no instance for the requested key, so the answer is
            ' treated like a missing one.
            If strVendor.Trim.Equals("noSuchInstance") Then
                strVendor = QueryValueText(strIPAddr, strSnmpCommunity, strVersions, ResourceStrings.GetString(82386066))
                IsVendor = False
            End If
            ' Reached with IsVendor true only when the first answer matched none of the sentinels.
            ' The second key is queried anyway. If that exact answer is the 82386035 sentinel,
            ' "noSuchInstance" or empty, the third key (resource 82386131) replaces it. Example: a
            ' usable first answer followed by an empty second answer leaves the third key's answer
            ' in strVendor.
            If IsVendor.Equals(True) Then
                strVendor = QueryValueText(strIPAddr, strSnmpCommunity, strVersions, ResourceStrings.GetString(82386066))
                ' These comparisons are exact and untrimmed, so a second answer of only spaces
                ' stays in place until the blank check further down sends it back to the first
                ' key.
                If strVendor.Equals(ResourceStrings.GetString(82386035)) OrElse strVendor.Equals("noSuchInstance") OrElse strVendor.Equals(String.Empty) Then
                    ' The third key is the same one the probe asked for, so its value is read
                    ' again here through QueryValueText rather than taken from the probe result.
                    strVendor = QueryValueText(strIPAddr, strSnmpCommunity, strVersions, ResourceStrings.GetString(82386131))
                End If
            End If
            ' Runs on every path, so a "noSuchInstance" left by any earlier step gets one more try
            ' with the third key.
            If strVendor.Equals("noSuchInstance") Then
                strVendor = QueryValueText(strIPAddr, strSnmpCommunity, strVersions, ResourceStrings.GetString(82386131))
            End If

            ' The last fallback sends a blank value back to the first key. No check follows it, so
            ' whatever that query returns goes into normalization as it is, and unless a rule
            ' rewrites it into a label, it ends in Case Else.
            If strVendor.Trim.Equals(String.Empty) Then
                strVendor = QueryValueText(strIPAddr, strSnmpCommunity, strVersions, ResourceStrings.GetString(82386099))
            End If

            ' The trace records the text before normalization, so the log shows what the device
            ' reported even when a rule below rewrites it.
            _logger.TraceLog("Vendor:", "info. Vendor = " + strVendor + " for IP address: " + strIPAddr + ResourceStrings.GetString(82385937))

            ' In normalization, each line tests the current value and, on a match, overwrites it
            ' with a short label, usually the key itself. Order matters: after the first rewrite,
            ' later lines test that label instead of the device text, so a later rule fires only
            ' when the label contains its own key.
            If strVendor.StartsWith(ResourceStrings.GetString(82385929)) Then strVendor = ResourceStrings.GetString(82385929)
            ' Unlike its neighbours, this prefix rule maps to a different label, resource
            ' 82386400. The substring rule a few lines down produces the same label, and the
            ' dispatch sends it to PollDevicePageCounts.
            If strVendor.StartsWith(ResourceStrings.GetString(82386428)) Then strVendor = ResourceStrings.GetString(82386400)
            If strVendor.StartsWith(ResourceStrings.GetString(82386398)) Then strVendor = ResourceStrings.GetString(82386398)
            If strVendor.StartsWith(ResourceStrings.GetString(82386375)) Then strVendor = ResourceStrings.GetString(82386375)
            If strVendor.StartsWith(ResourceStrings.GetString(82386348)) Then strVendor = ResourceStrings.GetString(82386348)
            ' Maps to the same label as the first prefix rule, so text that starts with that
            ' prefix or contains this key ends up at LogDeviceCounters.
            If strVendor.Contains(ResourceStrings.GetString(82386324)) Then strVendor = ResourceStrings.GetString(82385929)
            If strVendor.Contains(ResourceStrings.GetString(82386400)) Then strVendor = ResourceStrings.GetString(82386400)
            ' This line and the next two give a second, substring-based route to the labels set by
            ' the last three prefix rules above.
            If strVendor.Contains(ResourceStrings.GetString(82386309)) Then strVendor = ResourceStrings.GetString(82386398)
            If strVendor.Contains(ResourceStrings.GetString(82386292)) Then strVendor = ResourceStrings.GetString(82386375)
            If strVendor.Contains(ResourceStrings.GetString(82386279)) Then strVendor = ResourceStrings.GetString(82386348)
            ' From here on, each rule either collapses matching text to its key or maps it to a
            ' separate label that only the dispatch uses; these two rules are of the second kind.
            If strVendor.Contains(ResourceStrings.GetString(82386249)) Then strVendor = ResourceStrings.GetString(82386246)
            If strVendor.Contains(ResourceStrings.GetString(82386221)) Then strVendor = ResourceStrings.GetString(82386193)
            If strVendor.Contains(ResourceStrings.GetString(82386683)) Then strVendor = ResourceStrings.GetString(82386683)
            If strVendor.Contains(ResourceStrings.GetString(82386651)) Then strVendor = ResourceStrings.GetString(82386637)
            If strVendor.Contains(ResourceStrings.GetString(82386613)) Then strVendor = ResourceStrings.GetString(82386613)
            If strVendor.Contains(ResourceStrings.GetString(82386588)) Then strVendor = ResourceStrings.GetString(82386561)
            ' Each of these four rules produces its own label, yet the dispatch sends all four
            ' labels to the same collector.
            If strVendor.Contains(ResourceStrings.GetString(82386536)) Then strVendor = ResourceStrings.GetString(82386535)
            If strVendor.Contains(ResourceStrings.GetString(82386507)) Then strVendor = ResourceStrings.GetString(82386502)
            If strVendor.Contains(ResourceStrings.GetString(82386474)) Then strVendor = ResourceStrings.GetString(82386457)
            If strVendor.Contains(ResourceStrings.GetString(82386445)) Then strVendor = ResourceStrings.GetString(82386936)
            If strVendor.Contains(ResourceStrings.GetString(82386924)) Then strVendor = ResourceStrings.GetString(82386924)
            If strVendor.Contains(ResourceStrings.GetString(82386896)) Then strVendor = ResourceStrings.GetString(82386896)
            If strVendor.Contains(ResourceStrings.GetString(82386885)) Then strVendor = ResourceStrings.GetString(82386885)
            ' The target label is also the key of a later rule that maps it to itself, so text
            ' matched here keeps that label and reaches CollectStatusRecords.
            If strVendor.Contains(ResourceStrings.GetString(82386870)) Then strVendor = ResourceStrings.GetString(82386840)
            If strVendor.Contains(ResourceStrings.GetString(82386819)) Then strVendor = ResourceStrings.GetString(82386819)
            If strVendor.Contains(ResourceStrings.GetString(82386807)) Then strVendor = ResourceStrings.GetString(82386807)
            If strVendor.Contains(ResourceStrings.GetString(82386779)) Then strVendor = ResourceStrings.GetString(82386779)
            If strVendor.Contains(ResourceStrings.GetString(82386774)) Then strVendor = ResourceStrings.GetString(82386774)
            If strVendor.Contains(ResourceStrings.GetString(82386840)) Then strVendor = ResourceStrings.GetString(82386840)
            If strVendor.Contains(ResourceStrings.GetString(82386747)) Then strVendor = ResourceStrings.GetString(82386747)
            If strVendor.Contains(ResourceStrings.GetString(82386733)) Then strVendor = ResourceStrings.GetString(82386733)
            ' This rule and the next two map a key to a different label; the dispatch sends those
            ' labels to CollectFullDeltas, CollectPartialDeltas and CollectFullDeviceData.
            If strVendor.Contains(ResourceStrings.GetString(82386704)) Then strVendor = ResourceStrings.GetString(82386692)
            If strVendor.Contains(ResourceStrings.GetString(82383086)) Then strVendor = ResourceStrings.GetString(82383071)
            If strVendor.Contains(ResourceStrings.GetString(82383042)) Then strVendor = ResourceStrings.GetString(82383025)
            If strVendor.Contains(ResourceStrings.GetString(82383003)) Then strVendor = ResourceStrings.GetString(82383003)
            If strVendor.Contains(ResourceStrings.GetString(82382978)) Then strVendor = ResourceStrings.GetString(82382978)
            If strVendor.Contains(ResourceStrings.GetString(82382955)) Then strVendor = ResourceStrings.GetString(82382955)
            If strVendor.Contains(ResourceStrings.GetString(82382934)) Then strVendor = ResourceStrings.GetString(82382934)
            If strVendor.Contains(ResourceStrings.GetString(82382919)) Then strVendor = ResourceStrings.GetString(82382919)
            ' This rule and the next one rewrite to separate labels, dispatched to PollPageCount
            ' and PollDeviceV1 respectively.
            If strVendor.Contains(ResourceStrings.GetString(82382888)) Then strVendor = ResourceStrings.GetString(82382886)
            If strVendor.Contains(ResourceStrings.GetString(82382858)) Then strVendor = ResourceStrings.GetString(82383359)
            ' Like every rule in the chain, this one sees the value left by earlier rules. Device
            ' text already matched by the 82386924 rule has become that short label, so this test
            ' fires only if the label itself contains this key.
            If strVendor.Contains(ResourceStrings.GetString(82383334)) Then strVendor = ResourceStrings.GetString(82383334)
            ' Each of these three rules maps to a distinct label; the dispatch sends them to
            ' ReadCopyCounters, ReadTonerLevels and ReportMaintenanceParts.
            If strVendor.Contains(ResourceStrings.GetString(82383307)) Then strVendor = ResourceStrings.GetString(82383292)
            If strVendor.Contains(ResourceStrings.GetString(82383271)) Then strVendor = ResourceStrings.GetString(82383243)
            If strVendor.Contains(ResourceStrings.GetString(82383221)) Then strVendor = ResourceStrings.GetString(82383204)
            If strVendor.Contains(ResourceStrings.GetString(82383181)) Then strVendor = ResourceStrings.GetString(82383181)
            If strVendor.Contains(ResourceStrings.GetString(82383159)) Then strVendor = ResourceStrings.GetString(82383159)
            If strVendor.Contains(ResourceStrings.GetString(82383134)) Then strVendor = ResourceStrings.GetString(82383134)
            If strVendor.Contains(ResourceStrings.GetString(82383109)) Then strVendor = ResourceStrings.GetString(82383109)
            If strVendor.Contains(ResourceStrings.GetString(82383597)) Then strVendor = ResourceStrings.GetString(82383597)
            If strVendor.Contains(ResourceStrings.GetString(82383582)) Then strVendor = ResourceStrings.GetString(82383582)
            If strVendor.Contains(ResourceStrings.GetString(82383555)) Then strVendor = ResourceStrings.GetString(82383555)
            If strVendor.Contains(ResourceStrings.GetString(82383530)) Then strVendor = ResourceStrings.GetString(82383530)
            If strVendor.Contains(ResourceStrings.GetString(82383497)) Then strVendor = ResourceStrings.GetString(82383497)
            If strVendor.Contains(ResourceStrings.GetString(82383485)) Then strVendor = ResourceStrings.GetString(82383485)
            If strVendor.Contains(ResourceStrings.GetString(82383461)) Then strVendor = ResourceStrings.GetString(82383461)
            If strVendor.Contains(ResourceStrings.GetString(82383446)) Then strVendor = ResourceStrings.GetString(82383446)
            If strVendor.Contains(ResourceStrings.GetString(82383421)) Then strVendor = ResourceStrings.GetString(82383421)
            ' A nested check. Text containing key 82383385 becomes 82383361 when it also contains
            ' that second key, and 82383385 otherwise. Text with both keys therefore goes to
            ' CollectWasteTonerStatusAlt and text with only the outer key to
            ' CollectMonochromeDataA; text with only the inner key is left unchanged by this
            ' block.
            If strVendor.Contains(ResourceStrings.GetString(82383385)) Then
                If strVendor.Contains(ResourceStrings.GetString(82383361)) Then
                    strVendor = ResourceStrings.GetString(82383361)
                Else
                    strVendor = ResourceStrings.GetString(82383385)
                End If
            End If
            ' Maps to the separate label 82383834, which the dispatch sends to
            ' CollectColorTonerStatus.
            If strVendor.Contains(ResourceStrings.GetString(82383853)) Then strVendor = ResourceStrings.GetString(82383834)
            If strVendor.Contains(ResourceStrings.GetString(82383809)) Then strVendor = ResourceStrings.GetString(82383809)
            If strVendor.Contains(ResourceStrings.GetString(82383794)) Then strVendor = ResourceStrings.GetString(82383794)
            If strVendor.Contains(ResourceStrings.GetString(82383769)) Then strVendor = ResourceStrings.GetString(82383769)
            If strVendor.Contains(ResourceStrings.GetString(82383746)) Then strVendor = ResourceStrings.GetString(82383746)
            If strVendor.Contains(ResourceStrings.GetString(82383734)) Then strVendor = ResourceStrings.GetString(82383734)
            If strVendor.Contains(ResourceStrings.GetString(82383710)) Then strVendor = ResourceStrings.GetString(82383710)
            If strVendor.Contains(ResourceStrings.GetString(82383686)) Then strVendor = ResourceStrings.GetString(82383686)
            If strVendor.Contains(ResourceStrings.GetString(82383662)) Then strVendor = ResourceStrings.GetString(82383662)
            If strVendor.Contains(ResourceStrings.GetString(82383625)) Then strVendor = ResourceStrings.GetString(82383625)
            If strVendor.Contains(ResourceStrings.GetString(82384113)) Then strVendor = ResourceStrings.GetString(82384113)
            If strVendor.Contains(ResourceStrings.GetString(82384088)) Then strVendor = ResourceStrings.GetString(82384088)
            If strVendor.Contains(ResourceStrings.GetString(82384067)) Then strVendor = ResourceStrings.GetString(82384067)
            If strVendor.Contains(ResourceStrings.GetString(82384042)) Then strVendor = ResourceStrings.GetString(82384042)
            ' One of the few rules in this group whose label differs from its key; label 82384000
            ' leads to ReadColorDeviceData.
            If strVendor.Contains(ResourceStrings.GetString(82384030)) Then strVendor = ResourceStrings.GetString(82384000)
            If strVendor.Contains(ResourceStrings.GetString(82383976)) Then strVendor = ResourceStrings.GetString(82383976)
            If strVendor.Contains(ResourceStrings.GetString(82383967)) Then strVendor = ResourceStrings.GetString(82383967)
            If strVendor.Contains(ResourceStrings.GetString(82383942)) Then strVendor = ResourceStrings.GetString(82383942)
            If strVendor.Contains(ResourceStrings.GetString(82383918)) Then strVendor = ResourceStrings.GetString(82383918)
            If strVendor.Contains(ResourceStrings.GetString(82383894)) Then strVendor = ResourceStrings.GetString(82383894)
            If strVendor.Contains(ResourceStrings.GetString(82384381)) Then strVendor = ResourceStrings.GetString(82384381)
            If strVendor.Contains(ResourceStrings.GetString(82384356)) Then strVendor = ResourceStrings.GetString(82384356)
            If strVendor.Contains(ResourceStrings.GetString(82384332)) Then strVendor = ResourceStrings.GetString(82384332)
            If strVendor.Contains(ResourceStrings.GetString(82384311)) Then strVendor = ResourceStrings.GetString(82384311)
            If strVendor.Contains(ResourceStrings.GetString(82384275)) Then strVendor = ResourceStrings.GetString(82384275)
            ' The label set here is dispatched to CollectDeviceReportLogged.
            If strVendor.Contains(ResourceStrings.GetString(82384251)) Then strVendor = ResourceStrings.GetString(82384251)
            If strVendor.Contains(ResourceStrings.GetString(82384275)) Then strVendor = ResourceStrings.GetString(82384275)
            If strVendor.Contains(ResourceStrings.GetString(82384236)) Then strVendor = ResourceStrings.GetString(82384236)
            If strVendor.Contains(ResourceStrings.GetString(82384209)) Then strVendor = ResourceStrings.GetString(82384209)
            If strVendor.Contains(ResourceStrings.GetString(82384184)) Then strVendor = ResourceStrings.GetString(82384184)
            If strVendor.Contains(ResourceStrings.GetString(82384163)) Then strVendor = ResourceStrings.GetString(82384163)
            If strVendor.Contains(ResourceStrings.GetString(82384148)) Then strVendor = ResourceStrings.GetString(82384148)
            If strVendor.Contains(ResourceStrings.GetString(82384636)) Then strVendor = ResourceStrings.GetString(82384636)
            ' The label set here leads to PollPrinterCounters, so any value containing this key at
            ' this point in the chain ends there.
            If strVendor.Contains(ResourceStrings.GetString(82384615)) Then strVendor = ResourceStrings.GetString(82384615)
            If strVendor.Contains(ResourceStrings.GetString(82384590)) Then strVendor = ResourceStrings.GetString(82384590)
            If strVendor.Contains(ResourceStrings.GetString(82384553)) Then strVendor = ResourceStrings.GetString(82384553)
            If strVendor.Contains(ResourceStrings.GetString(82384531)) Then strVendor = ResourceStrings.GetString(82384531)
            If strVendor.Contains(ResourceStrings.GetString(82384518)) Then strVendor = ResourceStrings.GetString(82384518)
            If strVendor.Contains(ResourceStrings.GetString(82384494)) Then strVendor = ResourceStrings.GetString(82384494)
            If strVendor.Contains(ResourceStrings.GetString(82384457)) Then strVendor = ResourceStrings.GetString(82384457)
            If strVendor.Contains(ResourceStrings.GetString(82384432)) Then strVendor = ResourceStrings.GetString(82384432)
            If strVendor.Contains(ResourceStrings.GetString(82384408)) Then strVendor = ResourceStrings.GetString(82384408)
            If strVendor.Contains(ResourceStrings.GetString(82384384)) Then strVendor = ResourceStrings.GetString(82384384)
            ' Maps to label 82384859, which the dispatch sends to CollectFullReport.
            If strVendor.Contains(ResourceStrings.GetString(82384874)) Then strVendor = ResourceStrings.GetString(82384859)
            If strVendor.Contains(ResourceStrings.GetString(82384846)) Then strVendor = ResourceStrings.GetString(82384846)
            If strVendor.Contains(ResourceStrings.GetString(82384822)) Then strVendor = ResourceStrings.GetString(82384822)
            If strVendor.Contains(ResourceStrings.GetString(82384798)) Then strVendor = ResourceStrings.GetString(82384798)
            If strVendor.Contains(ResourceStrings.GetString(82384761)) Then strVendor = ResourceStrings.GetString(82384761)
            If strVendor.Contains(ResourceStrings.GetString(82384737)) Then strVendor = ResourceStrings.GetString(82384737)
            ' The label set here leads to PollDeviceSupplies, the same collector that the label
            ' listed just before it in the dispatch reaches.
            If strVendor.Contains(ResourceStrings.GetString(82384712)) Then strVendor = ResourceStrings.GetString(82384712)
            If strVendor.Contains(ResourceStrings.GetString(82384691)) Then strVendor = ResourceStrings.GetString(82384691)
            If strVendor.Contains(ResourceStrings.GetString(82384666)) Then strVendor = ResourceStrings.GetString(82384666)
            If strVendor.Contains(ResourceStrings.GetString(82384640)) Then strVendor = ResourceStrings.GetString(82384640)
            ' Uses Equals instead of Contains, so only a value that is exactly this string
            ' matches; text that merely contains it is not rewritten here.
            If strVendor.Equals(ResourceStrings.GetString(82389237)) Then strVendor = ResourceStrings.GetString(82389237)
            If strVendor.Contains(ResourceStrings.GetString(82389223)) Then strVendor = ResourceStrings.GetString(82389223)
            If strVendor.Contains(ResourceStrings.GetString(82389198)) Then strVendor = ResourceStrings.GetString(82389198)
            ' Uses StartsWith, so the key must sit at the very start of the current value. No
            ' branch of the dispatch uses this label, so a value ending here is handled by Case
            ' Else.
            If strVendor.StartsWith(ResourceStrings.GetString(82389168)) Then strVendor = ResourceStrings.GetString(82389168)
            If strVendor.Contains(ResourceStrings.GetString(82389159)) Then strVendor = ResourceStrings.GetString(82389159)
            If strVendor.Contains(ResourceStrings.GetString(82389128)) Then strVendor = ResourceStrings.GetString(82389128)
            If strVendor.Contains(ResourceStrings.GetString(82389111)) Then strVendor = ResourceStrings.GetString(82389111)
            If strVendor.Contains(ResourceStrings.GetString(82389083)) Then strVendor = ResourceStrings.GetString(82389083)
            If strVendor.Contains(ResourceStrings.GetString(82389071)) Then strVendor = ResourceStrings.GetString(82389071)
            If strVendor.Contains(ResourceStrings.GetString(82389047)) Then strVendor = ResourceStrings.GetString(82389047)
            If strVendor.Contains(ResourceStrings.GetString(82389023)) Then strVendor = ResourceStrings.GetString(82389023)
            If strVendor.Contains(ResourceStrings.GetString(82388999)) Then strVendor = ResourceStrings.GetString(82388999)
            If strVendor.Contains(ResourceStrings.GetString(82389480)) Then strVendor = ResourceStrings.GetString(82389480)
            If strVendor.Contains(ResourceStrings.GetString(82389459)) Then strVendor = ResourceStrings.GetString(82389459)
            If strVendor.Contains(ResourceStrings.GetString(82389444)) Then strVendor = ResourceStrings.GetString(82389444)
            If strVendor.Contains(ResourceStrings.GetString(82389422)) Then strVendor = ResourceStrings.GetString(82389422)
            If strVendor.Contains(ResourceStrings.GetString(82389385)) Then strVendor = ResourceStrings.GetString(82389385)
            If strVendor.Contains(ResourceStrings.GetString(82389361)) Then strVendor = ResourceStrings.GetString(82389361)
            If strVendor.Contains(ResourceStrings.GetString(82389337)) Then strVendor = ResourceStrings.GetString(82389337)
            If strVendor.Contains(ResourceStrings.GetString(82389325)) Then strVendor = ResourceStrings.GetString(82389325)
            ' The last rule. Whatever value is left after it, rewritten or not, is what the
            ' dispatch compares.
            If strVendor.Contains(ResourceStrings.GetString(82389298)) Then strVendor = ResourceStrings.GetString(82389298)

            ' Select Case compares the whole string with each label in the order listed and runs
            ' only the first that is equal, with no fall-through. Each branch passes just the
            ' address, community and version strings; the label itself is not passed on.
            Select Case strVendor
                ' The labels at 218, 220, 222, 224, 226, 228, 232, 244, 250, 252, 260, 262 and 270
                ' are not the target of any mapping line above. They match only when no
                ' mapping line changed the value and the queried text already equals the label
                ' exactly.
                Case ResourceStrings.GetString(82389276)
                    ' This label and the next two all lead to CollectDeviceStatus with identical
                    ' arguments.
                    CollectDeviceStatus(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82389249)
                    CollectDeviceStatus(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82389746)
                    CollectDeviceStatus(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82389735)
                    ' Two labels reach PollPrinterStatus, and neither is produced by a rule in the
                    ' chain.
                    PollPrinterStatus(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82389697)
                    PollPrinterStatus(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82389679)
                    PollPrinterSupplies(strIPAddr, strSnmpCommunity, strVersions)
                ' This is the label produced by the 82384615 rule, so device text that contained
                ' that key and was not rewritten later arrives here.
                Case ResourceStrings.GetString(82384615)
                    PollPrinterCounters(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82389648)
                    ' Two labels reach PollDeviceSupplies. This one matches only when the value
                    ' was left unchanged by the rules; the next one comes through the 82384712
                    ' substring rule.
                    PollDeviceSupplies(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82384712)
                    PollDeviceSupplies(strIPAddr, strSnmpCommunity, strVersions)
                ' This label, the next two, the 82386924 label and the 82386936 label, five in
                ' all, reach ParseCanonCounters. Four come from consecutive rules in the chain and
                ' one from the rule that follows them.
                Case ResourceStrings.GetString(82386535)
                    ParseCanonCounters(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82386502)
                    ParseCanonCounters(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82386457)
                    ParseCanonCounters(strIPAddr, strSnmpCommunity, strVersions)
                ' Reached through the 82383334 rule, which collapses any value containing that key
                ' to the key itself.
                Case ResourceStrings.GetString(82383334)
                    CollectColorDeviceData(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82389637)
                    PollDeviceStatus2(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82386924)
                    ParseCanonCounters(strIPAddr, strSnmpCommunity, strVersions)
                ' Reached either by the prefix rule that maps a different prefix onto this label
                ' or by the substring rule for the label's own text.
                Case ResourceStrings.GetString(82386400)
                    PollDevicePageCounts(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82389623)
                    PollDeviceJobCount(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82389584)
                    CollectDeviceReport(strIPAddr, strSnmpCommunity, strVersions)
                ' The first prefix rule and the 82386324 substring rule both set this label.
                Case ResourceStrings.GetString(82385929)
                    LogDeviceCounters(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82384251)
                    CollectDeviceReportLogged(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82386936)
                    ParseCanonCounters(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82389560)
                    PollDeviceStatus3(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82389548)
                    PollDeviceCounters2(strIPAddr, strSnmpCommunity, strVersions)
                ' This label and the next two each have a prefix rule and a substring rule leading
                ' to them.
                Case ResourceStrings.GetString(82386398)
                    PollTonerSupplies(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82386375)
                    PollTonerSupplyAlerts(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82386348)
                    PollSystemInfo(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82389521)
                    PollMemoryStats(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82386896)
                    PollStatusInfo(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82386885)
                    PollInterfaceStats(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82386819)
                    CollectPrinterCounters(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82386807)
                    CollectPrinterTotals(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82386779)
                    ReadPrinterStatus(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82386774)
                    ReadPrinterSupplies(strIPAddr, strSnmpCommunity, strVersions)
                ' Reached from two rules: the 82386870 rule, which rewrites to this label, and the
                ' later rule that maps the label to itself.
                Case ResourceStrings.GetString(82386840)
                    CollectStatusRecords(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82386747)
                    CollectWebCounterSnapshot(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82386733)
                    CollectCounterDeltas(strIPAddr, strSnmpCommunity, strVersions)
                ' This label and the next two come from rules whose key differs from the label
                ' they set.
                Case ResourceStrings.GetString(82386692)
                    CollectFullDeltas(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82383071)
                    CollectPartialDeltas(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82383025)
                    CollectFullDeviceData(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82382978)
                    CollectDeviceData4(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82382955)
                    CollectDeviceDataAlt(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82382934)
                    PollDevice4(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82382919)
                    PollSupplies(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82382886)
                    PollPageCount(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82383359)
                    PollDeviceV1(strIPAddr, strSnmpCommunity, strVersions)
                ' This label and the next come from the two rules that open the long substring
                ' section of the chain.
                Case ResourceStrings.GetString(82386246)
                    PollDeviceV2(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82386193)
                    PollDeviceV3(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82386683)
                    ReadPageCounters(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82386637)
                    ReadConsumableLevels(strIPAddr, strSnmpCommunity, strVersions)
                ' This label and the next two come from the three rules in the chain that rewrite
                ' to a label different from their key.
                Case ResourceStrings.GetString(82383292)
                    ReadCopyCounters(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82383243)
                    ReadTonerLevels(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82386613)
                    ReadDeviceStatus(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82386561)
                    ReportTonerAndDrums(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82383204)
                    ReportMaintenanceParts(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82383181)
                    ReportInkCartridges(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82383159)
                    ReportTonerCounters(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82383134)
                    ReadTonerLevels2(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82383109)
                    ReadLaserSupplies(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82383597)
                    ReadInkCartridges(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82383582)
                    ReadInkCartridgesAlternate(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82383555)
                    CollectTonerStatus(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82383530)
                    CollectTonerCounters(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82383497)
                    CollectInkStatus(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82383485)
                    CollectBlackTonerStatus(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82383461)
                    CollectBlackTonerCounters(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82383446)
                    CollectMonoTonerStatus(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82383421)
                    CollectWasteTonerStatus(strIPAddr, strSnmpCommunity, strVersions)
                ' Only the inner branch of the nested rule produces this label, so the value had
                ' to contain both of its keys.
                Case ResourceStrings.GetString(82383361)
                    CollectWasteTonerStatusAlt(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82383834)
                    CollectColorTonerStatus(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82383809)
                    CollectPageCounters(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82383794)
                    CollectVersionedCounters(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82383769)
                    CollectTonerSupplies(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82383746)
                    CollectInkSupplies(strIPAddr, strSnmpCommunity, strVersions)
                ' A value that carried the outer key of the nested rule but not the inner one
                ' lands here.
                Case ResourceStrings.GetString(82383385)
                    CollectMonochromeDataA(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82383734)
                    CollectMonochromeDataB(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82383710)
                    CollectMonochromeDataC(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82383686)
                    CollectMonochromeDataD(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82383662)
                    ReadFullStatus(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82383625)
                    ReadBasicStatus(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82384113)
                    ReadExtendedStatus(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82384088)
                    QueryAllSupplies(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82384067)
                    QueryFuserSupplies(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82384042)
                    QueryAdfMaintenance(strIPAddr, strSnmpCommunity, strVersions)
                ' The 82384030 rule sets this label, since its key and label differ.
                Case ResourceStrings.GetString(82384000)
                    ReadColorDeviceData(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82383976)
                    ReadBasicDeviceData(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82383967)
                    WriteFullStatusLog(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82383942)
                    WriteReducedStatusLog(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82383918)
                    WriteMinimalStatusLog(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82383003)
                    WriteFullReport(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82383894)
                    WriteCompactReport(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82384381)
                    ReadAllSupplies(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82384356)
                    ReadConsumables(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82384332)
                    ReadPageCounters2(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82384311)
                    ReportConsumables(strIPAddr, strSnmpCommunity, strVersions)
                ' The label is produced by the rule for key 82384275 in the chain.
                Case ResourceStrings.GetString(82384275)
                    ReportSupplyCounts(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82384236)
                    ReportInkLevels(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82384209)
                    BuildTonerReport(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82384184)
                    BuildBasicReport(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82384163)
                    QuerySnmpStatus(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82384148)
                    BuildSupplyReport(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82384636)
                    CollectAllSupplies(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82384590)
                    CollectPageCounts(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82384553)
                    CollectWasteReport(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82384531)
                    CollectTonerReport(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82384518)
                    CollectMonoReport(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82384494)
                    CollectColorReport(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82384457)
                    ReadPrinterStatus2(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82384432)
                    CollectTonerLevels(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82384408)
                    ReadPrinterSupplies2(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82384384)
                    ReadPrinterCounters(strIPAddr, strSnmpCommunity, strVersions)
                ' Reached through the 82384874 rule, which rewrites to this label.
                Case ResourceStrings.GetString(82384859)
                    CollectFullReport(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82384846)
                    CollectStatusReport(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82384822)
                    CollectTonerReport2(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82384798)
                    CollectSupplyReport(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82384761)
                    CollectCounterData(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82384737)
                    CollectSupplyLevels(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82384691)
                    CollectStatusCounters(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82384666)
                    CollectTonerReadings(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82384640)
                    CollectInkSupplies2(strIPAddr, strSnmpCommunity, strVersions)
                ' Matches only when the value is exactly this string, either through the Equals
                ' rule or as unchanged device text.
                Case ResourceStrings.GetString(82389237)
                    CollectInkSuppliesAlt(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82389223)
                    CollectTonerSupplies2(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82389198)
                    CollectInkSuppliesCompact(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82389159)
                    CollectWebCounters(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82389128)
                    CollectSnmpCounters(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82389111)
                    CollectSupplyLevels2(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82389083)
                    QuerySnmpDevice(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82389071)
                    PollMonochrome(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82389047)
                    PollMonochromeAlt(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82389023)
                    PollMonochromeCounters(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82388999)
                    PollTonerAndWaste(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82389480)
                    PollAllSupplies(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82389459)
                    PollInkCartridges(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82389444)
                    PollDeviceCounters3(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82389422)
                    PollDeviceStatus4(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82389385)
                    PollTonerLevels(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82389361)
                    PollTonerAndWaste2(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82389337)
                    PollColorCounters(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82389325)
                    ScanDeviceStatus(strIPAddr, strSnmpCommunity, strVersions)
                Case ResourceStrings.GetString(82389298)
                    ScanDeviceSupplies(strIPAddr, strSnmpCommunity, strVersions)
                ' A value that equals no label is only logged, with the resource 82389998 text
                ' before it, and no collector runs for this address.
                Case Else
                    _logger.TraceLog("Vendor:", ResourceStrings.GetString(82389998) + strVendor)
            End Select

        Catch ex As SnmpSharpNet.SnmpException
            ' Logged under one fixed heading whichever step raised the exception, so the message
            ' text is the only clue to whether the probe, a lookup or a collector failed.
            _logger.TraceLog("SNMP Printer SysDescr::", "Err. " + ex.Message)
        End Try

    End Sub

#End Region

End Class
