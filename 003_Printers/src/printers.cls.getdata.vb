' Polls one printer over SNMP and turns its answers into page-counter report lines, per-supply
' samples, an XML record, an inventory entry, and alert and event lists. Four readers cover
' different device profiles and follow the same sequence. Each reader clears the shared
' _reportLines, reads identity and counters through QueryValueText and QueryValueInt, appends the
' counter lines, then calls ReadSnmpSample or ReadSnmpSampleDirect once per supply. WriteXMLData
' and SaveInventoryReport run inside their own Try, so a failure there is logged and the poll
' still goes on to Alertas and Eventos. An SnmpException that reaches the outer handler ends the
' poll, is written to _errorLog, and GravaLogError is then called.
Imports SnmpSharpNet
Imports TorneRo.Resources.Library
Imports TorneRo.Resources.Library.Common
Imports TorneRo.Resources.Library.SnmpCommon

Partial Public Class GetData

#Region "Life System Vars"

    ''' <summary>
    ''' Reader for devices whose color count is not queried. It reads the total and mono counters
    ''' and derives color as their difference. It also reads the manufacturer from the device rather
    ''' than from a fixed resource. It writes three counter lines and four toner samples.
    ''' </summary>
    Private Sub ReadTonerLevels2(ByVal host As String, ByVal community As String, ByVal snmpVersion As String)
        ' The outer Try catches only SnmpException, so an exception of any other type raised
        ' outside the inner Try leaves this method and reaches the caller.
        Try

            ' Defining Vars
            Dim totalPages As Integer, model, manufacturer As String, dateText As String
            Dim colorPages As Integer, monoPages As Integer, timestampText As String, category As String, collectorName As String

            ' collectorName and profileName are used only as the last two arguments of
            ' SaveInventoryReport. The profile key here is not the one used by any of the other
            ' three readers.
            collectorName = ResourceStrings.GetString(82443000)
            Dim profileName As String = ResourceStrings.GetString(82439333)

            ' Both stamps are computed once, before any query, so every report line, sample and
            ' write call of this poll carries the same values however long the SNMP round trips
            ' take. dateText feeds the report lines, WriteXMLData and SaveInventoryReport.
            ' timestampText goes only to the per-supply samples.
            dateText = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            timestampText = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' _reportLines is a member shared by all four readers, so it is emptied first. Without
            ' this, lines from the previous poll would stay ahead of this device's lines.
            _reportLines.Clear()

            ' Manufacturer and model are read from the device here. ReadLaserSupplies reads the
            ' model with the same key, while the two ink readers use other keys.
            manufacturer = Me.QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82386099))
            model = Me.QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82387172))

            ' QueryValueInt returns an Integer, so these counters can feed the subtraction below
            ' and are later concatenated into the report lines as text.
            totalPages = Me.QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82387072))
            monoPages = Me.QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82390916))
            ' Color pages are derived, not queried. With a total of 12000 and a mono count of
            ' 9500, colorPages is 2500. This value is also passed to each toner sample below.
            colorPages = totalPages - monoPages

            Me.QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82393437))
            Me.QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82393397))

            ' category comes from resources, not from the device. Every reader uses the same key
            ' for it, both here and in each sample call.
            category = ResourceStrings.GetString(82390056)

            'Populating datatable toners
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & totalPages)
            ' Each report line has the same layout: device name, serial, date and model joined by
            ' one separator resource, then a counter-specific label resource and the number. The &
            ' operator turns the Integer into its digits, so a mono count of 9500 ends the line
            ' with 9500.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443894) & monoPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443870) & colorPages)

            ' There is one call per toner color. The three resource keys select that color's
            ' readings, and the trailing arguments tag the sample with supply type, color,
            ' manufacturer, category, serial and model. Here the sixth argument is the derived
            ' colorPages, whereas the other readers pass totalPages in both counter positions.
            Me.ReadSnmpSample(host, community, snmpVersion, timestampText, totalPages, colorPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, manufacturer, ResourceStrings.GetString(82390056), _deviceSerial, model)
            Me.ReadSnmpSample(host, community, snmpVersion, timestampText, totalPages, colorPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, manufacturer, ResourceStrings.GetString(82390056), _deviceSerial, model)
            Me.ReadSnmpSample(host, community, snmpVersion, timestampText, totalPages, colorPages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, manufacturer, ResourceStrings.GetString(82390056), _deviceSerial, model)
            Me.ReadSnmpSample(host, community, snmpVersion, timestampText, totalPages, colorPages, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, manufacturer, ResourceStrings.GetString(82390056), _deviceSerial, model)

            'Populating datatable XML
            Try
                ' This inner Try keeps a failed XML write or inventory store from stopping the
                ' collection of alerts and events. If WriteXMLData throws, SaveInventoryReport is
                ' skipped for this poll.
                WriteXMLData(host, community, snmpVersion, category, manufacturer, model, dateText)
                ' This reader queries no device ID, firmware, state or description, so those
                ' inventory fields are passed as String.Empty. host and the two names set at the
                ' top of the method fill the remaining fields.
                SaveInventoryReport(_deviceName, _deviceSerial, dateText, category, manufacturer, model, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, host, String.Empty, collectorName, profileName)

            Catch ex As Exception
                ' The error block opens and closes with the same resource line. The lines in
                ' between are prefixed with the current date in the same format as dateText.
                ' GravaLogError is then called, and execution continues to the alert and event
                ' reads.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            'Populating node Alerta
            Alertas = GetDeviceAlerts(host, community, snmpVersion)

            'Populating Events datatable
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, snmpVersion, model, _deviceName, _deviceSerial, totalPages)

        Catch snmpErr As SnmpException
            ' Reached when an SnmpException escapes any step outside the inner Try, including the
            ' alert and event reads. The steps after the failing one are skipped, so when a query
            ' fails early, Alertas and Eventos keep whatever they held before. Unlike the inner
            ' handler, this block also logs the host.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpErr.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    ''' <summary>
    ''' Reader for devices that report mono, color and other page counters as separate values. The
    ''' manufacturer comes from a fixed resource, and the device's state code is translated to
    ''' display text. Besides four toner samples, it takes five direct samples: one for waste toner
    ''' and one for each of four photoconductor drums.
    ''' </summary>
    Private Sub ReadLaserSupplies(ByVal host As String, ByVal community As String, ByVal snmpVersion As String)
        Try

            ' Defining Params
            Dim parms As New AgentParameters(New OctetString(community))

            ' Defining Vars
            Dim collectorName As String, profileName As String, totalPages As Integer, dateText, timestampText, stateText, stateCode, category As String
            Dim monoPages As Integer, colorPages As Integer, otherPages As Integer, deviceId As String, deviceDescription As String, firmwareVersion As String
            Dim model, manufacturer As String

            ' profileName uses the same key as in ReadInkCartridgesAlternate.
            collectorName = ResourceStrings.GetString(82443000)
            profileName = ResourceStrings.GetString(82437233)

            dateText = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            timestampText = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            'Populating datatable toners
            manufacturer = ResourceStrings.GetString(82383109)
            model = Me.QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82387172))
            ' deviceId, deviceDescription and firmwareVersion are used only by
            ' SaveInventoryReport. Both ink readers read the same three keys.
            deviceId = Me.QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82390491))

            deviceDescription = Me.QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82439233))
            firmwareVersion = Me.QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82442456))

            stateCode = Me.QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82442432))
            stateText = String.Empty
            ' The queried code is compared with five resource codes in order, and the first match
            ' picks the display text. A code that matches none of them leaves stateText as
            ' String.Empty, and that is what SaveInventoryReport receives.
            Select Case stateCode
                Case ResourceStrings.GetString(82437027)
                    stateText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    stateText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    stateText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    stateText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    stateText = ResourceStrings.GetString(82436943)
            End Select

            ' All four counters are queried directly, so no arithmetic ties them together and the
            ' report shows whatever the device returns for each one.
            totalPages = Me.QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82387072))
            monoPages = Me.QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82386978))
            colorPages = Me.QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82387410))
            otherPages = Me.QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82387216))
            category = ResourceStrings.GetString(82390056)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & totalPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443894) & monoPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443870) & colorPages)
            ' This fourth line, for other pages, appears in the laser and both ink readers.
            ' ReadTonerLevels2 writes only three lines.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437485) & otherPages)

            ' Every toner sample here receives totalPages in both counter positions.
            Me.ReadSnmpSample(host, community, snmpVersion, timestampText, totalPages, totalPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, manufacturer, ResourceStrings.GetString(82390056), _deviceSerial, model)
            Me.ReadSnmpSample(host, community, snmpVersion, timestampText, totalPages, totalPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, manufacturer, ResourceStrings.GetString(82390056), _deviceSerial, model)
            Me.ReadSnmpSample(host, community, snmpVersion, timestampText, totalPages, totalPages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, manufacturer, ResourceStrings.GetString(82390056), _deviceSerial, model)
            Me.ReadSnmpSample(host, community, snmpVersion, timestampText, totalPages, totalPages, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, manufacturer, ResourceStrings.GetString(82390056), _deviceSerial, model)

            'Populating datatable Supplys
            Me.ReadSnmpSampleDirect(host, community, snmpVersion, timestampText, totalPages, totalPages, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, manufacturer, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ' The waste-toner call just above and these four drum calls, one per drum color, go
            ' through ReadSnmpSampleDirect instead of ReadSnmpSample, with the same tagging
            ' arguments.
            Me.ReadSnmpSampleDirect(host, community, snmpVersion, timestampText, totalPages, totalPages, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, manufacturer, ResourceStrings.GetString(82390056), _deviceSerial, model)
            Me.ReadSnmpSampleDirect(host, community, snmpVersion, timestampText, totalPages, totalPages, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Cyan, manufacturer, ResourceStrings.GetString(82390056), _deviceSerial, model)
            Me.ReadSnmpSampleDirect(host, community, snmpVersion, timestampText, totalPages, totalPages, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, manufacturer, ResourceStrings.GetString(82390056), _deviceSerial, model)
            Me.ReadSnmpSampleDirect(host, community, snmpVersion, timestampText, totalPages, totalPages, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, manufacturer, ResourceStrings.GetString(82390056), _deviceSerial, model)

            ' The write step is isolated in the same way as in ReadTonerLevels2. Because this
            ' handler catches Exception, an SnmpException raised inside WriteXMLData or
            ' SaveInventoryReport is logged here as a write error, not by the outer handler.
            Try

                WriteXMLData(host, community, snmpVersion, category, manufacturer, model, dateText)
                ' Unlike ReadTonerLevels2, this reader passes the device ID, firmware, translated
                ' state and description. The two fields after stateText are String.Empty in every
                ' reader.
                SaveInventoryReport(_deviceName, _deviceSerial, dateText, category, manufacturer, model, deviceId, firmwareVersion, stateText, String.Empty, String.Empty, host, deviceDescription, collectorName, profileName)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            'Populating node Alertas
            Alertas = GetDeviceAlerts(host, community, snmpVersion)

            'Populating Events datatable
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, snmpVersion, model, _deviceName, _deviceSerial, totalPages)

        Catch snmpErr As SnmpException
            ' The handler swallows the exception, so the method returns normally and the caller
            ' gets no signal beyond what is added to the log.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpErr.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    ''' <summary>
    ''' Reader for ink devices. It queries only a total page count, from a key the laser readers do
    ''' not use, and writes zeros for the mono, color and other lines so the report keeps the
    ''' four-line layout. It takes six samples: five cartridges, including two black variants, plus
    ''' waste ink. The manufacturer comes from a fixed resource.
    ''' </summary>
    Private Sub ReadInkCartridges(ByVal host As String, ByVal community As String, ByVal snmpVersion As String)
        Try

            ' Defining Params
            Dim parms As New AgentParameters(New OctetString(community))

            ' Defining Vars
            Dim collectorName As String, profileName As String, totalPages As Integer, dateText, timestampText, stateText, stateCode, category As String
            Dim deviceId As String, deviceDescription As String, firmwareVersion As String
            Dim model, manufacturer As String

            collectorName = ResourceStrings.GetString(82443000)
            ' profileName uses a key that none of the other readers use.
            profileName = ResourceStrings.GetString(82393357)

            dateText = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            timestampText = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            'Populating datatable toners
            manufacturer = ResourceStrings.GetString(82383597)
            ' Model is read with a different key than the laser readers use, and the manufacturer
            ' just above comes from its own fixed resource.
            model = Me.QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82387537))
            deviceId = Me.QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82390491))

            deviceDescription = Me.QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82439233))
            firmwareVersion = Me.QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82442456))

            stateCode = String.Empty
            stateText = String.Empty
            Select Case stateCode
                Case ResourceStrings.GetString(82437027)
                    stateText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    stateText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    stateText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    stateText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    stateText = ResourceStrings.GetString(82436943)
            End Select

            ' This total-page key is shared only with ReadInkCartridgesAlternate. It is the only
            ' counter this reader queries, and it also goes to every sample and to the event read.
            totalPages = Me.QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82439498))
            category = ResourceStrings.GetString(82390056)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & totalPages)
            ' The zero literals become the text 0, so the mono, color and other lines end in 0
            ' whatever the device reports.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443894) & 0)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443870) & 0)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437485) & 0)

            ' The three-key triples are the ones the toner readers use, but the color attached to
            ' each one differs. The triple tagged black in ReadTonerLevels2 is tagged
            ' Color_Black_MB1 here, and the following ones are tagged Color_Black, Color_Yellow,
            ' Color_Magenta and Color_Cyan.
            Me.ReadSnmpSample(host, community, snmpVersion, timestampText, totalPages, totalPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Ink_Cartridge, _dh.Color_Black_MB1, manufacturer, ResourceStrings.GetString(82390056), _deviceSerial, model)
            Me.ReadSnmpSample(host, community, snmpVersion, timestampText, totalPages, totalPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Ink_Cartridge, _dh.Color_Black, manufacturer, ResourceStrings.GetString(82390056), _deviceSerial, model)
            Me.ReadSnmpSample(host, community, snmpVersion, timestampText, totalPages, totalPages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Ink_Cartridge, _dh.Color_Yellow, manufacturer, ResourceStrings.GetString(82390056), _deviceSerial, model)
            Me.ReadSnmpSample(host, community, snmpVersion, timestampText, totalPages, totalPages, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Ink_Cartridge, _dh.Color_Magenta, manufacturer, ResourceStrings.GetString(82390056), _deviceSerial, model)
            Me.ReadSnmpSample(host, community, snmpVersion, timestampText, totalPages, totalPages, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Ink_Cartridge, _dh.Color_Cyan, manufacturer, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ' Waste ink is read through ReadSnmpSample with Color_Na, using the triple that
            ' ReadLaserSupplies reads through ReadSnmpSampleDirect for the black drum.
            Me.ReadSnmpSample(host, community, snmpVersion, timestampText, totalPages, totalPages, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Waste_Ink, _dh.Color_Na, manufacturer, ResourceStrings.GetString(82390056), _deviceSerial, model)

            Try
                WriteXMLData(host, community, snmpVersion, category, manufacturer, model, dateText)
                SaveInventoryReport(_deviceName, _deviceSerial, dateText, category, manufacturer, model, deviceId, firmwareVersion, stateText, String.Empty, String.Empty, host, deviceDescription, collectorName, profileName)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            'Populating node Alertas
            Alertas = GetDeviceAlerts(host, community, snmpVersion)

            'Populating Events datatable
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, snmpVersion, model, _deviceName, _deviceSerial, totalPages)

        Catch snmpErr As SnmpException
            ' Any SnmpException from the queries, the samples, or the alert and event reads ends
            ' the poll here and is logged with the host.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpErr.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    ''' <summary>
    ''' Variant of ReadInkCartridges with the same six samples, zero-filled counter lines and
    ''' total-page key. It differs in its manufacturer resource, in a profile name shared with
    ''' ReadLaserSupplies, and in reading the model with the same key as deviceDescription.
    ''' </summary>
    Private Sub ReadInkCartridgesAlternate(ByVal host As String, ByVal community As String, ByVal snmpVersion As String)
        Try

            ' Defining Params
            Dim parms As New AgentParameters(New OctetString(community))

            ' Defining Vars
            Dim collectorName As String, profileName As String, totalPages As Integer, dateText, timestampText, stateText, stateCode, category As String
            Dim deviceId As String, deviceDescription As String, firmwareVersion As String
            Dim model, manufacturer As String

            collectorName = ResourceStrings.GetString(82443000)
            profileName = ResourceStrings.GetString(82437233)

            dateText = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            timestampText = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            'Populating datatable Toners
            manufacturer = ResourceStrings.GetString(82383582)
            ' Model and deviceDescription are read with the same key, so both inventory fields,
            ' and the model in every report line and sample, hold that one answer.
            model = Me.QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82439233))

            deviceId = Me.QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82390491))
            deviceDescription = Me.QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82439233))
            firmwareVersion = Me.QueryValueText(host, community, snmpVersion, ResourceStrings.GetString(82442456))

            stateCode = String.Empty
            stateText = String.Empty
            Select Case stateCode
                Case ResourceStrings.GetString(82437027)
                    stateText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    stateText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    stateText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    stateText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    stateText = ResourceStrings.GetString(82436943)
            End Select

            ' Same total-page key as in ReadInkCartridges, and the zero lines below follow that
            ' reader's layout.
            totalPages = Me.QueryValueInt(host, community, snmpVersion, ResourceStrings.GetString(82439498))
            category = ResourceStrings.GetString(82390056)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & totalPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443894) & 0)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443870) & 0)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437485) & 0)

            'Populating datatable Toners
            Me.ReadSnmpSample(host, community, snmpVersion, timestampText, totalPages, totalPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Ink_Cartridge, _dh.Color_Black_MB1, manufacturer, ResourceStrings.GetString(82390056), _deviceSerial, model)
            Me.ReadSnmpSample(host, community, snmpVersion, timestampText, totalPages, totalPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Ink_Cartridge, _dh.Color_Black, manufacturer, ResourceStrings.GetString(82390056), _deviceSerial, model)
            Me.ReadSnmpSample(host, community, snmpVersion, timestampText, totalPages, totalPages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Ink_Cartridge, _dh.Color_Yellow, manufacturer, ResourceStrings.GetString(82390056), _deviceSerial, model)
            Me.ReadSnmpSample(host, community, snmpVersion, timestampText, totalPages, totalPages, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Ink_Cartridge, _dh.Color_Magenta, manufacturer, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ' The color tagged on each triple matches ReadInkCartridges exactly, so both ink
            ' readers attach the same color to each reading.
            Me.ReadSnmpSample(host, community, snmpVersion, timestampText, totalPages, totalPages, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Ink_Cartridge, _dh.Color_Cyan, manufacturer, ResourceStrings.GetString(82390056), _deviceSerial, model)

            'Populating datatable Supplys
            Me.ReadSnmpSample(host, community, snmpVersion, timestampText, totalPages, totalPages, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Waste_Ink, _dh.Color_Na, manufacturer, ResourceStrings.GetString(82390056), _deviceSerial, model)

            ' As in the other readers, an exception of any type from these two calls, SNMP
            ' included, is logged by this inner handler rather than by the outer one.
            Try
                WriteXMLData(host, community, snmpVersion, category, manufacturer, model, dateText)
                SaveInventoryReport(_deviceName, _deviceSerial, dateText, category, manufacturer, model, deviceId, firmwareVersion, stateText, String.Empty, String.Empty, host, deviceDescription, collectorName, profileName)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            'Populating node Alertas
            Alertas = GetDeviceAlerts(host, community, snmpVersion)

            'Populating Events datatable
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, snmpVersion, model, _deviceName, _deviceSerial, totalPages)

        Catch snmpErr As SnmpException
            ' Reached for an SnmpException from any step outside the inner Try. The alert and
            ' event assignments are skipped when the failure comes before them.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpErr.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

#End Region


End Class
