' Polls one printer over SNMP and turns the answers into semicolon-separated report and detail
' lines, supply-level records, alerts and an inventory report. A single Get request carries
' nineteen OIDs, and their answers are read back by position. Eight total/part counter pairs are
' then fetched one OID at a time through QueryValueInt, and a text listing fetched over HTTP from
' the same address supplies one more figure. Four colour supplies come from the bulk answer and
' the waste supply from a separate query; each is written both to _detailLines and through
' SaveSupplyLevel. Alerts and events are gathered next, and WriteXMLData and SaveInventoryReport
' run last. Each stage has its own Try, so a failure skips only the rest of that stage, while an
' SnmpException ends the whole poll in the outer handler.
Imports SnmpSharpNet

Partial Public Class GetData


    'variaveis de configuração do sistema

    'objeto debug

    Private Sub PollDevice25(ByVal as_Num_Serie As String, ByVal as_Community As String, ByVal as_Snmp_Ver As String, ByVal ab_Get_Main_Counter As Boolean)

        ' Only SnmpException is caught at this level. Any other exception raised outside the inner
        ' Try blocks leaves the method and is not logged here.
        Try
            Dim ds_Num_Serie_Prn As String
            Dim ds_Date_Time As String
            ' Declared as Object so that the .Pdu members read below are bound at run time,
            ' whichever packet type the request returns.
            Dim ob_Packet As Object
            Dim pdu_Request As Pdu

            Dim ds_Tmp_Alt_Supply As String
            Dim in_Ds_Tmp_Serial_Doc As Integer
            Dim ds_Tmp_Serial_Doc As String
            Dim ds_Tmp_Serial_Doc_Toner_Cartridge As String
            Dim ds_Tmp_Alt_Color As String
            Dim in_Counter_Main_01 As Integer

            Dim ds_Sysname As String
            Dim ds_Version_Check As String
            Dim ds_Tipo_Impr_Imagem As String
            Dim ds_Tmp_Date_Time As String
            Dim ds_Tipo_Impr_Printer As String
            Dim param As AgentParameters
            Dim in_Counter_MainCl_01 As Integer
            Dim ds_Cartridge_Type As String
            Dim ds_Tmp_Snmp_Lin() As String
            Dim in_Snmp_Obj_Vlr As Integer

            Dim in_Total_01 As Integer
            Dim in_Part_01 As Integer
            Dim in_Total_02 As Integer
            Dim in_Part_02 As Integer
            Dim in_Total_03 As Integer
            Dim in_Part_03 As Integer
            Dim in_Total_04 As Integer
            Dim in_Part_04 As Integer
            Dim in_Total_05 As Integer
            Dim in_Part_05 As Integer
            Dim in_Total_06 As Integer
            Dim in_Part_06 As Integer
            Dim in_Total_07 As Integer
            Dim in_Part_07 As Integer
            Dim in_Total_08 As Integer
            Dim in_Part_08 As Integer

            'guarda as configurações do equipamento
            Dim oct As New OctetString(as_Community)
            ' The community string becomes the agent credentials. The SNMP version is set on the
            ' same object in the switch below.
            param = New AgentParameters(oct)

            Dim ds_Job_Id As String = ResourceStrings.GetString(82443000)
            Dim ds_Prn_Sysname As String = ResourceStrings.GetString(82437233)

            ' Two timestamps in different formats, taken from separate DateTime.Now calls.
            ' ds_Date_Time goes into every report, detail and error line and to WriteXMLData and
            ' SaveInventoryReport. ds_Tmp_Date_Time is passed only to SaveSupplyLevel.
            ds_Date_Time = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            ds_Tmp_Date_Time = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both lists are class fields shared with the rest of the class. Clearing them first
            ' keeps lines from an earlier poll on this instance out of this poll's output.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Matching ignores letter case and surrounding spaces, so " v2 " selects Ver2. Only
            ' V1, V2 and V3 set a version.
            Select Case as_Snmp_Ver.ToUpper().Trim()
                Case "V1"
                    param.Version = SnmpVersion.Ver1
                    ob_Packet = New SnmpV1Packet()
                Case "V2"
                    param.Version = SnmpVersion.Ver2
                    ob_Packet = New SnmpV2Packet()
                Case "V3"
                    param.Version = SnmpVersion.Ver3
                    ob_Packet = New SnmpV3Packet()
            End Select

            ' as_Num_Serie is used as the device's network address here and in the HTTP request
            ' further down, not as a serial number.
            Dim ip_Address As New SnmpSharpNet.IpAddress(as_Num_Serie)

            ' SNMP port 161, a 2000 ms timeout and one retry.
            Dim udp_Target As New UdpTarget(CType(ip_Address, System.Net.IPAddress), 161, 2000, 1)

            ' The device answers the nineteen OIDs added next in the same order, and the code
            ' reads them back by position 0 to 18. Inserting, removing or reordering an entry
            ' shifts every later index used for the counters and supplies.
            pdu_Request = New Pdu(PduType.Get)

            'Adiciona o OID que sera consultado
            pdu_Request.VbList.Add(ResourceStrings.GetString(82386066))
            pdu_Request.VbList.Add(ResourceStrings.GetString(82439233))
            pdu_Request.VbList.Add(ResourceStrings.GetString(82439209))
            pdu_Request.VbList.Add(ResourceStrings.GetString(82436139))
            pdu_Request.VbList.Add(ResourceStrings.GetString(82331539))
            pdu_Request.VbList.Add(ResourceStrings.GetString(82331496))
            pdu_Request.VbList.Add(ResourceStrings.GetString(82397990))
            pdu_Request.VbList.Add(ResourceStrings.GetString(82398015))
            pdu_Request.VbList.Add(ResourceStrings.GetString(82439498))
            pdu_Request.VbList.Add(ResourceStrings.GetString(82331421))
            pdu_Request.VbList.Add(ResourceStrings.GetString(82335991))
            pdu_Request.VbList.Add(ResourceStrings.GetString(82442369))
            pdu_Request.VbList.Add(ResourceStrings.GetString(82442309))
            pdu_Request.VbList.Add(ResourceStrings.GetString(82442279))
            pdu_Request.VbList.Add(ResourceStrings.GetString(82442715))
            pdu_Request.VbList.Add(ResourceStrings.GetString(82437954))
            pdu_Request.VbList.Add(ResourceStrings.GetString(82437894))
            pdu_Request.VbList.Add(ResourceStrings.GetString(82442932))
            pdu_Request.VbList.Add(ResourceStrings.GetString(82442856))

            Try
                ' A timeout or protocol error here raises SnmpException, which the outer handler
                ' logs; nothing else in this poll then runs. Close in Finally releases the socket
                ' either way.
                ob_Packet = udp_Target.Request(pdu_Request, param)
            Finally
                udp_Target.Close()
            End Try

            'Pega os dados da requisição do impressora
            ds_Sysname = ob_Packet.Pdu.VbList(0).Value.ToString()
            ' A fixed resource value, not read from the device. It is only passed on to
            ' SaveSupplyLevel, WriteXMLData and SaveInventoryReport.
            ds_Version_Check = ResourceStrings.GetString(82433320)
            Dim ds_Host_Name As String = ob_Packet.Pdu.VbList(1).Value.ToString()
            Dim ds_MD_Printer As String = ob_Packet.Pdu.VbList(2).Value.ToString()
            ds_Tipo_Impr_Imagem = String.Empty
            ds_Tipo_Impr_Printer = ob_Packet.Pdu.VbList(3).Value.ToString()

            ' Maps the device's type answer (position 3) to one of five resource values. An answer
            ' that matches none of them leaves ds_Tipo_Impr_Imagem empty.
            Select Case ds_Tipo_Impr_Printer
                Case ResourceStrings.GetString(82437027)
                    ds_Tipo_Impr_Imagem = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    ds_Tipo_Impr_Imagem = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    ds_Tipo_Impr_Imagem = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    ds_Tipo_Impr_Imagem = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    ds_Tipo_Impr_Imagem = ResourceStrings.GetString(82436943)
            End Select

            ds_Num_Serie_Prn = ob_Packet.Pdu.VbList(4).Value.ToString()
            Dim ds_Counter_Toner_Type As String = ob_Packet.Pdu.VbList(5).Value.ToString()
            ' A resource substring is removed from the raw answer before HexToString converts it.
            ' Positions 6 and 7 are treated the same way.
            Dim ds_Firmware_Main As String = HexToString(ob_Packet.Pdu.VbList(6).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim ds_Firmware_Sub As String = HexToString(ob_Packet.Pdu.VbList(7).Value.ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' CInt needs numeric text. A non-numeric answer raises an exception that the outer
            ' SnmpException handler does not catch.
            in_Counter_Main_01 = CInt(ob_Packet.Pdu.VbList(8).Value.ToString())
            Dim in_Counter_MainBk_01 As Integer = CInt(ob_Packet.Pdu.VbList(9).Value.ToString())
            in_Counter_MainCl_01 = CInt(ob_Packet.Pdu.VbList(10).Value.ToString())

            ' Each report line is the device name, device serial, timestamp and printer serial
            ' joined by semicolons, followed by a resource label and the value.
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & ds_Date_Time & ";" & ds_Num_Serie_Prn & ResourceStrings.GetString(82436922) & in_Counter_Main_01)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & ds_Date_Time & ";" & ds_Num_Serie_Prn & ResourceStrings.GetString(82443894) & in_Counter_MainBk_01)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & ds_Date_Time & ";" & ds_Num_Serie_Prn & ResourceStrings.GetString(82443870) & in_Counter_MainCl_01)

            ' Each of the sixteen values is a separate request through QueryValueInt. Lines are
            ' added only after all sixteen succeed, so one failure drops all twenty-four lines,
            ' including pairs already read. The empty Catch lets the poll continue.
            Try
                in_Total_01 = QueryValueInt(as_Num_Serie, as_Community, as_Snmp_Ver, ResourceStrings.GetString(82336593))
                in_Part_01 = QueryValueInt(as_Num_Serie, as_Community, as_Snmp_Ver, ResourceStrings.GetString(82336552))
                ' Difference within each pair: for example, a total of 1500 and a part of 400 give
                ' 1100. The report lists each pair in the order total, difference, part.
                Dim in_Diff_01 As Integer = in_Total_01 - in_Part_01
                in_Total_02 = QueryValueInt(as_Num_Serie, as_Community, as_Snmp_Ver, ResourceStrings.GetString(82336515))
                in_Part_02 = QueryValueInt(as_Num_Serie, as_Community, as_Snmp_Ver, ResourceStrings.GetString(82336986))
                Dim in_Diff_02 As Integer = in_Total_02 - in_Part_02
                in_Total_03 = QueryValueInt(as_Num_Serie, as_Community, as_Snmp_Ver, ResourceStrings.GetString(82336949))
                in_Part_03 = QueryValueInt(as_Num_Serie, as_Community, as_Snmp_Ver, ResourceStrings.GetString(82336908))
                Dim in_Diff_03 As Integer = in_Total_03 - in_Part_03
                in_Total_04 = QueryValueInt(as_Num_Serie, as_Community, as_Snmp_Ver, ResourceStrings.GetString(82336871))
                in_Part_04 = QueryValueInt(as_Num_Serie, as_Community, as_Snmp_Ver, ResourceStrings.GetString(82336830))
                Dim in_Diff_04 As Integer = in_Total_04 - in_Part_04
                in_Total_05 = QueryValueInt(as_Num_Serie, as_Community, as_Snmp_Ver, ResourceStrings.GetString(82336777))
                in_Part_05 = QueryValueInt(as_Num_Serie, as_Community, as_Snmp_Ver, ResourceStrings.GetString(82337248))
                Dim in_Diff_05 As Integer = in_Total_05 - in_Part_05
                in_Total_06 = QueryValueInt(as_Num_Serie, as_Community, as_Snmp_Ver, ResourceStrings.GetString(82337211))
                in_Part_06 = QueryValueInt(as_Num_Serie, as_Community, as_Snmp_Ver, ResourceStrings.GetString(82337170))
                Dim in_Diff_06 As Integer = in_Total_06 - in_Part_06
                in_Total_07 = QueryValueInt(as_Num_Serie, as_Community, as_Snmp_Ver, ResourceStrings.GetString(82337133))
                in_Part_07 = QueryValueInt(as_Num_Serie, as_Community, as_Snmp_Ver, ResourceStrings.GetString(82337092))
                Dim in_Diff_07 As Integer = in_Total_07 - in_Part_07
                in_Total_08 = QueryValueInt(as_Num_Serie, as_Community, as_Snmp_Ver, ResourceStrings.GetString(82337055))
                in_Part_08 = QueryValueInt(as_Num_Serie, as_Community, as_Snmp_Ver, ResourceStrings.GetString(82337526))
                Dim in_Diff_08 As Integer = in_Total_08 - in_Part_08

                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & ds_Date_Time & ";" & ds_Num_Serie_Prn & ResourceStrings.GetString(82380239) & in_Total_01)
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & ds_Date_Time & ";" & ds_Num_Serie_Prn & ResourceStrings.GetString(82380222) & in_Diff_01)
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & ds_Date_Time & ";" & ds_Num_Serie_Prn & ResourceStrings.GetString(82380196) & in_Part_01)
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & ds_Date_Time & ";" & ds_Num_Serie_Prn & ResourceStrings.GetString(82379870) & in_Total_02)
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & ds_Date_Time & ";" & ds_Num_Serie_Prn & ResourceStrings.GetString(82380173) & in_Diff_02)
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & ds_Date_Time & ";" & ds_Num_Serie_Prn & ResourceStrings.GetString(82380147) & in_Part_02)
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & ds_Date_Time & ";" & ds_Num_Serie_Prn & ResourceStrings.GetString(82392937) & in_Total_03)
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & ds_Date_Time & ";" & ds_Num_Serie_Prn & ResourceStrings.GetString(82330673) & in_Diff_03)
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & ds_Date_Time & ";" & ds_Num_Serie_Prn & ResourceStrings.GetString(82330663) & in_Part_03)
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & ds_Date_Time & ";" & ds_Num_Serie_Prn & ResourceStrings.GetString(82337453) & in_Total_04)
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & ds_Date_Time & ";" & ds_Num_Serie_Prn & ResourceStrings.GetString(82337413) & in_Diff_04)
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & ds_Date_Time & ";" & ds_Num_Serie_Prn & ResourceStrings.GetString(82337436) & in_Part_04)
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & ds_Date_Time & ";" & ds_Num_Serie_Prn & ResourceStrings.GetString(82349351) & in_Total_05)
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & ds_Date_Time & ";" & ds_Num_Serie_Prn & ResourceStrings.GetString(82330775) & in_Diff_05)
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & ds_Date_Time & ";" & ds_Num_Serie_Prn & ResourceStrings.GetString(82330749) & in_Part_05)
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & ds_Date_Time & ";" & ds_Num_Serie_Prn & ResourceStrings.GetString(82395569) & in_Total_06)
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & ds_Date_Time & ";" & ds_Num_Serie_Prn & ResourceStrings.GetString(82330722) & in_Diff_06)
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & ds_Date_Time & ";" & ds_Num_Serie_Prn & ResourceStrings.GetString(82330696) & in_Part_06)
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & ds_Date_Time & ";" & ds_Num_Serie_Prn & ResourceStrings.GetString(82337387) & in_Total_07)
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & ds_Date_Time & ";" & ds_Num_Serie_Prn & ResourceStrings.GetString(82337343) & in_Diff_07)
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & ds_Date_Time & ";" & ds_Num_Serie_Prn & ResourceStrings.GetString(82337360) & in_Part_07)
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & ds_Date_Time & ";" & ds_Num_Serie_Prn & ResourceStrings.GetString(82401323) & in_Total_08)
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & ds_Date_Time & ";" & ds_Num_Serie_Prn & ResourceStrings.GetString(82337285) & in_Diff_08)
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & ds_Date_Time & ";" & ds_Num_Serie_Prn & ResourceStrings.GetString(82337307) & in_Part_08)
            Catch
            End Try

            ' Failures here are swallowed, including an HTTP error or a listing shorter than 45
            ' pieces. Only the page-size line is lost.
            Try

                'Faz a leitura do SNMPWALK
                ds_Tmp_Snmp_Lin = Web_Request("http://" & as_Num_Serie & ResourceStrings.GetString(82335791), "GET").ToString().Split(ControlChars.Cr)
                in_Snmp_Obj_Vlr = 0

                For Each ds_Tmp_Lin_Walk As String In ds_Tmp_Snmp_Lin
                    _logger.TraceLog("MAIN", "Linha Arquivo Walk(" & in_Snmp_Obj_Vlr & ")" & ds_Tmp_Lin_Walk)
                    in_Snmp_Obj_Vlr = in_Snmp_Obj_Vlr + 1
                Next

                Dim in_Page_Size As Integer
                ' Adds pieces 43 and 44 of the split listing: for example, "1000" and "250" give
                ' 1250. Both pieces must convert with CInt, or the line is skipped.
                in_Page_Size = CInt(ds_Tmp_Snmp_Lin(43)) + CInt(ds_Tmp_Snmp_Lin(44))

                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & ds_Date_Time & ";" & ds_Num_Serie_Prn & ";Page Size(1.3.6.1.2.1.2.2.1.5.1): " & in_Page_Size)
            Catch
            End Try


            '-------------------------------------------------------------------------------------------------------
            'Separa o STATUS para a impressora --------------------------------------------------------------------
            '-------------------------------------------------------------------------------------------------------
            Try

                ' ds_Tmp_Serial_Doc and ds_Cartridge_Type stay the same for all five supplies. The
                ' level text, numeric reading and colour are reassigned for each supply below.
                ds_Tmp_Alt_Supply = String.Empty
                ds_Tmp_Serial_Doc = CStr(_dh.Spl_Serial_Doc)
                ds_Tmp_Serial_Doc_Toner_Cartridge = String.Empty
                ds_Cartridge_Type = _dh.Ink_Cartridge
                in_Ds_Tmp_Serial_Doc = 0
                ds_Tmp_Alt_Color = String.Empty

                ' Semicolons are stripped from the level text so it cannot add fields to the
                ' semicolon-separated detail line. Black uses positions 11 and 12, then cyan
                ' 13/14, magenta 15/16 and yellow 17/18.
                ds_Tmp_Alt_Supply = ob_Packet.Pdu.VbList(11).Value.ToString().Replace(";", String.Empty)
                ' A non-numeric answer here jumps to the Catch below. Lines and records already
                ' written for earlier supplies stay, and the later supplies are skipped.
                in_Ds_Tmp_Serial_Doc = CInt(ob_Packet.Pdu.VbList(12).Value.ToString())
                ds_Tmp_Alt_Color = _dh.Color_Black
                ds_Tmp_Serial_Doc_Toner_Cartridge = String.Empty
                ' Detail fields after the printer serial are the main counter, the level text,
                ' ds_Tmp_Serial_Doc, the always-empty cartridge field, ds_Cartridge_Type, the
                ' numeric reading and the colour.
                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & ds_Date_Time & ";" & ds_Num_Serie_Prn & ";" & in_Counter_Main_01 & ";" & ds_Tmp_Alt_Supply & ";" & ds_Tmp_Serial_Doc & ";" & ds_Tmp_Serial_Doc_Toner_Cartridge & ";" & ds_Cartridge_Type & ";" & in_Ds_Tmp_Serial_Doc & ";" & ds_Tmp_Alt_Color)

                'Grava o status do suprimento BK
                SaveSupplyLevel(_deviceName, _deviceSerial, ds_Tmp_Date_Time, ds_Sysname, ds_Version_Check, ds_Num_Serie_Prn, _dh.Ink_Cartridge, _dh.Color_Black, ds_Tmp_Alt_Supply, in_Counter_Main_01, ds_Tmp_Serial_Doc, in_Ds_Tmp_Serial_Doc)

                ' The colour supplies pass in_Counter_MainCl_01 to SaveSupplyLevel,
                ' while black and waste pass in_Counter_Main_01. The detail line always carries
                ' the main counter.
                ds_Tmp_Alt_Supply = ob_Packet.Pdu.VbList(13).Value.ToString().Replace(";", String.Empty)
                in_Ds_Tmp_Serial_Doc = CInt(ob_Packet.Pdu.VbList(14).Value.ToString())
                ds_Tmp_Alt_Color = _dh.Color_Cyan
                ds_Tmp_Serial_Doc_Toner_Cartridge = String.Empty
                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & ds_Date_Time & ";" & ds_Num_Serie_Prn & ";" & in_Counter_Main_01 & ";" & ds_Tmp_Alt_Supply & ";" & ds_Tmp_Serial_Doc & ";" & ds_Tmp_Serial_Doc_Toner_Cartridge & ";" & ds_Cartridge_Type & ";" & in_Ds_Tmp_Serial_Doc & ";" & ds_Tmp_Alt_Color)

                'Grava o status do suprimento CY
                SaveSupplyLevel(_deviceName, _deviceSerial, ds_Tmp_Date_Time, ds_Sysname, ds_Version_Check, ds_Num_Serie_Prn, _dh.Ink_Cartridge, _dh.Color_Cyan, ds_Tmp_Alt_Supply, in_Counter_MainCl_01, ds_Tmp_Serial_Doc, in_Ds_Tmp_Serial_Doc)

                ds_Tmp_Alt_Supply = ob_Packet.Pdu.VbList(15).Value.ToString().Replace(";", String.Empty)
                in_Ds_Tmp_Serial_Doc = CInt(ob_Packet.Pdu.VbList(16).Value.ToString())
                ds_Tmp_Alt_Color = _dh.Color_Magenta
                ds_Tmp_Serial_Doc_Toner_Cartridge = String.Empty
                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & ds_Date_Time & ";" & ds_Num_Serie_Prn & ";" & in_Counter_Main_01 & ";" & ds_Tmp_Alt_Supply & ";" & ds_Tmp_Serial_Doc & ";" & ds_Tmp_Serial_Doc_Toner_Cartridge & ";" & ds_Cartridge_Type & ";" & in_Ds_Tmp_Serial_Doc & ";" & ds_Tmp_Alt_Color)

                'Grava o status do suprimento MG
                SaveSupplyLevel(_deviceName, _deviceSerial, ds_Tmp_Date_Time, ds_Sysname, ds_Version_Check, ds_Num_Serie_Prn, _dh.Ink_Cartridge, _dh.Color_Magenta, ds_Tmp_Alt_Supply, in_Counter_MainCl_01, ds_Tmp_Serial_Doc, in_Ds_Tmp_Serial_Doc)

                ds_Tmp_Alt_Supply = ob_Packet.Pdu.VbList(17).Value.ToString().Replace(";", String.Empty)
                in_Ds_Tmp_Serial_Doc = CInt(ob_Packet.Pdu.VbList(18).Value.ToString())
                ds_Tmp_Alt_Color = _dh.Color_Yellow
                ds_Tmp_Serial_Doc_Toner_Cartridge = String.Empty
                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & ds_Date_Time & ";" & ds_Num_Serie_Prn & ";" & in_Counter_Main_01 & ";" & ds_Tmp_Alt_Supply & ";" & ds_Tmp_Serial_Doc & ";" & ds_Tmp_Serial_Doc_Toner_Cartridge & ";" & ds_Cartridge_Type & ";" & in_Ds_Tmp_Serial_Doc & ";" & ds_Tmp_Alt_Color)

                'Grava o status do suprimento YL
                SaveSupplyLevel(_deviceName, _deviceSerial, ds_Tmp_Date_Time, ds_Sysname, ds_Version_Check, ds_Num_Serie_Prn, _dh.Ink_Cartridge, _dh.Color_Yellow, ds_Tmp_Alt_Supply, in_Counter_MainCl_01, ds_Tmp_Serial_Doc, in_Ds_Tmp_Serial_Doc)

                ' The waste supply is not in the bulk answer. Its level text is _dh.Waste_Ink, its
                ' number comes from a separate query of a fixed OID, and its colour is
                ' _dh.Color_Na.
                ds_Tmp_Alt_Supply = _dh.Waste_Ink
                in_Ds_Tmp_Serial_Doc = QueryValueInt(as_Num_Serie, as_Community, as_Snmp_Ver, "1.3.6.1.2.1.43.11.1.1.2.2")
                ds_Tmp_Alt_Color = _dh.Color_Na
                ds_Tmp_Serial_Doc_Toner_Cartridge = String.Empty
                ' Unlike the colour lines, the cartridge-type field here holds _dh.Waste_Ink
                ' instead of ds_Cartridge_Type.
                _detailLines.Add(_deviceName & ";" & _deviceSerial & ";" & ds_Date_Time & ";" & ds_Num_Serie_Prn & ";" & in_Counter_Main_01 & ";" & ds_Tmp_Alt_Supply & ";" & ds_Tmp_Serial_Doc & ";" & ds_Tmp_Serial_Doc_Toner_Cartridge & ";" & _dh.Waste_Ink & ";" & in_Ds_Tmp_Serial_Doc & ";" & ds_Tmp_Alt_Color)

                'Grava o status do suprimento da Waste_Tank
                SaveSupplyLevel(_deviceName, _deviceSerial, ds_Tmp_Date_Time, ds_Sysname, ds_Version_Check, ds_Num_Serie_Prn, _dh.Waste_Ink, _dh.Color_Na, ds_Tmp_Alt_Supply, in_Counter_Main_01, ds_Tmp_Serial_Doc, in_Ds_Tmp_Serial_Doc)


            Catch ex As Exception

                ' The same resource string opens and closes the block of entries. Each entry in
                ' between carries a timestamp in the ds_Date_Time format, followed by a fixed
                ' text, the address or the exception message. GravaLogError is then called for the
                ' collected entries.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & "Imprimindo Array para validacao.")
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & as_Num_Serie)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            ' This step and the next run even when the supply block failed. An exception other
            ' than SnmpException thrown here escapes the method, and WriteXMLData and
            ' SaveInventoryReport are then skipped.
            Alertas = GetDeviceAlerts(as_Num_Serie, as_Community, as_Snmp_Ver)

            ' This second alert source also receives the printer serial, the device name and
            ' serial, and the main counter read from position 8.
            Eventos = _deviceEvents.GetDeviceAlerts(as_Num_Serie, as_Community, as_Snmp_Ver, ds_Num_Serie_Prn, _deviceName, _deviceSerial, in_Counter_Main_01)

            ' WriteXMLData receives the connection parameters again along with values already
            ' read. SaveInventoryReport gets the inventory values from positions 0 to 7 plus the
            ' two resource values read at the start.
            Try

                ' If WriteXMLData throws, SaveInventoryReport is not called for this poll.
                WriteXMLData(as_Num_Serie, as_Community, as_Snmp_Ver, ds_Version_Check, ds_Sysname, ds_Num_Serie_Prn, ds_Date_Time)

                'Grava o status geral do Equipamento
                SaveInventoryReport(_deviceName, _deviceSerial, ds_Date_Time, ds_Version_Check, ds_Sysname, ds_Num_Serie_Prn, ds_Counter_Toner_Type, ds_MD_Printer, ds_Tipo_Impr_Imagem, ds_Firmware_Main, ds_Firmware_Sub, as_Num_Serie, ds_Host_Name, ds_Job_Id, ds_Prn_Sysname)
            Catch ex As Exception
                ' Logged in the same bracketed, timestamped format as a supply failure, with its
                ' own message text.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & "Erro no arquivo Detalhe das impressoras")
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & as_Num_Serie)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

        Catch exc As SnmpException

            ' Reached whenever an SnmpException escapes the inner blocks, such as from the bulk
            ' request. If it comes from that request, both lists were cleared but nothing was
            ' added to them.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & "Erro no processo da IMPRESSORA.")
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & as_Num_Serie)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exc.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

End Class
