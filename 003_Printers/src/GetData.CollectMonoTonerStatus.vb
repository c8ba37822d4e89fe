' Gathers SNMP readings from one printer address and turns them into report lines, supply samples,
' an XML write and an inventory record, with one routine per device profile. Each routine clears
' the shared _reportLines list and reads model, counters and tray figures through QueryValueText
' and QueryValueInt. It then appends one delimited line per reading and calls a ReadSnmpSample
' variant once per supply, before WriteXMLData and SaveInventoryReport. Alertas and Eventos are
' then replaced from GetDeviceAlerts and _deviceEvents. SNMP and save failures are written to
' _errorLog and flushed with GravaLogError rather than rethrown. Because _reportLines, Alertas and
' Eventos live on the instance, two routines running at once on one instance would overwrite each
' other's results.
Imports SnmpSharpNet

Partial Public Class GetData
#Region "Variables Definitions"

#End Region
    ''' <summary>
    ''' Collects the profile fixed by the sDeviceModel resource below. It produces ten report lines
    ''' and five supply samples: four toner colours through ReadSnmpSample and waste toner through
    ''' ReadSnmpSampleDirect. It also saves an inventory record that carries page, waste-toner,
    ''' status and toner-type readings. strIP, strCom and strVersion are passed unchanged to every
    ''' query and call, so all readings come from the same agent, community and SNMP version.
    ''' </summary>
    Private Sub CollectMonoTonerStatus(ByVal strIP As String, ByVal strCom As String, ByVal strVersion As String)
        ' The outer handler catches only SnmpException; any other exception type thrown by a
        ' query, a sample call or an alert read leaves this method. An SNMP failure during the
        ' queries skips every later step, so no report lines, samples, XML or inventory record are
        ' produced for that device on this pass.
        Try
            Dim sModel As String
            Dim strTime As String
            Dim intCounterLifeTotal As Integer
            Dim sDeviceModel As String
            Dim sTon_nivel_black_waste_status As String
            Dim strTimeCreation As String
            Dim sTon_nivel_black_percent As String
            Dim sDeviceBrand As String
            Dim sPages_tray1 As Integer
            Dim sPages_tray2 As Integer
            Dim sPages_tray3 As Integer
            Dim sPages_tray4 As Integer

            'Criação do objeto OctetString. Passando como parâmetro a comunidade
            Dim oCom As New OctetString(strCom)

            'Manipulação dos Parâmetros SNMP usados para se conectar no dispositivo
            Dim oAgent As New AgentParameters(oCom)

            ' Per-routine identifiers passed through to SaveInventoryReport. The mono and colour
            ' routines share one pair and the waste-toner routines share another.
            Dim sImd_cod As String = ResourceStrings.GetString(82443000)
            Dim sAle_fkey_via As String = ResourceStrings.GetString(82437233)

            ' strTime stamps every report line, the XML write and the inventory record, so all of
            ' them share one formatted moment taken here at the start rather than the moment each
            ' is written.
            strTime = Format(Date.Now, ResourceStrings.GetString(82439080))
            ' strTimeCreation uses a different format pattern and goes only to the sample calls;
            ' it comes from a second Date.Now read, so across a clock tick the two stamps can
            ' differ slightly.
            strTimeCreation = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Clearing first discards the previous device's lines, since all four routines share
            ' this list; nothing is added to it again until all the queries below have returned.
            _reportLines.Clear()
            ' sDeviceModel is a fixed resource for this routine, not a device reading; it is what
            ' tells the profiles apart in the XML, inventory and sample records, while sModel is
            ' the model the device itself reports.
            sDeviceModel = ResourceStrings.GetString(82383446)

            ' The queries run one after another with the same connection arguments; a
            ' SnmpException from any of them jumps straight to the outer handler, leaving
            ' _reportLines empty.
            sModel = QueryValueText(strIP, strCom, strVersion, ResourceStrings.GetString(82387172))
            ' Kept as text and handed unchanged to SaveInventoryReport; unlike the integer
            ' readings, it never appears in _reportLines.
            Dim sBlackTonerPage As String = QueryValueText(strIP, strCom, strVersion, ResourceStrings.GetString(82390491))
            Dim sTonerType As String = QueryValueText(strIP, strCom, strVersion, ResourceStrings.GetString(82439233))
            ' Like sBlackTonerPage, this reading goes only to the inventory record, next to the
            ' status derived from the percent reading below.
            Dim sTon_nivel_black_waste As String = QueryValueText(strIP, strCom, strVersion, ResourceStrings.GetString(82442456))
            ' Read as a string because the Select Case below compares it with exact resource
            ' strings, not numeric ranges; under the default Option Compare Binary, a reply with
            ' different spacing or casing matches no case.
            sTon_nivel_black_percent = QueryValueText(strIP, strCom, strVersion, ResourceStrings.GetString(82442432))

            ' Stays empty when the percent reading matches none of the cases below, and
            ' SaveInventoryReport then gets an empty status.
            sTon_nivel_black_waste_status = String.Empty

            ' Cases are tried top to bottom and the first equal string wins, so if two case
            ' resources ever held the same text, only the earlier mapping would apply; each of the
            ' five matching readings yields exactly one status string.
            Select Case sTon_nivel_black_percent
                Case ResourceStrings.GetString(82437027)
                    sTon_nivel_black_waste_status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    sTon_nivel_black_waste_status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    sTon_nivel_black_waste_status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    sTon_nivel_black_waste_status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    sTon_nivel_black_waste_status = ResourceStrings.GetString(82436943)
            End Select

            ' The lifetime counter is used three ways: as the first report line, as both counter
            ' arguments of every sample call, and as the counter given to
            ' _deviceEvents.GetDeviceAlerts.
            intCounterLifeTotal = QueryValueInt(strIP, strCom, strVersion, ResourceStrings.GetString(82387072))
            Dim sDrum_nivel_black As Integer = QueryValueInt(strIP, strCom, strVersion, ResourceStrings.GetString(82387216))
            sDeviceBrand = ResourceStrings.GetString(82390056)
            Dim sTon_nivel_black As Integer = QueryValueInt(strIP, strCom, strVersion, ResourceStrings.GetString(82387072))
            ' Written to the report as a line of its own; it takes no part in the tray pair sums
            ' below.
            Dim sTray As Integer = QueryValueInt(strIP, strCom, strVersion, ResourceStrings.GetString(82390956))
            ' Each of the four per-tray counts gets its own report line and is also combined in
            ' pairs below.
            sPages_tray1 = QueryValueInt(strIP, strCom, strVersion, ResourceStrings.GetString(82390876))
            sPages_tray2 = QueryValueInt(strIP, strCom, strVersion, ResourceStrings.GetString(82386978))
            sPages_tray3 = QueryValueInt(strIP, strCom, strVersion, ResourceStrings.GetString(82387450))
            sPages_tray4 = QueryValueInt(strIP, strCom, strVersion, ResourceStrings.GetString(82387410))

            ' The pairs are summed as integers, e.g. tray1 = 1200 and tray2 = 300 give iTrays12 =
            ' 1500. With VB's default overflow checking, a sum past Integer.MaxValue raises
            ' OverflowException, which the outer SnmpException handler does not catch.
            Dim iTrays12 As Integer = sPages_tray1 + sPages_tray2
            Dim iTrays34 As Integer = sPages_tray3 + sPages_tray4

            ' Each line is device name, separator, serial, separator, strTime, separator, sModel,
            ' then a label resource and the value; & turns the integer into text, so a counter of
            ' 48213 ends the line with its label followed by "48213".
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTime & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82436922) & intCounterLifeTotal)
            ' The order of these Add calls fixes the line order in _reportLines: lifetime counter,
            ' then the two pair sums, then the individual readings.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTime & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82443894) & iTrays12)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTime & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82443870) & iTrays34)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTime & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82388777) & sTon_nivel_black)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTime & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82388490) & sTray)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTime & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82388976) & sPages_tray1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTime & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82388944) & sPages_tray2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTime & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82388912) & sPages_tray3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTime & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82388887) & sPages_tray4)
            ' The drum level closes the list, which now holds ten lines for this routine.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTime & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82437485) & sDrum_nivel_black)

            ' Each sample call passes the connection arguments, strTimeCreation, the lifetime
            ' counter twice and three per-supply resource strings. It then passes a supply kind
            ' and colour from _dh, and finally the profile, the same brand resource held in
            ' sDeviceBrand, the serial and sModel.
            ReadSnmpSample(strIP, strCom, strVersion, strTimeCreation, intCounterLifeTotal, intCounterLifeTotal, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, sDeviceModel, ResourceStrings.GetString(82390056), _deviceSerial, sModel)
            ' This routine also requests cyan, magenta and yellow toner samples; only the three
            ' resource strings and the _dh colour change from call to call.
            ReadSnmpSample(strIP, strCom, strVersion, strTimeCreation, intCounterLifeTotal, intCounterLifeTotal, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, sDeviceModel, ResourceStrings.GetString(82390056), _deviceSerial, sModel)
            ReadSnmpSample(strIP, strCom, strVersion, strTimeCreation, intCounterLifeTotal, intCounterLifeTotal, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, sDeviceModel, ResourceStrings.GetString(82390056), _deviceSerial, sModel)
            ReadSnmpSample(strIP, strCom, strVersion, strTimeCreation, intCounterLifeTotal, intCounterLifeTotal, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, sDeviceModel, ResourceStrings.GetString(82390056), _deviceSerial, sModel)
            ' The waste-toner sample goes through ReadSnmpSampleDirect instead of ReadSnmpSample,
            ' with _dh.Color_Na as its colour and its own trio of resources.
            ReadSnmpSampleDirect(strIP, strCom, strVersion, strTimeCreation, intCounterLifeTotal, intCounterLifeTotal, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, sDeviceModel, ResourceStrings.GetString(82390056), _deviceSerial, sModel)

            ' This inner handler catches every exception from the XML write and the inventory
            ' save, SnmpException included, so a failure here is logged and the alert reads below
            ' still run. If WriteXMLData throws, SaveInventoryReport is skipped.
            Try
                ' Runs only after all sample calls have returned, and gets the same brand,
                ' profile, device model and strTime as the report lines.
                WriteXMLData(strIP, strCom, strVersion, sDeviceBrand, sDeviceModel, sModel, strTime)

                ' The tenth and eleventh arguments are always empty here; the percent-derived
                ' status fills the ninth slot, and this routine's identifier pair closes the
                ' argument list.
                SaveInventoryReport(_deviceName, _deviceSerial, strTime, sDeviceBrand, sDeviceModel, sModel, sBlackTonerPage, sTon_nivel_black_waste, sTon_nivel_black_waste_status, String.Empty, String.Empty, strIP, sTonerType, sImd_cod, sAle_fkey_via)
            Catch ex As Exception
                ' The log entry is framed by two identical marker lines; the middle lines use the
                ' same format as strTime but a fresh Date.Now, so they show when the failure was
                ' logged.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                ' Only ex.Message is written; the exception type and stack trace are not recorded.
                _errorLog.Add("" + Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + "" & ex.Message & "")
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError is called once per handled failure, right after the entry's
                ' closing marker line.
                GravaLogError()
            End Try

            ' Each assignment replaces whatever the previous device left in Alertas and Eventos;
            ' neither is merged with earlier results.
            Alertas = GetDeviceAlerts(strIP, strCom, strVersion)

            ' _deviceEvents receives sModel, the name, the serial and the lifetime counter read
            ' earlier, so it works from the same counter value as the report lines and samples.
            Eventos = _deviceEvents.GetDeviceAlerts(strIP, strCom, strVersion, sModel, _deviceName, _deviceSerial, intCounterLifeTotal)


        Catch ex As SnmpException
            ' Unlike the inner handler's entry, this one adds a line carrying strIP, so the log
            ' shows which address failed.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82390052))
            _errorLog.Add("" + Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + "" + strIP)
            _errorLog.Add("" + Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + "" & ex.Message & "")
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Covers a profile with two trays: only tray 1 and tray 2 are read, no pair sums are built,
    ''' and six report lines result. Four samples go through ReadSnmpSampleRounded: black toner,
    ''' waste toner, black drum and fuser. They reuse the resource trios that CollectMonoTonerStatus
    ''' passes with its four toner colours.
    ''' </summary>
    Private Sub CollectWasteTonerStatus(ByVal strIP As String, ByVal strCom As String, ByVal strVersion As String)
        Try
            Dim sModel As String
            Dim intCounterLifeTotal As Integer
            Dim strTime As String
            Dim sDeviceModel As String
            Dim strTimeCreation As String
            Dim sDeviceBrand As String

            Dim sImd_cod As String = ResourceStrings.GetString(82439336)
            Dim sAle_fkey_via As String = ResourceStrings.GetString(82439333)

            ' As in the other routines, strTime stamps the report lines, XML and inventory record,
            ' and strTimeCreation goes only to the sample calls.
            strTime = Format(Date.Now, ResourceStrings.GetString(82439080))
            strTimeCreation = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Emptied before any query, so an SNMP failure below leaves no lines from the previous
            ' device in the list.
            _reportLines.Clear()
            ' This resource is the only constant that separates this routine from
            ' CollectWasteTonerStatusAlt; every query, report line and call is otherwise the same.
            sDeviceModel = ResourceStrings.GetString(82383421)

            ' The text queries used by the toner routines are absent; only the model, counters,
            ' trays and drum are read here.
            sModel = QueryValueText(strIP, strCom, strVersion, ResourceStrings.GetString(82387172))
            intCounterLifeTotal = QueryValueInt(strIP, strCom, strVersion, ResourceStrings.GetString(82387072))
            Dim sTon_nivel_black As Integer = QueryValueInt(strIP, strCom, strVersion, ResourceStrings.GetString(82387072))
            Dim sTray As Integer = QueryValueInt(strIP, strCom, strVersion, ResourceStrings.GetString(82390956))
            ' Only two trays are read, so neither the tray 3 and tray 4 lines nor the pair sums
            ' are produced.
            Dim sPages_tray1 As Integer = QueryValueInt(strIP, strCom, strVersion, ResourceStrings.GetString(82390876))
            Dim sPages_tray2 As Integer = QueryValueInt(strIP, strCom, strVersion, ResourceStrings.GetString(82386978))
            Dim sDrum_nivel_black As Integer = QueryValueInt(strIP, strCom, strVersion, ResourceStrings.GetString(82387216))
            sDeviceBrand = ResourceStrings.GetString(82390056)

            ' Same line shape as the other routines, in this order: lifetime counter, the reading
            ' on the next line, tray total, tray 1, tray 2 and drum, six lines in all.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTime & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82436922) & intCounterLifeTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTime & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82388777) & sTon_nivel_black)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTime & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82388490) & sTray)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTime & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82388976) & sPages_tray1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTime & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82388944) & sPages_tray2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTime & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82437485) & sDrum_nivel_black)

            ' All four samples go through ReadSnmpSampleRounded; the supply kind and colour from
            ' _dh change per call, while the connection, timestamps, counter, profile, brand and
            ' serial stay fixed.
            ReadSnmpSampleRounded(strIP, strCom, strVersion, strTimeCreation, intCounterLifeTotal, intCounterLifeTotal, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, sDeviceModel, ResourceStrings.GetString(82390056), _deviceSerial, sModel)
            ' Waste toner uses _dh.Color_Na, with the resource trio that the mono routine pairs
            ' with cyan.
            ReadSnmpSampleRounded(strIP, strCom, strVersion, strTimeCreation, intCounterLifeTotal, intCounterLifeTotal, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, sDeviceModel, ResourceStrings.GetString(82390056), _deviceSerial, sModel)
            ' The drum sample is tagged _dh.Color_Black and reuses the trio that the mono routine
            ' pairs with magenta.
            ReadSnmpSampleRounded(strIP, strCom, strVersion, strTimeCreation, intCounterLifeTotal, intCounterLifeTotal, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Drum_Photoconductor, _dh.Color_Black, sDeviceModel, ResourceStrings.GetString(82390056), _deviceSerial, sModel)
            ' The fuser sample, also with _dh.Color_Na, reuses the trio that the mono routine
            ' pairs with yellow.
            ReadSnmpSampleRounded(strIP, strCom, strVersion, strTimeCreation, intCounterLifeTotal, intCounterLifeTotal, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Fuser, _dh.Color_Na, sDeviceModel, ResourceStrings.GetString(82390056), _deviceSerial, sModel)

            ' As in the other routines, any exception from these two calls is logged here, and the
            ' alert reads still run afterwards.
            Try
                WriteXMLData(strIP, strCom, strVersion, sDeviceBrand, sDeviceModel, sModel, strTime)

                ' No page, waste, status or toner-type readings are collected here, so
                ' SaveInventoryReport receives empty strings for all of them.
                SaveInventoryReport(_deviceName, _deviceSerial, strTime, sDeviceBrand, sDeviceModel, sModel, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, strIP, String.Empty, sImd_cod, sAle_fkey_via)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add("" + Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + "" & ex.Message & "")
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alertas and Eventos are replaced only when every step above returned or was handled
            ' by the inner catch.
            Alertas = GetDeviceAlerts(strIP, strCom, strVersion)

            Eventos = _deviceEvents.GetDeviceAlerts(strIP, strCom, strVersion, sModel, _deviceName, _deviceSerial, intCounterLifeTotal)

        Catch ex As SnmpException
            ' The entry records the failing strIP and the message; the samples, XML and inventory
            ' steps not yet reached are skipped for this pass.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82390052))
            _errorLog.Add("" + Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + "" + strIP)
            _errorLog.Add("" + Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + "" & ex.Message & "")
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Follows CollectWasteTonerStatus line for line except for the sDeviceModel resource read
    ''' below. Its six report lines, four rounded samples and inventory record therefore differ only
    ''' in the profile they carry.
    ''' </summary>
    Private Sub CollectWasteTonerStatusAlt(ByVal strIP As String, ByVal strCom As String, ByVal strVersion As String)
        Try
            Dim sModel As String
            Dim intCounterLifeTotal As Integer
            Dim strTime As String
            Dim sDeviceModel As String
            Dim strTimeCreation As String
            Dim sDeviceBrand As String

            Dim sImd_cod As String = ResourceStrings.GetString(82439336)
            Dim sAle_fkey_via As String = ResourceStrings.GetString(82439333)

            ' Both stamps are taken before any query, so a slow device does not shift the time
            ' written on its own lines.
            strTime = Format(Date.Now, ResourceStrings.GetString(82439080))
            strTimeCreation = Format(Date.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            ' This profile resource is the only value that differs from CollectWasteTonerStatus;
            ' changing a query or a line in one routine without the other makes the two profiles
            ' report differently.
            sDeviceModel = ResourceStrings.GetString(82383361)

            sModel = QueryValueText(strIP, strCom, strVersion, ResourceStrings.GetString(82387172))
            intCounterLifeTotal = QueryValueInt(strIP, strCom, strVersion, ResourceStrings.GetString(82387072))
            Dim sTon_nivel_black As Integer = QueryValueInt(strIP, strCom, strVersion, ResourceStrings.GetString(82387072))
            Dim sTray As Integer = QueryValueInt(strIP, strCom, strVersion, ResourceStrings.GetString(82390956))
            Dim sPages_tray1 As Integer = QueryValueInt(strIP, strCom, strVersion, ResourceStrings.GetString(82390876))
            Dim sPages_tray2 As Integer = QueryValueInt(strIP, strCom, strVersion, ResourceStrings.GetString(82386978))
            Dim sDrum_nivel_black As Integer = QueryValueInt(strIP, strCom, strVersion, ResourceStrings.GetString(82387216))
            sDeviceBrand = ResourceStrings.GetString(82390056)

            ' Six lines in the same order as CollectWasteTonerStatus, each built from the shared
            ' separator, the label resource and the value.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTime & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82436922) & intCounterLifeTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTime & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82388777) & sTon_nivel_black)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTime & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82388490) & sTray)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTime & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82388976) & sPages_tray1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTime & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82388944) & sPages_tray2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTime & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82437485) & sDrum_nivel_black)

            ' Same four ReadSnmpSampleRounded calls, resource trios and _dh tags as
            ' CollectWasteTonerStatus, so the two profiles yield comparable samples.
            ReadSnmpSampleRounded(strIP, strCom, strVersion, strTimeCreation, intCounterLifeTotal, intCounterLifeTotal, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, sDeviceModel, ResourceStrings.GetString(82390056), _deviceSerial, sModel)
            ReadSnmpSampleRounded(strIP, strCom, strVersion, strTimeCreation, intCounterLifeTotal, intCounterLifeTotal, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, sDeviceModel, ResourceStrings.GetString(82390056), _deviceSerial, sModel)
            ReadSnmpSampleRounded(strIP, strCom, strVersion, strTimeCreation, intCounterLifeTotal, intCounterLifeTotal, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Drum_Photoconductor, _dh.Color_Black, sDeviceModel, ResourceStrings.GetString(82390056), _deviceSerial, sModel)
            ReadSnmpSampleRounded(strIP, strCom, strVersion, strTimeCreation, intCounterLifeTotal, intCounterLifeTotal, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Fuser, _dh.Color_Na, sDeviceModel, ResourceStrings.GetString(82390056), _deviceSerial, sModel)

            Try
                WriteXMLData(strIP, strCom, strVersion, sDeviceBrand, sDeviceModel, sModel, strTime)

                ' The reading slots and the toner type are empty because nothing fills them in
                ' this routine; the last two arguments are the pair used by the waste-toner
                ' routines.
                SaveInventoryReport(_deviceName, _deviceSerial, strTime, sDeviceBrand, sDeviceModel, sModel, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, strIP, String.Empty, sImd_cod, sAle_fkey_via)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add("" + Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + "" & ex.Message & "")
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' As in the other routines, these replacements run even when the XML or inventory step
            ' failed and was logged.
            Alertas = GetDeviceAlerts(strIP, strCom, strVersion)

            Eventos = _deviceEvents.GetDeviceAlerts(strIP, strCom, strVersion, sModel, _deviceName, _deviceSerial, intCounterLifeTotal)

        Catch ex As SnmpException
            ' The SNMP failure entry has the same layout as in the other routines, so all four
            ' profiles log in one format.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82390052))
            _errorLog.Add("" + Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + "" + strIP)
            _errorLog.Add("" + Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + "" & ex.Message & "")
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the same values as CollectMonoTonerStatus and builds the same ten report lines. After
    ''' the waste-toner sample it adds four drum samples, one per colour, through
    ''' ReadSnmpSampleDirect, for nine sample calls in all.
    ''' </summary>
    Private Sub CollectColorTonerStatus(ByVal strIP As String, ByVal strCom As String, ByVal strVersion As String)
        Try
            Dim sModel As String
            Dim intCounterLifeTotal As Integer
            Dim strTime As String
            Dim sDeviceModel As String
            Dim strTimeCreation As String
            Dim sTon_nivel_black_waste_status As String
            Dim sTon_nivel_black_percent As String
            Dim sDeviceBrand As String
            Dim sPages_tray1 As Integer
            Dim sPages_tray2 As Integer
            Dim sPages_tray3 As Integer
            Dim sPages_tray4 As Integer

            'Criação do objeto OctetString. Passando como parâmetro a comunidade
            Dim oCom As New OctetString(strCom)

            'Manipulação dos Parâmetros SNMP usados para se conectar no dispositivo
            Dim oAgent As New AgentParameters(oCom)

            Dim sImd_cod As String = ResourceStrings.GetString(82443000)
            Dim sAle_fkey_via As String = ResourceStrings.GetString(82437233)

            ' strTime goes to the report lines, XML and inventory record; strTimeCreation goes
            ' only to the nine sample calls.
            strTime = Format(Date.Now, ResourceStrings.GetString(82439080))
            strTimeCreation = Format(Date.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()
            ' This profile resource is what separates the inventory and XML output of this routine
            ' from the mono one, whose queries and report lines are the same.
            sDeviceModel = ResourceStrings.GetString(82383834)

            sModel = QueryValueText(strIP, strCom, strVersion, ResourceStrings.GetString(82387172))
            Dim sBlackTonerPage As String = QueryValueText(strIP, strCom, strVersion, ResourceStrings.GetString(82390491))
            Dim sTonerType As String = QueryValueText(strIP, strCom, strVersion, ResourceStrings.GetString(82439233))
            Dim sTon_nivel_black_waste As String = QueryValueText(strIP, strCom, strVersion, ResourceStrings.GetString(82442456))
            ' The percent text feeds only the status mapping below and is not saved itself.
            sTon_nivel_black_percent = QueryValueText(strIP, strCom, strVersion, ResourceStrings.GetString(82442432))

            sTon_nivel_black_waste_status = String.Empty

            ' Same five-way mapping as in CollectMonoTonerStatus; the two tables must stay
            ' identical, or the two profiles will save different statuses for the same reading.
            Select Case sTon_nivel_black_percent
                Case ResourceStrings.GetString(82437027)
                    sTon_nivel_black_waste_status = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    sTon_nivel_black_waste_status = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    sTon_nivel_black_waste_status = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    sTon_nivel_black_waste_status = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    sTon_nivel_black_waste_status = ResourceStrings.GetString(82436943)
            End Select

            intCounterLifeTotal = QueryValueInt(strIP, strCom, strVersion, ResourceStrings.GetString(82387072))
            Dim sDrum_nivel_black As Integer = QueryValueInt(strIP, strCom, strVersion, ResourceStrings.GetString(82387216))
            sDeviceBrand = ResourceStrings.GetString(82390056)
            Dim sTon_nivel_black As Integer = QueryValueInt(strIP, strCom, strVersion, ResourceStrings.GetString(82387072))
            Dim sTray As Integer = QueryValueInt(strIP, strCom, strVersion, ResourceStrings.GetString(82390956))
            sPages_tray1 = QueryValueInt(strIP, strCom, strVersion, ResourceStrings.GetString(82390876))
            sPages_tray2 = QueryValueInt(strIP, strCom, strVersion, ResourceStrings.GetString(82386978))
            sPages_tray3 = QueryValueInt(strIP, strCom, strVersion, ResourceStrings.GetString(82387450))
            sPages_tray4 = QueryValueInt(strIP, strCom, strVersion, ResourceStrings.GetString(82387410))

            ' Summed as in the mono routine, e.g. tray3 = 0 and tray4 = 250 give iTrays34 = 250;
            ' an overflow here also escapes the SnmpException handler.
            Dim iTrays12 As Integer = sPages_tray1 + sPages_tray2
            Dim iTrays34 As Integer = sPages_tray3 + sPages_tray4

            ' Ten lines in the same order as the mono routine: lifetime counter, pair sums, then
            ' the individual readings, ending with the drum.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTime & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82436922) & intCounterLifeTotal)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTime & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82443894) & iTrays12)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTime & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82443870) & iTrays34)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTime & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82388777) & sTon_nivel_black)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTime & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82388490) & sTray)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTime & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82388976) & sPages_tray1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTime & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82388944) & sPages_tray2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTime & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82388912) & sPages_tray3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTime & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82388887) & sPages_tray4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & strTime & ResourceStrings.GetString(82438990) & sModel & ResourceStrings.GetString(82437485) & sDrum_nivel_black)

            ' The four toner samples use the same resource trios and _dh colours as the mono
            ' routine.
            ReadSnmpSample(strIP, strCom, strVersion, strTimeCreation, intCounterLifeTotal, intCounterLifeTotal, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, sDeviceModel, ResourceStrings.GetString(82390056), _deviceSerial, sModel)
            ReadSnmpSample(strIP, strCom, strVersion, strTimeCreation, intCounterLifeTotal, intCounterLifeTotal, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, sDeviceModel, ResourceStrings.GetString(82390056), _deviceSerial, sModel)
            ReadSnmpSample(strIP, strCom, strVersion, strTimeCreation, intCounterLifeTotal, intCounterLifeTotal, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, sDeviceModel, ResourceStrings.GetString(82390056), _deviceSerial, sModel)
            ReadSnmpSample(strIP, strCom, strVersion, strTimeCreation, intCounterLifeTotal, intCounterLifeTotal, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, sDeviceModel, ResourceStrings.GetString(82390056), _deviceSerial, sModel)
            ' Waste toner goes through ReadSnmpSampleDirect with _dh.Color_Na, before the drum
            ' samples.
            ReadSnmpSampleDirect(strIP, strCom, strVersion, strTimeCreation, intCounterLifeTotal, intCounterLifeTotal, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, sDeviceModel, ResourceStrings.GetString(82390056), _deviceSerial, sModel)
            ' Drum samples for black, cyan, magenta and yellow follow, each tagged
            ' _dh.Drum_Photoconductor with the matching _dh colour.
            ReadSnmpSampleDirect(strIP, strCom, strVersion, strTimeCreation, intCounterLifeTotal, intCounterLifeTotal, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, sDeviceModel, ResourceStrings.GetString(82390056), _deviceSerial, sModel)
            ReadSnmpSampleDirect(strIP, strCom, strVersion, strTimeCreation, intCounterLifeTotal, intCounterLifeTotal, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Cyan, sDeviceModel, ResourceStrings.GetString(82390056), _deviceSerial, sModel)
            ReadSnmpSampleDirect(strIP, strCom, strVersion, strTimeCreation, intCounterLifeTotal, intCounterLifeTotal, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, sDeviceModel, ResourceStrings.GetString(82390056), _deviceSerial, sModel)
            ReadSnmpSampleDirect(strIP, strCom, strVersion, strTimeCreation, intCounterLifeTotal, intCounterLifeTotal, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, sDeviceModel, ResourceStrings.GetString(82390056), _deviceSerial, sModel)

            Try
                WriteXMLData(strIP, strCom, strVersion, sDeviceBrand, sDeviceModel, sModel, strTime)

                ' Same arguments as the mono routine's inventory save, so the saved records of the
                ' two profiles differ only in sDeviceModel.
                SaveInventoryReport(_deviceName, _deviceSerial, strTime, sDeviceBrand, sDeviceModel, sModel, sBlackTonerPage, sTon_nivel_black_waste, sTon_nivel_black_waste_status, String.Empty, String.Empty, strIP, sTonerType, sImd_cod, sAle_fkey_via)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add("" + Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + "" & ex.Message & "")
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Runs after the inner handler, so alerts are still read when the XML write or the
            ' inventory save failed.
            Alertas = GetDeviceAlerts(strIP, strCom, strVersion)

            Eventos = _deviceEvents.GetDeviceAlerts(strIP, strCom, strVersion, sModel, _deviceName, _deviceSerial, intCounterLifeTotal)


        Catch ex As SnmpException
            ' Only SnmpException reaches this entry; it records strIP and the message, and the
            ' remaining steps are skipped for this device.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82390052))
            _errorLog.Add("" + Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + "" + strIP)
            _errorLog.Add("" + Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + "" & ex.Message & "")
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub
End Class
