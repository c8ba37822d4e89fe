' Polls one printer over SNMP and turns its replies into report lines, per-supply detail lines and
' stored records. ReadDeviceSupplies2 first clears the shared _reportLines and _detailLines. It
' then sends one Get with ten OIDs and reads the reply purely by position in its VbList. Next it
' queries each supply's text, level and maximum with QueryValueText and QueryValueInt, one supply
' per block, and hands every computed level to SaveSupplyLevel. Alerts and events are fetched
' after that, and WriteXMLData and SaveInventoryReport run last, after the lists are filled for
' this device; device identity is read from _deviceName and _deviceSerial, which this method does
' not set.
Partial Public Class GetData

#Region "Declarations"

#End Region

#Region "V1 e V2c"

    ''' <summary>
    ''' Reads description, counters and supply entries in one Get, then queries each supply
    ''' separately. It fills _reportLines and _detailLines, sets Alertas and Eventos, and writes XML
    ''' and SaveInventoryReport. Only SnmpException is caught at this level.
    ''' </summary>
    Private Sub ReadDeviceSupplies2(ByVal deviceIp As String, ByVal community As String, ByVal snmpVersion As String, ByVal _
        flag As Boolean)

        ' The same "2" tag is used for the SnmpException message at the end, so both trace entries
        ' of one run share it.
        _logger.TraceLog("2", "Executando ConsultaSNMP")

        ' Exceptions other than SnmpException pass out of this method to the caller, for example a
        ' failed CInt on the reply, and the lists stay as far as they got.
        Try

            Dim datetime1 As String
            Dim reportDate As String
            ' result is declared As Object, so result.Pdu.VbList below is resolved by late binding
            ' at run time. It is overwritten by the reply from target.Request, so the packet
            ' created in the Select Case is never sent.
            Dim result As Object

            Dim communityString As New SnmpSharpNet.OctetString(community)

            Dim agentParams As New SnmpSharpNet.AgentParameters(communityString)

            ' agentSysDescr and agentUptime are not used for the Get, which adds the same OIDs
            ' without the leading dot. They are only passed as the last two arguments of
            ' SaveInventoryReport.
            Dim agentSysDescr As String = ".1.3.6.1.2.1.1.1.0"

            Dim agentUptime As String = ".1.3.6.1.2.1.1.3.0"


            ' DateTime.Now is read twice. datetime1, with colons, goes into the report lines,
            ' WriteXMLData and SaveInventoryReport. reportDate, with a hyphen in the time, goes
            ' into the detail lines and SaveSupplyLevel. The two can name different minutes if the
            ' clock passes a minute between the calls.
            datetime1 = Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss")

            reportDate = Format(DateTime.Now, "yyyy-MM-dd HH-mm")

            ' Both lists are instance fields, so clearing them here keeps a previous device's
            ' lines out of this run. If the Get below fails, they stay empty.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The text is upper-cased and trimmed, so " snmp 2 " matches the second case. Any
            ' other text matches no case and leaves agentParams.Version unchanged.
            Select Case snmpVersion.ToUpper.Trim

                Case "SNMP 1"
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1
                    result = New SnmpSharpNet.SnmpV1Packet()

                Case "SNMP 2"
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2
                    result = New SnmpSharpNet.SnmpV2Packet()

                Case "SNMP 3"
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3
                    result = New SnmpSharpNet.SnmpV3Packet()

            End Select

            '|Default SNMP port is UDP 161'
            Dim agentPort As Integer = 161

            '|Build our connection to the agent'

            Dim agentIp As New SnmpSharpNet.IpAddress(deviceIp)

            ' The target waits 2000 ms for a reply and retries once before Request gives up.
            Dim target As New SnmpSharpNet.UdpTarget(agentIp, agentPort, 2000, 1)


            ' The reply is read by position, so the order of the ten Add calls fixes which VbList
            ' index each later variable takes. Inserting or reordering an OID shifts every index
            ' read below.
            Dim pdu As New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            ' Index 0, read into agentSysDescrValue.
            pdu.VbList.Add("1.3.6.1.2.1.1.1.0")

            ' Index 1, read into input1.
            pdu.VbList.Add("1.3.6.1.2.1.1.3.0")

            ' Index 2, read into input2.
            pdu.VbList.Add("1.3.6.1.2.1.43.5.1.1.12.1")

            ' Index 3, read into type1 and mapped to a type name.
            pdu.VbList.Add("1.3.6.1.2.1.43.5.1.1.1.1")

            ' Index 4, read into value, which becomes a field of every report and detail line.
            pdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.6.1.1")

            ' Index 5, and index 6 on the next Add, are both passed through HexToString into
            ' spl_Serial and spl_Desc.
            pdu.VbList.Add("1.3.6.1.2.1.43.10.2.1.4.1.1")

            pdu.VbList.Add("1.3.6.1.2.1.43.10.2.1.5.1.1")

            ' Index 7 ends in .1.2, while index 9 two lines down ends in .1.1. Index 7 feeds
            ' Spl_Max_33 and index 9 feeds input9.
            pdu.VbList.Add("1.3.6.1.2.1.43.8.2.1.10.1.2")

            ' Index 8, feeding Spl_Max_40.
            pdu.VbList.Add("1.3.6.1.2.1.43.8.2.1.11.1.1")

            pdu.VbList.Add("1.3.6.1.2.1.43.8.2.1.10.1.1")

            ' Finally closes the UDP socket even when Request throws, and the exception then
            ' carries on to the outer Catch.
            Try
                result = target.Request(pdu, agentParams)
            Finally
                target.Close()
            End Try


            ' The reply's error status is not checked, and values are read straight from the
            ' VbList.
            Dim agentSysDescrValue As String = result.Pdu.VbList(0).Value.ToString

            ' The uptime read from VbList(1) goes into input1. The uptime argument passed to SaveSupplyLevel,
            ' WriteXMLData and SaveInventoryReport is always "0".
            Dim agentUptimeValue As String = "0"


            Dim input1 As String = result.Pdu.VbList(1).Value.ToString

            Dim input2 As String = result.Pdu.VbList(2).Value.ToString

            Dim type1 As String = result.Pdu.VbList(3).Value.ToString
            Dim type As String = String.Empty

            ' Only the codes 1, 2, 3, 4 and 15 are named. Any other code, such as "5", leaves type
            ' as the empty string set on the line above, and that empty string reaches
            ' SaveInventoryReport.
            Select Case type1

                Case "1"
                    type = "Other"

                Case "2"
                    type = "Unknown"

                Case "3"
                    type = "TonerCartridge"

                Case "4"
                    type = "WasteReceptacle"

                Case "15"
                    type = "MaintenanceKit"

            End Select

            Dim value As String = result.Pdu.VbList(4).Value.ToString

            Dim input9 As String = result.Pdu.VbList(9).Value.ToString

            ' Replace removes every occurrence of "02000200" anywhere in the value's text, not
            ' only a leading one, before HexToString converts what remains.
            Dim spl_Serial As String = HexToString(result.Pdu.VbList(5).Value.ToString.Replace("02000200", String.Empty))

            Dim spl_Desc As String = HexToString(result.Pdu.VbList(6).Value.ToString.Replace("02000200", String.Empty))

            ' CInt makes this an integer sum: 1200 from index 7 plus 800 from index 8 gives 2000.
            ' A non-numeric value throws InvalidCastException, which the outer Catch does not
            ' handle.
            Dim Spl_Max_Total As Integer = CInt(result.Pdu.VbList(7).Value.ToString) + CInt(result.Pdu.VbList(8).Value.ToString)

            ' Assigning a String to an Integer relies on implicit conversion with Option Strict
            ' Off, and it fails the same way as CInt above.
            Dim Spl_Max_33 As Integer = result.Pdu.VbList(7).Value.ToString

            Dim Spl_Max_40 As Integer = result.Pdu.VbList(8).Value.ToString


            'Add base data to Log Array
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & datetime1 & ";" & value & ";" & "0;" & Spl_Max_Total)
            ' All three report lines share the name, serial, datetime1 and value fields. The fifth
            ' field tags the count: 0 for the sum, 3 for index 7 and 4 for index 8.
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & datetime1 & ";" & value & ";" & "3;" & Spl_Max_33)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & datetime1 & ";" & value & ";" & "4;" & Spl_Max_40)


            ' Each supply has its own Try with an empty Catch. A timeout, a bad conversion or a
            ' zero maximum skips only that supply's detail line and SaveSupplyLevel call, and the later
            ' supplies still run.
            Try

                ' The locals are redeclared inside each Try, so each supply starts from empty
                ' values and one supply's partial result cannot carry into the next.
                Dim tonerTotalInk As String = String.Empty

                Dim tonerSerialNumberDesc As String = String.Empty

                Dim tonerSlot As String = String.Empty

                Dim tonerDesc As String = String.Empty

                Dim tonerValue As Integer = 0

                Dim tonerColor As String = String.Empty


                ' The last OID component picks the supply. Suffixes .2 to .5 are read as black,
                ' cyan, magenta and yellow toner, .6 to .9 as drums in the same colour order, .11
                ' as the belt and .13 as the fuser.
                tonerTotalInk = QueryValueText(deviceIp, community, snmpVersion, "1.3.6.1.2.1.43.11.1.1.7.1.2")

                ' Every supply gets the same serial text from _dh and slot "1". Only the supply
                ' name, colour, level and OID differ.
                tonerSerialNumberDesc = _dh.Spl_Serial_Doc

                tonerSlot = "1"

                tonerDesc = _dh.Toner

                ' VB "/" divides as Double, so a level of 45 over a maximum of 60 gives 0.75 and
                ' then 75. Assigning to Integer rounds half to even, so 5 over 8 gives 62.5 and
                ' stores 62. A maximum of 0 gives Infinity or NaN, and converting that to Integer
                ' throws OverflowException. Level and maximum are two more SNMP requests after the
                ' text request.
                tonerValue = QueryValueInt(deviceIp, community, snmpVersion, "1.3.6.1.2.1.43.11.1.1.9.1.2") / QueryValueInt(deviceIp, community, snmpVersion, "1.3.6.1.2.1.43.11.1.1.8.1.2") * 100

                tonerColor = _dh.Color_Black


                ' The fields are name, serial, reportDate, value, a count, the QueryValueText
                ' result, serial text, slot, supply name, percentage and colour. Black toner, the
                ' black drum, belt and fuser carry Spl_Max_Total; the coloured supplies carry
                ' Spl_Max_40.
                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & reportDate & ";" & value & ";" & Spl_Max_Total & ";" & tonerTotalInk & ";" & tonerSerialNumberDesc & ";" & tonerSlot & ";" & tonerDesc & ";" & tonerValue & ";" & tonerColor)

                ' The detail line is added before SaveSupplyLevel runs, so if SaveSupplyLevel throws, the line stays in
                ' _detailLines even though the supply is skipped.
                SaveSupplyLevel(_deviceName, _deviceSerial, reportDate, agentSysDescrValue, agentUptimeValue, value, tonerDesc, tonerColor, tonerTotalInk, Spl_Max_Total, tonerSerialNumberDesc, tonerValue)

            Catch

            End Try

            ' Same steps as the black toner block, differing only in the OID suffix .3, the cyan
            ' colour and the Spl_Max_40 count.
            Try

                Dim tonerTotalInk As String = String.Empty

                Dim tonerSerialNumberDesc As String = String.Empty

                Dim tonerSlot As String = String.Empty

                Dim tonerDesc As String = String.Empty

                Dim tonerValue As Integer = 0

                Dim tonerColor As String = String.Empty


                tonerTotalInk = QueryValueText(deviceIp, community, snmpVersion, "1.3.6.1.2.1.43.11.1.1.7.1.3")

                tonerSerialNumberDesc = _dh.Spl_Serial_Doc

                tonerSlot = "1"

                tonerDesc = _dh.Toner

                tonerValue = QueryValueInt(deviceIp, community, snmpVersion, "1.3.6.1.2.1.43.11.1.1.9.1.3") / QueryValueInt(deviceIp, community, snmpVersion, "1.3.6.1.2.1.43.11.1.1.8.1.3") * 100

                tonerColor = _dh.Color_Cyan


                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & reportDate & ";" & value & ";" & Spl_Max_40 & ";" & tonerTotalInk & ";" & tonerSerialNumberDesc & ";" & tonerSlot & ";" & tonerDesc & ";" & tonerValue & ";" & tonerColor)

                ' The count passed here is the same one written into the detail line above, so the
                ' stored record and the line agree.
                SaveSupplyLevel(_deviceName, _deviceSerial, reportDate, agentSysDescrValue, agentUptimeValue, value, tonerDesc, tonerColor, tonerTotalInk, Spl_Max_40, tonerSerialNumberDesc, tonerValue)

            Catch

            End Try

            ' Magenta toner on suffix .4, otherwise the same as the cyan block.
            Try

                Dim tonerTotalInk As String = String.Empty

                Dim tonerSerialNumberDesc As String = String.Empty

                Dim tonerSlot As String = String.Empty

                Dim tonerDesc As String = String.Empty

                Dim tonerValue As Integer = 0

                Dim tonerColor As String = String.Empty


                tonerTotalInk = QueryValueText(deviceIp, community, snmpVersion, "1.3.6.1.2.1.43.11.1.1.7.1.4")

                tonerSerialNumberDesc = _dh.Spl_Serial_Doc

                tonerSlot = "1"

                tonerDesc = _dh.Toner

                tonerValue = QueryValueInt(deviceIp, community, snmpVersion, "1.3.6.1.2.1.43.11.1.1.9.1.4") / QueryValueInt(deviceIp, community, snmpVersion, "1.3.6.1.2.1.43.11.1.1.8.1.4") * 100

                tonerColor = _dh.Color_Magenta


                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & reportDate & ";" & value & ";" & Spl_Max_40 & ";" & tonerTotalInk & ";" & tonerSerialNumberDesc & ";" & tonerSlot & ";" & tonerDesc & ";" & tonerValue & ";" & tonerColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, reportDate, agentSysDescrValue, agentUptimeValue, value, tonerDesc, tonerColor, tonerTotalInk, Spl_Max_40, tonerSerialNumberDesc, tonerValue)

            Catch

            End Try

            ' Yellow toner on suffix .5.
            Try

                Dim tonerTotalInk As String = String.Empty

                Dim tonerSerialNumberDesc As String = String.Empty

                Dim tonerSlot As String = String.Empty

                Dim tonerDesc As String = String.Empty

                Dim tonerValue As Integer = 0

                Dim tonerColor As String = String.Empty


                tonerTotalInk = QueryValueText(deviceIp, community, snmpVersion, "1.3.6.1.2.1.43.11.1.1.7.1.5")

                tonerSerialNumberDesc = _dh.Spl_Serial_Doc

                tonerSlot = "1"

                tonerDesc = _dh.Toner

                tonerValue = QueryValueInt(deviceIp, community, snmpVersion, "1.3.6.1.2.1.43.11.1.1.9.1.5") / QueryValueInt(deviceIp, community, snmpVersion, "1.3.6.1.2.1.43.11.1.1.8.1.5") * 100

                tonerColor = _dh.Color_Yellow


                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & reportDate & ";" & value & ";" & Spl_Max_40 & ";" & tonerTotalInk & ";" & tonerSerialNumberDesc & ";" & tonerSlot & ";" & tonerDesc & ";" & tonerValue & ";" & tonerColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, reportDate, agentSysDescrValue, agentUptimeValue, value, tonerDesc, tonerColor, tonerTotalInk, Spl_Max_40, tonerSerialNumberDesc, tonerValue)

            Catch

            End Try

            ' Drum blocks use _dh.Drum_Photoconductor as the supply name. This black one carries
            ' Spl_Max_Total like the black toner.
            Try

                Dim tonerTotalInk As String = String.Empty

                Dim tonerSerialNumberDesc As String = String.Empty

                Dim tonerSlot As String = String.Empty

                Dim tonerDesc As String = String.Empty

                Dim tonerValue As Integer = 0

                Dim tonerColor As String = String.Empty


                tonerTotalInk = QueryValueText(deviceIp, community, snmpVersion, "1.3.6.1.2.1.43.11.1.1.7.1.6")

                tonerSerialNumberDesc = _dh.Spl_Serial_Doc

                tonerSlot = "1"

                tonerDesc = _dh.Drum_Photoconductor

                ' Drums keep the plain level-over-maximum percentage, unlike the belt and fuser
                ' below.
                tonerValue = QueryValueInt(deviceIp, community, snmpVersion, "1.3.6.1.2.1.43.11.1.1.9.1.6") / QueryValueInt(deviceIp, community, snmpVersion, "1.3.6.1.2.1.43.11.1.1.8.1.6") * 100

                tonerColor = _dh.Color_Black


                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & reportDate & ";" & value & ";" & Spl_Max_Total & ";" & tonerTotalInk & ";" & tonerSerialNumberDesc & ";" & tonerSlot & ";" & tonerDesc & ";" & tonerValue & ";" & tonerColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, reportDate, agentSysDescrValue, agentUptimeValue, value, tonerDesc, tonerColor, tonerTotalInk, Spl_Max_Total, tonerSerialNumberDesc, tonerValue)

            Catch

            End Try

            ' Cyan drum on suffix .7.
            Try

                Dim tonerTotalInk As String = String.Empty

                Dim tonerSerialNumberDesc As String = String.Empty

                Dim tonerSlot As String = String.Empty

                Dim tonerDesc As String = String.Empty

                Dim tonerValue As Integer = 0

                Dim tonerColor As String = String.Empty


                tonerTotalInk = QueryValueText(deviceIp, community, snmpVersion, "1.3.6.1.2.1.43.11.1.1.7.1.7")

                tonerSerialNumberDesc = _dh.Spl_Serial_Doc

                tonerSlot = "1"

                tonerDesc = _dh.Drum_Photoconductor

                tonerValue = QueryValueInt(deviceIp, community, snmpVersion, "1.3.6.1.2.1.43.11.1.1.9.1.7") / QueryValueInt(deviceIp, community, snmpVersion, "1.3.6.1.2.1.43.11.1.1.8.1.7") * 100

                tonerColor = _dh.Color_Cyan


                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & reportDate & ";" & value & ";" & Spl_Max_40 & ";" & tonerTotalInk & ";" & tonerSerialNumberDesc & ";" & tonerSlot & ";" & tonerDesc & ";" & tonerValue & ";" & tonerColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, reportDate, agentSysDescrValue, agentUptimeValue, value, tonerDesc, tonerColor, tonerTotalInk, Spl_Max_40, tonerSerialNumberDesc, tonerValue)

            Catch

            End Try

            ' Magenta drum on suffix .8.
            Try

                Dim tonerTotalInk As String = String.Empty

                Dim tonerSerialNumberDesc As String = String.Empty

                Dim tonerSlot As String = String.Empty

                Dim tonerDesc As String = String.Empty

                Dim tonerValue As Integer = 0

                Dim tonerColor As String = String.Empty


                tonerTotalInk = QueryValueText(deviceIp, community, snmpVersion, "1.3.6.1.2.1.43.11.1.1.7.1.8")

                tonerSerialNumberDesc = _dh.Spl_Serial_Doc

                tonerSlot = "1"

                tonerDesc = _dh.Drum_Photoconductor

                tonerValue = QueryValueInt(deviceIp, community, snmpVersion, "1.3.6.1.2.1.43.11.1.1.9.1.8") / QueryValueInt(deviceIp, community, snmpVersion, "1.3.6.1.2.1.43.11.1.1.8.1.8") * 100

                tonerColor = _dh.Color_Magenta


                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & reportDate & ";" & value & ";" & Spl_Max_40 & ";" & tonerTotalInk & ";" & tonerSerialNumberDesc & ";" & tonerSlot & ";" & tonerDesc & ";" & tonerValue & ";" & tonerColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, reportDate, agentSysDescrValue, agentUptimeValue, value, tonerDesc, tonerColor, tonerTotalInk, Spl_Max_40, tonerSerialNumberDesc, tonerValue)

            Catch

            End Try

            ' Yellow drum on suffix .9.
            Try

                Dim tonerTotalInk As String = String.Empty

                Dim tonerSerialNumberDesc As String = String.Empty

                Dim tonerSlot As String = String.Empty

                Dim tonerDesc As String = String.Empty

                Dim tonerValue As Integer = 0

                Dim tonerColor As String = String.Empty


                tonerTotalInk = QueryValueText(deviceIp, community, snmpVersion, "1.3.6.1.2.1.43.11.1.1.7.1.9")

                tonerSerialNumberDesc = _dh.Spl_Serial_Doc

                tonerSlot = "1"

                tonerDesc = _dh.Drum_Photoconductor

                tonerValue = QueryValueInt(deviceIp, community, snmpVersion, "1.3.6.1.2.1.43.11.1.1.9.1.9") / QueryValueInt(deviceIp, community, snmpVersion, "1.3.6.1.2.1.43.11.1.1.8.1.9") * 100

                tonerColor = _dh.Color_Yellow


                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & reportDate & ";" & value & ";" & Spl_Max_40 & ";" & tonerTotalInk & ";" & tonerSerialNumberDesc & ";" & tonerSlot & ";" & tonerDesc & ";" & tonerValue & ";" & tonerColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, reportDate, agentSysDescrValue, agentUptimeValue, value, tonerDesc, tonerColor, tonerTotalInk, Spl_Max_40, tonerSerialNumberDesc, tonerValue)

            Catch

            End Try

            Try

                Dim tonerTotalInk As String = String.Empty

                Dim tonerSerialNumberDesc As String = String.Empty

                Dim tonerSlot As String = String.Empty

                Dim tonerDesc As String = String.Empty

                Dim tonerValue As Integer = 0

                Dim tonerColor As String = String.Empty


                tonerTotalInk = QueryValueText(deviceIp, community, snmpVersion, "1.3.6.1.2.1.43.11.1.1.7.1.11")

                tonerSerialNumberDesc = _dh.Spl_Serial_Doc

                tonerSlot = "1"

                tonerDesc = _dh.Belt

                ' Division and multiplication bind before the subtraction, so the stored figure is
                ' the complement of the ratio. A level of 30 with a maximum of 200 gives 100 - 15
                ' = 85. A zero maximum still fails on the Integer conversion and skips the belt.
                tonerValue = 100 - QueryValueInt(deviceIp, community, snmpVersion, "1.3.6.1.2.1.43.11.1.1.9.1.11") / QueryValueInt(deviceIp, community, snmpVersion, "1.3.6.1.2.1.43.11.1.1.8.1.11") * 100

                ' Belt and fuser both use _dh.Color_Na as their colour.
                tonerColor = _dh.Color_Na


                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & reportDate & ";" & value & ";" & Spl_Max_Total & ";" & tonerTotalInk & ";" & tonerSerialNumberDesc & ";" & tonerSlot & ";" & tonerDesc & ";" & tonerValue & ";" & tonerColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, reportDate, agentSysDescrValue, agentUptimeValue, value, tonerDesc, tonerColor, tonerTotalInk, Spl_Max_Total, tonerSerialNumberDesc, tonerValue)

            Catch

            End Try

            Try

                Dim tonerTotalInk As String = String.Empty

                Dim tonerSerialNumberDesc As String = String.Empty

                Dim tonerSlot As String = String.Empty

                Dim tonerDesc As String = String.Empty

                Dim tonerValue As Integer = 0

                Dim tonerColor As String = String.Empty


                tonerTotalInk = QueryValueText(deviceIp, community, snmpVersion, "1.3.6.1.2.1.43.11.1.1.7.1.13")

                tonerSerialNumberDesc = _dh.Spl_Serial_Doc

                tonerSlot = "1"

                tonerDesc = _dh.Fuser

                ' Same inverted formula as the belt, on suffix .13.
                tonerValue = 100 - QueryValueInt(deviceIp, community, snmpVersion, "1.3.6.1.2.1.43.11.1.1.9.1.13") / QueryValueInt(deviceIp, community, snmpVersion, "1.3.6.1.2.1.43.11.1.1.8.1.13") * 100

                tonerColor = _dh.Color_Na


                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & reportDate & ";" & value & ";" & Spl_Max_Total & ";" & tonerTotalInk & ";" & tonerSerialNumberDesc & ";" & tonerSlot & ";" & tonerDesc & ";" & tonerValue & ";" & tonerColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, reportDate, agentSysDescrValue, agentUptimeValue, value, tonerDesc, tonerColor, tonerTotalInk, Spl_Max_Total, tonerSerialNumberDesc, tonerValue)

            Catch

            End Try

            ' Alerts and events sit outside the inner Try blocks. A SnmpException here goes to the
            ' outer Catch and skips WriteXMLData and SaveInventoryReport, and any other exception leaves the
            ' method.
            Alertas = GetDeviceAlerts(deviceIp, community, snmpVersion)

            ' Eventos comes from the separate _deviceEvents object and receives value, the device
            ' identity and Spl_Max_Total from the first Get, so it needs that Get to have
            ' succeeded.
            Eventos = _deviceEvents.GetDeviceAlerts(deviceIp, community, snmpVersion, value, _deviceName, _
                _deviceSerial, Spl_Max_Total)

            ' WriteXMLData runs before SaveInventoryReport, so a failure while writing the XML also skips SaveInventoryReport.
            ' Either failure is written to _errorLog and flushed by GravaLogError.
            Try

                WriteXMLData(deviceIp, community, snmpVersion, agentUptimeValue, agentSysDescrValue, value, datetime1)

                ' input9 (index 9) goes before input2 (index 2), and input1 (index 1) comes after
                ' deviceIp. Keep this order in step with SaveInventoryReport's parameter list.
                SaveInventoryReport(_deviceName, _deviceSerial, datetime1, agentUptimeValue, agentSysDescrValue, value, input9, input2, type, spl_Serial, spl_Desc, _
                    deviceIp, input1, agentSysDescr, agentUptime)

            Catch E As Exception

                _errorLog.Add("---------------------------------------------------------------------")

                ' Each line is stamped by its own DateTime.Now call, so the stamps within one
                ' error block can differ by a second.
                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss") + _
                    ": Erro em Log Espelho. Gravar todos os registros até a ocorrência do erro.")

                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss") + _
                    ": Device IP: " + deviceIp)

                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss") + _
                    ": Device IP: " + E.Message)

                _errorLog.Add("---------------------------------------------------------------------")

                ' GravaLogError is called only from this Catch, so a run with no failure adds
                ' nothing to _errorLog here.
                GravaLogError()

            End Try

        Catch e As SnmpSharpNet.SnmpException

            ' An SnmpException is written only to the trace log, not to _errorLog, and no XML or
            ' inventory report is written. Lines already added to _reportLines and _detailLines
            ' stay for the caller.
            _logger.TraceLog("2", "Erro: " + e.Message)

        End Try


    End Sub

#End Region


End Class
