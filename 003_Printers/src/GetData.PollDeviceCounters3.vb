' Polls one network printer over SNMP in five variants that differ in which counters and supplies
' they read. Each routine stamps the time, clears the shared _reportLines list, reads values with
' QueryValueInt or QueryValueText (PollDeviceCounters3 also sends a raw Get), and appends one
' labelled line per value. It then either calls QueryPrinterCountersWithFallback or hands each
' supply to a ReadSnmpSample variant. After that it runs WriteXMLData and SaveInventoryReport
' inside their own Try and finally assigns Alertas and Eventos. The routines share instance state
' (_reportLines, _errorLog, _deviceName, _deviceSerial, _dh, _deviceEvents), so running two at
' once on one instance would mix their lines.
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Declarations"

#End Region

#Region "Private Supplies Functions"

    ''' <summary>
    ''' Rotina de monitoração de níveis de impressão MONOCROMÁTICO compatível com Printer-MIB
    ''' </summary>
    ''' <param name="udtHost">Host da impressora desejada</param>
    ''' <param name="udtString">Community String da impressora desejada</param>
    Private Sub PollDeviceCounters3(ByVal udtHost As String, ByVal udtString As String, ByVal udtSnmpVerStr As String)
        ' Only SnmpException is caught at this level. Any other exception passes to the caller
        ' with no _errorLog entry, including one from the late-bound serial read or an overflow in
        ' the Integer arithmetic.
        Try
            Dim udtDate As String
            Dim udtStringOid As OctetString
            Dim udtParam As AgentParameters
            ' Typed Object so one variable can hold an SnmpV1Packet, SnmpV2Packet or SnmpV3Packet;
            ' its members are then reached by late binding when the serial is extracted.
            Dim udtResult As Object
            Dim udtRequest As Pdu
            Dim udtDevice As UdpTarget
            Dim udtSerial As String
            Dim udtDeviceType As String

            ' These counters are 32-bit signed Integers, so every QueryValueInt result and the
            ' derived front count live in that range.
            Dim udtTotalImp As Integer
            Dim udtTotalImpBranco As Integer
            Dim udtTotalImpFrente As Integer
            Dim udtTotalImpCopia As Integer

            Dim xverifica As Integer

            '*********
            'Cor Preta
            '*********
            Dim udtTonerPrt As Integer
            Dim udtTonerMaxPrt As Integer
            ' Receives the maximum minus the current toner reading below; no division or
            ' percentage scaling happens anywhere in this routine.
            Dim udtTonerPctPrt As Integer

            Dim udtTonerDescPrt As String

            ' The community string is wrapped in an OctetString only to build udtParam for the raw
            ' Get. Every later read receives the plain udtString again.
            udtStringOid = New OctetString(udtString)
            udtParam = New AgentParameters(udtStringOid)

            ' xModel and xDeviceSerial are fixed resource values, not device readings. They fill
            ' the last two SaveInventoryReport arguments, and the key pair differs between
            ' routines.
            Dim xModel As String = ResourceStrings.GetString(82443000)
            Dim xDeviceSerial As String = ResourceStrings.GetString(82439333)

            'Data Completa
            udtDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            ' _reportLines is instance state reused by every poll routine, so it is emptied first;
            ' without this, lines from the previous printer would be carried into this one's
            ' output.
            _reportLines.Clear()

            ''Verifica a Versão do Protocolo utilizado
            Select Case udtSnmpVerStr.ToUpper.Trim
                ' The version text is trimmed and upper-cased before being compared with three
                ' resource keys, and the matching branch fixes the SNMP version used by the Get
                ' below. If none matches, no branch runs and udtParam keeps the version it was
                ' constructed with.
                Case ResourceStrings.GetString(82414588)
                    udtParam.Version = SnmpVersion.Ver1
                    udtResult = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    udtParam.Version = SnmpVersion.Ver2
                    udtResult = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    udtParam.Version = SnmpVersion.Ver3
                    udtResult = New SnmpV3Packet()
            End Select

            ' udtHost becomes an SnmpSharpNet IpAddress only for the UdpTarget; the QueryValueInt
            ' calls later receive the raw udtHost string.
            Dim udtIP As New IpAddress(udtHost)

            ' The UdpTarget arguments are the address, the standard SNMP agent port 161, a timeout
            ' of 2000 milliseconds and a retry count of 1.
            udtDevice = New UdpTarget(udtIP, 161, 2000, 1)

            ' One Get PDU carries both OIDs, so the serial-related values arrive in a single reply
            ' rather than two requests.
            udtRequest = New Pdu(PduType.Get)

            ' The order these two OIDs are added in sets their positions in the request, which
            ' matters for the index-based read that extracts udtSerial.
            udtRequest.VbList.Add(ResourceStrings.GetString(82386066))
            udtRequest.VbList.Add(ResourceStrings.GetString(82390088))

            ' The Finally closes the UDP socket whether Request returns or throws. An
            ' SnmpException from the request still reaches the outer Catch, after the close.
            Try
                udtResult = udtDevice.Request(udtRequest, udtParam)
            Finally
                udtDevice.Close()
            End Try

            ' Each routine uses a different resource key for the device type. The value is passed
            ' to the fallback counter call, WriteXMLData and SaveInventoryReport.
            udtDeviceType = ResourceStrings.GetString(82389444)

            ' Three late-bound property reads are chained on the reply, with member names taken
            ' from resource strings and the middle read indexed with 1. A missing member or a
            ' Nothing along the chain raises a runtime exception that is not an SnmpException, so
            ' it leaves this routine unlogged.
            udtSerial = CallByName(CallByName(CallByName(udtResult, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' Each counter comes from its own QueryValueInt call given host, community text and
            ' version text, not from udtParam or the Get reply above.
            udtTotalImp = QueryValueInt(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82387596))
            udtTotalImpBranco = QueryValueInt(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82388094))
            ' The front count is derived, not read: 1500 total and 200 blank give 1300. Nothing
            ' clamps the result, so a blank count above the total gives a negative number in the
            ' report.
            udtTotalImpFrente = udtTotalImp - udtTotalImpBranco

            ' The maximum and current toner values are read as two separate Integers so their
            ' difference can be taken on the next lines.
            udtTonerMaxPrt = QueryValueInt(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82388052))
            udtTonerPrt = QueryValueInt(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82387831))
            ' Example: a maximum of 10000 and a current reading of 2500 store 7500. As with the
            ' front count, a current reading above the maximum yields a negative figure.
            udtTonerPctPrt = udtTonerMaxPrt - udtTonerPrt
            xverifica = udtTotalImp - udtTonerMaxPrt
            ' The copy counter appears only on its own report line and takes no part in the
            ' front-count or toner arithmetic.
            udtTotalImpCopia = QueryValueInt(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82387648))

            ' All five routines set udtTonerDescPrt from this same key and pass it as the
            ' description to WriteXMLData and SaveInventoryReport.
            udtTonerDescPrt = ResourceStrings.GetString(82390056)

            ' Every report line has the same shape: device name, separator, device serial,
            ' separator, timestamp, separator, the polled serial, a label resource string, then
            ' the value. The & operator turns Integer values into text.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & udtDate & ResourceStrings.GetString(82438990) & udtSerial & ResourceStrings.GetString(82436922) & udtTotalImp)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & udtDate & ResourceStrings.GetString(82438990) & udtSerial & ResourceStrings.GetString(82443894) & udtTotalImpBranco)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & udtDate & ResourceStrings.GetString(82438990) & udtSerial & ResourceStrings.GetString(82443870) & udtTotalImpFrente)
            ' Only the label key and the value change from line to line; the three toner figures
            ' appear here and nowhere in SaveInventoryReport, which gets empty strings for its
            ' toner positions in this routine.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & udtDate & ResourceStrings.GetString(82438990) & udtSerial & ResourceStrings.GetString(82380239) & udtTonerMaxPrt)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & udtDate & ResourceStrings.GetString(82438990) & udtSerial & ResourceStrings.GetString(82380222) & udtTonerPrt)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & udtDate & ResourceStrings.GetString(82438990) & udtSerial & ResourceStrings.GetString(82380196) & udtTonerPctPrt)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & udtDate & ResourceStrings.GetString(82438990) & udtSerial & ResourceStrings.GetString(82437485) & udtTotalImpCopia)

            ' The last two arguments are the read total and the derived front count.
            ' PollDeviceStatus4 instead passes the total in both positions.
            QueryPrinterCountersWithFallback(udtHost, udtString, udtSnmpVerStr, udtDeviceType, udtSerial, udtTotalImp, udtTotalImpFrente)

            ' This inner Catch takes every exception type. That includes an SnmpException raised
            ' while WriteXMLData or SaveInventoryReport runs, so a failed write is logged here and
            ' the alerts below are still collected.
            Try
                'Sempre gera XML ( Registros )
                WriteXMLData(udtHost, udtString, udtSnmpVerStr, udtTonerDescPrt, udtDeviceType, udtSerial, udtDate)
                ' In this routine the toner, percentage, colour and maximum positions of
                ' SaveInventoryReport are all String.Empty. Only identity, date, description,
                ' type, serial, host and the two fixed resource values are stored.
                SaveInventoryReport(_deviceName, _deviceSerial, udtDate, udtTonerDescPrt, udtDeviceType, udtSerial, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, udtHost, String.Empty, xModel, xDeviceSerial)

            Catch ex As Exception
                ' The block opens and closes with the same separator line and stamps each message
                ' with the udtDate format. Unlike the outer Catch, it does not record the host.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                'Grava LOG no ERROR
                GravaLogError()
            End Try

            ' These run after the writing block, so a write failure does not stop them. An
            ' SnmpException earlier in the routine skips them, and Alertas and Eventos then keep
            ' whatever they held before.
            Alertas = GetDeviceAlerts(udtHost, udtString, udtSnmpVerStr)
            ' The event collector also receives the polled serial, both identity fields and the
            ' total count, which GetDeviceAlerts on this class does not get.
            Eventos = _deviceEvents.GetDeviceAlerts(udtHost, udtString, udtSnmpVerStr, udtSerial, _deviceName, _deviceSerial, udtTotalImp)

        Catch ex As SnmpException
            ' The outer log block adds a line with the host ahead of the exception message, so the
            ' failing printer can be identified from _errorLog alone.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & udtHost)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            'Grava LOG no ERROR
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Rotina de monitoração de níveis de impressão MONOCROMÁTICO extendido
    ''' </summary>
    ''' <param name="udtHost">Host da impressora desejada</param>
    ''' <param name="udtString">Community String da impressora desejada</param>
    Private Sub PollDeviceStatus4(ByVal udtHost As String, ByVal udtString As String, ByVal udtSnmpVerStr As String)
        ' Same structure as PollDeviceCounters3, except that every value comes through
        ' QueryValueText or QueryValueInt with no raw Get.
        Try
            Dim udtDate As String
            Dim udtStringOid As OctetString
            Dim udtParam As AgentParameters
            Dim udtSerial As String
            Dim udtDeviceType As String

            ' Here xverifica is text, because its reply is matched against resource strings in the
            ' Select Case below rather than used in arithmetic.
            Dim xverifica As String

            Dim udtTotalImp As Integer
            Dim udtTotalImpBranco As Integer
            Dim udtTotalImpFrente As Integer
            Dim udtTotalImpCopia As Integer

            'Preto
            Dim udtTonerPrt As String
            ' The toner values stay as strings, so whatever QueryValueText returns reaches
            ' SaveInventoryReport unchanged, with no arithmetic or range check.
            Dim udtTonerMaxPrt As String
            Dim udtTonerPctPrt As String
            Dim udtTonerDescPrt As String

            udtStringOid = New OctetString(udtString)
            udtParam = New AgentParameters(udtStringOid)

            ' This key pair for xModel and xDeviceSerial is one of several combinations across the
            ' five routines. PollTonerLevels and PollTonerAndWaste2 pair the first key with a
            ' different second key.
            Dim xModel As String = ResourceStrings.GetString(82439336)
            Dim xDeviceSerial As String = ResourceStrings.GetString(82437233)

            'Data Completa
            udtDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            ' Cleared before any query so a failed poll never leaves this printer's partial lines
            ' mixed with the previous printer's.
            _reportLines.Clear()

            udtDeviceType = ResourceStrings.GetString(82389422)

            ' The serial is read as text through key 82387172, the same key that PollTonerLevels,
            ' PollTonerAndWaste2 and PollColorCounters use.
            udtSerial = QueryValueText(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82387172))

            udtTonerPrt = QueryValueText(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82390491))

            udtTonerMaxPrt = QueryValueText(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82439233))
            udtTonerPctPrt = QueryValueText(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82442456))

            ' This reading is not reported directly; it only selects the colour text assigned in
            ' the Select Case below.
            xverifica = QueryValueText(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82442432))

            Dim udtCountCor As String = String.Empty

            ' The comparison follows Option Compare, which is Binary unless set otherwise. A reply
            ' matching none of the five keys leaves udtCountCor empty, and that empty text is what
            ' SaveInventoryReport receives.
            Select Case xverifica
                ' Each of the five reply keys maps to its own output key. For example, a reply
                ' equal to the first key's text sets udtCountCor to the text of key 82436987.
                Case ResourceStrings.GetString(82437027)
                    udtCountCor = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    udtCountCor = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    udtCountCor = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    udtCountCor = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    udtCountCor = ResourceStrings.GetString(82436943)
            End Select

            '************
            'Pegando páginas impressas
            '************

            udtTotalImp = QueryValueInt(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82388216))
            ' In this routine the blank and front counts are both read from the device. The front
            ' count is therefore not tied to total minus blank and can disagree with it.
            udtTotalImpBranco = QueryValueInt(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82388190))
            udtTotalImpFrente = QueryValueInt(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82388148))
            ' The copy counter uses the same key as in PollDeviceCounters3, so both routines
            ' report the copy line from one source.
            udtTotalImpCopia = QueryValueInt(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82387648))

            udtTonerDescPrt = ResourceStrings.GetString(82390056)

            ' Only four lines are produced here; the toner figures go to SaveInventoryReport
            ' instead of _reportLines.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & udtDate & ResourceStrings.GetString(82438990) & udtSerial & ResourceStrings.GetString(82436922) & udtTotalImp)
            ' The blank and front lines use label keys 82437526 and 82437538, not the ones
            ' PollDeviceCounters3 uses, so their labels differ from that routine's.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & udtDate & ResourceStrings.GetString(82438990) & udtSerial & ResourceStrings.GetString(82437526) & udtTotalImpBranco)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & udtDate & ResourceStrings.GetString(82438990) & udtSerial & ResourceStrings.GetString(82437538) & udtTotalImpFrente)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & udtDate & ResourceStrings.GetString(82438990) & udtSerial & ResourceStrings.GetString(82437485) & udtTotalImpCopia)

            ' The total is passed in both counter positions because no derived front count exists
            ' here.
            QueryPrinterCountersWithFallback(udtHost, udtString, udtSnmpVerStr, udtDeviceType, udtSerial, udtTotalImp, udtTotalImp)

            ' WriteXMLData and SaveInventoryReport share one Try, so if the XML step throws,
            ' SaveInventoryReport is skipped for this poll.
            Try
                'Sempre gera XML ( Registros )
                WriteXMLData(udtHost, udtString, udtSnmpVerStr, udtTonerDescPrt, udtDeviceType, udtSerial, udtDate)
                ' Unlike PollDeviceCounters3, this call fills the toner, percentage, colour and
                ' maximum positions with the texts read above, and the colour can be empty when no
                ' case matched.
                SaveInventoryReport(_deviceName, _deviceSerial, udtDate, udtTonerDescPrt, udtDeviceType, udtSerial, udtTonerPrt, udtTonerPctPrt, udtCountCor, String.Empty, String.Empty, udtHost, udtTonerMaxPrt, xModel, xDeviceSerial)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                'Grava LOG no ERROR
                GravaLogError()
            End Try

            ' Alert collection follows the same order as the other routines, after persistence and
            ' regardless of whether that succeeded.
            Alertas = GetDeviceAlerts(udtHost, udtString, udtSnmpVerStr)
            Eventos = _deviceEvents.GetDeviceAlerts(udtHost, udtString, udtSnmpVerStr, udtSerial, _deviceName, _deviceSerial, udtTotalImp)

        Catch ex As SnmpException
            ' Logged with the same layout and keys as the other routines, so entries from any poll
            ' variant look alike in _errorLog.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & udtHost)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            'Grava LOG no ERROR
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Rotina de monitoração de níveis de toner, resíduo, cilindro e fusor compatível com Printer-MIB
    ''' </summary>
    ''' <param name="udtHost">Host da impressora desejada</param>
    ''' <param name="udtString">Community String da impressora desejada</param>
    Private Sub PollTonerLevels(ByVal udtHost As String, ByVal udtString As String, ByVal udtSnmpVerStr As String)
        ' Reads page and supply values, then samples four supplies through ReadSnmpSampleRounded,
        ' passing each one the udtDateFull stamp.
        Try
            Dim udtDate As String
            ' A second timestamp built from a different format key is what the sampler calls
            ' receive. It comes from a separate DateTime.Now read, so it can fall a tick after
            ' udtDate.
            Dim udtDateFull As String
            Dim udtSerial As String
            Dim udtDeviceType As String

            Dim udtTotalImp As Integer
            'Preto
            Dim udtTonerDescPrt As String

            ' The fixed model and serial texts here are stored alongside the inventory record and
            ' are not device readings.
            Dim xModel As String = ResourceStrings.GetString(82439336)
            Dim xDeviceSerial As String = ResourceStrings.GetString(82439333)

            'Data Completa
            udtDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            'Data Completa
            udtDateFull = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Emptied before the queries so the six lines below are the only ones this poll leaves
            ' in the list.
            _reportLines.Clear()

            ' The device-type key is specific to this routine and goes to every sampler call and
            ' to the writing step.
            udtDeviceType = ResourceStrings.GetString(82389385)

            udtSerial = QueryValueText(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82387172))

            ' The total is read through key 82387072, which PollTonerAndWaste2 and
            ' PollColorCounters also use for their totals.
            udtTotalImp = QueryValueInt(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82387072))

            ' This reads the same key as udtTotalImp, so both lines report one value from two
            ' separate reads.
            Dim udtTonerPrt As Integer = QueryValueInt(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82387072))
            Dim udtTonerPctPrt As Integer = QueryValueInt(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82390956))
            Dim udtTonerMaxPrt As Integer = QueryValueInt(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82390876))
            ' The four toner-related Integers are reported as separate lines only; none is passed
            ' to SaveInventoryReport.
            Dim udtTonerPrtRestTinta As Integer = QueryValueInt(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82386978))
            Dim udtTotalImpCopia As Integer = QueryValueInt(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82387216))

            ' The same description key is passed directly to each sampler call below, so samplers
            ' and persistence share one description text.
            udtTonerDescPrt = ResourceStrings.GetString(82390056)

            ' The line layout matches the other routines; only the label keys after the polled
            ' serial differ.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & udtDate & ResourceStrings.GetString(82438990) & udtSerial & ResourceStrings.GetString(82436922) & udtTotalImp)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & udtDate & ResourceStrings.GetString(82438990) & udtSerial & ResourceStrings.GetString(82388777) & udtTonerPrt)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & udtDate & ResourceStrings.GetString(82438990) & udtSerial & ResourceStrings.GetString(82388490) & udtTonerPctPrt)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & udtDate & ResourceStrings.GetString(82438990) & udtSerial & ResourceStrings.GetString(82380239) & udtTonerMaxPrt)
            ' Label key 82379870 is shared with PollTonerAndWaste2, which reports the same set of
            ' six readings.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & udtDate & ResourceStrings.GetString(82438990) & udtSerial & ResourceStrings.GetString(82379870) & udtTonerPrtRestTinta)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & udtDate & ResourceStrings.GetString(82438990) & udtSerial & ResourceStrings.GetString(82437485) & udtTotalImpCopia)

            'Pigmento preto
            ReadSnmpSampleRounded(udtHost, udtString, udtSnmpVerStr, udtDateFull, udtTotalImp, udtTotalImp, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, udtDeviceType, ResourceStrings.GetString(82390056), _deviceSerial, udtSerial)
            'Recipiente resíduo tinta
            ReadSnmpSampleRounded(udtHost, udtString, udtSnmpVerStr, udtDateFull, udtTotalImp, udtTotalImp, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, udtDeviceType, ResourceStrings.GetString(82390056), _deviceSerial, udtSerial)
            'Cilindro
            ReadSnmpSampleRounded(udtHost, udtString, udtSnmpVerStr, udtDateFull, udtTotalImp, udtTotalImp, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Drum_Photoconductor, _dh.Color_Black, udtDeviceType, ResourceStrings.GetString(82390056), _deviceSerial, udtSerial)
            'Fusor
            ReadSnmpSampleRounded(udtHost, udtString, udtSnmpVerStr, udtDateFull, udtTotalImp, udtTotalImp, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Fuser, _dh.Color_Na, udtDeviceType, ResourceStrings.GetString(82390056), _deviceSerial, udtSerial)

            ' The four samplers above run before this block. If one raises an SnmpException,
            ' control goes to the outer Catch, and neither persistence nor alert collection
            ' happens for this poll.
            Try
                'Sempre gera XML ( Registros )
                WriteXMLData(udtHost, udtString, udtSnmpVerStr, udtTonerDescPrt, udtDeviceType, udtSerial, udtDate)
                ' The toner positions are String.Empty here, as in PollDeviceCounters3; supply
                ' levels reach output only through the samplers.
                SaveInventoryReport(_deviceName, _deviceSerial, udtDate, udtTonerDescPrt, udtDeviceType, udtSerial, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, udtHost, String.Empty, xModel, xDeviceSerial)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                'Grava LOG no ERROR
                GravaLogError()
            End Try

            ' This runs only after all four samplers and the writing block have finished or been
            ' logged.
            Alertas = GetDeviceAlerts(udtHost, udtString, udtSnmpVerStr)
            Eventos = _deviceEvents.GetDeviceAlerts(udtHost, udtString, udtSnmpVerStr, udtSerial, _deviceName, _deviceSerial, udtTotalImp)

        Catch ex As SnmpException
            ' An SnmpException from any query or sampler ends the routine here with the host and
            ' message recorded.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & udtHost)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            'Grava LOG no ERROR
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Rotina de monitoração de níveis de toner e resíduo compatível com Printer-MIB
    ''' </summary>
    ''' <param name="udtHost">Host da impressora desejada</param>
    ''' <param name="udtString">Community String da impressora desejada</param>
    Private Sub PollTonerAndWaste2(ByVal udtHost As String, ByVal udtString As String, ByVal udtSnmpVerStr As String)
        ' Identical to PollTonerLevels in its reads and report lines; it differs in its
        ' device-type key and in sampling only toner (rounded) and waste (through
        ' ReadSnmpSampleDirect).
        Try
            Dim udtDate As String
            Dim udtDateFull As String
            Dim udtSerial As String
            Dim udtDeviceType As String

            Dim udtTotalImp As Integer
            'Preto
            Dim udtTonerDescPrt As String

            Dim xModel As String = ResourceStrings.GetString(82439336)
            Dim xDeviceSerial As String = ResourceStrings.GetString(82439333)

            'Data Completa
            udtDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            'Data Completa
            udtDateFull = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Cleared so this routine's six lines replace whatever an earlier poll left.
            _reportLines.Clear()

            ' The device-type key distinguishes this routine's records from those of
            ' PollTonerLevels in the sampler and writing calls.
            udtDeviceType = ResourceStrings.GetString(82389361)

            udtSerial = QueryValueText(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82387172))

            udtTotalImp = QueryValueInt(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82387072))

            ' The same key as the total, so the second line repeats the total from a separate
            ' read, as in PollTonerLevels.
            Dim udtTonerPrt As Integer = QueryValueInt(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82387072))
            Dim udtTonerPctPrt As Integer = QueryValueInt(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82390956))
            Dim udtTonerMaxPrt As Integer = QueryValueInt(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82390876))
            Dim udtTonerPrtRestTinta As Integer = QueryValueInt(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82386978))
            ' The copy counter uses key 82387216, shared with PollTonerLevels and
            ' PollColorCounters and different from the key in the two monochrome counter routines.
            Dim udtTotalImpCopia As Integer = QueryValueInt(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82387216))

            udtTonerDescPrt = ResourceStrings.GetString(82390056)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & udtDate & ResourceStrings.GetString(82438990) & udtSerial & ResourceStrings.GetString(82436922) & udtTotalImp)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & udtDate & ResourceStrings.GetString(82438990) & udtSerial & ResourceStrings.GetString(82388777) & udtTonerPrt)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & udtDate & ResourceStrings.GetString(82438990) & udtSerial & ResourceStrings.GetString(82388490) & udtTonerPctPrt)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & udtDate & ResourceStrings.GetString(82438990) & udtSerial & ResourceStrings.GetString(82380239) & udtTonerMaxPrt)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & udtDate & ResourceStrings.GetString(82438990) & udtSerial & ResourceStrings.GetString(82379870) & udtTonerPrtRestTinta)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & udtDate & ResourceStrings.GetString(82438990) & udtSerial & ResourceStrings.GetString(82437485) & udtTotalImpCopia)

            'Pigmento preto
            ReadSnmpSampleRounded(udtHost, udtString, udtSnmpVerStr, udtDateFull, udtTotalImp, udtTotalImp, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, udtDeviceType, ResourceStrings.GetString(82390056), _deviceSerial, udtSerial)
            'Recipiente resíduo tinta
            ReadSnmpSampleDirect(udtHost, udtString, udtSnmpVerStr, udtDateFull, udtTotalImp, udtTotalImp, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, udtDeviceType, ResourceStrings.GetString(82390056), _deviceSerial, udtSerial)

            ' Both sampler calls above finish before persistence. The waste sampler's routine
            ' differs from the toner one, so changing either affects only that supply.
            Try
                'Sempre gera XML ( Registros )
                WriteXMLData(udtHost, udtString, udtSnmpVerStr, udtTonerDescPrt, udtDeviceType, udtSerial, udtDate)
                ' Persistence arguments match PollTonerLevels, so supply values again go out only
                ' through the samplers.
                SaveInventoryReport(_deviceName, _deviceSerial, udtDate, udtTonerDescPrt, udtDeviceType, udtSerial, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, udtHost, String.Empty, xModel, xDeviceSerial)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                'Grava LOG no ERROR
                GravaLogError()
            End Try

            ' Alerts are gathered after persistence, with the same arguments as the other
            ' variants.
            Alertas = GetDeviceAlerts(udtHost, udtString, udtSnmpVerStr)
            Eventos = _deviceEvents.GetDeviceAlerts(udtHost, udtString, udtSnmpVerStr, udtSerial, _deviceName, _deviceSerial, udtTotalImp)

        Catch ex As SnmpException
            ' Same log layout as the other routines: separator, message, host, exception text,
            ' separator.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & udtHost)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            'Grava LOG no ERROR
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Rotina de monitoração de níveis de impressão COLORIDO compatível com Printer-MIB
    ''' </summary>
    ''' <param name="udtHost">Host da impressora desejada</param>
    ''' <param name="udtString">Community String da impressora desejada</param>
    Private Sub PollColorCounters(ByVal udtHost As String, ByVal udtString As String, ByVal udtSnmpVerStr As String)
        ' Reads colour counters, derives two weighted sums, samples four toners and five drum or
        ' waste supplies, then persists and gathers alerts.
        Try
            Dim udtSerial As String
            Dim udtTotalImp As Integer
            Dim udtDate As String
            Dim udtDeviceType As String
            Dim udtDateFull As String
            ' Stays empty unless the device reply matches one of the five keys in the Select Case
            ' below.
            Dim udtCountCor As String
            Dim xverifica As String
            Dim udtTonerDescPrt As String

            Dim udtTotalImpBranco As Integer
            ' The magenta and yellow counts are kept as named variables because the weighted
            ' colour sum below uses them.
            Dim udtCountM As Integer
            Dim udtCountY As Integer
            'Duplex e Digitaliza
            Dim udtTotalImpDuplex As Integer
            Dim udtTotalImpDigitaliza As Integer

            Dim udtStringOid As OctetString
            Dim udtParam As AgentParameters

            udtStringOid = New OctetString(udtString)
            udtParam = New AgentParameters(udtStringOid)

            ' This routine pairs the first key of PollDeviceCounters3 with the second key of
            ' PollDeviceStatus4.
            Dim xModel As String = ResourceStrings.GetString(82443000)
            Dim xDeviceSerial As String = ResourceStrings.GetString(82437233)

            'Data Completa
            udtDate = Format(DateTime.Now, ResourceStrings.GetString(82439080))

            'Data Completa
            udtDateFull = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Cleared before any read so the twelve lines below are this poll's only report
            ' content.
            _reportLines.Clear()

            ' This device-type key is used only here and goes to all nine sampler calls and to the
            ' writing step.
            udtDeviceType = ResourceStrings.GetString(82389337)

            udtSerial = QueryValueText(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82387172))

            ' The three toner values are read as text and passed unchanged to SaveInventoryReport,
            ' as in PollDeviceStatus4.
            Dim udtTonerPrt As String = QueryValueText(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82390491))
            Dim udtTonerMaxPrt As String = QueryValueText(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82439233))
            Dim udtTonerPctPrt As String = QueryValueText(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82442456))

            ' The reply is matched below against the same five keys as PollDeviceStatus4, so both
            ' routines map it to the same colour texts.
            xverifica = QueryValueText(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82442432))

            udtCountCor = String.Empty

            ' A reply outside the five cases leaves the empty string set just above.
            Select Case xverifica
                Case ResourceStrings.GetString(82437027)
                    udtCountCor = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    udtCountCor = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    udtCountCor = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    udtCountCor = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    udtCountCor = ResourceStrings.GetString(82436943)
            End Select

            udtTonerDescPrt = ResourceStrings.GetString(82390056)

            ' The total and several counters below reuse keys that the monochrome supply routines
            ' read for toner, percentage, maximum and residue, so the same device values are
            ' labelled differently here.
            udtTotalImp = QueryValueInt(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82387072))
            udtTotalImpBranco = QueryValueInt(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82390916))
            ' Derived, not read: a total of 1500 and a blank count of 200 give 1300, with no clamp
            ' below zero.
            Dim udtTotalImpFrente As Integer = udtTotalImp - udtTotalImpBranco
            Dim udtTotalImpCopia As Integer = QueryValueInt(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82387216))

            ' The same key as udtTotalImp, so this line repeats the total from a separate read.
            Dim udtCountPrt As Integer = QueryValueInt(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82387072))
            Dim udtCountC As Integer = QueryValueInt(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82390956))
            udtCountM = QueryValueInt(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82390876))
            udtCountY = QueryValueInt(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82386978))
            ' The duplex and scan counts are read for the two weighted sums and their own report
            ' lines.
            udtTotalImpDuplex = QueryValueInt(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82393351))
            udtTotalImpDigitaliza = QueryValueInt(udtHost, udtString, udtSnmpVerStr, ResourceStrings.GetString(82393823))
            ' The duplex count is doubled and the scan count added: 300 duplex and 50 scans give
            ' 650. Integer arithmetic is overflow-checked by default in Visual Basic, so a result
            ' above Integer.MaxValue throws OverflowException, which the outer Catch does not
            ' handle.
            Dim udtSomaDuplex As Integer = udtTotalImpDuplex * 2 + udtTotalImpDigitaliza
            ' Magenta counts double and yellow once: 100 and 40 give 240. The cyan and black
            ' counts are not part of this sum.
            Dim udtSomaCores As Integer = udtCountM * 2 + udtCountY

            ' There are twelve lines in all, each with the same prefix as in the other routines;
            ' the labels identify the counter.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & udtDate & ResourceStrings.GetString(82438990) & udtSerial & ResourceStrings.GetString(82436922) & udtTotalImp)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & udtDate & ResourceStrings.GetString(82438990) & udtSerial & ResourceStrings.GetString(82443894) & udtTotalImpBranco)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & udtDate & ResourceStrings.GetString(82438990) & udtSerial & ResourceStrings.GetString(82443870) & udtTotalImpFrente)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & udtDate & ResourceStrings.GetString(82438990) & udtSerial & ResourceStrings.GetString(82388777) & udtCountPrt)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & udtDate & ResourceStrings.GetString(82438990) & udtSerial & ResourceStrings.GetString(82388490) & udtCountC)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & udtDate & ResourceStrings.GetString(82438990) & udtSerial & ResourceStrings.GetString(82388976) & udtCountM)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & udtDate & ResourceStrings.GetString(82438990) & udtSerial & ResourceStrings.GetString(82388944) & udtCountY)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & udtDate & ResourceStrings.GetString(82438990) & udtSerial & ResourceStrings.GetString(82388912) & udtTotalImpDuplex)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & udtDate & ResourceStrings.GetString(82438990) & udtSerial & ResourceStrings.GetString(82388887) & udtTotalImpDigitaliza)
            ' The two derived sums appear only as report lines; neither is passed to the samplers
            ' or to SaveInventoryReport.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & udtDate & ResourceStrings.GetString(82438990) & udtSerial & ResourceStrings.GetString(82388822) & udtSomaDuplex)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & udtDate & ResourceStrings.GetString(82438990) & udtSerial & ResourceStrings.GetString(82388842) & udtSomaCores)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & udtDate & ResourceStrings.GetString(82438990) & udtSerial & ResourceStrings.GetString(82437485) & udtTotalImpCopia)

            'Toner
            ReadSnmpSample(udtHost, udtString, udtSnmpVerStr, udtDateFull, udtTotalImp, udtTotalImp, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, udtDeviceType, ResourceStrings.GetString(82390056), _deviceSerial, udtSerial)
            ' The four toner calls reuse the key triples that PollTonerLevels passes for toner,
            ' waste, drum and fuser, here tagged with _dh.Toner and the cyan, magenta and yellow
            ' colours.
            ReadSnmpSample(udtHost, udtString, udtSnmpVerStr, udtDateFull, udtTotalImp, udtTotalImp, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, udtDeviceType, ResourceStrings.GetString(82390056), _deviceSerial, udtSerial)
            ReadSnmpSample(udtHost, udtString, udtSnmpVerStr, udtDateFull, udtTotalImp, udtTotalImp, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, udtDeviceType, ResourceStrings.GetString(82390056), _deviceSerial, udtSerial)
            ReadSnmpSample(udtHost, udtString, udtSnmpVerStr, udtDateFull, udtTotalImp, udtTotalImp, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, udtDeviceType, ResourceStrings.GetString(82390056), _deviceSerial, udtSerial)
            'Recipiente resíduo
            ReadSnmpSampleDirect(udtHost, udtString, udtSnmpVerStr, udtDateFull, udtTotalImp, udtTotalImp, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, udtDeviceType, ResourceStrings.GetString(82390056), _deviceSerial, udtSerial)
            'Cilindros
            ReadSnmpSampleDirect(udtHost, udtString, udtSnmpVerStr, udtDateFull, udtTotalImp, udtTotalImp, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, udtDeviceType, ResourceStrings.GetString(82390056), _deviceSerial, udtSerial)
            ' Each drum call has its own key triple and colour, and all go through
            ' ReadSnmpSampleDirect rather than ReadSnmpSample.
            ReadSnmpSampleDirect(udtHost, udtString, udtSnmpVerStr, udtDateFull, udtTotalImp, udtTotalImp, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Cyan, udtDeviceType, ResourceStrings.GetString(82390056), _deviceSerial, udtSerial)
            ReadSnmpSampleDirect(udtHost, udtString, udtSnmpVerStr, udtDateFull, udtTotalImp, udtTotalImp, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, udtDeviceType, ResourceStrings.GetString(82390056), _deviceSerial, udtSerial)
            ReadSnmpSampleDirect(udtHost, udtString, udtSnmpVerStr, udtDateFull, udtTotalImp, udtTotalImp, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, udtDeviceType, ResourceStrings.GetString(82390056), _deviceSerial, udtSerial)

            ' All nine sampler calls above finish before this block runs, and an SnmpException
            ' from any of them skips it entirely.
            Try
                'Sempre gera XML ( Registros )
                WriteXMLData(udtHost, udtString, udtSnmpVerStr, udtTonerDescPrt, udtDeviceType, udtSerial, udtDate)
                ' The toner text, percentage, colour and maximum fill the same positions as in
                ' PollDeviceStatus4, so both routines store comparable inventory fields.
                SaveInventoryReport(_deviceName, _deviceSerial, udtDate, udtTonerDescPrt, udtDeviceType, udtSerial, udtTonerPrt, udtTonerPctPrt, udtCountCor, String.Empty, String.Empty, udtHost, udtTonerMaxPrt, xModel, xDeviceSerial)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                'Grava LOG no ERROR
                GravaLogError()
            End Try

            ' Alerts are taken only after sampling and persistence, with the same arguments as the
            ' monochrome variants.
            Alertas = GetDeviceAlerts(udtHost, udtString, udtSnmpVerStr)
            Eventos = _deviceEvents.GetDeviceAlerts(udtHost, udtString, udtSnmpVerStr, udtSerial, _deviceName, _deviceSerial, udtTotalImp)

        Catch ex As SnmpException
            ' Same log layout as the other routines, so an SnmpException from any of the many
            ' reads here is recorded with the host.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & udtHost)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            'Grava LOG no ERROR
            GravaLogError()
        End Try
    End Sub

#End Region

End Class
