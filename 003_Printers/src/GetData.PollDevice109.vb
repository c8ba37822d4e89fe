' Polls one printer over SNMP with a single Get request for a fixed list of eighteen OIDs, then
' turns the reply's variable bindings into counter report lines, two supply detail lines, alert
' and event data, and an inventory record. Each binding is read by its position through a
' late-bound chain of three CallByName steps, so the code relies on the reply keeping the order in
' which the OIDs were added. It clears and refills _reportLines, appends to _detailLines and
' _errorLog, sets DeviceHomolog, Alertas and Eventos, and reads _deviceName, _deviceSerial and
' _dh, which must be set before the call. Failures while parsing supplies or while saving XML and
' inventory are logged and the method carries on; an SnmpException elsewhere in the method is
' logged and ends the poll.
Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Variables"

#Region "Private Variables"

#End Region

#Region "Public Variables"

#End Region

#End Region

#Region "Printers - SNMP"

    ''' <summary>
    ''' asSnmpVers picks the SNMP version and asCommunity is sent as the community string; asAddress
    ''' must parse as an IP address for the UDP target built below. Only SnmpSharpNet.SnmpException
    ''' is caught by the outer block, so other exception types raised outside the two inner Try
    ''' blocks leave the method.
    ''' </summary>
    Private Sub PollDevice109(asAddress As String, asCommunity As String, asSnmpVers As String, abSendAlerts As Boolean)
        Try

            Dim Outstr As Object
            Dim Frame As Pdu
            Dim lsModel As String
            Dim lsDate As String
            Dim laSupply() As String
            Dim liPageCount As Integer
            Dim lsStatus As String
            Dim lsStatusCode As String
            Dim lsSupplyValue As String
            Dim lsSupplyName As String
            Dim liSupplyPercent As Integer
            Dim lsSupplyColor As String
            Dim OAgent As AgentParameters
            Dim lsType As String
            Dim lsDescription As String
            Dim lsVersion As String
            Dim lsSupplyLevel As String
            Dim lsDateTime As String
            Dim laSysDescr() As String

            ' The community is wrapped in an OctetString because AgentParameters takes it in that
            ' form; the version is set on the same object further down.
            Dim Community As New OctetString(asCommunity)
            OAgent = New AgentParameters(Community)

            Dim lsDefault1 As String = ResourceStrings.GetString(82439336)
            Dim lsDefault2 As String = ResourceStrings.GetString(82437233)

            ' lsDate goes into every report and detail line and into the XML and inventory calls,
            ' while lsDateTime, formatted with a different pattern, is passed only to
            ' SaveSupplyLevel.
            lsDate = Format(Date.Now, ResourceStrings.GetString(82439080))
            lsDateTime = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Clearing here means _reportLines holds only this device's lines after the poll,
            ' whereas _detailLines is never cleared in this method and keeps growing across calls.
            _reportLines.Clear()
            DeviceHomolog = ResourceStrings.GetString(82362575)

            ' Upper-casing and trimming the argument means case and surrounding spaces do not
            ' affect the match against the three version strings; the matching branch sets
            ' OAgent.Version to Ver1, Ver2 or Ver3.
            lsVersion = asSnmpVers.ToUpper().Trim()
            Select Case lsVersion
                Case ResourceStrings.GetString(82414588)
                    OAgent.Version = SnmpVersion.Ver1
                    Outstr = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    OAgent.Version = SnmpVersion.Ver2
                    Outstr = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    OAgent.Version = SnmpVersion.Ver3
                    Outstr = New SnmpV3Packet
            End Select

            Dim oaddress As New IpAddress(asAddress)
            ' The agent is addressed on UDP port 161 with a 2000 ms timeout and one retry.
            Dim otarget As New UdpTarget(CType(oaddress, System.Net.IPAddress), 161, 2000, 1)

            ' All eighteen OIDs go into one Get PDU, so the device is queried in a single round
            ' trip; the order of these Add calls fixes the positions 0 to 17 read below.
            Frame = New Pdu(PduType.Get)

            Frame.VbList.Add(ResourceStrings.GetString(82412659))
            Frame.VbList.Add(ResourceStrings.GetString(82390088))
            Frame.VbList.Add(ResourceStrings.GetString(82439233))
            Frame.VbList.Add(ResourceStrings.GetString(82442456))
            Frame.VbList.Add(ResourceStrings.GetString(82436163))
            Frame.VbList.Add(ResourceStrings.GetString(82436187))
            Frame.VbList.Add(ResourceStrings.GetString(82442432))
            Frame.VbList.Add(ResourceStrings.GetString(82365557))
            Frame.VbList.Add(ResourceStrings.GetString(82365965))
            Frame.VbList.Add(ResourceStrings.GetString(82362566))
            Frame.VbList.Add(ResourceStrings.GetString(82366303))
            Frame.VbList.Add(ResourceStrings.GetString(82362515))
            Frame.VbList.Add(ResourceStrings.GetString(82442369))
            Frame.VbList.Add(ResourceStrings.GetString(82442339))
            Frame.VbList.Add(ResourceStrings.GetString(82442309))
            Frame.VbList.Add(ResourceStrings.GetString(82442279))
            Frame.VbList.Add(ResourceStrings.GetString(82442745))
            Frame.VbList.Add(ResourceStrings.GetString(82442715))

            ' Finally closes the UDP target whether Request returns a reply or throws.
            Try
                Outstr = otarget.Request(Frame, OAgent)
            Finally
                otarget.Close()
            End Try

            lsType = ResourceStrings.GetString(82364652)

            ' Position 0 is split on ';': the first part becomes the description and the second
            ' part is parsed for version information further down. Positions 1, 2 and 3 are kept
            ' as text, and positions 4 and 5 are converted with HexToString before being stored.
            laSysDescr = CallByName(CallByName(CallByName(Outstr, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString().Split(";"c)
            lsDescription = laSysDescr(0).Trim()
            lsModel = CallByName(CallByName(CallByName(Outstr, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim lsField2 As String = CallByName(CallByName(CallByName(Outstr, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim lsField3 As String = CallByName(CallByName(CallByName(Outstr, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim lsHexField4 As String = HexToString(CallByName(CallByName(CallByName(Outstr, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim lsHexField5 As String = HexToString(CallByName(CallByName(CallByName(Outstr, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            ' The value at position 0 must contain a ';', or laSysDescr(1) throws. For a value "A;
            ' B, C" the description is "A", laDescrParts becomes "B" and " C", and lsVersionInfo
            ' is "B" with the resource substring removed and trimmed.
            Dim laDescrParts() As String = laSysDescr(1).Trim().Split(","c)
            Dim lsVersionInfo As String = laDescrParts(0).Replace(ResourceStrings.GetString(82362479), String.Empty).Trim()

            ' Positions 7 to 11 are converted with CInt, so each must hold numeric text; position
            ' 7 is the page count, which is reused in the detail lines, SaveSupplyLevel and the
            ' events call.
            liPageCount = CInt(CallByName(CallByName(CallByName(Outstr, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim liCounter1 As Integer = CInt(CallByName(CallByName(CallByName(Outstr, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim liCounter2 As Integer = CInt(CallByName(CallByName(CallByName(Outstr, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim liCounter3 As Integer = CInt(CallByName(CallByName(CallByName(Outstr, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim liCounter4 As Integer = CInt(CallByName(CallByName(CallByName(Outstr, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            lsStatus = String.Empty
            ' Position 6 is mapped to one of five status texts; any other code leaves lsStatus
            ' empty, and it is passed that way to SaveInventoryReport.
            lsStatusCode = CallByName(CallByName(CallByName(Outstr, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            Select Case lsStatusCode
                Case ResourceStrings.GetString(82437027)
                    lsStatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    lsStatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    lsStatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    lsStatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    lsStatus = ResourceStrings.GetString(82436943)
            End Select

            ' The five report lines share the prefix name, serial, date and model joined by the
            ' same separator string, and differ only in the label placed before each counter
            ' value.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lsDate & ResourceStrings.GetString(82438990) & lsModel & ResourceStrings.GetString(82436922) & CStr(liPageCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lsDate & ResourceStrings.GetString(82438990) & lsModel & ResourceStrings.GetString(82437538) & CStr(liCounter1))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lsDate & ResourceStrings.GetString(82438990) & lsModel & ResourceStrings.GetString(82437526) & CStr(liCounter2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lsDate & ResourceStrings.GetString(82438990) & lsModel & ResourceStrings.GetString(82390642) & CStr(liCounter3))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lsDate & ResourceStrings.GetString(82438990) & lsModel & ResourceStrings.GetString(82396728) & CStr(liCounter4))

            ' The supply block has its own Try, so a malformed supply value is logged and the
            ' method still goes on to alerts and inventory; an error in the first supply skips the
            ' second.
            Try

                ' Position 12 is split on ','. Element 0 is written as is, and element 1, with a
                ' resource substring removed and trimmed, becomes the level, so the value must
                ' contain a comma.
                laSupply = CallByName(CallByName(CallByName(Outstr, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString().Split(","c)
                lsSupplyValue = String.Empty
                lsSupplyLevel = laSupply(1).Replace(ResourceStrings.GetString(82362445), String.Empty).Trim()
                lsSupplyName = _dh.Toner
                ' The percentage is position 14 divided by position 13, times 100. VB's / gives a
                ' Double, so 3000 over 12000 gives 0.25 and then 25, and 1 over 3 gives 33.33,
                ' which CInt rounds to 33. A zero at position 13 yields infinity or NaN, CInt
                ' throws, and the Catch below handles it.
                liSupplyPercent = CInt(CInt(CallByName(CallByName(CallByName(Outstr, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(Outstr, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                lsSupplyColor = _dh.Color_Black
                ' Each detail line has eleven separator-joined fields; lsSupplyValue is always
                ' empty at this point.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lsDate & ResourceStrings.GetString(82438990) & lsModel & ResourceStrings.GetString(82438990) & CStr(liPageCount) & ResourceStrings.GetString(82438990) & laSupply(0) & ResourceStrings.GetString(82438990) & lsSupplyValue & ResourceStrings.GetString(82438990) & lsSupplyLevel & ResourceStrings.GetString(82438990) & lsSupplyName & ResourceStrings.GetString(82438990) & CStr(liSupplyPercent) & ResourceStrings.GetString(82438990) & lsSupplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, lsDateTime, lsDescription, lsType, lsModel, lsSupplyName, lsSupplyColor, laSupply(0), liPageCount, lsSupplyValue, liSupplyPercent)

                ' The second supply follows the same scheme at positions 15 to 17: text at 15,
                ' divisor at 16 and current value at 17. It is recorded under the drum name, also
                ' with the black colour.
                laSupply = CallByName(CallByName(CallByName(Outstr, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString().Split(","c)
                lsSupplyValue = String.Empty
                lsSupplyLevel = laSupply(1).Replace(ResourceStrings.GetString(82362445), String.Empty).Trim()
                lsSupplyName = _dh.Drum_Photoconductor
                liSupplyPercent = CInt(CInt(CallByName(CallByName(CallByName(Outstr, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(Outstr, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                lsSupplyColor = _dh.Color_Black
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & lsDate & ResourceStrings.GetString(82438990) & lsModel & ResourceStrings.GetString(82438990) & CStr(liPageCount) & ResourceStrings.GetString(82438990) & laSupply(0) & ResourceStrings.GetString(82438990) & lsSupplyValue & ResourceStrings.GetString(82438990) & lsSupplyLevel & ResourceStrings.GetString(82438990) & lsSupplyName & ResourceStrings.GetString(82438990) & CStr(liSupplyPercent) & ResourceStrings.GetString(82438990) & lsSupplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, lsDateTime, lsDescription, lsType, lsModel, lsSupplyName, lsSupplyColor, laSupply(0), liPageCount, lsSupplyValue, liSupplyPercent)

            Catch ex As Exception

                ' The entry is framed by the same marker line at the top and bottom, with
                ' timestamped lines for the context text, the address and the exception message;
                ' GravaLogError is called only after all of them are added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82362439))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & asAddress)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

            ' Both alert lookups run even if the supply block failed, and they use the model and
            ' page count already parsed; the events call also receives the device name and serial.
            Alertas = GetDeviceAlerts(asAddress, asCommunity, asSnmpVers)
            Eventos = _deviceEvents.GetDeviceAlerts(asAddress, asCommunity, asSnmpVers, lsModel, _deviceName, _deviceSerial, liPageCount)

            Try

                ' XML and inventory saving share one Try, so if WriteXMLData throws,
                ' SaveInventoryReport is skipped. The error is logged and the method returns
                ' normally.
                WriteXMLData(asAddress, asCommunity, asSnmpVers, lsType, lsDescription, lsModel, lsDate)
                ' lsDefault1 and lsDefault2 come from the resource lookups at the top and are
                ' passed unchanged alongside the parsed version, status, raw and hex-decoded
                ' fields.
                SaveInventoryReport(_deviceName, _deviceSerial, lsDate, lsType, lsDescription, lsModel, lsVersionInfo, lsField3, lsStatus, lsHexField4, lsHexField5, asAddress, lsField2, lsDefault1, lsDefault2)

            Catch snmpE As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpE.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' If an SnmpException, for example from the Request call, reaches this Catch before
            ' the report lines are written, _reportLines stays empty for this device. The log
            ' block records the address and the message, like the supply error block.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82365114))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & asAddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

    End Sub

#End Region


End Class
