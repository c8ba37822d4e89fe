' Queries one network device over SNMP and through several web requests, turning the answers into
' separator-joined rows in the class's report and detail lists, then hands the gathered values to
' the XML writer and the inventory save. A single SNMP Get fetches eleven values. Counters from
' that reply become three report rows, one web page supplies four more counter rows, and six
' further pages supply four detail rows. Each web stage and the final save has its own Try, so a
' failure there writes a framed block to _errorLog, calls GravaLogError and lets the method
' continue. The outer handler catches only SnmpException, so any other error raised outside the
' inner blocks leaves the method.
Imports System.Net
Imports System.Text
Imports TorneRo.Resources.Library
Imports SnmpSharpNet
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Management
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Net.Sockets
Imports System.Net.Mail
Imports System.Security.Cryptography

Partial Public Class GetData

    ''' <summary>
    ''' ip must be text that SnmpSharpNet.IpAddress accepts. versao selects the SNMP version.
    ''' community is used both for this request and for the two alert lookups near the end.
    ''' </summary>
    Private Sub QueryDevice21(ByVal ip As String, ByVal community As String, ByVal versao As String, ByVal _addfolder As Boolean)

        Try

            Dim response As Object

            Dim Serial As String

            Dim data_Hour As String

            Dim requestPdu As Pdu

            Dim contador_paginas As String()

            Dim pag_total As Integer

            Dim alert_marca As String

            Dim tipo_impressora As String

            Dim param As AgentParameters

            Dim serial_info As String()

            Dim device_info As String()

            Dim formatter_info As String()

            Dim plataform_info As String()

            Dim firmware_info As String()

            Dim option_info As String()

            Dim ver As String

            Dim eqTipoImpr As String

            Dim brand As String

            ' The community text is wrapped as an OctetString because AgentParameters carries it
            ' in that form for every request made with param.
            Dim comm As OctetString = New OctetString(community)

            param = New AgentParameters(comm)

            ' Both values come only from resources and pass unchanged to SaveInventoryReport.
            ' Nothing else in this method reads them.
            Dim userpsw_new As String = ResourceStrings.GetString(82443000)

            Dim adminpsw_new As String = ResourceStrings.GetString(82437233)

            ' This timestamp is taken once, so every report and detail row from this call shares
            ' it. Error-log entries instead format a fresh Date.Now each time.
            data_Hour = Format(Date.Now, ResourceStrings.GetString(82439080))

            ' limpa arraylists

            _reportLines.Clear()

            ' Both lists are class fields cleared on each call, so after this method they hold
            ' only this device's rows. A stage that fails simply adds no rows, and nothing from an
            ' earlier device is left behind.
            _detailLines.Clear()

            ' The version text is upper-cased and trimmed, so letter case and surrounding spaces
            ' in versao do not affect which Case matches.
            ver = versao.ToUpper.Trim

            ' There is no Case Else. An unrecognised version leaves param.Version at the
            ' AgentParameters default and response as Nothing. The request below still runs either
            ' way and replaces response.
            Select Case ver

                Case ResourceStrings.GetString(82414588)

                    param.Version = SnmpVersion.Ver1

                    response = New SnmpV1Packet()

                Case ResourceStrings.GetString(82414568)

                    param.Version = SnmpVersion.Ver2

                    response = New SnmpV2Packet()

                Case ResourceStrings.GetString(82414564)

                    param.Version = SnmpVersion.Ver3

                    response = New SnmpV3Packet()

            End Select

            Dim ipaddr As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(ip)

            ' The target uses UDP port 161 with a 2000 ms timeout and one retry, and it is closed
            ' in the Finally below.
            Dim target As UdpTarget = New UdpTarget(ipaddr, 161, 2000, 1)

            ' A Get PDU is built, and each resource string added to VbList becomes one requested
            ' OID. All eleven go out in a single request.
            requestPdu = New Pdu(PduType.Get)

            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))

            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))

            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))

            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))

            requestPdu.VbList.Add(ResourceStrings.GetString(82368311))

            requestPdu.VbList.Add(ResourceStrings.GetString(82370789))

            requestPdu.VbList.Add(ResourceStrings.GetString(82436187))

            requestPdu.VbList.Add(ResourceStrings.GetString(82436163))

            requestPdu.VbList.Add(ResourceStrings.GetString(82439184))

            requestPdu.VbList.Add(ResourceStrings.GetString(82372839))

            requestPdu.VbList.Add(ResourceStrings.GetString(82372784))

            Try
                ' Request returns the reply packet, replacing the empty packet built in the
                ' Select. The Finally closes the target whether Request returns or throws.
                response = target.Request(requestPdu, param)
            Finally
                target.Close()
            End Try

            ' Each value read walks three late-bound property lookups on the reply, and the middle
            ' lookup takes an index. Indices 0 to 10 are read, one per entry added above, so
            ' reordering the Add calls changes which variable receives which value.
            eqTipoImpr = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString

            brand = ResourceStrings.GetString(82433432)

            ' The values at indices 1 and 2 are kept as plain text, with no hex conversion.
            Dim dataprint As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Dim status As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' For indices 4 to 7, five resource-held substrings are removed from the value text
            ' before HexToString converts what remains. The same chain repeats on the next three
            ' lines.
            Serial = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim modelo_printer As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim dataprint_Load As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim plataform As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82368270), String.Empty).Replace(ResourceStrings.GetString(82372857), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' CInt throws on text that is not numeric or that exceeds Integer range, and it rounds
            ' fractional text to the nearest even whole number. That exception is not an
            ' SnmpException, so it leaves the method before any report row is added.
            pag_total = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            Dim power_on As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            Dim print_total As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            ' alert_marca starts as an empty string, so a type that matches no Case below reaches
            ' SaveInventoryReport as an empty string.
            alert_marca = String.Empty

            ' Index 3 is read after the others, but read order does not matter because the reply
            ' is already complete.
            tipo_impressora = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' Five resource values map the device type to an alert value, and only the first
            ' matching Case runs.
            Select Case tipo_impressora

                Case ResourceStrings.GetString(82437027)

                    alert_marca = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)

                    alert_marca = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)

                    alert_marca = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)

                    alert_marca = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)

                    alert_marca = ResourceStrings.GetString(82436943)

            End Select

            ' adiciona arraylist

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_Hour & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82436922) & CStr(pag_total))

            ' Each report row repeats the same four-field prefix (device name, device serial,
            ' timestamp, Serial) joined by one separator, followed by a label and the count. Rows
            ' from one call therefore differ only by label and value.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_Hour & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82443894) & CStr(power_on))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_Hour & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82443870) & CStr(print_total))

            ' coleta tonner e drum

            Try

                ' The page address is a resource prefix, the ip and a resource path. A late-bound
                ' call taking a carriage return turns the Web_Request result into the string array
                ' used below.
                contador_paginas = CallByName(Web_Request(ResourceStrings.GetString(82381403) + ip + ResourceStrings.GetString(82376730), ResourceStrings.GetString(82315910)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr)

                ' Indices 30 to 36 need at least 37 elements. A short array or a non-numeric field
                ' throws into the Catch below. Every conversion happens before the first Add, so
                ' either all four rows are added or none are.
                Dim black_page As Integer = CInt(contador_paginas(30))

                Dim tonner_black As Integer = CInt(contador_paginas(31))

                ' Four consecutive fields are summed. For example, fields 32 to 35 holding 100,
                ' 200, 0 and 50 give drum = 350.
                Dim drum As Integer = CInt(contador_paginas(32)) + CInt(contador_paginas(33)) + CInt(contador_paginas(34)) + CInt(contador_paginas(35))

                Dim fuser_kit As Integer = CInt(contador_paginas(36))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_Hour & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82407848) & CStr(black_page))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_Hour & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82407824) & CStr(tonner_black))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_Hour & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82437499) & CStr(fuser_kit))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_Hour & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82315868) & CStr(drum))

            Catch ex As Exception

                ' Each failure block is framed by the same resource line at start and end and
                ' records a stage message, the ip and the exception text, each entry with its own
                ' timestamp. GravaLogError then runs.
                _errorLog.Add(ResourceStrings.GetString(82438662))

                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82316163))

                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ip)

                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)

                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

            ' coleta serial

            Try

                ' All six requests use the same path and differ only in the second Web_Request
                ' argument. Each result becomes an array in the same way as the counter page.
                serial_info = CallByName(Web_Request(ResourceStrings.GetString(82381403) + ip + ResourceStrings.GetString(82374073), ResourceStrings.GetString(82371891)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr)

                device_info = CallByName(Web_Request(ResourceStrings.GetString(82381403) + ip + ResourceStrings.GetString(82374073), ResourceStrings.GetString(82373894)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr)

                formatter_info = CallByName(Web_Request(ResourceStrings.GetString(82381403) + ip + ResourceStrings.GetString(82374073), ResourceStrings.GetString(82372336)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr)

                plataform_info = CallByName(Web_Request(ResourceStrings.GetString(82381403) + ip + ResourceStrings.GetString(82374073), ResourceStrings.GetString(82372291)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr)

                firmware_info = CallByName(Web_Request(ResourceStrings.GetString(82381403) + ip + ResourceStrings.GetString(82374073), ResourceStrings.GetString(82373981)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr)

                option_info = CallByName(Web_Request(ResourceStrings.GetString(82381403) + ip + ResourceStrings.GetString(82374073), ResourceStrings.GetString(82374046)), ResourceStrings.GetString(82356832), CallType.Get, ControlChars.Cr)

                ' Detail row k takes element k of all six arrays. Rows use indices 1 to 4, so
                ' every array needs at least five elements, and element 0 is never read. An index
                ' failure partway through keeps the rows already added and skips the rest.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_Hour & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82438990) & CStr(pag_total) & ResourceStrings.GetString(82438990) & serial_info(1) & ResourceStrings.GetString(82438990) & device_info(1) & ResourceStrings.GetString(82438990) & formatter_info(1) & ResourceStrings.GetString(82438990) & plataform_info(1) & ResourceStrings.GetString(82438990) & firmware_info(1) & ResourceStrings.GetString(82438990) & option_info(1))

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_Hour & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82438990) & CStr(pag_total) & ResourceStrings.GetString(82438990) & serial_info(2) & ResourceStrings.GetString(82438990) & device_info(2) & ResourceStrings.GetString(82438990) & formatter_info(2) & ResourceStrings.GetString(82438990) & plataform_info(2) & ResourceStrings.GetString(82438990) & firmware_info(2) & ResourceStrings.GetString(82438990) & option_info(2))

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_Hour & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82438990) & CStr(pag_total) & ResourceStrings.GetString(82438990) & serial_info(3) & ResourceStrings.GetString(82438990) & device_info(3) & ResourceStrings.GetString(82438990) & formatter_info(3) & ResourceStrings.GetString(82438990) & plataform_info(3) & ResourceStrings.GetString(82438990) & firmware_info(3) & ResourceStrings.GetString(82438990) & option_info(3))

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_Hour & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82438990) & CStr(pag_total) & ResourceStrings.GetString(82438990) & serial_info(4) & ResourceStrings.GetString(82438990) & device_info(4) & ResourceStrings.GetString(82438990) & formatter_info(4) & ResourceStrings.GetString(82438990) & plataform_info(4) & ResourceStrings.GetString(82438990) & firmware_info(4) & ResourceStrings.GetString(82438990) & option_info(4))

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))

                ' The message here differs from the counter stage's, which tells the two web
                ' stages apart in the log.
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82316066))

                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ip)

                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)

                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

            ' Neither alert lookup has its own Try. An SnmpException from either goes to the outer
            ' handler, and any other exception leaves the method. Both cases skip the XML and
            ' database writes below.
            Alertas = GetDeviceAlerts(ip, community, versao)

            ' aqui os Eventos

            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, versao, Serial, _deviceName, _deviceSerial, pag_total)

            ' XML and database writes share one Try. If WriteXMLData throws, SaveInventoryReport is
            ' skipped for this poll.
            Try

                ' grava dados em XML

                WriteXMLData(ip, community, versao, brand, eqTipoImpr, Serial, data_Hour)

                ' grava dados no banco

                SaveInventoryReport(_deviceName, _deviceSerial, data_Hour, brand, eqTipoImpr, Serial, modelo_printer, status, alert_marca, plataform, dataprint_Load, ip, dataprint, userpsw_new, adminpsw_new)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))

                ' The stage message identifies the save stage. Rows already built in _reportLines
                ' and _detailLines stay in place when this block runs.
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))

                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ip)

                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)

                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

        Catch ex As SnmpSharpNet.SnmpException

            ' This handler catches SnmpException from anywhere in the outer body, including
            ' Request. The target has already been closed by the Finally, and any rows added
            ' before the exception remain in the lists.
            _errorLog.Add(ResourceStrings.GetString(82438662))

            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82316502))

            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ip)

            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)

            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

    End Sub

End Class
