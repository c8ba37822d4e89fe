' Each of the four routines polls one printer over SNMP through QueryValueText and QueryValueInt,
' turns the readings into report lines, and then passes the device to the supply, alert, XML and
' inventory writers. Every routine follows the same path: clear the shared lists _reportLines and
' _detailLines, read identification text, read page counters, append one line per counter, call
' PollPrinterStatus once per supply, fetch alerts and events, and finally call WriteXMLData and
' SaveInventoryReport. The routines differ in which counters and supplies they read, in the second
' count passed to PollPrinterStatus, and in their watermark and suffix strings.
' CollectMonoSupplies2 and CollectBasicSupplies2 run identical steps and differ only in the string
' used as log source and origin. Because the lists, Alertas and Eventos are class state, a caller
' must read them before polling the next device.
Imports TorneRo.Resources.Library
Imports System.Management
Imports SnmpSharpNet
Imports System.ServiceProcess
Imports System.Math

Partial Public Class GetData

#Region "[ Variáveis de Classe ]"

#End Region

    ''' <summary>
    ''' Reads one device's counters and supply levels. An SnmpException stops the run and is only
    ''' traced; any other exception goes to the caller.
    ''' </summary>
    Private Sub CollectMonoSupplies2(ByVal IP As String, ByVal Community As String, ByVal versionSNMP As String, ByVal LeParm As Boolean)
        ' All SNMP reads sit inside this one Try, so the first SnmpException skips every later
        ' read and write. A failure before the report lines are built leaves _reportLines empty,
        ' because it was cleared at the start.
        Try
            _logger.TraceLog(ResourceStrings.GetString(82359514), ResourceStrings.GetString(82379739))
            ' DeviceHomolog gets the same resource value in all four routines and is set before
            ' any device read, so it holds that value even when a read fails.
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' These lists are class fields shared by all four routines, so clearing them discards
            ' the previous device's lines.
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82359514), ResourceStrings.GetString(82379712))

            Dim serial As String
            Dim totalGeral As Integer
            Dim modelo As String = ResourceStrings.GetString(82364652)
            ' origem reuses the string passed as the trace source, so trace entries and the origin
            ' given to PollPrinterStatus, WriteXMLData and SaveInventoryReport carry the same
            ' value.
            Dim origem As String = ResourceStrings.GetString(82359514)

            ' serial is the value the device itself reports and is kept apart from the
            ' _deviceSerial field; both appear in every report line and in the supply polls.
            serial = QueryValueText(IP, Community, versionSNMP, ResourceStrings.GetString(82390088))

            Dim hojeComHora As String
            Dim hoje As String
            Dim statusEquipamento As String
            Dim modeloManual As String = QueryValueText(IP, Community, versionSNMP, ResourceStrings.GetString(82439233))
            Dim infoEquipamento As String = QueryValueText(IP, Community, versionSNMP, ResourceStrings.GetString(82442456))
            ' Every occurrence of a resource string is removed from the reply before HexToString
            ' decodes it; textoAlertas on the next line gets the same treatment.
            Dim codigoErro As String = HexToString(QueryValueText(IP, Community, versionSNMP, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim textoAlertas As String = HexToString(QueryValueText(IP, Community, versionSNMP, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' Commas become semicolons first so that either character splits the reply; for
            ' example "A,B;C" gives three parts and localizacao becomes "B".
            Dim partes As String() = QueryValueText(IP, Community, versionSNMP, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(New Char() {";"c})
            ' With no separator, the array has one element and the location is empty.
            Dim localizacao As String = If(partes.Length > 1, partes(1), String.Empty)

            ' The two timestamps come from separate reads of the clock in different formats:
            ' hojeComHora goes into report lines and both writers, while hoje goes only to
            ' PollPrinterStatus.
            hojeComHora = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            hoje = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Mono and Basic share this watermark and suffix pair; the color routines use another
            ' pair.
            Dim waterMark As String = ResourceStrings.GetString(82439336)
            Dim sufixo As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82359514), ResourceStrings.GetString(82379703))
            ' QueryValueInt gives 0 for non-numeric text or a value above Int32.MaxValue.
            totalGeral = QueryValueInt(IP, Community, versionSNMP, ResourceStrings.GetString(82365557))
            _logger.TraceLog(ResourceStrings.GetString(82359514), ResourceStrings.GetString(82368496))
            ' Each counter read has trace calls before and after it, so the last trace entry shows
            ' which read was in progress when one fails.
            Dim contadorB As Integer = QueryValueInt(IP, Community, versionSNMP, ResourceStrings.GetString(82365965))
            _logger.TraceLog(ResourceStrings.GetString(82359514), ResourceStrings.GetString(82368494))
            Dim contadorC As Integer = QueryValueInt(IP, Community, versionSNMP, ResourceStrings.GetString(82366089))
            _logger.TraceLog(ResourceStrings.GetString(82359514), ResourceStrings.GetString(82368479))
            Dim contadorD As Integer = QueryValueInt(IP, Community, versionSNMP, ResourceStrings.GetString(82368459))
            _logger.TraceLog(ResourceStrings.GetString(82359514), ResourceStrings.GetString(82368423))
            ' Two separate counters are added into one value; readings of 1200 and 300 produce a
            ' report line carrying 1500.
            Dim contadorSoma As Integer = QueryValueInt(IP, Community, versionSNMP, ResourceStrings.GetString(82370045)) + QueryValueInt(IP, Community, versionSNMP, ResourceStrings.GetString(82369992))
            _logger.TraceLog(ResourceStrings.GetString(82359514), ResourceStrings.GetString(82368405))

            _logger.TraceLog(ResourceStrings.GetString(82359514), ResourceStrings.GetString(82379679))
            statusEquipamento = QueryValueText(IP, Community, versionSNMP, ResourceStrings.GetString(82442432))

            ' Every report line shares the same prefix: device name, device serial, timestamp and
            ' read serial joined by one separator string. Only the label string and the value
            ' differ, and the lines keep the order of these Add calls.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hojeComHora & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82436922) & totalGeral)
            ' The lines run total, D, B, C, then the sum, which is not the order in which the
            ' counters were read.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hojeComHora & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437526) & contadorD)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hojeComHora & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437538) & contadorB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hojeComHora & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82380239) & contadorC)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hojeComHora & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437485) & contadorSoma)

            _logger.TraceLog(ResourceStrings.GetString(82359514), ResourceStrings.GetString(82379655))
            ' The mono routines pass the total for both count arguments, whereas the color
            ' routines pass contadorC as the second.
            PollPrinterStatus(IP, Community, versionSNMP, hoje, totalGeral, totalGeral, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, origem, modelo, _deviceSerial, serial)
            ' The supply label comes from the _dh type and color arguments, not from the three
            ' strings: the color routines reuse this same triple for yellow toner and cyan toner.
            PollPrinterStatus(IP, Community, versionSNMP, hoje, totalGeral, totalGeral, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, origem, modelo, _deviceSerial, serial)
            PollPrinterStatus(IP, Community, versionSNMP, hoje, totalGeral, totalGeral, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Waste_Toner, _dh.Color_Na, origem, modelo, _deviceSerial, serial)
            ' The two transfer components are passed through CStr, unlike the other supply types.
            PollPrinterStatus(IP, Community, versionSNMP, hoje, totalGeral, totalGeral, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), CStr(_dh.Xerox_Transfer_Belt_Cleaner), _dh.Color_Na, origem, modelo, _deviceSerial, serial)
            PollPrinterStatus(IP, Community, versionSNMP, hoje, totalGeral, totalGeral, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), CStr(_dh.Xerox_Bias_Transfer_Roll), _dh.Color_Na, origem, modelo, _deviceSerial, serial)

            ' Alertas is assigned only after every supply poll has returned; an SnmpException
            ' earlier leaves Alertas and Eventos holding the previous device's values.
            Alertas = GetDeviceAlerts(IP, Community, versionSNMP)

            ' Eventos comes from the separate _deviceEvents object, which also receives both
            ' serials, the device name and totalGeral.
            Eventos = _deviceEvents.GetDeviceAlerts(IP, Community, versionSNMP, serial, _deviceName, _deviceSerial, totalGeral)

            ' This inner Try catches every exception, including an SnmpException from the writers,
            ' so write failures go to _errorLog instead of the trace and the routine still returns
            ' normally.
            Try
                ' WriteXMLData runs first; if it throws, SaveInventoryReport is skipped for this
                ' device.
                WriteXMLData(IP, Community, versionSNMP, modelo, origem, serial, hojeComHora)
                ' Only the three device-supplied texts get ',' replaced by '#'. localizacao cannot
                ' contain a comma after the split, and infoEquipamento is passed as read. The
                ' ninth argument is an empty string in every routine.
                SaveInventoryReport(_deviceName, _deviceSerial, hojeComHora, modelo, origem, serial, localizacao, infoEquipamento, String.Empty, codigoErro.Replace(","c, "#"c), textoAlertas.Replace(","c, "#"c), IP, modeloManual.Replace(","c, "#"c), waterMark, sufixo)
            Catch ex As Exception
                ' The error entry is four lines: a separator, a timestamped message, a timestamped
                ' line carrying the exception text, and the separator again. GravaLogError then
                ' writes them.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' The timestamp here is a new read of the clock in the same format as hojeComHora,
                ' so it marks when the failure happened, not when polling started.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' SNMP failures only reach the trace, under this routine's source string with the
            ' exception message appended; nothing is added to _errorLog.
            _logger.TraceLog(ResourceStrings.GetString(82359514), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the color counters and four toner and four drum levels for one device. Unlike
    ''' CollectMonoSupplies2, there is no inner handler around the writers. A non-SNMP exception
    ''' from WriteXMLData or SaveInventoryReport therefore reaches the caller, and nothing is added
    ''' to _errorLog.
    ''' </summary>
    Private Sub CollectColorSupplies2(ByVal IP As String, ByVal Community As String, ByVal versionSNMP As String, ByVal LeParm As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82359495), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            ' The reset matches the other routines, so a failed read later in this method leaves
            ' both lists empty.
            _reportLines.Clear()
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82359495), ResourceStrings.GetString(82379712))

            Dim serial As String
            Dim modelo As String = ResourceStrings.GetString(82364652)
            ' This routine's origin and trace source is its own string, distinct from the mono
            ' routines'.
            Dim origem As String = ResourceStrings.GetString(82359495)

            serial = QueryValueText(IP, Community, versionSNMP, ResourceStrings.GetString(82390088))

            Dim totalGeral As Integer
            Dim contadorC As Integer
            Dim hoje As String
            Dim hojeComHora As String
            Dim statusEquipamento As String
            Dim modeloManual As String = QueryValueText(IP, Community, versionSNMP, ResourceStrings.GetString(82439233))
            Dim infoEquipamento As String = QueryValueText(IP, Community, versionSNMP, ResourceStrings.GetString(82442456))
            Dim codigoErro As String = HexToString(QueryValueText(IP, Community, versionSNMP, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim textoAlertas As String = HexToString(QueryValueText(IP, Community, versionSNMP, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim partes As String() = QueryValueText(IP, Community, versionSNMP, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(New Char() {";"c})
            ' The same split as the other routines: "X;Y" or "X,Y" yields "Y", and with three or
            ' more parts, everything after the second is dropped.
            Dim localizacao As String = If(partes.Length > 1, partes(1), String.Empty)

            hojeComHora = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            hoje = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' This watermark and suffix pair is shared with CollectFullSupplyDetails.
            Dim waterMark As String = ResourceStrings.GetString(82443000)
            Dim sufixo As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82359495), ResourceStrings.GetString(82379703))
            ' The three counters are read with no trace calls between them, so the trace cannot
            ' show which of them was being read when a failure occurs.
            totalGeral = QueryValueInt(IP, Community, versionSNMP, ResourceStrings.GetString(82365557))
            Dim contadorB As Integer = QueryValueInt(IP, Community, versionSNMP, ResourceStrings.GetString(82365784))
            contadorC = QueryValueInt(IP, Community, versionSNMP, ResourceStrings.GetString(82365748))

            _logger.TraceLog(ResourceStrings.GetString(82359495), ResourceStrings.GetString(82379679))
            statusEquipamento = QueryValueText(IP, Community, versionSNMP, ResourceStrings.GetString(82442432))

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hojeComHora & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82436922) & totalGeral)
            ' The lines run total, B, C, with the same labels CollectFullSupplyDetails uses for B
            ' and C.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hojeComHora & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82443894) & contadorB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hojeComHora & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82443870) & contadorC)

            _logger.TraceLog(ResourceStrings.GetString(82359495), ResourceStrings.GetString(82379655))
            ' contadorC is the second count in every supply call here; a device reporting a total
            ' of 5000 and contadorC of 1800 makes each poll receive 5000 and 1800.
            PollPrinterStatus(IP, Community, versionSNMP, hoje, totalGeral, contadorC, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, origem, modelo, _deviceSerial, serial)
            ' This triple is the one the mono routines label as the black drum; here the _dh
            ' arguments label it yellow toner.
            PollPrinterStatus(IP, Community, versionSNMP, hoje, totalGeral, contadorC, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Yellow, origem, modelo, _deviceSerial, serial)
            PollPrinterStatus(IP, Community, versionSNMP, hoje, totalGeral, contadorC, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, origem, modelo, _deviceSerial, serial)
            PollPrinterStatus(IP, Community, versionSNMP, hoje, totalGeral, contadorC, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Cyan, origem, modelo, _deviceSerial, serial)
            ' The drum calls follow the same color order as the toner calls: black, yellow,
            ' magenta, cyan.
            PollPrinterStatus(IP, Community, versionSNMP, hoje, totalGeral, contadorC, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, origem, modelo, _deviceSerial, serial)
            PollPrinterStatus(IP, Community, versionSNMP, hoje, totalGeral, contadorC, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Yellow, origem, modelo, _deviceSerial, serial)
            PollPrinterStatus(IP, Community, versionSNMP, hoje, totalGeral, contadorC, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, origem, modelo, _deviceSerial, serial)
            PollPrinterStatus(IP, Community, versionSNMP, hoje, totalGeral, contadorC, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Cyan, origem, modelo, _deviceSerial, serial)

            Alertas = GetDeviceAlerts(IP, Community, versionSNMP)

            ' totalGeral is the only counter passed to the events lookup; contadorB and contadorC
            ' go only into report lines and supply polls.
            Eventos = _deviceEvents.GetDeviceAlerts(IP, Community, versionSNMP, serial, _deviceName, _deviceSerial, totalGeral)

            ' An SnmpException thrown here reaches the outer handler, which only traces it, and
            ' SaveInventoryReport never runs for this device.
            WriteXMLData(IP, Community, versionSNMP, modelo, origem, serial, hojeComHora)

            ' The arguments match the other routines; only the watermark and suffix values depend
            ' on which routine runs.
            SaveInventoryReport(_deviceName, _deviceSerial, hojeComHora, modelo, origem, serial, localizacao, infoEquipamento, String.Empty, codigoErro.Replace(","c, "#"c), textoAlertas.Replace(","c, "#"c), IP, modeloManual.Replace(","c, "#"c), waterMark, sufixo)

        Catch ex As SnmpException
            ' Only SnmpException is handled, so any other failure anywhere in this method leaves
            ' it with the exception.
            _logger.TraceLog(ResourceStrings.GetString(82359495), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads six counters, optionally derives three differences, polls thirteen supplies and writes
    ''' the same outputs as the other routines. As in CollectMonoSupplies2, the writers are guarded
    ''' by an inner handler.
    ''' </summary>
    Private Sub CollectFullSupplyDetails(ByVal IP As String, ByVal Community As String, ByVal versionSNMP As String, ByVal LeParm As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82359456), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            ' Both lists are cleared before any read, as in the other routines.
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82359456), ResourceStrings.GetString(82379712))

            Dim serial As String
            Dim totalGeral As Integer
            Dim modelo As String = ResourceStrings.GetString(82364652)
            Dim origem As String = ResourceStrings.GetString(82359456)

            serial = QueryValueText(IP, Community, versionSNMP, ResourceStrings.GetString(82390088))

            Dim contadorC As Integer
            Dim hoje As String
            Dim hojeComHora As String
            Dim statusEquipamento As String
            Dim contadorB As Integer
            Dim contadorD As Integer
            Dim contadorE As Integer
            Dim contadorF As Integer
            Dim diferencaA As Integer
            Dim diferencaB As Integer
            Dim diferencaC As Integer
            Dim modeloManual As String = QueryValueText(IP, Community, versionSNMP, ResourceStrings.GetString(82439233))
            Dim infoEquipamento As String = QueryValueText(IP, Community, versionSNMP, ResourceStrings.GetString(82442456))
            Dim codigoErro As String = HexToString(QueryValueText(IP, Community, versionSNMP, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim textoAlertas As String = HexToString(QueryValueText(IP, Community, versionSNMP, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim partes As String() = QueryValueText(IP, Community, versionSNMP, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(New Char() {";"c})
            ' The location is the second ';' or ',' separated part of the reply, or empty when
            ' there is none.
            Dim localizacao As String = If(partes.Length > 1, partes(1), String.Empty)

            hojeComHora = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            hoje = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            Dim waterMark As String = ResourceStrings.GetString(82443000)
            Dim sufixo As String = ResourceStrings.GetString(82439333)

            _logger.TraceLog(ResourceStrings.GetString(82359456), ResourceStrings.GetString(82379703))
            ' All six counters are read back to back after a single trace entry.
            totalGeral = QueryValueInt(IP, Community, versionSNMP, ResourceStrings.GetString(82365557))
            contadorB = QueryValueInt(IP, Community, versionSNMP, ResourceStrings.GetString(82365784))
            contadorC = QueryValueInt(IP, Community, versionSNMP, ResourceStrings.GetString(82365748))
            contadorD = QueryValueInt(IP, Community, versionSNMP, ResourceStrings.GetString(82366089))
            contadorE = QueryValueInt(IP, Community, versionSNMP, ResourceStrings.GetString(82366053))
            contadorF = QueryValueInt(IP, Community, versionSNMP, ResourceStrings.GetString(82366001))
            ' The differences start at 0, so when the name check fails, the three difference lines
            ' are still written, each with value 0.
            diferencaA = 0
            diferencaB = 0
            diferencaC = 0

            ' Upper-casing makes the device name case-insensitive, but Equals compares exactly, so
            ' the resource text can only match if it has no lower-case letters. A Nothing
            ' _deviceName raises NullReferenceException, which the SnmpException handler does not
            ' catch.
            Dim calculaDiferenca As Boolean = _deviceName.ToUpper().Equals(ResourceStrings.GetString(82362580))
            If calculaDiferenca Then
                ' With totalGeral 5000 and contadorD 1200, diferencaA is 3800; a difference is
                ' negative when its second counter is larger.
                diferencaA = totalGeral - contadorD
                diferencaB = contadorB - contadorE
                diferencaC = contadorC - contadorF
            End If

            _logger.TraceLog(ResourceStrings.GetString(82359456), ResourceStrings.GetString(82379679))
            statusEquipamento = QueryValueText(IP, Community, versionSNMP, ResourceStrings.GetString(82442432))

            ' Nine lines follow, in this order: total, C, B, D, E, F, then the three differences.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hojeComHora & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82436922) & totalGeral)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hojeComHora & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82443870) & contadorC)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hojeComHora & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82443894) & contadorB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hojeComHora & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82380239) & contadorD)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hojeComHora & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82380222) & contadorE)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hojeComHora & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82380196) & contadorF)
            ' The difference lines are added whether or not calculaDiferenca held.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hojeComHora & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82379870) & diferencaA)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hojeComHora & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82380173) & diferencaB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hojeComHora & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82380147) & diferencaC)

            _logger.TraceLog(ResourceStrings.GetString(82359456), ResourceStrings.GetString(82379655))
            ' contadorC is again the second count. The toner order here is black, cyan, magenta,
            ' yellow, which differs from CollectColorSupplies2 even though the same string triples
            ' are used.
            PollPrinterStatus(IP, Community, versionSNMP, hoje, totalGeral, contadorC, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, origem, modelo, _deviceSerial, serial)
            PollPrinterStatus(IP, Community, versionSNMP, hoje, totalGeral, contadorC, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, origem, modelo, _deviceSerial, serial)
            PollPrinterStatus(IP, Community, versionSNMP, hoje, totalGeral, contadorC, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, origem, modelo, _deviceSerial, serial)
            PollPrinterStatus(IP, Community, versionSNMP, hoje, totalGeral, contadorC, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, origem, modelo, _deviceSerial, serial)
            ' The image unit calls follow the same color order as the toner calls above.
            PollPrinterStatus(IP, Community, versionSNMP, hoje, totalGeral, contadorC, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Image_Unit, _dh.Color_Black, origem, modelo, _deviceSerial, serial)
            PollPrinterStatus(IP, Community, versionSNMP, hoje, totalGeral, contadorC, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Image_Unit, _dh.Color_Cyan, origem, modelo, _deviceSerial, serial)
            PollPrinterStatus(IP, Community, versionSNMP, hoje, totalGeral, contadorC, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Image_Unit, _dh.Color_Magenta, origem, modelo, _deviceSerial, serial)
            PollPrinterStatus(IP, Community, versionSNMP, hoje, totalGeral, contadorC, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Image_Unit, _dh.Color_Yellow, origem, modelo, _deviceSerial, serial)
            ' The last five supplies are all passed Color_Na.
            PollPrinterStatus(IP, Community, versionSNMP, hoje, totalGeral, contadorC, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Fuser, _dh.Color_Na, origem, modelo, _deviceSerial, serial)
            PollPrinterStatus(IP, Community, versionSNMP, hoje, totalGeral, contadorC, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Waste_Toner, _dh.Color_Na, origem, modelo, _deviceSerial, serial)
            PollPrinterStatus(IP, Community, versionSNMP, hoje, totalGeral, contadorC, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.Transfer_Roller, _dh.Color_Na, origem, modelo, _deviceSerial, serial)
            PollPrinterStatus(IP, Community, versionSNMP, hoje, totalGeral, contadorC, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), _dh.Belt_Cleaner, _dh.Color_Na, origem, modelo, _deviceSerial, serial)
            PollPrinterStatus(IP, Community, versionSNMP, hoje, totalGeral, contadorC, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), _dh.Suction_Filter, _dh.Color_Na, origem, modelo, _deviceSerial, serial)

            ' This assignment is reached only if all thirteen polls returned without an
            ' SnmpException.
            Alertas = GetDeviceAlerts(IP, Community, versionSNMP)

            Eventos = _deviceEvents.GetDeviceAlerts(IP, Community, versionSNMP, serial, _deviceName, _deviceSerial, totalGeral)

            ' The writers are guarded as in CollectMonoSupplies2: any exception is logged to
            ' _errorLog and the routine returns normally.
            Try
                WriteXMLData(IP, Community, versionSNMP, modelo, origem, serial, hojeComHora)
                SaveInventoryReport(_deviceName, _deviceSerial, hojeComHora, modelo, origem, serial, localizacao, infoEquipamento, String.Empty, codigoErro.Replace(","c, "#"c), textoAlertas.Replace(","c, "#"c), IP, modeloManual.Replace(","c, "#"c), waterMark, sufixo)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' Any SnmpException earlier in the method lands here and is only traced.
            _logger.TraceLog(ResourceStrings.GetString(82359456), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same steps, counters and supplies as CollectMonoSupplies2, with its own log source
    ''' and origin string; a change to one routine is not carried to the other.
    ''' </summary>
    Private Sub CollectBasicSupplies2(ByVal IP As String, ByVal Community As String, ByVal versionSNMP As String, ByVal LeParm As Boolean)
        Try
            _logger.TraceLog(ResourceStrings.GetString(82359434), ResourceStrings.GetString(82379739))
            DeviceHomolog = ResourceStrings.GetString(82437252)
            _reportLines.Clear()
            ' The lists are cleared first, so output from the previous device is gone even if this
            ' run fails.
            _detailLines.Clear()

            _logger.TraceLog(ResourceStrings.GetString(82359434), ResourceStrings.GetString(82379712))

            Dim serial As String
            Dim totalGeral As Integer
            Dim modelo As String = ResourceStrings.GetString(82364652)
            ' origem is this routine's trace source, so its entries and outputs can be told apart
            ' from the mono routine's.
            Dim origem As String = ResourceStrings.GetString(82359434)

            serial = QueryValueText(IP, Community, versionSNMP, ResourceStrings.GetString(82390088))

            Dim hojeComHora As String
            Dim hoje As String
            Dim statusEquipamento As String
            Dim modeloManual As String = QueryValueText(IP, Community, versionSNMP, ResourceStrings.GetString(82439233))
            Dim infoEquipamento As String = QueryValueText(IP, Community, versionSNMP, ResourceStrings.GetString(82442456))
            Dim codigoErro As String = HexToString(QueryValueText(IP, Community, versionSNMP, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim textoAlertas As String = HexToString(QueryValueText(IP, Community, versionSNMP, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' The reply's commas and semicolons both act as separators here.
            Dim partes As String() = QueryValueText(IP, Community, versionSNMP, ResourceStrings.GetString(82412659)).Replace(","c, ";"c).Split(New Char() {";"c})
            ' With no ',' or ';' in the reply, the location is empty.
            Dim localizacao As String = If(partes.Length > 1, partes(1), String.Empty)

            hojeComHora = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            hoje = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' This is the same watermark and suffix pair as CollectMonoSupplies2, not the color
            ' pair.
            Dim waterMark As String = ResourceStrings.GetString(82439336)
            Dim sufixo As String = ResourceStrings.GetString(82437233)

            _logger.TraceLog(ResourceStrings.GetString(82359434), ResourceStrings.GetString(82379703))
            ' The trace entry before each read identifies which counter was in progress if the
            ' read fails.
            totalGeral = QueryValueInt(IP, Community, versionSNMP, ResourceStrings.GetString(82365557))
            _logger.TraceLog(ResourceStrings.GetString(82359434), ResourceStrings.GetString(82368496))
            Dim contadorB As Integer = QueryValueInt(IP, Community, versionSNMP, ResourceStrings.GetString(82365965))
            _logger.TraceLog(ResourceStrings.GetString(82359434), ResourceStrings.GetString(82368494))
            Dim contadorC As Integer = QueryValueInt(IP, Community, versionSNMP, ResourceStrings.GetString(82366089))
            _logger.TraceLog(ResourceStrings.GetString(82359434), ResourceStrings.GetString(82368479))
            Dim contadorD As Integer = QueryValueInt(IP, Community, versionSNMP, ResourceStrings.GetString(82368459))
            _logger.TraceLog(ResourceStrings.GetString(82359434), ResourceStrings.GetString(82368423))
            ' The sum of two counters is reported as one value; 700 and 50 give 750.
            Dim contadorSoma As Integer = QueryValueInt(IP, Community, versionSNMP, ResourceStrings.GetString(82370045)) + QueryValueInt(IP, Community, versionSNMP, ResourceStrings.GetString(82369992))
            _logger.TraceLog(ResourceStrings.GetString(82359434), ResourceStrings.GetString(82368405))

            _logger.TraceLog(ResourceStrings.GetString(82359434), ResourceStrings.GetString(82379679))
            statusEquipamento = QueryValueText(IP, Community, versionSNMP, ResourceStrings.GetString(82442432))

            ' The five lines use the same labels and order as CollectMonoSupplies2: total, D, B,
            ' C, sum.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hojeComHora & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82436922) & totalGeral)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hojeComHora & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437526) & contadorD)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hojeComHora & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437538) & contadorB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hojeComHora & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82380239) & contadorC)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & hojeComHora & ResourceStrings.GetString(82438990) & serial & ResourceStrings.GetString(82437485) & contadorSoma)

            _logger.TraceLog(ResourceStrings.GetString(82359434), ResourceStrings.GetString(82379655))
            ' The total fills both count arguments for every supply in this routine.
            PollPrinterStatus(IP, Community, versionSNMP, hoje, totalGeral, totalGeral, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, origem, modelo, _deviceSerial, serial)
            PollPrinterStatus(IP, Community, versionSNMP, hoje, totalGeral, totalGeral, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Drum_Photoconductor, _dh.Color_Black, origem, modelo, _deviceSerial, serial)
            PollPrinterStatus(IP, Community, versionSNMP, hoje, totalGeral, totalGeral, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Waste_Toner, _dh.Color_Na, origem, modelo, _deviceSerial, serial)
            ' As in the mono routine, the two transfer components go through CStr.
            PollPrinterStatus(IP, Community, versionSNMP, hoje, totalGeral, totalGeral, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), CStr(_dh.Xerox_Transfer_Belt_Cleaner), _dh.Color_Na, origem, modelo, _deviceSerial, serial)
            PollPrinterStatus(IP, Community, versionSNMP, hoje, totalGeral, totalGeral, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), CStr(_dh.Xerox_Bias_Transfer_Roll), _dh.Color_Na, origem, modelo, _deviceSerial, serial)

            ' Assigned only after the five polls have returned; an earlier SnmpException leaves
            ' the previous device's alerts in place.
            Alertas = GetDeviceAlerts(IP, Community, versionSNMP)

            Eventos = _deviceEvents.GetDeviceAlerts(IP, Community, versionSNMP, serial, _deviceName, _deviceSerial, totalGeral)

            Try
                ' If WriteXMLData throws, SaveInventoryReport is skipped and the error is written
                ' to _errorLog.
                WriteXMLData(IP, Community, versionSNMP, modelo, origem, serial, hojeComHora)
                SaveInventoryReport(_deviceName, _deviceSerial, hojeComHora, modelo, origem, serial, localizacao, infoEquipamento, String.Empty, codigoErro.Replace(","c, "#"c), textoAlertas.Replace(","c, "#"c), IP, modeloManual.Replace(","c, "#"c), waterMark, sufixo)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' The four error lines are written only after they are all added, so one write
                ' covers the whole entry.
                GravaLogError()
            End Try

        Catch ex As SnmpException
            ' SNMP failures are traced under this routine's source string and are not added to
            ' _errorLog.
            _logger.TraceLog(ResourceStrings.GetString(82359434), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

End Class
