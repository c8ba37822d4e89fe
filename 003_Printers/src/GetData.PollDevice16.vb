' Polls one printer over SNMP with a single batched Get request and turns the returned values into
' counter rows, supply-level rows and an inventory report. PollDevice16 first clears the shared
' _reportLines and _detailLines lists. It then fills them with three counter rows and five supply
' rows, and passes each supply to SaveSupplyLevel as it goes. After the supply block it collects
' alerts and events, then hands the gathered values to WriteXMLData and SaveInventoryReport.
' Failures are written to _errorLog as framed blocks and flushed with GravaLogError.
Imports TorneRo.Resources.Strings
Imports SnmpSharpNet
Imports TorneRo.Resources.Main
Imports System.Text
Imports System.Net
Imports System.Net.Sockets
Partial Public Class GetData
#Region "Declare Variables"

#End Region
#Region "Get Counters Printers"
#End Region
    ''' <summary>
    ''' Printer is the address text that is parsed into an IpAddress, cmt is the community string
    ''' and Versao picks the SNMP version. The outer Try catches only SnmpSharpNet.SnmpException, so
    ''' any other exception raised outside the two inner Try blocks propagates to the caller.
    ''' </summary>
    Private Sub PollDevice16(ByVal Printer As String, ByVal cmt As String, ByVal Versao As String, ByVal task As Boolean)
        Try

            '-----------------------------
            ' Buscar informações por SNMP
            '-----------------------------
            Dim resp As Object
            Dim pkt As Pdu
            Dim inf As String
            Dim nl As String
            Dim Status As String
            Dim Total As Integer
            Dim info As String
            Dim d As String
            Dim hr As String
            Dim leitura As Integer
            ' The community string is wrapped as an OctetString, because AgentParameters takes it
            ' in that form.
            Dim C1 As OctetString = New OctetString(cmt)
            Dim param As SnmpSharpNet.AgentParameters = New AgentParameters(C1)
            ' These two resource strings are not used during polling; they are only passed through
            ' to SaveInventoryReport at the end.
            Dim HrIniPrint As String = ResourceStrings.GetString(82443000)
            Dim HrEndPrint As String = ResourceStrings.GetString(82437233)
            ' d is the timestamp written into every report and detail row, and the error log uses
            ' the same format. hr uses a different format and is passed only to SaveSupplyLevel.
            d = Format(Date.Now, ResourceStrings.GetString(82439080))
            hr = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' Both lists are class fields, so they are emptied before filling; otherwise rows from
            ' a previously polled device would remain alongside this one's.
            _reportLines.Clear()
            _detailLines.Clear()
            ' Versao is trimmed and upper-cased before it is compared with the three resource
            ' values. If none matches, param keeps its default version and resp stays Nothing
            ' until the request. The packet created in each branch is replaced by the result of
            ' target.Request, so the lasting effect of this Select is param.Version.
            Select Case Versao.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver1
                    resp = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver2
                    resp = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpSharpNet.SnmpVersion.Ver3
                    resp = New SnmpV3Packet
            End Select
            ' The text address is parsed into the library's IpAddress, which is then cast to
            ' System.Net.IPAddress for UdpTarget.
            Dim ipadd As New SnmpSharpNet.IpAddress(Printer)
            ' The arguments are port 161, a 2000 ms timeout and one retry.
            Dim target As New UdpTarget(CType(ipadd, System.Net.IPAddress), 161, 2000, 1)
            ' All values are fetched in one Get PDU; the positional indexes 0 to 18 read below
            ' correspond to the nineteen entries added here.
            pkt = New Pdu(PduType.Get)
            pkt.VbList.Add(ResourceStrings.GetString(82386066))
            pkt.VbList.Add(ResourceStrings.GetString(82439233))
            pkt.VbList.Add(ResourceStrings.GetString(82439209))
            pkt.VbList.Add(ResourceStrings.GetString(82436139))
            pkt.VbList.Add(ResourceStrings.GetString(82331539))
            pkt.VbList.Add(ResourceStrings.GetString(82331496))
            pkt.VbList.Add(ResourceStrings.GetString(82397990))
            pkt.VbList.Add(ResourceStrings.GetString(82398015))
            pkt.VbList.Add(ResourceStrings.GetString(82439498))
            pkt.VbList.Add(ResourceStrings.GetString(82331421))
            pkt.VbList.Add(ResourceStrings.GetString(82335991))
            pkt.VbList.Add(ResourceStrings.GetString(82442369))
            pkt.VbList.Add(ResourceStrings.GetString(82442309))
            pkt.VbList.Add(ResourceStrings.GetString(82442279))
            pkt.VbList.Add(ResourceStrings.GetString(82442715))
            pkt.VbList.Add(ResourceStrings.GetString(82437954))
            pkt.VbList.Add(ResourceStrings.GetString(82437894))
            pkt.VbList.Add(ResourceStrings.GetString(82442932))
            pkt.VbList.Add(ResourceStrings.GetString(82442856))
            ' The Finally closes the UDP target whether Request returns or throws. A thrown
            ' SnmpException then reaches the outer catch, which logs it and leaves.
            Try
                resp = target.Request(pkt, param)
            Finally
                target.Close()
            End Try
            ' resp is declared As Object, so each value is read late-bound. The chain is three
            ' CallByName member reads, with the middle one taking the positional index, followed
            ' by ToString on the final member. nl comes from index 0.
            nl = CallByName(CallByName(CallByName(resp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' inf is a fixed resource string, not a value read from the device.
            inf = ResourceStrings.GetString(82433320)
            Dim nser As String = CallByName(CallByName(CallByName(resp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim Modelo As String = CallByName(CallByName(CallByName(resp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Status = String.Empty
            ' The value at index 3 is mapped onto one of five status texts. Status was set to
            ' String.Empty just before, so an unrecognised value leaves it empty rather than
            ' Nothing.
            Select Case CallByName(CallByName(CallByName(resp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
                Case ResourceStrings.GetString(82437027)
                    Status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Status = ResourceStrings.GetString(82436943)
            End Select
            info = CallByName(CallByName(CallByName(resp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim total_ As String = CallByName(CallByName(CallByName(resp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Every occurrence of a resource-defined substring is stripped from the raw value
            ' before HexToString decodes it. Index 7 below goes through the same treatment.
            Dim interpreter As String = HexToString(CallByName(CallByName(CallByName(resp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim extraInfo As String = HexToString(CallByName(CallByName(CallByName(resp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Indexes 8, 9 and 10 go through CInt. A non-numeric value throws InvalidCastException
            ' here, outside the inner Try and not an SnmpException, so it leaves the method.
            Total = CInt(CallByName(CallByName(CallByName(resp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim v2 As Integer = CInt(CallByName(CallByName(CallByName(resp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            leitura = CInt(CallByName(CallByName(CallByName(resp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            ' Three counter rows are added, one each for Total, v2 and leitura. Each row is device
            ' name, serial, date and info joined by the resource separator, followed by a distinct
            ' resource label and the counter.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & d & ResourceStrings.GetString(82438990) & info & ResourceStrings.GetString(82436922) & Total)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & d & ResourceStrings.GetString(82438990) & info & ResourceStrings.GetString(82443894) & v2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & d & ResourceStrings.GetString(82438990) & info & ResourceStrings.GetString(82443870) & leitura)
            ' Failures while reading or saving supplies are logged here, and execution then
            ' continues to alerts and reporting. Rows and saves completed before the failure are
            ' kept.
            Try
                Dim status_ As String = String.Empty
                Dim Serial As String = CStr(_dh.Spl_Serial_Doc)
                Dim Contador As String = String.Empty
                Dim cartucho As String = _dh.Ink_Cartridge
                Dim c As Integer = 0
                ' The same sequence repeats for black, cyan, magenta and yellow: read a status
                ' text and a level from a pair of adjacent indexes, add one detail row, then call
                ' SaveSupplyLevel. The separator resource is removed from status_ so the status
                ' cannot add extra fields to the row.
                Dim cor As String = String.Empty
                '---------------------------------------

                status_ = CallByName(CallByName(CallByName(resp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                ' Level for the first supply comes from index 12, paired with the status at index
                ' 11.
                c = CInt(CallByName(CallByName(CallByName(resp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString) ' val black

                cor = _dh.Color_Black
                Contador = String.Empty

                ' Each detail row has eleven fields and ten separators: device name, serial, date,
                ' info, Total, status, Serial, an empty Contador, cartridge, level and colour. For
                ' example, a level of 40 lands in the tenth field.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & d & ResourceStrings.GetString(82438990) & info & ResourceStrings.GetString(82438990) & Total & ResourceStrings.GetString(82438990) & status_ & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82438990) & Contador & ResourceStrings.GetString(82438990) & cartucho & ResourceStrings.GetString(82438990) & c & ResourceStrings.GetString(82438990) & cor)

                '-----------------------------------
                SaveSupplyLevel(_deviceName, _deviceSerial, hr, nl, inf, info, _dh.Ink_Cartridge, _dh.Color_Black, status_, Total, Serial, c)
                '------------

                status_ = CallByName(CallByName(CallByName(resp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                ' Levels for the next three supplies come from indexes 14, 16 and 18, each paired
                ' with the status at the index before it. Their SaveSupplyLevel calls pass leitura
                ' as the counter, whereas the black and waste calls pass Total.
                c = CInt(CallByName(CallByName(CallByName(resp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString) ' val c1
                cor = _dh.Color_Cyan
                Contador = String.Empty

                ' Contador is reset to empty before each row, so that field is always blank in
                ' these rows.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & d & ResourceStrings.GetString(82438990) & info & ResourceStrings.GetString(82438990) & Total & ResourceStrings.GetString(82438990) & status_ & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82438990) & Contador & ResourceStrings.GetString(82438990) & cartucho & ResourceStrings.GetString(82438990) & c & ResourceStrings.GetString(82438990) & cor)

                '-----------------------------------
                SaveSupplyLevel(_deviceName, _deviceSerial, hr, nl, inf, info, _dh.Ink_Cartridge, _dh.Color_Cyan, status_, leitura, Serial, c)
                '------------
                status_ = CallByName(CallByName(CallByName(resp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                c = CInt(CallByName(CallByName(CallByName(resp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString) ' val c2
                cor = _dh.Color_Magenta
                Contador = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & d & ResourceStrings.GetString(82438990) & info & ResourceStrings.GetString(82438990) & Total & ResourceStrings.GetString(82438990) & status_ & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82438990) & Contador & ResourceStrings.GetString(82438990) & cartucho & ResourceStrings.GetString(82438990) & c & ResourceStrings.GetString(82438990) & cor)

                '-----------------------------------
                SaveSupplyLevel(_deviceName, _deviceSerial, hr, nl, inf, info, _dh.Ink_Cartridge, _dh.Color_Magenta, status_, leitura, Serial, c)
                '------------
                status_ = CallByName(CallByName(CallByName(resp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                c = CInt(CallByName(CallByName(CallByName(resp, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString) ' val c3
                cor = _dh.Color_Yellow
                Contador = String.Empty

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & d & ResourceStrings.GetString(82438990) & info & ResourceStrings.GetString(82438990) & Total & ResourceStrings.GetString(82438990) & status_ & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82438990) & Contador & ResourceStrings.GetString(82438990) & cartucho & ResourceStrings.GetString(82438990) & c & ResourceStrings.GetString(82438990) & cor)

                '-----------------------------------
                SaveSupplyLevel(_deviceName, _deviceSerial, hr, nl, inf, info, _dh.Ink_Cartridge, _dh.Color_Yellow, status_, leitura, Serial, c)


                '------------

                status_ = _dh.Waste_Ink
                ' The waste level is not in the batched PDU. QueryValueInt makes its own request
                ' with the same address, community and version. Its status is the fixed
                ' _dh.Waste_Ink text rather than a device value.
                c = QueryValueInt(Printer, cmt, Versao, ResourceStrings.GetString(82336463))
                cor = _dh.Color_Na
                Contador = String.Empty

                ' In this row the cartridge field holds _dh.Waste_Ink instead of cartucho, so it
                ' matches the supply name passed to SaveSupplyLevel below.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & d & ResourceStrings.GetString(82438990) & info & ResourceStrings.GetString(82438990) & Total & ResourceStrings.GetString(82438990) & status_ & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82438990) & Contador & ResourceStrings.GetString(82438990) & _dh.Waste_Ink & ResourceStrings.GetString(82438990) & c & ResourceStrings.GetString(82438990) & cor)
                '-----------------------------------
                SaveSupplyLevel(_deviceName, _deviceSerial, hr, nl, inf, info, _dh.Waste_Ink, _dh.Color_Na, status_, Total, Serial, c)

                '-------------
            Catch ex As Exception
                ' Every error block has the same shape: an opening framing line, timestamped lines
                ' for the context message, the printer address and ex.Message, and a closing
                ' framing line. GravaLogError is then called to write the block out.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Printer)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' Both alert lookups sit outside the inner Try blocks. Only an SnmpException from them
            ' is caught, by the outer handler; any other exception propagates.
            Alertas = GetDeviceAlerts(Printer, cmt, Versao)
            ' The event lookup receives the info, device name, serial and Total gathered above, so
            ' it must run after the SNMP reads.
            Eventos = _deviceEvents.GetDeviceAlerts(Printer, cmt, Versao, info, _deviceName, _deviceSerial, Total)
            Try
                ' WriteXMLData and SaveInventoryReport share one handler. If the XML write throws,
                ' the inventory report for this poll is not saved.
                WriteXMLData(Printer, cmt, Versao, inf, nl, info, d)
                SaveInventoryReport(_deviceName, _deviceSerial, d, inf, nl, info, total_, Modelo, Status, interpreter, extraInfo, Printer, nser, HrIniPrint, HrEndPrint)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Printer)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
                Exit Sub
            End Try


        Catch ex As SnmpSharpNet.SnmpException
            ' This handler covers SNMP failures from the batched request and from any call outside
            ' the inner Try blocks that raises SnmpException. The message is logged with the
            ' printer address, and nothing after the failing call runs.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Printer)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
            Exit Sub
        End Try


    End Sub

End Class
