' Polls one printer over SNMP and turns the answers into counter, supply-level and inventory
' records. Each of the two methods first sends one Get through a UdpTarget to the host. It then
' reads status, identity, maintenance values, five page counters and one supply-level text through
' QueryValueText and QueryValueInt. The counters become _reportLines entries, and the supply text
' is cut into four levels that become _detailLines entries and SaveSupplyLevel calls. The identity
' values go to WriteXMLData and SaveInventoryReport, and alert and event lookups close the run by
' filling Alertas and Eventos. Both methods share the fields _reportLines, _detailLines,
' _errorLog, _deviceName, _deviceSerial and _dh, and report failures by appending to _errorLog and
' calling GravaLogError.
Imports SnmpSharpNet

Partial Public Class GetData


    ' snmp request function handling /individual pages
    Private Sub CollectDeviceData6(ByVal as_PrinterHost As String, ByVal as_Community As String, ByVal as_SnmpVersion As String, ByVal abl_IncludeSpoolers As Boolean)

        ' This outer block catches only SnmpSharpNet.SnmpException. Any other exception type
        ' raised outside the two inner Try blocks leaves the method to the caller. An
        ' SnmpException raised outside the inner blocks skips every step after it, including the
        ' saves.
        Try
            Dim ls_LastCheck As String
            Dim ls_Manufactor As String

            ' The community text is wrapped as an OctetString because AgentParameters takes it in
            ' that form. The same AgentParameters object later carries both the community and the
            ' chosen SNMP version into the Request call.
            Dim ao_Community As OctetString = New OctetString(as_Community)

            Dim ao_Parameters As AgentParameters = New AgentParameters(ao_Community)

            ' These two values come from fixed resources, not from the device, and are passed
            ' unchanged to SaveInventoryReport at the end.
            Dim is_SerialPrinter As String = ResourceStrings.GetString(82439336)
            Dim is_SerialCPU As String = ResourceStrings.GetString(82437233)

            ' is_DateAdd and ls_LastCheck come from two separate reads of DateTime.Now with
            ' different formats, so they can differ slightly. is_DateAdd goes into every line and
            ' into SaveInventoryReport; ls_LastCheck goes only into SaveSupplyLevel.
            Dim is_DateAdd As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ls_LastCheck = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Only _reportLines is reset here. This method does not clear _detailLines, so supply
            ' entries are appended to whatever that list already holds.
            _reportLines.Clear()
            ' ToUpper and Trim make the match ignore letter case and surrounding spaces in the
            ' caller's text. When no case matches, ao_Parameters.Version keeps the value the
            ' AgentParameters constructor gave it.
            Dim ls_SnmpVers As String = as_SnmpVersion.ToUpper.Trim
            Select Case ls_SnmpVers
                Case ResourceStrings.GetString(82414588)
                    ao_Parameters.Version = SnmpVersion.Ver1
                    ' Construct SNMP v1 packet
                    Dim pkt As New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    ao_Parameters.Version = SnmpVersion.Ver2
                    Dim pkt As New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    ao_Parameters.Version = SnmpVersion.Ver3
                    Dim pkt As New SnmpV3Packet()
            End Select

            ' Set IP address of the SNMP agent (device/server) to query

            Dim ao_Address As IpAddress = New IpAddress(as_PrinterHost)

            ' Construct target
            Dim transportTarget As UdpTarget = New UdpTarget(ao_Address, 161, 2000, 1)
            ' Pdu class used for all requests
            Dim pdu As Pdu = New Pdu(PduType.Get)
            ' UdpTarget is built for agent port 161, a 2000 ms timeout and 1 retry. The Get
            ' carries a Pdu with no variables added, and its reply is not read. What matters here
            ' is whether Request throws. Finally closes the UDP socket either way, and an
            ' SnmpException from Request then reaches the outer Catch before any value is read.
            Try
                transportTarget.Request(pdu, ao_Parameters)
            Finally
                transportTarget.Close()
            End Try

            ' Stays empty when the device status matches none of the five cases below (there is no
            ' Case Else), and SaveInventoryReport stores it that way.
            Dim ls_Status As String = String.Empty
            Dim ls_StatusSNMP As String


            ' Obtem Estado Impresora
            ' .---------------------------------
            ls_StatusSNMP = QueryValueText(as_PrinterHost, as_Community, as_SnmpVersion, ResourceStrings.GetString(82442432))
            ' Each Case compares against the whole returned string, and the first equal case sets
            ' the label. That label is the ls_Status value later handed to SaveInventoryReport.
            Select Case ls_StatusSNMP
                Case ResourceStrings.GetString(82437027)
                    ls_Status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    ls_Status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    ls_Status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    ls_Status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    ls_Status = ResourceStrings.GetString(82436943)
            End Select


            '-----------------------------------------------
            ls_Manufactor = QueryValueText(as_PrinterHost, as_Community, as_SnmpVersion, ResourceStrings.GetString(82386066))

            ' Each value below is fetched by its own call with the same host, community and
            ' version, in this order. ls_SerialNumber is the serial the device reports. It becomes
            ' the fourth field of every report and detail line and is passed to WriteXMLData,
            ' SaveInventoryReport and the event lookup.
            Dim ls_SerialNumber As String = QueryValueText(as_PrinterHost, as_Community, as_SnmpVersion, ResourceStrings.GetString(82390088))

            ' ls_Place, ls_Model and ls_SerialSPL are used only as SaveInventoryReport arguments.
            Dim ls_Place As String = QueryValueText(as_PrinterHost, as_Community, as_SnmpVersion, ResourceStrings.GetString(82392851))

            Dim ls_Model As String = QueryValueText(as_PrinterHost, as_Community, as_SnmpVersion, ResourceStrings.GetString(82439233))

            Dim ls_SerialSPL As String = QueryValueText(as_PrinterHost, as_Community, as_SnmpVersion, ResourceStrings.GetString(82442456))


            ' MaintenanceLevel (desgaste)
            Dim ls_PgMantLVLTitle As String = QueryValueText(as_PrinterHost, as_Community, as_SnmpVersion, ResourceStrings.GetString(82436187))
            ' The maintenance title and level are read separately and reach only
            ' SaveInventoryReport, as two distinct arguments.
            Dim ls_PgMantLVL As String = QueryValueText(as_PrinterHost, as_Community, as_SnmpVersion, ResourceStrings.GetString(82436163))


            ' Obtem el total de Paginas
            ' .------------------------------------

            Dim iipart As Integer


            ' iipart is the total counter. It goes into the first report line, every detail line,
            ' SaveSupplyLevel and the event collection.
            iipart = QueryValueInt(as_PrinterHost, as_Community, as_SnmpVersion, ResourceStrings.GetString(82439498))

            ' Each of these four counters gets its own _reportLines entry. Unlike iipart, they do
            ' not reach the supply records or the event lookup.
            Dim ipart_1 As Integer = QueryValueInt(as_PrinterHost, as_Community, as_SnmpVersion, ResourceStrings.GetString(82397360))
            Dim ipart_2 As Integer = QueryValueInt(as_PrinterHost, as_Community, as_SnmpVersion, ResourceStrings.GetString(82397317))
            Dim ipart_3 As Integer = QueryValueInt(as_PrinterHost, as_Community, as_SnmpVersion, ResourceStrings.GetString(82397947))
            Dim ipart_4 As Integer = QueryValueInt(as_PrinterHost, as_Community, as_SnmpVersion, ResourceStrings.GetString(82398781))
            '---------------------------------------



            Dim ls_MyTonerLevels As String = QueryValueText(as_PrinterHost, as_Community, as_SnmpVersion, ResourceStrings.GetString(82397575))
            '----------------------------------------------------------------

            '-------------------------------------------------------------------------------
            'Color/Unidad
            Dim ls_MyInfoPercent As String = ResourceStrings.GetString(82391832)


            ' Both variables are reused by the four supply steps, and each step overwrites them in
            ' turn.
            Dim is_MyDescription As String
            Dim il_TonerLevel As Integer


            ' All five report lines share one prefix: device name, device serial, is_DateAdd and
            ' ls_SerialNumber, joined by the 82438990 separator. A per-counter label resource
            ' follows, and & appends the count as text. For iipart = 12345, the first line ends
            ' with its label followed by 12345.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + is_DateAdd + ResourceStrings.GetString(82438990) + ls_SerialNumber + ResourceStrings.GetString(82436922) & iipart)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + is_DateAdd + ResourceStrings.GetString(82438990) + ls_SerialNumber + ResourceStrings.GetString(82437538) & ipart_1)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + is_DateAdd + ResourceStrings.GetString(82438990) + ls_SerialNumber + ResourceStrings.GetString(82437526) & ipart_2)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + is_DateAdd + ResourceStrings.GetString(82438990) + ls_SerialNumber + ResourceStrings.GetString(82397900) & ipart_3)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + is_DateAdd + ResourceStrings.GetString(82438990) + ls_SerialNumber + ResourceStrings.GetString(82437485) & ipart_4)

            'System parameters

            Try
                'Toner
                ' ls_TipoInfo define la Unidad o Color del insumo
                ' is_Tarea={T=Toner,DP=Unidad Tambor de imagen,N=Nota,L=Unidad laser,F=Unidad de fusión}

                Dim ls_TipoInfo As String = ResourceStrings.GetString(82391830)
                ' All four supplies take the same _dh.Spl_Serial_Doc. Toner and drum are tagged
                ' with _dh.Color_Black, while laser and fuser use _dh.Color_Na.
                Dim ls_srSerialDev As String = _dh.Spl_Serial_Doc
                Dim ls_ColorInfo As String = _dh.Color_Black

                is_MyDescription = _dh.Toner

                ' Finds the toner marker resource in the supply text and takes 20 characters from
                ' it. It keeps characters 15 to 19, removes the 82412121 resource, and reads the
                ' remainder as hexadecimal. Dividing by 100 gives a Double, which the Integer
                ' assignment rounds to even. For example, hex 0FA5 is 4005, so 40.05 becomes 40;
                ' hex 00FA is 250, so 2.5 becomes 2. A missing marker (IndexOf returns -1), fewer
                ' than 20 characters after it, or non-hex digits throw and jump to the Catch.
                il_TonerLevel = Convert.ToInt32(ls_MyTonerLevels.Substring(ls_MyTonerLevels.IndexOf(ResourceStrings.GetString(82392312)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100
                ' Field order of a detail line: name, device serial, date, reported serial, total
                ' counter, supply type, _dh serial, the fixed 82392178 resource, description,
                ' level and color, all separated by 82438990. Anything reading _detailLines
                ' depends on this order, and all four supply steps build it identically.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + is_DateAdd + ResourceStrings.GetString(82438990) + ls_SerialNumber + ResourceStrings.GetString(82438990) & iipart & ResourceStrings.GetString(82438990) + ls_TipoInfo + ResourceStrings.GetString(82438990) + ls_srSerialDev + ResourceStrings.GetString(82438990) + ResourceStrings.GetString(82392178) + ResourceStrings.GetString(82438990) + is_MyDescription + ResourceStrings.GetString(82438990) & il_TonerLevel & ResourceStrings.GetString(82438990) + ls_ColorInfo)
                ' Runs only after the level parsed and the detail line was added. A supply whose
                ' level throws gets neither a detail line nor a SaveSupplyLevel call.
                SaveSupplyLevel(_deviceName, _deviceSerial, ls_LastCheck, ls_Manufactor, ls_MyInfoPercent, ls_SerialNumber, is_MyDescription, ls_ColorInfo, ls_TipoInfo, iipart, ls_srSerialDev, il_TonerLevel)

                'Drum_Photoconductor
                is_MyDescription = _dh.Drum_Photoconductor
                ' Toner, drum, laser and fuser share one Try and one Catch. An exception at
                ' any supply skips it and every supply after it and is logged, so the
                ' order decides what is still recorded.
                ls_TipoInfo = ResourceStrings.GetString(82395878)
                ' Each supply step sets description, type, serial and color before parsing, so no
                ' value carries over from the previous supply.
                ls_srSerialDev = _dh.Spl_Serial_Doc
                ls_ColorInfo = _dh.Color_Black
                ' Uses the same 20/15/5 slicing as the toner step, and only the marker resource
                ' differs. Each marker therefore needs at least 20 characters of text from its
                ' position to the end.
                il_TonerLevel = Convert.ToInt32(ls_MyTonerLevels.Substring(ls_MyTonerLevels.IndexOf(ResourceStrings.GetString(82392291)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + is_DateAdd + ResourceStrings.GetString(82438990) + ls_SerialNumber + ResourceStrings.GetString(82438990) & iipart & ResourceStrings.GetString(82438990) + ls_TipoInfo + ResourceStrings.GetString(82438990) + _
                       ls_srSerialDev + ResourceStrings.GetString(82438990) + ResourceStrings.GetString(82392178) + ResourceStrings.GetString(82438990) + is_MyDescription + ResourceStrings.GetString(82438990) & il_TonerLevel & ResourceStrings.GetString(82438990) + ls_ColorInfo)
                SaveSupplyLevel(_deviceName, _deviceSerial, ls_LastCheck, ls_Manufactor, ls_MyInfoPercent, ls_SerialNumber, is_MyDescription, ls_ColorInfo, ls_TipoInfo, iipart, ls_srSerialDev, il_TonerLevel)

                'Laser
                is_MyDescription = _dh.Laser
                ls_TipoInfo = ResourceStrings.GetString(82392282)
                ls_srSerialDev = _dh.Spl_Serial_Doc
                ls_ColorInfo = _dh.Color_Na
                ' The laser level is recorded only if both the toner and drum levels parsed
                ' without throwing.
                il_TonerLevel = Convert.ToInt32(ls_MyTonerLevels.Substring(ls_MyTonerLevels.IndexOf(ResourceStrings.GetString(82392269)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + is_DateAdd + ResourceStrings.GetString(82438990) + ls_SerialNumber + ResourceStrings.GetString(82438990) & iipart & ResourceStrings.GetString(82438990) + ls_TipoInfo + ResourceStrings.GetString(82438990) + _
                       ls_srSerialDev + ResourceStrings.GetString(82438990) + ResourceStrings.GetString(82392178) + ResourceStrings.GetString(82438990) + is_MyDescription + ResourceStrings.GetString(82438990) & il_TonerLevel & ResourceStrings.GetString(82438990) + ls_ColorInfo)
                SaveSupplyLevel(_deviceName, _deviceSerial, ls_LastCheck, ls_Manufactor, ls_MyInfoPercent, ls_SerialNumber, is_MyDescription, ls_ColorInfo, ls_TipoInfo, iipart, ls_srSerialDev, il_TonerLevel)

                'Fuser
                is_MyDescription = _dh.Fuser
                ls_TipoInfo = ResourceStrings.GetString(82397805)
                ls_srSerialDev = _dh.Spl_Serial_Doc
                ls_ColorInfo = _dh.Color_Na
                ' The fuser marker is parsed last, so the fuser is recorded only when all three
                ' earlier supplies succeeded.
                il_TonerLevel = Convert.ToInt32(ls_MyTonerLevels.Substring(ls_MyTonerLevels.IndexOf(ResourceStrings.GetString(82392247)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + is_DateAdd + ResourceStrings.GetString(82438990) + ls_SerialNumber + ResourceStrings.GetString(82438990) & iipart & ResourceStrings.GetString(82438990) + ls_TipoInfo + ResourceStrings.GetString(82438990) + _
                       ls_srSerialDev + ResourceStrings.GetString(82438990) + ResourceStrings.GetString(82392178) + ResourceStrings.GetString(82438990) + is_MyDescription + ResourceStrings.GetString(82438990) & il_TonerLevel & ResourceStrings.GetString(82438990) + ls_ColorInfo)
                SaveSupplyLevel(_deviceName, _deviceSerial, ls_LastCheck, ls_Manufactor, ls_MyInfoPercent, ls_SerialNumber, is_MyDescription, ls_ColorInfo, ls_TipoInfo, iipart, ls_srSerialDev, il_TonerLevel)
            Catch ex As Exception
                ' The log gets four entries: a divider, the timestamped host, the timestamped
                ' exception message, and another divider. GravaLogError then persists them, and
                ' execution continues to the inventory save below.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + as_PrinterHost)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Persiste datos de Consumibles en tabla de dispositivos
            '--------------------------------

            Try

                ' Runs even when the supply block stopped early. If WriteXMLData throws, SaveInventoryReport
                ' is skipped for this poll and the failure goes to the error log instead.
                WriteXMLData(as_PrinterHost, as_Community, as_SnmpVersion, ls_MyInfoPercent, ls_Manufactor, ls_SerialNumber, is_DateAdd)

                ' SaveInventoryReport takes is_DateAdd as its timestamp. It receives ls_Status
                ' even when that is empty, plus the fixed is_SerialPrinter and is_SerialCPU
                ' values.
                SaveInventoryReport(_deviceName, _deviceSerial, is_DateAdd, ls_MyInfoPercent, ls_Manufactor, ls_SerialNumber, ls_Place, ls_SerialSPL, ls_Status, ls_PgMantLVL, ls_PgMantLVLTitle, as_PrinterHost, ls_Model, is_SerialPrinter, is_SerialCPU)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' Unlike the supply-block log, this entry records a fixed message resource instead
                ' of the host.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try


            'Mantenimiento

            Alertas = GetDeviceAlerts(as_PrinterHost, as_Community, as_SnmpVersion)
            ' The event lookup runs after GetDeviceAlerts, whether or not either inner block
            ' failed. It gets iipart and the identity fields along with the connection values. An
            ' SnmpException from either lookup reaches the outer Catch, and any records already
            ' saved stay in place.
            Eventos = _deviceEvents.GetDeviceAlerts(as_PrinterHost, as_Community, as_SnmpVersion, ls_SerialNumber, _deviceName, _deviceSerial, iipart)

        Catch ex As SnmpSharpNet.SnmpException
            ' handle exceptions

            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' The SNMP failure log adds a fixed message line before the host and exception lines.
            ' GravaLogError is called after the entries are added, as in the inner handlers.
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82397518))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + as_PrinterHost)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    ''' <summary>
    ''' Runs the same steps, resource keys, parsing and saves, in the same order, as
    ''' CollectDeviceData6. A change to the line formats or call order in one method leaves the
    ''' other producing the earlier form unless both are edited.
    ''' </summary>
    Private Sub CollectDeviceDataCopy(ByVal as_PrinterHost As String, ByVal as_Community As String, ByVal as_SnmpVersion As String, ByVal abl_IncludeSpoolers As Boolean)
        ' Only an SnmpException raised outside the two inner Try blocks is handled here. Other
        ' exception types escape to the caller.
        Try
            Dim ls_LastCheck As String
            Dim ls_Manufactor As String

            Dim ao_Community As OctetString = New OctetString(as_Community)

            Dim ao_Parameters As AgentParameters = New AgentParameters(ao_Community)

            Dim is_SerialPrinter As String = ResourceStrings.GetString(82439336)
            Dim is_SerialCPU As String = ResourceStrings.GetString(82437233)

            Dim is_DateAdd As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ls_LastCheck = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' _detailLines is left as it is, and new supply entries are appended after any
            ' existing ones.
            _reportLines.Clear()
            ' Version matching uses the uppercased, trimmed text. An unmatched version leaves
            ' AgentParameters at its constructed default.
            Dim ls_SnmpVers As String = as_SnmpVersion.ToUpper.Trim
            Select Case ls_SnmpVers
                Case ResourceStrings.GetString(82414588)
                    ao_Parameters.Version = SnmpVersion.Ver1
                    ' Construct SNMP v1 packet
                    Dim pkt As New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    ao_Parameters.Version = SnmpVersion.Ver2
                    Dim pkt As New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    ao_Parameters.Version = SnmpVersion.Ver3
                    Dim pkt As New SnmpV3Packet()
            End Select

            ' Set IP address of the SNMP agent (device/server) to query

            Dim ao_Address As IpAddress = New IpAddress(as_PrinterHost)

            ' Construct target
            Dim transportTarget As UdpTarget = New UdpTarget(ao_Address, 161, 2000, 1)
            ' Pdu class used for all requests
            Dim pdu As Pdu = New Pdu(PduType.Get)
            ' If Request throws, Finally still closes the socket, and the exception skips all
            ' later queries, saves and lookups.
            Try
                transportTarget.Request(pdu, ao_Parameters)
            Finally
                transportTarget.Close()
            End Try

            ' Starts empty and is set only when the raw status equals one of the five case values
            ' below.
            Dim ls_Status As String = String.Empty
            Dim ls_StatusSNMP As String


            ' Obtem Estado Impresora
            ' .---------------------------------
            ls_StatusSNMP = QueryValueText(as_PrinterHost, as_Community, as_SnmpVersion, ResourceStrings.GetString(82442432))
            Select Case ls_StatusSNMP
                Case ResourceStrings.GetString(82437027)
                    ls_Status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    ls_Status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    ls_Status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    ls_Status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    ls_Status = ResourceStrings.GetString(82436943)
            End Select


            '-----------------------------------------------
            ls_Manufactor = QueryValueText(as_PrinterHost, as_Community, as_SnmpVersion, ResourceStrings.GetString(82386066))

            Dim ls_SerialNumber As String = QueryValueText(as_PrinterHost, as_Community, as_SnmpVersion, ResourceStrings.GetString(82390088))

            Dim ls_Place As String = QueryValueText(as_PrinterHost, as_Community, as_SnmpVersion, ResourceStrings.GetString(82392851))

            Dim ls_Model As String = QueryValueText(as_PrinterHost, as_Community, as_SnmpVersion, ResourceStrings.GetString(82439233))

            Dim ls_SerialSPL As String = QueryValueText(as_PrinterHost, as_Community, as_SnmpVersion, ResourceStrings.GetString(82442456))


            ' MaintenanceLevel (desgaste)
            Dim ls_PgMantLVLTitle As String = QueryValueText(as_PrinterHost, as_Community, as_SnmpVersion, ResourceStrings.GetString(82436187))
            Dim ls_PgMantLVL As String = QueryValueText(as_PrinterHost, as_Community, as_SnmpVersion, ResourceStrings.GetString(82436163))


            ' Obtem el total de Paginas
            ' .------------------------------------

            Dim iipart As Integer


            ' The total counter is reused beyond its report line: every detail line, each
            ' SaveSupplyLevel call and the event lookup receive it.
            iipart = QueryValueInt(as_PrinterHost, as_Community, as_SnmpVersion, ResourceStrings.GetString(82439498))

            Dim ipart_1 As Integer = QueryValueInt(as_PrinterHost, as_Community, as_SnmpVersion, ResourceStrings.GetString(82397360))
            Dim ipart_2 As Integer = QueryValueInt(as_PrinterHost, as_Community, as_SnmpVersion, ResourceStrings.GetString(82397317))
            Dim ipart_3 As Integer = QueryValueInt(as_PrinterHost, as_Community, as_SnmpVersion, ResourceStrings.GetString(82397947))
            Dim ipart_4 As Integer = QueryValueInt(as_PrinterHost, as_Community, as_SnmpVersion, ResourceStrings.GetString(82398781))
            '---------------------------------------



            Dim ls_MyTonerLevels As String = QueryValueText(as_PrinterHost, as_Community, as_SnmpVersion, ResourceStrings.GetString(82397575))
            '----------------------------------------------------------------

            '-------------------------------------------------------------------------------
            'Color/Unidad
            Dim ls_MyInfoPercent As String = ResourceStrings.GetString(82391832)


            Dim is_MyDescription As String
            Dim il_TonerLevel As Integer


            ' Each entry is name, device serial, date and reported serial, then a counter label
            ' and its value. Only the label resource and counter variable change across the five
            ' lines.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + is_DateAdd + ResourceStrings.GetString(82438990) + ls_SerialNumber + ResourceStrings.GetString(82436922) & iipart)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + is_DateAdd + ResourceStrings.GetString(82438990) + ls_SerialNumber + ResourceStrings.GetString(82437538) & ipart_1)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + is_DateAdd + ResourceStrings.GetString(82438990) + ls_SerialNumber + ResourceStrings.GetString(82437526) & ipart_2)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + is_DateAdd + ResourceStrings.GetString(82438990) + ls_SerialNumber + ResourceStrings.GetString(82397900) & ipart_3)
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + is_DateAdd + ResourceStrings.GetString(82438990) + ls_SerialNumber + ResourceStrings.GetString(82437485) & ipart_4)

            'System parameters

            Try
                'Toner
                ' ls_TipoInfo define la Unidad o Color del insumo
                ' is_Tarea={T=Toner,DP=Unidad Tambor de imagen,N=Nota,L=Unidad laser,F=Unidad de fusión}

                Dim ls_TipoInfo As String = ResourceStrings.GetString(82391830)
                Dim ls_srSerialDev As String = _dh.Spl_Serial_Doc
                Dim ls_ColorInfo As String = _dh.Color_Black

                is_MyDescription = _dh.Toner

                ' The five characters at offset 15 after the marker, with the 82412121 resource
                ' removed, are read as base 16 and divided by 100. Hex 0096 is 150, and 1.5 rounds
                ' to even as 2. Hex 1388 is 5000, which gives exactly 50. A marker that is absent
                ' or too close to the end makes Substring throw, so this supply and the rest are
                ' skipped.
                il_TonerLevel = Convert.ToInt32(ls_MyTonerLevels.Substring(ls_MyTonerLevels.IndexOf(ResourceStrings.GetString(82392312)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100
                ' The field order here must stay aligned with CollectDeviceData6, because both
                ' append to the same _detailLines list.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + is_DateAdd + ResourceStrings.GetString(82438990) + ls_SerialNumber + ResourceStrings.GetString(82438990) & iipart & ResourceStrings.GetString(82438990) + ls_TipoInfo + ResourceStrings.GetString(82438990) + ls_srSerialDev + ResourceStrings.GetString(82438990) + ResourceStrings.GetString(82392178) + ResourceStrings.GetString(82438990) + is_MyDescription + ResourceStrings.GetString(82438990) & il_TonerLevel & ResourceStrings.GetString(82438990) + ls_ColorInfo)
                ' The detail line is added before SaveSupplyLevel. If SaveSupplyLevel throws, the
                ' detail line remains but later supplies are skipped.
                SaveSupplyLevel(_deviceName, _deviceSerial, ls_LastCheck, ls_Manufactor, ls_MyInfoPercent, ls_SerialNumber, is_MyDescription, ls_ColorInfo, ls_TipoInfo, iipart, ls_srSerialDev, il_TonerLevel)

                'Drum_Photoconductor
                is_MyDescription = _dh.Drum_Photoconductor
                ls_TipoInfo = ResourceStrings.GetString(82395878)
                ls_srSerialDev = _dh.Spl_Serial_Doc
                ls_ColorInfo = _dh.Color_Black
                il_TonerLevel = Convert.ToInt32(ls_MyTonerLevels.Substring(ls_MyTonerLevels.IndexOf(ResourceStrings.GetString(82392291)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + is_DateAdd + ResourceStrings.GetString(82438990) + ls_SerialNumber + ResourceStrings.GetString(82438990) & iipart & ResourceStrings.GetString(82438990) + ls_TipoInfo + ResourceStrings.GetString(82438990) + _
                       ls_srSerialDev + ResourceStrings.GetString(82438990) + ResourceStrings.GetString(82392178) + ResourceStrings.GetString(82438990) + is_MyDescription + ResourceStrings.GetString(82438990) & il_TonerLevel & ResourceStrings.GetString(82438990) + ls_ColorInfo)
                SaveSupplyLevel(_deviceName, _deviceSerial, ls_LastCheck, ls_Manufactor, ls_MyInfoPercent, ls_SerialNumber, is_MyDescription, ls_ColorInfo, ls_TipoInfo, iipart, ls_srSerialDev, il_TonerLevel)

                'Laser
                is_MyDescription = _dh.Laser
                ls_TipoInfo = ResourceStrings.GetString(82392282)
                ls_srSerialDev = _dh.Spl_Serial_Doc
                ls_ColorInfo = _dh.Color_Na
                il_TonerLevel = Convert.ToInt32(ls_MyTonerLevels.Substring(ls_MyTonerLevels.IndexOf(ResourceStrings.GetString(82392269)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + is_DateAdd + ResourceStrings.GetString(82438990) + ls_SerialNumber + ResourceStrings.GetString(82438990) & iipart & ResourceStrings.GetString(82438990) + ls_TipoInfo + ResourceStrings.GetString(82438990) + _
                       ls_srSerialDev + ResourceStrings.GetString(82438990) + ResourceStrings.GetString(82392178) + ResourceStrings.GetString(82438990) + is_MyDescription + ResourceStrings.GetString(82438990) & il_TonerLevel & ResourceStrings.GetString(82438990) + ls_ColorInfo)
                SaveSupplyLevel(_deviceName, _deviceSerial, ls_LastCheck, ls_Manufactor, ls_MyInfoPercent, ls_SerialNumber, is_MyDescription, ls_ColorInfo, ls_TipoInfo, iipart, ls_srSerialDev, il_TonerLevel)

                'Fuser
                is_MyDescription = _dh.Fuser
                ls_TipoInfo = ResourceStrings.GetString(82397805)
                ls_srSerialDev = _dh.Spl_Serial_Doc
                ls_ColorInfo = _dh.Color_Na
                il_TonerLevel = Convert.ToInt32(ls_MyTonerLevels.Substring(ls_MyTonerLevels.IndexOf(ResourceStrings.GetString(82392247)), 20).Substring(15, 5).Replace(ResourceStrings.GetString(82412121), String.Empty), 16) / 100
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + is_DateAdd + ResourceStrings.GetString(82438990) + ls_SerialNumber + ResourceStrings.GetString(82438990) & iipart & ResourceStrings.GetString(82438990) + ls_TipoInfo + ResourceStrings.GetString(82438990) + _
                       ls_srSerialDev + ResourceStrings.GetString(82438990) + ResourceStrings.GetString(82392178) + ResourceStrings.GetString(82438990) + is_MyDescription + ResourceStrings.GetString(82438990) & il_TonerLevel & ResourceStrings.GetString(82438990) + ls_ColorInfo)
                SaveSupplyLevel(_deviceName, _deviceSerial, ls_LastCheck, ls_Manufactor, ls_MyInfoPercent, ls_SerialNumber, is_MyDescription, ls_ColorInfo, ls_TipoInfo, iipart, ls_srSerialDev, il_TonerLevel)
            Catch ex As Exception
                ' Logs the host and the exception message with timestamps between two dividers,
                ' then calls GravaLogError. The method then continues with the inventory save.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + as_PrinterHost)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Persiste datos de Consumibles en tabla de dispositivos
            '--------------------------------

            Try

                ' Runs even when the supply block stopped early. A throw here skips SaveInventoryReport and
                ' is logged.
                WriteXMLData(as_PrinterHost, as_Community, as_SnmpVersion, ls_MyInfoPercent, ls_Manufactor, ls_SerialNumber, is_DateAdd)

                ' This call runs only if WriteXMLData returned normally. Both calls use
                ' is_DateAdd, not ls_LastCheck.
                SaveInventoryReport(_deviceName, _deviceSerial, is_DateAdd, ls_MyInfoPercent, ls_Manufactor, ls_SerialNumber, ls_Place, ls_SerialSPL, ls_Status, ls_PgMantLVL, ls_PgMantLVLTitle, as_PrinterHost, ls_Model, is_SerialPrinter, is_SerialCPU)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try


            'Mantenimiento

            Alertas = GetDeviceAlerts(as_PrinterHost, as_Community, as_SnmpVersion)
            ' Receives the same reported serial, device name, device serial and total counter as
            ' in CollectDeviceData6. It runs regardless of failures in the inner blocks.
            Eventos = _deviceEvents.GetDeviceAlerts(as_PrinterHost, as_Community, as_SnmpVersion, ls_SerialNumber, _deviceName, _deviceSerial, iipart)

        Catch ex As SnmpSharpNet.SnmpException
            ' handle exceptions

            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' Adds a fixed SNMP-failure message, the host and the exception message, each
            ' timestamped, between dividers, then persists them with GravaLogError.
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82397518))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + as_PrinterHost)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub
End Class
