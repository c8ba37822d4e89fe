' Polls one networked device over SNMP, using its address, a descriptor string and a community
' string, and turns the answers into counter report lines, consumable samples, an XML write, an
' inventory record, and alert and event lists. Each of the three routines runs the same sequence.
' It stamps the time, clears the shared _reportLines, reads text values and maps a status code,
' reads integer counters and derives a few sums, and appends one line per counter. It then reads
' consumable samples, persists inside an inner Try, and finally fetches alerts and events. The
' routines share instance state (_reportLines, _deviceName, _deviceSerial, _errorLog, Alertas,
' Eventos), so calls for different devices must not overlap. The variants differ only in their
' query keys, in how the sum counter is derived, and in which consumables are read and through
' which sampling method.
Imports SnmpSharpNet

Partial Public Class GetData

#Region "  Variables  "

#End Region

#Region " Full Report "

    ''' <summary>
    ''' Builds either 7 or 12 report lines, depending on whether the device name matches the
    ''' special-device key: 6 branch lines plus 1 common line, or 11 plus 1. Only SnmpException is
    ''' caught at the outer level. Any other exception raised outside the inner Try, such as a null
    ''' _deviceName or an integer overflow, reaches the caller.
    ''' </summary>
    Private Sub WriteFullReport(ByVal ip_rede As String, ByVal descricao As String, ByVal comunidade As String)

        Try

            Dim descr As New SnmpSharpNet.OctetString(descricao)
            Dim param As New SnmpSharpNet.AgentParameters(descr)

            ' These two fixed resource values are not read from the device. They go unchanged as
            ' the last two arguments of SaveInventoryReport, in the same position in all three
            ' routines.
            Dim strCode1 As String = ResourceStrings.GetString(82443000)
            Dim strCode2 As String = ResourceStrings.GetString(82437233)

            ' Both timestamps are taken once, before any device query, so every line and record of
            ' this poll carries the same time even if the SNMP round trips are slow. data_hora
            ' goes into the report lines, WriteXMLData and SaveInventoryReport. data, built with a
            ' second format key, goes only to the sample reads.
            Dim data_hora As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim data As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' _reportLines is instance state shared by all three routines. Clearing it here means
            ' that after a successful call it holds only this device's lines, so any consumer must
            ' read it before the next Write*Report call.
            _reportLines.Clear()

            ' The model is a fixed resource value chosen by which routine the caller picks, not a
            ' value reported by the device. Each variant uses its own key here.
            Dim strModel As String = ResourceStrings.GetString(82383003)
            ' Each QueryValueText call sends one request with the same address, descriptor and
            ' community, differing only by key. The serial number read here becomes the fourth
            ' field of every report line and is also passed to the samples, WriteXMLData,
            ' SaveInventoryReport and the event reader.
            Dim strNumSerie As String = QueryValueText(ip_rede, descricao, comunidade, ResourceStrings.GetString(82387172))
            Dim strDetailA As String = QueryValueText(ip_rede, descricao, comunidade, ResourceStrings.GetString(82390491))
            Dim strDetailB As String = QueryValueText(ip_rede, descricao, comunidade, ResourceStrings.GetString(82393683))
            Dim strDetailC As String = QueryValueText(ip_rede, descricao, comunidade, ResourceStrings.GetString(82442456))
            Dim strStatusCode As String = QueryValueText(ip_rede, descricao, comunidade, ResourceStrings.GetString(82442432))
            ' The return values of these two queries are not stored. An SnmpException raised by
            ' either still jumps to the outer handler before any report line is written.
            QueryValueText(ip_rede, descricao, comunidade, ResourceStrings.GetString(82436187))
            QueryValueText(ip_rede, descricao, comunidade, ResourceStrings.GetString(82436163))

            Dim strStatus As String = String.Empty
            ' The device status code is mapped to a status text. If the code matches none of
            ' the five cases, strStatus stays empty, and that empty value is passed to
            ' SaveInventoryReport.
            Select Case strStatusCode
                ' Cases are tested top to bottom and the first match wins, so if two case keys
                ' ever resolved to the same text, only the earlier mapping would take effect.
                Case ResourceStrings.GetString(82437027)
                    strStatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    strStatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    strStatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    strStatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    strStatus = ResourceStrings.GetString(82436943)
            End Select

            ' strBrand feeds WriteXMLData and SaveInventoryReport. The sample reads below pass the
            ' same resource key directly rather than this variable.
            Dim strBrand As String = ResourceStrings.GetString(82390056)

            ' contTotal below queries this same key again, so the two values come from separate
            ' requests and can differ by a few pages if the device prints in between.
            Dim contPages As Integer = QueryValueInt(ip_rede, descricao, comunidade, ResourceStrings.GetString(82387596))
            Dim contCopy1 As Integer = QueryValueInt(ip_rede, descricao, comunidade, ResourceStrings.GetString(82387831))
            Dim contCopy2 As Integer = QueryValueInt(ip_rede, descricao, comunidade, ResourceStrings.GetString(82387746))
            Dim contPrint1 As Integer = QueryValueInt(ip_rede, descricao, comunidade, ResourceStrings.GetString(82388767))
            Dim contPrint2 As Integer = QueryValueInt(ip_rede, descricao, comunidade, ResourceStrings.GetString(82387789))
            Dim contOther As Integer = QueryValueInt(ip_rede, descricao, comunidade, ResourceStrings.GetString(82394065))
            ' Each primary print unit counts twice. For example, contPrint1 = 100 and contPrint2 =
            ' 40 give 100 * 2 + 40 = 240. Under Visual Basic's default integer overflow checking,
            ' a contPrint1 above about 1.07 billion would raise OverflowException, which neither
            ' handler catches.
            Dim contPrintWeighted As Integer = contPrint1 * 2 + contPrint2
            ' Same weighting for copies: contCopy1 = 30 and contCopy2 = 5 give 30 * 2 + 5 = 65.
            Dim contCopyWeighted As Integer = contCopy1 * 2 + contCopy2
            Dim contTotal As Integer = QueryValueInt(ip_rede, descricao, comunidade, ResourceStrings.GetString(82387596))
            Dim contPartial As Integer = QueryValueInt(ip_rede, descricao, comunidade, ResourceStrings.GetString(82388094))
            ' In the normal branch, contSum is the plain sum of the two print counters, e.g. 100 +
            ' 40 = 140. The special-device branch replaces this value.
            Dim contSum As Integer = contPrint1 + contPrint2
            Dim contExtra As Integer = QueryValueInt(ip_rede, descricao, comunidade, ResourceStrings.GetString(82387216))

            ' Only the device name is upper-cased before an ordinal Equals, so the resource value
            ' must itself be upper case for a match to occur. _deviceName must be set before the
            ' call, because ToUpper on a null reference throws.
            Dim isSpecialDevice As Boolean = _deviceName.ToUpper().Equals(ResourceStrings.GetString(82393292))

            ' Adiciona contadores à lista de contadores
            If isSpecialDevice Then
                ' The special branch makes three extra queries. contSum becomes their total
                ' instead of the print sum, e.g. 10 + 20 + 30 = 60. The page, copy, print, other
                ' and weighted counters are still queried above but are not written in this
                ' branch.
                Dim contPart1 As Integer = QueryValueInt(ip_rede, descricao, comunidade, ResourceStrings.GetString(82393856))
                Dim contPart2 As Integer = QueryValueInt(ip_rede, descricao, comunidade, ResourceStrings.GetString(82394329))
                Dim contPart3 As Integer = QueryValueInt(ip_rede, descricao, comunidade, ResourceStrings.GetString(82394302))
                contSum = contPart1
                contSum = contSum + contPart2
                contSum = contSum + contPart3
                ' Every line has the same shape: device name, device serial, timestamp and serial
                ' number joined by one shared separator key, then a per-counter label key glued
                ' directly to the number. The label key is what tells one counter's line from
                ' another.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82436922) & contTotal)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82443894) & contPartial)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82443870) & contSum)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82394151) & contPart1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82394612) & contPart2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82394565) & contPart3)
            Else
                ' The normal branch writes 11 lines in a fixed order: total, partial, sum, pages,
                ' the two copy counters, the two print counters, other, and then both weighted
                ' values.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82436922) & contTotal)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82443894) & contPartial)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82443870) & contSum)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82388777) & contPages)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82388976) & contCopy1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82388944) & contCopy2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82388912) & contPrint1)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82388887) & contPrint2)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82388490) & contOther)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82388822) & contPrintWeighted)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82388842) & contCopyWeighted)
            End If
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82437485) & contExtra)

            ' Nine sample reads follow, each passing three resource keys plus a pair of _dh
            ' members: four Toner reads, one per colour, then four Drum_Photoconductor reads, then
            ' Waste_Toner with Color_Na. contTotal is passed in both counter positions. An
            ' SnmpException part-way through leaves _reportLines filled but the later samples
            ' unread.
            ReadSnmpSample(ip_rede, descricao, comunidade, data, contTotal, contTotal, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, strModel, ResourceStrings.GetString(82390056), _deviceSerial, strNumSerie)
            ReadSnmpSample(ip_rede, descricao, comunidade, data, contTotal, contTotal, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, strModel, ResourceStrings.GetString(82390056), _deviceSerial, strNumSerie)
            ReadSnmpSample(ip_rede, descricao, comunidade, data, contTotal, contTotal, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, strModel, ResourceStrings.GetString(82390056), _deviceSerial, strNumSerie)
            ReadSnmpSample(ip_rede, descricao, comunidade, data, contTotal, contTotal, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, strModel, ResourceStrings.GetString(82390056), _deviceSerial, strNumSerie)
            ReadSnmpSample(ip_rede, descricao, comunidade, data, contTotal, contTotal, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, strModel, ResourceStrings.GetString(82390056), _deviceSerial, strNumSerie)
            ReadSnmpSample(ip_rede, descricao, comunidade, data, contTotal, contTotal, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Cyan, strModel, ResourceStrings.GetString(82390056), _deviceSerial, strNumSerie)
            ReadSnmpSample(ip_rede, descricao, comunidade, data, contTotal, contTotal, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, strModel, ResourceStrings.GetString(82390056), _deviceSerial, strNumSerie)
            ReadSnmpSample(ip_rede, descricao, comunidade, data, contTotal, contTotal, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, strModel, ResourceStrings.GetString(82390056), _deviceSerial, strNumSerie)
            ' Waste_Toner is paired with Color_Na because it has no per-colour variant in this
            ' call list.
            ReadSnmpSample(ip_rede, descricao, comunidade, data, contTotal, contTotal, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, strModel, ResourceStrings.GetString(82390056), _deviceSerial, strNumSerie)

            ' The XML and database writes share this inner Try so that a failure in either is
            ' logged without skipping the alert and event reads below. If WriteXMLData throws,
            ' SaveInventoryReport is not called for this poll.
            Try

                ' WriteXMLData gets the same data_hora string as the report lines. It receives the
                ' brand and model from resources and the serial number from the device.
                WriteXMLData(ip_rede, descricao, comunidade, strBrand, strModel, strNumSerie, data_hora)

                ' The two String.Empty arguments are passed as-is in all three routines. strStatus
                ' may also be empty when the status code matched no case.
                SaveInventoryReport(_deviceName, _deviceSerial, data_hora, strBrand, strModel, strNumSerie, strDetailA, strDetailC, strStatus, String.Empty, String.Empty, ip_rede, strDetailB, strCode1, strCode2)

            Catch ex As Exception
                ' Each failure writes four _errorLog entries: a separator, a timestamped message
                ' key, the timestamped exception message, and a closing separator. GravaLogError
                ' is called only after all four are added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

            ' These run whether or not the inner Try failed. If an SnmpException leaves the
            ' routine earlier, neither assignment happens, and Alertas and Eventos keep whatever a
            ' previous poll stored. The event reader also receives contTotal and the device
            ' identity fields.
            Alertas = GetDeviceAlerts(ip_rede, descricao, comunidade)
            Eventos = _deviceEvents.GetDeviceAlerts(ip_rede, descricao, comunidade, strNumSerie, _deviceName, _deviceSerial, contTotal)

        Catch ex As SnmpException
            ' The outer handler adds the device address between the message and the exception
            ' text, so the log shows which device failed. Any report lines already appended before
            ' the failure stay in _reportLines.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip_rede)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()
        End Try
    End Sub

