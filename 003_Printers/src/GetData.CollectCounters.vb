' Collects one printer's identity, page counters and supply status over SNMP and turns them into
' report lines, supply polls, XML and inventory output, and alert and event strings. The two line
' buffers are cleared first. The device is then queried, the black count is derived and the
' equipment type is mapped. Three counter lines are appended, then the sheet-counter helper and
' eight supply polls run, and the XML and inventory writers follow. An SnmpException escaping any
' of these steps is logged and ends the method. A failure in the writers is logged but does not
' stop the alert and event collection.
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' IP, DeviceSnmpVersion and Community are passed unchanged to every query and helper, so one
    ''' bad community string makes every query fail.
    ''' </summary>
    Private Sub CollectCounters(ByVal IP As String, ByVal DeviceSnmpVersion As String, ByVal Community As String)

        ' This is set before the Try, so DeviceHomolog is assigned even when the SNMP queries
        ' fail.
        DeviceHomolog = ResourceStrings.GetString(82437252)

        Try

            Dim Description As String
            Dim CounterTotal As Integer
            Dim DeviceSerial As String
            Dim C_Color As Integer
            Dim Color As String
            Dim DateTimeMasterFormat As String
            Dim DateTimeHomologFormat As String
            Dim strEquipType As String
            Dim EquipType As String
            ' Both fixed values are used only as the last two arguments of SaveInventoryReport.
            Dim FixedValue1 As String = ResourceStrings.GetString(82443000)
            Dim FixedValue2 As String = ResourceStrings.GetString(82439333)

            'Preparando valores
            DateTimeHomologFormat = Format(Date.Now, ResourceStrings.GetString(82439080))
            ' The two timestamps come from separate Date.Now calls with different formats. The
            ' homolog format goes into the report lines, XML and inventory, and the master format
            ' goes only to PollSnmpDevice.
            DateTimeMasterFormat = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Clearing here keeps lines from a previously collected device out of this device's
            ' output. _detailLines is emptied but not filled in this method.
            _reportLines.Clear()
            _detailLines.Clear()

            'Pegando dados a partir da MIB do equipamentos-----------------------------------------------------------------
            'MIBS COMUNS
            DeviceSerial = QueryValueText(IP, DeviceSnmpVersion, Community, ResourceStrings.GetString(82433742))
            Description = QueryValueText(IP, DeviceSnmpVersion, Community, ResourceStrings.GetString(82439309))

            'MIBS OPCIONAIS
            Dim SystemName As String = QueryValueText(IP, DeviceSnmpVersion, Community, ResourceStrings.GetString(82439279))
            Dim DeviceInfo As String = QueryValueText(IP, DeviceSnmpVersion, Community, ResourceStrings.GetString(82439233))
            Dim SystemLocation As String = QueryValueText(IP, DeviceSnmpVersion, Community, ResourceStrings.GetString(82442456))

            ' Both strings stay empty and reach SaveInventoryReport as empty values.
            Dim vSQLCorrentista As String = String.Empty
            Dim vSQLInstalacao As String = String.Empty

            CounterTotal = QueryValueInt(IP, DeviceSnmpVersion, Community, ResourceStrings.GetString(82444192))
            C_Color = QueryValueInt(IP, DeviceSnmpVersion, Community, ResourceStrings.GetString(82440652))
            ' Black is derived rather than queried: a total of 1000 with 250 color pages gives 750
            ' black.
            Dim C_Black As Integer = CounterTotal - C_Color
            strEquipType = String.Empty
            ' The raw type text is compared with five resource strings, and the first equal one
            ' selects the mapped label.
            EquipType = QueryValueText(IP, DeviceSnmpVersion, Community, ResourceStrings.GetString(82442432))

            ' If EquipType matches no case, strEquipType stays empty and is passed to SaveInventoryReport
            ' as an empty string.
            Select Case EquipType
                Case ResourceStrings.GetString(82437027)
                    strEquipType = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    strEquipType = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    strEquipType = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    strEquipType = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    strEquipType = ResourceStrings.GetString(82436943)
            End Select

            ' Color is a fixed resource string, not a device value, and it is passed to every poll
            ' and to both writers.
            Color = ResourceStrings.GetString(82439669)

            'Grava dados dos contadores, devem seguir a sequencia de colunas em layoutData-------------------------------
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeHomologFormat & ResourceStrings.GetString(82438990) & Description & ResourceStrings.GetString(82436922) & CounterTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeHomologFormat & ResourceStrings.GetString(82438990) & Description & ResourceStrings.GetString(82443894) & C_Black)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateTimeHomologFormat & ResourceStrings.GetString(82438990) & Description & ResourceStrings.GetString(82443870) & C_Color)
            ' Unlike the other calls here, this one takes Community before DeviceSnmpVersion. The
            ' sheet lines it produces follow the three counter lines.
            LexmarkGetCounters_sheets(IP, Community, DeviceSnmpVersion, _deviceName, _deviceSerial, DateTimeHomologFormat, Description)

            ' Each poll gets four resource keys for one supply, a supply kind and a color from
            ' _dh, plus the totals. The eight calls cover black, cyan, magenta and yellow toner
            ' and four parts marked Color_Na: transfer module, imaging kit, maintenance kit and
            ' waste toner.
            PollSnmpDevice(IP, DeviceSnmpVersion, Community, DateTimeMasterFormat, CounterTotal, C_Color, ResourceStrings.GetString(82436107), ResourceStrings.GetString(82436551), ResourceStrings.GetString(82436508), ResourceStrings.GetString(82436577), _dh.Toner, _dh.Color_Black, DeviceSerial, Color, _deviceSerial, Description)
            PollSnmpDevice(IP, DeviceSnmpVersion, Community, DateTimeMasterFormat, CounterTotal, C_Color, ResourceStrings.GetString(82436469), ResourceStrings.GetString(82436385), ResourceStrings.GetString(82436358), ResourceStrings.GetString(82436427), _dh.Toner, _dh.Color_Cyan, DeviceSerial, Color, _deviceSerial, Description)
            PollSnmpDevice(IP, DeviceSnmpVersion, Community, DateTimeMasterFormat, CounterTotal, C_Color, ResourceStrings.GetString(82436831), ResourceStrings.GetString(82436747), ResourceStrings.GetString(82436704), ResourceStrings.GetString(82436789), _dh.TransferModule, _dh.Color_Na, DeviceSerial, Color, _deviceSerial, Description)
            PollSnmpDevice(IP, DeviceSnmpVersion, Community, DateTimeMasterFormat, CounterTotal, C_Color, ResourceStrings.GetString(82436665), ResourceStrings.GetString(82437109), ResourceStrings.GetString(82437066), ResourceStrings.GetString(82436639), _dh.Imaging_Kit, _dh.Color_Na, DeviceSerial, Color, _deviceSerial, Description)
            PollSnmpDevice(IP, DeviceSnmpVersion, Community, DateTimeMasterFormat, CounterTotal, C_Color, ResourceStrings.GetString(82440458), ResourceStrings.GetString(82440902), ResourceStrings.GetString(82440863), ResourceStrings.GetString(82442796), _dh.Toner, _dh.Color_Magenta, DeviceSerial, Color, _deviceSerial, Description)
            PollSnmpDevice(IP, DeviceSnmpVersion, Community, DateTimeMasterFormat, CounterTotal, C_Color, ResourceStrings.GetString(82440820), ResourceStrings.GetString(82440736), ResourceStrings.GetString(82441209), ResourceStrings.GetString(82443160), _dh.Maintenance_Kit, _dh.Color_Na, DeviceSerial, Color, _deviceSerial, Description)
            PollSnmpDevice(IP, DeviceSnmpVersion, Community, DateTimeMasterFormat, CounterTotal, C_Color, ResourceStrings.GetString(82441182), ResourceStrings.GetString(82441098), ResourceStrings.GetString(82441059), ResourceStrings.GetString(82443028), _dh.Waste_Toner, _dh.Color_Na, DeviceSerial, Color, _deviceSerial, Description)
            PollSnmpDevice(IP, DeviceSnmpVersion, Community, DateTimeMasterFormat, CounterTotal, C_Color, ResourceStrings.GetString(82441016), ResourceStrings.GetString(82441460), ResourceStrings.GetString(82441421), ResourceStrings.GetString(82443392), _dh.Toner, _dh.Color_Yellow, DeviceSerial, Color, _deviceSerial, Description)

            ' If WriteXMLData throws, SaveInventoryReport is skipped. Because this handler catches
            ' every Exception, an SnmpException raised here is handled here and not by the outer
            ' handler.
            Try
                WriteXMLData(IP, DeviceSnmpVersion, Community, Color, DeviceSerial, Description, DateTimeHomologFormat)
                SaveInventoryReport(_deviceName, _deviceSerial, DateTimeHomologFormat, Color, DeviceSerial, Description, SystemName, SystemLocation, strEquipType, vSQLInstalacao, vSQLCorrentista, IP, DeviceInfo, FixedValue1, FixedValue2)

            Catch ex As Exception
                ' Each entry is framed by the same separator line before and after, with
                ' timestamped lines between, before GravaLogError writes the log.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            'Grava variaveis para Alert coletado do equipamento par par chave/valor em um string para ser utilizado
            Alertas = GetDeviceAlerts(IP, DeviceSnmpVersion, Community)
            'Grava variaveis para Eventos coletado do equipamento par par chave/valor em um string para ser utilizado
            Eventos = _deviceEvents.GetDeviceAlerts(IP, DeviceSnmpVersion, Community, Description, _deviceName, _deviceSerial, CounterTotal)
        Catch ex As SnmpException

            ' The outer handler also records the IP. On this path Alertas and Eventos are not
            ' reassigned, and _reportLines keeps whatever lines were added before the failure.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82380427))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & IP)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()
            ' Exceptions of other types thrown outside the inner block are not caught here and
            ' reach the caller.
            Exit Sub

        End Try

    End Sub
End Class
