' Polls one printer over SNMP, then over HTTP, and stores what it finds in report lists and in
' saved output. It first sends one SNMP Get with eleven OIDs, using the version and community it
' is given. It reads the eleven values back, builds five report lines from the counter values, and
' then fetches eight HTTP responses to build four detail lines and two trailing values. Last, it
' collects alerts and events and hands everything to WriteXMLData and SaveInventoryReport.
' Failures in each stage are written to _errorLog and GravaLogError is called; only SnmpException
' is caught at the outer level.
Imports SnmpSharpNet
Imports System.Text
Imports System.Net

Partial Public Class GetData

#Region "Declarations"

#End Region

#Region "SNMPv3"

    Private Sub PollDevice111(ByVal bc_Ip As String, ByVal tx_Com As String, ByVal bc_Ver As String, ByVal bc_Tip As Boolean)

        Try

            ' Declared as Object so the later late-bound CallByName chains can walk whichever
            ' packet type comes back from the request.
            Dim snmp_Ver As Object

            Dim ob_Pk As SnmpSharpNet.Pdu

            Dim mib_Val As String

            Dim mib_Dat As String

            Dim st_Dat As String

            Dim sb_Eve As String

            Dim sb_Val As String()

            Dim tg_Udp As SnmpSharpNet.UdpTarget

            ' The AgentParameters constructor takes the community as an OctetString; its Version
            ' is set in the Select Case below.
            Dim ob_Oct As SnmpSharpNet.OctetString = New SnmpSharpNet.OctetString(tx_Com)

            Dim ob_Agt As SnmpSharpNet.AgentParameters = New SnmpSharpNet.AgentParameters(ob_Oct)

            Dim st_Gal As String = ResourceStrings.GetString(82443000)

            Dim st_Sub As String = ResourceStrings.GetString(82437233)

            ' One timestamp is taken per poll and reused in every report, detail and save call, so
            ' all rows from this poll share it.
            st_Dat = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ' Both lists are emptied before they are filled, so each poll's lines replace the
            ' previous device's lines and are not appended to them.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The version label is upper-cased and trimmed before the match, so case and
            ' surrounding spaces in bc_Ver do not matter. If no case matches, Version keeps
            ' whatever AgentParameters set on construction.
            Select Case bc_Ver.ToUpper().Trim()

                Case ResourceStrings.GetString(82414588)

                    ob_Agt.Version = SnmpSharpNet.SnmpVersion.Ver1

                    snmp_Ver = New SnmpV1Packet()

                Case ResourceStrings.GetString(82414568)

                    ob_Agt.Version = SnmpSharpNet.SnmpVersion.Ver2

                    snmp_Ver = New SnmpV2Packet()

                Case ResourceStrings.GetString(82414564)

                    ob_Agt.Version = SnmpSharpNet.SnmpVersion.Ver3

                    snmp_Ver = New SnmpV3Packet()

            End Select

            Dim ip_Adr As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(bc_Ip)

            ' UdpTarget arguments: standard SNMP agent port 161, a 2000 ms timeout and one retry.
            tg_Udp = New SnmpSharpNet.UdpTarget(ip_Adr, 161, 2000, 1)

            ob_Pk = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            ' The eleven OIDs are added in a fixed order, and the reads below take positions 0 to
            ' 10 in that same order. Adding, removing or reordering an OID shifts every later
            ' index.
            ob_Pk.VbList.Add(ResourceStrings.GetString(82412720))
            ob_Pk.VbList.Add(ResourceStrings.GetString(82391976))
            ob_Pk.VbList.Add(ResourceStrings.GetString(82439209))
            ob_Pk.VbList.Add(ResourceStrings.GetString(82436139))
            ob_Pk.VbList.Add(ResourceStrings.GetString(82368311))
            ob_Pk.VbList.Add(ResourceStrings.GetString(82370789))
            ob_Pk.VbList.Add(ResourceStrings.GetString(82370678))
            ob_Pk.VbList.Add(ResourceStrings.GetString(82372839))
            ob_Pk.VbList.Add(ResourceStrings.GetString(82372784))
            ob_Pk.VbList.Add(ResourceStrings.GetString(82371448))
            ob_Pk.VbList.Add(ResourceStrings.GetString(82371410))
            ' Finally closes the UDP target whether Request returns or throws. A thrown
            ' SnmpException then goes to the outer catch. The response replaces the packet object
            ' created in the Select Case.
            Try
                snmp_Ver = tg_Udp.Request(ob_Pk, ob_Agt)
            Finally
                tg_Udp.Close()
            End Try
            ' Each value is read through three late-bound property lookups whose names come from
            ' ResourceStrings, with the position passed to the middle lookup. Position 0 is the
            ' description text.
            Dim mib_Des As String = CallByName(CallByName(CallByName(snmp_Ver, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Only sb_Val(0), the text before the first space, is used later. An empty description
            ' still yields one element, an empty string.
            sb_Val = mib_Des.Split(" "c)
            mib_Val = CallByName(CallByName(CallByName(snmp_Ver, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim mib_Loc As String = CallByName(CallByName(CallByName(snmp_Ver, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            sb_Eve = String.Empty

            ' The value at position 3 is compared against five resource strings, and each match
            ' picks its own label for sb_Eve. A value matching none of them leaves sb_Eve empty,
            ' as set just above.
            Select Case CallByName(CallByName(CallByName(snmp_Ver, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()

                Case ResourceStrings.GetString(82437027)

                    sb_Eve = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)

                    sb_Eve = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)

                    sb_Eve = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)

                    sb_Eve = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)

                    sb_Eve = ResourceStrings.GetString(82436943)

            End Select

            ' Five substrings from ResourceStrings are stripped from the position 4 value before
            ' HexToString converts the rest. Position 5, the serial, gets the same treatment on
            ' the next line.
            mib_Dat = HexToString(CallByName(CallByName(CallByName(snmp_Ver, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim mib_Ser As String = HexToString(CallByName(CallByName(CallByName(snmp_Ver, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' Positions 6 to 10 must be numeric text, or CInt throws. That exception is not an
            ' SnmpException, so it leaves the method.
            Dim bc_Tim As Integer = CInt(CallByName(CallByName(CallByName(snmp_Ver, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            Dim bc_Dat_1 As Integer = CInt(CallByName(CallByName(CallByName(snmp_Ver, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            Dim bc_Dat_2 As Integer = CInt(CallByName(CallByName(CallByName(snmp_Ver, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            Dim bc_Dat_3 As Integer = CInt(CallByName(CallByName(CallByName(snmp_Ver, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            Dim bc_Dat_4 As Integer = CInt(CallByName(CallByName(CallByName(snmp_Ver, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            Dim bc_Oid_1 As String = String.Empty

            Dim bc_Oid_2 As String = String.Empty

            ' All five report lines share the same prefix: device name, serial, timestamp and
            ' mib_Dat, joined by one separator. They differ only in the label resource and the
            ' number that follows it. For example, if position 6 read 1500, the first line ends
            ' with its label and 1500.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & st_Dat & ResourceStrings.GetString(82438990) & mib_Dat & ResourceStrings.GetString(82436922) & bc_Tim)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & st_Dat & ResourceStrings.GetString(82438990) & mib_Dat & ResourceStrings.GetString(82443894) & bc_Dat_1)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & st_Dat & ResourceStrings.GetString(82438990) & mib_Dat & ResourceStrings.GetString(82443870) & bc_Dat_2)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & st_Dat & ResourceStrings.GetString(82438990) & mib_Dat & ResourceStrings.GetString(82407848) & bc_Dat_3)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & st_Dat & ResourceStrings.GetString(82438990) & mib_Dat & ResourceStrings.GetString(82407824) & bc_Dat_4)

            ' This block's failures, including HTTP errors and short responses, are logged and
            ' caught here. The poll then carries on to alerts and saving, with bc_Oid_1 and
            ' bc_Oid_2 still empty.
            Try

                ' Each request URL is a fixed prefix, the device IP and one of two paths, plus a
                ' second argument that varies per request. The response is passed through a
                ' late-bound member with a carriage return argument and cast to a string array.
                Dim lst_Val_1 As String() = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & bc_Ip & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82371891)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())

                Dim lst_Val_2 As String() = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & bc_Ip & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82373894)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())

                Dim lst_Val_3 As String() = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & bc_Ip & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82372336)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())

                Dim lst_Val_4 As String() = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & bc_Ip & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82372291)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())

                Dim lst_Val_5 As String() = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & bc_Ip & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82373981)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())

                Dim lst_Val_6 As String() = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & bc_Ip & ResourceStrings.GetString(82374073), ResourceStrings.GetString(82374046)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())

                Dim lst_Val_7 As String() = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & bc_Ip & ResourceStrings.GetString(82372236), ResourceStrings.GetString(82372192)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())

                Dim lst_Val_8 As String() = CType(CallByName(Web_Request(ResourceStrings.GetString(82381403) & bc_Ip & ResourceStrings.GetString(82372236), ResourceStrings.GetString(82372149)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr), String())

                ' Detail line k takes element k, for k from 1 to 4, from each of the first six
                ' arrays. Element 0 is never used. Any of these arrays with fewer than five
                ' elements throws here. Any detail lines added before the throw stay in
                ' _detailLines.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & st_Dat & ResourceStrings.GetString(82438990) & mib_Dat & ResourceStrings.GetString(82438990) & bc_Tim & ResourceStrings.GetString(82438990) & lst_Val_1(1) & ResourceStrings.GetString(82438990) & lst_Val_2(1) & ResourceStrings.GetString(82438990) & lst_Val_3(1) & ResourceStrings.GetString(82438990) & lst_Val_4(1) & ResourceStrings.GetString(82438990) & lst_Val_5(1) & ResourceStrings.GetString(82438990) & lst_Val_6(1))

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & st_Dat & ResourceStrings.GetString(82438990) & mib_Dat & ResourceStrings.GetString(82438990) & bc_Tim & ResourceStrings.GetString(82438990) & lst_Val_1(2) & ResourceStrings.GetString(82438990) & lst_Val_2(2) & ResourceStrings.GetString(82438990) & lst_Val_3(2) & ResourceStrings.GetString(82438990) & lst_Val_4(2) & ResourceStrings.GetString(82438990) & lst_Val_5(2) & ResourceStrings.GetString(82438990) & lst_Val_6(2))

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & st_Dat & ResourceStrings.GetString(82438990) & mib_Dat & ResourceStrings.GetString(82438990) & bc_Tim & ResourceStrings.GetString(82438990) & lst_Val_1(3) & ResourceStrings.GetString(82438990) & lst_Val_2(3) & ResourceStrings.GetString(82438990) & lst_Val_3(3) & ResourceStrings.GetString(82438990) & lst_Val_4(3) & ResourceStrings.GetString(82438990) & lst_Val_5(3) & ResourceStrings.GetString(82438990) & lst_Val_6(3))

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & st_Dat & ResourceStrings.GetString(82438990) & mib_Dat & ResourceStrings.GetString(82438990) & bc_Tim & ResourceStrings.GetString(82438990) & lst_Val_1(4) & ResourceStrings.GetString(82438990) & lst_Val_2(4) & ResourceStrings.GetString(82438990) & lst_Val_3(4) & ResourceStrings.GetString(82438990) & lst_Val_4(4) & ResourceStrings.GetString(82438990) & lst_Val_5(4) & ResourceStrings.GetString(82438990) & lst_Val_6(4))

                ' The last element of the eighth response becomes bc_Oid_1, and the last element
                ' of the seventh becomes bc_Oid_2. Both are assigned only after all four detail
                ' lines succeed.
                bc_Oid_1 = lst_Val_8(lst_Val_8.Count - 1)

                bc_Oid_2 = lst_Val_7(lst_Val_7.Count - 1)

            Catch ex As Exception

                ' Each error block writes a marker line, a timestamped context message, and the
                ' timestamped exception message, then the marker again. It then calls
                ' GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))

                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82378725))

                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)

                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

            ' These calls run even when the HTTP block failed. The events call also gets the
            ' decoded mib_Dat, the device name, the serial and the first counter.
            Alertas = GetDeviceAlerts(bc_Ip, tx_Com, bc_Ver)

            Eventos = _deviceEvents.GetDeviceAlerts(bc_Ip, tx_Com, bc_Ver, mib_Dat, _deviceName, _deviceSerial, bc_Tim)

            Try

                ' Both saves share one handler, so if WriteXMLData throws, SaveInventoryReport is skipped
                ' for this poll.
                WriteXMLData(bc_Ip, tx_Com, bc_Ver, sb_Val(0), mib_Des, mib_Dat, st_Dat)

                ' Receives both values taken before the SNMP version switch, st_Gal and st_Sub,
                ' along with the decoded serial, the location, the sb_Eve label and the two
                ' trailing HTTP values.
                SaveInventoryReport(_deviceName, _deviceSerial, st_Dat, sb_Val(0), mib_Des, mib_Dat, mib_Ser, mib_Loc, sb_Eve, bc_Oid_1, bc_Oid_2, bc_Ip, mib_Val, st_Gal, st_Sub)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))

                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))

                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)

                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

        Catch E As SnmpSharpNet.SnmpException

            ' Catches SnmpException from the request or from any later step. The device IP is
            ' logged on its own line before the message, so the failing device can be identified.
            _errorLog.Add(ResourceStrings.GetString(82438662))

            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82392920))

            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & bc_Ip)

            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & E.Message)

            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

    End Sub

#End Region

End Class
