' Polls one printer over SNMP with a single Get request for seven OIDs, turns the answer into a
' report line, a toner detail line and a supply-level record, then writes XML and an inventory
' record. It also refreshes the Alertas and Eventos members for the same address. Shared state on
' the class is used throughout: _reportLines and _detailLines are rebuilt on each call, and
' _deviceName, _deviceSerial and _dh supply the fixed columns. The UDP target is always closed.
' Only SNMP exceptions are logged and stopped here; other parsing errors outside the inner Try
' blocks reach the caller.
Partial Public Class GetData

#Region " Variables Globales "

#End Region

#Region "Funciones de consulta de información desde dispositivos"

    ''' <summary>
    ''' fromAlert is not read in this body.
    ''' </summary>
    Private Sub PollDevice89(ByVal ipPrinter As String, ByVal snmpCommunity As String, ByVal snmpVersion As String, ByVal fromAlert As Boolean)

        Try

            Dim target As New SnmpSharpNet.OctetString(snmpCommunity)
            Dim agent_ As New SnmpSharpNet.AgentParameters(target)

            ' Both values come from the resource table and are passed unchanged to
            ' SaveInventoryReport.
            Dim extra_value_1 As String = ResourceStrings.GetString(82443000)
            Dim extra_value_2 As String = ResourceStrings.GetString(82437233)

            Dim result_ As Object
            ' There are two timestamps in different formats. fecha goes to the report and detail
            ' lines, the XML and the inventory record; fecha_m goes only to SaveSupplyLevel.
            Dim fecha As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim fecha_m As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Clearing here means the lists hold only this poll's lines, even when a later step
            ' throws.
            Me._reportLines.Clear()
            Me._detailLines.Clear()


            ' The version text is trimmed and upper-cased, then matched against three resource
            ' strings. If none match, no branch runs and agent_ keeps the version it was
            ' constructed with.
            Select Case snmpVersion.ToUpper.Trim


                Case ResourceStrings.GetString(82414588)

                    agent_.Version = SnmpSharpNet.SnmpVersion.Ver1
                    result_ = New SnmpSharpNet.SnmpV1Packet

                Case ResourceStrings.GetString(82414568)

                    agent_.Version = SnmpSharpNet.SnmpVersion.Ver2
                    result_ = New SnmpSharpNet.SnmpV2Packet

                Case ResourceStrings.GetString(82414564)

                    agent_.Version = SnmpSharpNet.SnmpVersion.Ver3
                    result_ = New SnmpSharpNet.SnmpV3Packet

            End Select


            Dim ip_ As New SnmpSharpNet.IpAddress(ipPrinter)
            ' The SnmpSharpNet UdpTarget arguments are port 161, a 2000 ms timeout and 1 retry.
            Dim target_ As New SnmpSharpNet.UdpTarget(ip_, 161, 2000, 1)
            Try
            Dim pdu_ As New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            pdu_.VbList.Add(ResourceStrings.GetString(82412659))
            pdu_.VbList.Add(ResourceStrings.GetString(82436163))
            pdu_.VbList.Add(ResourceStrings.GetString(82436187))
            pdu_.VbList.Add(ResourceStrings.GetString(82439498))
            pdu_.VbList.Add(ResourceStrings.GetString(82442369))
            pdu_.VbList.Add(ResourceStrings.GetString(82442339))
            pdu_.VbList.Add(ResourceStrings.GetString(82442309))

            ' The response replaces the packet object created in the Select above.
            result_ = target_.Request(pdu_, agent_)

            ' Each CallByName chain walks three response members whose names are in the resource
            ' table, passing an index to the middle one. The indexes used are 0 to 6, matching the
            ' seven OIDs requested. The value at index 0 is split on ';', and at least four fields
            ' are needed for array_(3) below.
            Dim array_() As String = CallByName(CallByName(CallByName(result_, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString.Split(";"c)
            ' These two are fixed labels from the resource table, not device data. The device
            ' values are serial_value and pdr_value.
            Dim serial_number As String = ResourceStrings.GetString(82354341)
            Dim pdr As String = ResourceStrings.GetString(82433409)
            Dim serial_value As String = CallByName(CallByName(CallByName(result_, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim pdr_value As String = CallByName(CallByName(CallByName(result_, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim printer_life_ As String = String.Empty

            Dim assetName As String = array_(3).Replace(ResourceStrings.GetString(82354312), String.Empty).Trim
            Dim system_name As String = array_(1).Replace(ResourceStrings.GetString(82354309), String.Empty).Trim

            ' The value at index 1 has a resource substring removed before HexToString converts
            ' it. Index 2 is handled the same way on the next line.
            Dim part_serial As String = HexToString(CallByName(CallByName(CallByName(result_, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim part_PDR As String = HexToString(CallByName(CallByName(CallByName(result_, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' The value must be numeric. Otherwise CInt throws an InvalidCastException, which is
            ' not an SnmpException and so leaves the method.
            Dim case_length As Integer = CInt(CallByName(CallByName(CallByName(result_, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            Me._reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & fecha & ResourceStrings.GetString(82438990) & assetName & ResourceStrings.GetString(82436922) & case_length)


            ' Any failure in the toner block is logged and skipped, so alerts, events, XML and
            ' inventory still run.
            Try

                'Toner

                Dim toner_ As String() = CallByName(CallByName(CallByName(result_, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString.Split(":"c)
                Dim toner_label As String = ResourceStrings.GetString(82391830)
                Dim toner_name As String = String.Empty

                Try
                    ' The name is the text after the first ':'. If there is no ':', the error is
                    ' swallowed and the name stays empty.
                    toner_name = toner_(1).Trim
                Catch
                End Try

                Dim PrintLifeKey As String = String.Empty
                Dim temp_str As String = Me._dh.Toner
                ' The percentage is value 6 divided by value 5, times 100, rounded by CInt. For
                ' example, 3000/12000 gives 25, and 1/8 gives 12.5, which rounds to 12 under
                ' banker's rounding. If value 5 is 0, the division gives Infinity or NaN, CInt
                ' throws, and the toner Catch logs it.
                Dim temp_int As Integer = CInt(CInt(CallByName(CallByName(CallByName(result_, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(result_, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
                Dim toner_color As String = Me._dh.Color_Black

                Call SaveSupplyLevel(Me._deviceName, Me._deviceSerial, fecha_m, serial_number, pdr, assetName, Me._dh.Toner, Me._dh.Color_Black, toner_label, case_length, toner_name, temp_int)

                ' PrintLifeKey is still empty here, so its column is blank.
                Me._detailLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & fecha & ResourceStrings.GetString(82438990) & assetName & ResourceStrings.GetString(82438990) & case_length & ResourceStrings.GetString(82438990) & toner_label & ResourceStrings.GetString(82438990) & toner_name & ResourceStrings.GetString(82438990) & PrintLifeKey & ResourceStrings.GetString(82438990) & temp_str & ResourceStrings.GetString(82438990) & temp_int & ResourceStrings.GetString(82438990) & toner_color)

            Catch ex As Exception
                Call Me._logger.TraceLog(ipPrinter, ResourceStrings.GetString(82357125))
                Call Me._logger.TraceLog(ipPrinter, ex.Message)
            End Try

            'Alertas
            Alertas = GetDeviceAlerts(ipPrinter, snmpCommunity, snmpVersion)


            'Eventos
            Eventos = Me._deviceEvents.GetDeviceAlerts(ipPrinter, snmpCommunity, snmpVersion, assetName, Me._deviceName, Me._deviceSerial, case_length)

            ' If WriteXMLData throws, SaveInventoryReport is skipped. Both failures are only
            ' logged.
            Try
                'Se escriben los datos recolectados en el XML
                Call WriteXMLData(ipPrinter, snmpCommunity, snmpVersion, pdr, serial_number, assetName, fecha)

                'Se insertan los datos recolectados en la base de datos
                Call SaveInventoryReport(Me._deviceName, Me._deviceSerial, fecha, pdr, serial_number, assetName, system_name, pdr_value, printer_life_, part_serial, part_PDR, ipPrinter, serial_value, extra_value_1, extra_value_2)
            Catch ex2 As Exception
                Call Me._logger.TraceLog(ipPrinter, ResourceStrings.GetString(82357094))
                Call Me._logger.TraceLog(ipPrinter, ex2.Message)
            End Try

            Finally
                ' This runs whether or not the request succeeded, and before the outer Catch sees
                ' any exception.
                target_.Close()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' Only SnmpException is caught here. Other errors, such as too few ';' fields,
            ' propagate after the target is closed.
            Call Me._logger.TraceLog(ipPrinter, ResourceStrings.GetString(82357053))
            Call Me._logger.TraceLog(ipPrinter, ex.Message)
        End Try

    End Sub

#End Region

End Class
