' Reads one network printer over SNMP and turns the replies into delimited report lines,
' per-colour supply detail lines, database rows and an XML file. The work happens in one pass. It
' sends a single batched Get for nineteen OIDs, then makes separate QueryValueInt and
' QueryValueText calls for the counters that are not in the batch, and fills the shared
' _reportLines and _detailLines collections. Supply levels are saved through SaveSupplyLevel,
' alerts and events are collected, and WriteXMLData and SaveInventoryReport run last. Each failing
' stage writes a framed block to _errorLog and then calls GravaLogError, and the stages are
' arranged so that some failures stop everything and others only skip one part.
#Region "Imports"
Imports System.Xml
Imports System.Data
Imports System.Management
Imports System.Data.SqlClient

#End Region

Partial Public Class GetData

#Region "Rotina Principal de Leitura SNMP"

    ''' <summary>
    ''' Runs the whole reading for the printer at ip, using the given community string and SNMP
    ''' version text. The order of the work matters: the batched request must succeed before any
    ''' counter is read. The report lines are built before the fax and supply stages, and those
    ''' stages run before alerts, events and the final XML and inventory writes. Exceptions outside
    ''' the inner Try blocks are caught here only when they are SnmpSharpNet.SnmpException. Anything
    ''' else, such as a CInt on a non-numeric counter, propagates to the caller.
    ''' </summary>
    Private Sub QuerySnmpPrinter(ByVal ip As String, ByVal Community As String, ByVal SnmpVersion As String, ByVal SavedDatabase As Boolean)
        ' The outer Try handles only SNMP failures. A timeout or error from the batched request
        ' jumps straight to the final Catch, so nothing is added to the collections and nothing is
        ' written to the XML file or the database.
        Try
            Dim ModeloImpressora As String
            Dim NumeroSerial As String
            Dim result As Object

            ' The community string is wrapped as an OctetString because AgentParameters takes that
            ' type; it is the only credential sent with the request.
            Dim paramC As New SnmpSharpNet.OctetString(Community)

            Dim aparam As New SnmpSharpNet.AgentParameters(paramC)

            ' These two labels are read once here and only passed on to SaveInventoryReport at the
            ' end.
            Dim PrinterImpressionsType As String = ResourceStrings.GetString(82443000)
            Dim FaxImpressionsType As String = ResourceStrings.GetString(82437233)
            ' The date and the time come from two separate DateTime.Now calls. A reading taken at
            ' a day boundary can therefore pair one day's date with the next moment's time. The
            ' date string is the one embedded in every report and detail line.
            Dim dataLeituraStr As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim horaLeituraStr As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            'Limpa as variaveis de listagem de dados
            _reportLines.Clear()

            ' Both collections are instance state shared with the rest of the class, so clearing
            ' them first keeps lines from a previously queried printer out of this one's report.
            ' If the request below fails, they stay empty.
            _detailLines.Clear()

            ' The version text is upper-cased and trimmed before matching, so input such as " v2c
            ' " and "V2C" choose the same branch. The branch that matches sets the protocol
            ' version on aparam, which is what the request below actually uses.
            Select Case SnmpVersion.ToUpper.Trim

                Case ResourceStrings.GetString(82414588)
                    'Definição de parâmetros SNMP e modelo de leitura
                    aparam.Version = SnmpSharpNet.SnmpVersion.Ver1

                    ' The packet assigned to result in each branch is replaced by the return value
                    ' of target.Request further down, so the later CallByName reads always work on
                    ' the reply object.
                    result = New SnmpSharpNet.SnmpV1Packet()

                Case ResourceStrings.GetString(82414568)
                    'Definição de parâmetros SNMP e modelo de leitura
                    aparam.Version = SnmpSharpNet.SnmpVersion.Ver2

                    result = New SnmpSharpNet.SnmpV2Packet()

                Case ResourceStrings.GetString(82414564)
                    'Definição de parâmetros SNMP e modelo de leitura
                    aparam.Version = SnmpSharpNet.SnmpVersion.Ver3

                    result = New SnmpSharpNet.SnmpV3Packet()

            End Select
            'Declara e define os atributos do endereço IP
            Dim ipaddress As New SnmpSharpNet.IpAddress(ip)
            'Declara e define os atributos do alvo de conexão SNMP'

            Dim target As New SnmpSharpNet.UdpTarget(CType(ipaddress, System.Net.IPAddress), 161, 2000, 1)
            'Declara o Pacote SNMP a ser montado
            Dim pdu As New SnmpSharpNet.Pdu(SnmpSharpNet.PduType.Get)
            'Adiciona os OIDs que serão pesquisados
            pdu.VbList.Add(ResourceStrings.GetString(82386066))
            ' All nineteen OIDs go into one Get PDU. The reply is later read by position 0 through
            ' 18 in exactly this order of addition. Inserting, removing or reordering an Add here
            ' shifts every index used by the CallByName reads below, because SNMP returns variable
            ' bindings in request order.
            pdu.VbList.Add(ResourceStrings.GetString(82439233))
            pdu.VbList.Add(ResourceStrings.GetString(82439209))
            pdu.VbList.Add(ResourceStrings.GetString(82436139))
            pdu.VbList.Add(ResourceStrings.GetString(82331539))
            pdu.VbList.Add(ResourceStrings.GetString(82331496))
            pdu.VbList.Add(ResourceStrings.GetString(82397990))
            pdu.VbList.Add(ResourceStrings.GetString(82398015))
            pdu.VbList.Add(ResourceStrings.GetString(82439498))
            pdu.VbList.Add(ResourceStrings.GetString(82331421))
            pdu.VbList.Add(ResourceStrings.GetString(82335991))
            pdu.VbList.Add(ResourceStrings.GetString(82442369))
            pdu.VbList.Add(ResourceStrings.GetString(82442309))
            pdu.VbList.Add(ResourceStrings.GetString(82442279))
            pdu.VbList.Add(ResourceStrings.GetString(82442715))
            pdu.VbList.Add(ResourceStrings.GetString(82437954))
            pdu.VbList.Add(ResourceStrings.GetString(82437894))
            pdu.VbList.Add(ResourceStrings.GetString(82442932))
            pdu.VbList.Add(ResourceStrings.GetString(82442856))


            'Executa o SNMP Request
            Try
                ' The target was built for UDP port 161 with a 2000 ms timeout and one retry. A
                ' printer that does not answer within that window raises an SnmpException, and the
                ' outer Catch handles it. The Finally closes the target's socket whether the
                ' request succeeds or throws.
                result = target.Request(pdu, aparam)
            Finally
                target.Close()
            End Try
            'Variáveis com resultados de cada OID.
            Dim IdentificacaoOID As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' TypeOID is a fixed resource string rather than a value read from the device. The
            ' same value is passed to SaveSupplyLevel, WriteXMLData and SaveInventoryReport.
            Dim TypeOID As String = ResourceStrings.GetString(82433320)
            ' Index 1 keeps the raw serial for SaveInventoryReport. The serial written into every report
            ' line comes from index 4.
            Dim NumeroSerialBruto As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Position 2 holds the description and position 3 the raw model. Neither is used in
            ' the report lines; both feed only SaveInventoryReport, the raw model after the
            ' mapping below.
            Dim DescricaoImpressora As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ModeloImpressora = String.Empty
            Dim ModeloImpressoraBruto As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString


            ''Verifica o resultado de Modelo da Impressão e corrige o Modelo conforme padrões da Classe

            Select Case ModeloImpressoraBruto
                ' The raw model is matched exactly against five known values, and each is replaced
                ' by its normalised name. Any other value, including a small difference in case or
                ' spacing, leaves ModeloImpressora as String.Empty, and that empty value is what
                ' SaveInventoryReport receives.
                Case ResourceStrings.GetString(82437027)
                    ModeloImpressora = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    ModeloImpressora = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    ModeloImpressora = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    ModeloImpressora = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    ModeloImpressora = ResourceStrings.GetString(82436943)

            End Select
            NumeroSerial = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' The value at position 5 is kept only for SaveInventoryReport.
            Dim version As String = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Positions 6 and 7 are reduced by stripping every occurrence of a resource string,
            ' and the remainder is handed to HexToString. The decoded results are passed only to
            ' SaveInventoryReport.
            Dim [type] As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))


            Dim type2 As String = HexToString(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' Positions 8, 9 and 10 are converted with CInt. A non-numeric or out-of-range value
            ' throws InvalidCastException or OverflowException. That exception is not an
            ' SnmpException, so it leaves the method uncaught before any report line is written.
            ' TotalPrinterOld from position 8 is reused as the counter in every detail line and in
            ' the event call.
            Dim TotalPrinterOld As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim TotalPrinter As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim TotalFaxOld As Integer = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)

