' Polls one printer over SNMP (SnmpSharpNet, with SnmpException caught) and turns its answers into
' report rows, supply records, alerts and an inventory entry. There are three variants: a full one
' that records toner, waste, drum and developer supplies through RecordDeviceDetail, a monochrome
' one with a single black toner, and a color one with four toners. Each variant clears the
' class-level _reportLines and _detailLines buffers, then reads text and integer values through
' QueryValueText and QueryValueInt, using keys taken from ResourceStrings. It then appends
' separator-joined rows and fills Alertas and Eventos. It finishes with WriteXMLData and
' SaveInventoryReport. Failures are written to _errorLog and passed to GravaLogError, or to
' _logger in the full variant.
Imports System.Data.SqlClient
Imports SnmpSharpNet
Imports System.Text
Imports TorneRo.Resources.Library
Imports System.Data

Partial Public Class GetData

#Region "Declaracoes"

#End Region

    ''' <summary>
    ''' Full-device variant: reads the serial, description texts, six counters and the status,
    ''' writes six counter rows, then records 13 supplies through RecordDeviceDetail before fetching
    ''' alerts and saving XML and inventory. The whole body sits in a single Try that catches only
    ''' SnmpException, so a failed query stops the remaining steps for this device and the error
    ''' goes only to the trace log. Any other exception type is not caught here and reaches the
    ''' caller. The semOIDSecund argument is accepted but not read in this body.
    ''' </summary>
    Private Sub ProcessFullDevice(ByVal Ip As String, ByVal Comunidade As String, ByVal Versao As String, ByVal semOIDSecund As Boolean)
        Try
            ' Progress traces share their first argument, so every step of this method is logged
            ' under the same category.
            _logger.TraceLog(ResourceStrings.GetString(82416009), ResourceStrings.GetString(82379739))
            'recebe homologacao inicialmente
            DeviceHomolog = ResourceStrings.GetString(82437252)
            'limpa arraylist
            _reportLines.Clear()
            ' Both buffers are fields shared by all three variants; clearing them first keeps rows
            ' from the previously polled device out of this device's output.
            _detailLines.Clear()
            _logger.TraceLog(ResourceStrings.GetString(82416009), ResourceStrings.GetString(82379712))

            Dim Serial As String
            ' Vendor and Modelo are fixed resource values, not values read from the device. Modelo
            ' comes from the same resource entry used as the TraceLog category.
            Dim Vendor As String = ResourceStrings.GetString(82433345)
            Dim Modelo As String = ResourceStrings.GetString(82416009)
            'coleta o serial
            Serial = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82390088))
            Dim ContadorTotal, ContadorColor As Integer
            Dim dataHora, data, Estado As String
            Dim Descricao As String = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82439233))
            Dim Detalhe As String = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82442456))
            ' The raw SNMP text has a resource-defined substring stripped out before HexToString
            ' decodes it. TextoHex1 and TextoHex2 use different keys but go through the same
            ' cleanup.
            Dim TextoHex1 As String = HexToString(QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82436163)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim TextoHex2 As String = HexToString(QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82436187)).Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim Tag As String = String.Empty
            ' Two formats of the current time are produced. data goes into the report rows, XML
            ' and inventory, while dataHora goes only to the supply records.
            data = Format(Date.Now, ResourceStrings.GetString(82439080))
            dataHora = Format(Date.Now, ResourceStrings.GetString(82413824))
            Dim Parametro1 As String = ResourceStrings.GetString(82439336)
            Dim Parametro2 As String = ResourceStrings.GetString(82437233)

            'contadores
            _logger.TraceLog(ResourceStrings.GetString(82416009), ResourceStrings.GetString(82379703))
            ' Counters are read before any row is written because ContadorTotal and ContadorColor
            ' are also passed to every RecordDeviceDetail call and to the events query.
            ContadorTotal = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82439498))
            Dim ContadorMono As Integer = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82345953))
            ContadorColor = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82342192))
            Dim ContadorA As Integer = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82345134))
            Dim ContadorB As Integer = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82345044))
            Dim ContadorD As Integer = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82345430))

            _logger.TraceLog(ResourceStrings.GetString(82416009), ResourceStrings.GetString(82379679))
            ' Estado is read here but not translated as in the other two variants.
            ' SaveInventoryReport below receives String.Empty in its place.
            Estado = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82442432))

            '##################################################################
            '                 ESCREVE OS VALORES OID NO MPS
            '##################################################################
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82436922) & ContadorTotal)
            ' Every counter row has the same prefix (device name, device serial, date and printer
            ' serial, joined by the 82438990 separator). Only the label resource and the value
            ' change. For example, ContadorMono = 8000 produces the prefix, the mono label and
            ' "8000".
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82443894) & ContadorMono)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82443870) & ContadorColor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82437526) & ContadorA)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82437538) & ContadorB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82437485) & ContadorD)

            'suprimentos
            _logger.TraceLog(ResourceStrings.GetString(82416009), ResourceStrings.GetString(82379655))
            ' Each call passes three resource keys for one supply, together with a type and color
            ' from _dh. The order is four toners (cyan, magenta, yellow, black), one waste toner
            ' with Color_Na, four drums and four developers. All calls share the same counters,
            ' model, vendor and serials.
            RecordDeviceDetail(Ip, Comunidade, Versao, dataHora, ContadorTotal, ContadorColor, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Cyan, Modelo, Vendor, _deviceSerial, Serial)
            RecordDeviceDetail(Ip, Comunidade, Versao, dataHora, ContadorTotal, ContadorColor, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Magenta, Modelo, Vendor, _deviceSerial, Serial)
            RecordDeviceDetail(Ip, Comunidade, Versao, dataHora, ContadorTotal, ContadorColor, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Yellow, Modelo, Vendor, _deviceSerial, Serial)
            RecordDeviceDetail(Ip, Comunidade, Versao, dataHora, ContadorTotal, ContadorColor, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Black, Modelo, Vendor, _deviceSerial, Serial)
            RecordDeviceDetail(Ip, Comunidade, Versao, dataHora, ContadorTotal, ContadorColor, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, Modelo, Vendor, _deviceSerial, Serial)
            RecordDeviceDetail(Ip, Comunidade, Versao, dataHora, ContadorTotal, ContadorColor, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Cyan, Modelo, Vendor, _deviceSerial, Serial)
            RecordDeviceDetail(Ip, Comunidade, Versao, dataHora, ContadorTotal, ContadorColor, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, Modelo, Vendor, _deviceSerial, Serial)
            RecordDeviceDetail(Ip, Comunidade, Versao, dataHora, ContadorTotal, ContadorColor, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Yellow, Modelo, Vendor, _deviceSerial, Serial)
            RecordDeviceDetail(Ip, Comunidade, Versao, dataHora, ContadorTotal, ContadorColor, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Black, Modelo, Vendor, _deviceSerial, Serial)
            RecordDeviceDetail(Ip, Comunidade, Versao, dataHora, ContadorTotal, ContadorColor, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Developer, _dh.Color_Cyan, Modelo, Vendor, _deviceSerial, Serial)
            RecordDeviceDetail(Ip, Comunidade, Versao, dataHora, ContadorTotal, ContadorColor, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.Developer, _dh.Color_Magenta, Modelo, Vendor, _deviceSerial, Serial)
            RecordDeviceDetail(Ip, Comunidade, Versao, dataHora, ContadorTotal, ContadorColor, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), _dh.Developer, _dh.Color_Yellow, Modelo, Vendor, _deviceSerial, Serial)
            RecordDeviceDetail(Ip, Comunidade, Versao, dataHora, ContadorTotal, ContadorColor, ResourceStrings.GetString(82410169), ResourceStrings.GetString(82410138), ResourceStrings.GetString(82410111), _dh.Developer, _dh.Color_Black, Modelo, Vendor, _deviceSerial, Serial)

            ' Alertas comes from this class's own GetDeviceAlerts, and Eventos from _deviceEvents,
            ' which also gets the serial, device identity and total counter. Both are fields, so
            ' they keep the values of the last device processed.
            Alertas = GetDeviceAlerts(Ip, Comunidade, Versao)
            Eventos = _deviceEvents.GetDeviceAlerts(Ip, Comunidade, Versao, Serial, _deviceName, _deviceSerial, ContadorTotal)
            ' WriteXMLData runs before the inventory save. Because both are inside the outer Try,
            ' an SnmpException from the XML step skips the save.
            WriteXMLData(Ip, Comunidade, Versao, Vendor, Modelo, Serial, data)
            ' Commas in TextoHex1, TextoHex2 and Descricao become '#' before saving, and Tag is
            ' always String.Empty here. The monochrome and color variants pass these texts without
            ' the replacement.
            SaveInventoryReport(_deviceName, _deviceSerial, data, Vendor, Modelo, Serial, Tag, Detalhe, String.Empty, TextoHex1.Replace(","c, "#"c), TextoHex2.Replace(","c, "#"c), Ip, Descricao.Replace(","c, "#"c), Parametro1, Parametro2)

        Catch ex As SnmpException
            ' The exception message is appended to a resource prefix and traced under the same
            ' category as the progress lines; nothing is added to _errorLog here.
            _logger.TraceLog(ResourceStrings.GetString(82416009), ResourceStrings.GetString(82379631) & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Monochrome variant: translates the status, reads four counters plus one derived counter,
    ''' writes six counter rows and one black-toner supply record, then alerts, XML and inventory.
    ''' The supply step and the XML/inventory step each have their own Try that catches any
    ''' Exception and logs it. Each failure in those steps is contained and does not stop the rest.
    ''' The outer Try catches only SnmpException, which covers the status, serial, text and counter
    ''' queries before the supply step. A failure there ends the method with no supply, alert or
    ''' inventory output.
    ''' </summary>
    Private Sub ProcessMonochromeDevice(ByVal Ip As String, ByVal Comunidade As String, ByVal Versao As String, ByVal semOIDSecund As Boolean)
        Try
            Dim Estado, Serial, data As String
            Dim ContadorTotal As Integer
            Dim Modelo, Vendor As String
            Dim ContadorB, ContadorA As Integer
            Dim DescricaoSuprimento, ExtraSuprimento, TipoSuprimento As String
            Dim NivelSuprimento As Integer
            Dim CorSuprimento As String

            ' Parametro1 and Parametro2 are constant resource values passed straight to
            ' SaveInventoryReport; the full variant uses the same two keys.
            Dim Parametro1 As String = ResourceStrings.GetString(82439336)
            Dim Parametro2 As String = ResourceStrings.GetString(82437233)
            data = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim dataHora As String = Format(Date.Now, ResourceStrings.GetString(82413824))
            'limpa arraylist
            _reportLines.Clear()
            _detailLines.Clear()
            ' Modelo uses a monochrome-specific resource entry, while Vendor shares the full
            ' variant's entry.
            Modelo = ResourceStrings.GetString(82421594)
            Vendor = ResourceStrings.GetString(82433345)
            ' Descricao is read with a different key from the full variant's, while Detalhe and
            ' Estado use the same keys.
            Dim Descricao As String = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82345200))
            Dim Detalhe As String = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82442456))
            Estado = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82442432))
            ' The raw status text is compared against five resource values and replaced by the
            ' matching one of five others. A status that matches none of them is kept unchanged,
            ' as is an empty reply.
            Select Case Estado
                Case ResourceStrings.GetString(82437027)
                    Estado = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Estado = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Estado = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Estado = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Estado = ResourceStrings.GetString(82436943)
            End Select
            'coleta o serial
            Serial = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82390088))
            Dim Tag As String = String.Empty
            ' Same strip-then-decode handling as the full variant. Calling ToString on the
            ' returned String does not change the value.
            Dim TextoHex1 As String = HexToString(QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82436163)).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim TextoHex2 As String = HexToString(QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82436187)).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

            'contadores
            ContadorTotal = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82439498))
            ' ContadorB and ContadorA use the same keys as the full variant's B and A counters;
            ' ContadorC is read only by the monochrome and color variants.
            ContadorB = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82345044))
            Dim ContadorC As Integer = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82342111))
            ContadorA = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82345134))
            ' ContadorRestante is the part of the total not covered by A and B. For example, with
            ' a total of 10000, A = 3000 and B = 2500, it gives 10000 - 5500 = 4500. If A + B is
            ' larger than the total, the result is negative and is written as is.
            Dim ContadorRestante As Integer = ContadorTotal - (ContadorA + ContadorB)
            ' ContadorD here uses a different key from the one used by the full and color
            ' variants, but its row below uses the same D label.
            Dim ContadorD As Integer = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82342157))

            '##################################################################
            '                 ESCREVE OS VALORES OID NO MPS
            '##################################################################
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82436922) & ContadorTotal)
            ' Row order differs from the full variant (B before A), and the C and
            ' remaining-counter rows have their own labels. Each row still keeps the shared
            ' four-field prefix.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82437538) & ContadorB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82437526) & ContadorA)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82390642) & ContadorC)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82397900) & ContadorRestante)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82437485) & ContadorD)

            'suprimento
            Try
                ' The single supply uses the same description and level keys as the full variant's
                ' first toner call, but it is recorded as black toner.
                DescricaoSuprimento = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82442369))
                ExtraSuprimento = String.Empty
                Dim VazioSuprimento As String = String.Empty
                TipoSuprimento = _dh.Toner
                NivelSuprimento = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82442309))
                CorSuprimento = _dh.Color_Black
                ' A detail row has ten separator-joined fields: name, device serial, date, printer
                ' serial, total counter, description, extra, empty field, type, level and color.
                ' Extra and the empty field are always blank here.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82438990) & ContadorTotal & ResourceStrings.GetString(82438990) & DescricaoSuprimento & ResourceStrings.GetString(82438990) & ExtraSuprimento & ResourceStrings.GetString(82438990) & VazioSuprimento & ResourceStrings.GetString(82438990) & TipoSuprimento & ResourceStrings.GetString(82438990) & NivelSuprimento & ResourceStrings.GetString(82438990) & CorSuprimento)
                ' SaveSupplyLevel gets dataHora rather than data, and ContadorTotal as the
                ' supply's counter.
                SaveSupplyLevel(_deviceName, _deviceSerial, dataHora, Modelo, Vendor, Serial, TipoSuprimento, CorSuprimento, DescricaoSuprimento, ContadorTotal, ExtraSuprimento, NivelSuprimento)
            Catch ex As Exception
                ' Each error block is bracketed by the same resource line at the start and end.
                ' The date-stamped lines give the context, the IP and the message, and
                ' GravaLogError is then called. Catching here lets alerts and inventory still run
                ' when the supply step fails.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82342630))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ip)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alerts and events are fetched outside the inner Trys. An SnmpException from them
            ' goes to the outer handler and skips the XML and inventory step.
            Alertas = GetDeviceAlerts(Ip, Comunidade, Versao)
            Eventos = _deviceEvents.GetDeviceAlerts(Ip, Comunidade, Versao, Serial, _deviceName, _deviceSerial, ContadorTotal)

            ' WriteXMLData runs before SaveInventoryReport in the same Try. If the XML write
            ' throws, the inventory is not saved for this device.
            Try
                WriteXMLData(Ip, Comunidade, Versao, Vendor, Modelo, Serial, data)
                SaveInventoryReport(_deviceName, _deviceSerial, data, Vendor, Modelo, Serial, Tag, Detalhe, Estado, TextoHex1, TextoHex2, Ip, Descricao, Parametro1, Parametro2)
            Catch ex As Exception
                ' This block logs the context and message but not the IP, unlike the supply and
                ' SNMP blocks.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            'Grava o catch no log de erro SNMP
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' Reached only by SnmpException raised outside the inner Trys. Other exception types
            ' from those queries are not caught here and reach the caller.
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82345675))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ip)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Color variant: follows the monochrome flow (status translation, serial, hex texts, counters,
    ''' rows, supplies, alerts, then XML and inventory), but records four toners, each in its own
    ''' Try. Because each toner is isolated, one failed color does not prevent the others from being
    ''' recorded. As in the monochrome variant, only SnmpException is caught around the code outside
    ''' the inner Trys.
    ''' </summary>
    Private Sub ProcessColorDevice(ByVal Ip As String, ByVal Comunidade As String, ByVal Versao As String, ByVal semOIDSecund As Boolean)
        Try
            Dim Serial, data, Estado As String
            Dim ContadorTotal As Integer
            Dim Modelo, Vendor, dataHora As String
            Dim ContadorColor As Integer
            Dim DescricaoCiano, ExtraCiano, TipoCiano As String
            Dim NivelCiano As Integer
            Dim CorCiano, DescricaoMagenta, ExtraMagenta, TipoMagenta As String
            Dim NivelMagenta As Integer
            Dim CorMagenta, DescricaoAmarelo, ExtraAmarelo, TipoAmarelo As String
            Dim NivelAmarelo As Integer
            Dim CorAmarelo, DescricaoPreto, ExtraPreto, TipoPreto As String
            Dim NivelPreto As Integer
            Dim CorPreto As String

            ' Parametro1 comes from a color-specific resource entry; Parametro2 is shared with the
            ' other two variants.
            Dim Parametro1 As String = ResourceStrings.GetString(82443000)
            Dim Parametro2 As String = ResourceStrings.GetString(82437233)
            data = Format(Date.Now, ResourceStrings.GetString(82439080))
            dataHora = Format(Date.Now, ResourceStrings.GetString(82413824))
            'limpa arraylist
            _reportLines.Clear()
            _detailLines.Clear()
            ' Modelo uses a color-specific resource entry, while Vendor is shared by all three
            ' variants.
            Modelo = ResourceStrings.GetString(82423235)
            Vendor = ResourceStrings.GetString(82433345)
            Dim Descricao As String = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82345200))
            Dim Detalhe As String = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82442456))
            Estado = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82442432))
            ' Same five-way status translation as the monochrome variant; unmatched values pass
            ' through unchanged.
            Select Case Estado
                Case ResourceStrings.GetString(82437027)
                    Estado = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    Estado = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    Estado = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    Estado = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    Estado = ResourceStrings.GetString(82436943)
            End Select
            'coleta o serial
            Serial = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82390088))
            Dim Tag As String = String.Empty
            Dim TextoHex1 As String = HexToString(QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82436163)).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim TextoHex2 As String = HexToString(QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82436187)).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

            'contadores
            ContadorTotal = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82439498))
            ' ContadorColor is the sum of three separately queried counters. For example, 1200 +
            ' 900 + 700 = 2800. If any of the three queries throws, the whole assignment fails and
            ' the outer handler takes over.
            ContadorColor = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82342247)) + QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82342558)) + QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82342507))
            ' ContadorMono uses a key of its own, different from the full variant's mono key, and
            ' ContadorC uses the same key as the monochrome variant's C counter.
            Dim ContadorMono As Integer = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82345173))
            Dim ContadorC As Integer = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82342111))
            Dim ContadorD As Integer = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82345430))

            '##################################################################
            '                 ESCREVE OS VALORES OID NO MPS
            '##################################################################
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82436922) & ContadorTotal)
            ' Five counter rows are written here; unlike the other two variants, there are no A or
            ' B rows.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82443894) & ContadorMono)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82443870) & ContadorColor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82390642) & ContadorC)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82437485) & ContadorD)

            'toner ciano
            Try
                ' Cyan uses the same description and level keys as the full variant's cyan call.
                ' Its Catch is empty, so a failure here adds nothing to _errorLog and processing
                ' moves on to magenta.
                DescricaoCiano = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82442369))
                ExtraCiano = String.Empty
                Dim VazioCiano As String = String.Empty
                TipoCiano = _dh.Toner
                NivelCiano = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82442309))
                CorCiano = _dh.Color_Cyan
                ' The detail row carries ContadorTotal, while the SaveSupplyLevel call below
                ' receives ContadorColor.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82438990) & ContadorTotal & ResourceStrings.GetString(82438990) & DescricaoCiano & ResourceStrings.GetString(82438990) & ExtraCiano & ResourceStrings.GetString(82438990) & VazioCiano & ResourceStrings.GetString(82438990) & TipoCiano & ResourceStrings.GetString(82438990) & NivelCiano & ResourceStrings.GetString(82438990) & CorCiano)
                SaveSupplyLevel(_deviceName, _deviceSerial, dataHora, Modelo, Vendor, Serial, TipoCiano, CorCiano, DescricaoCiano, ContadorColor, ExtraCiano, NivelCiano)
            Catch ex As Exception
            End Try

            'toner magenta
            Try
                ' The magenta keys match the first and third keys of the full variant's magenta
                ' call. A failure writes the same error block as the monochrome supply step.
                DescricaoMagenta = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82442279))
                ExtraMagenta = String.Empty
                Dim VazioMagenta As String = String.Empty
                TipoMagenta = _dh.Toner
                NivelMagenta = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82442715))
                CorMagenta = _dh.Color_Magenta
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82438990) & ContadorTotal & ResourceStrings.GetString(82438990) & DescricaoMagenta & ResourceStrings.GetString(82438990) & ExtraMagenta & ResourceStrings.GetString(82438990) & VazioMagenta & ResourceStrings.GetString(82438990) & TipoMagenta & ResourceStrings.GetString(82438990) & NivelMagenta & ResourceStrings.GetString(82438990) & CorMagenta)
                ' As with cyan, the supply record gets ContadorColor while the detail row keeps
                ' ContadorTotal.
                SaveSupplyLevel(_deviceName, _deviceSerial, dataHora, Modelo, Vendor, Serial, TipoMagenta, CorMagenta, DescricaoMagenta, ContadorColor, ExtraMagenta, NivelMagenta)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82342630))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ip)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            'toner amarelo
            Try
                ' The yellow keys match the first and third keys of the full variant's yellow
                ' toner call.
                DescricaoAmarelo = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82437954))
                ExtraAmarelo = String.Empty
                Dim VazioAmarelo As String = String.Empty
                TipoAmarelo = _dh.Toner
                NivelAmarelo = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82437894))
                CorAmarelo = _dh.Color_Yellow
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82438990) & ContadorTotal & ResourceStrings.GetString(82438990) & DescricaoAmarelo & ResourceStrings.GetString(82438990) & ExtraAmarelo & ResourceStrings.GetString(82438990) & VazioAmarelo & ResourceStrings.GetString(82438990) & TipoAmarelo & ResourceStrings.GetString(82438990) & NivelAmarelo & ResourceStrings.GetString(82438990) & CorAmarelo)
                ' Yellow also passes ContadorColor as the supply's counter.
                SaveSupplyLevel(_deviceName, _deviceSerial, dataHora, Modelo, Vendor, Serial, TipoAmarelo, CorAmarelo, DescricaoAmarelo, ContadorColor, ExtraAmarelo, NivelAmarelo)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82342630))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ip)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            'toner preto
            Try
                ' The black keys match the first and third keys of the full variant's black toner
                ' call.
                DescricaoPreto = QueryValueText(Ip, Comunidade, Versao, ResourceStrings.GetString(82442932))
                ExtraPreto = String.Empty
                Dim VazioPreto As String = String.Empty
                TipoPreto = _dh.Toner
                NivelPreto = QueryValueInt(Ip, Comunidade, Versao, ResourceStrings.GetString(82442856))
                CorPreto = _dh.Color_Black
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data & ResourceStrings.GetString(82438990) & Serial & ResourceStrings.GetString(82438990) & ContadorTotal & ResourceStrings.GetString(82438990) & DescricaoPreto & ResourceStrings.GetString(82438990) & ExtraPreto & ResourceStrings.GetString(82438990) & VazioPreto & ResourceStrings.GetString(82438990) & TipoPreto & ResourceStrings.GetString(82438990) & NivelPreto & ResourceStrings.GetString(82438990) & CorPreto)
                ' Black is the one toner in this variant that passes ContadorTotal to
                ' SaveSupplyLevel; the three colored toners pass ContadorColor.
                SaveSupplyLevel(_deviceName, _deviceSerial, dataHora, Modelo, Vendor, Serial, TipoPreto, CorPreto, DescricaoPreto, ContadorTotal, ExtraPreto, NivelPreto)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82342630))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ip)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alerts and events are fetched after all four toner attempts, whether or not any of
            ' them failed.
            Alertas = GetDeviceAlerts(Ip, Comunidade, Versao)
            Eventos = _deviceEvents.GetDeviceAlerts(Ip, Comunidade, Versao, Serial, _deviceName, _deviceSerial, ContadorTotal)

            ' Same pairing as the monochrome variant: if WriteXMLData throws, SaveInventoryReport
            ' is skipped for this device.
            Try
                WriteXMLData(Ip, Comunidade, Versao, Vendor, Modelo, Serial, data)
                SaveInventoryReport(_deviceName, _deviceSerial, data, Vendor, Modelo, Serial, Tag, Detalhe, Estado, TextoHex1, TextoHex2, Ip, Descricao, Parametro1, Parametro2)
            Catch ex As Exception
                ' As in the monochrome variant, this block records the context and message but not
                ' the IP.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpException
            'Grava o catch no log de erro SNMP
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' Handles SnmpException from the status, serial, text, counter, alert and event
            ' queries. Any rows already added stay in _reportLines, but nothing after the failed
            ' query runs.
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82345675))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & Ip)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

End Class
