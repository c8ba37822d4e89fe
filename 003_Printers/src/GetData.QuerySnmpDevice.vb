' Reads one network printer over SNMP and turns its answers into report lines, supply-level
' records and an inventory record. A single Get request fetches 33 variables, and their positions
' in the reply are fixed by the order in which they are added. Many more single values come from
' QueryValueInt, called with the same address, community and version. Counter lines go to
' _reportLines, one line per supply goes to _detailLines and to SaveSupplyLevel, and the method
' ends with alert collection, WriteXMLData and SaveInventoryReport. When a guarded stage fails, it
' appends a framed block to _errorLog, calls GravaLogError and lets later stages run.
Option Strict Off
Option Explicit On

Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Prt_Community and Prt_Version are used for the main Get and are also passed unchanged to
    ''' every QueryValueInt, GetDeviceAlerts and WriteXMLData call, so all lookups for one printer
    ''' share one connection setting.
    ''' </summary>
    Private Sub QuerySnmpDevice( _
        ByVal Prt_Address As String, _
        ByVal Prt_Community As String, _
        ByVal Prt_Version As String, _
        ByVal TonersGDI As Boolean _
    )

        ' The outer Try catches only SnmpSharpNet.SnmpException. Any other exception raised
        ' outside the inner Try blocks leaves the method and reaches the caller, such as CInt
        ' failing on non-numeric text at the counter reads. Lines already added to _reportLines
        ' and _detailLines stay in the lists either way.
        Try
            Dim Prt_Name As String
            Dim DatNow As String
            ' PrtObj is declared As Object, and with Option Strict Off every PrtObj.Pdu.VbList
            ' access below is late-bound. Each one is resolved at run time against whatever object
            ' Request returned, so a wrong member name only fails when that line runs.
            Dim PrtObj As Object
            Dim tmpPDU As Pdu
            Dim Supply_Desc As String
            Dim SNMP_Spl_Serial As String
            Dim tmpToNer As String
            Dim TonerPct As Integer
            Dim color_material As String
            Dim TotalPrints As Integer
            Dim tmpusname As String
            Dim Prt_Serial As String
            Dim Prt_Model As String
            Dim Prt_Status_Desc As String
            Dim TotalMono As Integer
            Dim tmpAgent As AgentParameters
            Dim DatColeta As String
            Dim TotalColor As Integer
            Dim Counter_A As Integer
            Dim Counter_B As Integer
            Dim Nivel As Integer
            Dim Max As Integer

            ' The community string is wrapped in an OctetString because AgentParameters takes it
            ' in that form. The same AgentParameters object then carries the protocol version
            ' chosen below into every request.
            Dim SnmpUser As OctetString = New OctetString(Prt_Community)
            tmpAgent = New AgentParameters(SnmpUser)

            ' These two fixed values are only passed through to SaveInventoryReport at the end.
            Dim Prt_Extra1 As String = ResourceStrings.GetString(82443000)
            Dim Prt_Extra2 As String = ResourceStrings.GetString(82437233)

            ' DatNow and DatColeta come from two separate reads of Date.Now with two different
            ' formats. DatNow is stamped on every report and detail line and on the XML and
            ' inventory calls, while DatColeta goes only to SaveSupplyLevel.
            DatNow = Format(Date.Now, ResourceStrings.GetString(82439080))
            DatColeta = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Both lists are cleared before anything is queried. After the call they therefore
            ' hold only this device's lines, even when the method leaves early on an SNMP error
            ' with the lists partly filled.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The input is normalised with ToUpper and Trim before it is compared with three fixed
            ' resource values. The Version set on tmpAgent is what shapes the request, because
            ' PrtObj is given the reply of Request further down. With no Case Else, an unmatched
            ' string leaves tmpAgent.Version as AgentParameters set it.
            Select Case Prt_Version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    tmpAgent.Version = SnmpVersion.Ver1
                    PrtObj = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    tmpAgent.Version = SnmpVersion.Ver2
                    PrtObj = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    tmpAgent.Version = SnmpVersion.Ver3
                    PrtObj = New SnmpV3Packet
            End Select

            ' Cria o Target
            Dim tmpIP As New IpAddress(Prt_Address)
            ' Define um IPAddress dentro de um Target SNMP
            Dim tmpTarget As UdpTarget = New UdpTarget(tmpIP, 161, 2000, 1)

            ' Each variable binding added below becomes one slot of the reply, in the same order:
            ' the first Add is VbList(0) and the 33rd is VbList(32). Every later read uses these
            ' fixed indexes, so inserting, removing or reordering an Add shifts every value read
            ' after it.
            tmpPDU = New Pdu(PduType.Get)

            ' Index map as read below: 0 is the serial, 1 and 2 are info fields, 3 is the status
            ' code, 4 is the name, and 5 is another info field. Slots 6 and 7 are hex-encoded text
            ' and 8 to 13 are counters. Slots 15 to 26 form four supply triples of description,
            ' maximum and level, and 27 to 32 form three pairs that are summed.
            tmpPDU.VbList.Add(ResourceStrings.GetString(82412720))
            tmpPDU.VbList.Add(ResourceStrings.GetString(82326636))
            tmpPDU.VbList.Add(ResourceStrings.GetString(82439209))
            tmpPDU.VbList.Add(ResourceStrings.GetString(82436139))
            tmpPDU.VbList.Add(ResourceStrings.GetString(82392063))
            tmpPDU.VbList.Add(ResourceStrings.GetString(82326594))
            tmpPDU.VbList.Add(ResourceStrings.GetString(82397990))
            tmpPDU.VbList.Add(ResourceStrings.GetString(82326553))
            tmpPDU.VbList.Add(ResourceStrings.GetString(82327039))
            tmpPDU.VbList.Add(ResourceStrings.GetString(82326999))
            tmpPDU.VbList.Add(ResourceStrings.GetString(82327372))
            tmpPDU.VbList.Add(ResourceStrings.GetString(82326957))
            tmpPDU.VbList.Add(ResourceStrings.GetString(82327332))
            tmpPDU.VbList.Add(ResourceStrings.GetString(82331900))
            tmpPDU.VbList.Add(ResourceStrings.GetString(82331858))
            tmpPDU.VbList.Add(ResourceStrings.GetString(82439468))
            tmpPDU.VbList.Add(ResourceStrings.GetString(82439425))
            tmpPDU.VbList.Add(ResourceStrings.GetString(82439906))
            tmpPDU.VbList.Add(ResourceStrings.GetString(82439879))
            tmpPDU.VbList.Add(ResourceStrings.GetString(82439832))
            tmpPDU.VbList.Add(ResourceStrings.GetString(82439805))
            tmpPDU.VbList.Add(ResourceStrings.GetString(82439774))
            tmpPDU.VbList.Add(ResourceStrings.GetString(82439731))
            tmpPDU.VbList.Add(ResourceStrings.GetString(82439700))
            tmpPDU.VbList.Add(ResourceStrings.GetString(82398913))
            tmpPDU.VbList.Add(ResourceStrings.GetString(82402605))
            tmpPDU.VbList.Add(ResourceStrings.GetString(82398855))
            tmpPDU.VbList.Add(ResourceStrings.GetString(82331817))
            tmpPDU.VbList.Add(ResourceStrings.GetString(82331777))
            tmpPDU.VbList.Add(ResourceStrings.GetString(82331737))
            tmpPDU.VbList.Add(ResourceStrings.GetString(82331697))
            tmpPDU.VbList.Add(ResourceStrings.GetString(82331657))
            tmpPDU.VbList.Add(ResourceStrings.GetString(82332129))

            Try
                ' Close sits in Finally so the UDP target is released whether Request returns or
                ' throws. An exception still moves on to the outer handler after the Close runs.
                PrtObj = tmpTarget.Request(tmpPDU, tmpAgent)
            Finally
                tmpTarget.Close()
            End Try

            ' Prt_Serial comes from slot 0. Prt_Model is a fixed resource string, not a device
            ' value, so every device is saved with the same model text.
            Prt_Serial = PrtObj.Pdu.VbList(0).Value.ToString
            Prt_Model = ResourceStrings.GetString(82326873)
            Dim Prt_Info1 As String = PrtObj.Pdu.VbList(1).Value.ToString
            Dim Prt_Info2 As String = PrtObj.Pdu.VbList(2).Value.ToString

            Prt_Status_Desc = String.Empty
            ' The status slot is compared as text against five fixed codes, and each code maps to
            ' its own description. Any other code leaves Prt_Status_Desc as the empty string set
            ' just above.
            Select Case PrtObj.Pdu.VbList(3).Value.ToString
                Case ResourceStrings.GetString(82437027)
                    Prt_Status_Desc = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Prt_Status_Desc = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Prt_Status_Desc = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Prt_Status_Desc = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Prt_Status_Desc = ResourceStrings.GetString(82436943)
            End Select

            ' Prt_Name, taken from slot 4, is the fourth field of every report and detail line. It
            ' is also passed to the alert, XML and inventory calls.
            Prt_Name = PrtObj.Pdu.VbList(4).Value.ToString
            Dim Prt_Info5 As String = PrtObj.Pdu.VbList(5).Value.ToString
            ' Slots 6 and 7 have every occurrence of one fixed resource string removed from their
            ' text before HexToString converts them. The same removal string is used for both
            ' slots.
            Dim Prt_Hex6 As String = HexToString(PrtObj.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Prt_Hex7 As String = HexToString(PrtObj.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' Slots 8 to 13 go through CInt on their text. Text that is not numeric, or that falls
            ' outside the Integer range, throws InvalidCastException or OverflowException. The
            ' outer SnmpException handler does not catch these.
            TotalPrints = CInt(PrtObj.Pdu.VbList(8).Value.ToString)
            Dim Counter9 As Integer = CInt(PrtObj.Pdu.VbList(9).Value.ToString)
            Dim Counter10 As Integer = CInt(PrtObj.Pdu.VbList(10).Value.ToString)
            Dim Counter11 As Integer = CInt(PrtObj.Pdu.VbList(11).Value.ToString)
            Dim Counter12 As Integer = CInt(PrtObj.Pdu.VbList(12).Value.ToString)
            Dim Counter13 As Integer = CInt(PrtObj.Pdu.VbList(13).Value.ToString)

            ' Counter_Sum adds the results of two separate QueryValueInt lookups made outside the
            ' main Get. VB's checked Integer addition throws OverflowException if the sum passes
            ' Integer.MaxValue.
            Dim Counter_Sum As Integer = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82333306)) + QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82326915))

            ' Mono is what remains after removing slots 10 and 12 from the total, and color is the
            ' rest. Example: TotalPrints 1000, Counter10 150 and Counter12 50 give TotalMono 800
            ' and TotalColor 200. TotalColor therefore always equals Counter10 plus Counter12.
            TotalMono = TotalPrints - (Counter10 + Counter12)
            TotalColor = TotalPrints - TotalMono
            Counter_A = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82332384))
            Counter_B = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82333139))
            ' Counter_Diff is the first lookup minus the second, so it goes negative when
            ' Counter_B is larger. For example, 500 and 120 give 380, while 120 and 500 give -380.
            Dim Counter_Diff As Integer = Counter_A - Counter_B

            ' Every report line starts with the same prefix: device name, device serial, DatNow
            ' and printer name, joined by one shared separator resource. Then come a per-line
            ' label resource and the value. Only the label and value differ between lines, so the
            ' label resource is what tells each value apart downstream.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82436922) + CStr(TotalPrints))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82443894) + CStr(TotalColor))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82443870) + CStr(TotalMono))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82437538) + CStr(Counter9))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82437526) + CStr(Counter11))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82437499) + CStr(Counter13))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82437485) + CStr(Counter_Sum))
            ' The value written here is TotalMono plus TotalColor, which by the subtraction above
            ' always equals TotalPrints.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82443833) + CStr(TotalMono + TotalColor))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82380239) + CStr(Counter_A))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82380222) + CStr(Counter_B))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82380196) + CStr(Counter_Diff))

            Dim Reading01, Reading02, Reading03, Reading04, Reading05, Reading06, Reading07, Reading08, Reading09, Reading10, Reading11, Reading12, Reading13, Reading14, Reading15, Reading16, Reading17, Reading18, Reading19, Reading20, Reading21, Reading22, Reading23, Reading24, Reading25, Reading26, Reading27, Reading28, Reading29, Reading30, Reading31, Reading32, Reading33, PairSum1, PairSum2, PairSum3 As Integer

            ' All six values are converted before any line is added. If any one of them fails to
            ' convert, none of the three pair lines is written, and the catch logs the error and
            ' lets the method carry on.
            Try
                ' Each sum adds two neighbouring slots: 27 with 28, 29 with 30, and 31 with 32.
                PairSum1 = CInt(PrtObj.Pdu.VbList(27).Value.ToString) + CInt(PrtObj.Pdu.VbList(28).Value.ToString)
                PairSum2 = CInt(PrtObj.Pdu.VbList(29).Value.ToString) + CInt(PrtObj.Pdu.VbList(30).Value.ToString)
                PairSum3 = CInt(PrtObj.Pdu.VbList(31).Value.ToString) + CInt(PrtObj.Pdu.VbList(32).Value.ToString)
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82332089) + CStr(PairSum1))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82332069) + CStr(PairSum2))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82332033) + CStr(PairSum3))
            Catch ex As Exception
                ' Every error block in this method is framed by the same marker line at top and
                ' bottom, and GravaLogError is called once the block is appended. This block
                ' records the device address before the message instead of a stage text.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + Prt_Address)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' The 33 lookups run before the device-name test, so they are made for every device.
            ' None of them sits inside an inner Try, so a failure in any one ends the method
            ' through the outer handler or the caller.
            Reading01 = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82332660))
            Reading02 = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82333388))
            Reading03 = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82333428))
            Reading04 = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82332620))
            Reading05 = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82330033))
            Reading06 = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82329993))
            Reading07 = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82332580))
            Reading08 = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82329953))
            Reading09 = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82329913))
            Reading10 = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82332540))
            Reading11 = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82329873))
            Reading12 = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82330345))
            Reading13 = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82332500))
            Reading14 = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82330305))
            Reading15 = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82330265))
            Reading16 = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82332460))
            Reading17 = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82330225))
            Reading18 = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82330185))
            Reading19 = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82332420))
            Reading20 = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82330145))
            Reading21 = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82330617))
            Reading22 = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82332892))
            Reading23 = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82330577))
            Reading24 = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82330537))
            Reading25 = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82332852))
            Reading26 = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82330497))
            Reading27 = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82330456))
            Reading28 = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82332815))
            Reading29 = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82330419))
            Reading30 = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82330378))
            Reading31 = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82332774))
            Reading32 = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82330853))
            Reading33 = QueryValueInt(Prt_Address, Prt_Community, Prt_Version, ResourceStrings.GetString(82330812))

            ' String.Equals between strings is an ordinal, case-sensitive comparison. _deviceName
            ' must match the resource value exactly for the 33 reading lines to be written.
            Dim IsTargetDevice As Boolean = _deviceName.Equals(ResourceStrings.GetString(82397102))
            If IsTargetDevice Then
                ' Each line pairs ReadingNN with its own label resource, in the order the readings
                ' were fetched, behind the same prefix as the counter lines above.
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82379870) + CStr(Reading01))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82380173) + CStr(Reading02))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82380147) + CStr(Reading03))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82349351) + CStr(Reading04))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82330775) + CStr(Reading05))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82330749) + CStr(Reading06))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82395569) + CStr(Reading07))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82330722) + CStr(Reading08))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82330696) + CStr(Reading09))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82392937) + CStr(Reading10))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82330673) + CStr(Reading11))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82330663) + CStr(Reading12))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82332721) + CStr(Reading13))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82330636) + CStr(Reading14))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82331127) + CStr(Reading15))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82317326) + CStr(Reading16))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82323066) + CStr(Reading17))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82323089) + CStr(Reading18))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82395528) + CStr(Reading19))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82331089) + CStr(Reading20))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82331064) + CStr(Reading21))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82377512) + CStr(Reading22))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82323127) + CStr(Reading23))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82323146) + CStr(Reading24))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82323044) + CStr(Reading25))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82322986) + CStr(Reading26))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82323020) + CStr(Reading27))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82330087) + CStr(Reading28))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82331042) + CStr(Reading29))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82331020) + CStr(Reading30))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82330058) + CStr(Reading31))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82330985) + CStr(Reading32))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82330963) + CStr(Reading33))
            End If

            ' All four supply blocks share this one Try, so a failure in any block skips that
            ' block and every block after it. Lines and saves from earlier blocks remain. Each
            ' block reads three consecutive slots: description, then maximum, then current level.
            Try
                Supply_Desc = PrtObj.Pdu.VbList(15).Value.ToString
                SNMP_Spl_Serial = CStr(_dh.Spl_Serial_Doc)
                tmpusname = ResourceStrings.GetString(82392178)
                tmpToNer = _dh.Toner
                Nivel = CInt(PrtObj.Pdu.VbList(17).Value.ToString)
                Max = CInt(PrtObj.Pdu.VbList(16).Value.ToString)
                ' The percentage uses floating division before rounding. Level 45 with maximum 60
                ' gives 45 / 60 * 100 = 75. CInt rounds halves to even, so level 1 of 8 gives
                ' 12.5, which becomes 12. A maximum of 0 gives an infinite or NaN quotient, so
                ' CInt throws OverflowException and the catch below stops the remaining supplies.
                TonerPct = CInt(CInt(PrtObj.Pdu.VbList(17).Value.ToString) / CInt(PrtObj.Pdu.VbList(16).Value.ToString) * 100)
                color_material = _dh.Color_Cyan
                ' A detail line joins these fields with the shared separator, in this order:
                ' device name, device serial, DatNow, printer name, TotalPrints, supply
                ' description, serial, a fixed resource value, toner, percentage and color.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82438990) + CStr(TotalPrints) + ResourceStrings.GetString(82438990) + Supply_Desc + ResourceStrings.GetString(82438990) + SNMP_Spl_Serial + ResourceStrings.GetString(82438990) + tmpusname + ResourceStrings.GetString(82438990) + tmpToNer + ResourceStrings.GetString(82438990) + CStr(TonerPct) + ResourceStrings.GetString(82438990) + color_material)
                ' SaveSupplyLevel receives the same values as the detail line, with DatColeta in
                ' place of DatNow, plus Prt_Serial and Prt_Model. The count argument in this call
                ' is TotalMono.
                SaveSupplyLevel(_deviceName, _deviceSerial, DatColeta, Prt_Serial, Prt_Model, Prt_Name, tmpToNer, color_material, Supply_Desc, TotalMono, SNMP_Spl_Serial, TonerPct)

                Supply_Desc = PrtObj.Pdu.VbList(18).Value.ToString
                SNMP_Spl_Serial = CStr(_dh.Spl_Serial_Doc)
                tmpusname = ResourceStrings.GetString(82392178)
                tmpToNer = _dh.Toner
                Nivel = CInt(PrtObj.Pdu.VbList(20).Value.ToString)
                Max = CInt(PrtObj.Pdu.VbList(19).Value.ToString)
                ' This block reads slots 18 to 20 in the same pattern: description, then maximum
                ' from 19, then level from 20. It uses the same rounding and zero behaviour as the
                ' first block.
                TonerPct = CInt(CInt(PrtObj.Pdu.VbList(20).Value.ToString) / CInt(PrtObj.Pdu.VbList(19).Value.ToString) * 100)
                color_material = _dh.Color_Magenta
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82438990) + CStr(TotalPrints) + ResourceStrings.GetString(82438990) + Supply_Desc + ResourceStrings.GetString(82438990) + SNMP_Spl_Serial + ResourceStrings.GetString(82438990) + tmpusname + ResourceStrings.GetString(82438990) + tmpToNer + ResourceStrings.GetString(82438990) + CStr(TonerPct) + ResourceStrings.GetString(82438990) + color_material)
                SaveSupplyLevel(_deviceName, _deviceSerial, DatColeta, Prt_Serial, Prt_Model, Prt_Name, tmpToNer, color_material, Supply_Desc, TotalMono, SNMP_Spl_Serial, TonerPct)

                Supply_Desc = PrtObj.Pdu.VbList(21).Value.ToString
                SNMP_Spl_Serial = CStr(_dh.Spl_Serial_Doc)
                tmpusname = ResourceStrings.GetString(82392178)
                tmpToNer = _dh.Toner
                Nivel = CInt(PrtObj.Pdu.VbList(23).Value.ToString)
                Max = CInt(PrtObj.Pdu.VbList(22).Value.ToString)
                ' This block takes its description from slot 21, its maximum from 22 and its level
                ' from 23, with the same arithmetic as above.
                TonerPct = CInt(CInt(PrtObj.Pdu.VbList(23).Value.ToString) / CInt(PrtObj.Pdu.VbList(22).Value.ToString) * 100)
                color_material = _dh.Color_Yellow
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82438990) + CStr(TotalPrints) + ResourceStrings.GetString(82438990) + Supply_Desc + ResourceStrings.GetString(82438990) + SNMP_Spl_Serial + ResourceStrings.GetString(82438990) + tmpusname + ResourceStrings.GetString(82438990) + tmpToNer + ResourceStrings.GetString(82438990) + CStr(TonerPct) + ResourceStrings.GetString(82438990) + color_material)
                SaveSupplyLevel(_deviceName, _deviceSerial, DatColeta, Prt_Serial, Prt_Model, Prt_Name, tmpToNer, color_material, Supply_Desc, TotalMono, SNMP_Spl_Serial, TonerPct)

                Supply_Desc = PrtObj.Pdu.VbList(24).Value.ToString
                SNMP_Spl_Serial = CStr(_dh.Spl_Serial_Doc)
                tmpusname = ResourceStrings.GetString(82392178)
                tmpToNer = _dh.Toner
                Nivel = CInt(PrtObj.Pdu.VbList(26).Value.ToString)
                Max = CInt(PrtObj.Pdu.VbList(25).Value.ToString)
                TonerPct = CInt(CInt(PrtObj.Pdu.VbList(26).Value.ToString) / CInt(PrtObj.Pdu.VbList(25).Value.ToString) * 100)
                color_material = _dh.Color_Black
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + DatNow + ResourceStrings.GetString(82438990) + Prt_Name + ResourceStrings.GetString(82438990) + CStr(TotalPrints) + ResourceStrings.GetString(82438990) + Supply_Desc + ResourceStrings.GetString(82438990) + SNMP_Spl_Serial + ResourceStrings.GetString(82438990) + tmpusname + ResourceStrings.GetString(82438990) + tmpToNer + ResourceStrings.GetString(82438990) + CStr(TonerPct) + ResourceStrings.GetString(82438990) + color_material)
                ' This last block reads slots 24 to 26. Its SaveSupplyLevel call passes
                ' TotalPrints where the three earlier calls pass TotalMono.
                SaveSupplyLevel(_deviceName, _deviceSerial, DatColeta, Prt_Serial, Prt_Model, Prt_Name, tmpToNer, color_material, Supply_Desc, TotalPrints, SNMP_Spl_Serial, TonerPct)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' This block logs a fixed stage text instead of the address, then the exception
                ' message, inside the usual marker lines.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82332013))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alertas and Eventos are filled by two different GetDeviceAlerts calls: the class's
            ' own, and the one on _deviceEvents, which also receives the printer name, device
            ' identity and TotalPrints. Neither call is inside an inner Try.
            Alertas = GetDeviceAlerts(Prt_Address, Prt_Community, Prt_Version)
            Eventos = _deviceEvents.GetDeviceAlerts(Prt_Address, Prt_Community, Prt_Version, Prt_Name, _deviceName, _deviceSerial, TotalPrints)

            Try
                ' SaveInventoryReport runs only if WriteXMLData returns normally, since both share this
                ' Try.
                WriteXMLData(Prt_Address, Prt_Community, Prt_Version, Prt_Model, Prt_Serial, Prt_Name, DatNow)
                ' Arguments are matched by position. After Prt_Name come Prt_Info5, Prt_Info2, the
                ' status description, the two converted hex values, the address and then
                ' Prt_Info1. The slot values are therefore not in read order here, and reordering
                ' them changes what is saved.
                SaveInventoryReport(_deviceName, _deviceSerial, DatNow, Prt_Model, Prt_Serial, Prt_Name, Prt_Info5, Prt_Info2, Prt_Status_Desc, Prt_Hex6, Prt_Hex7, Prt_Address, Prt_Info1, Prt_Extra1, Prt_Extra2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch snmpEx As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82332268))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + Prt_Address)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

End Class