#Region "Variáveis com Informação de Total de Impressões de Cópia e Fax"
            ' These counters are not part of the batched reply. Each one is fetched by its own
            ' QueryValueInt call with the same ip, community and version. They are read in pairs,
            ' and each LastRead value is the first of the pair minus the second; for example 1200
            ' and 1150 give 50.
            Dim TotalPrinterColorOld As Integer = QueryValueInt(ip, Community, SnmpVersion, ResourceStrings.GetString(82336593))
            Dim TotalPrinterColor As Integer = QueryValueInt(ip, Community, SnmpVersion, ResourceStrings.GetString(82336552))
            Dim TotalPrinterColorLastRead As Integer = TotalPrinterColorOld - TotalPrinterColor
            Dim TotalPrinterBlackOld As Integer = QueryValueInt(ip, Community, SnmpVersion, ResourceStrings.GetString(82336515))
            Dim TotalPrinterBlack As Integer = QueryValueInt(ip, Community, SnmpVersion, ResourceStrings.GetString(82336986))
            Dim TotalPrinterBlackLastRead As Integer = TotalPrinterBlackOld - TotalPrinterBlack
            Dim TotalCopyOld As Integer = QueryValueInt(ip, Community, SnmpVersion, ResourceStrings.GetString(82336949))
            Dim TotalCopy As Integer = QueryValueInt(ip, Community, SnmpVersion, ResourceStrings.GetString(82336908))
            Dim TotalCopyLastRead As Integer = TotalCopyOld - TotalCopy
            Dim TotalCopyColorOld As Integer = QueryValueInt(ip, Community, SnmpVersion, ResourceStrings.GetString(82336871))
            Dim TotalCopyColor As Integer = QueryValueInt(ip, Community, SnmpVersion, ResourceStrings.GetString(82336830))
            Dim TotalCopyColorLastRead As Integer = TotalCopyColorOld - TotalCopyColor
            Dim Total_Printer_Print_Even_SImplex_Old As Integer = QueryValueInt(ip, Community, SnmpVersion, ResourceStrings.GetString(82336777))
            Dim Total_Printer_Print_Even_SImplex_New As Integer = QueryValueInt(ip, Community, SnmpVersion, ResourceStrings.GetString(82337248))
            Dim Total_Printer_Print_Even_SImplex_Last_Read As Integer = Total_Printer_Print_Even_SImplex_Old - Total_Printer_Print_Even_SImplex_New
            Dim Total_Printer_Print_Even_SImplex_Monochrome_Old As Integer = QueryValueInt(ip, Community, SnmpVersion, ResourceStrings.GetString(82337211))
            Dim Total_Printer_Print_Even_SImplex_Monochrome_New As Integer = QueryValueInt(ip, Community, SnmpVersion, ResourceStrings.GetString(82337170))
            Dim Total_Printer_Print_Even_SImplex_Monochrome_Last_Read As Integer = Total_Printer_Print_Even_SImplex_Monochrome_Old - Total_Printer_Print_Even_SImplex_Monochrome_New
            Dim Total_Printer_Print_Even_SImplex_Color_Old As Integer = QueryValueInt(ip, Community, SnmpVersion, ResourceStrings.GetString(82337133))
            Dim Total_Printer_Print_Even_SImplex_Color_New As Integer = QueryValueInt(ip, Community, SnmpVersion, ResourceStrings.GetString(82337092))
            Dim Total_Printer_Print_Even_SImplex_Color_Last_Read As Integer = Total_Printer_Print_Even_SImplex_Color_Old - Total_Printer_Print_Even_SImplex_Color_New
            Dim Total_Printer_Print_1_SImplex_Duplex_Old As Integer = QueryValueInt(ip, Community, SnmpVersion, ResourceStrings.GetString(82337055))
            Dim Total_Printer_Print_1_SImplex_Duplex_New As Integer = QueryValueInt(ip, Community, SnmpVersion, ResourceStrings.GetString(82337526))
            Dim Total_Printer_Print_1_SImplex_Duplex_Last_Read As Integer = Total_Printer_Print_1_SImplex_Duplex_Old - Total_Printer_Print_1_SImplex_Duplex_New
