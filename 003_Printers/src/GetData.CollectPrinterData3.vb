' Reads one colour printer through SNMP queries and turns the readings into report lines,
' supply-level records, alert and event data, and an inventory report. CollectPrinterData3 first
' clears the shared _reportLines and _detailLines lists. It then queries identity, status and page
' counters through QueryValueText and QueryValueInt and writes one report line per counter. Next
' it reads five supplies, each in its own guarded block that adds a detail line and calls
' SaveSupplyLevel, so one failing supply does not stop the others. Finally it gathers alerts and
' events and writes the XML and inventory report, logging failures to _errorLog and flushing them
' with GravaLogError.
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' The address, community and port arguments are passed unchanged to every query and to the
    ''' alert, event and XML calls. Nothing is returned. Results go to class-level state
    ''' (_reportLines, _detailLines, Alertas, Eventos, _errorLog) or to the Save methods.
    ''' </summary>
    Private Sub CollectPrinterData3(lpAddress As String, lpComunidade As String, pbPorta As String, pbLegado As Boolean)

        Try
            ' Each group of five variables that shares a prefix below is filled and used by
            ' exactly one of the supply blocks further down.
            Dim sSerial As String
            Dim data_log As String
            Dim iPagTotal As Integer
            Dim iPagtotalFuncoes As Integer
            Dim sModelo As String
            Dim sMarca As String
            Dim sStatusTraduzido As String
            Dim data_coleta As String
            Dim iPagScan As Integer
            Dim sStatus As String
            Dim tcncr_sn As String
            Dim tcncr_model As String
            Dim tcncr_toner As String
            Dim tcncr_perc As Integer
            Dim tcncr_color As String
            Dim tmtmcr_sn As String
            Dim tmtmcr_model As String
            Dim tmtmcr_toner As String
            Dim tmtmcr_perc As Integer
            Dim tmtmcr_color As String
            Dim tyewcr_sn As String
            Dim tyewcr_model As String
            Dim tyewcr_toner As String
            Dim tyewcr_perc As Integer
            Dim tyewcr_color As String
            Dim tbnkcr_sn As String
            Dim tbnkcr_model As String
            Dim tbnkcr_toner As String
            Dim tbnkcr_perc As Integer
            Dim tbnkcr_color As String
            Dim wsback_sn As String
            Dim wsback_model As String
            Dim wsback_toner As String
            Dim wsback_perc As Integer
            Dim wsback_color As String

            ' These values are fixed resource strings, not device readings, and are passed
            ' unchanged to SaveInventoryReport.
            Dim firmware_server_ver As String = ResourceStrings.GetString(82443000)
            Dim firmware_server_date As String = ResourceStrings.GetString(82437233)

            ' Two timestamps are formatted with different resource patterns. data_log goes into
            ' every report and detail line and into the XML and inventory calls, while data_coleta
            ' goes only to SaveSupplyLevel.
            data_log = Format(Date.Now, ResourceStrings.GetString(82439080))
            data_coleta = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Both lists are class-level, so clearing them here means they hold only this device's
            ' lines after the call. Anything a previous device left in them is discarded.
            _reportLines.Clear()
            _detailLines.Clear()
            sModelo = QueryValueText(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82386066))
            ' Unlike the model, the brand is not queried from the device. It is a fixed resource
            ' string passed to every Save call and to WriteXMLData.
            sMarca = ResourceStrings.GetString(82326873)
            Dim sIdentificacao As String = QueryValueText(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82333059))
            Dim sDescricao As String = QueryValueText(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82442456))
            sStatusTraduzido = String.Empty

            ' The raw status text is matched against five fixed values. If none matches,
            ' sStatusTraduzido stays String.Empty and is saved that way in the inventory report.
            sStatus = QueryValueText(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82442432))

            Select Case sStatus
                Case ResourceStrings.GetString(82437027)
                    sStatusTraduzido = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    sStatusTraduzido = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    sStatusTraduzido = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    sStatusTraduzido = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    sStatusTraduzido = ResourceStrings.GetString(82436943)
            End Select

            sSerial = QueryValueText(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82390088))
            Dim sMac As String = QueryValueText(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82329601))
            ' Each of these two readings is converted with ToString, has every occurrence of one
            ' separator string removed, and is then passed to HexToString. The decoded text goes
            ' only to SaveInventoryReport.
            Dim sHexTexto1 As String = HexToString(QueryValueText(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82436163)).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim sHexTexto2 As String = HexToString(QueryValueText(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82439233)).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' iPagTotal is reused everywhere below: in the first report line, in every detail
            ' line, in every SaveSupplyLevel call and in the event collection.
            iPagTotal = QueryValueInt(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82327039))

            ' Four separate counters are summed into iPagtotalFuncoes by repeated addition. A
            ' query that throws an SnmpException here ends the whole method through the outer
            ' Catch.
            iPagtotalFuncoes = QueryValueInt(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82327372))
            iPagtotalFuncoes = iPagtotalFuncoes + QueryValueInt(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82327332))
            iPagtotalFuncoes = iPagtotalFuncoes + QueryValueInt(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82331366))
            iPagtotalFuncoes = iPagtotalFuncoes + QueryValueInt(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82331326))

            ' sPagTotal is the total minus the four summed counters, for example 10000 - (3000 +
            ' 2000 + 500 + 500) = 4000. Nothing clamps it, so a sum larger than the total gives a
            ' negative value.
            Dim sPagTotal As Integer = iPagTotal - iPagtotalFuncoes

            Dim iContador1 As Integer = QueryValueInt(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82332384))
            Dim iContador2 As Integer = QueryValueInt(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82333099))
            Dim iContador3 As Integer = QueryValueInt(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82333139))
            Dim iContador4 As Integer = QueryValueInt(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82332660))
            Dim iContador5 As Integer = QueryValueInt(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82333428))
            Dim iContador6 As Integer = QueryValueInt(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82333388))
            Dim iContador7 As Integer = QueryValueInt(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82326957))
            Dim iContador8 As Integer = QueryValueInt(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82326999))

            ' iPagScan is the sum of three more counters and appears only in the last report line.
            iPagScan = QueryValueInt(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82331286))
            iPagScan = iPagScan + QueryValueInt(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82333306))
            iPagScan = iPagScan + QueryValueInt(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82326915))

            'Gravação dos dados de coleta
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_log & ResourceStrings.GetString(82438990) & sSerial & ResourceStrings.GetString(82436922) & CStr(iPagTotal))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_log & ResourceStrings.GetString(82438990) & sSerial & ResourceStrings.GetString(82443870) & CStr(sPagTotal))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_log & ResourceStrings.GetString(82438990) & sSerial & ResourceStrings.GetString(82443894) & CStr(iPagtotalFuncoes))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_log & ResourceStrings.GetString(82438990) & sSerial & ResourceStrings.GetString(82380239) & CStr(iContador1))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_log & ResourceStrings.GetString(82438990) & sSerial & ResourceStrings.GetString(82380222) & CStr(iContador3))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_log & ResourceStrings.GetString(82438990) & sSerial & ResourceStrings.GetString(82380196) & CStr(iContador2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_log & ResourceStrings.GetString(82438990) & sSerial & ResourceStrings.GetString(82379870) & CStr(iContador4))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_log & ResourceStrings.GetString(82438990) & sSerial & ResourceStrings.GetString(82380173) & CStr(iContador6))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_log & ResourceStrings.GetString(82438990) & sSerial & ResourceStrings.GetString(82380147) & CStr(iContador5))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_log & ResourceStrings.GetString(82438990) & sSerial & ResourceStrings.GetString(82437538) & CStr(iContador8))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_log & ResourceStrings.GetString(82438990) & sSerial & ResourceStrings.GetString(82437526) & CStr(iContador7))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_log & ResourceStrings.GetString(82438990) & sSerial & ResourceStrings.GetString(82437485) & CStr(iPagScan))

            '-------------------------------------------------------------------------------------------------------
            'Informações de alarmes do Toner - 

            'FULL COLOR - (INICIO)
            'TONERS (CIANO, MAGENTA, AMARELO E PRETO) DOS EQUIPAMENTOS MULTIFUNCIONAIS COLORIDOS

            'CIANO
            'toner cyan
            Try
                ' The supply serial is read first. If this query throws, neither the detail line
                ' nor the saved reading is produced for this colour.
                tcncr_sn = QueryValueText(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82442369))
                ' The model and extra fields are always empty here. The extra field appears only
                ' in the detail line and is not passed to SaveSupplyLevel.
                tcncr_model = String.Empty
                Dim tcncr_extra As String = String.Empty
                tcncr_toner = _dh.Toner
                Dim tcncr_curr_cartch As Integer = QueryValueInt(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82442309))
                Dim tcncr_max_cartch As Integer = QueryValueInt(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82442339))
                ' Integer division in VB yields a Double, so current 1500 and max 6000 give 0.25 *
                ' 100 = 25. CInt rounds half to even, so 125 of 1000 gives 12.5, which becomes 12.
                ' A max of zero gives Infinity or NaN, CInt then throws OverflowException, and the
                ' Catch below absorbs it.
                tcncr_perc = CInt((tcncr_curr_cartch / tcncr_max_cartch) * 100)
                tcncr_color = _dh.Color_Cyan

                ' The detail line has eleven fields joined by the same separator: device name,
                ' device serial, log timestamp, printer serial, total pages, supply serial, model,
                ' extra, supply type, percentage and colour.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_log & ResourceStrings.GetString(82438990) & sSerial & ResourceStrings.GetString(82438990) & CStr(iPagTotal) & ResourceStrings.GetString(82438990) & tcncr_sn & ResourceStrings.GetString(82438990) & tcncr_model & ResourceStrings.GetString(82438990) & tcncr_extra & ResourceStrings.GetString(82438990) & tcncr_toner & ResourceStrings.GetString(82438990) & tcncr_perc & ResourceStrings.GetString(82438990) & tcncr_color)
                ' The detail line is added before the reading is saved. If SaveSupplyLevel
                ' throws, the line stays in _detailLines even though no reading was recorded.
                SaveSupplyLevel(_deviceName, _deviceSerial, data_coleta, sModelo, sMarca, sSerial, tcncr_toner, tcncr_color, tcncr_sn, iPagTotal, tcncr_model, tcncr_perc)
            Catch ex As Exception
            End Try

            'TONER MAGENTA
            Try
                ' The magenta block repeats the cyan steps with its own query keys and colour. It
                ' runs even if the cyan block failed.
                tmtmcr_sn = QueryValueText(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82442279))
                tmtmcr_model = String.Empty
                Dim tmtmcr_extra As String = String.Empty
                tmtmcr_toner = _dh.Toner
                Dim tmtmcr_curr_cartch As Integer = QueryValueInt(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82442715))
                Dim tmtmcr_max_cartch As Integer = QueryValueInt(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82442745))
                ' The same current-over-max percentage as cyan, with the same rounding and the
                ' same zero-max behaviour.
                tmtmcr_perc = CInt((tmtmcr_curr_cartch / tmtmcr_max_cartch) * 100)
                tmtmcr_color = _dh.Color_Magenta

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_log & ResourceStrings.GetString(82438990) & sSerial & ResourceStrings.GetString(82438990) & CStr(iPagTotal) & ResourceStrings.GetString(82438990) & tmtmcr_sn & ResourceStrings.GetString(82438990) & tmtmcr_model & ResourceStrings.GetString(82438990) & tmtmcr_extra & ResourceStrings.GetString(82438990) & tmtmcr_toner & ResourceStrings.GetString(82438990) & tmtmcr_perc & ResourceStrings.GetString(82438990) & tmtmcr_color)
                ' As with cyan, the detail line is already in _detailLines before this save runs.
                SaveSupplyLevel(_deviceName, _deviceSerial, data_coleta, sModelo, sMarca, sSerial, tmtmcr_toner, tmtmcr_color, tmtmcr_sn, iPagTotal, tmtmcr_model, tmtmcr_perc)
            Catch ex As Exception
            End Try

            'TONER AMARELO (YELLOW)
            Try
                ' The yellow block follows the same steps as cyan and magenta, using its own query
                ' keys.
                tyewcr_sn = QueryValueText(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82437954))
                tyewcr_model = String.Empty
                Dim tyewcr_extra As String = String.Empty
                tyewcr_toner = _dh.Toner
                Dim tyewcr_curr_cartch As Integer = QueryValueInt(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82437894))
                Dim tyewcr_max_cartch As Integer = QueryValueInt(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82437924))
                ' Same percentage rule. For example, 2999 of 6000 gives 49.98..., which rounds to
                ' 50.
                tyewcr_perc = CInt((tyewcr_curr_cartch / tyewcr_max_cartch) * 100)
                tyewcr_color = _dh.Color_Yellow

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_log & ResourceStrings.GetString(82438990) & sSerial & ResourceStrings.GetString(82438990) & CStr(iPagTotal) & ResourceStrings.GetString(82438990) & tyewcr_sn & ResourceStrings.GetString(82438990) & tyewcr_model & ResourceStrings.GetString(82438990) & tyewcr_extra & ResourceStrings.GetString(82438990) & tyewcr_toner & ResourceStrings.GetString(82438990) & tyewcr_perc & ResourceStrings.GetString(82438990) & tyewcr_color)
                SaveSupplyLevel(_deviceName, _deviceSerial, data_coleta, sModelo, sMarca, sSerial, tyewcr_toner, tyewcr_color, tyewcr_sn, iPagTotal, tyewcr_model, tyewcr_perc)
            Catch ex As Exception
            End Try

            'TONER BLACK
            Try
                ' The black block is the last toner block and follows the same steps with its own
                ' query keys.
                tbnkcr_sn = QueryValueText(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82442932))
                tbnkcr_model = String.Empty
                Dim tbnkcr_extra As String = String.Empty
                tbnkcr_toner = _dh.Toner
                Dim tbnkcr_curr_cartch As Integer = QueryValueInt(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82442856))
                Dim tbnkcr_max_cartch As Integer = QueryValueInt(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82442902))
                ' Same percentage rule as the other toners. Current above max gives a value over
                ' 100, which is not capped.
                tbnkcr_perc = CInt((tbnkcr_curr_cartch / tbnkcr_max_cartch) * 100)
                tbnkcr_color = _dh.Color_Black

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_log & ResourceStrings.GetString(82438990) & sSerial & ResourceStrings.GetString(82438990) & CStr(iPagTotal) & ResourceStrings.GetString(82438990) & tbnkcr_sn & ResourceStrings.GetString(82438990) & tbnkcr_model & ResourceStrings.GetString(82438990) & tbnkcr_extra & ResourceStrings.GetString(82438990) & tbnkcr_toner & ResourceStrings.GetString(82438990) & tbnkcr_perc & ResourceStrings.GetString(82438990) & tbnkcr_color)
                SaveSupplyLevel(_deviceName, _deviceSerial, data_coleta, sModelo, sMarca, sSerial, tbnkcr_toner, tbnkcr_color, tbnkcr_sn, iPagTotal, tbnkcr_model, tbnkcr_perc)
            Catch ex As Exception
            End Try

            'Depósito de Toner Usado (Caixa de Toner Perdido)
            Try
                ' The waste block uses the waste supply type and the not-applicable colour instead
                ' of a toner colour.
                wsback_sn = QueryValueText(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82442826))
                wsback_model = String.Empty
                Dim wsback_extra As String = String.Empty
                wsback_toner = _dh.Waste_Toner
                ' Unlike the toners, the percentage is read directly as one integer and not
                ' computed from current and max. This block therefore cannot fail on a zero
                ' divisor.
                wsback_perc = QueryValueInt(lpAddress, lpComunidade, pbPorta, ResourceStrings.GetString(82443236))
                wsback_color = _dh.Color_Na

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_log & ResourceStrings.GetString(82438990) & sSerial & ResourceStrings.GetString(82438990) & CStr(iPagTotal) & ResourceStrings.GetString(82438990) & wsback_sn & ResourceStrings.GetString(82438990) & wsback_model & ResourceStrings.GetString(82438990) & wsback_extra & ResourceStrings.GetString(82438990) & wsback_toner & ResourceStrings.GetString(82438990) & wsback_perc & ResourceStrings.GetString(82438990) & wsback_color)
                SaveSupplyLevel(_deviceName, _deviceSerial, data_coleta, sModelo, sMarca, sSerial, wsback_toner, wsback_color, wsback_sn, iPagTotal, wsback_model, wsback_perc)
            Catch ex As Exception
            End Try

            'FULL COLOR - (FIM)

            Alertas = GetDeviceAlerts(lpAddress, lpComunidade, pbPorta)
            ' Event collection is delegated to _deviceEvents and receives the printer serial,
            ' device name, device serial and total page count in addition to the connection
            ' arguments.
            Eventos = _deviceEvents.GetDeviceAlerts(lpAddress, lpComunidade, pbPorta, sSerial, _deviceName, _deviceSerial, iPagTotal)

            'Grava o XML
            Try
                ' Both writes share one Try, and WriteXMLData runs first. If it throws,
                ' SaveInventoryReport is skipped for this device and only the error entry is
                ' logged.
                WriteXMLData(lpAddress, lpComunidade, pbPorta, sMarca, sModelo, sSerial, data_log)
                SaveInventoryReport(_deviceName, _deviceSerial, data_log, sMarca, sModelo, sSerial, sMac, sDescricao, sStatusTraduzido, sHexTexto1, sHexTexto2, lpAddress, sIdentificacao, firmware_server_ver, firmware_server_date)
            Catch ex As Exception
                ' The error entry is four lines: a separator line, a timestamped fixed message, a
                ' timestamped exception message, and a closing separator.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                ' GravaLogError runs right after the entry is added, so this failure is written
                ' out before the method returns.
                GravaLogError()
            End Try

        Catch ex As SnmpException

            ' This outer Catch handles only SnmpException from the unguarded steps: identity,
            ' status, counter queries and alert or event collection. Other exception types from
            ' those steps propagate to the caller. The supply and XML blocks never reach here,
            ' because their own Catches handle every exception.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82326791)) 'Deu Exceção do Snmp
            ' The SNMP entry adds the printer address on its own timestamped line, so the log
            ' shows which device failed.
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & lpAddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            ' As in the XML failure path, GravaLogError is called immediately after the entry is
            ' added.
            GravaLogError()

        End Try


    End Sub


End Class
