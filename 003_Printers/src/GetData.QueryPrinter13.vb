' Polls one printer over SNMP with a single Get request for 25 values and turns the reply into
' page-counter rows in _reportLines and per-colour toner rows in _detailLines. Each toner level is
' also passed to SaveSupplyLevel. After that it collects alerts and events and writes the XML data
' and the inventory report. Replies are read back by position, so the order in which OIDs are
' added fixes every index used later. Three inner Try blocks each log their own exception and let
' the next step run, while the outer handler catches only SnmpException and the Finally always
' closes the UDP target.
Imports SnmpSharpNet

Partial Public Class GetData


    ''' <summary>
    ''' ip, Community and SnmpVersion are used to build the request and are passed on to the alert,
    ''' event and XML steps.
    ''' </summary>
    Private Sub QueryPrinter13(ByVal ip As String, ByVal Community As String, ByVal SnmpVersion As String, ByVal otimizado As Boolean)

        ' Declared outside the Try so the Finally can close it. It stays Nothing if the failure
        ' comes before the target is created.
        Dim censusTarget As SnmpSharpNet.UdpTarget = Nothing
        Try
            Dim Result As Object
            Dim pdu As SnmpSharpNet.Pdu
            Dim Serial, Hora_PC_Imp, nome_toner, Serial_Doc, Cod_Toner As String
            Dim Toner_Level As Integer
            Dim Toner_Color As String
            Dim Paginas_PB As Integer
            Dim Tipo_Item, Est_Disp, model, Status_Desc, X20 As String
            Dim Paginas_Total As Integer
            Dim Paginas_Coloridas As Integer
            Dim OctetComm As SnmpSharpNet.OctetString = New OctetString(Community)
            Dim AgenteParam As SnmpSharpNet.AgentParameters = New AgentParameters(OctetComm)
            Dim Texto_Padrao_1 As String = ResourceStrings.GetString(82443000)
            Dim Texto_Padrao_2 As String = ResourceStrings.GetString(82437233)
            ' The slash format goes into the report lines and SaveInventoryReport, and the dash
            ' format goes to SaveSupplyLevel. Each reads Date.Now separately, so the two can
            ' differ by a second.
            Hora_PC_Imp = Format(Date.Now, "yyyy/MM/dd HH:mm:ss")
            Dim Hora_PC As String = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")
            ' These are shared class-level buffers, so they are cleared first and hold only this
            ' poll's rows.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The version text is trimmed and upper-cased, so " v2c " matches "V2C". The packet
            ' objects created here are replaced by whatever Request returns.
            Select Case SnmpVersion.ToUpper.Trim

                Case "V1"
                    AgenteParam.Version = SnmpSharpNet.SnmpVersion.Ver1
                    Result = New SnmpV1Packet
                Case "V2C"
                    AgenteParam.Version = SnmpSharpNet.SnmpVersion.Ver2
                    Result = New SnmpV2Packet
                Case "V3"
                    AgenteParam.Version = SnmpSharpNet.SnmpVersion.Ver3
                    Result = New SnmpV3Packet

            End Select

            Dim targetIP As SnmpSharpNet.IpAddress = New IpAddress(ip)
            ' The target uses the standard SNMP agent port 161, a 2000 ms timeout and one retry.
            censusTarget = New UdpTarget(targetIP, 161, 2000, 1)

            ' All values go in one Get PDU. Reply bindings come back in the order added, indices 0
            ' through 24.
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
            pdu.VbList.Add(ResourceStrings.GetString(82352505))
            pdu.VbList.Add(ResourceStrings.GetString(82352505))
            pdu.VbList.Add(ResourceStrings.GetString(82351658))
            pdu.VbList.Add(ResourceStrings.GetString(82346378))
            pdu.VbList.Add(ResourceStrings.GetString(82351621))
            pdu.VbList.Add(ResourceStrings.GetString(82353042))
            pdu.VbList.Add(ResourceStrings.GetString(82352092))
            pdu.VbList.Add(ResourceStrings.GetString(82353005))
            pdu.VbList.Add(ResourceStrings.GetString(82352055))
            pdu.VbList.Add(ResourceStrings.GetString(82352964))
            pdu.VbList.Add(ResourceStrings.GetString(82356620))
            pdu.VbList.Add(ResourceStrings.GetString(82356658))

            ' Result is declared As Object, so every member access on it below is late-bound. An
            ' SnmpException raised here or later reaches the outer handler.
            Result = censusTarget.Request(pdu, AgenteParam)

            Est_Disp = Result.Pdu.VbList(0).Value.ToString
            ' model comes from a resource string, not from the device reply.
            model = ResourceStrings.GetString(82433409)
            Dim Status_Online As String = Result.Pdu.VbList(1).Value.ToString
            Dim Descricao As String = Result.Pdu.VbList(2).Value.ToString
            Status_Desc = String.Empty
            'status
            X20 = Result.Pdu.VbList(3).Value.ToString
            ' Only codes 1 to 5 are mapped. Any other reply, for example "7", leaves Status_Desc
            ' empty.
            Select Case (X20)
                Case "1"
                    Status_Desc = "Other"
                Case "2"
                    Status_Desc = "Unknown"
                Case "3"
                    Status_Desc = "Idle"
                Case "4"
                    Status_Desc = "Printing"
                Case "5"
                    Status_Desc = "Warmup"
            End Select

            Serial = Result.Pdu.VbList(4).Value.ToString
            Dim Info_Log As String = Result.Pdu.VbList(5).Value.ToString

            ' NUL characters are removed from the value's text before it is handed to HexToString.
            Dim OID_Status_1_Text As String = HexToString(Result.Pdu.VbList(6).Value.ToString.Replace(Chr(0), String.Empty))

            Dim OID_Status_2_Text As String = HexToString(Result.Pdu.VbList(7).Value.ToString.Replace(Chr(0), String.Empty))

            'page count
            Paginas_Total = Result.Pdu.VbList(8).Value.ToString

            ' Paginas_PB starts at 0, so the toner rows below still get a number if the counter
            ' block fails before reading it.
            Paginas_PB = 0

            ' Report row layout: device name, device serial, slash timestamp, printer serial,
            ' label, value.
            _reportLines.Add(_deviceName & "," & _deviceSerial & "," & Hora_PC_Imp & "," & Serial & ",Page Count" & "," & Paginas_Total)

            ' A failure here stops the remaining counters, but rows already added stay in
            ' _reportLines. Toner processing runs anyway.
            Try

                Paginas_Coloridas = Result.Pdu.VbList(9).Value.ToString
                ' Here the resource string is joined directly after Serial, so it has to supply
                ' its own separators and label.
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & Hora_PC_Imp & "," & Serial & ResourceStrings.GetString(82443894) & Paginas_Coloridas)

                Paginas_PB = Result.Pdu.VbList(10).Value.ToString
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & Hora_PC_Imp & "," & Serial & ResourceStrings.GetString(82443870) & Paginas_PB)

                Dim Paginas_Color_Copy As Integer = Result.Pdu.VbList(11).Value.ToString
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & Hora_PC_Imp & "," & Serial & ResourceStrings.GetString(82437526) & Paginas_Color_Copy)

                Dim Paginas_PB_Copy As Integer = Result.Pdu.VbList(12).Value.ToString
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & Hora_PC_Imp & "," & Serial & ResourceStrings.GetString(82437538) & Paginas_PB_Copy)

                ' This total is computed locally rather than read from the device. For example,
                ' 1200 colour plus 3400 mono gives 4600.
                Dim Total_Page_Print As Integer = Paginas_Coloridas + Paginas_PB
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & Hora_PC_Imp & "," & Serial & ResourceStrings.GetString(82443833) & Total_Page_Print)

                ' Due_Page is read from index 14.
                Dim Due_Page As Integer = Result.Pdu.VbList(14).Value.ToString
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & Hora_PC_Imp & "," & Serial & ResourceStrings.GetString(82390642) & Due_Page)

                ' Adds the values at indices 23 and 24. For example, 150 and 50 give 200. If
                ' either one fails CInt, this row is skipped.
                Dim Total_Scan As Integer = CInt(Result.Pdu.VbList(23).Value.ToString) + CInt(Result.Pdu.VbList(24).Value.ToString)
                _reportLines.Add(_deviceName & "," & _deviceSerial & "," & Hora_PC_Imp & "," & Serial & ResourceStrings.GetString(82437485) & Total_Scan)

            Catch ex As Exception
                ' Each error block is framed by "---" lines and flushed at once through
                ' GravaLogError.
                _errorLog.Add("---")
                _errorLog.Add(Format(Date.Now, "yyyy/MM/dd HH:mm:ss") & " Error Page" & vbNewLine)
                _errorLog.Add(Format(Date.Now, "yyyy/MM/dd HH:mm:ss") & " error= " & ip)
                _errorLog.Add(Format(Date.Now, "yyyy/MM/dd HH:mm:ss") & " error= " & ex.Message)
                _errorLog.Add("---")
                GravaLogError()

            End Try

            ' A failure on one colour skips the colours after it. Colours before it are already in
            ' _detailLines and passed to SaveSupplyLevel.
            Try

                ' Each colour uses a name/level pair of indices: 15/16 black, 17/18 cyan, 19/20
                ' magenta, 21/22 yellow.
                nome_toner = Result.Pdu.VbList(15).Value.ToString
                Serial_Doc = _dh.Spl_Serial_Doc
                Tipo_Item = ResourceStrings.GetString(82392178)
                Cod_Toner = _dh.Toner
                Toner_Level = Result.Pdu.VbList(16).Value.ToString
                Toner_Color = _dh.Color_Black
                ' For the black row the fifth column is Paginas_Total. The other three colours put
                ' Paginas_PB there.
                _detailLines.Add(_deviceName & "," & _deviceSerial & "," & Hora_PC_Imp & "," & Serial & "," & Paginas_Total & "," & nome_toner & "," & Serial_Doc & "," & Tipo_Item & "," & Cod_Toner & "," & Toner_Level & "," & Toner_Color)
                ' SaveSupplyLevel gets the dash-format timestamp Hora_PC, not the one used in the
                ' row above.
                SaveSupplyLevel(_deviceName, _deviceSerial, Hora_PC, Est_Disp, model, Serial, Cod_Toner, Toner_Color, nome_toner, Paginas_Total, Serial_Doc, Toner_Level)

                nome_toner = Result.Pdu.VbList(17).Value.ToString
                Serial_Doc = _dh.Spl_Serial_Doc
                Tipo_Item = ResourceStrings.GetString(82392178)
                Cod_Toner = _dh.Toner
                Toner_Level = Result.Pdu.VbList(18).Value.ToString
                Toner_Color = _dh.Color_Cyan
                _detailLines.Add(_deviceName & "," & _deviceSerial & "," & Hora_PC_Imp & "," & Serial & "," & Paginas_PB & "," & nome_toner & "," & Serial_Doc & "," & Tipo_Item & "," & Cod_Toner & "," & Toner_Level & "," & Toner_Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, Hora_PC, Est_Disp, model, Serial, Cod_Toner, Toner_Color, nome_toner, Paginas_PB, Serial_Doc, Toner_Level)

                nome_toner = Result.Pdu.VbList(19).Value.ToString
                Serial_Doc = _dh.Spl_Serial_Doc
                Tipo_Item = ResourceStrings.GetString(82392178)
                Cod_Toner = _dh.Toner
                Toner_Level = Result.Pdu.VbList(20).Value.ToString
                Toner_Color = _dh.Color_Magenta
                _detailLines.Add(_deviceName & "," & _deviceSerial & "," & Hora_PC_Imp & "," & Serial & "," & Paginas_PB & "," & nome_toner & "," & Serial_Doc & "," & Tipo_Item & "," & Cod_Toner & "," & Toner_Level & "," & Toner_Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, Hora_PC, Est_Disp, model, Serial, Cod_Toner, Toner_Color, nome_toner, Paginas_PB, Serial_Doc, Toner_Level)

                nome_toner = Result.Pdu.VbList(21).Value.ToString
                Serial_Doc = _dh.Spl_Serial_Doc
                Tipo_Item = ResourceStrings.GetString(82392178)
                Cod_Toner = _dh.Toner
                Toner_Level = Result.Pdu.VbList(22).Value.ToString
                Toner_Color = _dh.Color_Yellow
                _detailLines.Add(_deviceName & "," & _deviceSerial & "," & Hora_PC_Imp & "," & Serial & "," & Paginas_PB & "," & nome_toner & "," & Serial_Doc & "," & Tipo_Item & "," & Cod_Toner & "," & Toner_Level & "," & Toner_Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, Hora_PC, Est_Disp, model, Serial, Cod_Toner, Toner_Color, nome_toner, Paginas_PB, Serial_Doc, Toner_Level)

            Catch ex As Exception
                _errorLog.Add("---")
                _errorLog.Add(Format(Date.Now, "yyyy/MM/dd HH:mm:ss") & " Error Toner" & vbNewLine)
                _errorLog.Add(Format(Date.Now, "yyyy/MM/dd HH:mm:ss") & " error= " & ip)
                _errorLog.Add(Format(Date.Now, "yyyy/MM/dd HH:mm:ss") & " error= " & ex.Message)
                _errorLog.Add("---")
                GravaLogError()
            End Try


            ' Alertas and Eventos are class members set on every successful Request, even when the
            ' counter or toner blocks failed. An exception here that is not an SnmpException goes
            ' to the caller.
            Alertas = GetDeviceAlerts(ip, Community, SnmpVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(ip, Community, SnmpVersion, Serial, _deviceName, _deviceSerial, Paginas_Total)


            Try
                ' If WriteXMLData throws, SaveInventoryReport is skipped for this poll.
                WriteXMLData(ip, Community, SnmpVersion, model, Est_Disp, Serial, Hora_PC_Imp)

                ' Texto_Padrao_1 and Texto_Padrao_2 are the resource texts loaded at the start of
                ' the method.
                SaveInventoryReport(_deviceName, _deviceSerial, Hora_PC_Imp, model, Est_Disp, Serial, Info_Log, Descricao, Status_Desc, OID_Status_1_Text, OID_Status_2_Text, ip, Status_Online, Texto_Padrao_1, Texto_Padrao_2)
            Catch ex As Exception

                ' Unlike the other error blocks, this log entry does not include the ip.
                _errorLog.Add("---")
                _errorLog.Add(Format(Date.Now, "yyyy/MM/dd HH:mm:ss") & " Error Data XML" & vbNewLine)
                _errorLog.Add(Format(Date.Now, "yyyy/MM/dd HH:mm:ss") & " error= " & ex.Message)
                _errorLog.Add("---")
                GravaLogError()

            End Try

        Catch ex As SnmpException
            ' Only SnmpException is handled here. Other exceptions raised outside the inner Try
            ' blocks leave the method after the Finally.
            _errorLog.Add("---")
            _errorLog.Add(Format(Date.Now, "yyyy/MM/dd HH:mm:ss") & " Error SNMP" & vbNewLine)
            _errorLog.Add(Format(Date.Now, "yyyy/MM/dd HH:mm:ss") & " error= " & ip)
            _errorLog.Add(Format(Date.Now, "yyyy/MM/dd HH:mm:ss") & " error= " & ex.Message)
            _errorLog.Add("---")
            GravaLogError()
        Finally
            ' The UDP target is closed on every exit path, including when an exception propagates.
            If censusTarget IsNot Nothing Then
                censusTarget.Close()
            End If
        End Try


    End Sub

End Class