#End Region

#Region "Adiciona na coleção método monocromático de leitura - Impressão de Cópias e Fax"
            ' Every report line has the same shape. Device name, device serial, reading date and
            ' the serial from position 4 are joined with the same separator string, followed by a
            ' counter label and the counter value. So with fields A, B, D and S, separator s,
            ' label L and value 7, the line is A s B s D s S L 7. Lines are added in a fixed
            ' order, and the first three are written for every printer.
            _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82436922) & CStr(TotalPrinterOld)))

            _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82443894) & CStr(TotalPrinter)))

            _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82443870) & CStr(TotalFaxOld)))

#End Region

#Region "Adiciona na coleção método Colorido de leitura - Impressão de Cópias e Fax"
            ' The three colour counters are also written for every printer, which makes six report
            ' lines in all before the device-specific blocks below.
            _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82380239) & CStr(TotalPrinterColorOld)))
            _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82380196) & CStr(TotalPrinterColor)))
            _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82380222) & CStr(TotalPrinterColorLastRead)))
#End Region

#Region "Verifica se o tipo do plano de cobrança é Black"

            ' Two device names share this branch and add the same three black counter lines, so
            ' they finish with nine report lines. The name is compared with Equals, which is
            ' case-sensitive, so a name that differs only in case gets no black lines.
            If _deviceName.Equals(ResourceStrings.GetString(82337473)) Then
                _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82379870) & CStr(TotalPrinterBlackOld)))
                _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82380147) & CStr(TotalPrinterBlack)))
                _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82380173) & CStr(TotalPrinterBlackLastRead)))
            ElseIf _deviceName.Equals(ResourceStrings.GetString(82410232)) Then
                _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82379870) & CStr(TotalPrinterBlackOld)))
                _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82380147) & CStr(TotalPrinterBlack)))
                _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82380173) & CStr(TotalPrinterBlackLastRead)))
            End If
            'Verifcando se o tipo do plano de cobrança é Impresso e Cópias
            If _deviceName.Equals(ResourceStrings.GetString(82337469)) Then
                ' This third device name is checked in a separate If, but a name can match only
                ' one of the three values, so at most one block runs. This block adds the black
                ' lines plus five more groups of three, giving 6 + 18 = 24 report lines before the
                ' fax stage.
                _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82379870) & CStr(TotalPrinterBlackOld)))
                _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82380147) & CStr(TotalPrinterBlack)))
                _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82380173) & CStr(TotalPrinterBlackLastRead)))

                ' Copy counters follow in the same three-line pattern of first reading, second
                ' reading, and their difference.
                _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82392937) & CStr(TotalCopyOld)))
                _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82330663) & CStr(TotalCopy)))
                _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82330673) & CStr(TotalCopyLastRead)))


                ' Colour copy counters, same three-line pattern.
                _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82337453) & CStr(TotalCopyColorOld)))
                _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82337436) & CStr(TotalCopyColor)))
                _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82337413) & CStr(TotalCopyColorLastRead)))


                ' The remaining groups write the four QueryValueInt pairs for the simplex,
                ' monochrome, colour and duplex counters in that order. Their labels and values
                ' must stay paired exactly as shown.
                _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82349351) & CStr(Total_Printer_Print_Even_SImplex_Old)))
                _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82330749) & CStr(Total_Printer_Print_Even_SImplex_New)))
                _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82330775) & CStr(Total_Printer_Print_Even_SImplex_Last_Read)))

                _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82395569) & CStr(Total_Printer_Print_Even_SImplex_Monochrome_Old)))
                _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82330696) & CStr(Total_Printer_Print_Even_SImplex_Monochrome_New)))
                _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82330722) & CStr(Total_Printer_Print_Even_SImplex_Monochrome_Last_Read)))

                _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82337387) & CStr(Total_Printer_Print_Even_SImplex_Color_Old)))
                _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82337360) & CStr(Total_Printer_Print_Even_SImplex_Color_New)))
                _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82337343) & CStr(Total_Printer_Print_Even_SImplex_Color_Last_Read)))

                _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82401323) & CStr(Total_Printer_Print_1_SImplex_Duplex_Old)))
                _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82337307) & CStr(Total_Printer_Print_1_SImplex_Duplex_New)))
                _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82337285) & CStr(Total_Printer_Print_1_SImplex_Duplex_Last_Read)))
            End If


