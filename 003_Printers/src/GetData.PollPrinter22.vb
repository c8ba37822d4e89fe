' Polls one printer over SNMP and records its counters, supply levels, status and inventory. A
' single Get request carries nineteen OIDs, and the replies are read back by position into report
' lines (_reportLines) and supply detail lines (_detailLines). Each supply level is also stored
' through SaveSupplyLevel. Extra counters come from QueryValueText, and a status page comes from
' Web_Request. Each later stage has its own Try that logs to _errorLog and calls GravaLogError, so
' one failing stage does not stop the stages after it.
Imports System.Data.OleDb
Imports System.Text
Partial Public Class GetData

#Region "Dw900"
    ''' <summary>
    ''' Password is used as the SNMP community string through OctetString and AgentParameters.
    ''' Version chooses the SNMP version and the packet type. The device name and serial in every
    ''' output line come from the instance fields _deviceName and _deviceSerial, not from the
    ''' parameters.
    ''' </summary>
    Private Sub PollPrinter22(ByVal IpAddress As String, ByVal Password As String, ByVal Version As String, ByVal UseColor As Boolean)
        Try
            ' Declared as Object so it can hold any of the three packet types and then the
            ' response returned by Request. Every later result.Pdu access is therefore late-bound.
            ' If Version matches no Case, result stays Nothing until Request assigns it.
            Dim result As Object
            'Cria objetos
            Dim securityParam As New SnmpSharpNet.OctetString(Password)
            Dim snmpParam As New SnmpSharpNet.AgentParameters(securityParam)
            '
            Dim FUNIT_INIT As String = ResourceStrings.GetString(82443000)
            Dim FUNIT_TERM As String = ResourceStrings.GetString(82437233)
            '
            Dim sDtLocal As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim sHrLocal As String = Format(Date.Now, ResourceStrings.GetString(82413824))
            '
            _reportLines.Clear()
            _detailLines.Clear()

            ' Trimming and upper-casing the version means surrounding spaces and letter case in
            ' the setting do not affect the match.
            Select Case Version.ToUpper().Trim()

                Case ResourceStrings.GetString(82414588)
                    snmpParam.Version = SnmpSharpNet.SnmpVersion.Ver1
                    result = New SnmpSharpNet.SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    snmpParam.Version = SnmpSharpNet.SnmpVersion.Ver2
                    result = New SnmpSharpNet.SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    snmpParam.Version = SnmpSharpNet.SnmpVersion.Ver3
                    result = New SnmpSharpNet.SnmpV3Packet()
            End Select
            '

            Dim address As New SnmpSharpNet.IpAddress(IpAddress)
            ' SnmpSharpNet UdpTarget takes the agent address, port 161, a timeout of 2000 ms and 1
            ' retry. The explicit CType uses the library's conversion from its own IpAddress type
            ' to System.Net.IPAddress.
            Dim Target As New SnmpSharpNet.UdpTarget(CType(address, System.Net.IPAddress), 161, 2000, 1)
            Dim pdu As New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            ' The order of these nineteen Adds sets the VbList indexes read below. 0 is firmware,
            ' 1 is device id, 2 is description, 3 is status code, 4 is model, 5 is name, 6 and 7
            ' are hex values, and 8 to 10 are counters. Then come four name and level pairs at
            ' 11/12, 13/14, 15/16 and 17/18. Inserting or moving one OID shifts every later read.
            pdu.VbList.Add(ResourceStrings.GetString(82386066))
            pdu.VbList.Add(ResourceStrings.GetString(82439233))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82331539))
            pdu.VbList.Add(ResourceStrings.GetString(82336500))
            pdu.VbList.Add(ResourceStrings.GetString(82397990))
            pdu.VbList.Add(ResourceStrings.GetString(82398015))
            pdu.VbList.Add(ResourceStrings.GetString(82439498))
            pdu.VbList.Add(ResourceStrings.GetString(82331421))
            pdu.VbList.Add(ResourceStrings.GetString(82335991))
            pdu.VbList.Add(ResourceStrings.GetString(82442369))
            pdu.VbList.Add(ResourceStrings.GetString(82442309))
            pdu.VbList.Add(ResourceStrings.GetString(82442279))
            pdu.VbList.Add(ResourceStrings.GetString(82442715))
            pdu.VbList.Add(ResourceStrings.GetString(82437954))
            pdu.VbList.Add(ResourceStrings.GetString(82437894))
            pdu.VbList.Add(ResourceStrings.GetString(82442932))
            pdu.VbList.Add(ResourceStrings.GetString(82442856))

            Try
                ' The Finally closes the UDP socket even when Request throws. An SnmpException
                ' from here goes to the outer Catch, and no report line is written.
                result = Target.Request(pdu, snmpParam)
            Finally
                Target.Close()
            End Try
            '
            Dim sfirmware As String = result.Pdu.VbList(0).Value.ToString()
            ' This value is a fixed resource string and is not taken from the SNMP reply, although
            ' it is saved later as if it were device data.
            Dim sNumserie As String = ResourceStrings.GetString(82433320)
            Dim sDeviceId As String = result.Pdu.VbList(1).Value.ToString()
            Dim sDeviceDescription As String = result.Pdu.VbList(2).Value.ToString()
            Dim sstatus As String = String.Empty
            Dim sStatusCode As String = result.Pdu.VbList(3).Value.ToString()

            ' Each matching status code is turned into a text label. Any other code leaves sstatus
            ' empty, and it is saved empty by SaveInventoryReport.
            Select Case sStatusCode
                Case ResourceStrings.GetString(82437027)
                    sstatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    sstatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    sstatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    sstatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    sstatus = ResourceStrings.GetString(82436943)
            End Select

            Dim sModelo As String = result.Pdu.VbList(4).Value.ToString()
            Dim sDeviceName As String = result.Pdu.VbList(5).Value.ToString()
            ' A resource-defined substring is removed from the raw value before HexToString
            ' converts the remaining text.
            Dim sHexValue1 As String = HexToString(result.Pdu.VbList(6).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim sHexValue2 As String = HexToString(result.Pdu.VbList(7).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            '
            Dim itotal As Integer = CInt(result.Pdu.VbList(8).Value.ToString())
            Dim icounter As Integer = CInt(result.Pdu.VbList(9).Value.ToString())
            Dim icolor As Integer = CInt(result.Pdu.VbList(10).Value.ToString())

            ' Each report line joins device name, serial, date and model with the same separator
            ' resource, then adds a key resource and the value. For example, itotal = 1500 makes
            ' the first line end with that key followed by "1500".
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + sDtLocal + ResourceStrings.GetString(82438990) + sModelo + ResourceStrings.GetString(82436922) + CStr(itotal))      'Chave
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + sDtLocal + ResourceStrings.GetString(82438990) + sModelo + ResourceStrings.GetString(82443894) + CStr(icounter))    'Chave
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + sDtLocal + ResourceStrings.GetString(82438990) + sModelo + ResourceStrings.GetString(82443870) + CStr(icolor))       'Chave

            ' Starts at 0, so the sum below builds on zero.
            Dim PrintTootal As Integer
            'totals
            Try
                ' Eight QueryValueText results are converted and added together. If any call or
                ' conversion fails, the bare Catch skips both lines that follow and writes nothing
                ' to the error log.
                PrintTootal = CInt(QueryValueText(IpAddress, Password, Version, ResourceStrings.GetString(82336409)))
                PrintTootal = PrintTootal + CInt(QueryValueText(IpAddress, Password, Version, ResourceStrings.GetString(82336368)))
                PrintTootal = PrintTootal + CInt(QueryValueText(IpAddress, Password, Version, ResourceStrings.GetString(82336331)))
                PrintTootal = PrintTootal + CInt(QueryValueText(IpAddress, Password, Version, ResourceStrings.GetString(82336290)))
                PrintTootal = PrintTootal + CInt(QueryValueText(IpAddress, Password, Version, ResourceStrings.GetString(82336765)))
                PrintTootal = PrintTootal + CInt(QueryValueText(IpAddress, Password, Version, ResourceStrings.GetString(82336724)))
                PrintTootal = PrintTootal + CInt(QueryValueText(IpAddress, Password, Version, ResourceStrings.GetString(82336687)))
                PrintTootal = PrintTootal + CInt(QueryValueText(IpAddress, Password, Version, ResourceStrings.GetString(82336646)))

                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + sDtLocal + ResourceStrings.GetString(82438990) + sModelo + ResourceStrings.GetString(82390617) + CStr(PrintTootal))  'Chave
                ' The second value is the difference between the device total and the summed
                ' counters. For example, itotal 10000 minus PrintTootal 7200 gives 2800.
                Dim icolor_calc As Integer = itotal - PrintTootal
                '
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + sDtLocal + ResourceStrings.GetString(82438990) + sModelo + ResourceStrings.GetString(82390642) + CStr(icolor_calc))  'Chave
            Catch

            End Try
            '
            'Linha Consumiveis
            Dim colorconsumivel As String
            Dim colormodelo As String
            Dim numserieerto As String
            Dim colorconsumivelrestantes As Integer
            Dim colorconsumivelhexcode As String
            Dim Cartridge As String
            Try
                colorconsumivel = String.Empty
                ' The document serial and cartridge come from _dh and are the same in all four
                ' supply lines.
                numserieerto = CStr(_dh.Spl_Serial_Doc)
                colormodelo = String.Empty
                Cartridge = _dh.Ink_Cartridge
                colorconsumivelrestantes = 0
                colorconsumivelhexcode = String.Empty

                ' The separator text is removed from the supply name because the detail line joins
                ' its fields with that same separator. Leaving it in would shift the columns.
                colorconsumivel = result.Pdu.VbList(11).Value.ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                colorconsumivelrestantes = CInt(result.Pdu.VbList(12).Value.ToString())
                colorconsumivelhexcode = _dh.Color_Black
                colormodelo = String.Empty

                ' Field order is name, serial, date, model, total, supply name, document serial,
                ' model, cartridge, remaining level and colour code. colormodelo is always empty,
                ' so that column is blank.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + sDtLocal + ResourceStrings.GetString(82438990) + sModelo + ResourceStrings.GetString(82438990) + CStr(itotal) + ResourceStrings.GetString(82438990) + colorconsumivel + ResourceStrings.GetString(82438990) + numserieerto + ResourceStrings.GetString(82438990) + colormodelo + ResourceStrings.GetString(82438990) + Cartridge + ResourceStrings.GetString(82438990) + CStr(colorconsumivelrestantes) + ResourceStrings.GetString(82438990) + colorconsumivelhexcode)
                '
                SaveSupplyLevel(_deviceName, _deviceSerial, sHrLocal, sfirmware, sNumserie, sModelo, _dh.Ink_Cartridge, _dh.Color_Black, colorconsumivel, itotal, numserieerto, colorconsumivelrestantes)
                '
                colorconsumivel = result.Pdu.VbList(13).Value.ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                ' The cyan pair is read from indexes 13 and 14. The black save above passes
                ' itotal, but this save and the magenta and yellow saves pass icolor.
                colorconsumivelrestantes = CInt(result.Pdu.VbList(14).Value.ToString())
                colorconsumivelhexcode = _dh.Color_Cyan
                colormodelo = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + sDtLocal + ResourceStrings.GetString(82438990) + sModelo + ResourceStrings.GetString(82438990) + CStr(itotal) + ResourceStrings.GetString(82438990) + colorconsumivel + ResourceStrings.GetString(82438990) + numserieerto + ResourceStrings.GetString(82438990) + colormodelo + ResourceStrings.GetString(82438990) + Cartridge + ResourceStrings.GetString(82438990) + CStr(colorconsumivelrestantes) + ResourceStrings.GetString(82438990) + colorconsumivelhexcode)
                '
                SaveSupplyLevel(_deviceName, _deviceSerial, sHrLocal, sfirmware, sNumserie, sModelo, _dh.Ink_Cartridge, _dh.Color_Cyan, colorconsumivel, icolor, numserieerto, colorconsumivelrestantes)
                '
                colorconsumivel = result.Pdu.VbList(15).Value.ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                ' The magenta pair is read from indexes 15 and 16.
                colorconsumivelrestantes = CInt(result.Pdu.VbList(16).Value.ToString())
                colorconsumivelhexcode = _dh.Color_Magenta
                colormodelo = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + sDtLocal + ResourceStrings.GetString(82438990) + sModelo + ResourceStrings.GetString(82438990) + CStr(itotal) + ResourceStrings.GetString(82438990) + colorconsumivel + ResourceStrings.GetString(82438990) + numserieerto + ResourceStrings.GetString(82438990) + colormodelo + ResourceStrings.GetString(82438990) + Cartridge + ResourceStrings.GetString(82438990) + CStr(colorconsumivelrestantes) + ResourceStrings.GetString(82438990) + colorconsumivelhexcode)
                '
                SaveSupplyLevel(_deviceName, _deviceSerial, sHrLocal, sfirmware, sNumserie, sModelo, _dh.Ink_Cartridge, _dh.Color_Magenta, colorconsumivel, icolor, numserieerto, colorconsumivelrestantes)
                '
                colorconsumivel = result.Pdu.VbList(17).Value.ToString().Replace(ResourceStrings.GetString(82438990), String.Empty)
                ' The yellow pair is read from indexes 17 and 18.
                colorconsumivelrestantes = CInt(result.Pdu.VbList(18).Value.ToString())
                colorconsumivelhexcode = _dh.Color_Yellow
                colormodelo = String.Empty

                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + sDtLocal + ResourceStrings.GetString(82438990) + sModelo + ResourceStrings.GetString(82438990) + CStr(itotal) + ResourceStrings.GetString(82438990) + colorconsumivel + ResourceStrings.GetString(82438990) + numserieerto + ResourceStrings.GetString(82438990) + colormodelo + ResourceStrings.GetString(82438990) + Cartridge + ResourceStrings.GetString(82438990) + CStr(colorconsumivelrestantes) + ResourceStrings.GetString(82438990) + colorconsumivelhexcode)
                '
                SaveSupplyLevel(_deviceName, _deviceSerial, sHrLocal, sfirmware, sNumserie, sModelo, _dh.Ink_Cartridge, _dh.Color_Yellow, colorconsumivel, icolor, numserieerto, colorconsumivelrestantes)
                '
            Catch ex As Exception
                ' If a supply fails part-way, the lines and saves already done for earlier colours
                ' are kept. The error block is a separator, a timestamped message, the IP, the
                ' exception text and a closing separator.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + IpAddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try
            'Status
            Try
                Dim gstatus As String()
                ' The status page address is built around the printer IP, and the response is
                ' split into lines for positional reads.
                gstatus = Web_Request(ResourceStrings.GetString(82389888) + IpAddress + ResourceStrings.GetString(82335791), ResourceStrings.GetString(82336252)).ToString().Split(vbCrLf)
                Dim status As Integer = 0
                For Each Value In gstatus
                    status += 1
                Next

                ' The value is the sum of entries 5 and 6, for example "120" and "30" giving 150.
                ' Fewer than seven entries or non-numeric text throws and is logged below.
                Dim gValor As Integer = CInt(gstatus(5)) + CInt(gstatus(6))
                _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + sDtLocal + ResourceStrings.GetString(82438990) + sModelo + ResourceStrings.GetString(82437485) + CStr(gValor))  'Chave

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82336118))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + IpAddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            '
            Alertas = GetDeviceAlerts(IpAddress, Password, Version)
            Eventos = _deviceEvents.GetDeviceAlerts(IpAddress, Password, Version, sModelo, _deviceName, _deviceSerial, itotal)

            '
            Try
                ' Both saves share one Try, so if WriteXMLData throws, SaveInventoryReport is not
                ' called.
                WriteXMLData(IpAddress, Password, Version, sNumserie, sfirmware, sModelo, sDtLocal)
                ' The inventory record collects every identity and status field gathered in this
                ' poll, including the fixed sNumserie and the FUNIT values read at the start.
                SaveInventoryReport(_deviceName, _deviceSerial, sDtLocal, sNumserie, sfirmware, sModelo, sDeviceName, sDeviceDescription, sstatus, sHexValue1, sHexValue2, IpAddress, sDeviceId, FUNIT_INIT, FUNIT_TERM)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + IpAddress)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try
            '
        Catch ex As SnmpSharpNet.SnmpException
            ' Only SnmpException is caught at this level. Other exception types raised outside the
            ' inner Try blocks leave the method and reach its caller.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + IpAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try
    End Sub
#End Region

End Class
