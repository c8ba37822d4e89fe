' Polls one printer over SNMP and turns the results into counter report lines, supply records,
' alerts and saved inventory data. PollPrinter37 first clears the shared _reportLines and
' _detailLines buffers. It then sends one GET whose eight variables are read back by position, and
' derives page counters from the total plus extra QueryValueInt calls. The same timestamps and
' identity values go to QueryTonerLevels for each supply, then alerts and events are gathered, and
' only then do WriteXMLData and SaveInventoryReport run, with their failures logged apart from
' SNMP failures. The UDP target is closed through Finally on every exit.
Imports SnmpSharpNet

Partial Public Class GetData

    ' Variaveis de escopo global

#Region "Coleta via SNMP para ver se o dispositivo está Online, dados de total de impressões gerais e alertas"

    ' Coleta os dados de total de paginas impressas e status da maquina
    Private Sub PollPrinter37(ByVal ip As String, ByVal co As String, ByVal ver As String, ByVal bw As Boolean)

        ' Declared outside the Try so the Finally block can reach it; it stays Nothing if a
        ' failure comes before the target is built, which the Finally check allows for.
        Dim target As UdpTarget = Nothing
        Try

            Dim rw As AgentParameters                                               ' Setando parametros do SNMP
            Dim enterprise As OctetString
            Dim v3Msg As Pdu
            Dim rawp3 As Object
            Dim serie As String
            Dim statd As String
            Dim outp As String
            Dim idd As String
            Dim model As String
            Dim modl As String
            Dim interval As String
            Dim statt As Integer
            Dim date_time As String
            Dim sys_date_time As String
            Dim dbase As String
            Dim alert As String

            ' The community string becomes the credential in AgentParameters, and the version is
            ' set on the same object further down, so both must be in place before target.Request.
            enterprise = New OctetString(co)                                        ' Community String
            rw = New AgentParameters(enterprise)                                    ' Community String

            ' These two resource texts are not used in this method except as the last two
            ' arguments to SaveInventoryReport.
            Dim No_value As String = ResourceStrings.GetString(82443000)
            Dim No_potential_value As String = ResourceStrings.GetString(82437233)

            ' Both stamps are taken once per poll, so every report line and supply record of this
            ' device carries the same time. date_time goes to report lines and SaveInventoryReport;
            ' sys_date_time goes to the supply records.
            date_time = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            sys_date_time = Format(DateTime.Now, ResourceStrings.GetString(82413824))


            ' Both shared buffers are emptied at the start of each poll, so everything appended
            ' below belongs to this device alone, and the next poll wipes it again.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The version text goes through ToUpper and Trim before matching, so case and
            ' surrounding spaces in ver do not matter. The packet object chosen here is replaced
            ' by the Request result further down.
            Select Case ver.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    rw.Version = SnmpVersion.Ver1
                    rawp3 = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    rw.Version = SnmpVersion.Ver2
                    rawp3 = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    rw.Version = SnmpVersion.Ver3
                    rawp3 = New SnmpV3Packet()
            End Select

            Dim dest_host As New IpAddress(ip)
            ' The UdpTarget arguments are the address, the standard SNMP agent port 161, a 2000 ms
            ' timeout and one retry, so an unresponsive device costs about two timeouts before the
            ' request gives up.
            target = New UdpTarget(dest_host, 161, 2000, 1)
            v3Msg = New Pdu(PduType.Get)                                            ' Nova mensagem
            ' The eight variables are added in a fixed order and read back below by position 0 to
            ' 7, so inserting or reordering one here shifts every value read from the response.
            v3Msg.VbList.Add(ResourceStrings.GetString(82401073))
            v3Msg.VbList.Add(ResourceStrings.GetString(82392063))
            v3Msg.VbList.Add(ResourceStrings.GetString(82391976))
            v3Msg.VbList.Add(ResourceStrings.GetString(82439209))
            v3Msg.VbList.Add(ResourceStrings.GetString(82436139))
            v3Msg.VbList.Add(ResourceStrings.GetString(82408234))
            v3Msg.VbList.Add(ResourceStrings.GetString(82436187))
            v3Msg.VbList.Add(ResourceStrings.GetString(82436163))
            ' One GET carries all eight variables. The returned packet replaces the one built in
            ' the Select Case, and every read below goes through it late-bound with CallByName.
            rawp3 = target.Request(v3Msg, rw)                                       ' Coletando dados

            model = ResourceStrings.GetString(82408263)
            ' Each value is read through the same late-bound chain: a property of the packet, then
            ' an indexed member at the variable's position, then a property whose ToString() is
            ' kept. Position 0 goes to outp, which later feeds QueryTonerLevels, WriteXMLData and
            ' SaveInventoryReport.
            outp = CallByName(CallByName(CallByName(rawp3, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' serie stays empty and is passed that way to SaveInventoryReport. The serial used in the report
            ' lines is _deviceSerial.
            serie = String.Empty
            ' Positions are read out of order: 3 into modl, 2 into idd and 1 into statd. statd is
            ' repeated in every report line as the status column.
            modl = CallByName(CallByName(CallByName(rawp3, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            idd = CallByName(CallByName(CallByName(rawp3, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            statd = CallByName(CallByName(CallByName(rawp3, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Position 5 is the total counter that the derived counters below start from. CInt
            ' throws if the text is not numeric, and that exception is not the SNMP type caught at
            ' the end.
            statt = CInt(CallByName(CallByName(CallByName(rawp3, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            ' Positions 6 and 7 have three resource-defined substrings removed from their text
            ' before HexToString converts what remains. Both results reach only
            ' SaveInventoryReport.
            dbase = HexToString(CallByName(CallByName(CallByName(rawp3, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
            alert = HexToString(CallByName(CallByName(CallByName(rawp3, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' Position 4 is mapped to one of five resource texts. Any other value leaves interval
            ' empty, and it is passed on that way.
            interval = String.Empty
            Select Case CallByName(CallByName(CallByName(rawp3, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                Case ResourceStrings.GetString(82437027)
                    interval = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    interval = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    interval = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    interval = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    interval = ResourceStrings.GetString(82436943)
            End Select


            ' All derived counters start at zero and are filled by QueryValueInt calls, each a
            ' separate SNMP query against the same ip, co and ver.
            Dim co_total As Integer = 0, cn As Integer = 0, totalalerts As Integer = 0,
                cm As Integer = 0, co_dbs As Integer = 0, cm_read As Integer = 0, cn_read As Integer = 0


            ' For one specific device name, a further queried value is subtracted from statt
            ' before the first report line. That line and every later use of statt, including cm,
            ' co_dbs, QueryTonerLevels and Eventos, then see the reduced total: 12000 minus 500
            ' leaves 11500.
            If _deviceName.Equals(ResourceStrings.GetString(82408833)) Then
                statt -= QueryValueInt(ip, co, ver, ResourceStrings.GetString(82409235))
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_time & ResourceStrings.GetString(82438990) & statd & ResourceStrings.GetString(82436922) & CStr(statt))
            Else
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_time & ResourceStrings.GetString(82438990) & statd & ResourceStrings.GetString(82436922) & CStr(statt))
            End If

            ' One of the two counters is always statt minus the sum of queried values. For a
            ' second device name, five queried values sum into cm and co_dbs is the remainder;
            ' otherwise two queried values sum into co_dbs and cm is the remainder. With statt
            ' 11500 and co_dbs 3000, cm is 8500.
            If _deviceName.Equals(ResourceStrings.GetString(82393292)) Then
                cm = QueryValueInt(ip, co, ver, ResourceStrings.GetString(82408602)) + QueryValueInt(ip, co, ver, ResourceStrings.GetString(82408829)) + QueryValueInt(ip, co, ver, ResourceStrings.GetString(82408779)) + QueryValueInt(ip, co, ver, ResourceStrings.GetString(82408552)) + QueryValueInt(ip, co, ver, ResourceStrings.GetString(82408729))
                co_dbs = statt - cm
            Else
                co_dbs = QueryValueInt(ip, co, ver, ResourceStrings.GetString(82408471)) + QueryValueInt(ip, co, ver, ResourceStrings.GetString(82409131))
                cm = statt - co_dbs
            End If

            ' cn sums six queried values and totalalerts sums two further down; co_total is their
            ' sum, so 1500 and 200 give 1700. None of these depends on statt.
            cn = QueryValueInt(ip, co, ver, ResourceStrings.GetString(82409081)) + QueryValueInt(ip, co, ver, ResourceStrings.GetString(82408883)) + QueryValueInt(ip, co, ver, ResourceStrings.GetString(82409047)) + QueryValueInt(ip, co, ver, ResourceStrings.GetString(82408997)) + QueryValueInt(ip, co, ver, ResourceStrings.GetString(82409459)) + QueryValueInt(ip, co, ver, ResourceStrings.GetString(82409409))

            totalalerts = QueryValueInt(ip, co, ver, ResourceStrings.GetString(82409375)) + QueryValueInt(ip, co, ver, ResourceStrings.GetString(82408933))

            co_total = totalalerts + cn

            ' cm_read and cn_read are each taken directly from a single query, not derived.
            cm_read = QueryValueInt(ip, co, ver, ResourceStrings.GetString(82409325))
            cn_read = QueryValueInt(ip, co, ver, ResourceStrings.GetString(82409273))

            ' Seven counter lines follow the statt line with the same name, serial, time and
            ' status prefix, and differ only in the resource label before each value.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_time & ResourceStrings.GetString(82438990) & statd & ResourceStrings.GetString(82443894) & CStr(co_dbs))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_time & ResourceStrings.GetString(82438990) & statd & ResourceStrings.GetString(82443870) & CStr(cm))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_time & ResourceStrings.GetString(82438990) & statd & ResourceStrings.GetString(82380239) & CStr(co_total))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_time & ResourceStrings.GetString(82438990) & statd & ResourceStrings.GetString(82380222) & CStr(totalalerts))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_time & ResourceStrings.GetString(82438990) & statd & ResourceStrings.GetString(82380196) & CStr(cn))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_time & ResourceStrings.GetString(82438990) & statd & ResourceStrings.GetString(82390642) & CStr(cn_read))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & date_time & ResourceStrings.GetString(82438990) & statd & ResourceStrings.GetString(82437485) & CStr(cm_read))


            ' QueryTonerLevels runs once per supply and color: four toner, four drum, four
            ' developer and four single-color parts. Each call gets three resource-held query
            ' strings and a supply type and color from _dh, plus the same timestamp, counters and
            ' identity values, so all records of one poll line up.
            QueryTonerLevels(ip, co, ver, sys_date_time, statt, cm, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, outp, model, _deviceSerial, statd) ' Coleta status do toner
            QueryTonerLevels(ip, co, ver, sys_date_time, statt, cm, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, outp, model, _deviceSerial, statd) ' Coleta status do toner
            QueryTonerLevels(ip, co, ver, sys_date_time, statt, cm, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, outp, model, _deviceSerial, statd) ' Coleta status do toner
            QueryTonerLevels(ip, co, ver, sys_date_time, statt, cm, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, outp, model, _deviceSerial, statd) ' Coleta status do toner

            QueryTonerLevels(ip, co, ver, sys_date_time, statt, cm, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Cyan, outp, model, _deviceSerial, statd) ' Coleta status do tambor
            QueryTonerLevels(ip, co, ver, sys_date_time, statt, cm, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, outp, model, _deviceSerial, statd) ' Coleta status do tambor
            QueryTonerLevels(ip, co, ver, sys_date_time, statt, cm, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, outp, model, _deviceSerial, statd) ' Coleta status do tambor
            QueryTonerLevels(ip, co, ver, sys_date_time, statt, cm, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.Drum_Photoconductor, _dh.Color_Black, outp, model, _deviceSerial, statd) ' Coleta status do tambor

            QueryTonerLevels(ip, co, ver, sys_date_time, statt, cm, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Developer, _dh.Color_Cyan, outp, model, _deviceSerial, statd) 'Coleta status do developer
            QueryTonerLevels(ip, co, ver, sys_date_time, statt, cm, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Developer, _dh.Color_Magenta, outp, model, _deviceSerial, statd) 'Coleta status do developer
            QueryTonerLevels(ip, co, ver, sys_date_time, statt, cm, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Developer, _dh.Color_Yellow, outp, model, _deviceSerial, statd) 'Coleta status do developer
            QueryTonerLevels(ip, co, ver, sys_date_time, statt, cm, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), _dh.Developer, _dh.Color_Black, outp, model, _deviceSerial, statd) 'Coleta status do developer

            QueryTonerLevels(ip, co, ver, sys_date_time, statt, cm, ResourceStrings.GetString(82410064), ResourceStrings.GetString(82410037), ResourceStrings.GetString(82410006), _dh.Fuser, _dh.Color_Na, outp, model, _deviceSerial, statd) ' Coleta status do Fuser
            QueryTonerLevels(ip, co, ver, sys_date_time, statt, cm, ResourceStrings.GetString(82410475), ResourceStrings.GetString(82410444), ResourceStrings.GetString(82410401), _dh.Image_Transfer_Kit, _dh.Color_Na, outp, model, _deviceSerial, statd) 'Coleta status do transfer kit
            QueryTonerLevels(ip, co, ver, sys_date_time, statt, cm, ResourceStrings.GetString(82410370), ResourceStrings.GetString(82410343), ResourceStrings.GetString(82410296), _dh.Transfer_Roller, _dh.Color_Na, outp, model, _deviceSerial, statd)
            QueryTonerLevels(ip, co, ver, sys_date_time, statt, cm, ResourceStrings.GetString(82410269), ResourceStrings.GetString(82410750), ResourceStrings.GetString(82410707), CStr(_dh.Konica_Ozone_Filter), _dh.Color_Na, outp, model, _deviceSerial, statd)

            ' Alertas comes from this class's GetDeviceAlerts with only the connection details.
            ' Eventos comes from _deviceEvents and also gets status, name, serial and statt, so it
            ' sees the adjusted total.
            Alertas = GetDeviceAlerts(ip, co, ver)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, co, ver, statd, _deviceName, _deviceSerial, statt)

            ' Output writing has its own Try, so a failure here is logged with its own resource
            ' message and never reaches the SNMP handler. If WriteXMLData throws,
            ' SaveInventoryReport is skipped for that run.
            Try
                WriteXMLData(ip, co, ver, model, outp, statd, date_time)
                SaveInventoryReport(_deviceName, _deviceSerial, date_time, model, outp, statd, serie, modl, interval, alert, dbase, ip, idd, No_value, No_potential_value)

            Catch ex As Exception
                ' The log block is bracketed by the same separator text before and after, with
                ' each inner entry prefixed by the current time in the report format.
                ' GravaLogError is called once all lines are added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex2 As SnmpSharpNet.SnmpException
            ' A failed SNMP exchange is logged with the IP and message. Nothing is written to XML
            ' or SaveInventoryReport for this device on that run.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' The entries match the block above except for the resource message, which keeps SNMP
            ' failures apart from output failures in the log.
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex2.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        Finally
            ' Close runs on success, after either handled failure and on any exception that leaves
            ' the method, so the target is not left open between polls.
            If target IsNot Nothing Then target.Close()
        End Try

    End Sub

#End Region

End Class
