' Polls one printer over SNMP and turns its answer into report, supply-detail, supply-level and
' inventory records. A single Get request carries twenty-six OIDs, and the reply is read back
' purely by position, so the order of the VbList additions and the indexes read afterwards must
' stay in step. Three counters are fetched by separate QueryValueInt calls. The class-level lists
' _reportLines and _detailLines are cleared and refilled here, and failures are appended to
' _errorLog and flushed by GravaLogError. Strict is off because the reply is held in an Object and
' read late-bound through result.Pdu.
Option Strict Off
Option Explicit On

Imports SnmpSharpNet

Partial Public Class GetData

#Region "Declarations"
#End Region

    Private Sub PollDevice99(ByVal host As String, ByVal community As String, ByVal version As String, ByVal flag As Boolean)
        Try
            Dim result As Object
            Dim requestPdu As Pdu
            Dim bdeviceid, bDtColeta, bname As String
            Dim bpercent, bcolorline As Integer
            Dim bdescription, bdescription2, bdescriptionref, bcode, bb, bc, bprintertypename, bprintertype As String
            Dim par As AgentParameters
            Dim bNow As String
            Dim bperline As Integer
            Dim bcolorbase, bblackbase, bblackprinted, bcolorprinted As Integer
            ' The community string is wrapped as an OctetString because AgentParameters takes it
            ' in that form. Every request built below uses the same parameters.
            Dim oct As New OctetString(community)
            par = New AgentParameters(oct)
            Dim sData As String = ResourceStrings.GetString(82443000)
            Dim sLimite As String = ResourceStrings.GetString(82437233)

            ' Two stamps in two formats are taken from separate Date.Now reads. bDtColeta goes
            ' into the report, detail and inventory lines, and bNow goes only to SaveSupplyLevel.
            bDtColeta = Format(Date.Now, ResourceStrings.GetString(82439080))
            bNow = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Both lists are shared with the rest of the class, so they are emptied first.
            ' Otherwise lines from the previously polled device would be written out again with
            ' this one.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Version matching ignores case and surrounding spaces, so " v2c" selects Ver2.
            ' Whatever packet is created here is replaced by the object that target.Request
            ' returns.
            Select Case version.ToUpper().Trim()
                Case "V1"
                    par.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case "V2C"
                    par.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case "V3"
                    par.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select

            'Construct target
            Dim agentAddress As IpAddress = New IpAddress(host)
            ' The arguments are SNMP agent port 161, a 2000 ms timeout and one retry. A silent
            ' device therefore costs a few seconds before SnmpSharpNet raises an SnmpException,
            ' which the outer Catch logs.
            Dim target As UdpTarget = New UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)

            '---------------------------------------------
            'Construct PDU
            '---------------------------------------------
            requestPdu = New Pdu(PduType.Get)
            ' The reply's VbList keeps this order, and the code below reads entries 0 to 24 by
            ' index. Inserting, removing or reordering an OID shifts every later read.
            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82347510))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346057))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346028))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397990))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398015))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346648))
            requestPdu.VbList.Add(ResourceStrings.GetString(82352634))
            requestPdu.VbList.Add(ResourceStrings.GetString(82352596))
            requestPdu.VbList.Add(ResourceStrings.GetString(82352558))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346689))
            requestPdu.VbList.Add(ResourceStrings.GetString(82352505))
            requestPdu.VbList.Add(ResourceStrings.GetString(82352467))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442369))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346378))
            requestPdu.VbList.Add(ResourceStrings.GetString(82437954))
            requestPdu.VbList.Add(ResourceStrings.GetString(82353042))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442932))
            requestPdu.VbList.Add(ResourceStrings.GetString(82353005))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442826))
            requestPdu.VbList.Add(ResourceStrings.GetString(82352964))
            requestPdu.VbList.Add(ResourceStrings.GetString(82353080))
            requestPdu.VbList.Add(ResourceStrings.GetString(82353286))
            requestPdu.VbList.Add(ResourceStrings.GetString(82353327))

            '---------------------------------------------
            'Issue request
            '---------------------------------------------
            Try
                ' Close sits in Finally, so the socket is released even when the request times out
                ' or throws.
                result = target.Request(requestPdu, par)
            Finally
                target.Close()
            End Try

            ' bb comes from the device, while bc is a fixed resource text. Both are passed
            ' unchanged to SaveSupplyLevel, WriteXMLData and SaveInventoryReport.
            bb = result.Pdu.VbList(0).Value.ToString()
            bc = ResourceStrings.GetString(82433409)
            Dim be As String = result.Pdu.VbList(1).Value.ToString()
            Dim bf As String = result.Pdu.VbList(2).Value.ToString()
            bprintertypename = String.Empty

            bprintertype = result.Pdu.VbList(3).Value.ToString()

            ' Translates the raw printer-type value into a display name. A value matching none of
            ' the five cases leaves bprintertypename empty, and it is saved that way.
            Select Case bprintertype
                Case ResourceStrings.GetString(82437027)
                    bprintertypename = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    bprintertypename = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    bprintertypename = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    bprintertypename = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    bprintertypename = ResourceStrings.GetString(82436943)
            End Select

            bdeviceid = result.Pdu.VbList(4).Value.ToString()
            Dim bdescr As String = result.Pdu.VbList(5).Value.ToString()
            ' The returned hex text has its spaces removed before HexToString converts it. For
            ' example, "31 30" becomes "3130".
            Dim bipaddress As String = HexToString(result.Pdu.VbList(6).Value.ToString().Replace(" ", String.Empty))
            Dim bipaddress2 As String = HexToString(result.Pdu.VbList(7).Value.ToString().Replace(" ", String.Empty))
            ' CInt on a non-numeric value raises InvalidCastException rather than SnmpException.
            ' That exception is not caught by the outer handler and leaves the method.
            bperline = CInt(result.Pdu.VbList(8).Value.ToString())
            Dim bsecondline As Integer = CInt(result.Pdu.VbList(9).Value.ToString())
            bcolorline = CInt(result.Pdu.VbList(10).Value.ToString())
            bcolorbase = CInt(result.Pdu.VbList(11).Value.ToString())
            bblackbase = CInt(result.Pdu.VbList(12).Value.ToString())
            ' The black toner figure is the sum of two readings. For example, 40 at index 23 and
            ' 35 at index 24 gives 75.
            Dim btonerblack As Integer = CInt(result.Pdu.VbList(23).Value.ToString()) + CInt(result.Pdu.VbList(24).Value.ToString())
            Dim bcounterb As Integer = CInt(result.Pdu.VbList(14).Value.ToString())
            Dim bcountera As Integer = CInt(result.Pdu.VbList(13).Value.ToString())
            ' Each QueryValueInt call is a separate round trip to the device. The tray value
            ' re-queries the last OID of the batch request instead of reading entry 25 from the
            ' reply.
            Dim btraycapacity As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82353327))
            bblackprinted = QueryValueInt(host, community, version, ResourceStrings.GetString(82347246))
            ' Remaining equals base minus printed. A base of 10000 with 2500 printed gives 7500,
            ' and the result goes negative if printed exceeds base.
            Dim bblackremaining As Integer = bblackbase - bblackprinted
            bcolorprinted = QueryValueInt(host, community, version, ResourceStrings.GetString(82352847))
            Dim bcolorremaining As Integer = bcolorbase - bcolorprinted

            ' Each report line is name$serial$collection-date$device-id followed by a resource
            ' label and the value. Thirteen lines are written, in this order.
            _reportLines.Add(_deviceName & "$" & _deviceSerial & "$" & bDtColeta & "$" & bdeviceid & ResourceStrings.GetString(82436922) & bperline)
            _reportLines.Add(_deviceName & "$" & _deviceSerial & "$" & bDtColeta & "$" & bdeviceid & ResourceStrings.GetString(82443894) & bsecondline)
            _reportLines.Add(_deviceName & "$" & _deviceSerial & "$" & bDtColeta & "$" & bdeviceid & ResourceStrings.GetString(82443870) & bcolorline)
            _reportLines.Add(_deviceName & "$" & _deviceSerial & "$" & bDtColeta & "$" & bdeviceid & ResourceStrings.GetString(82437526) & bcolorbase)
            _reportLines.Add(_deviceName & "$" & _deviceSerial & "$" & bDtColeta & "$" & bdeviceid & ResourceStrings.GetString(82407848) & bcolorprinted)
            _reportLines.Add(_deviceName & "$" & _deviceSerial & "$" & bDtColeta & "$" & bdeviceid & ResourceStrings.GetString(82407824) & bcolorremaining)
            _reportLines.Add(_deviceName & "$" & _deviceSerial & "$" & bDtColeta & "$" & bdeviceid & ResourceStrings.GetString(82437538) & bblackbase)
            _reportLines.Add(_deviceName & "$" & _deviceSerial & "$" & bDtColeta & "$" & bdeviceid & ResourceStrings.GetString(82407803) & bblackprinted)
            _reportLines.Add(_deviceName & "$" & _deviceSerial & "$" & bDtColeta & "$" & bdeviceid & ResourceStrings.GetString(82407778) & bblackremaining)
            _reportLines.Add(_deviceName & "$" & _deviceSerial & "$" & bDtColeta & "$" & bdeviceid & ResourceStrings.GetString(82437499) & btraycapacity)
            _reportLines.Add(_deviceName & "$" & _deviceSerial & "$" & bDtColeta & "$" & bdeviceid & ResourceStrings.GetString(82380239) & bcountera)
            _reportLines.Add(_deviceName & "$" & _deviceSerial & "$" & bDtColeta & "$" & bdeviceid & ResourceStrings.GetString(82390642) & bcounterb)
            _reportLines.Add(_deviceName & "$" & _deviceSerial & "$" & bDtColeta & "$" & bdeviceid & ResourceStrings.GetString(82437485) & btonerblack)

            ' Supplies are read as name/percent pairs: black at 15/16, cyan 17/18, magenta 19/20
            ' and yellow 21/22. A failure stops the colours that follow, but lines already added
            ' remain and polling continues with alerts.
            Try
                '------------------------------------------------------
                'Grava registros para os Suprimentos K
                '------------------------------------------------------
                bname = result.Pdu.VbList(15).Value.ToString()
                bdescription = ""
                bdescription2 = ""
                bdescriptionref = _dh.Toner
                bpercent = CInt(result.Pdu.VbList(16).Value.ToString())
                bcode = _dh.Color_Black
                ' A detail line has eleven $-separated fields, and the two description fields are
                ' always empty here. Black carries bperline as its counter, while the three colour
                ' supplies carry bcolorline.
                _detailLines.Add(_deviceName & "$" & _deviceSerial & "$" & bDtColeta & "$" & bdeviceid & "$" & bperline & "$" & bname & "$" & bdescription & "$" & bdescription2 & "$" & bdescriptionref & "$" & bpercent & "$" & bcode)
                ' Only this call receives bNow. The detail, report and inventory records use
                ' bDtColeta instead.
                SaveSupplyLevel(_deviceName, _deviceSerial, bNow, bb, bc, bdeviceid, _dh.Toner, _dh.Color_Black, bname, bperline, CStr(_dh.Spl_Serial_Doc), bpercent)
                '------------------------------------------------------
                'Grava registros para os Suprimentos C
                '------------------------------------------------------
                bname = result.Pdu.VbList(17).Value.ToString()
                bdescription = ""
                bdescription2 = ""
                bdescriptionref = _dh.Toner
                bpercent = CInt(result.Pdu.VbList(18).Value.ToString())
                bcode = _dh.Color_Cyan
                ' Cyan, magenta and yellow differ from black only in their VbList indexes, colour
                ' code and the bcolorline counter.
                _detailLines.Add(_deviceName & "$" & _deviceSerial & "$" & bDtColeta & "$" & bdeviceid & "$" & bcolorline & "$" & bname & "$" & bdescription & "$" & bdescription2 & "$" & bdescriptionref & "$" & bpercent & "$" & bcode)
                SaveSupplyLevel(_deviceName, _deviceSerial, bNow, bb, bc, bdeviceid, _dh.Toner, _dh.Color_Cyan, bname, bcolorline, CStr(_dh.Spl_Serial_Doc), bpercent)
                '------------------------------------------------------
                'Grava registros para os Suprimentos M
                '------------------------------------------------------
                bname = result.Pdu.VbList(19).Value.ToString()
                bdescription = ""
                bdescription2 = ""
                bdescriptionref = _dh.Toner
                bpercent = CInt(result.Pdu.VbList(20).Value.ToString())
                bcode = _dh.Color_Magenta
                _detailLines.Add(_deviceName & "$" & _deviceSerial & "$" & bDtColeta & "$" & bdeviceid & "$" & bcolorline & "$" & bname & "$" & bdescription & "$" & bdescription2 & "$" & bdescriptionref & "$" & bpercent & "$" & bcode)
                SaveSupplyLevel(_deviceName, _deviceSerial, bNow, bb, bc, bdeviceid, _dh.Toner, _dh.Color_Magenta, bname, bcolorline, CStr(_dh.Spl_Serial_Doc), bpercent)
                '------------------------------------------------------
                'Grava registros para os Suprimentos Y
                '------------------------------------------------------
                bname = result.Pdu.VbList(21).Value.ToString()
                bdescription = ""
                bdescription2 = ""
                bdescriptionref = _dh.Toner
                bpercent = CInt(result.Pdu.VbList(22).Value.ToString())
                bcode = _dh.Color_Yellow
                _detailLines.Add(_deviceName & "$" & _deviceSerial & "$" & bDtColeta & "$" & bdeviceid & "$" & bcolorline & "$" & bname & "$" & bdescription & "$" & bdescription2 & "$" & bdescriptionref & "$" & bpercent & "$" & bcode)
                SaveSupplyLevel(_deviceName, _deviceSerial, bNow, bb, bc, bdeviceid, _dh.Toner, _dh.Color_Yellow, bname, bcolorline, CStr(_dh.Spl_Serial_Doc), bpercent)

            Catch ex As Exception
                ' This handler catches every exception type, including SnmpException. Supply
                ' errors are therefore logged with the host and message and never reach the outer
                ' handler.
                _errorLog.Add("")
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ": =======================================")
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ": " & host)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ": " & ex.Message)
                _errorLog.Add("")
                GravaLogError()
            End Try

            ' Both alert lookups run even when the supply block failed. An exception from either
            ' is not caught by the inner blocks and skips the inventory step.
            Alertas = GetDeviceAlerts(host, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, version, _
                                         bdeviceid, _
                                         _deviceName, _
                                         _deviceSerial, _
                                         bperline)

            Try
                ' The XML is written first. If WriteXMLData throws, SaveInventoryReport is skipped
                ' and only the logged message records it.
                WriteXMLData(host, community, version, bc, bb, bdeviceid, bDtColeta)
                SaveInventoryReport(_deviceName, _deviceSerial, bDtColeta, bc, bb, bdeviceid, bdescr, bf, bprintertypename, bipaddress, bipaddress2, host, be, sData, sLimite)
            Catch ex As Exception
                _errorLog.Add("")
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ": Erro ao registrar o inventário")
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ": " & ex.Message)
                _errorLog.Add("")
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' This catches SnmpException from the main request, the extra counter queries and the
            ' alert calls. Anything raised inside the two inner Try blocks was already handled
            ' there.
            _errorLog.Add("")
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82352734))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ": " & host)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ": " & ex.Message)
            _errorLog.Add("")
            GravaLogError()
        End Try
    End Sub

End Class
