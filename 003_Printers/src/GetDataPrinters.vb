' Polls a networked printer over SNMP and turns the answers into report lines, an XML record and
' an inventory save. Each routine builds one Get request with a fixed list of OIDs taken from
' ResourceStrings, sends it once, and reads the answers by their position in the response. It then
' makes extra single-value reads through QueryValueInt and one call per consumable through
' PollDeviceCounters or QueryTonerLevels. The routines share the class fields _reportLines,
' _detailLines, _errorLog, _deviceName, _deviceSerial and _dh. Both clear the report lists first
' and call WriteXMLData before SaveInventoryReport. SnmpException failures are written to
' _errorLog and flushed with GravaLogError.
Imports SnmpSharpNet

Partial Public Class GetData

#Region " Variaveis "

#End Region

#Region " Leitura de Informações do Printer"

    ''' <summary>
    ''' Reads identity and counter values from one device, writes five counter lines to _reportLines
    ''' and polls eight consumables through PollDeviceCounters. The log parameter is not read here.
    ''' Any exception other than SnmpException that is raised outside the inner Try leaves the
    ''' method, including a failed string-to-Integer conversion.
    ''' </summary>
    Private Sub PollConsumableLevels(ByVal ip As String, ByVal comunit As String, ByVal ver As String, ByVal log As Boolean)
        Try
            ' Sets the shared DeviceHomolog field before any network work, so it is set even when
            ' the poll later fails. PollDeviceAlerts does not touch this field.
            DeviceHomolog = ResourceStrings.GetString(82437252)
            Dim value As String
            Dim iCountICPLifeCount As Integer,
                model, serial, dt, verIdentify, percent, icpModel As String
            Dim result As Object

            ' The community string is wrapped in an OctetString because AgentParameters takes one;
            ' this is the only credential used for the Get below and for every QueryValueInt call,
            ' which receive comunit again.
            Dim oct As New OctetString(comunit)
            Dim param As New AgentParameters(oct)
            ' sNome and sIP are fixed resource values and do not come from the device; they are
            ' passed through unchanged as the last two arguments of SaveInventoryReport.
            Dim sNome As String = ResourceStrings.GetString(82439336), sIP As String = ResourceStrings.GetString(82439333)

            ' dt, with its resource format, is the timestamp written into every report line and
            ' passed to WriteXMLData and SaveInventoryReport. verIdentify uses a second format and
            ' goes only to the consumable polls.
            dt = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            verIdentify = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' The lists are shared fields, so they are reset at the start of each poll. A caller
            ' must read them before polling the next device. If a failure happens partway through,
            ' the lists keep only what was added before it.
            _reportLines.Clear()
            _detailLines.Clear()

            ' ver is upper-cased and trimmed before matching, so case and surrounding spaces do
            ' not matter. Each match sets param.Version. The packet object stored in result is
            ' replaced by the return value of target.Request below.
            Select Case ver.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select

            ' Port 161 is the standard SNMP agent port. With a 2000 ms timeout and one retry, an
            ' unreachable device costs a few seconds before Request gives up.
            Dim IP1 As New IpAddress(ip), target As New UdpTarget(IP1, 161, 2000, 1), requestPdu As Pdu

            requestPdu = New Pdu(PduType.Get)

            ' The order of these Add calls fixes the VbList indices read after the response: index
            ' 0 is the model, 1 the serial, 2 the info text, 3 the ICP selector, 4 the firmware
            ' and life count, and 5 value. Inserting or reordering an OID shifts every index
            ' below.
            requestPdu.VbList.Add(ResourceStrings.GetString(82386066))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439233))

            requestPdu.VbList.Add(ResourceStrings.GetString(82442456))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442432))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439498))

            requestPdu.VbList.Add(ResourceStrings.GetString(82390088))

            'envia a requisicao
            Try
                ' result is declared As Object, so result.Pdu.VbList is late-bound from here on. A
                ' missing member or index fails at run time rather than at compile time.
                result = target.Request(requestPdu, param)
            Finally
                ' Close runs in Finally, so the UDP socket is released whether Request returns or
                ' throws. An SnmpException from Request still reaches the outer Catch.
                target.Close()
            End Try

            ' popDeviceSerial comes from the device, but the report lines and consumable polls use
            ' the _deviceSerial field. popDeviceSerial reaches only SaveInventoryReport.
            Dim popDeviceModel As String = result.Pdu.VbList(0).Value.ToString(),
                popManufacturer As String = ResourceStrings.GetString(82408263),
                popDeviceSerial As String = result.Pdu.VbList(1).Value.ToString(),
                popDeviceInfo As String = result.Pdu.VbList(2).Value.ToString(),
                popFirmVer As String = result.Pdu.VbList(4).Value.ToString()

            ' icpModel stays empty unless the value at index 3 equals one of the five resource
            ' keys below. An unknown device answer therefore reaches SaveInventoryReport as an
            ' empty string.
            icpModel = String.Empty

            Select Case result.Pdu.VbList(3).Value.ToString()
                Case ResourceStrings.GetString(82437027)
                    icpModel = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    icpModel = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    icpModel = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    icpModel = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    icpModel = ResourceStrings.GetString(82436943)
            End Select
            ' value is the device answer at index 5. It is embedded in every report line and
            ' passed to each consumable poll, WriteXMLData and SaveInventoryReport.
            value = result.Pdu.VbList(5).Value.ToString()


            ' model, serial and percent are not assigned again in this method, so SaveInventoryReport
            ' always receives empty strings for them from here.
            model = String.Empty : serial = String.Empty : percent = String.Empty

            ' Index 4 is read twice: once as text for popFirmVer and once here, converted
            ' implicitly to Integer. A non-numeric answer throws InvalidCastException, which
            ' neither Catch in this method handles.
            iCountICPLifeCount = result.Pdu.VbList(4).Value.ToString()

            ' Each counter is a separate QueryValueInt read with the same ip, community and
            ' version. dCountPrintColor is the sum of two reads; for example, answers of 120 and
            ' 30 give 150.
            Dim dCountCopy As Integer = Me.QueryValueInt(ip, comunit, ver, ResourceStrings.GetString(82408471)),
                dCountPrintBlack As Integer = Me.QueryValueInt(ip, comunit, ver, ResourceStrings.GetString(82409131)),
                dCountPrintColor As Integer = Me.QueryValueInt(ip, comunit, ver, ResourceStrings.GetString(82409375)) + Me.QueryValueInt(ip, comunit, ver, ResourceStrings.GetString(82408933)),
                dAdfImpressions As Integer = Me.QueryValueInt(ip, comunit, ver, ResourceStrings.GetString(82409325))

            ' Every report line has the same shape: device name, serial, dt and value joined by
            ' one separator resource, then a label resource and the count. Only the label and the
            ' number differ between these five lines.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt + ResourceStrings.GetString(82438990) + value + ResourceStrings.GetString(82436922) + CStr(iCountICPLifeCount))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt + ResourceStrings.GetString(82438990) + value + ResourceStrings.GetString(82437526) + CStr(dCountCopy))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt + ResourceStrings.GetString(82438990) + value + ResourceStrings.GetString(82437538) + CStr(dCountPrintBlack))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt + ResourceStrings.GetString(82438990) + value + ResourceStrings.GetString(82380239) + CStr(dCountPrintColor))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt + ResourceStrings.GetString(82438990) + value + ResourceStrings.GetString(82437485) + CStr(dAdfImpressions))

            'list Toner
            PollDeviceCounters(ip, comunit, ver, verIdentify, iCountICPLifeCount, iCountICPLifeCount, _
                     ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, popDeviceModel, popManufacturer, _deviceSerial, value, False)

            'list Drum
            PollDeviceCounters(ip, comunit, ver, verIdentify, iCountICPLifeCount, iCountICPLifeCount, _
                     ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, popDeviceModel, popManufacturer, _deviceSerial, value, True)

            'list Developing Unit
            PollDeviceCounters(ip, comunit, ver, verIdentify, iCountICPLifeCount, iCountICPLifeCount, _
                     ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Developing_Unit, _dh.Color_Black, popDeviceModel, popManufacturer, _deviceSerial, value, True)

            'list Developer
            PollDeviceCounters(ip, comunit, ver, verIdentify, iCountICPLifeCount, iCountICPLifeCount, _
                     ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Developer, _dh.Color_Black, popDeviceModel, popManufacturer, _deviceSerial, value, True)

            'list Fuser
            PollDeviceCounters(ip, comunit, ver, verIdentify, iCountICPLifeCount, iCountICPLifeCount, _
                     ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Fuser, _dh.Color_Na, popDeviceModel, popManufacturer, _deviceSerial, value, True)

            'list Transfer_Roller
            PollDeviceCounters(ip, comunit, ver, verIdentify, iCountICPLifeCount, iCountICPLifeCount, _
                     ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Transfer_Roller, _dh.Color_Na, popDeviceModel, popManufacturer, _deviceSerial, value, True)

            'list Ozone_Filter
            PollDeviceCounters(ip, comunit, ver, verIdentify, iCountICPLifeCount, iCountICPLifeCount, _
                     ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Konica_Ozone_Filter, _dh.Color_Na, popDeviceModel, popManufacturer, _deviceSerial, value, True)

            'list Paper Dust
            PollDeviceCounters(ip, comunit, ver, verIdentify, iCountICPLifeCount, iCountICPLifeCount, _
                     ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Paper_Dust, _dh.Color_Na, popDeviceModel, popManufacturer, _deviceSerial, value, True)


            ' The XML write runs first. If it throws, SaveInventoryReport is skipped for this device. The
            ' error is logged and swallowed, so the method still returns normally with
            ' _reportLines filled.
            Try
                ' WriteXMLData gets only the device-level values; the consumable data was already
                ' handled by the PollDeviceCounters calls above.
                WriteXMLData(ip, comunit, ver, popManufacturer, popDeviceModel, value, dt)
                ' Fifteen positional arguments are passed. In this call the slots for percent,
                ' model and serial receive the empty strings set earlier, and popDeviceSerial is
                ' placed after ip.
                SaveInventoryReport(_deviceName, _deviceSerial, dt, popManufacturer, popDeviceModel, value, percent, popDeviceInfo, icpModel, model, serial, ip, popDeviceSerial, sNome, sIP)
            Catch ex As Exception
                ' This log block has four entries: separator, a timestamped message, a timestamped
                ' exception message and a closing separator. Unlike the SnmpException block below,
                ' it does not include the ip.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError is called right after the entries are added, so the failure is
                ' recorded even though the exception is swallowed.
                GravaLogError()
            End Try
        Catch Dispositivoey As SnmpException
            ' This catches only SnmpException, whether it comes from the Get request or from code
            ' that raises that type. The log block adds the ip between the message and the
            ' exception text.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82392920))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + Dispositivoey.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Polls a device that reports four colour channels. It reads eight values in one Get, derives
    ''' copy and colour counters from further reads, writes eight report lines and queries sixteen
    ''' consumables through QueryTonerLevels. It also fills Alertas and Eventos before saving. The
    ''' log parameter is not read.
    ''' </summary>
    Private Sub PollDeviceAlerts(ByVal ip As String, ByVal comunit As String, ByVal ver As String, ByVal log As Boolean)
        Try
            Dim value As String,
                verIdentify As String,
                dt As String,
                icpModel As String
            ' result is Object, as in PollConsumableLevels, so every VbList access below is
            ' late-bound and depends on the Add order further down.
            Dim result As Object

            Dim oct As New OctetString(comunit)
            Dim param As New AgentParameters(oct)
            ' These sNome and sIP resources differ from those used in PollConsumableLevels. Both
            ' values are passed unchanged to SaveInventoryReport.
            Dim sNome As String = ResourceStrings.GetString(82443000), sIP As String = ResourceStrings.GetString(82437233)

            dt = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            verIdentify = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Both shared lists are reset before any request, with the same consequences as in
            ' PollConsumableLevels: a failed poll leaves them empty or partly filled.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Version matching is the same as in PollConsumableLevels: case and surrounding spaces
            ' are ignored, and the packet stored in result is replaced by the return value of
            ' Request.
            Select Case ver.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select

            ' Port 161 with a 2000 ms timeout and one retry bounds the wait for a silent device.
            Dim IP1 As New IpAddress(ip), target As New UdpTarget(IP1, 161, 2000, 1), requestPdu As Pdu

            requestPdu = New Pdu(PduType.Get)

            ' These eight Adds define the response indices: 0 model, 1 value, 2 toner text, 3
            ' firmware, 4 ICP selector, 5 total print count, 6 drum and 7 developer. Both blocks
            ' below read by these positions.
            requestPdu.VbList.Add(ResourceStrings.GetString(82401073))
            requestPdu.VbList.Add(ResourceStrings.GetString(82392063))
            requestPdu.VbList.Add(ResourceStrings.GetString(82391976))

            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))

            requestPdu.VbList.Add(ResourceStrings.GetString(82408234))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436187))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436163))

            'envia a requisicao
            Try
                ' Close in Finally releases the socket on success or failure. A Request error
                ' surfaces as the outer SnmpException catch.
                result = target.Request(requestPdu, param)
            Finally
                target.Close()
            End Try

            ' popDeviceSerial is fixed to an empty string here. The device serial used in report
            ' lines and consumable polls is the _deviceSerial field.
            Dim popManufacturer As String = ResourceStrings.GetString(82408263),
                popDeviceModel As String = result.Pdu.VbList(0).Value.ToString(),
                popDeviceSerial As String = String.Empty,
                popFirmVer As String = result.Pdu.VbList(3).Value.ToString(),
                iToner As String = result.Pdu.VbList(2).Value.ToString()

            ' value comes from index 1 in this routine, not index 5 as in PollConsumableLevels,
            ' because the OID lists differ.
            value = result.Pdu.VbList(1).Value.ToString()

            ' The answer at index 5 is converted implicitly to Integer. Non-numeric text raises
            ' InvalidCastException, which is not caught in this method.
            Dim iCountPrintTotal As Integer = result.Pdu.VbList(5).Value.ToString()

            ' For the drum and developer answers, three resource fragments are removed from the
            ' raw text and the remainder is decoded with HexToString. If the device format
            ' changes, the fragments may no longer match and HexToString receives extra
            ' characters.
            Dim iDrum As String = HexToString(result.Pdu.VbList(6).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty)), _
                iDeveloper As String = HexToString(result.Pdu.VbList(7).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' icpModel defaults to empty and is set only when index 4 matches one of the same five
            ' resource keys used in PollConsumableLevels.
            icpModel = String.Empty

            Select Case result.Pdu.VbList(4).Value.ToString()
                Case ResourceStrings.GetString(82437027)
                    icpModel = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    icpModel = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    icpModel = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    icpModel = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    icpModel = ResourceStrings.GetString(82436943)
            End Select

            ' The first report line uses the total from the main Get, before any QueryValueInt
            ' read is made.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt + ResourceStrings.GetString(82438990) + value + ResourceStrings.GetString(82436922) + CStr(iCountPrintTotal))

            ' Apart from dCountPrintTotal, these counters start at zero and are overwritten below.
            ' A failed QueryValueInt read would leave the zero only if QueryValueInt returns
            ' rather than throws.
            Dim dCountPrintTotal As Integer = Me.QueryValueInt(ip, comunit, ver, ResourceStrings.GetString(82408518)),
                dCountCopyTotal As Integer = 0,
                dCountCopyColor As Integer = 0,
                dCountCopyBlack As Integer = 0,
                dcounthCopy As Integer = 0,
                dADFImpressions As Integer = 0,
                dCountOther As Integer = 0


            ' The two keys summed here are the same ones that PollConsumableLevels reports as
            ' separate copy and black-print counts. Here they form a single figure.
            dcounthCopy = Me.QueryValueInt(ip, comunit, ver, ResourceStrings.GetString(82408471)) + Me.QueryValueInt(ip, comunit, ver, ResourceStrings.GetString(82409131))
            ' dCountCopyBlack is what remains of the Get total after the two reads. For example, a
            ' total of 10000 with reads of 3000 and 1500 gives dcounthCopy 4500 and
            ' dCountCopyBlack 5500. The result goes negative if the reads exceed the total.
            dCountCopyBlack = iCountPrintTotal - dcounthCopy

            ' Two reads are summed into dCountCopyColor, the same pair that PollConsumableLevels
            ' adds into its colour print count.
            dCountCopyColor = Me.QueryValueInt(ip, comunit, ver, ResourceStrings.GetString(82408933)) + Me.QueryValueInt(ip, comunit, ver, ResourceStrings.GetString(82409375))
            ' For example, dCountPrintTotal 8000 with colour reads of 600 and 400 gives
            ' dCountCopyColor 1000 and dCountCopyTotal 7000.
            dCountCopyTotal = dCountPrintTotal - dCountCopyColor
            ' These two reads are used as returned, with no arithmetic, and each goes into one
            ' report line below.
            dADFImpressions = Me.QueryValueInt(ip, comunit, ver, ResourceStrings.GetString(82409325))
            dCountOther = Me.QueryValueInt(ip, comunit, ver, ResourceStrings.GetString(82409273))

            ' dLampHours is a single read that appears only in its own report line. It is not
            ' passed to any consumable call.
            Dim dLampHours As Integer = Me.QueryValueInt(ip, comunit, ver, ResourceStrings.GetString(82348143))


            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt + ResourceStrings.GetString(82438990) + value + ResourceStrings.GetString(82443894) + CStr(dcounthCopy))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt + ResourceStrings.GetString(82438990) + value + ResourceStrings.GetString(82443870) + CStr(dCountCopyBlack))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt + ResourceStrings.GetString(82438990) + value + ResourceStrings.GetString(82380239) + CStr(dCountPrintTotal))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt + ResourceStrings.GetString(82438990) + value + ResourceStrings.GetString(82380222) + CStr(dCountCopyColor))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt + ResourceStrings.GetString(82438990) + value + ResourceStrings.GetString(82380196) + CStr(dCountCopyTotal))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt + ResourceStrings.GetString(82438990) + value + ResourceStrings.GetString(82379870) + CStr(dLampHours))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt + ResourceStrings.GetString(82438990) + value + ResourceStrings.GetString(82390642) + CStr(dCountOther))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + dt + ResourceStrings.GetString(82438990) + value + ResourceStrings.GetString(82437485) + CStr(dADFImpressions))

            ' Every QueryTonerLevels call receives iCountPrintTotal and the derived
            ' dCountCopyBlack. It then takes three resource strings, a component and a colour from
            ' _dh, and the shared device identity. The four calls here cover toner in cyan,
            ' magenta, yellow and black order.
            QueryTonerLevels(ip, comunit, ver, verIdentify, iCountPrintTotal, dCountCopyBlack, _
                     ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, popDeviceModel, popManufacturer, _deviceSerial, value)

            QueryTonerLevels(ip, comunit, ver, verIdentify, iCountPrintTotal, dCountCopyBlack, _
                        ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, popDeviceModel, popManufacturer, _deviceSerial, value)

            QueryTonerLevels(ip, comunit, ver, verIdentify, iCountPrintTotal, dCountCopyBlack, _
                        ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, popDeviceModel, popManufacturer, _deviceSerial, value)

            QueryTonerLevels(ip, comunit, ver, verIdentify, iCountPrintTotal, dCountCopyBlack, _
                        ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, popDeviceModel, popManufacturer, _deviceSerial, value)


            ' These four calls cover the drum component across the same four colours, each with
            ' its own resource triplet.
            QueryTonerLevels(ip, comunit, ver, verIdentify, iCountPrintTotal, dCountCopyBlack, _
                        ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Cyan, popDeviceModel, popManufacturer, _deviceSerial, value)

            QueryTonerLevels(ip, comunit, ver, verIdentify, iCountPrintTotal, dCountCopyBlack, _
                        ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, popDeviceModel, popManufacturer, _deviceSerial, value)

            QueryTonerLevels(ip, comunit, ver, verIdentify, iCountPrintTotal, dCountCopyBlack, _
                        ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, popDeviceModel, popManufacturer, _deviceSerial, value)

            QueryTonerLevels(ip, comunit, ver, verIdentify, iCountPrintTotal, dCountCopyBlack, _
                        ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.Drum_Photoconductor, _dh.Color_Black, popDeviceModel, popManufacturer, _deviceSerial, value)


            ' These four calls cover the developer component across the four colours.
            QueryTonerLevels(ip, comunit, ver, verIdentify, iCountPrintTotal, dCountCopyBlack, _
                        ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Developer, _dh.Color_Cyan, popDeviceModel, popManufacturer, _deviceSerial, value)

            QueryTonerLevels(ip, comunit, ver, verIdentify, iCountPrintTotal, dCountCopyBlack, _
                        ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Developer, _dh.Color_Magenta, popDeviceModel, popManufacturer, _deviceSerial, value)

            QueryTonerLevels(ip, comunit, ver, verIdentify, iCountPrintTotal, dCountCopyBlack, _
                        ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Developer, _dh.Color_Yellow, popDeviceModel, popManufacturer, _deviceSerial, value)

            QueryTonerLevels(ip, comunit, ver, verIdentify, iCountPrintTotal, dCountCopyBlack, _
                        ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), _dh.Developer, _dh.Color_Black, popDeviceModel, popManufacturer, _deviceSerial, value)


            'list Fuser
            QueryTonerLevels(ip, comunit, ver, verIdentify, iCountPrintTotal, dCountCopyBlack, _
                     ResourceStrings.GetString(82410064), ResourceStrings.GetString(82410037), ResourceStrings.GetString(82410006), _dh.Fuser, _dh.Color_Na, popDeviceModel, popManufacturer, _deviceSerial, value)

            'list Image Transfer Kit
            QueryTonerLevels(ip, comunit, ver, verIdentify, iCountPrintTotal, dCountCopyBlack, _
                     ResourceStrings.GetString(82410475), ResourceStrings.GetString(82410444), ResourceStrings.GetString(82410401), _dh.Image_Transfer_Kit, _dh.Color_Na, popDeviceModel, popManufacturer, _deviceSerial, value)

            ' The transfer roller and ozone filter, like the fuser and image transfer kit, use
            ' Color_Na because they have no colour channel.
            QueryTonerLevels(ip, comunit, ver, verIdentify, iCountPrintTotal, dCountCopyBlack, _
                     ResourceStrings.GetString(82410370), ResourceStrings.GetString(82410343), ResourceStrings.GetString(82410296), _dh.Transfer_Roller, _dh.Color_Na, popDeviceModel, popManufacturer, _deviceSerial, value)

            ' Several resource triplets used in this routine are also used in PollConsumableLevels
            ' but with different component and colour pairs. A triplet's role comes from the
            ' arguments passed alongside it.
            QueryTonerLevels(ip, comunit, ver, verIdentify, iCountPrintTotal, dCountCopyBlack, _
                     ResourceStrings.GetString(82410269), ResourceStrings.GetString(82410750), ResourceStrings.GetString(82410707), _dh.Konica_Ozone_Filter, _dh.Color_Na, popDeviceModel, popManufacturer, _deviceSerial, value)

            ' Alertas and Eventos are filled before the XML write, so they are set even if the
            ' save block below fails. An exception here that is not an SnmpException leaves the
            ' method.
            Alertas = Me.GetDeviceAlerts(ip, comunit, ver)
            ' Unlike Me.GetDeviceAlerts, the _deviceEvents call also receives value, the device
            ' name, the serial and the Get total iCountPrintTotal.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, comunit, ver, value, _deviceName, _deviceSerial, iCountPrintTotal)

            ' The XML write runs first. If it throws, SaveInventoryReport is skipped. The failure is logged
            ' with the ip and the method returns normally.
            Try
                ' The XML write receives the same device-level arguments as in
                ' PollConsumableLevels, with value and model taken from this routine's own
                ' indices.
                WriteXMLData(ip, comunit, ver, popManufacturer, popDeviceModel, value, dt)
                ' SaveInventoryReport is positional and this call fills its slots with different data than
                ' the call in PollConsumableLevels. Check its parameter list before reordering
                ' either call.
                SaveInventoryReport(_deviceName, _deviceSerial, dt, popManufacturer, popDeviceModel, value, popDeviceSerial, popFirmVer, icpModel, iDeveloper, iDrum, ip, iToner, sNome, sIP)
            Catch ex As Exception
                ' This log block includes the ip line, which the matching block in
                ' PollConsumableLevels does not.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch Dispositivoey As SnmpException
            ' The SnmpException block mirrors the one in PollConsumableLevels but uses its own
            ' message resource, so log entries show which routine failed.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82405043))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + Dispositivoey.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' GravaLogError runs after the five entries are added. The method then returns
            ' normally, leaving _reportLines with whatever was added before the failure.
            GravaLogError()
        End Try
    End Sub

#End Region


End Class
