' Five private collectors read one printer's counters over SNMP and turn them into report rows,
' consumable samples, saved output and alert lists, using the host, community and version the
' caller passes in. Each one stamps the run with two formatted readings of Date.Now, clears
' _reportLines, issues its queries through QueryValueText and QueryValueInt, and only then appends
' one row per meter. It then passes the same readingDate and totalCount to a ReadSnmpSample
' variant for each consumable, calls WriteXMLData and SaveInventoryReport inside an inner guard,
' and finally fills Alertas and Eventos. CollectMonochromeDataA, C and D differ only in the
' resource key used for modelName, while B also switches two consumables to ReadSnmpSampleDirect.
' An SnmpException anywhere aborts the rest of the run into the outer handler, and any other
' exception outside the inner guard reaches the caller.
Imports TorneRo.Resources.Library
Imports TorneRo.Resources.Library.DMData
Imports TorneRo.Resources.Library.DMSNet.DMSNet.Utils
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Declaration"

#End Region

#Region "Main Methods"

#Region "Category: Printers"

    ''' <summary>
    ''' Collects the five-meter monochrome set and three consumables, each read through
    ''' ReadSnmpSampleRounded. The outer handler catches only SnmpException, so a failed query skips
    ''' the rows, samples, writes and alerts. Because _reportLines is cleared before the first query
    ''' and filled only after the last, a query failure leaves it empty rather than half built.
    ''' </summary>
    Private Sub CollectMonochromeDataA(ByVal host As String, ByVal community As String, ByVal version As String)

        Try
            Dim deviceId, timeStamp As String
            Dim totalCount As Integer
            Dim modelName, readingDate, deviceType As String
            ' This resource pair is shared by all four monochrome collectors and is passed
            ' unchanged as the last two arguments of SaveInventoryReport. CollectColorDeviceData
            ' uses a different pair.
            Dim reportOption1 As String = ResourceStrings.GetString(82439336)
            Dim reportOption2 As String = ResourceStrings.GetString(82439333)

            ' Date.Now is read twice, once per format, so near a boundary the two strings can come
            ' from different instants. timeStamp goes into every row and the saved outputs, while
            ' readingDate is used only by the sample calls.
            timeStamp = Format(Date.Now, ResourceStrings.GetString(82439080))
            readingDate = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' The clear has to come before any Add, because _reportLines is a field reused by
            ' every collector and would otherwise carry rows from an earlier device or run.
            _reportLines.Clear()

            ' The model name is a fixed resource string for this collector, not a value read from
            ' the device. It is the one thing that separates A from C and D.
            modelName = ResourceStrings.GetString(82383385)
            ' deviceId is read once here and reused as the fourth field of every row, as an
            ' argument to every sample call and the saves, and as input to the event lookup.
            deviceId = QueryValueText(host, community, version, ResourceStrings.GetString(82387172))
            ' totalCount is the first row's value, both count arguments of each sample call, and
            ' the count handed to _deviceEvents.GetDeviceAlerts.
            totalCount = QueryValueInt(host, community, version, ResourceStrings.GetString(82387072))
            ' meter1 is a second query of the same key as totalCount, made a moment later, so the
            ' first two rows each show their own read of that counter.
            Dim meter1 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82387072))
            Dim meter2 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82390956))
            Dim meter3 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82390876))
            Dim meter4 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82386978))
            Dim meter5 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82387216))
            ' deviceType is later passed to WriteXMLData and SaveInventoryReport. The sample calls
            ' fetch the same resource key again inline rather than reusing this variable.
            deviceType = ResourceStrings.GetString(82390056)

            ' Every row has the same shape: _deviceName, _deviceSerial, timeStamp and deviceId
            ' joined by one shared resource string, then a per-meter label string, then the
            ' integer value, which VB converts to text with &. With a label L and totalCount =
            ' 1500, the row ends in deviceId & L & "1500". The six rows follow the query order.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & totalCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388777) & meter1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388490) & meter2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388976) & meter3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388944) & meter4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437485) & meter5)

            ' Each sample call takes three resource strings for one consumable, then two _dh
            ' members. readingDate and totalCount are the same for all three calls, so the samples
            ' of one run share one reading date and one count.
            ReadSnmpSampleRounded(host, community, version, readingDate, totalCount, totalCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSampleRounded(host, community, version, readingDate, totalCount, totalCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSampleRounded(host, community, version, readingDate, totalCount, totalCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Drum_Photoconductor, _dh.Color_Black, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)

            ' The inner guard catches every exception type, SnmpException included, so a failed
            ' write is only logged and the method still goes on to the alert lookups. If
            ' WriteXMLData throws, SaveInventoryReport is skipped for this run.
            Try
                Me.WriteXMLData(host, community, version, deviceType, modelName, deviceId, timeStamp)
                ' The monochrome collectors pass String.Empty in the five detail positions and in
                ' the slot after host. The color collector fills those with its extra text reads.
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, deviceType, modelName, deviceId, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, host, String.Empty, reportOption1, reportOption2)
            Catch ex As Exception
                ' The block opens and closes with the same resource line. Each line between them
                ' gets its own Date.Now stamp, then GravaLogError is called once _errorLog holds
                ' the whole block.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' The alert lookups run after the save attempt and outside the inner guard. An
            ' SnmpException here is therefore caught by the outer handler and replaces Alertas and
            ' Eventos with nothing new, while the rows and saves already made stay in place.
            Me.Alertas = Me.GetDeviceAlerts(host, community, version)
            ' Eventos gets the identifying fields and the totalCount read earlier in this run, so
            ' events are matched against the same counter value that went into the rows.
            Me.Eventos = Me._deviceEvents.GetDeviceAlerts(host, community, version, deviceId, _deviceName, _deviceSerial, totalCount)

        Catch snmpEx As SnmpException
            ' The SNMP failure block records host and the exception message on separate
            ' timestamped lines, between two copies of the bracketing resource line, then hands
            ' the log to GravaLogError. Nothing is rethrown, so the caller sees a normal return.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    ''' <summary>
    ''' Same flow, queries and rows as CollectMonochromeDataA, with a different model-name key. Only
    ''' the first consumable uses ReadSnmpSampleRounded; the other two go through
    ''' ReadSnmpSampleDirect with otherwise identical arguments.
    ''' </summary>
    Private Sub CollectMonochromeDataB(ByVal host As String, ByVal community As String, ByVal version As String)

        Try
            Dim deviceId, timeStamp As String
            Dim totalCount As Integer
            Dim modelName, readingDate, deviceType As String
            Dim reportOption1 As String = ResourceStrings.GetString(82439336)
            Dim reportOption2 As String = ResourceStrings.GetString(82439333)

            timeStamp = Format(Date.Now, ResourceStrings.GetString(82439080))
            readingDate = Format(Date.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            modelName = ResourceStrings.GetString(82383734)
            deviceId = QueryValueText(host, community, version, ResourceStrings.GetString(82387172))
            totalCount = QueryValueInt(host, community, version, ResourceStrings.GetString(82387072))
            Dim meter1 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82387072))
            Dim meter2 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82390956))
            Dim meter3 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82390876))
            Dim meter4 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82386978))
            Dim meter5 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82387216))
            deviceType = ResourceStrings.GetString(82390056)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & totalCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388777) & meter1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388490) & meter2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388976) & meter3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388944) & meter4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437485) & meter5)

            ' This first consumable still uses the rounded variant, unlike the two calls that
            ' follow it.
            ReadSnmpSampleRounded(host, community, version, readingDate, totalCount, totalCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ' The direct variant gets the same argument list as the rounded one, so switching
            ' between the two changes only which helper runs, not what it is given.
            ReadSnmpSampleDirect(host, community, version, readingDate, totalCount, totalCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSampleDirect(host, community, version, readingDate, totalCount, totalCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Drum_Photoconductor, _dh.Color_Black, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)

            Try
                Me.WriteXMLData(host, community, version, deviceType, modelName, deviceId, timeStamp)
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, deviceType, modelName, deviceId, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, host, String.Empty, reportOption1, reportOption2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Me.Alertas = Me.GetDeviceAlerts(host, community, version)
            Me.Eventos = Me._deviceEvents.GetDeviceAlerts(host, community, version, deviceId, _deviceName, _deviceSerial, totalCount)

        Catch snmpEx As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    ''' <summary>
    ''' Same as CollectMonochromeDataA, including the three ReadSnmpSampleRounded calls. The
    ''' model-name key is the only difference.
    ''' </summary>
    Private Sub CollectMonochromeDataC(ByVal host As String, ByVal community As String, ByVal version As String)

        Try
            Dim deviceId, timeStamp As String
            Dim totalCount As Integer
            Dim modelName, readingDate, deviceType As String
            Dim reportOption1 As String = ResourceStrings.GetString(82439336)
            Dim reportOption2 As String = ResourceStrings.GetString(82439333)

            timeStamp = Format(Date.Now, ResourceStrings.GetString(82439080))
            readingDate = Format(Date.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            ' This model-name key is the line that separates C from A and D. The value reaches
            ' WriteXMLData, SaveInventoryReport and every sample call.
            modelName = ResourceStrings.GetString(82383710)
            deviceId = QueryValueText(host, community, version, ResourceStrings.GetString(82387172))
            totalCount = QueryValueInt(host, community, version, ResourceStrings.GetString(82387072))
            Dim meter1 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82387072))
            Dim meter2 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82390956))
            Dim meter3 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82390876))
            Dim meter4 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82386978))
            Dim meter5 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82387216))
            deviceType = ResourceStrings.GetString(82390056)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & totalCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388777) & meter1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388490) & meter2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388976) & meter3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388944) & meter4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437485) & meter5)

            ReadSnmpSampleRounded(host, community, version, readingDate, totalCount, totalCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSampleRounded(host, community, version, readingDate, totalCount, totalCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSampleRounded(host, community, version, readingDate, totalCount, totalCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Drum_Photoconductor, _dh.Color_Black, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)

            Try
                Me.WriteXMLData(host, community, version, deviceType, modelName, deviceId, timeStamp)
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, deviceType, modelName, deviceId, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, host, String.Empty, reportOption1, reportOption2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Me.Alertas = Me.GetDeviceAlerts(host, community, version)
            Me.Eventos = Me._deviceEvents.GetDeviceAlerts(host, community, version, deviceId, _deviceName, _deviceSerial, totalCount)

        Catch snmpEx As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    ''' <summary>
    ''' Same as CollectMonochromeDataA and C. Only the model-name resource key differs.
    ''' </summary>
    Private Sub CollectMonochromeDataD(ByVal host As String, ByVal community As String, ByVal version As String)

        Try
            Dim deviceId, timeStamp As String
            Dim totalCount As Integer
            Dim modelName, readingDate, deviceType As String
            Dim reportOption1 As String = ResourceStrings.GetString(82439336)
            Dim reportOption2 As String = ResourceStrings.GetString(82439333)

            timeStamp = Format(Date.Now, ResourceStrings.GetString(82439080))
            readingDate = Format(Date.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            modelName = ResourceStrings.GetString(82383686)
            deviceId = QueryValueText(host, community, version, ResourceStrings.GetString(82387172))
            totalCount = QueryValueInt(host, community, version, ResourceStrings.GetString(82387072))
            Dim meter1 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82387072))
            Dim meter2 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82390956))
            Dim meter3 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82390876))
            Dim meter4 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82386978))
            Dim meter5 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82387216))
            deviceType = ResourceStrings.GetString(82390056)

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & totalCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388777) & meter1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388490) & meter2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388976) & meter3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388944) & meter4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437485) & meter5)

            ReadSnmpSampleRounded(host, community, version, readingDate, totalCount, totalCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSampleRounded(host, community, version, readingDate, totalCount, totalCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Waste_Toner, _dh.Color_Na, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSampleRounded(host, community, version, readingDate, totalCount, totalCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Drum_Photoconductor, _dh.Color_Black, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)

            Try
                Me.WriteXMLData(host, community, version, deviceType, modelName, deviceId, timeStamp)
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, deviceType, modelName, deviceId, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, host, String.Empty, reportOption1, reportOption2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            Me.Alertas = Me.GetDeviceAlerts(host, community, version)
            Me.Eventos = Me._deviceEvents.GetDeviceAlerts(host, community, version, deviceId, _deviceName, _deviceSerial, totalCount)

        Catch snmpEx As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

    ''' <summary>
    ''' Collects the color set: three extra text fields, a status code mapped to text, eleven meter
    ''' rows plus the total row, two weighted sums, and five consumable samples through
    ''' ReadSnmpSample. It fills every detail slot of SaveInventoryReport that the monochrome
    ''' collectors leave empty, and uses its own pair of report options. Error handling and ordering
    ''' match the monochrome collectors.
    ''' </summary>
    Private Sub CollectColorDeviceData(ByVal host As String, ByVal community As String, ByVal version As String)

        Try
            Dim deviceId, timeStamp As String
            Dim totalCount As Integer
            Dim modelName, statusText, readingDate, statusCode, deviceType As String
            Dim meter3, meter4, meter6, meter7 As Integer
            Dim communityString As OctetString = New OctetString(community)
            Dim agentParams As New AgentParameters(communityString)
            ' The color report options differ from the pair used by the monochrome collectors.
            ' They are passed as the last two arguments of SaveInventoryReport.
            Dim reportOption1 As String = ResourceStrings.GetString(82443000)
            Dim reportOption2 As String = ResourceStrings.GetString(82437233)

            timeStamp = Format(Date.Now, ResourceStrings.GetString(82439080))
            readingDate = Format(Date.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            modelName = ResourceStrings.GetString(82393783)
            deviceId = QueryValueText(host, community, version, ResourceStrings.GetString(82387172))
            ' The three detail strings are passed to SaveInventoryReport as follows: detail1 fills
            ' the first detail slot, detail3 the second, and detail2 the slot after host.
            Dim detail1 As String = QueryValueText(host, community, version, ResourceStrings.GetString(82390491))
            Dim detail2 As String = QueryValueText(host, community, version, ResourceStrings.GetString(82439233))
            Dim detail3 As String = QueryValueText(host, community, version, ResourceStrings.GetString(82442456))
            ' statusCode is read as text and compared as a string, so a numeric reply only matches
            ' when its text equals one of the case strings exactly.
            statusCode = QueryValueText(host, community, version, ResourceStrings.GetString(82442432))
            statusText = String.Empty

            ' Each case compares statusCode with one resource string and sets the matching text,
            ' and the first match wins. Any code that matches none, including an empty reply,
            ' leaves statusText as String.Empty, and that empty string is what gets saved.
            Select Case statusCode
                Case ResourceStrings.GetString(82437027)
                    statusText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    statusText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    statusText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    statusText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    statusText = ResourceStrings.GetString(82436943)
            End Select

            ' In this method the total and meter5 are queried before meter1 to meter4, but the
            ' rows below are written in their own fixed order, independent of the query order.
            totalCount = QueryValueInt(host, community, version, ResourceStrings.GetString(82387072))
            Dim meter5 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82387216))
            deviceType = ResourceStrings.GetString(82390056)
            ' As in the monochrome collectors, meter1 repeats the key used for totalCount in a
            ' separate query.
            Dim meter1 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82387072))
            Dim meter2 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82390956))
            meter3 = QueryValueInt(host, community, version, ResourceStrings.GetString(82390876))
            meter4 = QueryValueInt(host, community, version, ResourceStrings.GetString(82386978))
            meter6 = QueryValueInt(host, community, version, ResourceStrings.GetString(82393351))
            meter7 = QueryValueInt(host, community, version, ResourceStrings.GetString(82393823))
            ' The first reading is doubled and the second added. For example, meter6 = 100 and
            ' meter7 = 40 give 240. The arithmetic is Integer, so with VB's default overflow
            ' checking a doubled value above Integer.MaxValue raises OverflowException, which the
            ' SnmpException handler does not catch.
            Dim weightedSum1 As Integer = meter6 * 2 + meter7
            ' Built the same way from meter3 and meter4: meter3 = 500 and meter4 = 120 give 1120.
            ' Both sums are computed from values already read, so no further query is involved.
            Dim weightedSum2 As Integer = meter3 * 2 + meter4
            ' meter8 queries the same key as meter4 in a separate request, and meter9 reads a key
            ' used only here. Both rows come right after the total row.
            Dim meter8 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82386978))
            Dim meter9 As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82387410))

            ' The twelve rows are written in this order: total, meter8, meter9, meter1 to meter4,
            ' meter6, meter7, the two sums, and meter5 last. Each uses the same four joined
            ' identity fields as in the monochrome rows, followed by its own label string.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & totalCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443894) & meter8)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82443870) & meter9)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388777) & meter1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388490) & meter2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388976) & meter3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388944) & meter4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388912) & meter6)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388887) & meter7)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388822) & weightedSum1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82388842) & weightedSum2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437485) & meter5)

            ' Five samples go through plain ReadSnmpSample: four toner entries that differ only in
            ' their three resource strings and their _dh color member, and then a waste entry. All
            ' of them share readingDate and totalCount.
            ReadSnmpSample(host, community, version, readingDate, totalCount, totalCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(host, community, version, readingDate, totalCount, totalCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(host, community, version, readingDate, totalCount, totalCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(host, community, version, readingDate, totalCount, totalCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)
            ReadSnmpSample(host, community, version, readingDate, totalCount, totalCount, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, modelName, ResourceStrings.GetString(82390056), _deviceSerial, deviceId)

            Try
                Me.WriteXMLData(host, community, version, deviceType, modelName, deviceId, timeStamp)
                ' Unlike the monochrome calls, this fills the detail slots with detail1, detail3
                ' and statusText, and the slot after host with detail2. The two slots after
                ' statusText stay String.Empty.
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, deviceType, modelName, deviceId, detail1, detail3, statusText, String.Empty, String.Empty, host, detail2, reportOption1, reportOption2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Runs only when no SnmpException occurred earlier, and whether or not the inner guard
            ' logged a write failure. An SnmpException from either lookup goes to the outer
            ' handler below.
            Me.Alertas = Me.GetDeviceAlerts(host, community, version)
            Me.Eventos = Me._deviceEvents.GetDeviceAlerts(host, community, version, deviceId, _deviceName, _deviceSerial, totalCount)

        Catch snmpEx As SnmpException
            ' Same logging sequence as the monochrome handlers: the bracketing line, a timestamped
            ' header, then host and the message, then GravaLogError. Exceptions of other types,
            ' such as an overflow in the weighted sums, pass through to the caller.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

#End Region

#End Region

End Class
