' Polls one printer over SNMP with a single Get request and turns the answer into report text and
' saved records. PollDevice22 builds a fixed list of nineteen OIDs and reads each reply back by
' its position. It writes summary lines to _reportLines and one detail line plus one
' SaveSupplyLevel call per toner colour to _detailLines. It then gathers alerts and events and
' writes the XML and inventory report. Three handlers send failures through _errorLog and
' GravaLogError: one for the request and parsing, one for the toner block, and one for saving.
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Variaveis Globais da Class"

#End Region
#Region "Pesquisar por SNMP V1, V2c ou V3"

    ''' <summary>
    ''' Both line lists are class-level state, so their contents after this call belong to this
    ''' device alone. Callers have to use or copy them before the next poll clears them.
    ''' </summary>
    Private Sub PollDevice22(ByVal ip As String, ByVal community As String, ByVal version As String, isRunning As Boolean)
        Try


            Dim i As Object, obj As Pdu, code_vendor, iNum_pag, iSeq, iStatus, Ink_Desc, ActualTime, Date_Time, ProtectDate As String
            Dim TonnerLevel_1, PageCount_1, PageCount_2 As Integer, Data_Manufacture As String
            Dim RGBCode, LevelPct As String, TonnerLevel As Integer
            Dim sySName, i_sn, i_mdl As String
            ' The community string goes into AgentParameters as an OctetString, and the Select
            ' below sets the protocol version on that same object before the request.
            Dim OctetString As New OctetString(community)
            Dim param As New AgentParameters(OctetString)
            Dim targetVersion As String
            Dim Data_entrada As String

            ' This stays empty for every poll and is only passed on to SaveInventoryReport.
            Data_entrada = ""
            ' This is passed unchanged to SaveInventoryReport.
            targetVersion = ".1.3.6.1.2.1."
            ' ActualTime follows the current culture's general format and is used in the text
            ' lines. Date_Time is always 14 digits, day first, and goes to SaveSupplyLevel.
            ActualTime = Format(Date.Now, "g")
            Date_Time = Format(Date.Now, "ddMMyyyyHHmmss")
            ' Clearing these first stops lines from an earlier device from being mixed into this
            ' poll's output.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The version is upper-cased and trimmed, so " v2c " selects V2C. A value that matches
            ' no case leaves param.Version unchanged and i as Nothing until the request assigns
            ' it.
            Select Case version.ToUpper().Trim()
                Case "V1"
                    param.Version = SnmpVersion.Ver1
                    i = New SnmpV1Packet
                Case "V2C"
                    param.Version = SnmpVersion.Ver2
                    i = New SnmpV2Packet
                Case "V3"
                    param.Version = SnmpVersion.Ver3
                    i = New SnmpV3Packet
            End Select

            Dim dest As IpAddress
            dest = New IpAddress(ip)

            ' Create target
            Dim target As New UdpTarget(dest, 161, 2000, 1)

            ' Each OID's position in this list is the index used to read its value from the reply,
            ' 0 through 18. Inserting, removing or reordering an entry shifts every read below.
            obj = New Pdu(PduType.Get)

            obj.VbList.Add("1.3.6.1.2.1.1.3.0")
            obj.VbList.Add("1.3.6.1.2.1.25.3.5.1.2.1")
            obj.VbList.Add("1.3.6.1.2.1.25.3.5.1.1.1")
            obj.VbList.Add("1.3.6.1.2.1.43.5.1.1.17.1")
            obj.VbList.Add("1.3.6.1.2.1.43.10.2.1.4.1.1")
            obj.VbList.Add("1.3.6.1.4.1.236.11.5.1.1.2.11.0")
            obj.VbList.Add("1.3.6.1.4.1.236.11.5.1.1.3.11.0")
            obj.VbList.Add("1.3.6.1.2.1.43.5.1.1.16.1")
            obj.VbList.Add("1.3.6.1.4.1.236.11.6.12.0")
            obj.VbList.Add("1.3.6.1.4.1.236.11.6.13.0")
            obj.VbList.Add("1.3.6.1.2.1.43.5.1.1.15.1")
            obj.VbList.Add("1.3.6.1.2.1.43.11.1.1.8.1.1")
            obj.VbList.Add("1.3.6.1.2.1.43.11.1.1.8.1.2")
            obj.VbList.Add("1.3.6.1.2.1.43.11.1.1.8.1.3")
            obj.VbList.Add("1.3.6.1.2.1.43.11.1.1.8.1.4")
            obj.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.1")
            obj.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.2")
            obj.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.3")
            obj.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.4")

            ' Make SNMP request
            Try
                ' The target sends to UDP port 161 with a 2000 ms timeout and one retry. The
                ' returned packet replaces i. The Finally block closes the target whether the
                ' request succeeds or throws.
                i = target.Request(obj, param)
            Finally
                target.Close()
            End Try

            ' i is declared As Object, so Pdu and VbList are resolved at run time. Each value is
            ' read by the index it was given in the request list.
            sySName = i.Pdu.VbList(0).Value.ToString
            i_mdl = ResourceStrings.GetString(82433320)
            Dim hrDeviceStatus As String = i.Pdu.VbList(1).Value.ToString
            Dim sySDescr As String = i.Pdu.VbList(2).Value.ToString
            iStatus = ""

            ' Values 1 to 5 map to a status word, and any other value leaves iStatus as an empty
            ' string.
            Select Case i.Pdu.VbList(3).Value.ToString
                Case "1"
                    iStatus = "OTHER"
                Case "2"
                    iStatus = "UNKNOWN"
                Case "3"
                    iStatus = "ON-LINE"
                Case "4"
                    iStatus = "WARMING UP"
                Case "5"
                    iStatus = "OFF-LINE"
            End Select

            i_sn = i.Pdu.VbList(4).Value.ToString
            code_vendor = i.Pdu.VbList(5).Value.ToString
            ' Null characters are removed before HexToString is called, for both this value and
            ' Data_Manufacture.
            ProtectDate = HexToString(i.Pdu.VbList(6).Value.ToString.Replace(vbNullChar, String.Empty))
            Data_Manufacture = HexToString(i.Pdu.VbList(7).Value.ToString.Replace(vbNullChar, String.Empty))

            ' These string values are converted to Integer implicitly. A non-numeric value throws
            ' InvalidCastException, which the SnmpException handler does not catch, so the
            ' exception leaves the method.
            PageCount_1 = i.Pdu.VbList(8).Value.ToString
            PageCount_2 = i.Pdu.VbList(9).Value.ToString
            TonnerLevel_1 = i.Pdu.VbList(10).Value.ToString

            ' All four lines share the prefix of device name, serial, time and i_sn, with one
            ' resource string as the field separator. Only the label and the trailing value change
            ' from line to line.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ActualTime & ResourceStrings.GetString(82438990) & i_sn & ResourceStrings.GetString(82436922) & PageCount_1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ActualTime & ResourceStrings.GetString(82438990) & i_sn & ResourceStrings.GetString(82443894) & PageCount_2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ActualTime & ResourceStrings.GetString(82438990) & i_sn & ResourceStrings.GetString(82443870) & TonnerLevel_1)
            ' The sum is worked out as an Integer and then appended. For example, TonnerLevel_1 =
            ' 1200 and PageCount_2 = 300 append 1500.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ActualTime & ResourceStrings.GetString(82438990) & i_sn & ResourceStrings.GetString(82443833) & (TonnerLevel_1 + PageCount_2))


            'Array de Tonners
            Try
                ' A failure in any colour stops the remaining colours. Detail lines and SaveSupplyLevel
                ' rows already written for earlier colours stay, and the poll still goes on to
                ' alerts and saving.
                iNum_pag = String.Empty
                ' iSeq and RGBCode are read once from _dh and used unchanged for all four colours.
                ' Only iNum_pag, TonnerLevel and LevelPct change per colour.
                iSeq = _dh.Spl_Serial_Doc
                Ink_Desc = String.Empty
                RGBCode = _dh.Ink_Cartridge
                TonnerLevel = 0
                LevelPct = String.Empty
                ' Each colour reads two entries in a row: 11–12 for black, 13–14 for cyan, 15–16
                ' for magenta and 17–18 for yellow.
                iNum_pag = i.Pdu.VbList(11).Value.ToString
                ' A value that cannot convert to Integer throws here. The local handler catches it
                ' and skips the remaining colours.
                TonnerLevel = i.Pdu.VbList(12).Value.ToString
                LevelPct = _dh.Color_Black
                Ink_Desc = "HP"
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ActualTime & ResourceStrings.GetString(82438990) & i_sn & ResourceStrings.GetString(82438990) & PageCount_1 & ResourceStrings.GetString(82438990) & iNum_pag & ResourceStrings.GetString(82438990) & iSeq & ResourceStrings.GetString(82438990) & Ink_Desc & ResourceStrings.GetString(82438990) & RGBCode & ResourceStrings.GetString(82438990) & TonnerLevel & ResourceStrings.GetString(82438990) & LevelPct)
                ' Black passes PageCount_1 in the tenth argument, where the cyan, magenta and
                ' yellow calls pass TonnerLevel_1.
                SaveSupplyLevel(_deviceName, _deviceSerial, Date_Time, sySName, i_mdl, i_sn, RGBCode, LevelPct, iNum_pag, PageCount_1, iSeq, TonnerLevel)

                iNum_pag = i.Pdu.VbList(13).Value.ToString
                TonnerLevel = i.Pdu.VbList(14).Value.ToString
                LevelPct = _dh.Color_Cyan
                Ink_Desc = "HP"
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ActualTime & ResourceStrings.GetString(82438990) & i_sn & ResourceStrings.GetString(82438990) & PageCount_1 & ResourceStrings.GetString(82438990) & iNum_pag & ResourceStrings.GetString(82438990) & iSeq & ResourceStrings.GetString(82438990) & Ink_Desc & ResourceStrings.GetString(82438990) & RGBCode & ResourceStrings.GetString(82438990) & TonnerLevel & ResourceStrings.GetString(82438990) & LevelPct)
                SaveSupplyLevel(_deviceName, _deviceSerial, Date_Time, sySName, i_mdl, i_sn, RGBCode, LevelPct, iNum_pag, TonnerLevel_1, iSeq, TonnerLevel)

                iNum_pag = i.Pdu.VbList(15).Value.ToString
                TonnerLevel = i.Pdu.VbList(16).Value.ToString
                LevelPct = _dh.Color_Magenta
                Ink_Desc = "HP"
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ActualTime & ResourceStrings.GetString(82438990) & i_sn & ResourceStrings.GetString(82438990) & PageCount_1 & ResourceStrings.GetString(82438990) & iNum_pag & ResourceStrings.GetString(82438990) & iSeq & ResourceStrings.GetString(82438990) & Ink_Desc & ResourceStrings.GetString(82438990) & RGBCode & ResourceStrings.GetString(82438990) & TonnerLevel & ResourceStrings.GetString(82438990) & LevelPct)
                SaveSupplyLevel(_deviceName, _deviceSerial, Date_Time, sySName, i_mdl, i_sn, RGBCode, LevelPct, iNum_pag, TonnerLevel_1, iSeq, TonnerLevel)

                iNum_pag = i.Pdu.VbList(17).Value.ToString
                TonnerLevel = i.Pdu.VbList(18).Value.ToString
                LevelPct = _dh.Color_Yellow
                Ink_Desc = "HP"
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & ActualTime & ResourceStrings.GetString(82438990) & i_sn & ResourceStrings.GetString(82438990) & PageCount_1 & ResourceStrings.GetString(82438990) & iNum_pag & ResourceStrings.GetString(82438990) & iSeq & ResourceStrings.GetString(82438990) & Ink_Desc & ResourceStrings.GetString(82438990) & RGBCode & ResourceStrings.GetString(82438990) & TonnerLevel & ResourceStrings.GetString(82438990) & LevelPct)
                SaveSupplyLevel(_deviceName, _deviceSerial, Date_Time, sySName, i_mdl, i_sn, RGBCode, LevelPct, iNum_pag, TonnerLevel_1, iSeq, TonnerLevel)
            Catch ex As Exception
                ' Only this toner block is abandoned. Execution goes on to alerts and saving with
                ' whatever detail lines were added before the failure.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, "g") & " Erro no Tonner do Equipamento...")
                _errorLog.Add(Format(Date.Now, "g") & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(Date.Now, "g") & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            'Dados dos alarmes ativos.    
            Alertas = GetDeviceAlerts(ip, community, version)
            ' Neither alert call sits inside a local handler. An SnmpException from either one
            ' skips WriteXMLData and SaveInventoryReport, and any other exception type leaves the
            ' method.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, version, i_sn, _deviceName, _deviceSerial, PageCount_1)

            ' WriteXMLData and SaveInventoryReport share one handler, so if the XML write throws, the
            ' current state is not saved.
            Try
                ' The XML is written before the inventory report, so an exception from
                ' WriteXMLData skips SaveInventoryReport as well.
                WriteXMLData(ip, community, version, i_mdl, sySName, i_sn, ActualTime)
                SaveInventoryReport(_deviceName, _deviceSerial, ActualTime, i_mdl, sySName, i_sn, code_vendor, sySDescr, iStatus, ProtectDate, Data_Manufacture, ip, hrDeviceStatus, Data_entrada, targetVersion)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, "g") & " Erro no Arquivo de Log...")
                _errorLog.Add(Format(Date.Now, "g") & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(Date.Now, "g") & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpException
            ' This handler catches SnmpException from the request, such as no reply after the
            ' timeout and retry, and from the reads outside the inner handlers. When the request
            ' itself fails, nothing has been saved yet for this device.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, "g") & " Equipamento não responsivo... Possivelmente está desligado ")
            _errorLog.Add(Format(Date.Now, "g") & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(Date.Now, "g") & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

#End Region

End Class