#End Region

#Region " Compact Report "

    ''' <summary>
    ''' Follows the same sequence as WriteFullReport but always writes exactly 12 report lines, with
    ''' no special-device branch. It drops the two unstored queries, and it reads the waste and drum
    ''' consumables through ReadSnmpSampleDirect instead of ReadSnmpSample.
    ''' </summary>
    Private Sub WriteCompactReport(ByVal ip_rede As String, ByVal descricao As String, ByVal comunidade As String)

        Try

            Dim descr As New SnmpSharpNet.OctetString(descricao)
            Dim param As New SnmpSharpNet.AgentParameters(descr)

            Dim strCode1 As String = ResourceStrings.GetString(82443000)
            Dim strCode2 As String = ResourceStrings.GetString(82437233)

            Dim data_hora As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim data As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            ' A different model key from the full report is used here, so the stored model label
            ' depends only on the routine chosen.
            Dim strModel As String = ResourceStrings.GetString(82383894)
            Dim strNumSerie As String = QueryValueText(ip_rede, descricao, comunidade, ResourceStrings.GetString(82387172))
            Dim strDetailA As String = QueryValueText(ip_rede, descricao, comunidade, ResourceStrings.GetString(82390491))
            ' The third detail value comes from a different key than in WriteFullReport. It still
            ' lands in the same SaveInventoryReport position.
            Dim strDetailB As String = QueryValueText(ip_rede, descricao, comunidade, ResourceStrings.GetString(82439233))
            Dim strDetailC As String = QueryValueText(ip_rede, descricao, comunidade, ResourceStrings.GetString(82442456))
            Dim strStatusCode As String = QueryValueText(ip_rede, descricao, comunidade, ResourceStrings.GetString(82442432))

            Dim strStatus As String = String.Empty
            ' Same five-case status mapping as WriteFullReport: an unmatched code leaves strStatus
            ' empty.
            Select Case strStatusCode
                Case ResourceStrings.GetString(82437027)
                    strStatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    strStatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    strStatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    strStatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    strStatus = ResourceStrings.GetString(82436943)
            End Select

            Dim strBrand As String = ResourceStrings.GetString(82390056)

            ' contPages below queries this same key again, as a separate request.
            Dim contTotal As Integer = QueryValueInt(ip_rede, descricao, comunidade, ResourceStrings.GetString(82387072))
            Dim contPartial As Integer = QueryValueInt(ip_rede, descricao, comunidade, ResourceStrings.GetString(82390916))
            ' Here the sum counter is a difference rather than a sum: contTotal = 5000 and
            ' contPartial = 1200 give 3800. A partial value larger than the total would give a
            ' negative number, which is written as is.
            Dim contSum As Integer = contTotal - contPartial
            Dim contExtra As Integer = QueryValueInt(ip_rede, descricao, comunidade, ResourceStrings.GetString(82387216))
            Dim contPages As Integer = QueryValueInt(ip_rede, descricao, comunidade, ResourceStrings.GetString(82387072))
            Dim contOther As Integer = QueryValueInt(ip_rede, descricao, comunidade, ResourceStrings.GetString(82390956))
            Dim contCopy1 As Integer = QueryValueInt(ip_rede, descricao, comunidade, ResourceStrings.GetString(82390876))
            Dim contCopy2 As Integer = QueryValueInt(ip_rede, descricao, comunidade, ResourceStrings.GetString(82386978))
            ' The print and copy keys differ from WriteFullReport, but the weighting below uses
            ' the same formula, doubling the first counter.
            Dim contPrint1 As Integer = QueryValueInt(ip_rede, descricao, comunidade, ResourceStrings.GetString(82393351))
            Dim contPrint2 As Integer = QueryValueInt(ip_rede, descricao, comunidade, ResourceStrings.GetString(82393823))
            Dim contPrintWeighted As Integer = contPrint1 * 2 + contPrint2
            Dim contCopyWeighted As Integer = contCopy1 * 2 + contCopy2

            ' Adiciona contadores à lista de contadores
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82436922) & contTotal)
            ' Line order differs from the full report: contOther comes right after pages, before
            ' the copy and print counters. Any consumer that reads lines by position must account
            ' for this.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82443894) & contPartial)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82443870) & contSum)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82388777) & contPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82388490) & contOther)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82388976) & contCopy1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82388944) & contCopy2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82388912) & contPrint1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82388887) & contPrint2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82388822) & contPrintWeighted)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82388842) & contCopyWeighted)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82437485) & contExtra)

            ' The four toner reads use ReadSnmpSample with the same keys and _dh members as in
            ' WriteFullReport.
            ReadSnmpSample(ip_rede, descricao, comunidade, data, contTotal, contTotal, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, strModel, ResourceStrings.GetString(82390056), _deviceSerial, strNumSerie)
            ReadSnmpSample(ip_rede, descricao, comunidade, data, contTotal, contTotal, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, strModel, ResourceStrings.GetString(82390056), _deviceSerial, strNumSerie)
            ReadSnmpSample(ip_rede, descricao, comunidade, data, contTotal, contTotal, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, strModel, ResourceStrings.GetString(82390056), _deviceSerial, strNumSerie)
            ReadSnmpSample(ip_rede, descricao, comunidade, data, contTotal, contTotal, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, strModel, ResourceStrings.GetString(82390056), _deviceSerial, strNumSerie)
            ' The remaining reads use ReadSnmpSampleDirect with the same argument shape. Here the
            ' waste-toner read comes before the four drum reads, the reverse of WriteFullReport.
            ReadSnmpSampleDirect(ip_rede, descricao, comunidade, data, contTotal, contTotal, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, strModel, ResourceStrings.GetString(82390056), _deviceSerial, strNumSerie)
            ReadSnmpSampleDirect(ip_rede, descricao, comunidade, data, contTotal, contTotal, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, strModel, ResourceStrings.GetString(82390056), _deviceSerial, strNumSerie)
            ReadSnmpSampleDirect(ip_rede, descricao, comunidade, data, contTotal, contTotal, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Cyan, strModel, ResourceStrings.GetString(82390056), _deviceSerial, strNumSerie)
            ReadSnmpSampleDirect(ip_rede, descricao, comunidade, data, contTotal, contTotal, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, strModel, ResourceStrings.GetString(82390056), _deviceSerial, strNumSerie)
            ReadSnmpSampleDirect(ip_rede, descricao, comunidade, data, contTotal, contTotal, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, strModel, ResourceStrings.GetString(82390056), _deviceSerial, strNumSerie)

            Try

                ' Same inner protection as the full report: a failure in WriteXMLData skips
                ' SaveInventoryReport, but the alert and event reads below still run.
                WriteXMLData(ip_rede, descricao, comunidade, strBrand, strModel, strNumSerie, data_hora)

                SaveInventoryReport(_deviceName, _deviceSerial, data_hora, strBrand, strModel, strNumSerie, strDetailA, strDetailC, strStatus, String.Empty, String.Empty, ip_rede, strDetailB, strCode1, strCode2)

            Catch ex As Exception
                ' Same four-entry error block as the other inner handlers, followed by
                ' GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

            ' Reached after the inner Try whether it succeeded or logged an error. Both lists are
            ' replaced only when no SnmpException occurred earlier.
            Alertas = GetDeviceAlerts(ip_rede, descricao, comunidade)
            Eventos = _deviceEvents.GetDeviceAlerts(ip_rede, descricao, comunidade, strNumSerie, _deviceName, _deviceSerial, contTotal)

        Catch ex As SnmpException
            ' Logs the address and exception message for any SNMP failure in this routine. Partial
            ' report lines already appended stay in _reportLines.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip_rede)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()
        End Try
    End Sub

#End Region

#Region " Extended Report "

    ''' <summary>
    ''' Matches WriteCompactReport in its queries, sums and 12-line layout, differing only in the
    ''' model key and in two extra consumable reads at the end, for 11 sample reads in total.
    ''' </summary>
    Private Sub WriteExtendedReport(ByVal ip_rede As String, ByVal descricao As String, ByVal comunidade As String)

        Try

            Dim descr As New SnmpSharpNet.OctetString(descricao)
            Dim param As New SnmpSharpNet.AgentParameters(descr)

            Dim strCode1 As String = ResourceStrings.GetString(82443000)
            Dim strCode2 As String = ResourceStrings.GetString(82437233)

            Dim data_hora As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim data As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            ' This model key is specific to this routine. Everything else up to the status mapping
            ' uses the same keys as WriteCompactReport.
            Dim strModel As String = ResourceStrings.GetString(82394426)
            Dim strNumSerie As String = QueryValueText(ip_rede, descricao, comunidade, ResourceStrings.GetString(82387172))
            Dim strDetailA As String = QueryValueText(ip_rede, descricao, comunidade, ResourceStrings.GetString(82390491))
            Dim strDetailB As String = QueryValueText(ip_rede, descricao, comunidade, ResourceStrings.GetString(82439233))
            Dim strDetailC As String = QueryValueText(ip_rede, descricao, comunidade, ResourceStrings.GetString(82442456))
            Dim strStatusCode As String = QueryValueText(ip_rede, descricao, comunidade, ResourceStrings.GetString(82442432))

            Dim strStatus As String = String.Empty
            ' Same five-case status mapping: an unmatched code leaves strStatus empty for
            ' SaveInventoryReport.
            Select Case strStatusCode
                Case ResourceStrings.GetString(82437027)
                    strStatus = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    strStatus = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    strStatus = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    strStatus = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    strStatus = ResourceStrings.GetString(82436943)
            End Select

            Dim strBrand As String = ResourceStrings.GetString(82390056)

            Dim contTotal As Integer = QueryValueInt(ip_rede, descricao, comunidade, ResourceStrings.GetString(82387072))
            Dim contPartial As Integer = QueryValueInt(ip_rede, descricao, comunidade, ResourceStrings.GetString(82390916))
            ' As in the compact report, contSum is total minus partial, e.g. 8000 - 2500 = 5500.
            Dim contSum As Integer = contTotal - contPartial
            Dim contExtra As Integer = QueryValueInt(ip_rede, descricao, comunidade, ResourceStrings.GetString(82387216))
            Dim contPages As Integer = QueryValueInt(ip_rede, descricao, comunidade, ResourceStrings.GetString(82387072))
            Dim contOther As Integer = QueryValueInt(ip_rede, descricao, comunidade, ResourceStrings.GetString(82390956))
            Dim contCopy1 As Integer = QueryValueInt(ip_rede, descricao, comunidade, ResourceStrings.GetString(82390876))
            Dim contCopy2 As Integer = QueryValueInt(ip_rede, descricao, comunidade, ResourceStrings.GetString(82386978))
            Dim contPrint1 As Integer = QueryValueInt(ip_rede, descricao, comunidade, ResourceStrings.GetString(82393351))
            Dim contPrint2 As Integer = QueryValueInt(ip_rede, descricao, comunidade, ResourceStrings.GetString(82393823))
            ' Weighted values use the same doubling as the other routines: contPrint1 = 50 and
            ' contPrint2 = 20 give 120.
            Dim contPrintWeighted As Integer = contPrint1 * 2 + contPrint2
            Dim contCopyWeighted As Integer = contCopy1 * 2 + contCopy2

            ' Adiciona contadores à lista de contadores
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82436922) & contTotal)
            ' The line order matches WriteCompactReport exactly, so both variants produce
            ' positionally identical lists.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82443894) & contPartial)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82443870) & contSum)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82388777) & contPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82388490) & contOther)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82388976) & contCopy1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82388944) & contCopy2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82388912) & contPrint1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82388887) & contPrint2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82388822) & contPrintWeighted)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82388842) & contCopyWeighted)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & data_hora & ResourceStrings.GetString(82438990) & strNumSerie & ResourceStrings.GetString(82437485) & contExtra)

            ' The toner reads are identical to the other two routines.
            ReadSnmpSample(ip_rede, descricao, comunidade, data, contTotal, contTotal, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, strModel, ResourceStrings.GetString(82390056), _deviceSerial, strNumSerie)
            ReadSnmpSample(ip_rede, descricao, comunidade, data, contTotal, contTotal, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, strModel, ResourceStrings.GetString(82390056), _deviceSerial, strNumSerie)
            ReadSnmpSample(ip_rede, descricao, comunidade, data, contTotal, contTotal, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, strModel, ResourceStrings.GetString(82390056), _deviceSerial, strNumSerie)
            ReadSnmpSample(ip_rede, descricao, comunidade, data, contTotal, contTotal, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, strModel, ResourceStrings.GetString(82390056), _deviceSerial, strNumSerie)
            ' Waste toner and then the four drums are read through ReadSnmpSampleDirect, in the
            ' same order as the compact report.
            ReadSnmpSampleDirect(ip_rede, descricao, comunidade, data, contTotal, contTotal, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, strModel, ResourceStrings.GetString(82390056), _deviceSerial, strNumSerie)
            ReadSnmpSampleDirect(ip_rede, descricao, comunidade, data, contTotal, contTotal, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, strModel, ResourceStrings.GetString(82390056), _deviceSerial, strNumSerie)
            ReadSnmpSampleDirect(ip_rede, descricao, comunidade, data, contTotal, contTotal, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Cyan, strModel, ResourceStrings.GetString(82390056), _deviceSerial, strNumSerie)
            ReadSnmpSampleDirect(ip_rede, descricao, comunidade, data, contTotal, contTotal, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, strModel, ResourceStrings.GetString(82390056), _deviceSerial, strNumSerie)
            ReadSnmpSampleDirect(ip_rede, descricao, comunidade, data, contTotal, contTotal, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, strModel, ResourceStrings.GetString(82390056), _deviceSerial, strNumSerie)
            ' These two reads are unique to this routine. Fuser and ADF_Maintenance_Kit both use
            ' Color_Na, and they run last, so an SnmpException in an earlier sample read skips
            ' them.
            ReadSnmpSampleDirect(ip_rede, descricao, comunidade, data, contTotal, contTotal, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Fuser, _dh.Color_Na, strModel, ResourceStrings.GetString(82390056), _deviceSerial, strNumSerie)
            ReadSnmpSampleDirect(ip_rede, descricao, comunidade, data, contTotal, contTotal, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.ADF_Maintenance_Kit, _dh.Color_Na, strModel, ResourceStrings.GetString(82390056), _deviceSerial, strNumSerie)

            Try

                ' A failure here skips SaveInventoryReport but not the alert and event reads.
                WriteXMLData(ip_rede, descricao, comunidade, strBrand, strModel, strNumSerie, data_hora)

                SaveInventoryReport(_deviceName, _deviceSerial, data_hora, strBrand, strModel, strNumSerie, strDetailA, strDetailC, strStatus, String.Empty, String.Empty, ip_rede, strDetailB, strCode1, strCode2)

            Catch ex As Exception
                ' Same logging block as the other inner handlers: two separators around the
                ' timestamped message and exception text, then GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

            ' These assignments run only if every SNMP call above completed without throwing
            ' SnmpException.
            Alertas = GetDeviceAlerts(ip_rede, descricao, comunidade)
            Eventos = _deviceEvents.GetDeviceAlerts(ip_rede, descricao, comunidade, strNumSerie, _deviceName, _deviceSerial, contTotal)

        Catch ex As SnmpException
            ' Same outer handling as the other routines. The address, message and exception text
            ' are logged, then GravaLogError is called, and the routine returns normally to its
            ' caller.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip_rede)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()
        End Try
    End Sub

#End Region

End Class
