' Polls one printer over SNMP and turns the answers into report lines, detail lines, inventory
' records and XML output. PollDeviceFull sends one Get request for thirteen variables and derives
' page counters with fallback rules. It then reads extra counters through two HTTP requests, saves
' a supply level, collects alerts and events, and finally writes XML and the inventory report.
' PollDeviceInfo sends a six-variable Get and writes one report line plus the same XML and
' inventory outputs. Both methods clear and refill the shared _reportLines list, and both use
' _deviceName and _deviceSerial as the first two fields of every line they build.
Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Fields"
#End Region

#Region "Leitura de Status - PollDeviceFull"
    ''' <summary>
    ''' Errors are handled at three levels. An SnmpException from anywhere in the body is logged
    ''' through _logger. The HTTP counter block, the supply block and the output block each have
    ''' their own catch, so one failing does not stop the next. Other exceptions outside those
    ''' blocks, such as a CInt failure on a port counter, reach the caller.
    ''' </summary>
    Private Sub PollDeviceFull(ByVal Parameter_Printer_IP As String,
                               ByVal Parameter_SNMP_Community As String,
                               ByVal Parameter_SNMP_Version As String,
                               ByVal Parameter_SNMP_v3_Mode As Boolean)

        Try

            ' Declared as Object, so the Pdu members read below are late-bound. The packet created
            ' in the Select is replaced by whatever Request returns, so the Select mainly serves
            ' to set SNMP_Params.Version.
            Dim SNMP_Version As Object

            'Construindo o pacote SNMP a for enviado
            Dim SNMP_Community As OctetString = New SnmpSharpNet.OctetString(Parameter_SNMP_Community)
            Dim SNMP_Params As AgentParameters = New SnmpSharpNet.AgentParameters(SNMP_Community)

            'Recupera as informacoes a seguir
            Dim Printer_Heartbeat_Start As String = ResourceStrings.GetString(82443000)
            Dim Printer_Uptime_Start As String = ResourceStrings.GetString(82437233)
            Dim Last_Check As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim My_Now As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            Me._reportLines.Clear()
            Me._detailLines.Clear()
            ' The version text is trimmed and upper-cased before comparison. If it matches none of
            ' the three cases, SNMP_Params.Version keeps the value AgentParameters was constructed
            ' with.
            Select Case Parameter_SNMP_Version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    SNMP_Params.Version = SnmpVersion.Ver1
                    SNMP_Version = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    SNMP_Params.Version = SnmpVersion.Ver2
                    SNMP_Version = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    SNMP_Params.Version = SnmpVersion.Ver3
                    SNMP_Version = New SnmpV3Packet
            End Select

            'Envio o pacote SNMP para recuperar informacoes
            Dim Target As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(Parameter_Printer_IP)
            ' Per the SnmpSharpNet UdpTarget constructor, this targets port 161 with a 2000 ms
            ' timeout and one retry.
            Dim SNMP_Target As UdpTarget = New SnmpSharpNet.UdpTarget(CType(Target, System.Net.IPAddress), 161, 2000, 1)
            Dim SNMP_Pdu As Pdu = New Pdu(PduType.Get)

            ' The response is read back by position, so the order of these Add calls defines
            ' VbList(0) to VbList(12) below; inserting or reordering one shifts every later read.
            SNMP_Pdu.VbList.Add(ResourceStrings.GetString(82412720))
            SNMP_Pdu.VbList.Add(ResourceStrings.GetString(82386131))
            SNMP_Pdu.VbList.Add(ResourceStrings.GetString(82439209))
            SNMP_Pdu.VbList.Add(ResourceStrings.GetString(82436139))
            SNMP_Pdu.VbList.Add(ResourceStrings.GetString(82346057))
            SNMP_Pdu.VbList.Add(ResourceStrings.GetString(82346028))
            SNMP_Pdu.VbList.Add(ResourceStrings.GetString(82397990))
            SNMP_Pdu.VbList.Add(ResourceStrings.GetString(82398015))
            SNMP_Pdu.VbList.Add(ResourceStrings.GetString(82346648))
            SNMP_Pdu.VbList.Add(ResourceStrings.GetString(82346456))
            SNMP_Pdu.VbList.Add(ResourceStrings.GetString(82352558))
            SNMP_Pdu.VbList.Add(ResourceStrings.GetString(82439468))
            SNMP_Pdu.VbList.Add(ResourceStrings.GetString(82346378))

            Try
                ' Finally closes the UDP socket even when Request throws, for example on a
                ' timeout, before the outer catch logs the error.
                SNMP_Version = SNMP_Target.Request(SNMP_Pdu, SNMP_Params)
            Finally
                SNMP_Target.Close()
            End Try

            'Armazenando as informacoes
            Dim Printer_Status As String = SNMP_Version.Pdu.VbList(0).Value.ToString
            Dim Printer_Firmware_Ver As String = ResourceStrings.GetString(82433409)
            Dim Printer_Reasons As String = SNMP_Version.Pdu.VbList(1).Value.ToString
            Dim Printer_Model As String = SNMP_Version.Pdu.VbList(2).Value.ToString
            Dim Printer_State_Text As String = String.Empty
            Dim Printer_State_Code As String = SNMP_Version.Pdu.VbList(3).Value.ToString
            ' Codes outside the five listed cases leave Printer_State_Text empty, and that empty
            ' text is passed as is to SaveInventoryReport.
            Select Case Printer_State_Code
                Case ResourceStrings.GetString(82437027)
                    Printer_State_Text = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Printer_State_Text = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Printer_State_Text = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Printer_State_Text = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Printer_State_Text = ResourceStrings.GetString(82436943)
            End Select

            Dim Retencao_String As String = SNMP_Version.Pdu.VbList(4).Value.ToString
            Dim System_Uptime As String = SNMP_Version.Pdu.VbList(5).Value.ToString
            ' A resource-defined substring is removed from the raw value before HexToString
            ' converts it; the sub-error code below goes through the same steps.
            Dim Printer_Error_Code As String = HexToString(SNMP_Version.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Printer_SubError_Code As String = HexToString(SNMP_Version.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' CInt throws on a non-numeric value, and that exception is not an SnmpException, so
            ' it leaves the method.
            Dim Port_IN As Integer = CInt(SNMP_Version.Pdu.VbList(8).Value.ToString)

            Dim Port_OUT As Integer = CInt(SNMP_Version.Pdu.VbList(9).Value.ToString)

            Dim Port_Unknown As Integer = CInt(SNMP_Version.Pdu.VbList(10).Value.ToString)


            ' When the retention text matches the resource value, the input counter is replaced by
            ' output plus unknown; for example, OUT 120 and unknown 30 give Port_IN 150.
            If Retencao_String.Trim.ToUpper.Equals(ResourceStrings.GetString(82357199)) Then
                Port_IN = (Port_OUT + Port_Unknown)
            End If


            ' A device reading of exactly 999999999 is replaced by the same sum.
            If Port_IN.Equals(999999999) Then
                Port_IN = (Port_OUT + Port_Unknown)
            End If

            ' For the one device name given by the resource string, the sum acts as a floor: IN
            ' 100 with OUT 120 and unknown 30 becomes 150, while IN 200 stays 200. VB's And
            ' evaluates both sides.
            If Port_IN < (Port_Unknown + Port_OUT) And Me._deviceName.Equals(ResourceStrings.GetString(82348032)) Then
                Port_IN = (Port_Unknown + Port_OUT)
            End If

            ' All three lines share the prefix of name, serial, check time and retention joined by
            ' the same separator; only the label resource and the counter differ.
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + Last_Check + ResourceStrings.GetString(82438990) + Retencao_String + ResourceStrings.GetString(82436922) + CStr(Port_IN))
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + Last_Check + ResourceStrings.GetString(82438990) + Retencao_String + ResourceStrings.GetString(82437526) + CStr(Port_OUT))
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + Last_Check + ResourceStrings.GetString(82438990) + Retencao_String + ResourceStrings.GetString(82437538) + CStr(Port_Unknown))

            Try

                ' The response is split on carriage return only, and Trim below strips the line
                ' feed left at the start of each piece when the page uses CRLF. Fixed indices 10,
                ' 4 and 1 are read, so a shorter response throws and lands in the catch, while
                ' lines already added stay in _reportLines.
                Dim L2 As String() = Web_Request(ResourceStrings.GetString(82381403) + Parameter_Printer_IP + ResourceStrings.GetString(82346555), ResourceStrings.GetString(82346521)).Split(ControlChars.Cr)

                ' Assigning a String to an Integer relies on implicit conversion, so a non-numeric
                ' line throws here.
                Dim System_Total As Integer = L2(10).Trim
                Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + Last_Check + ResourceStrings.GetString(82438990) + Retencao_String + ResourceStrings.GetString(82437499) + CStr(System_Total))

                Dim System_Delta As Integer = L2(4).Trim
                Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + Last_Check + ResourceStrings.GetString(82438990) + Retencao_String + ResourceStrings.GetString(82437485) + CStr(System_Delta))

                Dim I_Black_Pages As Integer
                ' Uses the same URL as the first request but a different second argument to
                ' Web_Request.
                Dim View_Meters As String() = Web_Request(ResourceStrings.GetString(82381403) + Parameter_Printer_IP + ResourceStrings.GetString(82346555), ResourceStrings.GetString(82356828)).Split(ControlChars.Cr)

                I_Black_Pages = View_Meters(1).Trim
                Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + Last_Check + ResourceStrings.GetString(82438990) + Retencao_String + ResourceStrings.GetString(82390642) + CStr(I_Black_Pages))

            Catch ex As Exception
                _logger.TraceLog(Parameter_Printer_IP, ResourceStrings.GetString(82357169))
                _logger.TraceLog(Parameter_Printer_IP, ex.Message)
            End Try

            Try
                ' Indices 11 and 12 come from the SNMP response read earlier; this block only
                ' reads them.
                Dim Printer_Heartbeat As String = SNMP_Version.Pdu.VbList(11).Value.ToString

                ' Printer_Serial_ and Toner_Level_S_true stay empty, so their fields in the detail
                ' line are blank.
                Dim Printer_Serial_ As String = String.Empty
                Dim Toner_Level_S_true As String = String.Empty
                Dim Printer_Toner_ As String = _dh.Toner
                ' This is an implicit String-to-Integer conversion. A non-numeric value jumps to
                ' the catch, and then no supply level or detail line is written.
                Dim Toner_Cyan_ As Integer = SNMP_Version.Pdu.VbList(12).Value.ToString
                Dim Toner_Cyan_S As String = _dh.Color_Black
                ' A level of 0 is stored as 1. For example, a reading of 0 is passed to
                ' SaveSupplyLevel and written to the detail line as 1.
                If Toner_Cyan_.Equals(0) Then
                    Toner_Cyan_ = 1
                End If
                SaveSupplyLevel(Me._deviceName, Me._deviceSerial, My_Now, Printer_Status, Printer_Firmware_Ver, Retencao_String, _dh.Toner, _dh.Color_Black, Printer_Heartbeat, Port_IN, CStr(_dh.Spl_Serial_Doc), Toner_Cyan_)
                ' Field order is name, serial, check time, retention, Port_IN, heartbeat, two
                ' blank fields, toner name, level, and colour. Both Port_IN and the level are the
                ' adjusted values.
                Me._detailLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + Last_Check + ResourceStrings.GetString(82438990) + Retencao_String + ResourceStrings.GetString(82438990) + CStr(Port_IN) + ResourceStrings.GetString(82438990) + Printer_Heartbeat + ResourceStrings.GetString(82438990) + Printer_Serial_ + ResourceStrings.GetString(82438990) + Toner_Level_S_true + ResourceStrings.GetString(82438990) + Printer_Toner_ + ResourceStrings.GetString(82438990) + CStr(Toner_Cyan_) + ResourceStrings.GetString(82438990) + Toner_Cyan_S)
            Catch ex As Exception
                _logger.TraceLog(Parameter_Printer_IP, ResourceStrings.GetString(82357125))
                _logger.TraceLog(Parameter_Printer_IP, ex.Message)
            End Try

            'Pegando os alertas e registros de eventos
            Me.Alertas = GetDeviceAlerts(Parameter_Printer_IP, Parameter_SNMP_Community, Parameter_SNMP_Version)
            ' Both alert calls run outside any inner Try, so only an SnmpException from them is
            ' caught here. The events call receives the adjusted Port_IN.
            Me.Eventos = Me._deviceEvents.GetDeviceAlerts(Parameter_Printer_IP, Parameter_SNMP_Community, Parameter_SNMP_Version, Retencao_String, Me._deviceName, Me._deviceSerial, Port_IN)
            ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped for this poll.
            Try
                WriteXMLData(Parameter_Printer_IP, Parameter_SNMP_Community, Parameter_SNMP_Version, Printer_Firmware_Ver, Printer_Status, Retencao_String, Last_Check)
                ' Printer_Firmware_Ver, Printer_Heartbeat_Start and Printer_Uptime_Start are fixed
                ' resource strings, not device readings.
                SaveInventoryReport(Me._deviceName, Me._deviceSerial, Last_Check, Printer_Firmware_Ver, Printer_Status, Retencao_String, System_Uptime, Printer_Model, Printer_State_Text, Printer_Error_Code, Printer_SubError_Code, Parameter_Printer_IP, Printer_Reasons, Printer_Heartbeat_Start, Printer_Uptime_Start)
            Catch ex As Exception
                _logger.TraceLog(Parameter_Printer_IP, ResourceStrings.GetString(82357094))
                _logger.TraceLog(Parameter_Printer_IP, ex.Message)
            End Try
        Catch ex As SnmpSharpNet.SnmpException

            ' When Request itself fails, _reportLines and _detailLines have already been cleared,
            ' so they stay empty after this poll.
            _logger.TraceLog(Parameter_Printer_IP, ResourceStrings.GetString(82357053))
            _logger.TraceLog(Parameter_Printer_IP, ex.Message)

        End Try


    End Sub
