' Polls one printer over SNMP with a single Get request, turns the reply into report and detail
' lines, and passes the values to storage routines. PollDevice90 builds agent parameters and a UDP
' target from its arguments and sends seventeen requested entries. It then reads each result back
' by index through late-bound property lookups. Counter lines go to _reportLines and a toner line
' to _detailLines, both cleared first. Values then flow to SaveSupplyLevel, WriteXMLData and
' SaveInventoryReport. Each write block has its own handler that queues text on _errorLog and
' calls GravaLogError, so a failure there does not stop the blocks after it.
Imports TorneRo.Resources.Library
Imports SnmpSharpNet
Imports System.Text.UTF8Encoding
Imports System.Management

Partial Public Class GetData
#Region "Classe para leitura de dados pela rede"

#Region "CollectData"

    'New System Variables

    'Collect data with new Library
    Private Sub PollDevice90(ByVal IP As String, ByVal PortaIP As String, ByVal VersionSNMP As String, ByVal Gravar As Boolean)

        ' This outer handler catches only SnmpException; any other exception raised outside the
        ' inner blocks, such as a failed conversion of a counter, leaves the method.
        Try '1

            Dim TipoAcesso As Object
            Dim Req As Pdu

            Dim Resposta As Object

            Dim Nro_Serie As String
            Dim Modelo As String
            Dim Paginas_Impressas As Integer

            Dim Data_Hora As String
            Dim Data_Hora_Hex As String

            Dim Printer_Empresa As String

            'COLETA
            Dim Hardware_Address As OctetString
            Dim Agent_Parameter As AgentParameters
            Dim SNMPv As String
            Dim SysDateTime As String
            Dim Group_Name As String
            Dim Printer_Name As String
            Dim Agent As IpAddress
            Dim Target As UdpTarget

            ' PortaIP is passed as the community string of AgentParameters, not as a port; the
            ' port is fixed at 161 below.
            Hardware_Address = New OctetString(PortaIP)
            Agent_Parameter = New AgentParameters(Hardware_Address)

            ' Both fixed values come from resources and reach SaveInventoryReport unchanged.
            Dim Info_Fixa_1 As String = ResourceStrings.GetString(82439336)
            Dim Info_Fixa_2 As String = ResourceStrings.GetString(82437233)

            ' These are two separate reads of the clock, so they can fall on different seconds.
            ' The digit-only form goes only to SaveSupplyLevel.
            Data_Hora = Format(Date.Now, "dd/MM/yyyy HH:mm:ss")
            ' The format yields fourteen digits with no separators, year first.
            Data_Hora_Hex = Format(Date.Now, "yyyyMMddHHmmss")

            ' Clearing both lists first keeps lines built below from mixing with lines from an
            ' earlier call.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The value is trimmed and upper-cased, so " v2" selects Ver2; any other value leaves
            ' the version as AgentParameters set it.
            Select Case VersionSNMP.ToUpper.Trim
                Case "V1"

                    Agent_Parameter.Version = SnmpVersion.Ver1
                    TipoAcesso = New SnmpV1Packet
                Case "V2"

                    Agent_Parameter.Version = SnmpVersion.Ver2
                    TipoAcesso = New SnmpV2Packet
                Case "V3"
                    Agent_Parameter.Version = SnmpVersion.Ver3
                    TipoAcesso = New SnmpV3Packet


            End Select

            Agent = New IpAddress(IP)
            ' The target uses port 161, a 2000 ms timeout and one retry.
            Target = New UdpTarget(Agent, 161, 2000, 1)

            Req = New Pdu(PduType.Get)

            ' The order of these entries matters: results are read back by index 0 to 16 below,
            ' the same count as entries added here.
            Req.VbList.Add(ResourceStrings.GetString(82412720))
            Req.VbList.Add(ResourceStrings.GetString(82347510))
            Req.VbList.Add(ResourceStrings.GetString(82439209))
            Req.VbList.Add(ResourceStrings.GetString(82436139))
            Req.VbList.Add(ResourceStrings.GetString(82346057))
            Req.VbList.Add(ResourceStrings.GetString(82346028))
            Req.VbList.Add(ResourceStrings.GetString(82397990))
            Req.VbList.Add(ResourceStrings.GetString(82398015))
            Req.VbList.Add(ResourceStrings.GetString(82439184))
            Req.VbList.Add(ResourceStrings.GetString(82352558))
            Req.VbList.Add(ResourceStrings.GetString(82353327))
            Req.VbList.Add(ResourceStrings.GetString(82347246))
            Req.VbList.Add(ResourceStrings.GetString(82346611))
            Req.VbList.Add(ResourceStrings.GetString(82347300))
            Req.VbList.Add(ResourceStrings.GetString(82347338))
            Req.VbList.Add(ResourceStrings.GetString(82439468))
            Req.VbList.Add(ResourceStrings.GetString(82439906))

            '*****************************************************************
            'Requesting for SNMP device
            Try
                ' Finally closes the target whether or not Request throws; on a throw, nothing
                ' below runs and the outer handler logs an SnmpException.
                Resposta = Target.Request(Req, Agent_Parameter)
            Finally
                Target.Close()
            End Try

            'SNMP Version
            SNMPv = CallByName(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' SysDateTime is a fixed resource string, not a value read from the device.
            SysDateTime = ResourceStrings.GetString(82433409)
            Dim Info_Sistema As String = CallByName(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Group_Name = CallByName(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' If Printer_Name matches none of the cases below, Printer_Empresa stays empty.
            Printer_Empresa = String.Empty
            Printer_Name = CallByName(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Select Case Printer_Name
                Case ResourceStrings.GetString(82437027)
                    Printer_Empresa = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Printer_Empresa = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Printer_Empresa = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Printer_Empresa = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Printer_Empresa = ResourceStrings.GetString(82436943)
            End Select

            'MODELO IMPRESSORA 
            Modelo = CallByName(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            'S/N IMPRESSORA 
            Nro_Serie = CallByName(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Every "00:" is removed before HexToString runs, so "00:00:31:32" becomes "31:32"; a
            ' final "00" with no colon is kept.
            Dim Paginas_Impressas_Total As String = HexToString(CallByName(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace("00:", String.Empty))
            Dim Paginas_Impresas_PB As String = HexToString(CallByName(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace("00:", String.Empty))
            ' This conversion sits outside any inner handler, so a non-numeric result ends the
            ' method before any line is written.
            Paginas_Impressas = CInt(CallByName(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' Each report line joins device name, serial, timestamp and model with the same
            ' resource string, then a label and the value.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Hora & ResourceStrings.GetString(82438990) & Modelo & ResourceStrings.GetString(82436922) & Paginas_Impressas)

            ' Lines are added one at a time, so if index 11 fails, the lines for indexes 9 and 10
            ' stay in _reportLines and the rest are skipped.
            Try

                Dim Paginas_Contador1 As Integer = CInt(CallByName(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Hora & ResourceStrings.GetString(82438990) & Modelo & ResourceStrings.GetString(82437526) & Paginas_Contador1)

                Dim Paginas_Contador2 As Integer = CInt(CallByName(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Hora & ResourceStrings.GetString(82438990) & Modelo & ResourceStrings.GetString(82437538) & Paginas_Contador2)

                Dim Paginas_Contador3 As Integer = CInt(CallByName(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Hora & ResourceStrings.GetString(82438990) & Modelo & ResourceStrings.GetString(82380239) & Paginas_Contador3)

                Dim Paginas_Contador4 As Integer = CInt(CallByName(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Hora & ResourceStrings.GetString(82438990) & Modelo & ResourceStrings.GetString(82390642) & Paginas_Contador4)

                ' The value is the sum of indexes 13 and 14, for example 100 and 50 give 150.
                Dim TotalPaginasClone As Integer = CInt(CallByName(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString) + CInt(CallByName(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Hora & ResourceStrings.GetString(82438990) & Modelo & ResourceStrings.GetString(82437485) & TotalPaginasClone)

            Catch ex As Exception
                ' Entries are queued on _errorLog before GravaLogError is called, with blank
                ' entries around the block.
                _errorLog.Add("")
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & "  == Falha no Write Data MPS 01")
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " " & IP)
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " " & ex.Message)
                _errorLog.Add("")

                GravaLogError()

            End Try

            Try
                ' Index 15 is read inside this block, so a failure here also skips the detail line
                ' and SaveSupplyLevel.
                Dim Printer_Alias As String = CallByName(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString
                ' The empty trade mark and toner type still take their places in the detail line
                ' and in the call below.
                Dim Printer_Trade_Mark As String = String.Empty

                Dim Toner_Tipo As String = String.Empty
                ' Toner and its color come from _dh rather than from the device; the color is
                ' always the black value.
                Dim Toner As String = _dh.Toner
                ' If this conversion fails, neither the detail line nor SaveSupplyLevel is written.
                Dim Toner_Percent As Integer = CInt(CallByName(CallByName(CallByName(Resposta, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                ''Cor do Toner
                Dim Toner_Color As String = _dh.Color_Black

                ' The detail line uses the same separator and leading fields as the report lines,
                ' followed by the page count, alias and toner fields.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & Data_Hora & ResourceStrings.GetString(82438990) & Modelo & ResourceStrings.GetString(82438990) _
                & Paginas_Impressas & ResourceStrings.GetString(82438990) & Printer_Alias & ResourceStrings.GetString(82438990) & Printer_Trade_Mark & ResourceStrings.GetString(82438990) & Toner_Tipo _
                & ResourceStrings.GetString(82438990) & Toner & ResourceStrings.GetString(82438990) & Toner_Percent & ResourceStrings.GetString(82438990) & Toner_Color)

                ' Both the detail line and SaveSupplyLevel use the same field values. A failure in
                ' either one is logged under one message.
                SaveSupplyLevel(_deviceName, _deviceSerial, Data_Hora_Hex, SNMPv, SysDateTime, Modelo, Toner, Toner_Color, Printer_Alias, _
                 Paginas_Impressas, Printer_Trade_Mark, Toner_Percent)
            Catch ex As Exception
                _errorLog.Add("")
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & "  == Falha no Write To DB_GRAT_Collected.MDB == ")
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " " & IP)
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " " & ex.Message)
                _errorLog.Add("")

                GravaLogError()
            End Try

            'Alerts received from the device
            Alertas = GetDeviceAlerts(IP, PortaIP, VersionSNMP)


            'Events
            Eventos = _deviceEvents.GetDeviceAlerts(IP, PortaIP, VersionSNMP, Modelo, _deviceName, _deviceSerial, Paginas_Impressas)


            ' Both writers share one handler. If WriteXMLData throws, SaveInventoryReport is
            ' skipped. This log entry has no IP line.
            Try

                ' WriteXMLData gets the display timestamp, while SaveSupplyLevel above got the
                ' digit-only one.
                WriteXMLData(IP, PortaIP, VersionSNMP, SysDateTime, SNMPv, Modelo, Data_Hora)

                ' Paginas_Impressas_Total and Paginas_Impresas_PB are passed as the strings
                ' produced by HexToString, not as numbers.
                SaveInventoryReport(_deviceName, _deviceSerial, Data_Hora, SysDateTime, SNMPv, Modelo, Nro_Serie, _
                Group_Name, Printer_Empresa, Paginas_Impressas_Total, Paginas_Impresas_PB, IP, Info_Sistema, _
                Info_Fixa_1, Info_Fixa_2)


            Catch ex As Exception
                _errorLog.Add("")
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " - Falha no Write Data Millennium_2.MDB ")
                _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " " & ex.Message)
                _errorLog.Add("")

                GravaLogError()
            End Try


        Catch ex As SnmpSharpNet.SnmpException
            ' This entry records the IP and the SNMP error message, so a host that fails to answer
            ' adds no report or detail lines.
            _errorLog.Add("")
            _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & "  == Falha SNMP no Host")
            _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " " & IP)
            _errorLog.Add(Format(Date.Now, "dd/MM/yyyy HH:mm:ss") & " " & ex.Message)
            _errorLog.Add("")

            GravaLogError()

        End Try


    End Sub

#End Region

#End Region

End Class
