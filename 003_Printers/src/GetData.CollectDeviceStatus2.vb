' Collects one printer's status into shared buffers. It reads identity text and page counters
' through QueryValueText and QueryValueInt, builds a fixed set of report lines in _reportLines,
' then passes the counts to PollPrinterStatus once per consumable. Device alerts and events are
' fetched next, and only after that are WriteXMLData and SaveInventoryReport called with the
' collected values. _reportLines and _detailLines are class state that is cleared at the start of
' every call, so they describe only the device most recently processed. A failure while writing
' output goes to _errorLog and GravaLogError, while an SnmpException raised elsewhere in the
' method is only traced and skips every later step.
Imports TorneRo.Resources.Library

Partial Public Class GetData
    'Informações Sobre Funções e Programas Para obter informações das Impressoras 

    'Declaração da classe com eventos(Arquivamento)

    '#######################################################################################################################
    '### ESTE PROCEDIMENTO TENTA OBTER DADOS DE UMA IMPRESSORA                                                           ###
    '#######################################################################################################################
    Private Sub CollectDeviceStatus2(ByVal Address As String, ByVal Comunity As String, ByVal cddevice As String, ByVal isNetBios As Boolean)
        ' The outer handler catches only SnmpSharpNet.SnmpException. Any other exception type
        ' raised by a query, by PollPrinterStatus or by the integer arithmetic below is not
        ' handled here and reaches the caller.
        Try
            _logger.TraceLog(ResourceStrings.GetString(82360780), ResourceStrings.GetString(82363957))
            ' DeviceHomolog is set before any query runs, so it keeps this value even when a later
            ' query fails.
            DeviceHomolog = ResourceStrings.GetString(82437252)
            Dim serialnumber As String
            Dim serverPpbPrn As Integer
            Dim datetimedevice As String
            Dim leituraPgPrn As Integer
            Dim Add As String, Aad As String, datetimegetprinterdata As String
            Dim leitura1 As Integer, leituraB As Integer, leituraC As Integer
            Dim printerType As String
            Dim serverPpmPrn As Integer
            ' Campo1 and Campo2 hold fixed resource values and are used only as the last two
            ' arguments of SaveInventoryReport.
            Dim Campo1 As String = ResourceStrings.GetString(82443000)
            Dim Campo2 As String = ResourceStrings.GetString(82437233)
            ' Two timestamps are taken with different format patterns. datetimedevice goes into
            ' every report line and into WriteXMLData and SaveInventoryReport, while
            ' datetimegetprinterdata is passed only to PollPrinterStatus. Because these are two
            ' separate Date.Now reads, they can fall on different seconds.
            datetimedevice = Format(Date.Now, ResourceStrings.GetString(82439080))
            datetimegetprinterdata = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' Both buffers are class fields shared with the rest of GetData. Clearing them first
            ' keeps lines from a previously processed device out of this device's output, and any
            ' content added before a failure is lost on the next call.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Add and Aad are passed unchanged to every PollPrinterStatus call and to WriteXMLData
            ' and SaveInventoryReport. Aad comes from the same resource key that serves as the
            ' first argument of every TraceLog call in this method.
            Add = ResourceStrings.GetString(82364652)
            Aad = ResourceStrings.GetString(82360780)

            ' serialnumber is the serial reported by the device itself, separate from the
            ' _deviceSerial field. Both appear in every report line and in the later output calls.
            serialnumber = QueryValueText(Address, Comunity, cddevice, ResourceStrings.GetString(82390088))
            Dim leitura As String = QueryValueText(Address, Comunity, cddevice, ResourceStrings.GetString(82439233))
            Dim aux_desc As String = QueryValueText(Address, Comunity, cddevice, ResourceStrings.GetString(82442456))
            ' leituraP and Numm run the raw query text through HexToString. Their copies passed to
            ' SaveInventoryReport have two resource strings removed, one of which is the same
            ' string that separates report line fields.
            Dim leituraP As String = HexToString(QueryValueText(Address, Comunity, cddevice, ResourceStrings.GetString(82436163)))
            Dim Numm As String = HexToString(QueryValueText(Address, Comunity, cddevice, ResourceStrings.GetString(82436187)))
            Dim hostname As String = String.Empty

            '#######################################################################################################################################
            '## Bloco de Contadores de Paginas
            '#######################################################################################################################################
            _logger.TraceLog(ResourceStrings.GetString(82360780), ResourceStrings.GetString(82379703))

            ' The counters are read as integers. leituraPgPrn, serverPpmPrn and serverPpbPrn act
            ' as totals, and leituraB and leituraC as the parts that the remainders below subtract
            ' from them.
            leituraPgPrn = QueryValueInt(Address, Comunity, cddevice, ResourceStrings.GetString(82365557))
            serverPpmPrn = QueryValueInt(Address, Comunity, cddevice, ResourceStrings.GetString(82365784))
            serverPpbPrn = QueryValueInt(Address, Comunity, cddevice, ResourceStrings.GetString(82365748))
            leituraB = QueryValueInt(Address, Comunity, cddevice, ResourceStrings.GetString(82366053))
            leituraC = QueryValueInt(Address, Comunity, cddevice, ResourceStrings.GetString(82366001))
            Dim counterPgSnmpCopy As Integer = QueryValueInt(Address, Comunity, cddevice, ResourceStrings.GetString(82363924))
            Dim totalpaginasFax As Integer = QueryValueInt(Address, Comunity, cddevice, ResourceStrings.GetString(82364384))
            Dim totalpaginasscan As Integer = QueryValueInt(Address, Comunity, cddevice, ResourceStrings.GetString(82365965))
            Dim totalpaginasLeitor As Integer = QueryValueInt(Address, Comunity, cddevice, ResourceStrings.GetString(82366438))
            Dim totalpaginasMonitor As Integer = QueryValueInt(Address, Comunity, cddevice, ResourceStrings.GetString(82439498))
            ' resto1 is the part of leituraPgPrn not covered by leituraB and leituraC. For
            ' example, leituraPgPrn 1000 with leituraB 600 and leituraC 300 gives resto 900 and
            ' resto1 100. The result goes negative if the parts exceed the total.
            Dim resto As Integer = leituraC + leituraB
            Dim resto1 As Integer = leituraPgPrn - resto
            ' resto2 and resto3 take the same kind of difference per counter, and they use the
            ' values from before the adjustment below. For example, serverPpmPrn 700 with leituraB
            ' 600 gives resto2 100.
            Dim resto2 As Integer = serverPpmPrn - leituraB
            Dim resto3 As Integer = serverPpbPrn - leituraC
            ' leitura1 accumulates five separate counters. Visual Basic Integer addition is
            ' overflow-checked, so a total above Integer.MaxValue raises OverflowException, which
            ' the outer handler does not catch.
            leitura1 = QueryValueInt(Address, Comunity, cddevice, ResourceStrings.GetString(82364351))
            leitura1 = leitura1 + QueryValueInt(Address, Comunity, cddevice, ResourceStrings.GetString(82364298))
            leitura1 = leitura1 + QueryValueInt(Address, Comunity, cddevice, ResourceStrings.GetString(82364249))
            leitura1 = leitura1 + QueryValueInt(Address, Comunity, cddevice, ResourceStrings.GetString(82364212))
            leitura1 = leitura1 + QueryValueInt(Address, Comunity, cddevice, ResourceStrings.GetString(82364163))

            _logger.TraceLog(ResourceStrings.GetString(82360780), ResourceStrings.GetString(82379679))
            printerType = QueryValueText(Address, Comunity, cddevice, ResourceStrings.GetString(82442432))

            ' Only when _deviceName equals a specific resource string are leituraC and leituraB
            ' added back into serverPpbPrn and serverPpmPrn. Because this happens after resto2 and
            ' resto3 are computed, with serverPpmPrn 700 and leituraB 600 the report shows
            ' serverPpmPrn 1300 but resto2 still 100. PollPrinterStatus also receives the adjusted
            ' serverPpbPrn.
            Dim ResultRotine As Boolean = _deviceName.Equals(ResourceStrings.GetString(82362617))
            If ResultRotine Then
                serverPpbPrn = serverPpbPrn + leituraC
                serverPpmPrn = serverPpmPrn + leituraB
            End If

            ' Each of the thirteen report lines has the same prefix: device name, _deviceSerial,
            ' datetimedevice and serialnumber, joined by one separator resource string. A per-line
            ' label resource follows, then the value, which is converted to text by the string
            ' concatenation.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & datetimedevice & ResourceStrings.GetString(82438990) & serialnumber & ResourceStrings.GetString(82436922) & leituraPgPrn)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & datetimedevice & ResourceStrings.GetString(82438990) & serialnumber & ResourceStrings.GetString(82443894) & serverPpmPrn)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & datetimedevice & ResourceStrings.GetString(82438990) & serialnumber & ResourceStrings.GetString(82443870) & serverPpbPrn)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & datetimedevice & ResourceStrings.GetString(82438990) & serialnumber & ResourceStrings.GetString(82380222) & leituraB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & datetimedevice & ResourceStrings.GetString(82438990) & serialnumber & ResourceStrings.GetString(82380196) & leituraC)
            ' This line and the two after it report sums built inline. The first is leituraC plus
            ' leituraB, taken from the unadjusted parts and not from serverPpmPrn or serverPpbPrn.
            ' The second is copy plus fax, and the third is scan plus totalpaginasLeitor.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & datetimedevice & ResourceStrings.GetString(82438990) & serialnumber & ResourceStrings.GetString(82380239) & (leituraC + leituraB))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & datetimedevice & ResourceStrings.GetString(82438990) & serialnumber & ResourceStrings.GetString(82437526) & (counterPgSnmpCopy + totalpaginasFax))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & datetimedevice & ResourceStrings.GetString(82438990) & serialnumber & ResourceStrings.GetString(82437538) & (totalpaginasscan + totalpaginasLeitor))
            ' The three remainders computed earlier are reported here unchanged, so they do not
            ' reflect the adjustment made for the matching device name.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & datetimedevice & ResourceStrings.GetString(82438990) & serialnumber & ResourceStrings.GetString(82379870) & resto1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & datetimedevice & ResourceStrings.GetString(82438990) & serialnumber & ResourceStrings.GetString(82380173) & resto2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & datetimedevice & ResourceStrings.GetString(82438990) & serialnumber & ResourceStrings.GetString(82380147) & resto3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & datetimedevice & ResourceStrings.GetString(82438990) & serialnumber & ResourceStrings.GetString(82381431) & totalpaginasMonitor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & datetimedevice & ResourceStrings.GetString(82438990) & serialnumber & ResourceStrings.GetString(82437485) & leitura1)

            '#######################################################################################################################################
            '## Bloco de Consumiveis
            '#######################################################################################################################################
            _logger.TraceLog(ResourceStrings.GetString(82360780), ResourceStrings.GetString(82379655))
            ' PollPrinterStatus is called twelve times with the same address, community, device,
            ' timestamp and counters. Each call differs only in its three resource-string
            ' arguments and in the kind and colour values taken from _dh: four Toner colours, four
            ' Drum_Photoconductor colours, then Fuser, Waste_Toner and two more kinds paired with
            ' Color_Na.
            PollPrinterStatus(Address, Comunity, cddevice, datetimegetprinterdata, leituraPgPrn, serverPpbPrn, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, Aad, Add, _deviceSerial, serialnumber)
            PollPrinterStatus(Address, Comunity, cddevice, datetimegetprinterdata, leituraPgPrn, serverPpbPrn, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, Aad, Add, _deviceSerial, serialnumber)
            PollPrinterStatus(Address, Comunity, cddevice, datetimegetprinterdata, leituraPgPrn, serverPpbPrn, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, Aad, Add, _deviceSerial, serialnumber)
            PollPrinterStatus(Address, Comunity, cddevice, datetimegetprinterdata, leituraPgPrn, serverPpbPrn, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, Aad, Add, _deviceSerial, serialnumber)
            PollPrinterStatus(Address, Comunity, cddevice, datetimegetprinterdata, leituraPgPrn, serverPpbPrn, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Drum_Photoconductor, _dh.Color_Black, Aad, Add, _deviceSerial, serialnumber)
            PollPrinterStatus(Address, Comunity, cddevice, datetimegetprinterdata, leituraPgPrn, serverPpbPrn, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Cyan, Aad, Add, _deviceSerial, serialnumber)
            PollPrinterStatus(Address, Comunity, cddevice, datetimegetprinterdata, leituraPgPrn, serverPpbPrn, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Magenta, Aad, Add, _deviceSerial, serialnumber)
            PollPrinterStatus(Address, Comunity, cddevice, datetimegetprinterdata, leituraPgPrn, serverPpbPrn, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Yellow, Aad, Add, _deviceSerial, serialnumber)
            PollPrinterStatus(Address, Comunity, cddevice, datetimegetprinterdata, leituraPgPrn, serverPpbPrn, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Fuser, _dh.Color_Na, Aad, Add, _deviceSerial, serialnumber)
            PollPrinterStatus(Address, Comunity, cddevice, datetimegetprinterdata, leituraPgPrn, serverPpbPrn, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Waste_Toner, _dh.Color_Na, Aad, Add, _deviceSerial, serialnumber)
            ' The last two kind values are converted with CStr before being passed, unlike the
            ' other kinds, which are passed as they are.
            PollPrinterStatus(Address, Comunity, cddevice, datetimegetprinterdata, leituraPgPrn, serverPpbPrn, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), CStr(_dh.Xerox_Transfer_Belt), _dh.Color_Na, Aad, Add, _deviceSerial, serialnumber)
            PollPrinterStatus(Address, Comunity, cddevice, datetimegetprinterdata, leituraPgPrn, serverPpbPrn, ResourceStrings.GetString(82400819), ResourceStrings.GetString(82400788), ResourceStrings.GetString(82401257), CStr(_dh.Xerox_Second_Bias_Transfer_Roll), _dh.Color_Na, Aad, Add, _deviceSerial, serialnumber)

            ' Alertas and Eventos are assigned from two separate GetDeviceAlerts calls. Only the
            ' events call also receives the serial numbers, the device name and leituraPgPrn.
            Alertas = GetDeviceAlerts(Address, Comunity, cddevice)
            Eventos = _deviceEvents.GetDeviceAlerts(Address, Comunity, cddevice, serialnumber, _deviceName, _deviceSerial, leituraPgPrn)

            ' The inner handler catches every exception type, including an SnmpException raised
            ' inside WriteXMLData or SaveInventoryReport. Such failures therefore go to the error
            ' log instead of the trace log, and the method still returns normally.
            Try
                WriteXMLData(Address, Comunity, cddevice, Add, Aad, serialnumber, datetimedevice)
                ' hostname, leituraP and Numm have the same two resource strings stripped before
                ' being passed. aux_desc and leitura are passed as they were read.
                SaveInventoryReport(_deviceName, _deviceSerial, datetimedevice, Add, Aad, serialnumber, hostname.Replace(ResourceStrings.GetString(82414314), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty), aux_desc, String.Empty, leituraP.Replace(ResourceStrings.GetString(82414314), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty), Numm.Replace(ResourceStrings.GetString(82414314), String.Empty).Replace(ResourceStrings.GetString(82438990), String.Empty), Address, leitura, Campo1, Campo2)
            Catch ex As Exception
                ' Each failure writes four _errorLog entries: a banner, a timestamped line, a
                ' timestamped line carrying the exception message, and the banner again.
                ' GravaLogError is then called after they are added.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpSharpNet.SnmpException
            ' Only the exception message is traced. Any report lines already added stay in
            ' _reportLines, and no XML or inventory output is written for this device.
            _logger.TraceLog(ResourceStrings.GetString(82360780), ResourceStrings.GetString(82368734) & ex.Message)
        End Try
    End Sub

End Class
