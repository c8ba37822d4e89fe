' Polls one printer over SNMP and turns the reply into report lines, detail lines and stored
' supply records. It reads toner levels, page counters, identity values and cartridge data in one
' batched Get request. PollDevice102 first clears the shared _reportLines and _detailLines lists,
' then sends twenty-five OIDs in one PDU and reads the reply strictly by position, so the request
' order and every VbList index must stay in step. A few values come from separate QueryValueInt
' and QueryValueText calls. After the supply records it gathers alerts and events, then writes XML
' and the inventory report. Failures are appended to _errorLog and flushed through GravaLogError.
Imports SnmpSharpNet


Partial Public Class GetData

#Region "Declaracao de variaveis"

#End Region

#Region "Captura dados via SNMP V1 V2c"

    ''' <summary>
    ''' Realiza consultas com o dispositivo via SNMP
    ''' </summary>
    ''' <param name="ip">Endereço IP do dispositivo</param>
    ''' <param name="PublicIn">Parametro PublicIn do IP</param>
    ''' <param name="Pversao">Versão de busca do IP</param>
    Private Sub PollDevice102(ByVal ip As String, ByVal PublicIn As String, ByVal Pversao As String, ByVal [partial] As Boolean)

        ' Only SnmpSharpNet.SnmpException is caught by this outer block. Any other exception
        ' raised outside the two inner Try blocks, such as a failed string-to-Integer conversion
        ' of the counters below, propagates to the caller.
        Try

            ' result is declared as Object so it can hold whichever packet type the version switch
            ' creates; its members are then reached by late binding through result.Pdu.VbList.
            Dim result As Object
            Dim packet As Pdu
            Dim modelImp As String
            Dim time_msg As String
            Dim newCor As String
            Dim capacityDoc As Integer
            Dim packt As String
            Dim corSuprimento As String
            Dim newSupplies As String
            Dim ch As String
            Dim disp_name As String
            Dim timeDispo As String
            Dim unidade_medida As String
            Dim data_hora As String
            Dim cor As String

            ' These Integers are filled directly from SNMP value strings by implicit conversion,
            ' so a non-numeric reply raises InvalidCastException at the assignment.
            Dim desg_toner_black As Integer
            Dim desg_toner_magenta As Integer
            Dim desg_toner_cyan As Integer
            Dim contadorCopias As Integer
            Dim contadorImpressao As Integer
            Dim contadorTotal As Integer
            Dim desg_toner_yellow As Integer
            Dim desg_toner_waste As Integer
            Dim contadorDigital As Integer

            Dim serialImp As String
            Dim nivelToner As String
            Dim modeloImpressora As String
            Dim serial_doc As String
            Dim modeloDoc As String

            '' SNMP community name
            Dim community As New OctetString(PublicIn)

            ' Define agent parameters class
            Dim aParam As New AgentParameters(community)
            ' tmdl and tdisp are read once here and are only passed on to SaveInventoryReport at
            ' the end.
            Dim tmdl As String = ResourceStrings.GetString(82443000)
            Dim tdisp As String = ResourceStrings.GetString(82437233)
            ' Two separate Date.Now reads with different formats: time_msg goes into the report,
            ' detail and inventory lines, while data_hora is used only by SaveSupplyLevel.
            time_msg = Format(Date.Now, ResourceStrings.GetString(82439080))
            data_hora = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Both line buffers are emptied before any network traffic, so a poll that fails at
            ' the request leaves them empty rather than holding lines from the previous device.
            _reportLines.Clear()

            _detailLines.Clear()

            ' The version text is upper-cased and trimmed before comparison, so padded or
            ' lower-case input still matches. If no case matches, aParam keeps its default
            ' version, and result stays Nothing until Request replaces it.
            Select Case Pversao.ToUpper().Trim()
                Case ResourceStrings.GetString(82414588)
                    aParam.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    aParam.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    aParam.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select

            '' Construct target
            Dim ipadr As New IpAddress(ip)
            ' Targets agent port 161 with a 2000 ms timeout and one retry, following the UdpTarget
            ' constructor order of peer, port, timeout and retry.
            Dim Target As New UdpTarget(ipadr, 161, 2000, 1)

            ' Build request 
            packet = New Pdu(PduType.Get)
            ' These twenty-five OIDs produce reply indices 0 to 24, which are read below by
            ' position. Inserting, removing or reordering an entry shifts every later index, so
            ' each change here must be mirrored in the VbList(n) reads.
            packet.VbList.Add(ResourceStrings.GetString(82412720))
            packet.VbList.Add(ResourceStrings.GetString(82347510))
            packet.VbList.Add(ResourceStrings.GetString(82439209))
            packet.VbList.Add(ResourceStrings.GetString(82436139))
            packet.VbList.Add(ResourceStrings.GetString(82346057))
            packet.VbList.Add(ResourceStrings.GetString(82346028))
            packet.VbList.Add(ResourceStrings.GetString(82397990))
            packet.VbList.Add(ResourceStrings.GetString(82398015))
            packet.VbList.Add(ResourceStrings.GetString(82346648))
            packet.VbList.Add(ResourceStrings.GetString(82352634))
            packet.VbList.Add(ResourceStrings.GetString(82352596))
            packet.VbList.Add(ResourceStrings.GetString(82352558))
            packet.VbList.Add(ResourceStrings.GetString(82346689))
            packet.VbList.Add(ResourceStrings.GetString(82352660))
            packet.VbList.Add(ResourceStrings.GetString(82352505))
            packet.VbList.Add(ResourceStrings.GetString(82351658))
            packet.VbList.Add(ResourceStrings.GetString(82346378))
            packet.VbList.Add(ResourceStrings.GetString(82351621))
            packet.VbList.Add(ResourceStrings.GetString(82353042))
            packet.VbList.Add(ResourceStrings.GetString(82352092))
            packet.VbList.Add(ResourceStrings.GetString(82353005))
            packet.VbList.Add(ResourceStrings.GetString(82352055))
            packet.VbList.Add(ResourceStrings.GetString(82352964))
            packet.VbList.Add(ResourceStrings.GetString(82353134))
            packet.VbList.Add(ResourceStrings.GetString(82353080))

            ' Make SNMP request
            Try
                ' Request returns the reply packet, which replaces the empty packet built by the
                ' version switch; errors it raises as SnmpException reach the outer Catch.
                result = Target.Request(packet, aParam)
            Finally
                ' Closing in Finally releases the UDP socket even when Request throws.
                Target.Close()
            End Try

            ' Index 0 becomes disp_name, which is later passed to SaveSupplyLevel, WriteXMLData
            ' and SaveInventoryReport.
            disp_name = result.Pdu.VbList(0).Value.ToString

            ' timeDispo is a fixed resource string, not a value read from the device.
            timeDispo = ResourceStrings.GetString(82433409)
            serialImp = result.Pdu.VbList(1).Value.ToString
            nivelToner = result.Pdu.VbList(2).Value.ToString
            unidade_medida = String.Empty
            cor = result.Pdu.VbList(3).Value.ToString

            ' Maps the value at index 3 to unidade_medida through five fixed pairs. Any other
            ' value leaves unidade_medida as String.Empty, and SaveInventoryReport then receives
            ' that empty value.
            Select Case (cor)
                Case ResourceStrings.GetString(82437027)
                    unidade_medida = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    unidade_medida = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    unidade_medida = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    unidade_medida = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    unidade_medida = ResourceStrings.GetString(82436943)
            End Select

            modelImp = result.Pdu.VbList(4).Value.ToString()
            modeloImpressora = result.Pdu.VbList(5).Value.ToString()
            ' Indices 6 and 7 arrive as hex text. A separator string is removed first, so
            ' HexToString receives the digits without it.
            serial_doc = HexToString(result.Pdu.VbList(6).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            modeloDoc = HexToString(result.Pdu.VbList(7).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Indices 8 to 14 fill the level and counter variables; index 13 goes to
            ' desg_toner_waste and index 14 to desg_toner_yellow.
            desg_toner_black = result.Pdu.VbList(8).Value.ToString()
            desg_toner_magenta = result.Pdu.VbList(9).Value.ToString()
            desg_toner_cyan = result.Pdu.VbList(10).Value.ToString()
            contadorCopias = result.Pdu.VbList(11).Value.ToString()
            contadorImpressao = result.Pdu.VbList(12).Value.ToString()
            ' contadorTotal is the sum of the last two reply values. For example, 1200 at index 23
            ' and 300 at index 24 give 1500. A sum beyond Integer.MaxValue raises
            ' OverflowException.
            contadorTotal = CInt(result.Pdu.VbList(23).Value.ToString()) + CInt(result.Pdu.VbList(24).Value.ToString())
            desg_toner_yellow = result.Pdu.VbList(14).Value.ToString()
            desg_toner_waste = result.Pdu.VbList(13).Value.ToString()

            ' The digital counter is not part of the batched request; QueryValueInt makes its own
            ' query with the same address, community and version.
            contadorDigital = QueryValueInt(ip, PublicIn, Pversao, ResourceStrings.GetString(82353327))

            ' Each of the nine report lines joins device name, device serial, time_msg and
            ' modelImp with the same separator, then appends a metric-specific label string and
            ' its value.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_msg & ResourceStrings.GetString(82438990) & modelImp & ResourceStrings.GetString(82436922) & desg_toner_black)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_msg & ResourceStrings.GetString(82438990) & modelImp & ResourceStrings.GetString(82443894) & desg_toner_magenta)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_msg & ResourceStrings.GetString(82438990) & modelImp & ResourceStrings.GetString(82443870) & desg_toner_cyan)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_msg & ResourceStrings.GetString(82438990) & modelImp & ResourceStrings.GetString(82437526) & contadorCopias)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_msg & ResourceStrings.GetString(82438990) & modelImp & ResourceStrings.GetString(82437538) & contadorImpressao)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_msg & ResourceStrings.GetString(82438990) & modelImp & ResourceStrings.GetString(82380239) & desg_toner_waste)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_msg & ResourceStrings.GetString(82438990) & modelImp & ResourceStrings.GetString(82437499) & contadorDigital)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_msg & ResourceStrings.GetString(82438990) & modelImp & ResourceStrings.GetString(82390642) & desg_toner_yellow)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_msg & ResourceStrings.GetString(82438990) & modelImp & ResourceStrings.GetString(82437485) & contadorTotal)

            ' Supply parsing has its own Try. A failure here is logged and the poll still goes on
            ' to alerts, XML and the inventory report, and records saved before the failing entry
            ' remain saved.
            Try

                ' Supply entries read the reply pairs 15/16, 17/18, 19/20 and 21/22. The first
                ' value of each pair goes to newCor, and the second, converted to Integer, goes to
                ' capacityDoc. newSupplies and ch are reset to empty for every entry and fill
                ' fixed columns.
                newCor = result.Pdu.VbList(15).Value.ToString()
                newSupplies = String.Empty
                ch = String.Empty

                packt = _dh.Toner
                capacityDoc = result.Pdu.VbList(16).Value.ToString()
                corSuprimento = _dh.Color_Black
                ' The detail line carries eleven separator-joined fields in this order: the four
                ' identity fields, the level, newCor, two empty fields, supply type, capacity and
                ' colour.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_msg & ResourceStrings.GetString(82438990) & modelImp & ResourceStrings.GetString(82438990) & desg_toner_black & ResourceStrings.GetString(82438990) & newCor & ResourceStrings.GetString(82438990) & newSupplies & ResourceStrings.GetString(82438990) & ch & ResourceStrings.GetString(82438990) & packt & ResourceStrings.GetString(82438990) & capacityDoc & ResourceStrings.GetString(82438990) & corSuprimento)

                ' SaveSupplyLevel gets the same values as the detail line plus data_hora,
                ' disp_name, timeDispo and _dh.Spl_Serial_Doc, once for each supply.
                SaveSupplyLevel(_deviceName, _deviceSerial, data_hora, disp_name, timeDispo, modelImp, _dh.Toner, _dh.Color_Black, newCor, desg_toner_black, _dh.Spl_Serial_Doc, capacityDoc)

                newCor = result.Pdu.VbList(17).Value.ToString()
                newSupplies = String.Empty
                ch = String.Empty

                packt = _dh.Toner
                capacityDoc = result.Pdu.VbList(18).Value.ToString()
                corSuprimento = _dh.Color_Cyan

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_msg & ResourceStrings.GetString(82438990) & modelImp & ResourceStrings.GetString(82438990) & desg_toner_cyan & ResourceStrings.GetString(82438990) & newCor & ResourceStrings.GetString(82438990) & newSupplies & ResourceStrings.GetString(82438990) & ch & ResourceStrings.GetString(82438990) & packt & ResourceStrings.GetString(82438990) & capacityDoc & ResourceStrings.GetString(82438990) & corSuprimento)

                SaveSupplyLevel(_deviceName, _deviceSerial, data_hora, disp_name, timeDispo, modelImp, _dh.Toner, _dh.Color_Cyan, newCor, desg_toner_cyan, _dh.Spl_Serial_Doc, capacityDoc)

                newCor = result.Pdu.VbList(19).Value.ToString()
                newSupplies = String.Empty
                ch = String.Empty

                packt = _dh.Toner
                capacityDoc = result.Pdu.VbList(20).Value.ToString()
                corSuprimento = _dh.Color_Magenta
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_msg & ResourceStrings.GetString(82438990) & modelImp & ResourceStrings.GetString(82438990) & desg_toner_cyan & ResourceStrings.GetString(82438990) & newCor & ResourceStrings.GetString(82438990) & newSupplies & ResourceStrings.GetString(82438990) & ch & ResourceStrings.GetString(82438990) & packt & ResourceStrings.GetString(82438990) & capacityDoc & ResourceStrings.GetString(82438990) & corSuprimento)

                SaveSupplyLevel(_deviceName, _deviceSerial, data_hora, disp_name, timeDispo, modelImp, _dh.Toner, _dh.Color_Magenta, newCor, desg_toner_cyan, _dh.Spl_Serial_Doc, capacityDoc)

                newCor = result.Pdu.VbList(21).Value.ToString()
                newSupplies = String.Empty
                ch = String.Empty

                packt = _dh.Toner
                capacityDoc = result.Pdu.VbList(22).Value.ToString()
                corSuprimento = _dh.Color_Yellow
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_msg & ResourceStrings.GetString(82438990) & modelImp & ResourceStrings.GetString(82438990) & desg_toner_cyan & ResourceStrings.GetString(82438990) & newCor & ResourceStrings.GetString(82438990) & newSupplies & ResourceStrings.GetString(82438990) & ch & ResourceStrings.GetString(82438990) & packt & ResourceStrings.GetString(82438990) & capacityDoc & ResourceStrings.GetString(82438990) & corSuprimento)

                SaveSupplyLevel(_deviceName, _deviceSerial, data_hora, disp_name, timeDispo, modelImp, _dh.Toner, _dh.Color_Yellow, newCor, desg_toner_cyan, _dh.Spl_Serial_Doc, capacityDoc)

                ' The fifth entry is not in the batched reply; its text and capacity come from two
                ' extra queries. It uses _dh.Waste_Toner with _dh.Color_Na and passes packt and
                ' corSuprimento to SaveSupplyLevel.
                newCor = QueryValueText(ip, PublicIn, Pversao, ResourceStrings.GetString(82442279))
                newSupplies = String.Empty
                ch = String.Empty
                packt = _dh.Waste_Toner
                capacityDoc = QueryValueInt(ip, PublicIn, Pversao, ResourceStrings.GetString(82442715))
                corSuprimento = _dh.Color_Na
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & time_msg & ResourceStrings.GetString(82438990) & modelImp & ResourceStrings.GetString(82438990) & desg_toner_cyan & ResourceStrings.GetString(82438990) & newCor & ResourceStrings.GetString(82438990) & newSupplies & ResourceStrings.GetString(82438990) & ch & ResourceStrings.GetString(82438990) & packt & ResourceStrings.GetString(82438990) & capacityDoc & ResourceStrings.GetString(82438990) & corSuprimento)

                SaveSupplyLevel(_deviceName, _deviceSerial, data_hora, disp_name, timeDispo, modelImp, packt, corSuprimento, newCor, desg_toner_cyan, _dh.Spl_Serial_Doc, capacityDoc)

            Catch ex As Exception

                ' Each log entry has the same delimiter line before and after, with the
                ' timestamped message, ip and exception text between them. GravaLogError is called
                ' only after all entries are added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82352806))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            ' Alerts and events run outside the inner Try blocks, so only an SnmpException from
            ' them is caught, by the outer block. Eventos also receives desg_toner_black.
            Alertas = GetDeviceAlerts(ip, PublicIn, Pversao)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, PublicIn, Pversao, modelImp, _deviceName, _deviceSerial, desg_toner_black)

            Try

                ' WriteXMLData and SaveInventoryReport share this Try, so an exception in
                ' WriteXMLData skips SaveInventoryReport.
                WriteXMLData(ip, PublicIn, Pversao, timeDispo, disp_name, modelImp, time_msg)
                SaveInventoryReport(_deviceName, _deviceSerial, time_msg, timeDispo, disp_name, modelImp, modeloImpressora, nivelToner, unidade_medida, serial_doc, modeloDoc, ip, serialImp, tmdl, tdisp)

            Catch ex As Exception

                ' Unlike the other two blocks, this entry records the exception text but not the
                ' ip.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

        Catch ex As SnmpSharpNet.SnmpException

            ' Reached for SNMP failures in any part of the method not covered by an inner Catch,
            ' including the batched request. When the request fails, the line buffers remain empty
            ' because they were cleared first.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82352734))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

#End Region

End Class
