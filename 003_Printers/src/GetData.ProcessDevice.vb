' Polls one printer over SNMP and turns its readings into report lines, per-supply detail lines,
' stored supply levels, alerts, events, an XML dump and an inventory record. ProcessDevice reads
' identity data and counters first, then handles each of the five supplies in its own Try block,
' then fetches alerts and events, and finally writes the XML and inventory output. It shares state
' with the rest of the class: _reportLines and _detailLines are emptied and refilled on every
' call, _deviceName, _deviceSerial and _dh supply the labels, and _errorLog collects lines before
' GravaLogError is called. Failures are handled at three levels: a supply failure is dropped
' silently, an output failure is logged, and an SnmpException raised outside those blocks ends the
' call with a logged entry.
Partial Public Class GetData

#Region "Variaveis Privadas"

#End Region

#Region "Variaveis Publicas"

#End Region

#Region "Metodos Privados"

    ''' <summary>
    ''' Every query passes the same address, community and version, so all readings in one call come
    ''' from one device. An exception other than SnmpException raised outside the inner Try blocks,
    ''' such as one from the counter reads, is not logged here and reaches the caller.
    ''' </summary>
    Private Sub ProcessDevice(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String, ByVal enabled As Boolean)

        Try

            Dim ID_impressora As String
            Dim DataLog As String
            Dim ContadorGeral As Integer
            Dim ContadorColor As Integer

            Dim InfoImpressora As String
            Dim ClasseGrafico As String     'Classe do Grafico
            Dim TipoCor As String           'Tipo de cor
            Dim DataOK As String

            Dim ContadorTotal As Integer

            Dim CodigoCor As String
            Dim InfoBaseFun01, InfoBaseFun02, InfoBaseFun04 As String
            Dim PercentCyan As Integer

            Dim InfoBaseFun05, InfoBaseFun06, InfoBaseFun07, InfoBaseFun08 As String
            Dim PercentMagenta As Integer

            Dim InfoBaseFun09, InfoBaseFun10, InfoBaseFun11, InfoBaseFun12 As String
            Dim PercentAmarelo As Integer

            Dim InfoBaseFun13, InfoBaseFun14, InfoBaseFun15, InfoBaseFun16 As String
            Dim PercentPreto As Integer

            Dim InfoBaseFun17, InfoBaseFun18, InfoBaseFun19, InfoBaseFun20 As String
            Dim PercentWaste As Integer

            Dim InfoBaseFun21 As String

            Dim SoftwareVersion As String
            Dim WebVersion As String

            ' Both version strings come from resources rather than from the device, and they are
            ' used only in the inventory record.
            SoftwareVersion = ResourceStrings.GetString(82443000)
            WebVersion = ResourceStrings.GetString(82437233)

            ' DataLog and DataOK are two formats of the current time, taken by separate
            ' DateTime.Now calls. DataLog stamps the report, detail, XML and inventory output,
            ' while DataOK is passed only to SaveSupplyLevel.
            DataLog = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            DataOK = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            'Limpa as variaveis
            _reportLines.Clear()
            ' Both lists are emptied before any query. If the first SNMP read fails, they stay
            ' empty instead of still holding lines from an earlier call.
            _detailLines.Clear()

            ' InfoImpressora is read once and reused by every SaveSupplyLevel call, by the XML
            ' dump and by the inventory record.
            InfoImpressora = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82386066))

            ClasseGrafico = ResourceStrings.GetString(82326873)

            Dim TypePrintColor As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82333059))
            Dim TypePrintMonochrome As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))

            ' TipoCor starts empty, so a colour code that matches none of the five cases below
            ' reaches the inventory record as an empty string.
            TipoCor = String.Empty

            CodigoCor = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))

            ' The raw device reply is compared as a string against each resource value. Only an
            ' exact match sets TipoCor, and only the first matching case runs.
            Select Case CodigoCor

                Case ResourceStrings.GetString(82437027) : TipoCor = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019) : TipoCor = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011) : TipoCor = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003) : TipoCor = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995) : TipoCor = ResourceStrings.GetString(82436943)

            End Select

            ID_impressora = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82390088))

            Dim PagesPerMinute As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82329601))

            ' Every occurrence of a resource separator is stripped from the reply before
            ' HexToString converts it. hexString2 below is built the same way from a different
            ' query, and both values go only to SaveInventoryReport.
            Dim hexString1 As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436163)).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

            Dim hexString2 As String = HexToString(QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439233)).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

            ContadorGeral = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82327039))

            'Contador do colorido
            ContadorColor = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82327372))
            ' Each QueryValueInt call is a separate SNMP request, and the four colour counters are
            ' summed into one total.
            ContadorColor += QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82327332))
            ContadorColor += QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82331366))
            ' The black count is derived, not read: a general counter of 1000 with a colour sum of
            ' 300 gives ContadorPreto = 700. Nothing clamps the result, so a colour sum above the
            ' general counter makes it negative.
            ContadorColor += QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82331326))

            'Contador Preto
            Dim ContadorPreto As Integer = ContadorGeral - ContadorColor

            Dim ContadorScanner As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82326957))

            Dim ContadorCopia As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82326999))

            ' ContadorTotal adds three counters of its own and does not depend on ContadorGeral or
            ' the colour sum.
            ContadorTotal = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82331286))

            ContadorTotal += QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82333306))

            ContadorTotal += QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82326915))

            ' All six report lines share one prefix of name, serial, DataLog and printer ID,
            ' joined by the same separator resource. Only the label resource and the counter that
            ' follows it differ, and _reportLines keeps them in this order.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataLog & ResourceStrings.GetString(82438990) & ID_impressora & ResourceStrings.GetString(82436922) & ContadorGeral)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataLog & ResourceStrings.GetString(82438990) & ID_impressora & ResourceStrings.GetString(82443870) & ContadorPreto)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataLog & ResourceStrings.GetString(82438990) & ID_impressora & ResourceStrings.GetString(82443894) & ContadorColor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataLog & ResourceStrings.GetString(82438990) & ID_impressora & ResourceStrings.GetString(82437538) & ContadorCopia)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataLog & ResourceStrings.GetString(82438990) & ID_impressora & ResourceStrings.GetString(82437526) & ContadorScanner)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataLog & ResourceStrings.GetString(82438990) & ID_impressora & ResourceStrings.GetString(82437485) & ContadorTotal)

            ' Each supply runs in its own Try with an empty Catch. A failed query, a save error or
            ' a bad ratio skips only that supply's detail line and save, while the other supplies,
            ' the alerts and the output still run and nothing is logged.
            Try

                InfoBaseFun01 = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442369))

                InfoBaseFun02 = String.Empty

                Dim InfoBaseFun03 As String = String.Empty

                ' The supply type comes from _dh, while InfoBaseFun02 and InfoBaseFun03 are left
                ' empty so that the field positions in the detail line stay fixed.
                InfoBaseFun04 = _dh.Toner

                Dim NivelCyan As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442309))
                ' The division is done in floating point before CInt, which rounds ties to even.
                ' Level 450 of capacity 600 gives 75, and level 1 of 40 gives 2.5, which rounds to
                ' 2. A capacity of 0 yields NaN or Infinity, so CInt throws and the Catch drops
                ' the whole cyan entry, detail line included.
                Dim CapacidadeCyan As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442339))

                'Valor em percentagem do toner Cyan
                PercentCyan = CInt(NivelCyan / CapacidadeCyan * 100)

                InfoBaseFun05 = _dh.Color_Cyan

                ' The line is added before SaveSupplyLevel runs, so it stays in _detailLines
                ' even if saving this reading throws.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataLog & ResourceStrings.GetString(82438990) & ID_impressora & ResourceStrings.GetString(82438990) & ContadorGeral & ResourceStrings.GetString(82438990) & InfoBaseFun01 & ResourceStrings.GetString(82438990) & InfoBaseFun02 & ResourceStrings.GetString(82438990) & InfoBaseFun03 & ResourceStrings.GetString(82438990) & InfoBaseFun04 & ResourceStrings.GetString(82438990) & PercentCyan & ResourceStrings.GetString(82438990) & InfoBaseFun05)

                ' The arguments follow SaveSupplyLevel's own order, not the detail line's order:
                ' supply type and colour come before the reading text, then the general counter,
                ' the empty field and the percentage.
                SaveSupplyLevel(_deviceName, _deviceSerial, DataOK, InfoImpressora, ClasseGrafico, ID_impressora, InfoBaseFun04, InfoBaseFun05, InfoBaseFun01, ContadorGeral, InfoBaseFun02, PercentCyan)

            Catch

            End Try

            Try

                InfoBaseFun06 = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442279))

                InfoBaseFun07 = String.Empty

                ' InfoVazio fills the same empty position that InfoBaseFun03 fills in the cyan
                ' line, which keeps every detail line at eleven fields.
                Dim InfoVazio As String = String.Empty

                InfoBaseFun08 = _dh.Toner

                Dim NivelMagenta As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442715))
                ' Magenta uses the same level-to-capacity ratio. A level of 0 gives 0 percent, and
                ' a negative level gives a negative percentage, because the result is not clamped
                ' to 0 through 100.
                Dim CapacidadeMagenta As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442745))

                'Valor em percentagem do toner Magenta
                PercentMagenta = CInt(NivelMagenta / CapacidadeMagenta * 100)

                InfoBaseFun09 = _dh.Color_Magenta

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataLog & ResourceStrings.GetString(82438990) & ID_impressora & ResourceStrings.GetString(82438990) & ContadorGeral & ResourceStrings.GetString(82438990) & InfoBaseFun06 & ResourceStrings.GetString(82438990) & InfoBaseFun07 & ResourceStrings.GetString(82438990) & InfoVazio & ResourceStrings.GetString(82438990) & InfoBaseFun08 & ResourceStrings.GetString(82438990) & PercentMagenta & ResourceStrings.GetString(82438990) & InfoBaseFun09)

                SaveSupplyLevel(_deviceName, _deviceSerial, DataOK, InfoImpressora, ClasseGrafico, ID_impressora, InfoBaseFun08, InfoBaseFun09, InfoBaseFun06, ContadorGeral, InfoBaseFun07, PercentMagenta)

            Catch

            End Try

            Try

                InfoBaseFun10 = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82437954))

                InfoBaseFun11 = String.Empty

                Dim InfoVazio As String = String.Empty

                InfoBaseFun12 = _dh.Toner

                Dim NivelAmarelo As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82437894))
                ' Yellow follows the magenta pattern, so a zero capacity here skips only the
                ' yellow entry.
                Dim CapacidadeAmarelo As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82437924))

                'Valor em percentagem do toner amarelo
                PercentAmarelo = CInt(NivelAmarelo / CapacidadeAmarelo * 100)

                InfoBaseFun13 = _dh.Color_Yellow

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataLog & ResourceStrings.GetString(82438990) & ID_impressora & ResourceStrings.GetString(82438990) & ContadorGeral & ResourceStrings.GetString(82438990) & InfoBaseFun10 & ResourceStrings.GetString(82438990) & InfoBaseFun11 & ResourceStrings.GetString(82438990) & InfoVazio & ResourceStrings.GetString(82438990) & InfoBaseFun12 & ResourceStrings.GetString(82438990) & PercentAmarelo & ResourceStrings.GetString(82438990) & InfoBaseFun13)

                SaveSupplyLevel(_deviceName, _deviceSerial, DataOK, InfoImpressora, ClasseGrafico, ID_impressora, InfoBaseFun12, InfoBaseFun13, InfoBaseFun10, ContadorGeral, InfoBaseFun11, PercentAmarelo)

            Catch

            End Try

            Try

                InfoBaseFun14 = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442932))

                InfoBaseFun15 = String.Empty

                Dim InfoVazio As String = String.Empty

                InfoBaseFun16 = _dh.Toner

                Dim NivelPreto As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442856))
                ' Black uses the same ratio. Its percentage is independent of ContadorPreto, which
                ' is a page count and not a supply level.
                Dim CapacidadePreto As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442902))

                'Valor em percentagem do toner preto
                PercentPreto = CInt(NivelPreto / CapacidadePreto * 100)

                InfoBaseFun17 = _dh.Color_Black

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataLog & ResourceStrings.GetString(82438990) & ID_impressora & ResourceStrings.GetString(82438990) & ContadorGeral & ResourceStrings.GetString(82438990) & InfoBaseFun14 & ResourceStrings.GetString(82438990) & InfoBaseFun15 & ResourceStrings.GetString(82438990) & InfoVazio & ResourceStrings.GetString(82438990) & InfoBaseFun16 & ResourceStrings.GetString(82438990) & PercentPreto & ResourceStrings.GetString(82438990) & InfoBaseFun17)

                SaveSupplyLevel(_deviceName, _deviceSerial, DataOK, InfoImpressora, ClasseGrafico, ID_impressora, InfoBaseFun16, InfoBaseFun17, InfoBaseFun14, ContadorGeral, InfoBaseFun15, PercentPreto)

            Catch

            End Try

            Try

                InfoBaseFun18 = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442826))

                InfoBaseFun19 = String.Empty

                Dim InfoVazio As String = String.Empty

                ' Unlike the four toners, the waste percentage is taken straight from one integer
                ' query with no division. It cannot fail on a zero capacity and is stored exactly
                ' as the device reports it, with the waste type and _dh.Color_Na as its labels.
                InfoBaseFun20 = _dh.Waste_Toner

                'Valor em percentagem do Waste Toner
                PercentWaste = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82443236))

                InfoBaseFun21 = _dh.Color_Na

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DataLog & ResourceStrings.GetString(82438990) & ID_impressora & ResourceStrings.GetString(82438990) & ContadorGeral & ResourceStrings.GetString(82438990) & InfoBaseFun18 & ResourceStrings.GetString(82438990) & InfoBaseFun19 & ResourceStrings.GetString(82438990) & InfoVazio & ResourceStrings.GetString(82438990) & InfoBaseFun20 & ResourceStrings.GetString(82438990) & PercentWaste & ResourceStrings.GetString(82438990) & InfoBaseFun21)

                SaveSupplyLevel(_deviceName, _deviceSerial, DataOK, InfoImpressora, ClasseGrafico, ID_impressora, InfoBaseFun20, InfoBaseFun21, InfoBaseFun18, ContadorGeral, InfoBaseFun19, PercentWaste)

            Catch

            End Try

            ' Alerts and events are fetched outside any inner Try, so an SnmpException here skips
            ' the XML and inventory output and goes to the outer handler. Eventos also receives
            ' the printer ID, name, serial and general counter, which lets its results be tied to
            ' this device.
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)

            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, ID_impressora, _deviceName, _deviceSerial, ContadorGeral)

            Try

                'Grava em XML
                WriteXMLData(ipAddress, community, snmpVersion, ClasseGrafico, InfoImpressora, ID_impressora, DataLog)
                ' SaveInventoryReport runs only if WriteXMLData returns normally, and an exception
                ' from either call lands in the Catch below.
                SaveInventoryReport(_deviceName, _deviceSerial, DataLog, ClasseGrafico, InfoImpressora, ID_impressora, PagesPerMinute, TypePrintMonochrome, TipoCor, hexString1, hexString2, ipAddress, TypePrintColor, SoftwareVersion, WebVersion)

            Catch ex As Exception

                ' The entry is framed by the same resource line at its start and end. The two
                ' middle lines are stamped in the DataLog format, and the exception message is
                ' appended to the second of them.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                'Escreve no Log
                GravaLogError()

            End Try

        Catch excep As SnmpSharpNet.SnmpException

            ' The SNMP failure entry has five lines, one more than the output failure entry,
            ' because it also records the address that failed. GravaLogError is called only after
            ' the whole entry has been added.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82326791))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & excep.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            'Escreve no Log
            GravaLogError()

        End Try

    End Sub

#End Region

End Class
