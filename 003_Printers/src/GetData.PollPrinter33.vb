' Polls one printer by sending a single SNMP Get with 21 variables, then turns the reply into
' report lines, supply levels and an inventory record, adding page counters fetched through
' Web_Request calls built around the printer's IP. The reply object is read late-bound through
' CallByName, always by position, so the order of the VbList.Add calls and the indexes read later
' must stay in step. The shared _reportLines and _detailLines collections are cleared first and
' then filled as the steps run. Each later stage has its own Try that writes a block to _errorLog,
' so a failure in one stage does not stop the stages after it.
Imports TorneRo.Resources.Library

Partial Public Class GetData

    ''' <summary>
    ''' The community string becomes the SNMP credentials, and SNMP_Version picks the protocol
    ''' version. Web_Monitoring is taken as a parameter but is not read in this body.
    ''' </summary>
    Private Sub PollPrinter33(ByVal IP As String, ByVal Community As String, ByVal SNMP_Version As String, ByVal Web_Monitoring As Boolean)
        Try
            Dim data As Object
            Dim Printing_Serial_Number As String
            Dim reply As SnmpSharpNet.Pdu
            Dim Number_Printing_Units As Integer
            Dim Nivel_Actual As Integer
            Dim Data_Leitura As String
            Dim Total_Printed As Integer
            Dim Unit_Description As String
            Dim Capacidade As String
            Dim Printing_Descriptor As String
            Dim Firmware_Version As String
            Dim TTotal_Printed As String
            Dim Hora_Leitura As String
            Dim Drum_Status As String
            Dim Additional_OIDS_Result As String
            Dim Counter_Total As Integer
            Dim Array_PrintingUnits As String()
            Dim Status_Unidade As String
            Dim Array_Print_Units As String()
            Dim DeviceObjectID As String
            Dim OutputID As String

            ' The community string is wrapped once and reused for the single request below.
            Dim OctetStr = New SnmpSharpNet.OctetString(Community)
            Dim param = New SnmpSharpNet.AgentParameters(OctetStr)

            DeviceObjectID = ("dbo")
            OutputID = ("output")

            ' The date and time are captured once at the start, so every report line, detail line
            ' and supply record from this poll carries the same date, and each supply record gets
            ' the same time.
            Data_Leitura = Format(DateTime.Now, ("yyyy-MM-dd"))
            Hora_Leitura = Format(DateTime.Now, ("HH:mm:ss"))

            ' Both collections are emptied before anything is added, so after the call they hold
            ' only this printer's lines from this poll.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Matching ignores case and surrounding spaces, so " v2c " selects version 2c. Any
            ' other text leaves param.Version as it was and leaves data unassigned until the
            ' Request call below replaces it anyway.
            Select Case SNMP_Version.ToUpper().Trim()
                Case ("V1")
                    'Devemos ter 0 para Versão 1 
                    param.Version = SnmpSharpNet.SnmpVersion.Ver1
                    data = New SnmpSharpNet.SnmpV1Packet()
                Case ("V2C")
                    'Devemos ter 1 para Versão 2c 
                    param.Version = SnmpSharpNet.SnmpVersion.Ver2
                    data = New SnmpSharpNet.SnmpV2Packet()
                Case ("V3")
                    'Devemos ter 3 para Versão 3
                    param.Version = SnmpSharpNet.SnmpVersion.Ver3
                    data = New SnmpSharpNet.SnmpV3Packet()
            End Select

            ' SnmpSharpNet's UdpTarget takes the port, a timeout in milliseconds and a retry
            ' count, so this asks UDP port 161 with a 2000 ms wait and 1 retry.
            Dim DestinationIP As New SnmpSharpNet.IpAddress(IP)
            Dim target_impresora_BDT As New SnmpSharpNet.UdpTarget(DestinationIP, 161, 2000, 1)

            ' All 21 variables go in one Get PDU. Their order matters: the reply is later read by
            ' position from 0 to 20, the same count as the entries added here.
            reply = New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)

            reply.VbList.Add(ResourceStrings.GetString(82401073))
            reply.VbList.Add(ResourceStrings.GetString(82390088))
            reply.VbList.Add(ResourceStrings.GetString(82391976))
            reply.VbList.Add(ResourceStrings.GetString(82439209))
            reply.VbList.Add(ResourceStrings.GetString(82436139))
            reply.VbList.Add(ResourceStrings.GetString(82439184))
            reply.VbList.Add(ResourceStrings.GetString(82439468))
            reply.VbList.Add(ResourceStrings.GetString(82439425))
            reply.VbList.Add(ResourceStrings.GetString(82439906))
            reply.VbList.Add(ResourceStrings.GetString(82439879))
            reply.VbList.Add(ResourceStrings.GetString(82439832))
            reply.VbList.Add(ResourceStrings.GetString(82439805))
            reply.VbList.Add(ResourceStrings.GetString(82439774))
            reply.VbList.Add(ResourceStrings.GetString(82439731))
            reply.VbList.Add(ResourceStrings.GetString(82439700))
            reply.VbList.Add(ResourceStrings.GetString(82398913))
            reply.VbList.Add(ResourceStrings.GetString(82402605))
            reply.VbList.Add(ResourceStrings.GetString(82398855))
            reply.VbList.Add(ResourceStrings.GetString(82398882))
            reply.VbList.Add(ResourceStrings.GetString(82402574))
            reply.VbList.Add(ResourceStrings.GetString(82398808))

            ' The Finally closes the UDP target even when Request throws. An SnmpException from
            ' the request then reaches the outer handler at the end and skips every later stage.
            Try
                data = target_impresora_BDT.Request(reply, param)
            Finally
                target_impresora_BDT.Close()
            End Try

            ' The firmware value is a fixed resource string, not read from the device. It feeds
            ' the supply records, the XML data and the inventory report.
            Firmware_Version = ResourceStrings.GetString(82402837)
            ' Each CallByName chain walks three late-bound members of the reply, passing the
            ' position to the middle one. Here position 0 is split on semicolons, and the value
            ' needs at least one semicolon for element 1, the local group, to exist.
            Array_PrintingUnits = CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString().Split(";"c)
            Printing_Descriptor = Array_PrintingUnits(0)
            Dim Local_group As String = Array_PrintingUnits(1)
            Dim Printing_Unit_Status As String = CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Status_Unidade = CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Every occurrence of "b0" is removed from position 1, so a value like "Xb0Y" becomes
            ' "XY".
            Printing_Serial_Number = CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace("b0", String.Empty)
            ' The total printed count comes from position 5 and must convert to Integer. A
            ' non-numeric or oversized value throws before any report line is written.
            Total_Printed = CInt(CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            ' Or evaluates both sides. A serial that is blank after trimming, or exactly the
            ' literal "A0000010", is replaced by the position 2 value, and every later line is
            ' keyed by that value.
            If Printing_Serial_Number.Trim().Equals(String.Empty) Or Printing_Serial_Number.Trim().Equals(("A0000010")) Then Printing_Serial_Number = Status_Unidade

            ' Starts empty, so a Drum_Status that matches none of the five cases below reaches
            ' SaveInventoryReport as an empty string.
            TTotal_Printed = String.Empty

            Drum_Status = CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' Maps the position 4 value onto one of five resource strings by exact, case-sensitive
            ' text comparison.
            Select Case Drum_Status

                Case ResourceStrings.GetString(82437027)
                    TTotal_Printed = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)
                    TTotal_Printed = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)
                    TTotal_Printed = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)
                    TTotal_Printed = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)
                    TTotal_Printed = ResourceStrings.GetString(82436943)

            End Select

            ' The first report line holds the SNMP total. Its first four semicolon-separated
            ' fields, device name, device serial, date and printer serial, are the same prefix
            ' used by every report and detail line here.
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & Data_Leitura & ";" & Printing_Serial_Number & ResourceStrings.GetString(82381431) & CStr(Total_Printed))

            Try
                ' Every Web_Request URL is built from the same prefix, the IP and the same suffix,
                ' with only the second argument changing. Each reply is split on carriage returns,
                ' and its value is taken from element 1, the second line. A reply with only one
                ' line throws IndexOutOfRangeException, which the Catch below logs.
                Dim Counter_Total_Lines As String() = Web_Request(ResourceStrings.GetString(82381403) & IP & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82404391)).ToString().Split(ControlChars.Cr)
                Dim Counter_1_Lines As String() = Web_Request(ResourceStrings.GetString(82381403) & IP & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405831)).ToString().Split(ControlChars.Cr)
                Dim Counter_2_Lines As String() = Web_Request(ResourceStrings.GetString(82381403) & IP & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405778)).ToString().Split(ControlChars.Cr)
                Dim Counter_3_Lines As String() = Web_Request(ResourceStrings.GetString(82381403) & IP & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405742)).ToString().Split(ControlChars.Cr)
                Dim Counter_4_Lines As String() = Web_Request(ResourceStrings.GetString(82381403) & IP & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405691)).ToString().Split(ControlChars.Cr)
                Web_Request(ResourceStrings.GetString(82381403) & IP & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405641)).ToString().Split(ControlChars.Cr)
                Dim Sum_1_Lines As String() = Web_Request(ResourceStrings.GetString(82381403) & IP & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82406105)).ToString().Split(ControlChars.Cr)
                Dim Sum_2_Lines As String() = Web_Request(ResourceStrings.GetString(82381403) & IP & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82406066)).ToString().Split(ControlChars.Cr)
                Dim Sum_3_Lines As String() = Web_Request(ResourceStrings.GetString(82381403) & IP & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82406029)).ToString().Split(ControlChars.Cr)
                Dim Sum_4_Lines As String() = Web_Request(ResourceStrings.GetString(82381403) & IP & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405988)).ToString().Split(ControlChars.Cr)
                Dim Sum_5_Lines As String() = Web_Request(ResourceStrings.GetString(82381403) & IP & ResourceStrings.GetString(82405877), ResourceStrings.GetString(82405951)).ToString().Split(ControlChars.Cr)

                ' All requests complete before any parsing, so a failed fetch adds no counter
                ' lines. A parse failure midway keeps the lines already added: if Counter_3 fails,
                ' the total, Counter_1 and Counter_2 lines remain.
                Counter_Total = CInt(Counter_Total_Lines(1).Trim())
                Dim Counter_1, Counter_2, Counter_3, Counter_4, Counter_Sum As Integer
                ' And evaluates both conditions. For the matching device name, a web total lower
                ' than the SNMP total is raised to it: a web total of 1200 with an SNMP total of
                ' 1250 reports 1250.
                If _deviceName.ToUpper().Equals(ResourceStrings.GetString(82393135)) And Counter_Total < Total_Printed Then
                    Counter_Total = Total_Printed
                End If
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & Data_Leitura & ";" & Printing_Serial_Number & ResourceStrings.GetString(82436922) & CStr(Counter_Total))
                Counter_1 = CInt(Counter_1_Lines(1).Trim())
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & Data_Leitura & ";" & Printing_Serial_Number & ResourceStrings.GetString(82437538) & CStr(Counter_1))
                Counter_2 = CInt(Counter_2_Lines(1).Trim())
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & Data_Leitura & ";" & Printing_Serial_Number & ResourceStrings.GetString(82437526) & CStr(Counter_2))
                Counter_3 = CInt(Counter_3_Lines(1).Trim())
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & Data_Leitura & ";" & Printing_Serial_Number & ResourceStrings.GetString(82437499) & CStr(Counter_3))
                Counter_4 = CInt(Counter_4_Lines(1).Trim())
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & Data_Leitura & ";" & Printing_Serial_Number & ResourceStrings.GetString(82406371) & CStr(Counter_4))
                ' The summed figure adds the second line of five separate replies. For example,
                ' 10, 20, 0, 5 and 1 give 36. Any one of them failing to convert drops the whole
                ' sum line.
                Counter_Sum = CInt(Sum_1_Lines(1).Trim()) + CInt(Sum_2_Lines(1).Trim()) + CInt(Sum_3_Lines(1).Trim()) + CInt(Sum_4_Lines(1).Trim()) + CInt(Sum_5_Lines(1).Trim())
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & Data_Leitura & ";" & Printing_Serial_Number & ResourceStrings.GetString(82437485) & CStr(Counter_Sum))
            Catch ex As Exception
                ' Each error block is bracketed by the same resource string, with the date
                ' prefixed to the header, IP and message lines, before GravaLogError is called.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd") & ResourceStrings.GetString(82404860))
                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd") & "  Exception  : " & IP)
                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd") & "  Exception  : " & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Try
                ' Position 6 has one resource string replaced by another and is then split on "@".
                ' The value needs an "@" so that element 1 exists for the capacity.
                Array_Print_Units = CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82402819), ResourceStrings.GetString(82403324)).Split("@"c)
                Unit_Description = Array_Print_Units(0).Trim()
                Capacidade = Array_Print_Units(1).Trim()
                Number_Printing_Units = CInt(CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Nivel_Actual = CInt(CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Additional_OIDS_Result = String.Empty
                ' The level percentage is a floating-point division rounded by CInt with banker's
                ' rounding. A level of 37 out of 200 gives 18.5, which becomes 18, and 0 out of
                ' 200 gives 0, which is not saved. A zero unit count gives Infinity or NaN, and
                ' CInt throws OverflowException, which the Catch below logs and which skips the
                ' remaining supplies.
                If CInt(Nivel_Actual / Number_Printing_Units * 100) > 0 Then
                    SaveSupplyLevel(_deviceName, _deviceSerial, Hora_Leitura, Printing_Descriptor, Firmware_Version, Printing_Serial_Number, _dh.Toner, _dh.Color_Black, Unit_Description, Total_Printed, Capacidade, CInt(Nivel_Actual / Number_Printing_Units * 100))
                End If
                ' The detail line is added even when the level is 0 and nothing was saved. This
                ' first line ends with a resource string where the other detail lines end with a
                ' semicolon.
                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & Data_Leitura & ";" & Printing_Serial_Number & ";" & CStr(Total_Printed) & ";" & Unit_Description & ";" & Capacidade & ";" & Additional_OIDS_Result & ";" & _dh.Toner & ";" & CStr(CInt(Nivel_Actual / Number_Printing_Units * 100)) & ResourceStrings.GetString(82436911))

                ' The next four supplies each read three positions in a row: description, unit
                ' count and current level. Here those are 9 to 11, then 12 to 14, 15 to 17 and 18
                ' to 20. All five supply blocks share one Try, so a failure in one skips the
                ' blocks after it, but lines already added stay.
                Unit_Description = CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                ' From here on the capacity field is the text of _dh.Spl_Serial_Doc rather than a
                ' value read from the reply.
                Capacidade = CStr(_dh.Spl_Serial_Doc)
                Number_Printing_Units = CInt(CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Nivel_Actual = CInt(CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                If CInt(Nivel_Actual / Number_Printing_Units * 100) > 0 Then
                    SaveSupplyLevel(_deviceName, _deviceSerial, Hora_Leitura, Printing_Descriptor, Firmware_Version, Printing_Serial_Number, _dh.Transfer_Roller, _dh.Color_Na, Unit_Description, Total_Printed, Capacidade, CInt(Nivel_Actual / Number_Printing_Units * 100))
                End If
                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & Data_Leitura & ";" & Printing_Serial_Number & ";" & CStr(Total_Printed) & ";" & Unit_Description & ";" & Capacidade & ";" & Additional_OIDS_Result & ";" & _dh.Transfer_Roller & ";" & CStr(CInt(Nivel_Actual / Number_Printing_Units * 100)) & ";")

                Unit_Description = CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                Capacidade = CStr(_dh.Spl_Serial_Doc)
                Number_Printing_Units = CInt(CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Nivel_Actual = CInt(CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                If CInt(Nivel_Actual / Number_Printing_Units * 100) > 0 Then
                    SaveSupplyLevel(_deviceName, _deviceSerial, Hora_Leitura, Printing_Descriptor, Firmware_Version, Printing_Serial_Number, _dh.Fuser, _dh.Color_Na, Unit_Description, Total_Printed, Capacidade, CInt(Nivel_Actual / Number_Printing_Units * 100))
                End If
                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & Data_Leitura & ";" & Printing_Serial_Number & ";" & CStr(Total_Printed) & ";" & Unit_Description & ";" & Capacidade & ";" & Additional_OIDS_Result & ";" & _dh.Fuser & ";" & CStr(CInt(Nivel_Actual / Number_Printing_Units * 100)) & ";")

                Unit_Description = CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                Capacidade = CStr(_dh.Spl_Serial_Doc)
                Number_Printing_Units = CInt(CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Nivel_Actual = CInt(CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                If CInt(Nivel_Actual / Number_Printing_Units * 100) > 0 Then
                    SaveSupplyLevel(_deviceName, _deviceSerial, Hora_Leitura, Printing_Descriptor, Firmware_Version, Printing_Serial_Number, ResourceStrings.GetString(82404770), _dh.Color_Na, Unit_Description, Total_Printed, Capacidade, CInt(Nivel_Actual / Number_Printing_Units * 100))
                End If
                ' For these last two supplies, a fixed resource string replaces both the separator
                ' and the _dh type field used in the earlier detail lines.
                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & Data_Leitura & ";" & Printing_Serial_Number & ";" & CStr(Total_Printed) & ";" & Unit_Description & ";" & Capacidade & ";" & Additional_OIDS_Result & ResourceStrings.GetString(82404766) & CStr(CInt(Nivel_Actual / Number_Printing_Units * 100)) & ";")

                Unit_Description = CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                Capacidade = CStr(_dh.Spl_Serial_Doc)
                Number_Printing_Units = CInt(CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 19), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Nivel_Actual = CInt(CallByName(CallByName(CallByName(data, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 20), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                If CInt(Nivel_Actual / Number_Printing_Units * 100) > 0 Then
                    SaveSupplyLevel(_deviceName, _deviceSerial, Hora_Leitura, Printing_Descriptor, Firmware_Version, Printing_Serial_Number, ResourceStrings.GetString(82404770), _dh.Color_Na, Unit_Description, Total_Printed, Capacidade, CInt(Nivel_Actual / Number_Printing_Units * 100))
                End If
                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & Data_Leitura & ";" & Printing_Serial_Number & ";" & CStr(Total_Printed) & ";" & Unit_Description & ";" & Capacidade & ";" & Additional_OIDS_Result & ResourceStrings.GetString(82404766) & CStr(CInt(Nivel_Actual / Number_Printing_Units * 100)) & ";")
            Catch ex As Exception
                ' This header also names the printing descriptor from position 0, joined to the IP
                ' by a resource string.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd") & ResourceStrings.GetString(82396814))
                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd") & "  Exception  : " & Printing_Descriptor & ResourceStrings.GetString(82414481) & IP)
                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd") & "  Exception  : " & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Both alert lookups sit outside the inner Try blocks, so they still run after a
            ' counter or supply failure. The second one also receives the resolved printer serial
            ' and the SNMP total.
            Alertas = GetDeviceAlerts(IP, Community, SNMP_Version)

            Eventos = _deviceEvents.GetDeviceAlerts(IP, Community, SNMP_Version, Printing_Serial_Number, _deviceName, _deviceSerial, Total_Printed)

            ' WriteXMLData and SaveInventoryReport share one Try, so if writing the XML throws,
            ' the inventory report is not saved for this poll.
            Try
                ' TTotal_Printed, set by the Drum_Status mapping, is passed to
                ' SaveInventoryReport, together with the fixed "dbo" and "output" identifiers set
                ' at the start and two empty strings.
                WriteXMLData(IP, Community, SNMP_Version, Firmware_Version, Printing_Descriptor, Printing_Serial_Number, Data_Leitura)

                'ADICIONADO A TABELA DE MONITORIZAÇÂO DO WEB SERICE 
                SaveInventoryReport(_deviceName, _deviceSerial, Data_Leitura, Firmware_Version, Printing_Descriptor, Printing_Serial_Number, Local_group, Printing_Unit_Status, TTotal_Printed, String.Empty, String.Empty, IP, Status_Unidade, DeviceObjectID, OutputID)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd") & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd") & "  Exception  : " & IP)
                _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd") & "  Exception  : " & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

        Catch ex As SnmpSharpNet.SnmpException

            ' Only SnmpException is caught here. It comes from the request stage, so no report,
            ' detail or inventory data from this poll is written after it.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd") & ResourceStrings.GetString(82404860))
            _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd") & "  Exception  : " & IP)
            _errorLog.Add(Format(DateTime.Now, "yyyy-MM-dd") & "  Exception  : " & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

    End Sub

End Class
