' Polls one printer over SNMP through QueryValueText and QueryValueInt in three variants:
' detailed, basic and trace. All three clear _reportLines and _detailLines, read identity values
' and counters, and add one counter line per reading to _reportLines. Each variant then records
' toner and waste levels, either through _detailLines plus SaveSupplyLevel or through
' RecordSupplyLevels, fetches alerts and events, and finishes with WriteXMLData followed by
' SaveInventoryReport. Every query key, field separator, label and date pattern comes from
' ResourceStrings by numeric ID, so the output layout is set by those resources. _deviceName,
' _deviceSerial and _dh are read here but never assigned, so whatever they hold when a variant
' starts appears in its lines.
Partial Public Class GetData
#Region "Declarations"

#End Region

    ''' <summary>
    ''' Fullest non-trace variant: it writes eight counter lines and five supply entries, for black,
    ''' cyan, magenta, yellow and waste toner.
    ''' </summary>
    Private Sub CollectDetailedReport(ByVal host As String, ByVal community As String, ByVal version As String, ByVal flag As Boolean)

        ' Only SnmpSharpNet.SnmpException is caught at this level, so any other exception type
        ' raised outside the inner Try blocks leaves the method to the caller. An SnmpException
        ' raised inside an inner Try block is taken by that block's Exception handler, not by this
        ' one.
        Try
            Dim NumManufacture, DataHora, Colname As String
            Dim SupplyLevel, ColorCounter As Int32
            Dim ColCal_Remain, ColCord_Remain, Toner_Tank_Name, Dye_Color, DeviceDescr, PrinterType, PrinterColor, DataHoraEvento, ColorCode As String
            Dim TotalCounter As Int32
            ' The user and station names come from resource strings, not from the environment.
            ' They go only to SaveInventoryReport.
            Dim NomeUsuario As String = ResourceStrings.GetString(82443000)
            Dim NomeEstacao As String = ResourceStrings.GetString(82437233)
            ' DataHora and DataHoraEvento come from two separate Date.Now reads, each formatted
            ' with a different resource pattern. DataHora goes into every report and detail line,
            ' WriteXMLData and SaveInventoryReport. DataHoraEvento goes only to SaveSupplyLevel.
            DataHora = Format(Date.Now, ResourceStrings.GetString(82439080))
            DataHoraEvento = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' Clearing both lists first means they hold only this run's lines. If a later step
            ' throws, whatever was added before it stays in the lists.
            _reportLines.Clear()
            _detailLines.Clear()
            ' Every device read takes its query key from ResourceStrings, so changing what is read
            ' means changing the resource, not this call.
            DeviceDescr = QueryValueText(host, community, version, ResourceStrings.GetString(82386066))
            ' PrinterType is a fixed resource string, not a value read from the device.
            PrinterType = ResourceStrings.GetString(82433409)
            Dim PrinterMac As String = QueryValueText(host, community, version, ResourceStrings.GetString(82347510))
            Dim DeviceBrand As String = QueryValueText(host, community, version, ResourceStrings.GetString(82442456))
            PrinterColor = String.Empty
            ColorCode = QueryValueText(host, community, version, ResourceStrings.GetString(82442432))
            ' The first matching case wins. A code that matches none of them leaves PrinterColor
            ' empty, and that empty value is what SaveInventoryReport receives.
            Select Case ColorCode
                Case ResourceStrings.GetString(82437027)
                    PrinterColor = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    PrinterColor = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    PrinterColor = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    PrinterColor = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    PrinterColor = ResourceStrings.GetString(82436943)
            End Select
            NumManufacture = QueryValueText(host, community, version, ResourceStrings.GetString(82357710))
            Dim ModeloPrt As String = QueryValueText(host, community, version, ResourceStrings.GetString(82357666))
            Dim ProductCode As String = QueryValueText(host, community, version, ResourceStrings.GetString(82436163))
            Dim ProductInfo As String = QueryValueText(host, community, version, ResourceStrings.GetString(82436187))
            ' All counters are read before any line is built. An SnmpException from any of these
            ' reads therefore reaches the outer handler with _reportLines still empty.
            TotalCounter = QueryValueInt(host, community, version, ResourceStrings.GetString(82346648))
            Dim Counter2 As Int32 = QueryValueInt(host, community, version, ResourceStrings.GetString(82352634))
            ColorCounter = QueryValueInt(host, community, version, ResourceStrings.GetString(82352596))
            Dim Counter4 As Int32 = QueryValueInt(host, community, version, ResourceStrings.GetString(82352558))
            Dim Counter5 As Int32 = QueryValueInt(host, community, version, ResourceStrings.GetString(82346689))
            ' SumCounter adds two separate readings; for example, 1200 and 300 give 1500. The
            ' addition is done in Int32, so a sum above Int32.MaxValue raises OverflowException
            ' when integer checks are on, and the outer handler, which only takes SnmpException,
            ' does not catch it.
            Dim SumCounter As Int32 = QueryValueInt(host, community, version, ResourceStrings.GetString(82350994)) + QueryValueInt(host, community, version, ResourceStrings.GetString(82356658))
            Dim Counter7 As Int32 = QueryValueInt(host, community, version, ResourceStrings.GetString(82352505))
            Dim Counter8 As Int32 = QueryValueInt(host, community, version, ResourceStrings.GetString(82356101))

            ' Each report line joins name, serial, DataHora and NumManufacture with separator
            ' resource 82438990. A per-counter label resource then stands in place of the last
            ' separator, and the counter follows as text, so a TotalCounter of 5432 ends the line
            ' as "5432". The Add order sets the line order: total, Counter2, ColorCounter,
            ' Counter4, Counter5, Counter8, Counter7, SumCounter.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                   DataHora & ResourceStrings.GetString(82438990) & NumManufacture & ResourceStrings.GetString(82436922) &
                   TotalCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                   DataHora & ResourceStrings.GetString(82438990) & NumManufacture & ResourceStrings.GetString(82443894) &
                   Counter2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                   DataHora & ResourceStrings.GetString(82438990) & NumManufacture & ResourceStrings.GetString(82443870) &
                   ColorCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                   DataHora & ResourceStrings.GetString(82438990) & NumManufacture & ResourceStrings.GetString(82437526) &
                   Counter4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                   DataHora & ResourceStrings.GetString(82438990) & NumManufacture & ResourceStrings.GetString(82437538) &
                   Counter5)
            ' Counter8 is added before Counter7, so it comes first in _reportLines.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                   DataHora & ResourceStrings.GetString(82438990) & NumManufacture & ResourceStrings.GetString(82380239) &
                   Counter8)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                   DataHora & ResourceStrings.GetString(82438990) & NumManufacture & ResourceStrings.GetString(82390642) &
                   Counter7)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                   DataHora & ResourceStrings.GetString(82438990) & NumManufacture & ResourceStrings.GetString(82437485) &
                   SumCounter)

            ' Each of the five supply entries reads Colname and SupplyLevel from the device, adds
            ' one eleven-field line to _detailLines and calls SaveSupplyLevel with the same
            ' values. If any read or save throws, the entries already done stay recorded and
            ' saved, the later ones are skipped, and execution goes on to the alert step.
            Try
                'TONER
                ' Black
                Colname = QueryValueText(host, community, version, ResourceStrings.GetString(82351658))
                ' Both remain fields are always empty in this method, which leaves two empty
                ' fields between Colname and the tank name in every detail line.
                ColCal_Remain = String.Empty
                ColCord_Remain = String.Empty
                Toner_Tank_Name = _dh.Toner
                SupplyLevel = QueryValueInt(host, community, version, ResourceStrings.GetString(82346378))
                Dye_Color = _dh.Color_Black
                ' Black's detail line and its SaveSupplyLevel call carry TotalCounter. The cyan,
                ' magenta, yellow and waste entries below carry ColorCounter instead.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                       DataHora & ResourceStrings.GetString(82438990) & NumManufacture & ResourceStrings.GetString(82438990) &
                       TotalCounter & ResourceStrings.GetString(82438990) & Colname & ResourceStrings.GetString(82438990) &
                       ColCal_Remain & ResourceStrings.GetString(82438990) & ColCord_Remain & ResourceStrings.GetString(82438990) &
                       Toner_Tank_Name & ResourceStrings.GetString(82438990) & SupplyLevel & ResourceStrings.GetString(82438990) &
                       Dye_Color)
                ' Spl_Serial_Doc is passed through CStr, so SaveSupplyLevel receives it as text.
                ' The timestamp here is DataHoraEvento, not the DataHora used in the detail line.
                SaveSupplyLevel(_deviceName, _deviceSerial, DataHoraEvento, DeviceDescr, PrinterType, NumManufacture,
                     _dh.Toner, _dh.Color_Black, Colname, TotalCounter, CStr(_dh.Spl_Serial_Doc), SupplyLevel)
                ' Cyan
                Colname = QueryValueText(host, community, version, ResourceStrings.GetString(82351621))
                ColCal_Remain = String.Empty
                ColCord_Remain = String.Empty
                Toner_Tank_Name = _dh.Toner
                SupplyLevel = QueryValueInt(host, community, version, ResourceStrings.GetString(82353042))
                Dye_Color = _dh.Color_Cyan
                ' The only differences from the black entry are the name and level keys, the dye
                ' color, and ColorCounter in place of TotalCounter.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                       DataHora & ResourceStrings.GetString(82438990) & NumManufacture & ResourceStrings.GetString(82438990) &
                       ColorCounter & ResourceStrings.GetString(82438990) & Colname & ResourceStrings.GetString(82438990) &
                       ColCal_Remain & ResourceStrings.GetString(82438990) & ColCord_Remain & ResourceStrings.GetString(82438990) &
                       Toner_Tank_Name & ResourceStrings.GetString(82438990) & SupplyLevel & ResourceStrings.GetString(82438990) &
                       Dye_Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, DataHoraEvento, DeviceDescr, PrinterType, NumManufacture,
                     _dh.Toner, _dh.Color_Cyan, Colname, ColorCounter, CStr(_dh.Spl_Serial_Doc), SupplyLevel)
                ' Magenta
                Colname = QueryValueText(host, community, version, ResourceStrings.GetString(82352092))
                ColCal_Remain = String.Empty
                ColCord_Remain = String.Empty
                Toner_Tank_Name = _dh.Toner
                SupplyLevel = QueryValueInt(host, community, version, ResourceStrings.GetString(82353005))
                Dye_Color = _dh.Color_Magenta
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                       DataHora & ResourceStrings.GetString(82438990) & NumManufacture & ResourceStrings.GetString(82438990) &
                       ColorCounter & ResourceStrings.GetString(82438990) & Colname & ResourceStrings.GetString(82438990) &
                       ColCal_Remain & ResourceStrings.GetString(82438990) & ColCord_Remain & ResourceStrings.GetString(82438990) &
                       Toner_Tank_Name & ResourceStrings.GetString(82438990) & SupplyLevel & ResourceStrings.GetString(82438990) &
                       Dye_Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, DataHoraEvento, DeviceDescr, PrinterType, NumManufacture,
                     _dh.Toner, _dh.Color_Magenta, Colname, ColorCounter, CStr(_dh.Spl_Serial_Doc), SupplyLevel)
                ' Yellow
                Colname = QueryValueText(host, community, version, ResourceStrings.GetString(82352055))
                ColCal_Remain = String.Empty
                ColCord_Remain = String.Empty
                Toner_Tank_Name = _dh.Toner
                SupplyLevel = QueryValueInt(host, community, version, ResourceStrings.GetString(82352964))
                Dye_Color = _dh.Color_Yellow
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                       DataHora & ResourceStrings.GetString(82438990) & NumManufacture & ResourceStrings.GetString(82438990) &
                       ColorCounter & ResourceStrings.GetString(82438990) & Colname & ResourceStrings.GetString(82438990) &
                       ColCal_Remain & ResourceStrings.GetString(82438990) & ColCord_Remain & ResourceStrings.GetString(82438990) &
                       Toner_Tank_Name & ResourceStrings.GetString(82438990) & SupplyLevel & ResourceStrings.GetString(82438990) &
                       Dye_Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, DataHoraEvento, DeviceDescr, PrinterType, NumManufacture,
                     _dh.Toner, _dh.Color_Yellow, Colname, ColorCounter, CStr(_dh.Spl_Serial_Doc), SupplyLevel)
                ' Waste Toner
                Colname = QueryValueText(host, community, version, ResourceStrings.GetString(82442279))
                ColCal_Remain = String.Empty
                ColCord_Remain = String.Empty
                ' Unlike the four toner entries, the waste entry takes _dh.Waste_Toner as its tank
                ' name.
                Toner_Tank_Name = _dh.Waste_Toner
                SupplyLevel = QueryValueInt(host, community, version, ResourceStrings.GetString(82442715))
                ' The waste entry's dye color is _dh.Color_Na rather than one of the four toner
                ' colors.
                Dye_Color = _dh.Color_Na
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                       DataHora & ResourceStrings.GetString(82438990) & NumManufacture & ResourceStrings.GetString(82438990) &
                       ColorCounter & ResourceStrings.GetString(82438990) & Colname & ResourceStrings.GetString(82438990) &
                       ColCal_Remain & ResourceStrings.GetString(82438990) & ColCord_Remain & ResourceStrings.GetString(82438990) &
                       Toner_Tank_Name & ResourceStrings.GetString(82438990) & SupplyLevel & ResourceStrings.GetString(82438990) &
                       Dye_Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, DataHoraEvento, DeviceDescr, PrinterType, NumManufacture,
                     _dh.Waste_Toner, _dh.Color_Na, Colname, ColorCounter, CStr(_dh.Spl_Serial_Doc), SupplyLevel)

            Catch clex As Exception
                ' Every error block in this class has the same shape: an opening bracket line, a
                ' timestamped fixed message, a timestamped host, a timestamped exception message,
                ' a closing bracket, and then GravaLogError. Each timestamp comes from a fresh
                ' Date.Now read, so it shows when the error happened rather than DataHora.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82352806))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & clex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' This step runs even when the supply block failed, because that handler does not
            ' return. Alertas holds this class's own GetDeviceAlerts result. Eventos comes from
            ' _deviceEvents, which is also given NumManufacture, the device name, the serial and
            ' TotalCounter.
            Alertas = GetDeviceAlerts(host, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, version, NumManufacture, _deviceName, _deviceSerial, TotalCounter)

            ' XML is written before the device data, inside one Try. If WriteXMLData throws,
            ' SaveInventoryReport is skipped for this run and only the error block is logged.
            Try
                WriteXMLData(host, community, version, PrinterType, DeviceDescr, NumManufacture, DataHora)
                SaveInventoryReport(_deviceName, _deviceSerial, DataHora, PrinterType, DeviceDescr, NumManufacture, ModeloPrt, DeviceBrand, PrinterColor, ProductCode, ProductInfo, host, PrinterMac, NomeUsuario, NomeEstacao)

            Catch clex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' Unlike the supply error block, this block logs no host line, only the fixed
                ' message and the exception text.
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & clex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch SNexp As SnmpSharpNet.SnmpException
            ' An SNMP failure that reaches this point ends the run. Any report lines already added
            ' stay in _reportLines, and the alert, XML and inventory steps are not attempted.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82352734))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & SNexp.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same flow as CollectDetailedReport with fewer readings. It writes six counter
    ''' lines, with no Counter2 or ColorCounter, and supply entries only for black and cyan. Its
    ''' identity reads, color table, alert, XML and inventory steps and error handling match the
    ''' detailed variant.
    ''' </summary>
    Private Sub CollectBasicReport(ByVal host As String, ByVal community As String, ByVal version As String, ByVal flag As Boolean)

        ' As in the detailed variant, only SnmpException is caught here. Other exception types
        ' raised outside the inner Try blocks go to the caller.
        Try
            Dim NumManufacture, DataHora, PrinterColor As String
            Dim TotalCounter As Int32
            Dim ColorCode, Colname As String
            Dim SupplyLevel As Int32
            Dim DeviceDescr, PrinterType, ColCal_Remain, ColCord_Remain, Toner_Tank_Name, Dye_Color, DataHoraEvento As String
            Dim NomeUsuario As String = ResourceStrings.GetString(82443000)
            Dim NomeEstacao As String = ResourceStrings.GetString(82437233)
            DataHora = Format(Date.Now, ResourceStrings.GetString(82439080))
            DataHoraEvento = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' Both lists are reset first, so a basic run never carries lines left over from an
            ' earlier detailed or trace run.
            _reportLines.Clear()
            _detailLines.Clear()
            DeviceDescr = QueryValueText(host, community, version, ResourceStrings.GetString(82386066))
            PrinterType = ResourceStrings.GetString(82433409)
            Dim PrinterMac As String = QueryValueText(host, community, version, ResourceStrings.GetString(82347510))
            Dim DeviceBrand As String = QueryValueText(host, community, version, ResourceStrings.GetString(82442456))
            PrinterColor = String.Empty
            ColorCode = QueryValueText(host, community, version, ResourceStrings.GetString(82442432))
            ' This five-case table matches the one in the other two variants. A new code has to be
            ' added to all three to map the same way everywhere.
            Select Case ColorCode
                Case ResourceStrings.GetString(82437027)
                    PrinterColor = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    PrinterColor = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    PrinterColor = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    PrinterColor = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    PrinterColor = ResourceStrings.GetString(82436943)
            End Select
            NumManufacture = QueryValueText(host, community, version, ResourceStrings.GetString(82357710))
            Dim ModeloPrt As String = QueryValueText(host, community, version, ResourceStrings.GetString(82357666))
            Dim ProductCode As String = QueryValueText(host, community, version, ResourceStrings.GetString(82436163))
            Dim ProductInfo As String = QueryValueText(host, community, version, ResourceStrings.GetString(82436187))
            TotalCounter = QueryValueInt(host, community, version, ResourceStrings.GetString(82346648))
            Dim Counter4 As Int32 = QueryValueInt(host, community, version, ResourceStrings.GetString(82352558))
            Dim Counter5 As Int32 = QueryValueInt(host, community, version, ResourceStrings.GetString(82346689))
            ' The two summed readings use the same keys as the detailed variant, so the same Int32
            ' addition applies: 1200 plus 300 gives 1500.
            Dim SumCounter As Int32 = QueryValueInt(host, community, version, ResourceStrings.GetString(82350994)) + QueryValueInt(host, community, version, ResourceStrings.GetString(82356658))
            Dim Counter7 As Int32 = QueryValueInt(host, community, version, ResourceStrings.GetString(82352505))
            Dim Counter8 As Int32 = QueryValueInt(host, community, version, ResourceStrings.GetString(82356101))

            ' Six lines in this order: total, Counter4, Counter5, Counter8, Counter7, SumCounter.
            ' Each uses the same label resource that counter gets in the detailed variant.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                   DataHora & ResourceStrings.GetString(82438990) & NumManufacture & ResourceStrings.GetString(82436922) &
                   TotalCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                   DataHora & ResourceStrings.GetString(82438990) & NumManufacture & ResourceStrings.GetString(82437526) &
                   Counter4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                   DataHora & ResourceStrings.GetString(82438990) & NumManufacture & ResourceStrings.GetString(82437538) &
                   Counter5)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                   DataHora & ResourceStrings.GetString(82438990) & NumManufacture & ResourceStrings.GetString(82380239) &
                   Counter8)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                   DataHora & ResourceStrings.GetString(82438990) & NumManufacture & ResourceStrings.GetString(82390642) &
                   Counter7)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                   DataHora & ResourceStrings.GetString(82438990) & NumManufacture & ResourceStrings.GetString(82437485) &
                   SumCounter)
            ' If either supply entry throws, any entry already added to _detailLines and saved
            ' stays, and the run continues to the alert step.
            Try
                'TONER
                'Black
                Colname = QueryValueText(host, community, version, ResourceStrings.GetString(82351658))
                ColCal_Remain = String.Empty
                ColCord_Remain = String.Empty
                Toner_Tank_Name = _dh.Toner
                SupplyLevel = QueryValueInt(host, community, version, ResourceStrings.GetString(82346378))
                Dye_Color = _dh.Color_Black
                ' Black carries TotalCounter here, the same as in the detailed variant.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                       DataHora & ResourceStrings.GetString(82438990) & NumManufacture & ResourceStrings.GetString(82438990) &
                       TotalCounter & ResourceStrings.GetString(82438990) & Colname & ResourceStrings.GetString(82438990) &
                       ColCal_Remain & ResourceStrings.GetString(82438990) & ColCord_Remain & ResourceStrings.GetString(82438990) &
                       Toner_Tank_Name & ResourceStrings.GetString(82438990) & SupplyLevel & ResourceStrings.GetString(82438990) &
                       Dye_Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, DataHoraEvento, DeviceDescr, PrinterType, NumManufacture,
                     _dh.Toner, _dh.Color_Black, Colname, TotalCounter, CStr(_dh.Spl_Serial_Doc), SupplyLevel)
                ' Cyan
                Colname = QueryValueText(host, community, version, ResourceStrings.GetString(82351621))
                ColCal_Remain = String.Empty
                ColCord_Remain = String.Empty
                Toner_Tank_Name = _dh.Toner
                SupplyLevel = QueryValueInt(host, community, version, ResourceStrings.GetString(82353042))
                Dye_Color = _dh.Color_Cyan
                ' Cyan carries TotalCounter in both its detail line and its SaveSupplyLevel call,
                ' where the detailed variant passes ColorCounter. No color counter is read in this
                ' method.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                       DataHora & ResourceStrings.GetString(82438990) & NumManufacture & ResourceStrings.GetString(82438990) &
                       TotalCounter & ResourceStrings.GetString(82438990) & Colname & ResourceStrings.GetString(82438990) &
                       ColCal_Remain & ResourceStrings.GetString(82438990) & ColCord_Remain & ResourceStrings.GetString(82438990) &
                       Toner_Tank_Name & ResourceStrings.GetString(82438990) & SupplyLevel & ResourceStrings.GetString(82438990) &
                       Dye_Color)
                SaveSupplyLevel(_deviceName, _deviceSerial, DataHoraEvento, DeviceDescr, PrinterType, NumManufacture,
                     _dh.Toner, _dh.Color_Cyan, Colname, TotalCounter, CStr(_dh.Spl_Serial_Doc), SupplyLevel)

            Catch clex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82352806))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & clex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' As in the detailed variant, alerts and events are fetched even if the supply block
            ' failed.
            Alertas = GetDeviceAlerts(host, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, version, NumManufacture, _deviceName, _deviceSerial, TotalCounter)

            Try
                WriteXMLData(host, community, version, PrinterType, DeviceDescr, NumManufacture, DataHora)
                SaveInventoryReport(_deviceName, _deviceSerial, DataHora, PrinterType, DeviceDescr, NumManufacture, ModeloPrt, DeviceBrand, PrinterColor, ProductCode, ProductInfo, host, PrinterMac, NomeUsuario, NomeEstacao)

            Catch clex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' The fixed message and the missing host line match the XML and inventory handler
                ' of the detailed variant.
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & clex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch SNexp As SnmpSharpNet.SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82352734))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & SNexp.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Trace variant: it writes a _logger.TraceLog marker between stages and reads more counters,
    ''' giving eleven report lines. Supply levels go through one RecordSupplyLevels call per supply
    ''' instead of detail lines built here. It also sets DeviceHomolog, which the other two variants
    ''' do not touch.
    ''' </summary>
    Private Sub CollectTraceReport(ByVal host As String, ByVal community As String, ByVal version As String, ByVal flag As Boolean)

        Try

            ' Every TraceLog call in this method passes resource 82356063 as its first argument,
            ' and the second argument marks the stage reached. The last marker in the log
            ' therefore shows how far a failed run got.
            _logger.TraceLog(ResourceStrings.GetString(82356063), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' Nothing in this method adds to _detailLines, so clearing it leaves it empty for the
            ' rest of the run unless RecordSupplyLevels fills it.
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82356063), ResourceStrings.GetString(82379712))

            Dim NumManufacture, DataHora As String
            Dim PrinterType As String = ResourceStrings.GetString(82433409)
            ' DeviceDescr is set from the same resource used as the TraceLog first argument rather
            ' than read from the device. That fixed string is what WriteXMLData,
            ' SaveInventoryReport and every RecordSupplyLevels call receive.
            Dim DeviceDescr As String = ResourceStrings.GetString(82356063)
            NumManufacture = QueryValueText(host, community, version, ResourceStrings.GetString(82357710))
            Dim TotalCounter, ColorCounter As Int32
            Dim PrinterColor, DataHoraEvento, ColorCode As String
            ' The MAC address is read with key 82439233, which differs from the key the other two
            ' variants use.
            Dim PrinterMac As String = QueryValueText(host, community, version, ResourceStrings.GetString(82439233))
            Dim DeviceBrand As String = QueryValueText(host, community, version, ResourceStrings.GetString(82442456))
            ' The raw text has every occurrence of resource 82412121 removed and is then passed
            ' through HexToString. The other variants store ProductCode and ProductInfo as read.
            Dim ProductCode As String = HexToString(QueryValueText(host, community, version, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim ProductInfo As String = HexToString(QueryValueText(host, community, version, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim ModeloPrt As String = QueryValueText(host, community, version, ResourceStrings.GetString(82357666))
            ' The timestamps are taken after the identity reads here, whereas the other variants
            ' take them before any device read.
            DataHora = Format(Date.Now, ResourceStrings.GetString(82439080))
            DataHoraEvento = Format(Date.Now, ResourceStrings.GetString(82413824))
            Dim NomeUsuario As String = ResourceStrings.GetString(82443000)
            Dim NomeEstacao As String = ResourceStrings.GetString(82437233)
            _logger.TraceLog(ResourceStrings.GetString(82356063), ResourceStrings.GetString(82379703))
            TotalCounter = QueryValueInt(host, community, version, ResourceStrings.GetString(82346648))
            Dim Counter2 As Int32 = QueryValueInt(host, community, version, ResourceStrings.GetString(82352634))
            ColorCounter = QueryValueInt(host, community, version, ResourceStrings.GetString(82352596))
            Dim Counter5 As Int32 = QueryValueInt(host, community, version, ResourceStrings.GetString(82346689))
            Dim Counter4 As Int32 = QueryValueInt(host, community, version, ResourceStrings.GetString(82352558))
            ' Counter6 is read only in this variant and gets its own report line.
            Dim Counter6 As Int32 = QueryValueInt(host, community, version, ResourceStrings.GetString(82352349))
            ' SumCounter adds two keys that differ from the pair summed in the other variants,
            ' using the same Int32 addition.
            Dim SumCounter As Int32 = QueryValueInt(host, community, version, ResourceStrings.GetString(82355381)) + QueryValueInt(host, community, version, ResourceStrings.GetString(82355342))
            Dim Counter7 As Int32 = QueryValueInt(host, community, version, ResourceStrings.GetString(82352505))
            Dim Counter9 As Int32 = QueryValueInt(host, community, version, ResourceStrings.GetString(82355291))
            Dim Counter10 As Int32 = QueryValueInt(host, community, version, ResourceStrings.GetString(82355253))
            Dim Counter11 As Int32 = QueryValueInt(host, community, version, ResourceStrings.GetString(82352467))
            _logger.TraceLog(ResourceStrings.GetString(82356063), ResourceStrings.GetString(82379679))
            PrinterColor = String.Empty
            ColorCode = QueryValueText(host, community, version, ResourceStrings.GetString(82442432))
            Select Case ColorCode
                Case ResourceStrings.GetString(82437027)
                    PrinterColor = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    PrinterColor = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    PrinterColor = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    PrinterColor = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    PrinterColor = ResourceStrings.GetString(82436943)
            End Select

            ' Eleven lines in this order: total, ColorCounter, Counter2, Counter4, Counter5,
            ' Counter6, Counter7, Counter9, Counter10, Counter11, SumCounter. ColorCounter comes
            ' before Counter2 here, the reverse of the detailed variant.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                   DataHora & ResourceStrings.GetString(82438990) & NumManufacture & ResourceStrings.GetString(82436922) &
                   TotalCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                   DataHora & ResourceStrings.GetString(82438990) & NumManufacture & ResourceStrings.GetString(82443870) &
                   ColorCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                   DataHora & ResourceStrings.GetString(82438990) & NumManufacture & ResourceStrings.GetString(82443894) &
                   Counter2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                   DataHora & ResourceStrings.GetString(82438990) & NumManufacture & ResourceStrings.GetString(82437526) &
                   Counter4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                   DataHora & ResourceStrings.GetString(82438990) & NumManufacture & ResourceStrings.GetString(82437538) &
                   Counter5)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                   DataHora & ResourceStrings.GetString(82438990) & NumManufacture & ResourceStrings.GetString(82437499) &
                   Counter6)
            ' In this variant Counter7 is paired with label 82380239, which follows Counter8 in
            ' the other variants. Counter11, below, gets 82390642, which follows Counter7 there.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                   DataHora & ResourceStrings.GetString(82438990) & NumManufacture & ResourceStrings.GetString(82380239) &
                   Counter7)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                   DataHora & ResourceStrings.GetString(82438990) & NumManufacture & ResourceStrings.GetString(82380222) &
                   Counter9)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                   DataHora & ResourceStrings.GetString(82438990) & NumManufacture & ResourceStrings.GetString(82380196) &
                   Counter10)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                   DataHora & ResourceStrings.GetString(82438990) & NumManufacture & ResourceStrings.GetString(82390642) &
                   Counter11)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) &
                   DataHora & ResourceStrings.GetString(82438990) & NumManufacture & ResourceStrings.GetString(82437485) &
                   SumCounter)
            _logger.TraceLog(ResourceStrings.GetString(82356063), ResourceStrings.GetString(82379655))
            ' TONER
            RecordSupplyLevels(host, community, version, DataHoraEvento, TotalCounter, ColorCounter, ResourceStrings.GetString(82351658), ResourceStrings.GetString(82346378), ResourceStrings.GetString(82346378), _dh.Toner, _dh.Color_Black, DeviceDescr, PrinterType, _deviceSerial, NumManufacture)
            RecordSupplyLevels(host, community, version, DataHoraEvento, TotalCounter, ColorCounter, ResourceStrings.GetString(82351621), ResourceStrings.GetString(82353042), ResourceStrings.GetString(82353042), _dh.Toner, _dh.Color_Cyan, DeviceDescr, PrinterType, _deviceSerial, NumManufacture)
            RecordSupplyLevels(host, community, version, DataHoraEvento, TotalCounter, ColorCounter, ResourceStrings.GetString(82352092), ResourceStrings.GetString(82353005), ResourceStrings.GetString(82353005), _dh.Toner, _dh.Color_Magenta, DeviceDescr, PrinterType, _deviceSerial, NumManufacture)
            RecordSupplyLevels(host, community, version, DataHoraEvento, TotalCounter, ColorCounter, ResourceStrings.GetString(82352055), ResourceStrings.GetString(82352964), ResourceStrings.GetString(82352964), _dh.Toner, _dh.Color_Yellow, DeviceDescr, PrinterType, _deviceSerial, NumManufacture)
            ' Waste toner is recorded with _dh.Waste_Toner and _dh.Color_Na, and with level keys
            ' 82442745 and 82442715.
            RecordSupplyLevels(host, community, version, DataHoraEvento, TotalCounter, ColorCounter, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, DeviceDescr, PrinterType, _deviceSerial, NumManufacture)

            ' This runs only if every RecordSupplyLevels call returned normally.
            Alertas = GetDeviceAlerts(host, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, version, NumManufacture, _deviceName, _deviceSerial, TotalCounter)

            Try
                ' As in the other variants, a throw from WriteXMLData skips SaveInventoryReport,
                ' and the failure goes to _errorLog without a host line.
                WriteXMLData(host, community, version, PrinterType, DeviceDescr, NumManufacture, DataHora)
                SaveInventoryReport(_deviceName, _deviceSerial, DataHora, PrinterType, DeviceDescr, NumManufacture, ModeloPrt, DeviceBrand, PrinterColor, ProductCode, ProductInfo, host, PrinterMac, NomeUsuario, NomeEstacao)

            Catch clex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & clex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch SNexp As SnmpSharpNet.SnmpException
            ' In this variant an SNMP failure goes to _logger.TraceLog under a different category
            ' resource, with the exception message appended. Nothing is added to _errorLog and
            ' GravaLogError is not called.
            _logger.TraceLog(ResourceStrings.GetString(82428919), ResourceStrings.GetString(82379631) & SNexp.Message)
        End Try
    End Sub

End Class
