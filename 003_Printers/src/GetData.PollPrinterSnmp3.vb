' Polls one printer over SNMP and turns the answers into text report lines, per-cartridge detail
' lines and stored supply and inventory records. A single GET with nineteen OIDs supplies most
' values, which are read back by position. Separate QueryValueInt and QueryValueText calls fill in
' the eight counter pairs, one last counter, the waste level and per-colour serials for one device
' name. Results accumulate in the shared _reportLines and _detailLines lists, which are cleared on
' every call, and leave through SaveSupplyLevel, WriteXMLData and SaveInventoryReport. The caller
' must set _deviceName, _deviceSerial and _dh first, and each later stage has its own Try, so a
' failure there is logged and the stages after it still run.
Imports System.Net
Imports System.Management
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Variaveis"

#End Region

    ''' <summary>
    ''' ip is parsed into an SNMP address and community becomes the agent credential. version is
    ''' trimmed and upper-cased before it is matched to a protocol version. Each call makes one bulk
    ''' GET, then many single-value reads against the same device with the same arguments, so the
    ''' run time grows with every query added below.
    ''' </summary>
    Private Sub PollPrinterSnmp3(ByVal ip As String, ByVal community As String, ByVal version As String, ByVal isAvision As Boolean)

        ' The outer handler catches only SnmpSharpNet.SnmpException. Other exception types raised
        ' outside the inner Try blocks, such as a CInt failure while parsing the first response,
        ' propagate to the caller.
        Try

            Dim vModel As String
            Dim vInvetoryDate As String
            Dim vData As Object
            Dim vVersion As Pdu
            Dim vSerialTone As String
            Dim vSerialSpl As String
            Dim vLifeTimeCartridge As Integer
            Dim vDrumSerial As String
            Dim vDrumLabel As String
            Dim vTotalPrinted As Integer
            Dim vCounterNameOrig As String
            Dim vDeviceLabel As String
            Dim vThisDevice As String
            Dim vAvisionDate As String
            Dim vDeviceType As String
            Dim vParam As SnmpSharpNet.AgentParameters
            Dim vColorsPrinted As Integer
            Dim vCartridgeSN As String

            ' Eight total/current pairs read from separate OIDs in the counter block. Each pair
            ' also produces a difference, and all three values are reported.
            Dim vTotal1 As Integer
            Dim vCurrent1 As Integer
            Dim vTotal2 As Integer
            Dim vCurrent2 As Integer
            Dim vTotal3 As Integer
            Dim vCurrent3 As Integer
            Dim vTotal4 As Integer
            Dim vCurrent4 As Integer
            Dim vTotal5 As Integer
            Dim vCurrent5 As Integer
            Dim vTotal6 As Integer
            Dim vCurrent6 As Integer
            Dim vTotal7 As Integer
            Dim vCurrent7 As Integer
            Dim vTotal8 As Integer
            Dim vCurrent8 As Integer

            ' The community string is wrapped as an OctetString because AgentParameters takes the
            ' community in that form.
            Dim vMibVal As SnmpSharpNet.OctetString = New SnmpSharpNet.OctetString(community)
            vParam = New SnmpSharpNet.AgentParameters(vMibVal)

            ' Both values are read once here and only passed through to SaveInventoryReport at the
            ' end.
            Dim vSplSerialDoc As String = ResourceStrings.GetString(82443000)
            Dim vIpDevicesKM As String = ResourceStrings.GetString(82437233)

            ' Two timestamps in different formats. vInvetoryDate goes into the text lines, the XML
            ' and the inventory record, while vAvisionDate is used only by SaveSupplyLevel.
            ' DateTime.Now is read twice, so the two can differ slightly.
            vInvetoryDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            vAvisionDate = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both lists are shared class state that is rebuilt per device, so lines from a
            ' previously polled printer never mix with this one.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The normalised version text is matched against three resource strings, so input such
            ' as a lower-case value with padding still selects a version. When nothing matches,
            ' vParam keeps its default version.
            Select Case version.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    vParam.Version = SnmpVersion.Ver1
                    vData = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    vParam.Version = SnmpVersion.Ver2
                    vData = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    vParam.Version = SnmpVersion.Ver3
                    vData = New SnmpV3Packet()
            End Select

            ' Port 161 is the standard SNMP agent port. With SnmpSharpNet's UdpTarget, 2000 is the
            ' timeout in milliseconds and 1 is the retry count.
            Dim vTargetIp As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(ip)
            Dim vTarget As SnmpSharpNet.UdpTarget = New SnmpSharpNet.UdpTarget(CType(vTargetIp, System.Net.IPAddress), 161, 2000, 1)

            ' One GET PDU carries all the OIDs added below. The reply keeps the request order, so
            ' response index 0 is the first Add and index 18 the last. Inserting, removing or
            ' reordering an Add shifts every VbList.Item index used later in this method.
            vVersion = New Pdu(PduType.Get)

            'comando OID do protocolo snmp
            vVersion.VbList.Add(ResourceStrings.GetString(82386066))
            vVersion.VbList.Add(ResourceStrings.GetString(82439233))
            vVersion.VbList.Add(ResourceStrings.GetString(82439209))
            vVersion.VbList.Add(ResourceStrings.GetString(82436139))
            vVersion.VbList.Add(ResourceStrings.GetString(82331539))
            vVersion.VbList.Add(ResourceStrings.GetString(82331496))
            vVersion.VbList.Add(ResourceStrings.GetString(82397990))
            vVersion.VbList.Add(ResourceStrings.GetString(82398015))
            vVersion.VbList.Add(ResourceStrings.GetString(82439498))
            vVersion.VbList.Add(ResourceStrings.GetString(82331421))
            vVersion.VbList.Add(ResourceStrings.GetString(82335991))
            vVersion.VbList.Add(ResourceStrings.GetString(82442369))
            vVersion.VbList.Add(ResourceStrings.GetString(82442309))
            vVersion.VbList.Add(ResourceStrings.GetString(82442279))
            vVersion.VbList.Add(ResourceStrings.GetString(82442715))
            vVersion.VbList.Add(ResourceStrings.GetString(82437954))
            vVersion.VbList.Add(ResourceStrings.GetString(82437894))
            vVersion.VbList.Add(ResourceStrings.GetString(82442932))
            vVersion.VbList.Add(ResourceStrings.GetString(82442856))

            ' The Finally closes the UDP target even when Request throws, so the socket is
            ' released before the exception reaches the outer handler.
            Try
                vData = vTarget.Request(vVersion, vParam)
            Finally
                vTarget.Close()
            End Try

            ' From here the reply is read late-bound by index. A varbind missing from the reply,
            ' or a value whose text is not numeric at indexes 8 to 10, throws here, outside any
            ' inner Try.
            vCounterNameOrig = vData.VbList.Item(0).Value.ToString()
            ' The device label is a fixed resource string rather than a value from the device. It
            ' is passed to SaveSupplyLevel, WriteXMLData and SaveInventoryReport.
            vDeviceLabel = ResourceStrings.GetString(82433320)
            Dim vSNValue As String = vData.VbList.Item(1).Value.ToString()
            Dim vNetworkInfo As String = vData.VbList.Item(2).Value.ToString()
            ' vThisDevice starts empty and stays empty when the reported device type text matches
            ' none of the five cases below.
            vThisDevice = String.Empty
            vDeviceType = vData.VbList.Item(3).Value.ToString()
            Select Case vDeviceType
                Case ResourceStrings.GetString(82437027)
                    vThisDevice = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    vThisDevice = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    vThisDevice = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    vThisDevice = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    vThisDevice = ResourceStrings.GetString(82436943)
            End Select

            vModel = vData.VbList.Item(4).Value.ToString()
            Dim vDeviceInfo As String = vData.VbList.Item(5).Value.ToString()
            ' Each hex value has one resource string stripped out before HexToString converts the
            ' remaining hex digits to text. Both results go only to SaveInventoryReport.
            Dim vHexText1 As String = HexToString(vData.VbList.Item(6).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim vHexText2 As String = HexToString(vData.VbList.Item(7).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' CInt converts the agent's text to Integer. It throws for non-numeric text and for
            ' values beyond the Int32 range, which ends this method's processing for the device.
            vTotalPrinted = CInt(vData.VbList.Item(8).Value.ToString())
            Dim vBlackPrinted As Integer = CInt(vData.VbList.Item(9).Value.ToString())
            vColorsPrinted = CInt(vData.VbList.Item(10).Value.ToString())

            ' Every report line has the same shape: name, serial, date and model, joined by one
            ' separator string, then a label string and the value. The three lines hold total,
            ' black and colour counts in that order.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vInvetoryDate & ResourceStrings.GetString(82438990) & vModel & ResourceStrings.GetString(82436922) & vTotalPrinted)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vInvetoryDate & ResourceStrings.GetString(82438990) & vModel & ResourceStrings.GetString(82443894) & vBlackPrinted)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vInvetoryDate & ResourceStrings.GetString(82438990) & vModel & ResourceStrings.GetString(82443870) & vColorsPrinted)

            ' Each QueryValueInt below is its own SNMP request. All 25 report lines are added only
            ' after every query succeeds, so one failing query drops the whole counter set, and
            ' the empty Catch lets the cartridge stage still run.
            Try

                vTotal1 = QueryValueInt(ip, community, version, ResourceStrings.GetString(82336593))
                vCurrent1 = QueryValueInt(ip, community, version, ResourceStrings.GetString(82336552))
                ' The difference is total minus current, for example a total of 5000 and a current
                ' of 1200 report 3800. A current above the total gives a negative value.
                Dim vDiff1 As Integer = vTotal1 - vCurrent1
                vTotal2 = QueryValueInt(ip, community, version, ResourceStrings.GetString(82336515))
                vCurrent2 = QueryValueInt(ip, community, version, ResourceStrings.GetString(82336986))
                Dim vDiff2 As Integer = vTotal2 - vCurrent2
                vTotal3 = QueryValueInt(ip, community, version, ResourceStrings.GetString(82336949))
                vCurrent3 = QueryValueInt(ip, community, version, ResourceStrings.GetString(82336908))
                Dim vDiff3 As Integer = vTotal3 - vCurrent3
                vTotal4 = QueryValueInt(ip, community, version, ResourceStrings.GetString(82336871))
                vCurrent4 = QueryValueInt(ip, community, version, ResourceStrings.GetString(82336830))
                Dim vDiff4 As Integer = vTotal4 - vCurrent4
                vTotal5 = QueryValueInt(ip, community, version, ResourceStrings.GetString(82336777))
                vCurrent5 = QueryValueInt(ip, community, version, ResourceStrings.GetString(82337248))
                Dim vDiff5 As Integer = vTotal5 - vCurrent5
                vTotal6 = QueryValueInt(ip, community, version, ResourceStrings.GetString(82337211))
                vCurrent6 = QueryValueInt(ip, community, version, ResourceStrings.GetString(82337170))
                Dim vDiff6 As Integer = vTotal6 - vCurrent6
                vTotal7 = QueryValueInt(ip, community, version, ResourceStrings.GetString(82337133))
                vCurrent7 = QueryValueInt(ip, community, version, ResourceStrings.GetString(82337092))
                Dim vDiff7 As Integer = vTotal7 - vCurrent7
                vTotal8 = QueryValueInt(ip, community, version, ResourceStrings.GetString(82337055))
                vCurrent8 = QueryValueInt(ip, community, version, ResourceStrings.GetString(82337526))
                Dim vDiff8 As Integer = vTotal8 - vCurrent8
                ' One more counter, read alone and reported last after the eight pairs.
                Dim vLastValue As Integer = QueryValueInt(ip, community, version, ResourceStrings.GetString(82334363))

                ' For each of the eight pairs the lines are added in the order total, difference,
                ' current, each with its own label resource.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vInvetoryDate & ResourceStrings.GetString(82438990) & vModel & ResourceStrings.GetString(82380239) & vTotal1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vInvetoryDate & ResourceStrings.GetString(82438990) & vModel & ResourceStrings.GetString(82380222) & vDiff1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vInvetoryDate & ResourceStrings.GetString(82438990) & vModel & ResourceStrings.GetString(82380196) & vCurrent1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vInvetoryDate & ResourceStrings.GetString(82438990) & vModel & ResourceStrings.GetString(82379870) & vTotal2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vInvetoryDate & ResourceStrings.GetString(82438990) & vModel & ResourceStrings.GetString(82380173) & vDiff2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vInvetoryDate & ResourceStrings.GetString(82438990) & vModel & ResourceStrings.GetString(82380147) & vCurrent2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vInvetoryDate & ResourceStrings.GetString(82438990) & vModel & ResourceStrings.GetString(82392937) & vTotal3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vInvetoryDate & ResourceStrings.GetString(82438990) & vModel & ResourceStrings.GetString(82330673) & vDiff3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vInvetoryDate & ResourceStrings.GetString(82438990) & vModel & ResourceStrings.GetString(82330663) & vCurrent3)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vInvetoryDate & ResourceStrings.GetString(82438990) & vModel & ResourceStrings.GetString(82337453) & vTotal4)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vInvetoryDate & ResourceStrings.GetString(82438990) & vModel & ResourceStrings.GetString(82337413) & vDiff4)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vInvetoryDate & ResourceStrings.GetString(82438990) & vModel & ResourceStrings.GetString(82337436) & vCurrent4)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vInvetoryDate & ResourceStrings.GetString(82438990) & vModel & ResourceStrings.GetString(82349351) & vTotal5)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vInvetoryDate & ResourceStrings.GetString(82438990) & vModel & ResourceStrings.GetString(82330775) & vDiff5)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vInvetoryDate & ResourceStrings.GetString(82438990) & vModel & ResourceStrings.GetString(82330749) & vCurrent5)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vInvetoryDate & ResourceStrings.GetString(82438990) & vModel & ResourceStrings.GetString(82395569) & vTotal6)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vInvetoryDate & ResourceStrings.GetString(82438990) & vModel & ResourceStrings.GetString(82330722) & vDiff6)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vInvetoryDate & ResourceStrings.GetString(82438990) & vModel & ResourceStrings.GetString(82330696) & vCurrent6)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vInvetoryDate & ResourceStrings.GetString(82438990) & vModel & ResourceStrings.GetString(82337387) & vTotal7)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vInvetoryDate & ResourceStrings.GetString(82438990) & vModel & ResourceStrings.GetString(82337343) & vDiff7)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vInvetoryDate & ResourceStrings.GetString(82438990) & vModel & ResourceStrings.GetString(82337360) & vCurrent7)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vInvetoryDate & ResourceStrings.GetString(82438990) & vModel & ResourceStrings.GetString(82401323) & vTotal8)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vInvetoryDate & ResourceStrings.GetString(82438990) & vModel & ResourceStrings.GetString(82337285) & vDiff8)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vInvetoryDate & ResourceStrings.GetString(82438990) & vModel & ResourceStrings.GetString(82337307) & vCurrent8)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vInvetoryDate & ResourceStrings.GetString(82438990) & vModel & ResourceStrings.GetString(82437485) & vLastValue)

            Catch ex As Exception
            End Try

            ' Cartridge stage: four colour cartridges from indexes 11 to 18 of the bulk reply,
            ' then the waste level. Any failure stops the remaining cartridges, logs the error,
            ' and lets the alert and inventory stages run.
            Try

                vSerialTone = String.Empty
                ' vSerialSpl starts from _dh. It is replaced by a per-colour query only when the
                ' device name equals one specific resource string; otherwise every colour keeps
                ' this value.
                vSerialSpl = CStr(_dh.Spl_Serial_Doc)
                vDrumSerial = String.Empty
                vCartridgeSN = _dh.Ink_Cartridge
                vLifeTimeCartridge = 0
                vDrumLabel = String.Empty

                'cartucho black
                vSerialTone = vData.VbList.Item(11).Value.ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                vLifeTimeCartridge = CInt(vData.VbList.Item(12).Value.ToString())
                vDrumLabel = _dh.Color_Black
                vDrumSerial = String.Empty

                If _deviceName.Equals(ResourceStrings.GetString(82444050)) Then
                    vSerialSpl = QueryValueText(ip, community, version, ResourceStrings.GetString(82334322))
                End If

                ' Detail line fields: name, serial, date, model, total printed, cartridge serial,
                ' vSerialSpl, drum serial (always empty here), cartridge kind, lifetime value and
                ' colour label, all joined by the same separator.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vInvetoryDate & ResourceStrings.GetString(82438990) & vModel & ResourceStrings.GetString(82438990) & vTotalPrinted & ResourceStrings.GetString(82438990) & vSerialTone & ResourceStrings.GetString(82438990) & vSerialSpl & ResourceStrings.GetString(82438990) & vDrumSerial & ResourceStrings.GetString(82438990) & vCartridgeSN & ResourceStrings.GetString(82438990) & vLifeTimeCartridge & ResourceStrings.GetString(82438990) & vDrumLabel)
                ' Black records vTotalPrinted as its page count, while cyan, magenta and yellow
                ' below record vColorsPrinted.
                SaveSupplyLevel(_deviceName, _deviceSerial, vAvisionDate, vCounterNameOrig, vDeviceLabel, vModel, _dh.Ink_Cartridge, _dh.Color_Black, vSerialTone, vTotalPrinted, vSerialSpl, vLifeTimeCartridge)

                'cartucho cyan
                vSerialTone = vData.VbList.Item(13).Value.ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                vLifeTimeCartridge = CInt(vData.VbList.Item(14).Value.ToString())
                vDrumLabel = _dh.Color_Cyan
                vDrumSerial = String.Empty

                If _deviceName.Equals(ResourceStrings.GetString(82444050)) Then
                    ' For the matching device name the serial is queried again per colour, so the
                    ' value from the black step is not reused.
                    vSerialSpl = QueryValueText(ip, community, version, ResourceStrings.GetString(82334284))
                End If

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vInvetoryDate & ResourceStrings.GetString(82438990) & vModel & ResourceStrings.GetString(82438990) & vTotalPrinted & ResourceStrings.GetString(82438990) & vSerialTone & ResourceStrings.GetString(82438990) & vSerialSpl & ResourceStrings.GetString(82438990) & vDrumSerial & ResourceStrings.GetString(82438990) & vCartridgeSN & ResourceStrings.GetString(82438990) & vLifeTimeCartridge & ResourceStrings.GetString(82438990) & vDrumLabel)
                ' Cyan passes the colour page count rather than the total.
                SaveSupplyLevel(_deviceName, _deviceSerial, vAvisionDate, vCounterNameOrig, vDeviceLabel, vModel, _dh.Ink_Cartridge, _dh.Color_Cyan, vSerialTone, vColorsPrinted, vSerialSpl, vLifeTimeCartridge)

                'cartucho Magenta
                vSerialTone = vData.VbList.Item(15).Value.ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                ' The lifetime value goes through CInt as well, so a non-numeric reply at index 16
                ' ends the cartridge stage before magenta is saved.
                vLifeTimeCartridge = CInt(vData.VbList.Item(16).Value.ToString())
                vDrumLabel = _dh.Color_Magenta
                vDrumSerial = String.Empty

                If _deviceName.Equals(ResourceStrings.GetString(82444050)) Then
                    vSerialSpl = QueryValueText(ip, community, version, ResourceStrings.GetString(82334246))
                End If

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vInvetoryDate & ResourceStrings.GetString(82438990) & vModel & ResourceStrings.GetString(82438990) & vTotalPrinted & ResourceStrings.GetString(82438990) & vSerialTone & ResourceStrings.GetString(82438990) & vSerialSpl & ResourceStrings.GetString(82438990) & vDrumSerial & ResourceStrings.GetString(82438990) & vCartridgeSN & ResourceStrings.GetString(82438990) & vLifeTimeCartridge & ResourceStrings.GetString(82438990) & vDrumLabel)
                SaveSupplyLevel(_deviceName, _deviceSerial, vAvisionDate, vCounterNameOrig, vDeviceLabel, vModel, _dh.Ink_Cartridge, _dh.Color_Magenta, vSerialTone, vColorsPrinted, vSerialSpl, vLifeTimeCartridge)

                'cartucho Yellow
                vSerialTone = vData.VbList.Item(17).Value.ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                ' A non-numeric reply at index 18 skips the yellow line and the whole waste step.
                vLifeTimeCartridge = CInt(vData.VbList.Item(18).Value.ToString())
                vDrumLabel = _dh.Color_Yellow
                vDrumSerial = String.Empty

                If _deviceName.Equals(ResourceStrings.GetString(82444050)) Then
                    vSerialSpl = QueryValueText(ip, community, version, ResourceStrings.GetString(82334704))
                End If

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vInvetoryDate & ResourceStrings.GetString(82438990) & vModel & ResourceStrings.GetString(82438990) & vTotalPrinted & ResourceStrings.GetString(82438990) & vSerialTone & ResourceStrings.GetString(82438990) & vSerialSpl & ResourceStrings.GetString(82438990) & vDrumSerial & ResourceStrings.GetString(82438990) & vCartridgeSN & ResourceStrings.GetString(82438990) & vLifeTimeCartridge & ResourceStrings.GetString(82438990) & vDrumLabel)
                SaveSupplyLevel(_deviceName, _deviceSerial, vAvisionDate, vCounterNameOrig, vDeviceLabel, vModel, _dh.Ink_Cartridge, _dh.Color_Yellow, vSerialTone, vColorsPrinted, vSerialSpl, vLifeTimeCartridge)

                'cartucho waste
                vSerialTone = _dh.Waste_Ink
                ' The waste level is not part of the bulk GET. It comes from a separate integer
                ' query.
                vLifeTimeCartridge = QueryValueInt(ip, community, version, ResourceStrings.GetString(82336463))
                vDrumLabel = _dh.Color_Na
                vDrumSerial = String.Empty

                If _deviceName.Equals(ResourceStrings.GetString(82444050)) Then
                    ' For the matching device name, vSerialSpl is reset to the _dh value, so the
                    ' yellow serial from the previous step does not carry over into the waste
                    ' record.
                    vSerialSpl = CStr(_dh.Spl_Serial_Doc)
                End If

                ' In the cartridge-kind field this line uses _dh.Waste_Ink, not the vCartridgeSN
                ' used by the colour lines.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & vInvetoryDate & ResourceStrings.GetString(82438990) & vModel & ResourceStrings.GetString(82438990) & vTotalPrinted & ResourceStrings.GetString(82438990) & vSerialTone & ResourceStrings.GetString(82438990) & vSerialSpl & ResourceStrings.GetString(82438990) & vDrumSerial & ResourceStrings.GetString(82438990) & _dh.Waste_Ink & ResourceStrings.GetString(82438990) & vLifeTimeCartridge & ResourceStrings.GetString(82438990) & vDrumLabel)
                ' Waste is saved with the total page count and the neutral colour label.
                SaveSupplyLevel(_deviceName, _deviceSerial, vAvisionDate, vCounterNameOrig, vDeviceLabel, vModel, _dh.Waste_Ink, _dh.Color_Na, vSerialTone, vTotalPrinted, vSerialSpl, vLifeTimeCartridge)

            Catch ex As Exception
                ' Each log entry has the same shape in all three handlers: a delimiter line, a
                ' timestamped message, the ip, the exception message and a closing delimiter.
                ' GravaLogError is called after the entries are added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Both alert calls run whether or not the cartridge stage succeeded. They sit outside
            ' any inner Try, so an SnmpException from them goes to the outer handler and the XML
            ' and inventory stage is skipped.
            Alertas = GetDeviceAlerts(ip, community, version)
            ' The event call receives the model, identity and total page count gathered above,
            ' along with the same connection arguments.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, vModel, _deviceName, _deviceSerial, vTotalPrinted)

            Try
                ' The XML is written before the inventory record. If WriteXMLData throws,
                ' SaveInventoryReport is skipped.
                WriteXMLData(ip, community, version, vDeviceLabel, vCounterNameOrig, vModel, vInvetoryDate)
                ' The inventory record combines values from the bulk reply (network info, serial
                ' text, device info, decoded hex texts) with the device-type mapping and the two
                ' resource values read at the start.
                SaveInventoryReport(_deviceName, _deviceSerial, vInvetoryDate, vDeviceLabel, vCounterNameOrig, vModel, vDeviceInfo, vNetworkInfo, vThisDevice, vHexText1, vHexText2, ip, vSNValue, vSplSerialDoc, vIpDevicesKM)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' This handler's message resource differs from the cartridge handler's, so log
                ' entries can show which stage failed.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

End Class
