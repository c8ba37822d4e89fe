' Polls one printer over SNMP with a single Get request for 25 values, then turns the reply into
' counter lines and supply-level lines for the device. The counter lines go to _reportLines and
' the supply lines go to _detailLines, and each supply is also saved through SaveSupplyLevel.
' Alerts and events are then fetched, and the XML and inventory outputs are written. Both line
' lists are shared members of the partial class, cleared at the start of each call. The batch
' reply must arrive before any value is read by position, because every later step depends on the
' order in which the identifiers were added.
Imports TorneRo.Resources.Classes
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Variaveis"
    'Diversos

#End Region
#Region "Metodos"

    ''' <summary>
    ''' Uses comm as the SNMP community and ver to choose the protocol version. Only SnmpException
    ''' is caught at this level. Other failures outside the two inner Try blocks reach the caller,
    ''' such as a CInt conversion of a non-numeric counter.
    ''' </summary>
    Private Sub QueryPrinter15(ByVal ip As String, ByVal comm As String, ByVal ver As String, ByVal onlyJob As Boolean)
        Try
            Dim pkt As Object
            Dim pdu As Pdu
            Dim Hw As String
            Dim Supply As String
            Dim Level As Integer
            Dim Toner As String
            Dim Color As String
            Dim NegCopy As Integer
            Dim PartNumber As String
            Dim SupplySerial As String
            Dim DeviceId As String
            Dim Name As String
            Dim Status As String
            Dim Error_Code As String
            Dim NegTotalPages As Integer

            ' The community string is wrapped as an OctetString because AgentParameters takes the
            ' community in that form.
            Dim octOI As New OctetString(comm)
            Dim param As New AgentParameters(octOI)

            ' serial_num and page_count are fixed resource texts that are only handed on to
            ' SaveInventoryReport.
            Dim serial_num As String = ResourceStrings.GetString(82443000)
            Dim page_count As String = ResourceStrings.GetString(82437233)
            ' Both timestamps come from the clock but use different formats. Data is written into
            ' every report and detail line, and HoraCaptura is passed to SaveSupplyLevel.
            Dim Data As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim HoraCaptura As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Clearing these lists first keeps lines from a previously polled device out of this
            ' device's output.
            _reportLines.Clear()
            _detailLines.Clear()
            ' The version text is upper-cased and trimmed before it is compared, so letter case
            ' and surrounding spaces do not matter. The packet created here is replaced by the
            ' object returned from Request.
            Select Case ver.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    pkt = New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    pkt = New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    pkt = New SnmpV3Packet
            End Select

            Dim peer As New IpAddress(ip)
            ' The SnmpSharpNet UdpTarget arguments are the standard agent port 161, a 2000 ms
            ' timeout and one retry.
            Dim trgt As New UdpTarget(peer, 161, 2000, 1)
            ' The reply keeps the order in which these 25 identifiers are added, and the code
            ' below reads them by index. Index 0 is DeviceId, 1 is DeviceInfo, 2 is Fx, 3 is the
            ' error code and 4 is Hw. Indexes 5 to 7 are Sc, Pt and Tp, 8 to 14 are counters, and
            ' 15 to 22 are supply name and level pairs. Indexes 23 and 24 are summed into HSI.
            pdu = New Pdu(PduType.Get)
            pdu.VbList.Add(ResourceStrings.GetString(82412720))
            pdu.VbList.Add(ResourceStrings.GetString(82347510))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82346057))
            pdu.VbList.Add(ResourceStrings.GetString(82346028))
            pdu.VbList.Add(ResourceStrings.GetString(82397990))
            pdu.VbList.Add(ResourceStrings.GetString(82398015))
            pdu.VbList.Add(ResourceStrings.GetString(82346648))
            pdu.VbList.Add(ResourceStrings.GetString(82352634))
            pdu.VbList.Add(ResourceStrings.GetString(82352596))
            pdu.VbList.Add(ResourceStrings.GetString(82352558))
            pdu.VbList.Add(ResourceStrings.GetString(82346689))
            pdu.VbList.Add(ResourceStrings.GetString(82352660))
            pdu.VbList.Add(ResourceStrings.GetString(82352505))
            pdu.VbList.Add(ResourceStrings.GetString(82351658))
            pdu.VbList.Add(ResourceStrings.GetString(82346378))
            pdu.VbList.Add(ResourceStrings.GetString(82351621))
            pdu.VbList.Add(ResourceStrings.GetString(82353042))
            pdu.VbList.Add(ResourceStrings.GetString(82352092))
            pdu.VbList.Add(ResourceStrings.GetString(82353005))
            pdu.VbList.Add(ResourceStrings.GetString(82352055))
            pdu.VbList.Add(ResourceStrings.GetString(82352964))
            pdu.VbList.Add(ResourceStrings.GetString(82353134))
            pdu.VbList.Add(ResourceStrings.GetString(82353080))

            Try
                ' The Finally block closes the UDP socket whether the request returns or throws.
                pkt = trgt.Request(pdu, param)
            Finally
                trgt.Close()
            End Try

            ' pkt is declared as Object, so these property accesses are resolved by late binding
            ' at run time.
            DeviceId = pkt.Pdu.VbList(0).Value.ToString
            ' Name is a fixed resource text and is not read from the device.
            Name = ResourceStrings.GetString(82433409)
            Dim DeviceInfo As String = pkt.Pdu.VbList(1).Value.ToString
            Dim Fx As String = pkt.Pdu.VbList(2).Value.ToString
            Status = String.Empty

            Error_Code = pkt.Pdu.VbList(3).Value.ToString

            ' Five known error codes map to a status text. Any other code leaves Status as the
            ' empty string set above.
            Select Case Error_Code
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

            Hw = pkt.Pdu.VbList(4).Value.ToString
            Dim Sc As String = pkt.Pdu.VbList(5).Value.ToString
            ' A resource-defined substring is removed from the returned text before HexToString
            ' converts it.
            Dim Pt As String = HexToString(pkt.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Tp As String = HexToString(pkt.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' Each counter is read as text and converted with CInt. A non-numeric value raises a
            ' cast error, which the SnmpException handler does not catch.
            NegTotalPages = CInt(pkt.Pdu.VbList(8).Value.ToString)
            Dim NegScan As Integer = CInt(pkt.Pdu.VbList(9).Value.ToString)
            NegCopy = CInt(pkt.Pdu.VbList(10).Value.ToString)
            Dim NegFax As Integer = CInt(pkt.Pdu.VbList(11).Value.ToString)
            Dim Printed_A3 As Integer = CInt(pkt.Pdu.VbList(12).Value.ToString)
            ' HSI adds two separate readings, for example 120 at index 23 plus 30 at index 24
            ' gives 150.
            Dim HSI As Integer = CInt(pkt.Pdu.VbList(23).Value.ToString) + CInt(pkt.Pdu.VbList(24).Value.ToString)
            Dim NegScanTotal As Integer = CInt(pkt.Pdu.VbList(14).Value.ToString)
            Dim Printed_A4 As Integer = CInt(pkt.Pdu.VbList(13).Value.ToString)
            ' NegPrint is not part of the batch. It comes from a separate single-value request
            ' through QueryValueInt.
            Dim NegPrint As Integer = QueryValueInt(ip, comm, ver, ResourceStrings.GetString(82353327))

            ' Each report line uses the same prefix of device name, serial, Data and Hw joined by
            ' one separator resource. A label resource and one counter follow the prefix. The nine
            ' lines are added in a fixed order.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & Hw & ResourceStrings.GetString(82436922) & NegTotalPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & Hw & ResourceStrings.GetString(82443894) & NegScan)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & Hw & ResourceStrings.GetString(82443870) & NegCopy)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & Hw & ResourceStrings.GetString(82437526) & NegFax)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & Hw & ResourceStrings.GetString(82437538) & Printed_A3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & Hw & ResourceStrings.GetString(82380239) & Printed_A4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & Hw & ResourceStrings.GetString(82437499) & NegPrint)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & Hw & ResourceStrings.GetString(82390642) & NegScanTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & Hw & ResourceStrings.GetString(82437485) & HSI)

            ' The supplies share one Try block. If a read or conversion fails, the remaining
            ' supplies are skipped, while lines and saves already made remain. The error is logged
            ' and the method goes on to the alerts.
            Try
                Supply = pkt.Pdu.VbList(15).Value.ToString
                PartNumber = String.Empty
                SupplySerial = String.Empty
                Toner = _dh.Toner
                Level = CInt(pkt.Pdu.VbList(16).Value.ToString)
                Color = _dh.Color_Black
                ' A detail line has eleven fields. PartNumber and SupplySerial are always empty
                ' here.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & Hw & ResourceStrings.GetString(82438990) & NegTotalPages & ResourceStrings.GetString(82438990) & Supply & ResourceStrings.GetString(82438990) & PartNumber & ResourceStrings.GetString(82438990) & SupplySerial & ResourceStrings.GetString(82438990) & Toner & ResourceStrings.GetString(82438990) & Level & ResourceStrings.GetString(82438990) & Color)
                ' The black entry records NegTotalPages as its counter. The cyan, magenta, yellow
                ' and waste entries below record NegCopy.
                SaveSupplyLevel(_deviceName, _deviceSerial, HoraCaptura, DeviceId, Name, Hw, _dh.Toner, _dh.Color_Black, Supply, NegTotalPages, CStr(_dh.Spl_Serial_Doc), Level)

                ' Cyan, magenta and yellow follow the same pattern as black, reading name and
                ' level from index pairs 17/18, 19/20 and 21/22.
                Supply = pkt.Pdu.VbList(17).Value.ToString
                PartNumber = String.Empty
                SupplySerial = String.Empty
                Toner = _dh.Toner
                Level = CInt(pkt.Pdu.VbList(18).Value.ToString)
                Color = _dh.Color_Cyan
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & Hw & ResourceStrings.GetString(82438990) & NegCopy & ResourceStrings.GetString(82438990) & Supply & ResourceStrings.GetString(82438990) & PartNumber & ResourceStrings.GetString(82438990) & SupplySerial & ResourceStrings.GetString(82438990) & Toner & ResourceStrings.GetString(82438990) & Level & ResourceStrings.GetString(82438990) & Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, HoraCaptura, DeviceId, Name, Hw, _dh.Toner, _dh.Color_Cyan, Supply, NegCopy, CStr(_dh.Spl_Serial_Doc), Level)

                Supply = pkt.Pdu.VbList(19).Value.ToString
                PartNumber = String.Empty
                SupplySerial = String.Empty
                Toner = _dh.Toner
                Level = CInt(pkt.Pdu.VbList(20).Value.ToString)
                Color = _dh.Color_Magenta
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & Hw & ResourceStrings.GetString(82438990) & NegCopy & ResourceStrings.GetString(82438990) & Supply & ResourceStrings.GetString(82438990) & PartNumber & ResourceStrings.GetString(82438990) & SupplySerial & ResourceStrings.GetString(82438990) & Toner & ResourceStrings.GetString(82438990) & Level & ResourceStrings.GetString(82438990) & Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, HoraCaptura, DeviceId, Name, Hw, _dh.Toner, _dh.Color_Magenta, Supply, NegCopy, CStr(_dh.Spl_Serial_Doc), Level)

                Supply = pkt.Pdu.VbList(21).Value.ToString
                PartNumber = String.Empty
                SupplySerial = String.Empty
                Toner = _dh.Toner
                Level = CInt(pkt.Pdu.VbList(22).Value.ToString)
                Color = _dh.Color_Yellow
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & Hw & ResourceStrings.GetString(82438990) & NegCopy & ResourceStrings.GetString(82438990) & Supply & ResourceStrings.GetString(82438990) & PartNumber & ResourceStrings.GetString(82438990) & SupplySerial & ResourceStrings.GetString(82438990) & Toner & ResourceStrings.GetString(82438990) & Level & ResourceStrings.GetString(82438990) & Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, HoraCaptura, DeviceId, Name, Hw, _dh.Toner, _dh.Color_Yellow, Supply, NegCopy, CStr(_dh.Spl_Serial_Doc), Level)

                ' The waste supply is not in the batch. Its name and level each need their own
                ' request.
                Supply = QueryValueText(ip, comm, ver, ResourceStrings.GetString(82442279))
                PartNumber = String.Empty
                SupplySerial = String.Empty
                Toner = _dh.Waste_Toner
                Level = QueryValueInt(ip, comm, ver, ResourceStrings.GetString(82442715))
                Color = _dh.Color_Na
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data & ResourceStrings.GetString(82438990) & Hw & ResourceStrings.GetString(82438990) & NegCopy & ResourceStrings.GetString(82438990) & Supply & ResourceStrings.GetString(82438990) & PartNumber & ResourceStrings.GetString(82438990) & SupplySerial & ResourceStrings.GetString(82438990) & Toner & ResourceStrings.GetString(82438990) & Level & ResourceStrings.GetString(82438990) & Color)
                ' The locals Toner and Color passed here hold the same _dh values that were
                ' assigned just above.
                SaveSupplyLevel(_deviceName, _deviceSerial, HoraCaptura, DeviceId, Name, Hw, Toner, Color, Supply, NegCopy, CStr(_dh.Spl_Serial_Doc), Level)
            Catch ex As Exception
                ' Each error entry is framed by the same resource line before and after, and
                ' GravaLogError is called once the entry is complete.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82352806))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alertas and Eventos are class members. They are filled even when the supply block
            ' failed, and the event lookup also receives Hw and NegTotalPages.
            Alertas = GetDeviceAlerts(ip, comm, ver)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, comm, ver, Hw, _deviceName, _deviceSerial, NegTotalPages)

            Try
                ' Both outputs share one Try block, so a failure in WriteXMLData skips
                ' SaveInventoryReport.
                WriteXMLData(ip, comm, ver, Name, DeviceId, Hw, Data)
                SaveInventoryReport(_deviceName, _deviceSerial, Data, Name, DeviceId, Hw, Sc, Fx, Status, Pt, Tp, ip, DeviceInfo, serial_num, page_count)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' This handler receives SnmpException from the batch request and from the NegPrint
            ' query. Those raised inside the two inner Try blocks are handled there instead.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82352734))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub


#End Region

End Class