#End Region


            ' The fax stage has its own Try with an empty Catch. A failure in any of the eight
            ' reads or conversions is discarded and the reading carries on to the supply stage.
            ' Both fax lines are added only after all eight values are summed, so either both
            ' lines appear or neither does.
            Try

#Region "Montagem de Array dos totais de impressão do fax"
                Dim TotalFaxNew As Integer
                ' The new fax total is the sum of eight separate QueryValueText results, each
                ' converted with CInt. For example, 10, 0, 5, 0, 0, 2, 0 and 0 give 17. A text
                ' value that CInt cannot convert ends the block here.
                TotalFaxNew = CInt(QueryValueText(ip, Community, SnmpVersion, ResourceStrings.GetString(82336409)))
                TotalFaxNew = TotalFaxNew + CInt(QueryValueText(ip, Community, SnmpVersion, ResourceStrings.GetString(82336368)))
                TotalFaxNew = TotalFaxNew + CInt(QueryValueText(ip, Community, SnmpVersion, ResourceStrings.GetString(82336331)))
                TotalFaxNew = TotalFaxNew + CInt(QueryValueText(ip, Community, SnmpVersion, ResourceStrings.GetString(82336290)))
                TotalFaxNew = TotalFaxNew + CInt(QueryValueText(ip, Community, SnmpVersion, ResourceStrings.GetString(82336765)))
                TotalFaxNew = TotalFaxNew + CInt(QueryValueText(ip, Community, SnmpVersion, ResourceStrings.GetString(82336724)))
                TotalFaxNew = TotalFaxNew + CInt(QueryValueText(ip, Community, SnmpVersion, ResourceStrings.GetString(82336687)))
                TotalFaxNew = TotalFaxNew + CInt(QueryValueText(ip, Community, SnmpVersion, ResourceStrings.GetString(82336646)))
                ' Fax lines use the same layout as the other report lines: common prefix, then
                ' label and value.
                _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82390617) & CStr(TotalFaxNew)))
                Dim TotalFaxDiff As Integer = TotalPrinterOld - TotalFaxNew
                _reportLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82390642) & CStr(TotalFaxDiff)))

