' Collects printer counters and supply readings over SNMP and turns them into report lines, supply
' samples, an XML write and an inventory record, in four variants that differ in which values they
' read. Each Collect method clears the shared _reportLines, reads the model and page counters
' through QueryValueText and QueryValueInt, and appends one line per counter. It then hands each
' supply slot to ReadSnmpSample, ReadSnmpSampleRounded or QueryPrinterCountersWithFallback.
' WriteXMLData and SaveInventoryReport run next inside their own handler, so a failure there is
' logged and the alert queries that fill Alertas and Eventos still run. An SnmpException anywhere
' earlier skips straight to the logging handler at the end of the method.
Imports SnmpSharpNet

Partial Public Class GetData

    ' Declare SystemVars

    ' Declare Debug

    ' Declare Events

    Private Sub CollectFullReport(ByVal ipAddress As String, ByVal community As String, ByVal version As String)

        ' Gathers the widest set of values. Seven keys are first sent in one GET, then each
        ' counter is read through its own helper call, ten report lines are built and eleven
        ' supply slots are sampled. The outer handler catches only SnmpException, so any other
        ' exception, such as a failed CInt conversion, leaves the method without adding to
        ' _errorLog.
        Try
            Dim o As OctetString
            Dim Report As Pdu
            ' Despite its name, Result holds the outgoing request parameters (community and
            ' version) rather than a response.
            Dim Result As AgentParameters

            ' The community text is wrapped in an OctetString so AgentParameters can carry it as
            ' the credential for Target.Request; the version is set on the same object in the
            ' Select Case below.
            o = New OctetString(community)
            Result = New AgentParameters(o)

            ' serial and contador are not used for any query; they reach only SaveInventoryReport,
            ' as its last two arguments.
            Dim serial As String = ResourceStrings.GetString(82443000)
            Dim contador As String = ResourceStrings.GetString(82439333)
            Dim Modelo As String
            Dim TimeStamp As String
            Dim DateAndTime As String
            Dim RetSerial As String
            Dim Total_Pages_Printer As Integer
            Dim Total_Pages_Printer_Black As Integer
            Dim Duplex_sheets_made As Integer
            Dim PrinterXMLVersion As String

            ' DateAndTime and TimeStamp come from two separate reads of the clock in different
            ' formats. DateAndTime goes into every report line and into the XML and inventory
            ' calls, while TimeStamp goes only to the supply sampling calls.
            DateAndTime = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            TimeStamp = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))
            ' _reportLines is class-level state, so clearing it first drops the previous device's
            ' lines before this device's lines are appended.
            _reportLines.Clear()

            Dim snmpVersionText As String
            ' Upper-casing and trimming let the Case comparisons below match regardless of letter
            ' case or surrounding spaces, e.g. " x1 " becomes "X1".
            snmpVersionText = version.ToUpper.Trim

            ' If the text matches none of the three cases, Result.Version keeps whatever the
            ' AgentParameters constructor set.
            Select Case snmpVersionText
                Case ResourceStrings.GetString(82414588)
                    Result.Version = SnmpVersion.Ver1
                    Dim inform As New SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    Result.Version = SnmpVersion.Ver2
                    Dim inform As New SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    Result.Version = SnmpVersion.Ver3
                    Dim inform As New SnmpV3Packet
            End Select

            ' IpAddress is the SnmpSharpNet address type parsed from the text; the plain ipAddress
            ' string is still what every query helper below receives.
            Dim ip As New IpAddress(ipAddress)
            Dim Target As UdpTarget

            ' The arguments are the agent address, the standard SNMP agent port 161, a 2000 ms
            ' timeout and a retry count of 1.
            Target = New UdpTarget(ip, 161, 2000, 1)

            'List the information to retrieve (OIDs)
            Report = New Pdu(PduType.Get)
            ' Seven bindings go into one GET PDU. The third, fourth and fifth keys are the same
            ' ones read again below for Total_Pages_Printer, Duplex_sheets_made and the monochrome
            ' counter.
            Report.VbList.Add(ResourceStrings.GetString(82386131))
            Report.VbList.Add(ResourceStrings.GetString(82390088))
            Report.VbList.Add(ResourceStrings.GetString(82387072))
            Report.VbList.Add(ResourceStrings.GetString(82390916))
            Report.VbList.Add(ResourceStrings.GetString(82390876))
            Report.VbList.Add(ResourceStrings.GetString(82390836))
            Report.VbList.Add(ResourceStrings.GetString(82390796))

            ' Try/Finally closes the UDP target even when Request throws. An SnmpException from
            ' the request still propagates to the outer Catch, which logs it and skips every later
            ' step, including the report lines, the writes and the alerts.
            Try
                Target.Request(Report, Result)
            Finally
                Target.Close()
            End Try

            'GET SERIAL DEVICE
            RetSerial = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82386099))

            ' Each helper call gets the address, community and version again along with one key,
            ' so every counter below is obtained separately from the GET above.
            Modelo = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82387172))
            Total_Pages_Printer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82387072))
            Duplex_sheets_made = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82390916))
            ' This value is derived rather than queried: total pages minus duplex sheets, e.g.
            ' 1000 pages with 150 duplex sheets gives 850. It becomes a report line and the sixth
            ' argument of every ReadSnmpSample call. No lower bound is applied, so a duplex count
            ' above the total yields a negative number.
            Total_Pages_Printer_Black = Total_Pages_Printer - Duplex_sheets_made

            ' Reads the same key as Total_Pages_Printer, but as text converted with CInt. CInt
            ' rounds a decimal string to the nearest even integer ("2.5" becomes 2). It throws
            ' InvalidCastException for empty or non-numeric text, and the outer SnmpException
            ' handler does not catch that.
            Dim e_Total_Impresso_Coluna As Integer = CInt(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82387072)))
            Dim e_Total_Impresso_Colorido As Integer = CInt(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82390956)))
            Dim e_Total_Impresso_Monocromatico As Integer = CInt(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82390876)))
            ' The three fax counters follow the same text-then-CInt path, so a value that fails to
            ' parse in any of them ends the method before any report line is added.
            Dim EFaxImprimido As Integer = CInt(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82386978)))
            Dim EFaxEnviado As Integer = CInt(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82387450)))
            Dim EFaxRecebido As Integer = CInt(QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82387410)))
            ' Unlike the counters just above, this one is read with QueryValueInt and does not go
            ' through CInt.
            Dim ECaracteresImpressos As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82387216))
            ' The same resource value is also passed to every ReadSnmpSample call below. It is
            ' handed to WriteXMLData and SaveInventoryReport as well.
            PrinterXMLVersion = ResourceStrings.GetString(82390056)

            ' Each report line joins the device name, the device serial, DateAndTime and the model
            ' with the same separator resource, then adds a per-counter label resource and the
            ' number; & turns the Integer into its decimal text. The order of these Add calls is
            ' the order of the lines in _reportLines.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAndTime & ResourceStrings.GetString(82438990) & Modelo & ResourceStrings.GetString(82436922) & Total_Pages_Printer)
            ' The label keys on this line and the next two are reused by CollectSupplyReport for
            ' its colour, monochrome and character counters, so editing one of those resource
            ' texts changes both reports.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAndTime & ResourceStrings.GetString(82438990) & Modelo & ResourceStrings.GetString(82443894) & Duplex_sheets_made)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAndTime & ResourceStrings.GetString(82438990) & Modelo & ResourceStrings.GetString(82443870) & Total_Pages_Printer_Black)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAndTime & ResourceStrings.GetString(82438990) & Modelo & ResourceStrings.GetString(82437485) & ECaracteresImpressos)

            ' These six label keys are shared with CollectTonerReport2. CollectSupplyReport reuses
            ' the monochrome and fax labels for its flatbed and copy counters.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAndTime & ResourceStrings.GetString(82438990) & Modelo & ResourceStrings.GetString(82388777) & e_Total_Impresso_Coluna)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAndTime & ResourceStrings.GetString(82438990) & Modelo & ResourceStrings.GetString(82388490) & e_Total_Impresso_Colorido)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAndTime & ResourceStrings.GetString(82438990) & Modelo & ResourceStrings.GetString(82388976) & e_Total_Impresso_Monocromatico)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAndTime & ResourceStrings.GetString(82438990) & Modelo & ResourceStrings.GetString(82388944) & EFaxImprimido)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAndTime & ResourceStrings.GetString(82438990) & Modelo & ResourceStrings.GetString(82393263) & EFaxEnviado)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAndTime & ResourceStrings.GetString(82438990) & Modelo & ResourceStrings.GetString(82393231) & EFaxRecebido)

            'TONER
            ReadSnmpSample(ipAddress, community, version, TimeStamp, Total_Pages_Printer, Total_Pages_Printer_Black, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, RetSerial, ResourceStrings.GetString(82390056), _deviceSerial, Modelo)
            ' Each call passes three keys specific to one slot and two _dh members. Every other
            ' argument is identical across all eleven calls in this method, including TimeStamp,
            ' the two page counts, RetSerial, _deviceSerial and Modelo.
            ReadSnmpSample(ipAddress, community, version, TimeStamp, Total_Pages_Printer, Total_Pages_Printer_Black, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, RetSerial, ResourceStrings.GetString(82390056), _deviceSerial, Modelo)
            ReadSnmpSample(ipAddress, community, version, TimeStamp, Total_Pages_Printer, Total_Pages_Printer_Black, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, RetSerial, ResourceStrings.GetString(82390056), _deviceSerial, Modelo)
            ReadSnmpSample(ipAddress, community, version, TimeStamp, Total_Pages_Printer, Total_Pages_Printer_Black, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, RetSerial, ResourceStrings.GetString(82390056), _deviceSerial, Modelo)

            'WASTE TONER
            ReadSnmpSample(ipAddress, community, version, TimeStamp, Total_Pages_Printer, Total_Pages_Printer_Black, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, RetSerial, ResourceStrings.GetString(82390056), _deviceSerial, Modelo)

            'DRUM_PHOTOCONDUCTOR
            ReadSnmpSample(ipAddress, community, version, TimeStamp, Total_Pages_Printer, Total_Pages_Printer_Black, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, RetSerial, ResourceStrings.GetString(82390056), _deviceSerial, Modelo)
            ' The four drum calls use the same four colour members as the toner calls, so adding
            ' or dropping a colour means changing both groups.
            ReadSnmpSample(ipAddress, community, version, TimeStamp, Total_Pages_Printer, Total_Pages_Printer_Black, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Cyan, RetSerial, ResourceStrings.GetString(82390056), _deviceSerial, Modelo)
            ReadSnmpSample(ipAddress, community, version, TimeStamp, Total_Pages_Printer, Total_Pages_Printer_Black, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, RetSerial, ResourceStrings.GetString(82390056), _deviceSerial, Modelo)
            ReadSnmpSample(ipAddress, community, version, TimeStamp, Total_Pages_Printer, Total_Pages_Printer_Black, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, RetSerial, ResourceStrings.GetString(82390056), _deviceSerial, Modelo)

            'FUSER
            ReadSnmpSample(ipAddress, community, version, TimeStamp, Total_Pages_Printer, Total_Pages_Printer_Black, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Fuser, _dh.Color_Na, RetSerial, ResourceStrings.GetString(82390056), _deviceSerial, Modelo)

            'MANUTENÇÃO KIT
            ReadSnmpSample(ipAddress, community, version, TimeStamp, Total_Pages_Printer, Total_Pages_Printer_Black, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.ADF_Maintenance_Kit, _dh.Color_Na, RetSerial, ResourceStrings.GetString(82390056), _deviceSerial, Modelo)

            ' Writing has its own handler: any exception from WriteXMLData or SaveInventoryReport
            ' is logged and absorbed, so both alert queries still run for this device.
            ' SaveInventoryReport gets String.Empty for the fields this variant does not collect;
            ' only CollectSupplyReport fills them.
            Try
                WriteXMLData(ipAddress, community, version, PrinterXMLVersion, RetSerial, Modelo, DateAndTime)
                ' Both serials are passed. _deviceSerial is the class-level value used in the
                ' report lines, while RetSerial was read in this method.
                SaveInventoryReport(_deviceName, _deviceSerial, DateAndTime, PrinterXMLVersion, RetSerial, Modelo, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, ipAddress, String.Empty, serial, contador)

            Catch ex As Exception
                'ADDLOG
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' Each error block is framed by the same delimiter resource before and after, and
                ' each inner entry starts with the current time in the DateAndTime format.
                ' GravaLogError is called only after the whole block has been added.
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                'ADDLOG
                GravaLogError()
            End Try

            ' Alertas and Eventos are class-level and are replaced only when every step above
            ' completes without an SnmpException; otherwise they keep the values from the previous
            ' call.
            Alertas = GetDeviceAlerts(ipAddress, community, version)
            ' The event query also receives the model, device name, device serial and total page
            ' count, so it has to come after those values are read.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, version, Modelo, _deviceName, _deviceSerial, Total_Pages_Printer)
        Catch ex As SnmpException
            'ADDLOG
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' The SNMP error block records a fixed message, the device address and the exception
            ' text as three timestamped entries. The write-error block above records no address.
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            'ADDLOG
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' A lighter variant that reads only the model and total pages and adds a single report line.
    ''' It delegates the supply readings to QueryPrinterCountersWithFallback, passing the total page
    ''' count in both counter positions. RetSerial comes from a resource rather than a device query.
    ''' </summary>
    Private Sub CollectStatusReport(ByVal ipAddress As String, ByVal community As String, ByVal version As String)

        ' This trace runs before the Try, so it is written even when the steps inside fail; the
        ' same message is traced twice more inside.
        _logger.TraceLog(ipAddress, ResourceStrings.GetString(82387898))
        Try
            _logger.TraceLog(ipAddress, ResourceStrings.GetString(82387898))
            Dim Modelo As String
            Dim Total_Pages_Printer As Integer
            Dim DateAndTime As String
            Dim RetSerial As String
            Dim PrinterXMLVersion As String
            Dim serial As String = ResourceStrings.GetString(82443000)
            Dim contador As String = ResourceStrings.GetString(82439333)

            DateAndTime = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            _reportLines.Clear()
            _logger.TraceLog(ipAddress, ResourceStrings.GetString(82387898))
            'GET SERIAL DEVICE
            RetSerial = ResourceStrings.GetString(82384846)
            ' The model key here differs from the one the other three methods use for Modelo, and
            ' the total page count also has its own key.
            Modelo = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82387537))

            Total_Pages_Printer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82439498))

            PrinterXMLVersion = ResourceStrings.GetString(82390056)

            ' This is the only report line in this variant: just the total page count, in the same
            ' line layout as the other methods.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAndTime & ResourceStrings.GetString(82438990) & Modelo & ResourceStrings.GetString(82436922) & Total_Pages_Printer)
            'TONER
            QueryPrinterCountersWithFallback(ipAddress, community, version, RetSerial, Modelo, Total_Pages_Printer, Total_Pages_Printer)

            ' Same pattern as the other variants: a failed write is logged and the alert queries
            ' still run.
            Try
                WriteXMLData(ipAddress, community, version, PrinterXMLVersion, RetSerial, Modelo, DateAndTime)
                SaveInventoryReport(_deviceName, _deviceSerial, DateAndTime, PrinterXMLVersion, RetSerial, Modelo, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, ipAddress, String.Empty, serial, contador)

            Catch ex As Exception
                'ADDLOG
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                'ADDLOG
                GravaLogError()
            End Try

            Alertas = GetDeviceAlerts(ipAddress, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, version, Modelo, _deviceName, _deviceSerial, Total_Pages_Printer)
        Catch ex As SnmpException
            'ADDLOG
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            'ADDLOG
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the model, total pages and five counters, all through QueryValueInt with no CInt step,
    ''' builds six report lines and samples two slots with ReadSnmpSampleRounded.
    ''' Total_Pages_Printer fills both page-count positions of those calls, whereas
    ''' CollectFullReport passes a derived difference in the second. serial comes from a different
    ''' resource than in the other three methods.
    ''' </summary>
    Private Sub CollectTonerReport2(ByVal ipAddress As String, ByVal community As String, ByVal version As String)
        Try
            Dim Modelo As String
            Dim DateAndTime As String
            Dim Total_Pages_Printer As Integer
            Dim RetSerial As String
            Dim TimeStamp As String
            Dim PrinterXMLVersion As String
            Dim serial As String = ResourceStrings.GetString(82439336)
            Dim contador As String = ResourceStrings.GetString(82439333)
            DateAndTime = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            TimeStamp = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            'GET SERIAL DEVICE
            RetSerial = ResourceStrings.GetString(82384822)
            ' The model and total-page keys match those in CollectFullReport.
            Modelo = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82387172))
            Total_Pages_Printer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82387072))

            ' This reads the same key as Total_Pages_Printer just above, so the first two report
            ' lines show two separate reads of one counter.
            Dim e_Total_Impresso_Coluna As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82387072))
            Dim e_Total_Impresso_Colorido As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82390956))
            Dim e_Total_Impresso_Monocromatico As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82390876))
            Dim EFaxImprimido As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82386978))
            Dim ECaracteresImpressos As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82387216))

            PrinterXMLVersion = ResourceStrings.GetString(82390056)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAndTime & ResourceStrings.GetString(82438990) & Modelo & ResourceStrings.GetString(82436922) & Total_Pages_Printer)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAndTime & ResourceStrings.GetString(82438990) & Modelo & ResourceStrings.GetString(82388777) & e_Total_Impresso_Coluna)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAndTime & ResourceStrings.GetString(82438990) & Modelo & ResourceStrings.GetString(82388490) & e_Total_Impresso_Colorido)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAndTime & ResourceStrings.GetString(82438990) & Modelo & ResourceStrings.GetString(82388976) & e_Total_Impresso_Monocromatico)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAndTime & ResourceStrings.GetString(82438990) & Modelo & ResourceStrings.GetString(82388944) & EFaxImprimido)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAndTime & ResourceStrings.GetString(82438990) & Modelo & ResourceStrings.GetString(82437485) & ECaracteresImpressos)
            'TONER
            ReadSnmpSampleRounded(ipAddress, community, version, TimeStamp, Total_Pages_Printer, Total_Pages_Printer, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, RetSerial, ResourceStrings.GetString(82390056), _deviceSerial, Modelo)
            'WASTE TONER
            ReadSnmpSampleRounded(ipAddress, community, version, TimeStamp, Total_Pages_Printer, Total_Pages_Printer, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, RetSerial, ResourceStrings.GetString(82390056), _deviceSerial, Modelo)

            Try
                WriteXMLData(ipAddress, community, version, PrinterXMLVersion, RetSerial, Modelo, DateAndTime)
                SaveInventoryReport(_deviceName, _deviceSerial, DateAndTime, PrinterXMLVersion, RetSerial, Modelo, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, ipAddress, String.Empty, serial, contador)
            Catch ex As Exception
                'ADDLOG
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                'ADDLOG
                GravaLogError()
            End Try

            Alertas = GetDeviceAlerts(ipAddress, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, version, Modelo, _deviceName, _deviceSerial, Total_Pages_Printer)
        Catch ex As SnmpException
            'ADDLOG
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            'ADDLOG
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' A variant that also reads an interface description, two address values and a status code for
    ''' the inventory record, and maps the status code to a text. It queries colour pages and
    ''' derives monochrome pages as total minus colour. That derived figure takes the place of the
    ''' duplex-based value in every ReadSnmpSample call.
    ''' </summary>
    Private Sub CollectSupplyReport(ByVal ipAddress As String, ByVal community As String, ByVal version As String)

        Try
            Dim o As OctetString
            Dim Result As AgentParameters
            o = New OctetString(community)
            Result = New AgentParameters(o)
            ' serial uses the same resource as CollectFullReport and CollectStatusReport.
            Dim serial As String = ResourceStrings.GetString(82443000)
            ' contador uses a different resource key from the other Collect methods. It is
            ' passed as the last argument to SaveInventoryReport.
            Dim contador As String = ResourceStrings.GetString(82437233)
            Dim Modelo As String
            Dim DateAndTime As String
            Dim TimeStamp As String
            Dim RetSerial As String
            Dim Total_Pages_Printer As Integer
            Dim e_Total_Impresso_Colorido As Integer
            Dim e_Total_Impresso_Monocromatico As Integer
            Dim DeviceStatus As String
            Dim DeviceStatusText As String
            Dim STATUSNOALERTS As String

            DateAndTime = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            TimeStamp = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            'GET SERIAL DEVICE
            RetSerial = ResourceStrings.GetString(82384798)

            ' The model key matches the one CollectFullReport and CollectTonerReport2 use.
            Modelo = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82387172))

            ' These three values are not used in the report lines. They go only to
            ' SaveInventoryReport, as its seventh, eighth and thirteenth arguments.
            Dim IfDescMac As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82390491))
            Dim ipAddressMac As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82393683))
            Dim IfPhysAddress As String = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442456))
            DeviceStatus = QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82442432))
            QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82436187))
            QueryValueText(ipAddress, community, version, ResourceStrings.GetString(82436163))

            ' DeviceStatusText starts empty, so a status reply that matches none of the five
            ' cases, including an empty one, reaches SaveInventoryReport as an empty string. Only
            ' the mapped text is saved, not the raw DeviceStatus.
            DeviceStatusText = String.Empty
            Select Case DeviceStatus
                Case ResourceStrings.GetString(82437027)
                    DeviceStatusText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    DeviceStatusText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    DeviceStatusText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    DeviceStatusText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    DeviceStatusText = ResourceStrings.GetString(82436943)
            End Select

            ' Same resource value that the other methods store in PrinterXMLVersion. Here it
            ' is passed to WriteXMLData and SaveInventoryReport.
            STATUSNOALERTS = ResourceStrings.GetString(82390056)

            ' The total page count comes from a key that differs from both the Full and Status
            ' variants.
            Total_Pages_Printer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82387018))

            ' e_Total_Impresso_Coluna is a copy of Total_Pages_Printer, so the first report line
            ' shows the total page count.
            Dim e_Total_Impresso_Coluna As Integer = Total_Pages_Printer
            e_Total_Impresso_Colorido = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82394688))
            ' Monochrome is derived here: a total of 5000 with 1200 colour pages gives 3800. The
            ' figure becomes the third report line and the sixth argument of every ReadSnmpSample
            ' call. A colour count above the total makes it negative.
            e_Total_Impresso_Monocromatico = e_Total_Impresso_Coluna - e_Total_Impresso_Colorido

            ' The flatbed and copy counters are read into their own variables but written under
            ' label keys that CollectFullReport uses for its monochrome and fax counters.
            Dim e_Total_Digitalizado_Flatbed As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82387831))
            Dim ECopiasColoridas As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82388767))
            Dim ECopiasMono As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82387746))
            Dim ECopiasMonoSides As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82387789))
            Dim ECaracteresImpressos As Integer = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82387216))

            ' The line layout matches the other variants: name, serial, DateAndTime and model
            ' joined by the separator resource, then a label resource and the value.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAndTime & ResourceStrings.GetString(82438990) & Modelo & ResourceStrings.GetString(82436922) & e_Total_Impresso_Coluna)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAndTime & ResourceStrings.GetString(82438990) & Modelo & ResourceStrings.GetString(82443894) & e_Total_Impresso_Colorido)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAndTime & ResourceStrings.GetString(82438990) & Modelo & ResourceStrings.GetString(82443870) & e_Total_Impresso_Monocromatico)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAndTime & ResourceStrings.GetString(82438990) & Modelo & ResourceStrings.GetString(82388976) & e_Total_Digitalizado_Flatbed)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAndTime & ResourceStrings.GetString(82438990) & Modelo & ResourceStrings.GetString(82388944) & ECopiasMono)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAndTime & ResourceStrings.GetString(82438990) & Modelo & ResourceStrings.GetString(82393263) & ECopiasColoridas)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAndTime & ResourceStrings.GetString(82438990) & Modelo & ResourceStrings.GetString(82393231) & ECopiasMonoSides)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & DateAndTime & ResourceStrings.GetString(82438990) & Modelo & ResourceStrings.GetString(82437485) & ECaracteresImpressos)

            'TONER
            ReadSnmpSample(ipAddress, community, version, TimeStamp, Total_Pages_Printer, e_Total_Impresso_Monocromatico, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, RetSerial, ResourceStrings.GetString(82390056), _deviceSerial, Modelo)
            ' The slot keys and _dh members match CollectFullReport call for call; only the sixth
            ' argument, the derived monochrome count, differs.
            ReadSnmpSample(ipAddress, community, version, TimeStamp, Total_Pages_Printer, e_Total_Impresso_Monocromatico, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, RetSerial, ResourceStrings.GetString(82390056), _deviceSerial, Modelo)
            ReadSnmpSample(ipAddress, community, version, TimeStamp, Total_Pages_Printer, e_Total_Impresso_Monocromatico, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, RetSerial, ResourceStrings.GetString(82390056), _deviceSerial, Modelo)
            ReadSnmpSample(ipAddress, community, version, TimeStamp, Total_Pages_Printer, e_Total_Impresso_Monocromatico, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, RetSerial, ResourceStrings.GetString(82390056), _deviceSerial, Modelo)
            'WASTE TONER
            ReadSnmpSample(ipAddress, community, version, TimeStamp, Total_Pages_Printer, e_Total_Impresso_Monocromatico, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, RetSerial, ResourceStrings.GetString(82390056), _deviceSerial, Modelo)

            'DRUM_PHOTOCONDUCTOR
            ReadSnmpSample(ipAddress, community, version, TimeStamp, Total_Pages_Printer, e_Total_Impresso_Monocromatico, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, RetSerial, ResourceStrings.GetString(82390056), _deviceSerial, Modelo)
            ReadSnmpSample(ipAddress, community, version, TimeStamp, Total_Pages_Printer, e_Total_Impresso_Monocromatico, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Cyan, RetSerial, ResourceStrings.GetString(82390056), _deviceSerial, Modelo)
            ReadSnmpSample(ipAddress, community, version, TimeStamp, Total_Pages_Printer, e_Total_Impresso_Monocromatico, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, RetSerial, ResourceStrings.GetString(82390056), _deviceSerial, Modelo)
            ReadSnmpSample(ipAddress, community, version, TimeStamp, Total_Pages_Printer, e_Total_Impresso_Monocromatico, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, RetSerial, ResourceStrings.GetString(82390056), _deviceSerial, Modelo)

            'FUSER
            ReadSnmpSample(ipAddress, community, version, TimeStamp, Total_Pages_Printer, e_Total_Impresso_Monocromatico, ResourceStrings.GetString(82443670), ResourceStrings.GetString(82443584), ResourceStrings.GetString(82443557), _dh.Fuser, _dh.Color_Na, RetSerial, ResourceStrings.GetString(82390056), _deviceSerial, Modelo)

            'MANUTENÇÃO KIT
            ReadSnmpSample(ipAddress, community, version, TimeStamp, Total_Pages_Printer, e_Total_Impresso_Monocromatico, ResourceStrings.GetString(82443526), ResourceStrings.GetString(82443952), ResourceStrings.GetString(82443925), _dh.ADF_Maintenance_Kit, _dh.Color_Na, RetSerial, ResourceStrings.GetString(82390056), _deviceSerial, Modelo)

            ' This is the only variant that fills the interface, status and address positions of
            ' SaveInventoryReport; the others pass String.Empty there.
            Try
                WriteXMLData(ipAddress, community, version, STATUSNOALERTS, RetSerial, Modelo, DateAndTime)
                SaveInventoryReport(_deviceName, _deviceSerial, DateAndTime, STATUSNOALERTS, RetSerial, Modelo, IfDescMac, IfPhysAddress, DeviceStatusText, String.Empty, String.Empty, ipAddress, ipAddressMac, serial, contador)
            Catch ex As Exception
                'ADDLOG
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                'ADDLOG
                GravaLogError()
            End Try

            ' The event query receives Total_Pages_Printer, not the derived monochrome figure that
            ' the supply samples used.
            Alertas = GetDeviceAlerts(ipAddress, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, version, Modelo, _deviceName, _deviceSerial, Total_Pages_Printer)
        Catch ex As SnmpException
            'ADDLOG
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            'ADDLOG
            GravaLogError()
        End Try
    End Sub
End Class
