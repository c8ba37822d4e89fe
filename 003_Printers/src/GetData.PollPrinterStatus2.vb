' Polls one printer with a single SNMP GET of nineteen values and turns the reply into report
' lines, supply-level records, alerts, events, an XML write and an inventory record. Each value is
' read by its position in the reply, so the reply must keep the order of the request. State is
' shared through class members: _reportLines and _detailLines are rebuilt on each call, _errorLog
' collects five-line error blocks before GravaLogError is called, and _deviceName, _deviceSerial
' and _dh supply the device identity and labels. The page totals, the supplies and the XML and
' inventory step each sit in their own Try, so a failure in one of them does not stop the next.
Imports System.Xml.XPath
Imports System.Data.OleDb
Imports System.Management
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Text

Imports Printers.DataAccess
Imports Printers.BaseClass


Imports SnmpSharpNet

Partial Public Class GetData

    '    '* Esta rodatina é responsável por realizar consultas SNMP nas impressoras sititas em determinado endereço IP
    '    '* e armazena estas informações em uma base de dados
#Region "Variaveis"

#End Region
    ''' <summary>
    ''' Only SnmpException is caught at this level. Any other exception raised outside the inner Try
    ''' blocks, such as a failed CInt on the page counters or an error from the alert calls, reaches
    ''' the caller.
    ''' </summary>
    Private Sub PollPrinterStatus2(ByVal IP As String, ByVal Comunidade As String, ByVal Versao As String, ByVal ForceUpdate As Boolean)
        Try

            Dim query As Object

            ' res is typed Object, so res.Pdu.VbList is resolved by late binding at run time and
            ' not checked at compile time.
            Dim res As Object
            Dim mac As String
            Dim communityString As OctetString = New OctetString(Comunidade)
            Dim param As AgentParameters = New AgentParameters(communityString)
            Dim InfoExtra1 As String = ResourceStrings.GetString(82443000)
            Dim InfoExtra2 As String = ResourceStrings.GetString(82437233)
            ' Both timestamps are taken once, so every line from this poll carries the same time.
            ' DataMensagem goes into the report lines, the XML and the inventory record, and
            ' Data_Corrigida goes to SaveSupplyLevel. Error log lines take a fresh DateTime.Now
            ' each.
            Dim DataMensagem As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim Data_Corrigida As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim StatusStr As String

            Dim DeviceVersion As String
            Dim Col As String


            ' These lists are class members, so they are cleared here to keep lines from an
            ' earlier device out of this poll.
            _reportLines.Clear()
            _detailLines.Clear()
            ' Versao is trimmed and upper-cased before it is compared with the three resource
            ' strings, so letter case and surrounding spaces in the setting do not matter. If none
            ' of them matches, no version is assigned here.
            Select Case Versao.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    param.Version = SnmpVersion.Ver1
                    query = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    param.Version = SnmpVersion.Ver2
                    query = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    param.Version = SnmpVersion.Ver3
                    query = New SnmpV3Packet()
            End Select

            Dim agent As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(IP)
            ' The target uses UDP port 161, a 2000 ms timeout and one retry.
            Dim Target As UdpTarget = New UdpTarget(CType(agent, System.Net.IPAddress), 161, 2000, 1)

            ' The order of these nineteen Add calls fixes the indexes read from the reply below.
            ' Indexes 0 to 10 are device fields, and 11 to 18 are four pairs of remaining level
            ' and maximum capacity. Inserting or moving an OID shifts every later index.
            Dim pdu As Pdu = New Pdu(PduType.Get)
            pdu.VbList.Add(ResourceStrings.GetString(82386066))
            pdu.VbList.Add(ResourceStrings.GetString(82439233))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82331539))
            pdu.VbList.Add(ResourceStrings.GetString(82336500))
            pdu.VbList.Add(ResourceStrings.GetString(82397990))
            pdu.VbList.Add(ResourceStrings.GetString(82398015))
            pdu.VbList.Add(ResourceStrings.GetString(82439498))
            pdu.VbList.Add(ResourceStrings.GetString(82331421))
            pdu.VbList.Add(ResourceStrings.GetString(82335991))
            pdu.VbList.Add(ResourceStrings.GetString(82442369))
            pdu.VbList.Add(ResourceStrings.GetString(82442309))
            pdu.VbList.Add(ResourceStrings.GetString(82442279))
            pdu.VbList.Add(ResourceStrings.GetString(82442715))
            pdu.VbList.Add(ResourceStrings.GetString(82437954))
            pdu.VbList.Add(ResourceStrings.GetString(82437894))
            pdu.VbList.Add(ResourceStrings.GetString(82442932))
            pdu.VbList.Add(ResourceStrings.GetString(82442856))

            Try
                ' The Finally closes the target whether or not Request throws. An SnmpException
                ' from the request goes to the outer Catch before anything is added to the lists.
                res = Target.Request(pdu, param)
            Finally
                Target.Close()
            End Try

            Col = res.Pdu.VbList(0).Value.ToString
            ' DeviceVersion comes from a fixed resource string, not from the reply.
            DeviceVersion = ResourceStrings.GetString(82433320)

            Dim Descricao As String = res.Pdu.VbList(1).Value.ToString
            StatusStr = res.Pdu.VbList(2).Value.ToString

            Dim sTipoEquip As String = String.Empty
            Dim TipoEquipCod As String = res.Pdu.VbList(3).Value.ToString
            ' Only five codes are mapped. Any other code leaves sTipoEquip empty, and it is still
            ' passed to SaveSupplyLevel and SaveInventoryReport.
            Select Case TipoEquipCod
                Case ResourceStrings.GetString(82437027)
                    sTipoEquip = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    sTipoEquip = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    sTipoEquip = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    sTipoEquip = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    sTipoEquip = ResourceStrings.GetString(82436943)
            End Select

            mac = res.Pdu.VbList(4).Value.ToString

            Dim gsTipoEquip As String = res.Pdu.VbList(5).Value.ToString
            ' A resource token is stripped from the returned text before HexToString converts what
            ' is left. The same steps apply to index 7.
            Dim Texto1 As String = HexToString(res.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Texto2 As String = HexToString(res.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim LifePages As Integer
            Dim LifeColorPages As Integer
            Dim LifeMonoPages As Integer

            ' CInt throws if a counter is not numeric. That is not an SnmpException, so it leaves
            ' the method before any report line is added.
            LifePages = CInt(res.Pdu.VbList(8).Value.ToString)
            LifeColorPages = CInt(res.Pdu.VbList(9).Value.ToString)
            LifeMonoPages = CInt(res.Pdu.VbList(10).Value.ToString)
            ' The three lines share one prefix: name, serial, timestamp and MAC joined by the same
            ' separator. Only the label string and the counter differ.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataMensagem & ResourceStrings.GetString(82438990) & mac & ResourceStrings.GetString(82436922) & CStr(LifePages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataMensagem & ResourceStrings.GetString(82438990) & mac & ResourceStrings.GetString(82443894) & CStr(LifeColorPages))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataMensagem & ResourceStrings.GetString(82438990) & mac & ResourceStrings.GetString(82443870) & CStr(LifeMonoPages))

            Try
                ' The eight counters are summed, each fetched by its own QueryValueText request.
                ' If any request fails or returns a non-numeric value, the empty Catch skips both
                ' lines below and logs nothing, while the three lines already added stay in place.
                Dim TotalImp As Integer = CInt(QueryValueText(IP, Comunidade, Versao, ResourceStrings.GetString(82336409)))
                TotalImp += CInt(QueryValueText(IP, Comunidade, Versao, ResourceStrings.GetString(82336368)))
                TotalImp += CInt(QueryValueText(IP, Comunidade, Versao, ResourceStrings.GetString(82336331)))
                TotalImp += CInt(QueryValueText(IP, Comunidade, Versao, ResourceStrings.GetString(82336290)))

                TotalImp += CInt(QueryValueText(IP, Comunidade, Versao, ResourceStrings.GetString(82336765)))
                TotalImp += CInt(QueryValueText(IP, Comunidade, Versao, ResourceStrings.GetString(82336724)))
                TotalImp += CInt(QueryValueText(IP, Comunidade, Versao, ResourceStrings.GetString(82336687)))
                TotalImp += CInt(QueryValueText(IP, Comunidade, Versao, ResourceStrings.GetString(82336646)))

                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataMensagem & ResourceStrings.GetString(82438990) & mac & ResourceStrings.GetString(82390617) & CStr(TotalImp))
                ' The difference is the lifetime count minus the summed counters. For example,
                ' LifePages 10000 and TotalImp 7500 give 2500.
                Dim TotalIMP2 As Integer = LifePages - TotalImp
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataMensagem & ResourceStrings.GetString(82438990) & mac & ResourceStrings.GetString(82390642) & CStr(TotalIMP2))
            Catch ex As Exception

            End Try

            Try
                Dim Valor As String = String.Empty
                Dim Toner As String = _dh.Spl_Serial_Doc
                Dim C1_REMAINING_PERCENT As String = String.Empty
                Dim TonerStr As String = _dh.Ink_Cartridge
                Dim C1_MAXIMUM_CAPACITY As Integer = 0
                Dim COLOR As String = String.Empty

                ' The separator string is removed from Valor because the detail line is joined
                ' with that same string. Without this, a value containing it would add an extra
                ' field.
                Valor = res.Pdu.VbList(11).Value.ToString.Replace(ResourceStrings.GetString(82438990), String.Empty) 'C1 Remaing Black
                C1_MAXIMUM_CAPACITY = CInt(res.Pdu.VbList(12).Value.ToString)
                COLOR = _dh.Color_Black
                C1_REMAINING_PERCENT = String.Empty
                ' Each detail line holds, in order: name, serial, timestamp, MAC, lifetime pages,
                ' remaining level, Toner, an always-empty percent, the cartridge label, the
                ' maximum capacity and the color label.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataMensagem & ResourceStrings.GetString(82438990) & mac & ResourceStrings.GetString(82438990) & CStr(LifePages) & ResourceStrings.GetString(82438990) & Valor & ResourceStrings.GetString(82438990) & Toner & ResourceStrings.GetString(82438990) & C1_REMAINING_PERCENT & ResourceStrings.GetString(82438990) & TonerStr & ResourceStrings.GetString(82438990) & CStr(C1_MAXIMUM_CAPACITY) & ResourceStrings.GetString(82438990) & COLOR)
                ' Each supply is saved right after its detail line is added. If a later supply
                ' throws, the rows already saved stay saved, the remaining supplies are skipped,
                ' and the Catch logs the failure.
                Call SaveSupplyLevel(_deviceName, _deviceSerial, Data_Corrigida, Col, DeviceVersion, mac, _dh.Ink_Cartridge, _dh.Color_Black, Valor, LifePages, Toner, C1_MAXIMUM_CAPACITY)

                Valor = res.Pdu.VbList(13).Value.ToString.Replace(ResourceStrings.GetString(82438990), String.Empty) 'C2 Remaing Cyan
                C1_MAXIMUM_CAPACITY = CInt(res.Pdu.VbList(14).Value.ToString)
                COLOR = _dh.Color_Cyan
                C1_REMAINING_PERCENT = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataMensagem & ResourceStrings.GetString(82438990) & mac & ResourceStrings.GetString(82438990) & CStr(LifePages) & ResourceStrings.GetString(82438990) & Valor & ResourceStrings.GetString(82438990) & Toner & ResourceStrings.GetString(82438990) & C1_REMAINING_PERCENT & ResourceStrings.GetString(82438990) & TonerStr & ResourceStrings.GetString(82438990) & CStr(C1_MAXIMUM_CAPACITY) & ResourceStrings.GetString(82438990) & COLOR)
                Call SaveSupplyLevel(_deviceName, _deviceSerial, Data_Corrigida, Col, DeviceVersion, mac, _dh.Ink_Cartridge, _dh.Color_Cyan, Valor, LifeMonoPages, Toner, C1_MAXIMUM_CAPACITY)

                Valor = res.Pdu.VbList(15).Value.ToString.Replace(ResourceStrings.GetString(82438990), String.Empty) 'C3 Remaing Magenta
                C1_MAXIMUM_CAPACITY = CInt(res.Pdu.VbList(16).Value.ToString)
                COLOR = _dh.Color_Magenta
                C1_REMAINING_PERCENT = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataMensagem & ResourceStrings.GetString(82438990) & mac & ResourceStrings.GetString(82438990) & CStr(LifePages) & ResourceStrings.GetString(82438990) & Valor & ResourceStrings.GetString(82438990) & Toner & ResourceStrings.GetString(82438990) & C1_REMAINING_PERCENT & ResourceStrings.GetString(82438990) & TonerStr & ResourceStrings.GetString(82438990) & CStr(C1_MAXIMUM_CAPACITY) & ResourceStrings.GetString(82438990) & COLOR)
                Call SaveSupplyLevel(_deviceName, _deviceSerial, Data_Corrigida, Col, DeviceVersion, mac, _dh.Ink_Cartridge, _dh.Color_Magenta, Valor, LifeMonoPages, Toner, C1_MAXIMUM_CAPACITY)

                Valor = res.Pdu.VbList(17).Value.ToString.Replace(ResourceStrings.GetString(82438990), String.Empty) 'C4 Remaing Yellow
                C1_MAXIMUM_CAPACITY = CInt(res.Pdu.VbList(18).Value.ToString)
                COLOR = _dh.Color_Yellow
                C1_REMAINING_PERCENT = String.Empty
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataMensagem & ResourceStrings.GetString(82438990) & mac & ResourceStrings.GetString(82438990) & CStr(LifePages) & ResourceStrings.GetString(82438990) & Valor & ResourceStrings.GetString(82438990) & Toner & ResourceStrings.GetString(82438990) & C1_REMAINING_PERCENT & ResourceStrings.GetString(82438990) & TonerStr & ResourceStrings.GetString(82438990) & CStr(C1_MAXIMUM_CAPACITY) & ResourceStrings.GetString(82438990) & COLOR)
                Call SaveSupplyLevel(_deviceName, _deviceSerial, Data_Corrigida, Col, DeviceVersion, mac, _dh.Ink_Cartridge, _dh.Color_Yellow, Valor, LifeMonoPages, Toner, C1_MAXIMUM_CAPACITY)

            Catch ex As Exception
                ' An error block is a separator line, a timestamped message, the IP, the exception
                ' text and a closing separator, followed by a call to GravaLogError. The other two
                ' Catch blocks in this method use the same layout.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

            ' Both alert calls sit outside any inner Try. An exception from either one skips the
            ' XML and inventory step and, unless it is an SnmpException, leaves the method.
            Alertas = GetDeviceAlerts(IP, Comunidade, Versao)

            '' ############################################################################
            '' # Getting SNMP Events from printer
            Eventos = _deviceEvents.GetDeviceAlerts(IP, Comunidade, Versao, mac, _deviceName, _deviceSerial, LifePages)
            '' ############################################################################

            Try
                ' The XML write and the inventory save share one Try. If WriteXMLData throws,
                ' SaveInventoryReport is not called.
                Call WriteXMLData(IP, Comunidade, Versao, DeviceVersion, Col, mac, DataMensagem)

                Call SaveInventoryReport(_deviceName, _deviceSerial, DataMensagem, DeviceVersion, Col, mac, gsTipoEquip, StatusStr, sTipoEquip, Texto1, Texto2, IP, Descricao, InfoExtra1, InfoExtra2)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try


        Catch snmpEx As SnmpException
            ' This block is reached when the initial request or any other SNMP call outside the
            ' inner Try blocks raises SnmpException. Nothing after the failing step runs. When the
            ' request itself failed, both line lists are still empty because they were cleared at
            ' the start.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()
        End Try


    End Sub
End Class