#End Region

            Catch

            End Try


            ' The supply stage reads four colours in the fixed order black, cyan, magenta and
            ' yellow. Each colour adds a detail line and then calls SaveSupplyLevel. If any read
            ' or conversion throws, the colours already processed stay recorded, the rest are
            ' skipped, and the error block below is logged. Processing then continues with alerts
            ' and events.
            Try

#Region "Declaração de Variáveis"
                Dim TechnologyMonitorType As String
                Dim DeviceSerialColor As String
                Dim DeviceSerialInk As String
                Dim DeviceInk As String
                Dim DeviceInkLevel As Integer
                Dim DeviceInkType As String
#End Region

                TechnologyMonitorType = String.Empty
                ' DeviceSerialColor and DeviceInk are taken from _dh once and reused unchanged in
                ' all four colour records; DeviceSerialInk is reset to String.Empty each time.
                DeviceSerialColor = CStr(_dh.Spl_Serial_Doc)
                DeviceSerialInk = String.Empty
                DeviceInk = _dh.Ink_Cartridge

#Region "Leitura de nivel de refil de Black"
                DeviceInkLevel = 0
                DeviceInkType = String.Empty

                ' Each colour uses two consecutive reply positions: the odd one is the monitoring
                ' type and the next even one is the level. Black uses 11 and 12, cyan 13 and 14,
                ' magenta 15 and 16, and yellow 17 and 18. The field separator is stripped from
                ' the type text so that it cannot split the delimited detail line into extra
                ' fields.
                TechnologyMonitorType = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                ' CInt on the level throws for a non-numeric reply, and that routes control to the
                ' supply stage's Catch.
                DeviceInkLevel = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                DeviceInkType = _dh.Color_Black
                ' The detail line then joins eleven fields with the separator. They are the common
                ' four, the counter from position 8, the monitoring type, DeviceSerialColor, the
                ' empty DeviceSerialInk, DeviceInk, the level, and the colour name. The same
                ' values then go to SaveSupplyLevel along with the reading time and the fixed
                ' TypeOID. The save for each colour happens right after its detail line.
                DeviceSerialInk = String.Empty
                'Registra dados obtidos do equipamento
                _detailLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82438990) & CStr(TotalPrinterOld) & ResourceStrings.GetString(82438990) & TechnologyMonitorType & ResourceStrings.GetString(82438990) & DeviceSerialColor & ResourceStrings.GetString(82438990) & DeviceSerialInk & ResourceStrings.GetString(82438990) & DeviceInk & ResourceStrings.GetString(82438990) & CStr(DeviceInkLevel) & ResourceStrings.GetString(82438990) & DeviceInkType))
                'Grava dados no Banco de dados.
                SaveSupplyLevel(_deviceName, _deviceSerial, horaLeituraStr, IdentificacaoOID, TypeOID, NumeroSerial, _dh.Ink_Cartridge, _dh.Color_Black, TechnologyMonitorType, TotalPrinterOld, DeviceSerialColor, DeviceInkLevel)
