' Polls one printer over SNMP with a single Get request for 26 values and reads the reply back by
' position through late-bound property calls. It also parses two counters from Web_Request
' responses and adds them together. Positions 0 to 7 feed the status text, serialNumber,
' decodedValue, WriteXMLData and SaveInventoryReport. Six groups of three values become percentage
' levels that go to SaveSupplyLevel and _detailLines, and the counters go to _reportLines. The web
' read, supply and output stages each have their own Try: a failure writes a framed block to
' _errorLog, calls GravaLogError, and the later stages still run. For the rest of the method only
' SnmpException is caught.
Imports System.Net
Imports System.Text
Imports TorneRo.Resources.Classes
Imports TorneRo.Resources.Classes.SnmpProperties
Imports TorneRo.Resources.Library

Imports SnmpSharpNet


Imports System.Management
Imports System.ServiceProcess


Partial Public Class GetData


#Region "SNMP V2 e V3 Get 20130429"


    ' Modificada em 21 de dezembro de 2011 - Adicionada opção para gravar nos bancos e retorna método que coleta alertas - TD 2419 (pesquisar string TD-2419)
    Private Sub PollDevice4(ByVal deviceIp As String, ByVal community As String, ByVal snmpVersion As String, ByVal saveToDatabase As Boolean)

        ' The outer Try catches only SnmpException, such as one raised by target.Request. Any
        ' other exception thrown outside the three inner Try blocks propagates to the caller, for
        ' example from the late-bound reads of positions 0 to 7 or from the two alert calls.
        Try

            ' return1 ends up holding whatever target.Request returns. Every later value is read
            ' from it through CallByName, so its members are resolved at run time rather than
            ' checked by the compiler.
            Dim return1 As Object

            Dim requestPdu As Pdu

            ' The community string from the caller goes into AgentParameters, which carries it
            ' with the request built below.
            Dim communityString As New OctetString(community) ' mudado de public para comunidade  - FB 7246

            Dim agentParams As New AgentParameters(communityString)

            ' oid2 and oid3 are not requested from the device; they are only passed through to
            ' SaveInventoryReport.
            Dim oid2 As String = ResourceStrings.GetString(82443000)

            Dim oid3 As String = ResourceStrings.GetString(82439333)

            ' dateAtual and dateAlerta come from two separate DateTime.Now calls in two formats.
            ' dateAtual goes into the report, detail, XML and inventory output, and dateAlerta
            ' only into SaveSupplyLevel.
            Dim dateAtual As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            Dim dateAlerta As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            Dim versionText As String

            Dim statusText As String

            Dim supplyName As String

            Dim supplyInfo1 As String

            Dim supplyInfo2 As String

            Dim supplyType As String

            Dim supplyColor As String

            Dim supplyLevel As Integer

            ' totalCounter is firstCounter plus secondCounter. It is passed to SaveSupplyLevel,
            ' written into each detail line and given to _deviceEvents.GetDeviceAlerts.
            Dim totalCounter As Integer

            Dim firstCounter As Integer

            Dim secondCounter As Integer

            ' listaIp and ip are reused as scratch space while parsing both Web_Request responses
            ' into counters.
            Dim listaIp As String()

            Dim ip As String

            ' Both class-level line lists are emptied first, so after this call they hold only
            ' this device's lines. After a failure they hold only what was added before the
            ' failing step.
            _reportLines.Clear()

            _detailLines.Clear()

            ' Upper-casing and trimming lets input that differs from an upper-case resource value
            ' only in case or surrounding spaces still match a case below.
            versionText = snmpVersion.ToUpper.Trim

            ' Each case sets agentParams.Version, which governs the request. A version string
            ' matching no case assigns no version here.
            Select Case versionText

                Case ResourceStrings.GetString(82414588)

                    agentParams.Version = Global.SnmpSharpNet.SnmpVersion.Ver1

                    return1 = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)

                    agentParams.Version = Global.SnmpSharpNet.SnmpVersion.Ver2

                    return1 = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = Global.SnmpSharpNet.SnmpVersion.Ver3
                    return1 = New SnmpV3Packet

            End Select

            Dim ipAddr As New SnmpSharpNet.IpAddress(deviceIp)

            ' The device is addressed on UDP port 161 with a 2000 ms timeout and a retry count of
            ' 1.
            Dim target As New UdpTarget(ipAddr, 161, 2000, 1)

            ' One Get PDU carries all 26 OIDs, so the reply's values sit at positions 0 to 25 in
            ' the order added below. Every index used later depends on this order: inserting or
            ' removing an OID shifts the meaning of all following positions.
            requestPdu = New Pdu(PduType.Get)

            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82390088))
            requestPdu.VbList.Add(ResourceStrings.GetString(82370789))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436187))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436163))
            ' From position 8 on, the OIDs come in six groups of three: 8 to 10, 11 to 13, 14 to
            ' 16, 17 to 19, 20 to 22 and 23 to 25. Each group is read as supply name, then the
            ' divisor, then the dividend of the level percentage.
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

            ' The Finally closes the UDP target whether or not Request throws, so it is released
            ' before any SnmpException reaches the outer catch.
            Try
                return1 = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            ' Each value is read by a three-step late-bound chain on return1. The member names
            ' come from ResourceStrings, and the position is passed as the argument of the middle
            ' step; here it is 0. oidValue0 is given to SaveSupplyLevel for every supply and also
            ' to WriteXMLData and SaveInventoryReport.
            Dim oidValue0 As String = CallByName(CallByName(CallByName(return1, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' defaultText is the same resource string that SaveSupplyLevel receives directly in
            ' each supply block.
            Dim defaultText As String = ResourceStrings.GetString(82433432)

            ' Positions 1 and 2 go only to SaveInventoryReport.
            Dim oidValue1 As String = CallByName(CallByName(CallByName(return1, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Dim oidValue2 As String = CallByName(CallByName(CallByName(return1, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' statusText starts empty so the If chain below can only replace it with one of the
            ' five mapped texts.
            statusText = String.Empty

            ' Position 3 is compared as text, so it must equal one of the five resource values
            ' exactly, including case and spacing.
            Dim statusCode As String = CallByName(CallByName(CallByName(return1, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' A status code matching none of these five leaves statusText empty, and that empty
            ' text is what SaveInventoryReport receives.
            If statusCode = ResourceStrings.GetString(82437027) Then

                statusText = ResourceStrings.GetString(82436987)

            ElseIf statusCode = ResourceStrings.GetString(82437019) Then

                statusText = ResourceStrings.GetString(82436983)

            ElseIf statusCode = ResourceStrings.GetString(82437011) Then

                statusText = ResourceStrings.GetString(82436965)

            ElseIf statusCode = ResourceStrings.GetString(82437003) Then

                statusText = ResourceStrings.GetString(82436958)

            ElseIf statusCode = ResourceStrings.GetString(82436995) Then

                statusText = ResourceStrings.GetString(82436943)

            End If

            ' Número de série, por algum motivo aparecendo com espaço vazio
            Dim serialNumber As String = CallByName(CallByName(CallByName(return1, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim

            ' The listed substrings are removed before HexToString, and the result is passed only
            ' to SaveInventoryReport.
            Dim decodedValue As String = HexToString(CallByName(CallByName(CallByName(return1, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82396542),
            String.Empty).Replace(ResourceStrings.GetString(82368270),
            String.Empty).Replace(ResourceStrings.GetString(82372857),
            String.Empty).Replace(ResourceStrings.GetString(82396521),
            String.Empty).Replace(ResourceStrings.GetString(82412121),
            String.Empty))

            ' Position 7 is read before position 6, and SaveInventoryReport also receives them in
            ' that order, oidValue7 before oidValue6.
            Dim oidValue7 As String = CallByName(CallByName(CallByName(return1, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Dim oidValue6 As String = CallByName(CallByName(CallByName(return1, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' The counters are reset to 0 before the web reads. If those reads fail, 0 is what
            ' SaveSupplyLevel, the detail lines and the event query receive. If only the second
            ' read fails, firstCounter keeps its value but totalCounter stays 0.
            totalCounter = 0

            secondCounter = 0

            firstCounter = 0

            ' Both counters come from Web_Request calls to the same URL built around deviceIp,
            ' differing only in the second argument. Each response is split on carriage returns by
            ' a late-bound method whose name is a resource string, and the result is cast to
            ' String().
            Try ' Modificado em fevereiro de 2012 para executar novo método de avaliação de páginas conforme solicitado pela TD 6309 

                listaIp = CType(CallByName(Web_Request(ResourceStrings.GetString(82389888) & deviceIp & ResourceStrings.GetString(82375531), ResourceStrings.GetString(82375485)), ResourceStrings.GetString(82356832), CallType.Method, ControlChars.Cr), String())

                ' Element 1 is taken and the separator string used between report fields is
                ' removed from it. The text before the first period is then converted. For
                ' example, if element 1 becomes 4521.0, Split gives 4521 and 0, and firstCounter
                ' is 4521. A response with fewer than two elements, or non-numeric text, throws
                ' into the catch below.
                ip = listaIp(1).Replace(ResourceStrings.GetString(82438990), String.Empty)

                listaIp = ip.Split(".")

                firstCounter = CInt(listaIp(0))

                ' The same parsing is repeated for secondCounter, changing only the second
                ' Web_Request argument.
                listaIp = CType(CallByName(Web_Request(ResourceStrings.GetString(82389888) & deviceIp & ResourceStrings.GetString(82375531), ResourceStrings.GetString(82375889)), ResourceStrings.GetString(82356832), CallType.Method, ControlChars.Cr), String())

                ip = listaIp(1).Replace(ResourceStrings.GetString(82438990), String.Empty)

                listaIp = ip.Split(".")

                secondCounter = CInt(listaIp(0))

                ' For example, firstCounter 4521 and secondCounter 1200 give totalCounter 5721. A
                ' sum beyond the Integer range throws OverflowException into the catch.
                totalCounter = secondCounter + firstCounter

                ' The three report lines are added only when both reads succeed. Each carries
                ' _deviceName, _deviceSerial, dateAtual and serialNumber, then a label string and
                ' one counter: total first, then first, then second.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateAtual & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82436922) & totalCounter)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateAtual & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443894) & firstCounter)

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateAtual & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82443870) & secondCounter)

            Catch ex As Exception

                ' Each error block is framed by the same delimiter line at its start and end. It
                ' logs the stage text, deviceIp and the exception message, each with a fresh
                ' timestamp, then calls GravaLogError; execution then continues with the supply
                ' reads.
                _errorLog.Add(ResourceStrings.GetString(82438662))

                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82313324))

                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceIp)

                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)

                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

            ' All six supplies share one Try, so an exception in any block skips the remaining
            ' ones. Supplies already passed to SaveSupplyLevel and _detailLines stay there.
            Try

                ' The separator string is removed from the name so it cannot split the detail line
                ' into extra fields. The level computed below is position 10 divided by position
                ' 9, times 100; for example, 3000 and 12000 give 25. The / operator yields a
                ' Double and CInt rounds to the nearest integer, so 1 and 3 give 33. A zero at
                ' position 9 makes the quotient infinite or NaN, and CInt then throws.
                supplyName = CallByName(CallByName(CallByName(return1, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)

                ' supplyInfo1 and supplyInfo2 stay empty but still occupy their fields in the
                ' detail line, and supplyInfo1 is also passed to SaveSupplyLevel.
                supplyInfo1 = String.Empty

                supplyInfo2 = String.Empty

                ' Type and color are fixed for each block rather than read from the device. The
                ' first four groups are Toner in black, cyan, magenta and yellow; the last two are
                ' Image_Transfer_Kit and Fuser, both with Color_Na.
                supplyType = _dh.Toner

                supplyColor = _dh.Color_Black

                ' TD1745

                supplyLevel = CInt(CInt(CallByName(CallByName(CallByName(return1, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(return1, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)

                ' All six supplies are saved with dateAlerta rather than dateAtual, and with the
                ' same oidValue0, defaultText value and serialNumber.
                SaveSupplyLevel(_deviceName, _deviceSerial, dateAlerta, oidValue0, ResourceStrings.GetString(82433432), serialNumber, supplyType, supplyColor, supplyName, totalCounter, supplyInfo1, supplyLevel)

                ' The detail fields run in this order: device name, device serial, date,
                ' serialNumber, totalCounter, supply name, info1, info2, type, level, color. All
                ' are joined with the separator string, so anything that reads these lines depends
                ' on this order.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateAtual & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & totalCounter & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyInfo1 & ResourceStrings.GetString(82438990) & supplyInfo2 & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)

                ' Positions 11 to 13 hold the name, divisor and dividend for the cyan toner, using
                ' the same level formula as the black block.
                supplyName = CallByName(CallByName(CallByName(return1, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)

                supplyInfo1 = String.Empty

                supplyInfo2 = String.Empty

                supplyType = _dh.Toner

                supplyColor = _dh.Color_Cyan

                ' TD1745

                supplyLevel = CInt(CInt(CallByName(CallByName(CallByName(return1, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(return1, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)

                SaveSupplyLevel(_deviceName, _deviceSerial, dateAlerta, oidValue0, ResourceStrings.GetString(82433432), serialNumber, supplyType, supplyColor, supplyName, totalCounter, supplyInfo1, supplyLevel)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateAtual & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & totalCounter & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyInfo1 & ResourceStrings.GetString(82438990) & supplyInfo2 & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)

                ' Positions 14 to 16 are handled the same way for the magenta toner.
                supplyName = CallByName(CallByName(CallByName(return1, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)

                supplyInfo1 = String.Empty

                supplyInfo2 = String.Empty

                supplyType = _dh.Toner

                supplyColor = _dh.Color_Magenta

                ' TD1745

                supplyLevel = CInt(CInt(CallByName(CallByName(CallByName(return1, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(return1, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)

                SaveSupplyLevel(_deviceName, _deviceSerial, dateAlerta, oidValue0, ResourceStrings.GetString(82433432), serialNumber, supplyType, supplyColor, supplyName, totalCounter, supplyInfo1, supplyLevel)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateAtual & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & totalCounter & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyInfo1 & ResourceStrings.GetString(82438990) & supplyInfo2 & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)

                ' Positions 17 to 19 are handled the same way for the yellow toner.
                supplyName = CallByName(CallByName(CallByName(return1, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)

                supplyInfo1 = String.Empty

                supplyInfo2 = String.Empty

                supplyType = _dh.Toner

                supplyColor = _dh.Color_Yellow

                ' TD1745

                supplyLevel = CInt(CInt(CallByName(CallByName(CallByName(return1, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(return1, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)

                SaveSupplyLevel(_deviceName, _deviceSerial, dateAlerta, oidValue0, ResourceStrings.GetString(82433432), serialNumber, supplyType, supplyColor, supplyName, totalCounter, supplyInfo1, supplyLevel)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateAtual & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & totalCounter & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyInfo1 & ResourceStrings.GetString(82438990) & supplyInfo2 & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)

                ' Positions 20 to 22 are handled the same way, with type Image_Transfer_Kit and no
                ' color.
                supplyName = CallByName(CallByName(CallByName(return1, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 20), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)

                supplyInfo1 = String.Empty

                supplyInfo2 = String.Empty

                supplyType = _dh.Image_Transfer_Kit

                supplyColor = _dh.Color_Na

                ' TD1745

                supplyLevel = CInt(CInt(CallByName(CallByName(CallByName(return1, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 22), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(return1, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 21), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)

                SaveSupplyLevel(_deviceName, _deviceSerial, dateAlerta, oidValue0, ResourceStrings.GetString(82433432), serialNumber, supplyType, supplyColor, supplyName, totalCounter, supplyInfo1, supplyLevel)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateAtual & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & totalCounter & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyInfo1 & ResourceStrings.GetString(82438990) & supplyInfo2 & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)

                ' Positions 23 to 25 form the last OID group, with type Fuser and no color.
                supplyName = CallByName(CallByName(CallByName(return1, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 23), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)

                supplyInfo1 = String.Empty

                supplyInfo2 = String.Empty

                supplyType = _dh.Fuser

                supplyColor = _dh.Color_Na

                ' TD1745

                supplyLevel = CInt(CInt(CallByName(CallByName(CallByName(return1, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 25), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(return1, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 24), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)

                SaveSupplyLevel(_deviceName, _deviceSerial, dateAlerta, oidValue0, ResourceStrings.GetString(82433432), serialNumber, supplyType, supplyColor, supplyName, totalCounter, supplyInfo1, supplyLevel)

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateAtual & ResourceStrings.GetString(82438990) & serialNumber & ResourceStrings.GetString(82438990) & totalCounter & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & supplyInfo1 & ResourceStrings.GetString(82438990) & supplyInfo2 & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)

            Catch ex As Exception

                ' This is the same framed error block as in the web read, with the supply-stage
                ' message; the alert and output steps still follow.
                _errorLog.Add(ResourceStrings.GetString(82438662))

                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82313244))

                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceIp)

                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)

                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

            ' TD 2419 - Buscando alertas atualmente gravadas para envio ao banco de dados

            Alertas = GetDeviceAlerts(deviceIp, community, snmpVersion)

            ' _deviceEvents.GetDeviceAlerts receives the serialNumber and totalCounter gathered
            ' above, so it must stay after the web and supply stages. Both alert calls, which
            ' assign Alertas and Eventos, sit outside any inner Try. A non-SNMP exception from
            ' either leaves the method before WriteXMLData and SaveInventoryReport run.
            Eventos = _deviceEvents.GetDeviceAlerts(deviceIp, community, snmpVersion, serialNumber, _deviceName, _deviceSerial, totalCounter)

            ' FIM - TD 2419 - Buscando alertas atualmente gravadas para envio ao banco de dados

            Try    'Dados para o arquivo XML - FB 22400 - inicio
                ' WriteXMLData and SaveInventoryReport share one Try, so if WriteXMLData throws,
                ' SaveInventoryReport is not called for this poll.
                WriteXMLData(deviceIp, community, snmpVersion, defaultText, oidValue0, serialNumber, dateAtual)
                ' SaveInventoryReport receives values from all of positions 0 to 7, directly or
                ' through statusText, serialNumber and decodedValue, plus deviceIp and the
                ' pass-through oid2 and oid3.
                SaveInventoryReport(_deviceName, _deviceSerial, dateAtual, defaultText, oidValue0, serialNumber, decodedValue, oidValue2, statusText, oidValue7, oidValue6, deviceIp, oidValue1, oid2, oid3)
                'Dados para arquivo XML - FB - 22400 - Final
            Catch ex As Exception

                ' The output-stage error block logs the stage text and exception message, but
                ' unlike the other blocks it does not log deviceIp.
                _errorLog.Add(ResourceStrings.GetString(82438662))

                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))

                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)

                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

        Catch ex As SnmpException

            ' This block is reached by an SnmpException not caught by an inner Try, such as one
            ' from target.Request. Nothing after the failing point runs, so when the request
            ' itself fails, no report, detail, alert or output step happens.
            _errorLog.Add(ResourceStrings.GetString(82438662))

            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82313679))

            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & deviceIp)

            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)

            _errorLog.Add(ResourceStrings.GetString(82438662))

            ' As in every error block here, GravaLogError is called only after all of the block's
            ' lines are added to _errorLog.
            GravaLogError()

        End Try

    End Sub


#End Region

End Class