#End Region

#Region "Leitura de Status - PollDeviceInfo"
    ''' <summary>
    ''' A shorter poll: one six-variable Get, one report line, and the XML and inventory outputs.
    ''' Errors go to _errorLog and are flushed through GravaLogError instead of _logger. Only
    ''' _reportLines is cleared here, so _detailLines keeps whatever an earlier poll left.
    ''' </summary>
    Private Sub PollDeviceInfo(ByVal Parameter_Printer_IP As String,
                               ByVal Parameter_SNMP_Community As String,
                               ByVal Parameter_SNMP_Version As String)

        Try

            Dim SNMP_Version As Object

            'Construindo o pacote SNMP a for enviado
            Dim SNMP_Community As OctetString = New SnmpSharpNet.OctetString(Parameter_SNMP_Community)
            Dim SNMP_Params As AgentParameters = New SnmpSharpNet.AgentParameters(SNMP_Community)

            ' These use different resource IDs from the start values in PollDeviceFull.
            Dim Printer_Heartbeat_Start As String = ResourceStrings.GetString(82439336)
            Dim Printer_Uptime_Start As String = ResourceStrings.GetString(82439333)
            Dim Last_Check As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            Me._reportLines.Clear()
            Select Case Parameter_SNMP_Version.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    SNMP_Params.Version = SnmpVersion.Ver1
                    SNMP_Version = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    SNMP_Params.Version = SnmpVersion.Ver2
                    SNMP_Version = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    SNMP_Params.Version = SnmpVersion.Ver3
                    SNMP_Version = New SnmpV3Packet
            End Select

            'Envio o pacote SNMP para recuperar informacoes
            Dim Target As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(Parameter_Printer_IP)
            Dim SNMP_Target As UdpTarget = New SnmpSharpNet.UdpTarget(CType(Target, System.Net.IPAddress), 161, 2000, 1)
            Dim SNMP_Pdu As Pdu = New Pdu(PduType.Get)

            ' Values are read back by position: VbList(0) feeds firmware and status, (1)
            ' retention, (2) the uptime argument, (3) reasons, (4) model, and (5) the report
            ' counter.
            SNMP_Pdu.VbList.Add(ResourceStrings.GetString(82412720))
            SNMP_Pdu.VbList.Add(ResourceStrings.GetString(82346057))
            SNMP_Pdu.VbList.Add(ResourceStrings.GetString(82346028))
            SNMP_Pdu.VbList.Add(ResourceStrings.GetString(82345987))
            SNMP_Pdu.VbList.Add(ResourceStrings.GetString(82439209))
            SNMP_Pdu.VbList.Add(ResourceStrings.GetString(82439184))

            Try
                SNMP_Version = SNMP_Target.Request(SNMP_Pdu, SNMP_Params)
            Finally
                SNMP_Target.Close()
            End Try

            'Armazenando as informacoes
            Dim Printer_Firmware As String() = SNMP_Version.Pdu.VbList(0).Value.ToString.Split(" "c)
            ' Uses the same label resource as the input-counter line in PollDeviceFull, with
            ' VbList(5) as the value.
            Me._reportLines.Add(Me._deviceName + ResourceStrings.GetString(82438990) + Me._deviceSerial + ResourceStrings.GetString(82438990) + Last_Check + ResourceStrings.GetString(82438990) + SNMP_Version.Pdu.VbList(1).Value.ToString + ResourceStrings.GetString(82436922) + SNMP_Version.Pdu.VbList(5).Value.ToString)

            Try
                WriteXMLData(Parameter_Printer_IP, Parameter_SNMP_Community, Parameter_SNMP_Version, Printer_Firmware(0), SNMP_Version.Pdu.VbList(0).Value.ToString, SNMP_Version.Pdu.VbList(1).Value.ToString, Last_Check)
                ' State text, error code and sub-error are passed as empty strings. The arguments
                ' are positional, so moving one changes which device value lands in which
                ' inventory field.
                SaveInventoryReport(Me._deviceName, Me._deviceSerial, Last_Check, Printer_Firmware(0), SNMP_Version.Pdu.VbList(0).Value.ToString, SNMP_Version.Pdu.VbList(1).Value.ToString, SNMP_Version.Pdu.VbList(2).Value.ToString, SNMP_Version.Pdu.VbList(4).Value.ToString, String.Empty, String.Empty, String.Empty, Parameter_Printer_IP, SNMP_Version.Pdu.VbList(3).Value.ToString, Printer_Heartbeat_Start, Printer_Uptime_Start)
            Catch ex As Exception
                ' The same resource string opens and closes each error block, and GravaLogError is
                ' called after each block.
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                Me._errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpSharpNet.SnmpException
            ' The printer IP is written to the log here but not in the inner catch.
            Me._errorLog.Add(ResourceStrings.GetString(82438662))
            Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82391955))
            Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + Parameter_Printer_IP)
            Me._errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            Me._errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub
#End Region

End Class