#End Region

#Region "Leitura de nivel de refil de Cyan"
                ' The cyan record repeats the black pattern using reply positions 13 and 14.
                TechnologyMonitorType = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                DeviceInkLevel = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                DeviceInkType = _dh.Color_Cyan
                DeviceSerialInk = String.Empty
                'Registra dados obtidos do equipamento
                _detailLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82438990) & CStr(TotalPrinterOld) & ResourceStrings.GetString(82438990) & TechnologyMonitorType & ResourceStrings.GetString(82438990) & DeviceSerialColor & ResourceStrings.GetString(82438990) & DeviceSerialInk & ResourceStrings.GetString(82438990) & DeviceInk & ResourceStrings.GetString(82438990) & CStr(DeviceInkLevel) & ResourceStrings.GetString(82438990) & DeviceInkType))

                'Grava dados no Banco de dados.
                SaveSupplyLevel(_deviceName, _deviceSerial, horaLeituraStr, IdentificacaoOID, TypeOID, NumeroSerial, _dh.Ink_Cartridge, _dh.Color_Cyan, TechnologyMonitorType, TotalFaxOld, DeviceSerialColor, DeviceInkLevel)
#End Region

#Region "Leitura de nivel de refil de Magenta"
                ' The magenta record uses reply positions 15 and 16.
                TechnologyMonitorType = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                DeviceInkLevel = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 16), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                DeviceInkType = _dh.Color_Magenta
                DeviceSerialInk = String.Empty
                'Registra dados obtidos do equipamento
                _detailLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82438990) & CStr(TotalPrinterOld) & ResourceStrings.GetString(82438990) & TechnologyMonitorType & ResourceStrings.GetString(82438990) & DeviceSerialColor & ResourceStrings.GetString(82438990) & DeviceSerialInk & ResourceStrings.GetString(82438990) & DeviceInk & ResourceStrings.GetString(82438990) & CStr(DeviceInkLevel) & ResourceStrings.GetString(82438990) & DeviceInkType))

                'Grava dados no Banco de dados.
                SaveSupplyLevel(_deviceName, _deviceSerial, horaLeituraStr, IdentificacaoOID, TypeOID, NumeroSerial, _dh.Ink_Cartridge, _dh.Color_Magenta, TechnologyMonitorType, TotalFaxOld, DeviceSerialColor, DeviceInkLevel)
