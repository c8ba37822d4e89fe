' Polls one printer over SNMP with a single Get request and turns the reply into report lines,
' cartridge detail lines, supply records and an inventory record. The reply's variable bindings
' are read by position, so the order of the nineteen object identifiers added to the request fixes
' the meaning of each index read afterwards. The shared _reportLines and _detailLines lists are
' cleared and refilled on every poll. Failures are written to _errorLog and handed to
' GravaLogError. A failure in the cartridge part or the output part is logged without stopping the
' rest of the poll.
Imports TorneRo.Resources.Library
Imports SnmpSharpNet


Partial Public Class GetData

#Region "private"

    ''' <summary>
    ''' impressora is the address parsed into an IpAddress, comunnity becomes the SNMP community and
    ''' versao selects the protocol version. UseSerial is not read anywhere in this method.
    ''' </summary>
    Private Sub PollDeviceStatus(ByVal impressora As String, ByVal comunnity As String, ByVal versao As String, ByVal UseSerial As Boolean)
        Try

            ' Declared as Object, so the later Status.Pdu reads are late-bound and resolved
            ' against whatever packet type Request returns.
            Dim Status As Object
            Dim requestPdu As SnmpSharpNet.Pdu
            Dim gerenciador As String
            Dim upTime As String
            Dim DateTimeNow As String
            Dim DateTimeNowData As String

            Dim agParam As SnmpSharpNet.AgentParameters
            ' The community text is wrapped in an OctetString because AgentParameters takes that
            ' type rather than a plain string.
            Dim agParam_ As SnmpSharpNet.OctetString = New SnmpSharpNet.OctetString(comunnity)
            agParam = New SnmpSharpNet.AgentParameters(agParam_)

            Dim totalHRDPrinters As String = ResourceStrings.GetString(82443000)
            Dim totalHRDPrintersStatus As String = ResourceStrings.GetString(82437233)

            ' Both timestamps are taken once, each with its own format string, so every line and
            ' record from one poll carries the same time.
            DateTimeNowData = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            DateTimeNow = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Clearing here means the lists hold only this device's lines, so the caller must
            ' consume them before the next poll.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The version text is upper-cased and trimmed before matching, so an input of " abc "
            ' is compared as "ABC". A value that matches none of the three cases leaves
            ' agParam.Version at its default.
            Dim versaoView As String = versao.ToUpper.Trim

            ' Only agParam.Version from this switch reaches the request, because the packet
            ' assigned to Status here is replaced by the reply at the Request call.
            Select Case versaoView

                Case ResourceStrings.GetString(82414588)

                    agParam.Version = SnmpVersion.Ver1

                    ' Define SNMP packet type
                    Status = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)

                    agParam.Version = SnmpVersion.Ver2

                    ' Define SNMP packet type
                    Status = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)

                    agParam.Version = SnmpVersion.Ver3

                    ' Define SNMP packet type
                    Status = New SnmpV3Packet

            End Select

            Dim targetIP As IpAddress = New IpAddress(impressora)
            ' Sends to UDP port 161 with a 2000 ms timeout and one retry, so an unreachable
            ' printer fails after roughly two attempts.
            Dim target As UdpTarget = New UdpTarget(targetIP, 161, 2000, 1)

            requestPdu = New Pdu(PduType.[Get])

            ' Each added identifier takes the next index in the reply, from 0 through 18.
            ' Inserting or reordering entries shifts every positional read below.
            requestPdu.VbList.Add(ResourceStrings.GetString(82386066))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439233))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82331539))
            requestPdu.VbList.Add(ResourceStrings.GetString(82331496))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397990))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398015))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439498))
            requestPdu.VbList.Add(ResourceStrings.GetString(82331421))
            requestPdu.VbList.Add(ResourceStrings.GetString(82335991))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442369))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442309))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442279))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442715))
            requestPdu.VbList.Add(ResourceStrings.GetString(82437954))
            requestPdu.VbList.Add(ResourceStrings.GetString(82437894))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442932))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442856))

            ' The inner Finally closes the UDP socket even when Request throws. The SnmpException
            ' then reaches the outer handler.
            Try
                Status = target.Request(requestPdu, agParam)
            Finally
                target.Close()
            End Try

            ' Slot 0 supplies the uptime text and slots 1 to 3 supply the equipment version, the
            ' name and the raw status code.
            upTime = Status.Pdu.VbList(0).Value.ToString
            gerenciador = ResourceStrings.GetString(82433320)

            Dim versaoEquip As String = Status.Pdu.VbList(1).Value.ToString
            Dim printerName As String = Status.Pdu.VbList(2).Value.ToString
            Dim printerStatusText As String = String.Empty
            Dim printerStatus As String = Status.Pdu.VbList(3).Value.ToString

            ' The raw status code is mapped to display text through five resource pairs. An
            ' unmatched code leaves printerStatusText empty rather than failing.
            Select Case printerStatus
                Case ResourceStrings.GetString(82437027)
                    printerStatusText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    printerStatusText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    printerStatusText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    printerStatusText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    printerStatusText = ResourceStrings.GetString(82436943)
            End Select

            Dim serialCode As String = Status.Pdu.VbList(4).Value.ToString
            Dim serialCodeNew As String = Status.Pdu.VbList(5).Value.ToString
            ' Slots 6 and 7 have one resource string removed from their text before HexToString
            ' converts them, giving two more serial forms.
            Dim serialCodeHex1 As String = HexToString(Status.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim serialCodeHex2 As String = HexToString(Status.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' CInt requires slots 8 to 10 to be numeric text. A value such as "1500" becomes 1500,
            ' and a non-numeric value throws outside any local handler, so the exception
            ' propagates to the caller.
            Dim totalPaginas As Integer = CInt(Status.Pdu.VbList(8).Value.ToString)
            Dim totalPaginasBrasil As Integer = CInt(Status.Pdu.VbList(9).Value.ToString)
            Dim totalPaginasDuplex As Integer = CInt(Status.Pdu.VbList(10).Value.ToString)

            ' Each report line joins the device name, device serial, date and serial code with the
            ' same separator resource. A different label resource and the counter follow, so with
            ' totalPaginas 1500 the first line ends with that label and "1500".
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeNowData & ResourceStrings.GetString(82438990) & serialCode & ResourceStrings.GetString(82436922) & totalPaginas)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeNowData & ResourceStrings.GetString(82438990) & serialCode & ResourceStrings.GetString(82443894) & totalPaginasBrasil)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeNowData & ResourceStrings.GetString(82438990) & serialCode & ResourceStrings.GetString(82443870) & totalPaginasDuplex)

            ' Cartridges are handled in sequence. If one slot fails, the cartridges after it are
            ' skipped, while lines and saves already made remain.
            Try

                Dim MyCarts As String = String.Empty
                ' _dh supplies the document serial and the cartridge label shared by all four
                ' cartridges.
                Dim MyCartsserialSpl As String = CStr(_dh.Spl_Serial_Doc)
                Dim MyCartsSerial As String = String.Empty
                Dim cartridgeDoc As String = _dh.Ink_Cartridge
                Dim cartridgeColorVal As Integer = 0
                Dim cartridgeColor As String = String.Empty

                ' Slots 11 and 12 hold the black cartridge's text and numeric value. The separator
                ' resource is stripped from the text so it cannot add extra fields to the
                ' separator-joined detail line.
                MyCarts = Status.Pdu.VbList(11).Value.ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                cartridgeColorVal = CInt(Status.Pdu.VbList(12).Value.ToString)
                cartridgeColor = _dh.Color_Black

                MyCartsSerial = String.Empty
                ' Each detail line has eleven separator-joined fields, and the cartridge serial
                ' field is always empty.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeNowData & ResourceStrings.GetString(82438990) & serialCode & ResourceStrings.GetString(82438990) & totalPaginas & ResourceStrings.GetString(82438990) & MyCarts & ResourceStrings.GetString(82438990) & MyCartsserialSpl & ResourceStrings.GetString(82438990) & MyCartsSerial & ResourceStrings.GetString(82438990) & cartridgeDoc & ResourceStrings.GetString(82438990) & cartridgeColorVal & ResourceStrings.GetString(82438990) & cartridgeColor)

                ' The black record is saved with totalPaginas, while the cyan, magenta and yellow
                ' records below are saved with totalPaginasDuplex.
                SaveSupplyLevel(_deviceName, _deviceSerial, DateTimeNow, upTime, gerenciador, serialCode, _dh.Ink_Cartridge, _dh.Color_Black, MyCarts, totalPaginas, MyCartsserialSpl, cartridgeColorVal)

                ' The slot pairs 13/14, 15/16 and 17/18 repeat the same steps for cyan, magenta
                ' and yellow.
                MyCarts = Status.Pdu.VbList(13).Value.ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                cartridgeColorVal = CInt(Status.Pdu.VbList(14).Value.ToString)
                cartridgeColor = _dh.Color_Cyan

                MyCartsSerial = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeNowData & ResourceStrings.GetString(82438990) & serialCode & ResourceStrings.GetString(82438990) & totalPaginas & ResourceStrings.GetString(82438990) & MyCarts & ResourceStrings.GetString(82438990) & MyCartsserialSpl & ResourceStrings.GetString(82438990) & MyCartsSerial & ResourceStrings.GetString(82438990) & cartridgeDoc & ResourceStrings.GetString(82438990) & cartridgeColorVal & ResourceStrings.GetString(82438990) & cartridgeColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, DateTimeNow, upTime, gerenciador, serialCode, _dh.Ink_Cartridge, _dh.Color_Cyan, MyCarts, totalPaginasDuplex, MyCartsserialSpl, cartridgeColorVal)

                MyCarts = Status.Pdu.VbList(15).Value.ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                cartridgeColorVal = CInt(Status.Pdu.VbList(16).Value.ToString)
                cartridgeColor = _dh.Color_Magenta

                MyCartsSerial = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeNowData & ResourceStrings.GetString(82438990) & serialCode & ResourceStrings.GetString(82438990) & totalPaginas & ResourceStrings.GetString(82438990) & MyCarts & ResourceStrings.GetString(82438990) & MyCartsserialSpl & ResourceStrings.GetString(82438990) & MyCartsSerial & ResourceStrings.GetString(82438990) & cartridgeDoc & ResourceStrings.GetString(82438990) & cartridgeColorVal & ResourceStrings.GetString(82438990) & cartridgeColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, DateTimeNow, upTime, gerenciador, serialCode, _dh.Ink_Cartridge, _dh.Color_Magenta, MyCarts, totalPaginasDuplex, MyCartsserialSpl, cartridgeColorVal)

                MyCarts = Status.Pdu.VbList(17).Value.ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                cartridgeColorVal = CInt(Status.Pdu.VbList(18).Value.ToString)
                cartridgeColor = _dh.Color_Yellow

                MyCartsSerial = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeNowData & ResourceStrings.GetString(82438990) & serialCode & ResourceStrings.GetString(82438990) & totalPaginas & ResourceStrings.GetString(82438990) & MyCarts & ResourceStrings.GetString(82438990) & MyCartsserialSpl & ResourceStrings.GetString(82438990) & MyCartsSerial & ResourceStrings.GetString(82438990) & cartridgeDoc & ResourceStrings.GetString(82438990) & cartridgeColorVal & ResourceStrings.GetString(82438990) & cartridgeColor)

                SaveSupplyLevel(_deviceName, _deviceSerial, DateTimeNow, upTime, gerenciador, serialCode, _dh.Ink_Cartridge, _dh.Color_Yellow, MyCarts, totalPaginasDuplex, MyCartsserialSpl, cartridgeColorVal)

            Catch ex As Exception

                ' The error block is framed by the same resource line at its start and end. Each
                ' inner line carries a fresh timestamp and a label, followed by the address or the
                ' exception message.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & impressora)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

            ' Alerts and events are fetched even when the cartridge section failed. Both reuse the
            ' polling parameters, and the events call also receives the serial code and the page
            ' total.
            Alertas = GetDeviceAlerts(impressora, comunnity, versao)
            Eventos = _deviceEvents.GetDeviceAlerts(impressora, comunnity, versao, serialCode, _deviceName, _deviceSerial, totalPaginas)

            Try

                ' The XML output is written first. An exception there skips SaveInventoryReport,
                ' and the message is logged with a different label resource.
                WriteXMLData(impressora, comunnity, versao, gerenciador, upTime, serialCode, DateTimeNowData)
                SaveInventoryReport(_deviceName, _deviceSerial, DateTimeNowData, gerenciador, upTime, serialCode, serialCodeNew, printerName, printerStatusText, serialCodeHex1, serialCodeHex2, impressora, versaoEquip, totalHRDPrinters, totalHRDPrintersStatus)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & impressora)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

        Catch Ex As SnmpSharpNet.SnmpException
            ' Only SnmpException is handled at this level, which covers failed requests. Other
            ' exceptions raised outside the inner blocks leave the method.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & impressora)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

    End Sub

#End Region


End Class
