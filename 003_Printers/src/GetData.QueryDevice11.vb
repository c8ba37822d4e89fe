' Polls one device over SNMP with a single GET, turns the reply into report and supply lines, and
' passes the results on to the alert, XML and inventory writers. QueryDevice11 picks the packet
' version from the Version text, sends 25 OIDs and reads the answers by their position in the
' reply. Lines built here go into the shared _reportLines and _detailLines lists, which are
' cleared at the start of each call. Toner records go to SaveSupplyLevel, and inventory data goes
' to WriteXMLData and then SaveInventoryReport. Each stage has its own Try block, so a bad value
' in one stage is logged through _errorLog and GravaLogError, and the later stages still run.
Partial Public Class GetData

#Region "SNMP V2"


    ''' <summary>
    ''' Runs one poll cycle for the device at ip. Stages run in a fixed order: clear the lists,
    ''' request, counters, toner, alerts and events, then XML and inventory. Every later stage reads
    ''' the variables filled from reply items 0 to 8, so those reads must come before the inner Try
    ''' blocks. The useGlobalV3 argument is not read in this method.
    ''' </summary>
    Private Sub QueryDevice11(ByVal ip As String, ByVal community As String, ByVal Version As String, _
                            ByVal useGlobalV3 As Boolean)

        ' Only SnmpSharpNet.SnmpException is caught at this level. Any other exception thrown
        ' outside the three inner Try blocks, such as an Integer conversion failure on item 8 or
        ' an error from the alert calls, goes up to the caller.
        Try

            ' Declared As Object, so later member access such as result.VbList is bound at run
            ' time. It starts as the packet created for the chosen version and is then replaced by
            ' the reply that Request returns.
            Dim result As Object

            Dim oree As String
            Dim numprint As String
            Dim numprint1 As Integer
            Dim constrings As String
            Dim local As String
            Dim System_Name2 As String
            Dim erroid As Integer

            ' The community string is wrapped as an OctetString and becomes the credential carried
            ' by AgentParameters for every version branch below.
            Dim myOctet As New SnmpSharpNet.OctetString(community)
            Dim myParam As New SnmpSharpNet.AgentParameters(myOctet)

            ' These two values come from resources, not from the device. They are passed unchanged
            ' to SaveInventoryReport at the end.
            Dim System_Description As String = ResourceStrings.GetString(82443000)
            Dim System_Name As String = ResourceStrings.GetString(82437233)

            ' Two timestamps are taken once, so every line from this poll shares them. dataAtual2
            ' goes into report lines, detail lines, XML and inventory. dataAtual3 goes only to
            ' SaveSupplyLevel.
            Dim dataAtual2 = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            Dim dataAtual3 = Format(DateTime.Now, ResourceStrings.GetString(82413824))


            ' Both lists are instance state, so clearing them here stops lines from a previous
            ' device from mixing with this poll's output.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Upper-casing and trimming means the case and the surrounding spaces in Version do
            ' not change which branch matches.
            Dim str As String = Version.ToUpper.Trim

            ' If the text matches none of the three cases, myParam.Version is not set here and no
            ' packet is created, but the request is still sent with the parameters as they stand.
            Select Case str

                Case ResourceStrings.GetString(82414588)

                    myParam.Version = SnmpSharpNet.SnmpVersion.Ver1

                    result = New SnmpSharpNet.SnmpV1Packet()

                Case ResourceStrings.GetString(82414568)

                    myParam.Version = SnmpSharpNet.SnmpVersion.Ver2

                    result = New SnmpSharpNet.SnmpV2Packet()

                Case ResourceStrings.GetString(82414564)

                    myParam.Version = SnmpSharpNet.SnmpVersion.Ver3

                    result = New SnmpSharpNet.SnmpV3Packet()

            End Select

            Dim IpAddLocal As New SnmpSharpNet.IpAddress(ip)

            ' The target uses the standard SNMP agent port 161, a 2000 ms timeout and one retry. A
            ' device that does not answer therefore delays this call by a few seconds before the
            ' library raises an error.
            Dim myAgent As New SnmpSharpNet.UdpTarget(IpAddLocal, 161, 2000, 1)

            ' The order of the 25 OIDs below sets the order of the reply's VbList. Every later
            ' Item(n) read depends on it, so adding or reordering an OID shifts every index after
            ' it.
            Dim myPdu As New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            myPdu.VbList.Add(ResourceStrings.GetString(82412720))
            myPdu.VbList.Add(ResourceStrings.GetString(82347510))
            myPdu.VbList.Add(ResourceStrings.GetString(82439209))
            myPdu.VbList.Add(ResourceStrings.GetString(82436139))
            myPdu.VbList.Add(ResourceStrings.GetString(82346057))
            myPdu.VbList.Add(ResourceStrings.GetString(82346028))
            myPdu.VbList.Add(ResourceStrings.GetString(82397990))
            myPdu.VbList.Add(ResourceStrings.GetString(82398015))
            myPdu.VbList.Add(ResourceStrings.GetString(82346648))
            myPdu.VbList.Add(ResourceStrings.GetString(82352634))
            myPdu.VbList.Add(ResourceStrings.GetString(82352596))
            myPdu.VbList.Add(ResourceStrings.GetString(82352558))
            myPdu.VbList.Add(ResourceStrings.GetString(82346689))
            myPdu.VbList.Add(ResourceStrings.GetString(82352660))
            myPdu.VbList.Add(ResourceStrings.GetString(82352505))
            myPdu.VbList.Add(ResourceStrings.GetString(82439468))
            myPdu.VbList.Add(ResourceStrings.GetString(82346378))
            myPdu.VbList.Add(ResourceStrings.GetString(82439774))
            myPdu.VbList.Add(ResourceStrings.GetString(82353042))
            myPdu.VbList.Add(ResourceStrings.GetString(82398913))
            myPdu.VbList.Add(ResourceStrings.GetString(82353005))
            myPdu.VbList.Add(ResourceStrings.GetString(82398882))
            myPdu.VbList.Add(ResourceStrings.GetString(82352964))
            myPdu.VbList.Add(ResourceStrings.GetString(82353080))
            myPdu.VbList.Add(ResourceStrings.GetString(82353286))

            ' Finally closes the UDP target even when Request throws, so the socket is released
            ' before the outer handler logs the SnmpException.
            Try
                result = myAgent.Request(myPdu, myParam)
            Finally
                myAgent.Close()
            End Try

            ' Reply items 0 to 8 are read outside the inner Try blocks, because all later stages
            ' need them. Items 6 and 7 have every occurrence of a resource string removed and are
            ' then passed through HexToString.
            oree = result.VbList.Item(0).Value.ToString
            ' numprint is a fixed resource value, not a reading from the device. It is passed to
            ' the supply, XML and inventory calls.
            numprint = ResourceStrings.GetString(82433409)
            Dim valueItem1 = result.VbList.Item(1).Value.ToString
            Dim valueItem2 = result.VbList.Item(2).Value.ToString
            Dim description As String = String.Empty
            Dim modeValue = result.VbList.Item(3).Value.ToString
            ' Item 3 is compared with five resource values, and each match selects a matching
            ' description. A value that matches none leaves description empty, and the empty value
            ' is what SaveInventoryReport receives.
            If modeValue = ResourceStrings.GetString(82437027) Then
                description = ResourceStrings.GetString(82436987)
            ElseIf modeValue = ResourceStrings.GetString(82437019) Then
                description = ResourceStrings.GetString(82436983)
            ElseIf modeValue = ResourceStrings.GetString(82437011) Then
                description = ResourceStrings.GetString(82436965)
            ElseIf modeValue = ResourceStrings.GetString(82437003) Then
                description = ResourceStrings.GetString(82436958)
            ElseIf modeValue = ResourceStrings.GetString(82436995) Then
                description = ResourceStrings.GetString(82436943)
            End If
            System_Name2 = result.VbList.Item(4).Value.ToString
            Dim macaddr As String = result.VbList.Item(5).Value.ToString
            constrings = HexToString(result.VbList.Item(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            local = HexToString(result.VbList.Item(7).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' The item's text is converted implicitly to Integer. Non-numeric text throws outside
            ' any inner handler, which ends the whole method at this point.
            erroid = result.VbList.Item(8).Value.ToString

            ' numprint1 is reset to 0 before the counter block. If that block fails before item 10
            ' is read, the cyan, magenta and yellow records still carry 0 in its place.
            numprint1 = 0

            ' Every report line shares the same prefix: device name, serial, dataAtual2 and
            ' System_Name2, joined by the same resource separator, followed by a resource label
            ' and one value.
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dataAtual2 & ResourceStrings.GetString(82438990) & System_Name2 & ResourceStrings.GetString(82436922) & erroid)

            ' Lines are added one at a time, so a failure partway through keeps the lines already
            ' added. For example, if item 12 cannot be converted, the lines for items 9 to 11
            ' remain, while the scan, option, memory and resolution lines are skipped.
            Try

                Dim other As Integer = result.VbList.Item(9).Value.ToString
                _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dataAtual2 & ResourceStrings.GetString(82438990) & System_Name2 & ResourceStrings.GetString(82443894) & other)

                numprint1 = result.VbList.Item(10).Value.ToString
                _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dataAtual2 & ResourceStrings.GetString(82438990) & System_Name2 & ResourceStrings.GetString(82443870) & numprint1)


                Dim enableFax As Integer = result.VbList.Item(11).Value.ToString
                _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dataAtual2 & ResourceStrings.GetString(82438990) & System_Name2 & ResourceStrings.GetString(82437526) & enableFax)

                Dim enaScan As Integer = result.VbList.Item(12).Value.ToString
                _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dataAtual2 & ResourceStrings.GetString(82438990) & System_Name2 & ResourceStrings.GetString(82437538) & enaScan)

                Dim OptConfig As Integer = result.VbList.Item(13).Value.ToString
                _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dataAtual2 & ResourceStrings.GetString(82438990) & System_Name2 & ResourceStrings.GetString(82380239) & OptConfig)

                Dim Memory As Integer = result.VbList.Item(14).Value.ToString
                _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dataAtual2 & ResourceStrings.GetString(82438990) & System_Name2 & ResourceStrings.GetString(82390642) & Memory)

                ' Items 23 and 24 are each converted with CInt and added together. Replies of 3
                ' and 5 give a reported value of 8. The sum is computed before the line is added,
                ' so either value failing to convert skips this line only.
                Dim monitoring_resolution As Integer = CInt(result.VbList.Item(23).Value.ToString) + CInt(result.VbList.Item(24).Value.ToString)
                _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dataAtual2 & ResourceStrings.GetString(82438990) & System_Name2 & ResourceStrings.GetString(82437485) & monitoring_resolution)

            Catch ex As Exception
                ' Each failure is written as a block framed by the same separator line, holding a
                ' stage message, the ip and the exception message, all stamped with the current
                ' time. GravaLogError is then called to write the block.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82353988))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try


            ' Items 15 to 22 are read as name and percentage pairs for black, cyan, magenta and
            ' yellow. A failure in any color skips the colors after it, but keeps the records
            ' already saved.
            Try

                Dim tonName_black = result.VbList.Item(15).Value.ToString
                Dim tonLevel_black = String.Empty
                Dim tonDesc_black = String.Empty
                ' The level and description stay empty for every color. Only the name, type, color
                ' constant and percentage vary between the four blocks.
                Dim tonType_black = _dh.Toner
                Dim tonPercent_black As Integer = result.VbList.Item(16).Value.ToString
                Dim tonColor_black = _dh.Color_Black

                ' A percentage above zero or exactly -100 produces one saved record and one detail
                ' line. Other values produce nothing. For example, 45 is saved, -100 is saved, and
                ' 0 or -3 is skipped. The two conditions cannot both be true, so a color is never
                ' saved twice.
                If tonPercent_black > 0 Then

                    ' The black record passes erroid in the position where the other three colors
                    ' pass numprint1. The same holds for the black detail lines.
                    SaveSupplyLevel(_deviceName, _deviceSerial, dataAtual3, oree, numprint, System_Name2, tonType_black, tonColor_black, _
                             tonName_black, erroid, tonLevel_black, tonPercent_black)

                    ' A detail line uses the same prefix as the report lines, then adds the count,
                    ' name, level, description, type, percentage and color, all joined with the
                    ' same separator.
                    _detailLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dataAtual2 & ResourceStrings.GetString(82438990) & System_Name2 & _
                           ResourceStrings.GetString(82438990) & erroid & ResourceStrings.GetString(82438990) & tonName_black & ResourceStrings.GetString(82438990) & tonLevel_black & ResourceStrings.GetString(82438990) & tonDesc_black & ResourceStrings.GetString(82438990) & _
                           tonType_black & ResourceStrings.GetString(82438990) & tonPercent_black & ResourceStrings.GetString(82438990) & tonColor_black)
                End If

                If tonPercent_black.Equals(-100) Then

                    SaveSupplyLevel(_deviceName, _deviceSerial, dataAtual3, oree, numprint, System_Name2, tonType_black, tonColor_black, tonName_black, erroid, tonLevel_black, tonPercent_black)
                    _detailLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dataAtual2 & ResourceStrings.GetString(82438990) & System_Name2 & ResourceStrings.GetString(82438990) & erroid & ResourceStrings.GetString(82438990) & tonName_black & ResourceStrings.GetString(82438990) & tonLevel_black & ResourceStrings.GetString(82438990) & tonDesc_black & ResourceStrings.GetString(82438990) & tonType_black & ResourceStrings.GetString(82438990) & tonPercent_black & ResourceStrings.GetString(82438990) & tonColor_black)

                End If

                Dim tonName_cyan = result.VbList.Item(17).Value.ToString
                Dim tonLevel_cyan = String.Empty
                Dim tonDesc_cyan = String.Empty
                Dim tonType_cyan = _dh.Toner
                Dim tonPercent_cyan As Integer = result.VbList.Item(18).Value.ToString
                Dim tonColor_cyan = _dh.Color_Cyan

                If tonPercent_cyan > 0 Then
                    SaveSupplyLevel(_deviceName, _deviceSerial, dataAtual3, oree, numprint, System_Name2, tonType_cyan, tonColor_cyan, tonName_cyan, numprint1, tonLevel_cyan, tonPercent_cyan)
                    _detailLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dataAtual2 & ResourceStrings.GetString(82438990) & System_Name2 & ResourceStrings.GetString(82438990) & numprint1 & ResourceStrings.GetString(82438990) & tonName_cyan & ResourceStrings.GetString(82438990) & tonLevel_cyan & ResourceStrings.GetString(82438990) & tonDesc_cyan & ResourceStrings.GetString(82438990) & tonType_cyan & ResourceStrings.GetString(82438990) & tonPercent_cyan & ResourceStrings.GetString(82438990) & tonColor_cyan)
                End If

                If tonPercent_cyan.Equals(-100) Then
                    SaveSupplyLevel(_deviceName, _deviceSerial, dataAtual3, oree, numprint, System_Name2, tonType_cyan, tonColor_cyan, tonName_cyan, numprint1, tonLevel_cyan, tonPercent_cyan)
                    _detailLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dataAtual2 & ResourceStrings.GetString(82438990) & System_Name2 & ResourceStrings.GetString(82438990) & numprint1 & ResourceStrings.GetString(82438990) & tonName_cyan & ResourceStrings.GetString(82438990) & tonLevel_cyan & ResourceStrings.GetString(82438990) & tonDesc_cyan & ResourceStrings.GetString(82438990) & tonType_cyan & ResourceStrings.GetString(82438990) & tonPercent_cyan & ResourceStrings.GetString(82438990) & tonColor_cyan)
                End If

                Dim tonName_magenta = result.VbList.Item(19).Value.ToString
                Dim tonLevel_magenta = String.Empty
                Dim tonDesc_magenta = String.Empty
                Dim tonType_magenta = _dh.Toner
                Dim tonPercent_magenta As Integer = result.VbList.Item(20).Value.ToString
                Dim tonColor_magenta = _dh.Color_Magenta

                If tonPercent_magenta > 0 Then
                    SaveSupplyLevel(_deviceName, _deviceSerial, dataAtual3, oree, numprint, System_Name2, tonType_magenta, tonColor_magenta, tonName_magenta, numprint1, tonLevel_magenta, tonPercent_magenta)
                    _detailLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dataAtual2 & ResourceStrings.GetString(82438990) & System_Name2 & ResourceStrings.GetString(82438990) & numprint1 & ResourceStrings.GetString(82438990) & tonName_magenta & ResourceStrings.GetString(82438990) & tonLevel_magenta & ResourceStrings.GetString(82438990) & tonDesc_magenta & ResourceStrings.GetString(82438990) & tonType_magenta & ResourceStrings.GetString(82438990) & tonPercent_magenta & ResourceStrings.GetString(82438990) & tonColor_magenta)
                End If

                If tonPercent_magenta.Equals(-100) Then
                    SaveSupplyLevel(_deviceName, _deviceSerial, dataAtual3, oree, numprint, System_Name2, tonType_magenta, tonColor_magenta, tonName_magenta, numprint1, tonLevel_magenta, tonPercent_magenta)
                    _detailLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dataAtual2 & ResourceStrings.GetString(82438990) & System_Name2 & ResourceStrings.GetString(82438990) & numprint1 & ResourceStrings.GetString(82438990) & tonName_magenta & ResourceStrings.GetString(82438990) & tonLevel_magenta & ResourceStrings.GetString(82438990) & tonDesc_magenta & ResourceStrings.GetString(82438990) & tonType_magenta & ResourceStrings.GetString(82438990) & tonPercent_magenta & ResourceStrings.GetString(82438990) & tonColor_magenta)
                End If


                Dim tonName_yellow = result.VbList.Item(21).Value.ToString
                Dim tonLevel_yellow = String.Empty
                Dim tonDesc_yellow = String.Empty
                Dim tonType_yellow = _dh.Toner
                Dim tonPercent_yellow As Integer = result.VbList.Item(22).Value.ToString
                Dim tonColor_yellow = _dh.Color_Yellow

                If tonPercent_yellow > 0 Then
                    SaveSupplyLevel(_deviceName, _deviceSerial, dataAtual3, oree, numprint, System_Name2, tonType_yellow, tonColor_yellow, tonName_yellow, numprint1, tonLevel_yellow, tonPercent_yellow)
                    _detailLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dataAtual2 & ResourceStrings.GetString(82438990) & System_Name2 & ResourceStrings.GetString(82438990) & numprint1 & ResourceStrings.GetString(82438990) & tonName_yellow & ResourceStrings.GetString(82438990) & tonLevel_yellow & ResourceStrings.GetString(82438990) & tonDesc_yellow & ResourceStrings.GetString(82438990) & tonType_yellow & ResourceStrings.GetString(82438990) & tonPercent_yellow & ResourceStrings.GetString(82438990) & tonColor_yellow)
                End If

                If tonPercent_yellow.Equals(-100) Then
                    SaveSupplyLevel(_deviceName, _deviceSerial, dataAtual3, oree, numprint, System_Name2, tonType_yellow, tonColor_yellow, tonName_yellow, numprint1, tonLevel_yellow, tonPercent_yellow)
                    _detailLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dataAtual2 & ResourceStrings.GetString(82438990) & System_Name2 & ResourceStrings.GetString(82438990) & numprint1 & ResourceStrings.GetString(82438990) & tonName_yellow & ResourceStrings.GetString(82438990) & tonLevel_yellow & ResourceStrings.GetString(82438990) & tonDesc_yellow & ResourceStrings.GetString(82438990) & tonType_yellow & ResourceStrings.GetString(82438990) & tonPercent_yellow & ResourceStrings.GetString(82438990) & tonColor_yellow)
                End If

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82350168))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alerts and events are fetched after both data blocks, whether or not those blocks
            ' logged an error. These calls sit outside any inner handler, so only an SnmpException
            ' thrown here is caught, by the outer handler.
            Alertas = GetDeviceAlerts(ip, community, Version)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, Version, System_Name2, _deviceName, _deviceSerial, erroid)

            Try

                ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped and only
                ' one error block is logged for the pair.
                WriteXMLData(ip, community, Version, numprint, oree, System_Name2, dataAtual2)

                ' The inventory record combines device values (oree, System_Name2, the MAC text,
                ' items 1 and 2, and the decoded item 6 and 7 text) with the mode description and
                ' the two resource values taken at the start.
                SaveInventoryReport(_deviceName, _deviceSerial, dataAtual2, numprint, oree, System_Name2, macaddr, valueItem2, _
                              description, constrings, local, ip, valueItem1, System_Description, System_Name)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException

            ' This handler covers the request itself and any SnmpException thrown later in the
            ' method. After it logs, the method returns with no report, detail or inventory output
            ' for this stage.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82350242))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

#End Region

End Class