#End Region

#Region "Leitura de nivel de refil de Yellow"
                ' The yellow record uses reply positions 17 and 18, the last two entries of the
                ' batched reply.
                TechnologyMonitorType = CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 17), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82438990), String.Empty)
                DeviceInkLevel = CInt(CallByName(CallByName(CallByName(result, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 18), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                DeviceInkType = _dh.Color_Yellow
                DeviceSerialInk = String.Empty
                'Registra dados obtidos do equipamento
                _detailLines.Add((_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dataLeituraStr & ResourceStrings.GetString(82438990) & NumeroSerial & ResourceStrings.GetString(82438990) & CStr(TotalPrinterOld) & ResourceStrings.GetString(82438990) & TechnologyMonitorType & ResourceStrings.GetString(82438990) & DeviceSerialColor & ResourceStrings.GetString(82438990) & DeviceSerialInk & ResourceStrings.GetString(82438990) & DeviceInk & ResourceStrings.GetString(82438990) & CStr(DeviceInkLevel) & ResourceStrings.GetString(82438990) & DeviceInkType))

                'Grava dados no Banco de dados.
                SaveSupplyLevel(_deviceName, _deviceSerial, horaLeituraStr, IdentificacaoOID, TypeOID, NumeroSerial, _dh.Ink_Cartridge, _dh.Color_Yellow, TechnologyMonitorType, TotalFaxOld, DeviceSerialColor, DeviceInkLevel)
#End Region

            Catch exErrorReadingEventsOIDs As Exception

                ' Each error entry is framed by the same separator line before and after. The
                ' inner lines carry a date stamp, a message, the printer IP and the exception
                ' text. This keeps one failure readable as a single block once GravaLogError
                ' writes it out.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335931))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exErrorReadingEventsOIDs.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError is called straight after the block is added, so the failure is
                ' written out even though the method goes on to alerts, events and the final
                ' writes.
                GravaLogError()

            End Try


            'Retornar com informações sobre alertas na impressora.
            Alertas = GetDeviceAlerts(ip, Community, SnmpVersion)

            ' Alerts and events are gathered after both optional stages, whatever their outcome,
            ' and the results are stored in the class members Alertas and Eventos. The event call
            ' receives the serial from position 4 and the counter from position 8. An exception
            ' from either call is outside the inner Try blocks and is caught here only if it is an
            ' SnmpException.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, Community, SnmpVersion, NumeroSerial, _deviceName, _deviceSerial, TotalPrinterOld)

            'Escreve as informações no Arquivo XML e no Banco de dados
            Try

                ' The XML write runs first. If it throws, SaveInventoryReport is skipped and only the
                ' error block is logged.
                Call WriteXMLData(ip, Community, SnmpVersion, TypeOID, IdentificacaoOID, NumeroSerial, dataLeituraStr)

                ' The inventory save receives the raw serial from position 1 rather than the
                ' report serial, along with the normalised model (possibly empty), the two
                ' HexToString results and the two labels read at the start.
                Call SaveInventoryReport(_deviceName, _deviceSerial, dataLeituraStr, TypeOID, IdentificacaoOID, NumeroSerial, version, DescricaoImpressora, ModeloImpressora, [type], type2, ip, NumeroSerialBruto, PrinterImpressionsType, FaxImpressionsType)

            Catch ErrorOnWriteData As Exception

                ' A failure in either final write is logged with the same framed layout as the
                ' supply stage and with its own message. The method then ends normally.
                _errorLog.Add(ResourceStrings.GetString(82438662))

                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ErrorOnWriteData.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

        Catch SnmpException As SnmpSharpNet.SnmpException


            ' This handler is reached when the batched request fails or when a QueryValueInt,
            ' QueryValueText or alert call raises an SnmpException. An exception thrown after the
            ' report lines were built leaves those lines in the collections without any XML or
            ' inventory write.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & SnmpException.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' After logging, the method returns without rethrowing, so the caller cannot tell from
            ' this method alone that the SNMP reading failed.
            GravaLogError()
        End Try
    End Sub

#End Region

End Class
