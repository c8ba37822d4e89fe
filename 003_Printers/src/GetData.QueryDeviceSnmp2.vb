' Polls one printer over SNMP and turns the answer into report lines, a supply-level record and an
' inventory record, logging any failure. The method builds agent parameters from the community and
' version text and sends one Get request holding fifteen OIDs to the device. It reads each
' returned value by that OID's position in the request, and gets extra integers from separate
' QueryValueInt calls that use the same address, community and version. Results go into the shared
' _reportLines and _detailLines lists and to SaveSupplyLevel, WriteXMLData and
' SaveInventoryReport, while errors are appended to _errorLog and followed by a GravaLogError
' call.
Imports System.Management
Imports System.ServiceProcess
Imports System.IO.File
Imports SnmpSharpNet

Partial Public Class GetData


    Private Sub QueryDeviceSnmp2(ByVal stip As String, ByVal vcomm As String, ByVal vaversao As String, ByVal snm As Boolean)
        Try
            Dim packet As Object
            Dim pkt As Pdu
            Dim errmsg As String, aest As String
            Dim agentAddress As IpAddress, targ As UdpTarget, parm As AgentParameters, cm As OctetString
            Dim stver, stnome, stdrv, stres, aend, acson, stcod As String
            Dim vdcom, spap As Integer, vd As String, stges As String, ier As String, stsit As String
            Dim htmp1 As String
            '
            cm = New OctetString(vcomm)
            parm = New AgentParameters(cm)
            ' aest and aend are fixed resource strings that are only passed on, unchanged, to
            ' SaveInventoryReport at the end.
            aest = ResourceStrings.GetString(82439336)
            aend = ResourceStrings.GetString(82437233)
            ' errmsg holds the poll timestamp, not an error. It is formatted once, so every
            ' report, detail and inventory line from this poll carries the same time; htmp1 uses a
            ' second format and goes only to SaveSupplyLevel.
            errmsg = Format(Date.Now, ResourceStrings.GetString(82439080))
            htmp1 = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' Both lists are class fields, so clearing them first means that after the call they
            ' hold only lines from this poll.
            _reportLines.Clear()
            _detailLines.Clear()
            ' The trimmed, upper-cased version text picks the version set on parm, which is what
            ' the request uses. Text matching none of the three cases leaves parm at its default
            ' version, and the packet object made here is replaced by the response at the Request
            ' call.
            Select Case vaversao.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    With parm
                        .Version = SnmpVersion.Ver1
                    End With
                    packet = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    With parm
                        .Version = SnmpVersion.Ver2
                    End With
                    packet = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    With parm
                        .Version = SnmpVersion.Ver3
                    End With
                    packet = New SnmpV3Packet
            End Select
            agentAddress = New IpAddress(stip)
            ' Port 161 is the standard SNMP agent port. The target waits 2000 milliseconds per
            ' attempt and retries once before the request fails.
            targ = New UdpTarget(agentAddress, 161, 2000, 1)
            'OID ADD
            pkt = New Pdu(PduType.Get)
            ' Order matters: the response returns values in request order, so the first OID added
            ' is read back below as index 0 and the last one, added after the blank line, as index
            ' 14. Inserting or removing an OID here shifts every index used later.
            pkt.VbList.Add(ResourceStrings.GetString(82412720))
            pkt.VbList.Add(ResourceStrings.GetString(82326636))
            pkt.VbList.Add(ResourceStrings.GetString(82439209))
            pkt.VbList.Add(ResourceStrings.GetString(82436139))
            pkt.VbList.Add(ResourceStrings.GetString(82392063))
            pkt.VbList.Add(ResourceStrings.GetString(82329601))
            pkt.VbList.Add(ResourceStrings.GetString(82397990))
            pkt.VbList.Add(ResourceStrings.GetString(82439233))
            pkt.VbList.Add(ResourceStrings.GetString(82327039))
            pkt.VbList.Add(ResourceStrings.GetString(82326999))
            pkt.VbList.Add(ResourceStrings.GetString(82326957))
            pkt.VbList.Add(ResourceStrings.GetString(82326915))
            pkt.VbList.Add(ResourceStrings.GetString(82439468))
            pkt.VbList.Add(ResourceStrings.GetString(82439425))

            pkt.VbList.Add(ResourceStrings.GetString(82439906))

            'OID
            Try
                ' Finally closes the UDP socket whether or not Request throws. A timeout or
                ' protocol error still propagates to the outer SnmpException handler, which logs
                ' the address and skips everything below.
                packet = targ.Request(pkt, parm)
            Finally
                targ.Close()
            End Try
            ' Because packet is an Object, these calls bind by name at run time, so a wrong member
            ' name fails only when the line runs.
            stdrv = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            stnome = ResourceStrings.GetString(82326873)
            stges = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            stres = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            acson = String.Empty
            stcod = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' stcod is matched as text against five codes, and each code gives its own acson
            ' label. Any other code leaves acson empty, and SaveInventoryReport receives that
            ' empty value.
            Select Case stcod
                Case ResourceStrings.GetString(82437027)
                    acson = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    acson = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    acson = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    acson = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    acson = ResourceStrings.GetString(82436943)
            End Select
            stver = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            stsit = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Every occurrence of one resource string is removed from the text at indexes 6 and 7
            ' before HexToString decodes it.
            vd = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ier = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' vdcom, spap and intb are Integers filled from text by implicit conversion, so a
            ' non-numeric value throws InvalidCastException. That is not an SnmpException, so no
            ' handler in this method catches it and it reaches the caller.
            vdcom = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString
            spap = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim intb As Integer
            intb = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim aGetTmpAbertaCV As Integer

            ' These reads go through QueryValueInt rather than the main response. The second key
            ' in the sum is the same resource string as the twelfth OID of the main request.
            aGetTmpAbertaCV = QueryValueInt(stip, vcomm, vaversao, ResourceStrings.GetString(82331204)) + QueryValueInt(stip, vcomm, vaversao, ResourceStrings.GetString(82326915))
            Dim aGetEstado As Integer
            Dim aGetTmpAberta As Integer
            aGetEstado = QueryValueInt(stip, vcomm, vaversao, ResourceStrings.GetString(82332384))
            aGetTmpAberta = QueryValueInt(stip, vcomm, vaversao, ResourceStrings.GetString(82332660))
            ' The six report lines share one prefix of device name, serial, timestamp and stver,
            ' joined by the same separator string. Only the label string and the trailing value
            ' differ, and concatenation turns the Integers into text.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & errmsg & ResourceStrings.GetString(82438990) & stver & ResourceStrings.GetString(82436922) & vdcom)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & errmsg & ResourceStrings.GetString(82438990) & stver & ResourceStrings.GetString(82437538) & spap)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & errmsg & ResourceStrings.GetString(82438990) & stver & ResourceStrings.GetString(82437526) & intb)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & errmsg & ResourceStrings.GetString(82438990) & stver & ResourceStrings.GetString(82380239) & aGetEstado)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & errmsg & ResourceStrings.GetString(82438990) & stver & ResourceStrings.GetString(82379870) & aGetTmpAberta)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & errmsg & ResourceStrings.GetString(82438990) & stver & ResourceStrings.GetString(82437485) & aGetTmpAbertaCV)

            Dim intp4 As String
            Dim intp5 As String
            Dim intp9 As Integer
            Dim intmx As Integer
            Dim rnumaux As Integer
            Dim Color_Black As String




            ' Failures from here through SaveSupplyLevel are logged and swallowed, so a device
            ' without supply data still gets its alerts, XML and inventory report below.
            Try
                intp4 = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString
                intp5 = String.Empty
                Dim supplyType As String
                Dim ipvcpc As String = String.Empty
                supplyType = _dh.Toner
                intp9 = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString

                intmx = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString
                ' Gives the percentage of index 14 over index 13. Both values become Integer, /
                ' yields a Double, and storing the result in an Integer rounds half to even: 300
                ' and 1200 give 25, while 1 and 8 give 12.5, which becomes 12. A zero at index 13
                ' gives Infinity or NaN, which cannot fit an Integer and raises OverflowException,
                ' logged below.
                rnumaux = (CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString)) * 100


                Color_Black = _dh.Color_Black


                ' The detail line joins eleven fields with one separator. intp5 and ipvcpc are
                ' always empty here, so those columns stay blank but keep their positions.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & errmsg & ResourceStrings.GetString(82438990) & stver & ResourceStrings.GetString(82438990) & vdcom & ResourceStrings.GetString(82438990) & intp4 & ResourceStrings.GetString(82438990) & intp5 & ResourceStrings.GetString(82438990) & ipvcpc & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & rnumaux & ResourceStrings.GetString(82438990) & Color_Black)

                ' Receives the same percentage and supply values as the detail line, plus the
                ' htmp1 timestamp and the fixed stnome.
                SaveSupplyLevel(_deviceName, _deviceSerial, htmp1, stdrv, stnome, stver, supplyType, Color_Black, intp4, vdcom, intp5, rnumaux)

            Catch ex As Exception
                ' Each error block is four entries: a separator, a timestamped message, the
                ' timestamped exception text, and the separator again, followed by a GravaLogError
                ' call.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82331619))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            'Eventos/Alertas da IMp
            Alertas = GetDeviceAlerts(stip, vcomm, vaversao)
            ' Alertas comes from this class's GetDeviceAlerts using only the address, community
            ' and version, while _deviceEvents also gets stver, the device name, the serial and
            ' vdcom. These calls sit outside the inner handlers, so an SnmpException here goes to
            ' the outer handler and skips the XML and inventory step.
            Eventos = _deviceEvents.GetDeviceAlerts(stip, vcomm, vaversao, stver, _deviceName, _deviceSerial, vdcom)


            ' WriteXMLData runs first, and if it throws, SaveInventoryReport is skipped and only
            ' the log entry records it.
            Try
                WriteXMLData(stip, vcomm, vaversao, stnome, stdrv, stver, errmsg)
                SaveInventoryReport(_deviceName, _deviceSerial, errmsg, stnome, stdrv, stver, stsit, stres, acson, vd, ier, stip, stges, aest, aend)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException
            ' Only SnmpException is caught at this level. The handler adds stip to the log so the
            ' failing device can be identified.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82326791))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) & stip)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

End Class
