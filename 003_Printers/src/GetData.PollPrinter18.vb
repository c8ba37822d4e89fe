' Polls one printer over SNMP, collects its identity, status, page counters and four cartridge
' levels, reads further level figures from the device's web page, then records everything through
' the class's report, supply, alert, XML and inventory routines. PollPrinter18 fills the shared
' _reportLines and _detailLines lists after clearing them, so they hold only the current host's
' lines when the later routines run. Each stage after the SNMP request has its own Try, so a
' failure there is logged through _errorLog and GravaLogError and later stages still run. An
' SnmpException anywhere in the method is caught by the outer handler instead.
Imports System.Management
Imports System.Net.Sockets
Imports SnmpSharpNet
Imports System.Data.SqlClient

Imports System.Xml
Imports System.Text
Imports TorneRo.Resources.Library

Partial Public Class GetData

    Private Sub PollPrinter18(ByVal as_host As String, ByVal by_community As String, ByVal do_versao As String, ByVal if_debug As Boolean)
        Try
            Dim ob_report As Object
            Dim pdu As Pdu
            Dim Model, devst_tsSystemMonitoring, CartTag As String
            Dim CartNivelAtual As Integer
            Dim CorNome, CartUnid, CartNomeCor, CartDesc As String
            Dim it_PagePrintTotal As Integer
            Dim devst_SerialNumber, devst_PrinterStatus2, devst_PrinterStatus3 As String
            Dim ob_StatusCode() As String
            Dim devst_PrinterStatus1 As String
            Dim parameters As AgentParameters
            Dim Date_ As String
            Dim it_PagesPrinted As Integer
            Dim selected As String
            ' The community string is wrapped as an OctetString because AgentParameters takes it
            ' in that form.
            Dim ipham As OctetString = New OctetString(by_community)
            parameters = New AgentParameters(ipham)
            ' srSQL and dateStartDate are only passed through to SaveInventoryReport at the end.
            Dim srSQL As String = ResourceStrings.GetString(82443000)
            Dim dateStartDate As String = ResourceStrings.GetString(82437233)

            ' Two timestamps in different formats: the first goes into every report and detail
            ' line and the XML, the second only into SaveSupplyLevel.
            devst_tsSystemMonitoring = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            Date_ = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            _detailLines.Clear()

            ' Matching is case- and space-insensitive, so " v2" selects V2. The packet created in
            ' each branch is replaced by the reply at the request below, so the branches matter
            ' mainly for parameters.Version; any other value leaves the version as AgentParameters
            ' set it.
            selected = do_versao.ToUpper.Trim
            Select Case selected

                Case "V1" : parameters.Version = SnmpVersion.Ver1
                    ob_report = New SnmpV1Packet()
                Case "V2" : parameters.Version = SnmpVersion.Ver2
                    ob_report = New SnmpV2Packet()
                Case "V3" : parameters.Version = SnmpVersion.Ver3
                    ob_report = New SnmpV3Packet()

            End Select

            Dim agent As IpAddress = New IpAddress(as_host)
            ' Targets UDP port 161 with a 2000 ms timeout and one retry.
            Dim target As UdpTarget = New UdpTarget(CType(agent, System.Net.IPAddress), 161, 2000, 1)
            pdu = New Pdu(PduType.Get)

            ' The nineteen variables are read back by position (0 to 18) in the order they are
            ' added here, so inserting, removing or reordering one shifts every index used below.
            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82439233))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82331539))
            pdu.VbList.Add(ResourceStrings.GetString(82331496))
            pdu.VbList.Add(ResourceStrings.GetString(82397990))
            pdu.VbList.Add(ResourceStrings.GetString(82398015))
            pdu.VbList.Add(ResourceStrings.GetString(82331459))
            pdu.VbList.Add(ResourceStrings.GetString(82331421))
            pdu.VbList.Add(ResourceStrings.GetString(82335991))
            pdu.VbList.Add(ResourceStrings.GetString(82439468))
            pdu.VbList.Add(ResourceStrings.GetString(82439906))
            pdu.VbList.Add(ResourceStrings.GetString(82439879))
            pdu.VbList.Add(ResourceStrings.GetString(82439805))
            pdu.VbList.Add(ResourceStrings.GetString(82439774))
            pdu.VbList.Add(ResourceStrings.GetString(82439700))
            pdu.VbList.Add(ResourceStrings.GetString(82398913))
            pdu.VbList.Add(ResourceStrings.GetString(82398855))

            'Configuração Protocolo SNMP ...
            '----------------------------------------------------

            Try
                ' The Finally closes the UDP socket even when Request throws; an SnmpException
                ' from the request then reaches the outer handler.
                ob_report = target.Request(pdu, parameters)
            Finally
                target.Close()
            End Try

            ' Indices 0 to 3 give the serial number, two raw status values and the code mapped
            ' into devst_PrinterStatus3 below; devst_PrinterStatus2 is a fixed resource text, not
            ' a reply value.
            devst_SerialNumber = ob_report.Pdu.VbList(0).Value.ToString
            devst_PrinterStatus2 = ResourceStrings.GetString(82433320)
            Dim PrinterStatValue As String = ob_report.Pdu.VbList(1).Value.ToString
            Dim PresentStatus_Orig As String = ob_report.Pdu.VbList(2).Value.ToString
            devst_PrinterStatus3 = String.Empty
            devst_PrinterStatus1 = ob_report.Pdu.VbList(3).Value.ToString
            ' Translates the reported status code into a description; a code matching none of the
            ' five cases leaves devst_PrinterStatus3 empty.
            Select Case devst_PrinterStatus1

                Case ResourceStrings.GetString(82437027)
                    devst_PrinterStatus3 = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)
                    devst_PrinterStatus3 = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)
                    devst_PrinterStatus3 = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)
                    devst_PrinterStatus3 = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)
                    devst_PrinterStatus3 = ResourceStrings.GetString(82436943)

            End Select

            Model = ob_report.Pdu.VbList(4).Value.ToString
            Dim CartuchoCodigo As String = ob_report.Pdu.VbList(5).Value.ToString
            ' Both cartridge fields have a resource-defined substring removed before HexToString
            ' turns them into text.
            Dim CartuchoDescricao As String = HexToString(ob_report.Pdu.VbList(6).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim CartuchoCores As String = HexToString(ob_report.Pdu.VbList(7).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' The three counters are converted with CInt, so a non-numeric reply throws
            ' InvalidCastException, which the outer handler, catching only SnmpException, does not
            ' take, and it leaves the method.
            it_PagePrintTotal = CInt(ob_report.Pdu.VbList(8).Value.ToString())
            Dim it_PageCount As Integer = CInt(ob_report.Pdu.VbList(9).Value.ToString())
            it_PagesPrinted = CInt(ob_report.Pdu.VbList(10).Value.ToString())

            ' The three counter lines differ only in the resource text placed between the model
            ' and the number.
            _reportLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & devst_tsSystemMonitoring & vbTab & Model & ResourceStrings.GetString(82436922) & it_PagePrintTotal)
            _reportLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & devst_tsSystemMonitoring & vbTab & Model & ResourceStrings.GetString(82443894) & it_PageCount)
            _reportLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & devst_tsSystemMonitoring & vbTab & Model & ResourceStrings.GetString(82443870) & it_PagesPrinted)

            Try

                'Nivel dos Cartuchos ...
                '-------------------------------------------------
                CartTag = String.Empty
                CartUnid = String.Empty
                CartNomeCor = String.Empty
                ' CartUnid and CartNomeCor stay empty and CartDesc keeps the same cartridge text
                ' for all four colours; only the tag, level and colour name change per cartridge.
                CartDesc = _dh.Ink_Cartridge

                CartNivelAtual = 0
                CorNome = String.Empty

                ' Cartridges come in tag/level pairs at indices 11/12 (black), 13/14 (cyan), 15/16
                ' (magenta) and 17/18 (yellow).
                CartTag = ob_report.Pdu.VbList(11).Value.ToString()

                CartNivelAtual = CInt(ob_report.Pdu.VbList(12).Value.ToString())
                CorNome = _dh.Color_Black
                CartNomeCor = String.Empty

                _detailLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & devst_tsSystemMonitoring & vbTab & Model & vbTab & it_PagePrintTotal & vbTab & CartTag & vbTab & CartUnid & vbTab & CartNomeCor & vbTab & CartDesc & vbTab & CartNivelAtual & vbTab & CorNome)

                ' Each colour writes its detail line and saves its level before the next pair is
                ' read, so a failure at, say, the magenta level keeps black and cyan saved and
                ' skips magenta and yellow.
                SaveSupplyLevel(_deviceName, _deviceSerial, Date_, devst_SerialNumber, devst_PrinterStatus2, Model, CartDesc, CorNome, CartTag, it_PagePrintTotal, CartUnid, CartNivelAtual)
                CartTag = ob_report.Pdu.VbList(13).Value.ToString()
                CartNivelAtual = CInt(ob_report.Pdu.VbList(14).Value.ToString())
                CorNome = _dh.Color_Cyan
                CartNomeCor = String.Empty
                _detailLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & devst_tsSystemMonitoring & vbTab & Model & vbTab & it_PagePrintTotal & vbTab & CartTag & vbTab & CartUnid & vbTab & CartNomeCor & vbTab & CartDesc & vbTab & CartNivelAtual & vbTab & CorNome)

                SaveSupplyLevel(_deviceName, _deviceSerial, Date_, devst_SerialNumber, devst_PrinterStatus2, Model, CartDesc, CorNome, CartTag, it_PagesPrinted, CartUnid, CartNivelAtual)
                CartTag = ob_report.Pdu.VbList(15).Value.ToString()
                CartNivelAtual = CInt(ob_report.Pdu.VbList(16).Value.ToString())
                CorNome = _dh.Color_Magenta
                CartNomeCor = String.Empty
                _detailLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & devst_tsSystemMonitoring & vbTab & Model & vbTab & it_PagePrintTotal & vbTab & CartTag & vbTab & CartUnid & vbTab & CartNomeCor & vbTab & CartDesc & vbTab & CartNivelAtual & vbTab & CorNome)

                SaveSupplyLevel(_deviceName, _deviceSerial, Date_, devst_SerialNumber, devst_PrinterStatus2, Model, CartDesc, CorNome, CartTag, it_PagesPrinted, CartUnid, CartNivelAtual)
                CartTag = ob_report.Pdu.VbList(17).Value.ToString()
                CartNivelAtual = CInt(ob_report.Pdu.VbList(18).Value.ToString())
                CorNome = _dh.Color_Yellow
                CartNomeCor = String.Empty
                _detailLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & devst_tsSystemMonitoring & vbTab & Model & vbTab & it_PagePrintTotal & vbTab & CartTag & vbTab & CartUnid & vbTab & CartNomeCor & vbTab & CartDesc & vbTab & CartNivelAtual & vbTab & CorNome)

                SaveSupplyLevel(_deviceName, _deviceSerial, Date_, devst_SerialNumber, devst_PrinterStatus2, Model, CartDesc, CorNome, CartTag, it_PagesPrinted, CartUnid, CartNivelAtual)

            Catch ex As Exception
                ' The log entry is a block of five lines: a separator, the block label, the host
                ' and the exception message, each timestamped in the report format, then the
                ' separator again; GravaLogError then writes the collected entries.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + " - Bloco SNMP PAGES")
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + " - " + as_host)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + " - " + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Try
                ' Fetches the device status page with the fixed "hp" argument and splits the
                ' response into lines; the level figures are taken purely by position from entries
                ' 39 to 44.
                ob_StatusCode = Web_Request("http://" + as_host + "/hp/device/webAccess/hp/scripts/symHealth.htm?optionId=502", "hp").ToString().Split(vbCrLf)


                Dim black As Integer = CInt(ob_StatusCode(39))
                Dim cyan As Integer = CInt(ob_StatusCode(40))
                Dim magenta As Integer = CInt(ob_StatusCode(41))
                Dim yellow As Integer = CInt(ob_StatusCode(42))
                ' Grey is the sum of two entries: if entry 43 is "20" and entry 44 is "15", grey
                ' is 35.
                Dim grey As Integer = CInt(ob_StatusCode(43)) + CInt(ob_StatusCode(44))

                ' These lines are added only after all five values parse, so a short page or a
                ' non-numeric entry adds none of them and is logged under this block's label
                ' instead.
                _reportLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & devst_tsSystemMonitoring & vbTab & Model & vbTab & "Black" & vbTab & black)
                _reportLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & devst_tsSystemMonitoring & vbTab & Model & vbTab & "Cyan" & vbTab & cyan)
                _reportLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & devst_tsSystemMonitoring & vbTab & Model & vbTab & "Magenta" & vbTab & magenta)
                _reportLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & devst_tsSystemMonitoring & vbTab & Model & vbTab & "Yellow" & vbTab & yellow)
                _reportLines.Add(_deviceName & vbTab & _deviceSerial & vbTab & devst_tsSystemMonitoring & vbTab & Model & vbTab & "Grey" & vbTab & grey)


            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + " - Bloco SNMP NIVELCARTUCHO")
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + " - " + as_host)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + " - " + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

            ' Alert and event collection sit outside any inner Try, so only an SnmpException from
            ' them is handled here; other exceptions leave the method.
            Alertas = GetDeviceAlerts(as_host, by_community, do_versao)
            ' The event call also receives the model, device name, serial and it_PagePrintTotal
            ' read above.
            Eventos = _deviceEvents.GetDeviceAlerts(as_host, by_community, do_versao, Model, _deviceName, _deviceSerial, it_PagePrintTotal)

            Try


                ' WriteXMLData runs first; if it throws, SaveInventoryReport is skipped and the
                ' failure is logged under the XML block label.
                WriteXMLData(as_host, by_community, do_versao, devst_PrinterStatus2, devst_SerialNumber, Model, devst_tsSystemMonitoring)

                ' Receives both raw status values, the mapped description and the decoded
                ' cartridge texts, along with the host and the two resource values read at the
                ' start.
                SaveInventoryReport(_deviceName, _deviceSerial, devst_tsSystemMonitoring, devst_PrinterStatus2, devst_SerialNumber, Model, CartuchoCodigo, PresentStatus_Orig, devst_PrinterStatus3, CartuchoDescricao, CartuchoCores, as_host, PrinterStatValue, srSQL, dateStartDate)
            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + " - Bloco SNMP XML")
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + " - " + as_host)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + " - " + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

        Catch snmpE As SnmpException

            ' Reached when SNMP fails outside the inner handlers, typically a request timeout or
            ' error reply; nothing is recorded for the host except this log block.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + " - Bloco SNMP")
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + " - " + as_host)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) + " - " + snmpE.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()
        End Try

    End Sub

End Class
