' Polls one printer over SNMP with a single Get request for nineteen values, then turns the
' response into summary report lines, per-supply detail lines and saved records. It builds agent
' parameters from the community and version, sends the request and closes the UDP target. The
' response values are read by position, and eight further counter queries are summed. Four
' supplies are then recorded, alerts and events are collected, and the XML data and inventory
' report are written. The class-level lists _reportLines and _detailLines are cleared and refilled
' on each call, and failures go to _errorLog as framed entries that GravaLogError then writes.
Option Strict Off
Option Explicit On
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Only SnmpSharpNet.SnmpException is caught at this level, so failures such as a non-numeric
    ''' counter passed to CInt outside the inner handlers leave the method to the caller. Work
    ''' already done stays done, for example report lines already added.
    ''' </summary>
    Private Sub PollDevice17(ByVal ipAddress As String, ByVal community As String, ByVal version As String, ByVal flag As Boolean)

        Try

            ' Declared as Object because it first holds a version-specific packet and is then
            ' replaced by the Request result; every value is read from it through late-bound
            ' CallByName chains.
            Dim packet As Object
            Dim pdu As Pdu
            Dim deviceType As String
            Dim counterSum As Integer
            Dim supplyData As String
            Dim supplyLevel As Integer

            Dim timeStamp As String
            Dim totalPages As Integer
            Dim docSerial As String
            Dim supplyDescription As String
            Dim supplyColor As String
            Dim serialNumber As String
            Dim sourceName As String
            Dim statusText As String
            Dim statusCode As String

            Dim agentParams As SnmpSharpNet.AgentParameters
            Dim dateText As String
            Dim colorPages As Integer
            Dim supplyType As String

            ' The community string is wrapped in an OctetString because AgentParameters takes the
            ' library type; the SNMP version is set on these parameters in the Select below.
            Dim communityString As New SnmpSharpNet.OctetString(community)
            agentParams = New SnmpSharpNet.AgentParameters(communityString)

            ' These fixed values are passed to SaveInventoryReport unchanged.
            Dim fixedValue1 As String = ResourceStrings.GetString(82443000)
            Dim fixedValue2 As String = ResourceStrings.GetString(82437233)

            ' timeStamp appears in every report and detail line and goes to WriteXMLData and
            ' SaveInventoryReport, while dateText, in its own format, is used only by
            ' SaveSupplyLevel.
            timeStamp = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))

            dateText = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both lists are shared with the rest of the class and are emptied first, so after a
            ' full run they hold only this device's lines.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The version text is upper-cased and trimmed before matching, so case and surrounding
            ' spaces do not matter. The packet created in each branch is overwritten by
            ' target.Request, so only the Version setting carries forward. With no match, the
            ' packet stays Nothing until the request.
            Select Case version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3
                    packet = New SnmpV3Packet

            End Select

            Dim ipAddr As New SnmpSharpNet.IpAddress(ipAddress)
            ' SnmpSharpNet's UdpTarget arguments here are agent port 161, a 2000 ms timeout and
            ' one retry.
            Dim target As New UdpTarget(ipAddr, 161, 2000, 1)

            ' The order of the Add calls below fixes the positions later read from the response;
            ' the code reads indexes 0 through 18, one per entry added, so inserting or moving an
            ' entry shifts every later index.
            pdu = New Pdu(SnmpSharpNet.PduType.Get)

            'NUMERO DE SERIE
            pdu.VbList.Add(ResourceStrings.GetString(82386066))
            'TOTAL DE PAGINAS
            pdu.VbList.Add(ResourceStrings.GetString(82439233))

            'DATA E HORA ATUAL DA IMPRESSORA
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            'STATUS DO EQUIPAMENTO
            pdu.VbList.Add(ResourceStrings.GetString(82436139))

            'HPRINTERS:LASER
            pdu.VbList.Add(ResourceStrings.GetString(82331539))

            'PRINTERDATA
            pdu.VbList.Add(ResourceStrings.GetString(82331496))

            'MARCA
            pdu.VbList.Add(ResourceStrings.GetString(82397990))
            'MODELO
            pdu.VbList.Add(ResourceStrings.GetString(82398015))

            'LIFE COUNT BUSCA O NUMERO DE PAGINAS DO EQUIPAMENTO
            pdu.VbList.Add(ResourceStrings.GetString(82439498))

            'MONOCROMATICO
            pdu.VbList.Add(ResourceStrings.GetString(82331421))
            pdu.VbList.Add(ResourceStrings.GetString(82335991))

            'COR PRETO/DADOS
            pdu.VbList.Add(ResourceStrings.GetString(82442369))
            pdu.VbList.Add(ResourceStrings.GetString(82442309))
            pdu.VbList.Add(ResourceStrings.GetString(82442279))
            pdu.VbList.Add(ResourceStrings.GetString(82442715))
            pdu.VbList.Add(ResourceStrings.GetString(82437954))
            pdu.VbList.Add(ResourceStrings.GetString(82437894))
            pdu.VbList.Add(ResourceStrings.GetString(82442932))
            pdu.VbList.Add(ResourceStrings.GetString(82442856))

            Try
                ' target.Close is in a Finally so the socket is released even when the request
                ' times out or throws, before the outer handler logs an SnmpException.
                packet = target.Request(pdu, agentParams)
            Finally
                target.Close()
            End Try

            ' Each CallByName chain reads one value from the response by position: index 0 here, 1
            ' for the page total text, 2 for the device date, and so on up to 18.
            serialNumber = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString

            sourceName = ResourceStrings.GetString(82433320)

            Dim pageTotalText As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim deviceDateText As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' statusText starts empty so that a status code matching none of the five cases below
            ' passes an empty string to SaveInventoryReport.
            statusText = String.Empty
            statusCode = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' Maps the raw status code string to display text. Comparison is exact string equality
            ' on the ToString form of the value, with no trimming.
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

            deviceType = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim printerData As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' The raw value has one substring removed before HexToString converts it. Model below
            ' is handled the same way, and both go to SaveInventoryReport.
            Dim brand As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim model As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' The three counters go through CInt, so a non-numeric or out-of-range value throws
            ' here. Because that is not an SnmpException, it escapes this method.
            totalPages = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim monoPages As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            colorPages = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' Each summary line is device name, device serial, timestamp and device type joined by
            ' the same separator, followed by a label string and a count. The three lines carry
            ' total, mono and colour pages.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceType & ResourceStrings.GetString(82436922) & totalPages.ToString)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceType & ResourceStrings.GetString(82443894) & monoPages.ToString)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceType & ResourceStrings.GetString(82443870) & colorPages.ToString)

            ' Errors in this block are silently ignored. Both extra lines are added only if all
            ' eight QueryValueText results convert with CInt, and a sum overflowing Integer also
            ' drops them.
            Try

                counterSum = CInt(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82336409)))
                counterSum = counterSum + CInt(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82336368)))
                counterSum = counterSum + CInt(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82336331)))
                counterSum = counterSum + CInt(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82336290)))
                counterSum = counterSum + CInt(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82336765)))
                counterSum = counterSum + CInt(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82336724)))
                counterSum = counterSum + CInt(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82336687)))
                counterSum = counterSum + CInt(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82336646)))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceType & ResourceStrings.GetString(82390617) & counterSum.ToString)

                ' Difference between the device total and the summed counters; for example, a
                ' total of 1000 with counters summing to 300 gives 700. The result is negative if
                ' the counters exceed the total.
                Dim remainingPages As Integer = totalPages - counterSum

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceType & ResourceStrings.GetString(82390642) & remainingPages.ToString)

            Catch : End Try

            Try

                ' Fields are reset before each supply so a detail line never carries values left
                ' over from another call. supplyType and docSerial come from _dh and are the same
                ' for all four supplies.
                supplyData = String.Empty
                docSerial = CStr(_dh.Spl_Serial_Doc)
                supplyDescription = String.Empty
                supplyType = _dh.Ink_Cartridge
                supplyLevel = 0
                supplyColor = String.Empty

                ' The separator used to join the detail line is removed from the supply text, so
                ' each line keeps a fixed number of fields. The next index gives that supply's
                ' level.
                supplyData = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                supplyLevel = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Black
                supplyDescription = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceType & ResourceStrings.GetString(82438990) & totalPages.ToString & ResourceStrings.GetString(82438990) & supplyData & ResourceStrings.GetString(82438990) & docSerial & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel.ToString & ResourceStrings.GetString(82438990) & supplyColor)
                ' The black supply is saved with totalPages, while the cyan, magenta and yellow
                ' calls below pass colorPages. The detail lines use totalPages for all four.
                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, serialNumber, sourceName, deviceType, _dh.Ink_Cartridge, _dh.Color_Black, supplyData, totalPages, docSerial, supplyLevel)

                supplyData = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                supplyLevel = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Cyan
                supplyDescription = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceType & ResourceStrings.GetString(82438990) & totalPages.ToString & ResourceStrings.GetString(82438990) & supplyData & ResourceStrings.GetString(82438990) & docSerial & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel.ToString & ResourceStrings.GetString(82438990) & supplyColor)
                ' Indexes 13 and 14 hold cyan. An exception at any supply skips the remaining
                ' ones, but lines and saves already done for earlier supplies remain.
                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, serialNumber, sourceName, deviceType, _dh.Ink_Cartridge, _dh.Color_Cyan, supplyData, colorPages, docSerial, supplyLevel)

                supplyData = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                supplyLevel = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Magenta
                supplyDescription = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceType & ResourceStrings.GetString(82438990) & totalPages.ToString & ResourceStrings.GetString(82438990) & supplyData & ResourceStrings.GetString(82438990) & docSerial & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel.ToString & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, serialNumber, sourceName, deviceType, _dh.Ink_Cartridge, _dh.Color_Magenta, supplyData, colorPages, docSerial, supplyLevel)

                supplyData = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                supplyLevel = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                supplyColor = _dh.Color_Yellow
                supplyDescription = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceType & ResourceStrings.GetString(82438990) & totalPages.ToString & ResourceStrings.GetString(82438990) & supplyData & ResourceStrings.GetString(82438990) & docSerial & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel.ToString & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateText, serialNumber, sourceName, deviceType, _dh.Ink_Cartridge, _dh.Color_Yellow, supplyData, colorPages, docSerial, supplyLevel)

            Catch ex As Exception
                ' Error entries are framed by the same marker line before and after, and each
                ' inner line is prefixed with the current time. GravaLogError is called right
                ' after each such block.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Runs even when the supply block failed. deviceType and totalPages must already be
            ' set, which holds because a failure reading them would have left the method earlier.
            Alertas = GetDeviceAlerts(ipAddress, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, version, deviceType, _deviceName, _deviceSerial, totalPages)

            ' The XML data and the device report are saved in one handler, so a failure in
            ' WriteXMLData also skips SaveInventoryReport.
            Try

                WriteXMLData(ipAddress, community, version, sourceName, serialNumber, deviceType, timeStamp)
                ' deviceDateText and pageTotalText are passed as raw strings, unlike the
                ' CInt-converted totals used elsewhere, and statusText may be empty.
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, sourceName, serialNumber, deviceType, printerData, deviceDateText, statusText, brand, model, ipAddress, pageTotalText, fixedValue1, fixedValue2)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException

            ' Reached mainly when the SNMP request fails, for example on a timeout. Everything
            ' after the failing call is skipped, and the cleared lists may stay empty or partly
            ' filled.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

End Class
