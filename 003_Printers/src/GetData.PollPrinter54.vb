' Polls one printer over SNMP with a single GET of 24 variables and turns the reply into report
' rows, per-supply detail rows, database saves and an XML file. PollPrinter54 clears the shared
' _reportLines and _detailLines buffers, sends the request, and reads each value by its position
' in the reply's variable list. Three independent supply blocks each compute a percentage, add a
' detail row and call SaveSupplyLevel, so a failure in one supply does not stop the others. It
' then refreshes Alertas and Eventos, writes the XML data and saves the inventory report. SNMP
' errors and save errors are written through _errorLog and GravaLogError.
Imports Printers.SystemVars
Imports SnmpSharpNet
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Management
Imports TorneRo.Resources.Library.DBManager
Imports TorneRo.Resources.Library
Imports System.Net

Partial Public Class GetData

    ''' <summary>
    ''' Builds a request from deviceIp, community and protocolVersion and fills the class buffers
    ''' from one reply. protocolVersion is upper-cased and trimmed before it is compared, so case
    ''' and surrounding spaces do not matter. Values are read by position, so the order of the
    ''' VbList.Add calls below is a contract with every read that follows.
    ''' </summary>
    Private Sub PollPrinter54(ByVal deviceIp As String, ByVal community As String, ByVal protocolVersion As String, ByVal extended As Boolean)

        Try

            _logger.TraceLog(ResourceStrings.GetString(82360939), ResourceStrings.GetString(82379739))

            ' Typed as Object because it can hold any of three packet classes; every later read
            ' goes through late-bound CallByName for that reason.
            Dim manager_reply As Object
            Dim p_send As Pdu
            Dim labelP As String
            Dim Current_Alert As String
            Dim Current_Level As String
            Dim Current_Order As String
            Dim Current_Config As String
            Dim Current_Desc As String
            Dim Current_KBytes As Integer
            Dim Current_Variables() As String
            Dim Current_Toner As Integer
            Dim Current_Draph As Integer
            Dim Current_Fuser As Integer

            ' The community string is wrapped as an OctetString because AgentParameters takes that
            ' type; the version is set on param in the Select below.
            Dim OS As New OctetString(community)
            Dim param As New AgentParameters(OS)
            Dim T_Data As String = ResourceStrings.GetString(82439336)
            Dim SysDescr_Data As String = ResourceStrings.GetString(82437233)
            Dim Current_Time As String
            Dim Current_Date As String
            Dim temp_Variables() As String
            Dim LogPath As String
            Dim Version As String


            ' Both stamps come from one Date.Now reading at the start, so every row of a poll
            ' shares them: report rows use Current_Time and detail rows use Current_Date.
            Current_Time = Format(Date.Now, ResourceStrings.GetString(82439080))
            Current_Date = Format(Date.Now, ResourceStrings.GetString(82413824))

            'Clear dt Variables
            _reportLines.Clear()
            ' Both buffers are class fields that this method appends to, so clearing them first
            ' keeps rows from an earlier call out of this poll.
            _detailLines.Clear()


            'Version Protocol
            Version = protocolVersion.ToUpper.Trim
            ' Only param.Version matters for the request. The packet created in each branch is
            ' replaced by the value Request returns. If no branch matches, param keeps its default
            ' version.
            Select Case Version
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    manager_reply = New SnmpV1Packet()

                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    manager_reply = New SnmpV2Packet()

                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    manager_reply = New SnmpV3Packet()

            End Select

            ''''Resume to Snmp Commands
            Dim targetAddress As SnmpSharpNet.IpAddress
            Dim oTarget As UdpTarget
            targetAddress = New SnmpSharpNet.IpAddress(deviceIp)
            ' SnmpSharpNet UdpTarget arguments: SNMP agent port 161, a 2000 ms timeout and 1
            ' retry.
            oTarget = New UdpTarget(CType(targetAddress, System.Net.IPAddress), 161, 2000, 1)
            ' One GET carries all 24 variables, so they arrive together in a single reply. Their
            ' positions run 0 to 23 in the order added, and inserting or removing a line shifts
            ' the index of every read below it.
            p_send = New Pdu(PduType.Get)

            p_send.VbList.Add(ResourceStrings.GetString(82365051))
            p_send.VbList.Add(ResourceStrings.GetString(82392063))
            p_send.VbList.Add(ResourceStrings.GetString(82392030))
            p_send.VbList.Add(ResourceStrings.GetString(82391976))
            p_send.VbList.Add(ResourceStrings.GetString(82439209))
            p_send.VbList.Add(ResourceStrings.GetString(82397990))
            p_send.VbList.Add(ResourceStrings.GetString(82398015))
            p_send.VbList.Add(ResourceStrings.GetString(82436139))
            p_send.VbList.Add(ResourceStrings.GetString(82401073))
            p_send.VbList.Add(ResourceStrings.GetString(82365557))
            p_send.VbList.Add(ResourceStrings.GetString(82365965))
            p_send.VbList.Add(ResourceStrings.GetString(82366386))
            p_send.VbList.Add(ResourceStrings.GetString(82442369))
            p_send.VbList.Add(ResourceStrings.GetString(82442339))
            p_send.VbList.Add(ResourceStrings.GetString(82442309))
            p_send.VbList.Add(ResourceStrings.GetString(82443206))
            p_send.VbList.Add(ResourceStrings.GetString(82443134))
            p_send.VbList.Add(ResourceStrings.GetString(82443088))
            p_send.VbList.Add(ResourceStrings.GetString(82400819))
            p_send.VbList.Add(ResourceStrings.GetString(82400788))
            p_send.VbList.Add(ResourceStrings.GetString(82401257))
            p_send.VbList.Add(ResourceStrings.GetString(82369499))
            p_send.VbList.Add(ResourceStrings.GetString(82369449))
            p_send.VbList.Add(ResourceStrings.GetString(82369037))

            Try
                ' The Finally closes the UDP socket whether Request returns or throws. An
                ' SnmpException from here skips everything below and goes to the outer handler.
                manager_reply = oTarget.Request(p_send, param)
            Finally
                oTarget.Close()
            End Try

            _logger.TraceLog(ResourceStrings.GetString(82360939), ResourceStrings.GetString(82379712))

            LogPath = ResourceStrings.GetString(82364652)

            ' labelP reuses the key that tags every trace line here. It is passed as the label to
            ' SaveSupplyLevel, WriteXMLData and SaveInventoryReport and appears in the supply
            ' error logs.
            labelP = ResourceStrings.GetString(82360939)
            ' Each CallByName chain makes three late-bound reads: a property of the reply, an
            ' indexed property taking the variable's position (1 here), and a property of that
            ' item, which is then turned into text. Only this value is trimmed.
            Current_Alert = CallByName(CallByName(CallByName(manager_reply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim
            Current_Level = CallByName(CallByName(CallByName(manager_reply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Current_Order = CallByName(CallByName(CallByName(manager_reply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' A substring taken from resources is removed before HexToString converts the
            ' remaining text. The same steps are repeated for the value at position 6.
            Current_Desc = HexToString(CallByName(CallByName(CallByName(manager_reply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Current_Config = HexToString(CallByName(CallByName(CallByName(manager_reply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))


            ' For example, "a;b,c" gives Current_Variables = {"a", "b,c"}, then temp_Variables =
            ' {"b", "c"}. Only temp_Variables(0) is used later, by SaveInventoryReport. The value
            ' must contain at least one semicolon, or index 1 raises IndexOutOfRangeException.
            Current_Variables = CallByName(CallByName(CallByName(manager_reply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString.Split(Chr(59)) 'Split ";"

            temp_Variables = Current_Variables(1).Split(Chr(44)) 'Split ","



            _logger.TraceLog(ResourceStrings.GetString(82360939), ResourceStrings.GetString(82379703))

            ' CInt needs numeric text at positions 9, 10 and 11. Non-numeric text raises
            ' InvalidCastException, which is not an SnmpException and so leaves the method.
            Current_KBytes = CInt(CallByName(CallByName(CallByName(manager_reply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Current_Toner = CInt(CallByName(CallByName(CallByName(manager_reply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Current_Draph = CInt(CallByName(CallByName(CallByName(manager_reply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' The fuser figure is the sum of positions 21, 22 and 23. For example, 100 + 200 + 50
            ' gives 350.
            Current_Fuser = CInt(CallByName(CallByName(CallByName(manager_reply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 21), ResourceStrings.GetString(82414521), CallType.Get).ToString) _
                + CInt(CallByName(CallByName(CallByName(manager_reply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 22), ResourceStrings.GetString(82414521), CallType.Get).ToString) _
                + CInt(CallByName(CallByName(CallByName(manager_reply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 23), ResourceStrings.GetString(82414521), CallType.Get).ToString)


            _logger.TraceLog(ResourceStrings.GetString(82360939), ResourceStrings.GetString(82379679))

            Dim Current_Date_Time As String

            Current_Date_Time = CallByName(CallByName(CallByName(manager_reply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Select Case Current_Date_Time
                Case ResourceStrings.GetString(82437027)

                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)

            End Select

            ' Each of the four report rows has the same prefix: name, serial, time and alert
            ' joined by one separator. A different label key then precedes one counter per row:
            ' KBytes, Draph, Toner and Fuser.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Current_Time + ResourceStrings.GetString(82438990) + Current_Alert + ResourceStrings.GetString(82436922) + CType(Current_KBytes, String))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Current_Time + ResourceStrings.GetString(82438990) + Current_Alert + ResourceStrings.GetString(82437526) + CType(Current_Draph, String))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Current_Time + ResourceStrings.GetString(82438990) + Current_Alert + ResourceStrings.GetString(82437538) + CType(Current_Toner, String))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + Current_Time + ResourceStrings.GetString(82438990) + Current_Alert + ResourceStrings.GetString(82437485) + CType(Current_Fuser, String))

            _logger.TraceLog(ResourceStrings.GetString(82360939), ResourceStrings.GetString(82379655))


            ' The three supply blocks below share the same locals and follow the same steps. A
            ' block that fails logs and falls through to the next.
            Try
                Dim Current_Level_Toner As String
                Dim Current_Level_Drum As String
                Dim Current_Model_Toner As String
                Dim Current_Supply As String
                Dim Current_Color_Toner As String
                Dim Current_AllToner As Integer
                Dim Current_Serial As String
                Dim Current_Alert_Text As String
                Dim LogPathDb As String
                Dim Supply_Variables() As String

                ' These are set before any block runs, so the first block's catch logs defined
                ' values even if it fails before assigning them.
                Current_Level_Toner = String.Empty
                Current_Level_Drum = String.Empty
                Current_Model_Toner = String.Empty
                Current_Supply = String.Empty
                Current_Color_Toner = String.Empty

                Current_AllToner = 0
                Current_Serial = _deviceSerial
                Current_Alert_Text = Current_Alert
                LogPathDb = ResourceStrings.GetString(82364652)

                Try

                    ' Positions 12, 13 and 14 describe this supply. The text is trimmed, a
                    ' resource-defined substring is replaced, commas become spaces, and the result
                    ' is split on semicolons. Part 0 is the level text and part 1 is the optional
                    ' model. Because commas become spaces, "x,y;z" yields {"x y", "z"}.
                    Supply_Variables = CallByName(CallByName(CallByName(manager_reply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(Chr(44), Chr(32)).Split(Chr(59))
                    Current_Level_Toner = Supply_Variables(0)
                    Current_Level_Drum = String.Empty

                    ' A reply with no semicolon gives a one-element array. This inner handler
                    ' turns the missing part into an empty model instead of abandoning the supply.
                    Try
                        Current_Model_Toner = Supply_Variables(1)
                    Catch
                        Current_Model_Toner = String.Empty
                    End Try

                    Current_Supply = _dh.Toner
                    Current_Color_Toner = _dh.Color_Black
                    ' Percentage is position 14 divided by position 13, times 100. VB "/" divides
                    ' as floating point, so 1500 / 6000 * 100 = 25. CInt rounds halves to even, so
                    ' 62.5 becomes 62. A zero denominator gives Infinity or NaN, and CInt raises
                    ' OverflowException. The catch then logs it, and no row is added or saved for
                    ' this supply.
                    Current_AllToner = CInt(CInt(CallByName(CallByName(CallByName(manager_reply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(manager_reply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)

                    ' Detail row field order: name, serial, date, alert, KBytes, level, model,
                    ' drum level (left empty), supply type, percentage, colour.
                    _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + Current_Serial + ResourceStrings.GetString(82438990) + Current_Date + ResourceStrings.GetString(82438990) + Current_Alert_Text _
                        + ResourceStrings.GetString(82438990) + CType(Current_KBytes, String) + ResourceStrings.GetString(82438990) + Current_Level_Toner + ResourceStrings.GetString(82438990) + Current_Model_Toner _
                        + ResourceStrings.GetString(82438990) + Current_Level_Drum + ResourceStrings.GetString(82438990) + Current_Supply + ResourceStrings.GetString(82438990) + CType(Current_AllToner, String) _
                        + ResourceStrings.GetString(82438990) + Current_Color_Toner)

                    ' The detail row is added before the save, so an exception from
                    ' SaveSupplyLevel leaves the row in _detailLines and goes only to this block's
                    ' catch.
                    Call SaveSupplyLevel(_deviceName, Current_Serial, Current_Date, labelP, LogPathDb,
                                               Current_Alert_Text, Current_Supply, Current_Color_Toner,
                                               Current_Level_Toner, Current_KBytes,
                                               Current_Model_Toner, Current_AllToner)


                Catch exd As Exception
                    ' If this block failed before reassigning them, Current_Level_Toner and
                    ' Current_Color_Toner still hold the previous block's values, and those appear
                    ' in the log.
                    _logger.TraceLog(ResourceStrings.GetString(82438982) + labelP + ResourceStrings.GetString(82413855) + Current_Alert_Text, ResourceStrings.GetString(82438937) + Current_Level_Toner + ResourceStrings.GetString(82414465) + Current_Color_Toner)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) + labelP + ResourceStrings.GetString(82413855) + Current_Alert_Text, ResourceStrings.GetString(82439418) + labelP + ResourceStrings.GetString(82414465) + Current_Alert_Text)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) + labelP + ResourceStrings.GetString(82413855) + Current_Alert_Text, exd.Message)
                End Try

                ' Same steps as the first block, using positions 15, 16 and 17, with the supply
                ' type from _dh.Drum_Photoconductor.
                Try
                    Supply_Variables = CallByName(CallByName(CallByName(manager_reply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(Chr(44), Chr(32)).Split(Chr(59))
                    Current_Level_Toner = Supply_Variables(0)
                    Current_Level_Drum = String.Empty

                    Try
                        Current_Model_Toner = Supply_Variables(1)
                    Catch
                        Current_Model_Toner = String.Empty
                    End Try

                    Current_Supply = _dh.Drum_Photoconductor
                    Current_Color_Toner = _dh.Color_Black
                    ' Position 17 divided by position 16, times 100. For example, 9000 / 12000 *
                    ' 100 = 75.
                    Current_AllToner = CInt(CInt(CallByName(CallByName(CallByName(manager_reply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(manager_reply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)

                    _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + Current_Serial + ResourceStrings.GetString(82438990) + Current_Date + ResourceStrings.GetString(82438990) + Current_Alert_Text _
                        + ResourceStrings.GetString(82438990) + CType(Current_KBytes, String) + ResourceStrings.GetString(82438990) + Current_Level_Toner + ResourceStrings.GetString(82438990) + Current_Model_Toner _
                        + ResourceStrings.GetString(82438990) + Current_Level_Drum + ResourceStrings.GetString(82438990) + Current_Supply + ResourceStrings.GetString(82438990) + CType(Current_AllToner, String) _
                        + ResourceStrings.GetString(82438990) + Current_Color_Toner)

                    Call SaveSupplyLevel(_deviceName, Current_Serial, Current_Date, labelP, LogPathDb,
                                               Current_Alert_Text, Current_Supply, Current_Color_Toner,
                                               Current_Level_Toner, Current_KBytes,
                                               Current_Model_Toner, Current_AllToner)


                Catch exd As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) + labelP + ResourceStrings.GetString(82413855) + Current_Alert_Text, ResourceStrings.GetString(82438937) + Current_Level_Toner + ResourceStrings.GetString(82414465) + Current_Color_Toner)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) + labelP + ResourceStrings.GetString(82413855) + Current_Alert_Text, ResourceStrings.GetString(82439418) + labelP + ResourceStrings.GetString(82414465) + Current_Alert_Text)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) + labelP + ResourceStrings.GetString(82413855) + Current_Alert_Text, exd.Message)
                End Try

                ' Same steps using positions 18, 19 and 20. The supply type is _dh.Fuser and the
                ' colour is _dh.Color_Na instead of black.
                Try
                    Supply_Variables = CallByName(CallByName(CallByName(manager_reply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString.Trim.Replace(ResourceStrings.GetString(82364858), ResourceStrings.GetString(82414314)).Replace(Chr(44), Chr(32)).Split(Chr(59))
                    Current_Level_Toner = Supply_Variables(0)
                    Current_Level_Drum = String.Empty

                    Try
                        Current_Model_Toner = Supply_Variables(1)
                    Catch
                        Current_Model_Toner = String.Empty
                    End Try

                    Current_Supply = _dh.Fuser
                    Current_Color_Toner = _dh.Color_Na
                    ' Position 20 divided by position 19, times 100. For example, 1 / 3 * 100 =
                    ' 33.33, which CInt turns into 33.
                    Current_AllToner = CInt(CInt(CallByName(CallByName(CallByName(manager_reply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 20), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(manager_reply, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)

                    _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + Current_Serial + ResourceStrings.GetString(82438990) + Current_Date + ResourceStrings.GetString(82438990) + Current_Alert_Text _
                        + ResourceStrings.GetString(82438990) + CType(Current_KBytes, String) + ResourceStrings.GetString(82438990) + Current_Level_Toner + ResourceStrings.GetString(82438990) + Current_Model_Toner _
                        + ResourceStrings.GetString(82438990) + Current_Level_Drum + ResourceStrings.GetString(82438990) + Current_Supply + ResourceStrings.GetString(82438990) + CType(Current_AllToner, String) _
                        + ResourceStrings.GetString(82438990) + Current_Color_Toner)

                    Call SaveSupplyLevel(_deviceName, Current_Serial, Current_Date, labelP, LogPathDb,
                                               Current_Alert_Text, Current_Supply, Current_Color_Toner,
                                               Current_Level_Toner, Current_KBytes,
                                               Current_Model_Toner, Current_AllToner)


                Catch exd As Exception
                    _logger.TraceLog(ResourceStrings.GetString(82438982) + labelP + ResourceStrings.GetString(82413855) + Current_Alert_Text, ResourceStrings.GetString(82438937) + Current_Level_Toner + ResourceStrings.GetString(82414465) + Current_Color_Toner)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) + labelP + ResourceStrings.GetString(82413855) + Current_Alert_Text, ResourceStrings.GetString(82439418) + labelP + ResourceStrings.GetString(82414465) + Current_Alert_Text)
                    _logger.TraceLog(ResourceStrings.GetString(82438982) + labelP + ResourceStrings.GetString(82413855) + Current_Alert_Text, exd.Message)
                End Try

            Catch ex As Exception

            End Try

            ' These run after the supply blocks whatever their outcome, each with its own device
            ' query. The _deviceEvents call also receives this poll's alert, name, serial and
            ' KBytes counter.
            Alertas = GetDeviceAlerts(deviceIp, community, protocolVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(deviceIp, community, protocolVersion, Current_Alert, _deviceName, _deviceSerial, Current_KBytes)

            Try
                ' The XML file is written before the database row. If WriteXMLData throws,
                ' SaveInventoryReport is skipped for this poll and the error is logged.
                WriteXMLData(deviceIp, community, protocolVersion, LogPath, labelP, Current_Alert, Current_Time)
                ' Besides the polled values, this passes temp_Variables(0) from the
                ' semicolon/comma split, String.Empty in one slot, and the T_Data and
                ' SysDescr_Data resource strings read at the start.
                SaveInventoryReport(_deviceName, _deviceSerial, Current_Time, LogPath, labelP, Current_Alert, temp_Variables(0), Current_Order, String.Empty, Current_Desc, Current_Config, deviceIp, Current_Level, T_Data, SysDescr_Data)
            Catch ex As Exception
                ' Each error entry starts and ends with the same framing line and has timestamped
                ' lines in between. GravaLogError is called right after the entries are added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' Only SNMP library exceptions land here, for example from Request. The entry records
            ' the device address and the exception message.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82365114))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + deviceIp)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

End Class
