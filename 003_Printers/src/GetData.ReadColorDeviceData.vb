' Polls a printer over SNMP and turns its answers into report lines, supply samples, an XML write,
' an inventory record and two alert lists. Both methods follow one pattern: they query identity
' values and page counters through QueryValueText and QueryValueInt, rebuild the shared
' _reportLines list, and pass each supply to ReadSnmpSample or ReadSnmpSampleDirect. They then
' call WriteXMLData and SaveInventoryReport before refreshing Alertas and Eventos.
' ReadColorDeviceData also works out two weighted counter sums and samples a fuser and an
' ADF/maintenance kit, which ReadBasicDeviceData leaves out. Both read _deviceName, _deviceSerial,
' _dh and _deviceEvents without assigning them, and both report failures as framed entries in
' _errorLog followed by GravaLogError.
Imports SnmpSharpNet

Partial Public Class GetData
#Region "Thread Update DB Colors"
    ''' <summary>
    ''' Passes host, community and agentSettings unchanged to every query, sampling, save and alert
    ''' call, so all readings in one poll come from the same agent. It returns nothing; its results
    ''' leave through _reportLines, the sampling and save calls, and the Alertas and Eventos fields.
    ''' The four toners go through ReadSnmpSample, and waste toner, drums, fuser and ADF/maintenance
    ''' kit go through ReadSnmpSampleDirect. Each of these calls gets three resource keys, a supply
    ''' kind and a color from _dh, the category, the data source resource, _deviceSerial and the
    ''' model.
    ''' </summary>
    Private Sub ReadColorDeviceData(ByVal host As String, ByVal community As String, ByVal agentSettings As String)

#Region "First Try"
        ' The outer handler catches only SnmpException. If any query throws one, the rest of the
        ' block is skipped: report lines may be only partly built, no supply after the failing
        ' point is sampled, and neither the save step nor the alert refresh runs for this poll.
        ' Exceptions of other types are not caught at this level.
        Try
            Dim communityString As OctetString = New OctetString(community)
            Dim agentParams As AgentParameters = New AgentParameters(communityString)

            ' reportFieldA and reportFieldB are used only as the last two arguments to
            ' SaveInventoryReport.
            Dim reportFieldA As String = ResourceStrings.GetString(82443000)

            Dim reportFieldB As String = ResourceStrings.GetString(82437233)

            ' reportDate and supplyDate come from two separate reads of the clock with different
            ' format resources, so near a second or day boundary they can name different instants.
            ' reportDate stamps every report line and goes to WriteXMLData and
            ' SaveInventoryReport, while supplyDate goes only to the supply sampling calls.
            Dim reportDate As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim supplyDate As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' _reportLines is a field, not a local, so it must be emptied before the first Add.
            ' Without this, lines from an earlier poll of this or another device would stay ahead
            ' of the new ones.
            _reportLines.Clear()

            '' - ---------------------------------------------------------------------------------
            Dim category As String = ResourceStrings.GetString(82384000)
            '' - ---------------------------------------------------------------------------------

            '' - --------------------------------------------------------------------------------- Model // Series
            Dim model As String = QueryValueText(host, community, agentSettings, ResourceStrings.GetString(82387172))
            ' The series value is passed only to SaveInventoryReport and never appears in the report
            ' lines.
            Dim series As String = QueryValueText(host, community, agentSettings, ResourceStrings.GetString(82390491))
            '' - ---------------------------------------------------------------------------------

            '' - --------------------------------------------------------------------------------- Serial Number
            Dim serialNumber As String = QueryValueText(host, community, agentSettings, ResourceStrings.GetString(82439233))
            '' - ---------------------------------------------------------------------------------

            '' - --------------------------------------------------------------------------------- ppm
            Dim pagesPerMinute As String = QueryValueText(host, community, agentSettings, ResourceStrings.GetString(82442456))
            '' - ---------------------------------------------------------------------------------

            '' - --------------------------------------------------------------------------------- Orientation
            Dim orientationCode As String = QueryValueText(host, community, agentSettings, ResourceStrings.GetString(82442432))
            ' Stays empty when the device's code matches none of the five cases, including when
            ' the query returns nothing. The empty value is passed on to SaveInventoryReport
            ' unchanged.
            Dim orientation As String = String.Empty
            ' Select Case tests the cases from top to bottom and stops at the first code resource
            ' equal to the queried value. Each case maps one code resource to one text resource,
            ' so a new code needs both its own key and its text key.
            Select Case orientationCode
                Case ResourceStrings.GetString(82437027)
                    orientation = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    orientation = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    orientation = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    orientation = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    orientation = ResourceStrings.GetString(82436943)
            End Select
            '' - ---------------------------------------------------------------------------------

            '' - --------------------------------------------------------------------------------- Total Printed
            Dim dataSource As String = ResourceStrings.GetString(82390056)
            ' The total count is read once and reused in many places: both count arguments of
            ' every supply sampling call, the first report line, the mono difference, and the page
            ' count passed to _deviceEvents.GetDeviceAlerts. A bad reading here therefore shows up
            ' in all of them.
            Dim totalPrinted As Integer = QueryValueInt(host, community, agentSettings, ResourceStrings.GetString(82387072))
            Dim totalColor As Integer = QueryValueInt(host, community, agentSettings, ResourceStrings.GetString(82390916))
            ' The mono count is computed, not queried. For example, totalPrinted 1000 and
            ' totalColor 300 give 700. No lower bound is applied, so a color count above the total
            ' gives a negative value, and that value goes into the report line as it is.
            Dim totalMono As Integer = totalPrinted - totalColor
            Dim totalOther As Integer = QueryValueInt(host, community, agentSettings, ResourceStrings.GetString(82387216))
            Dim totalGrayscale As Integer = QueryValueInt(host, community, agentSettings, ResourceStrings.GetString(82387072))
            Dim totalColorPrinted As Integer = QueryValueInt(host, community, agentSettings, ResourceStrings.GetString(82390956))
            '' - ---------------------------------------------------------------------------------

            '' - --------------------------------------------------------------------------------- Contadores
            Dim counterA As Integer = QueryValueInt(host, community, agentSettings, ResourceStrings.GetString(82390876))
            ' Each of the four counters is a separate query. Their raw values each get a report
            ' line, and they also feed the two weighted sums below.
            Dim counterB As Integer = QueryValueInt(host, community, agentSettings, ResourceStrings.GetString(82386978))
            Dim counterC As Integer = QueryValueInt(host, community, agentSettings, ResourceStrings.GetString(82393351))
            Dim counterD As Integer = QueryValueInt(host, community, agentSettings, ResourceStrings.GetString(82393823))
            ' Both sums count the first counter of the pair twice. For example, counterC 100 and
            ' counterD 50 give 250, and counterA 40 and counterB 10 give 90.
            Dim combinedCD As Integer = (counterC * 2) + counterD
            Dim combinedAB As Integer = (counterA * 2) + counterB
            '' - ---------------------------------------------------------------------------------

            '' - --------------------------------------------------------------------------------- Device Information
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & totalPrinted)
            ' Every report line has the same shape. The device name, serial field, report date and
            ' model are joined by one separator resource, followed by a label resource for the
            ' reading and then the number, turned into text by the & operator. Only the label and
            ' the value change from line to line.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443894) & totalColor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443870) & totalMono)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388777) & totalGrayscale)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388490) & totalColorPrinted)
            ' The raw counters are written before the two sums, so the report holds both the parts
            ' of each sum and the sum itself.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388976) & counterA)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388944) & counterB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388912) & counterC)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388887) & counterD)
            ' The sum built from C and D is written before the one built from A and B. The order
            ' of the Add calls alone decides the order of lines in the list.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388822) & combinedCD)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388842) & combinedAB)
            ' The count of other pages is queried among the totals but written last, after all
            ' counter lines. The color method therefore adds twelve lines in all.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437485) & totalOther)
            '' - ---------------------------------------------------------------------------------

            '' - --------------------------------------------------------------------------------- Toners
            ''Recupera as informações do Toner negro
            ReadSnmpSample(
                host, community, agentSettings, supplyDate, totalPrinted, totalPrinted,
                ResourceStrings.GetString(82442369),
                ResourceStrings.GetString(82442339),
                ResourceStrings.GetString(82442309),
                _dh.Toner,
                _dh.Color_Black,
                category, ResourceStrings.GetString(82390056),
                _deviceSerial, model)

            ''Recupera as informações do Toner Ciano
            ReadSnmpSample(
                host, community, agentSettings, supplyDate, totalPrinted, totalPrinted,
                ResourceStrings.GetString(82442279),
                ResourceStrings.GetString(82442745),
                ResourceStrings.GetString(82442715),
                _dh.Toner,
                _dh.Color_Cyan,
                category, ResourceStrings.GetString(82390056),
                _deviceSerial, model)

            ''Recupera as informações do Toner Magenta
            ReadSnmpSample(
                host, community, agentSettings, supplyDate, totalPrinted, totalPrinted,
                ResourceStrings.GetString(82437954),
                ResourceStrings.GetString(82437924),
                ResourceStrings.GetString(82437894),
                _dh.Toner,
                _dh.Color_Magenta,
                category, ResourceStrings.GetString(82390056),
                _deviceSerial, model)

            ''Recupera as informações do Toner Amarelo
            ReadSnmpSample(
                host, community, agentSettings, supplyDate, totalPrinted, totalPrinted,
                ResourceStrings.GetString(82442932),
                ResourceStrings.GetString(82442902),
                ResourceStrings.GetString(82442856),
                _dh.Toner,
                _dh.Color_Yellow,
                category, ResourceStrings.GetString(82390056),
                _deviceSerial, model)

            ''Recupera as informações do Waste Toner
            ReadSnmpSampleDirect(
                host, community, agentSettings, supplyDate, totalPrinted, totalPrinted,
                ResourceStrings.GetString(82442826),
                ResourceStrings.GetString(82442754),
                ResourceStrings.GetString(82443236),
                _dh.Waste_Toner,
                _dh.Color_Na,
                category, ResourceStrings.GetString(82390056),
                _deviceSerial, model)
            '' - ---------------------------------------------------------------------------------


            '' - --------------------------------------------------------------------------------- Drum
            ''Recupera as informações do Drum Negro
            ReadSnmpSampleDirect(
                host, community, agentSettings, supplyDate, totalPrinted, totalPrinted,
                ResourceStrings.GetString(82443206),
                ResourceStrings.GetString(82443134),
                ResourceStrings.GetString(82443088),
                _dh.Drum_Photoconductor,
                _dh.Color_Black,
                category, ResourceStrings.GetString(82390056),
                _deviceSerial, model)

            ''Recupera as informações do Drum Ciano
            ReadSnmpSampleDirect(
                host, community, agentSettings, supplyDate, totalPrinted, totalPrinted,
                ResourceStrings.GetString(82443058),
                ResourceStrings.GetString(82443498),
                ResourceStrings.GetString(82443468),
                _dh.Drum_Photoconductor,
                _dh.Color_Cyan,
                category, ResourceStrings.GetString(82390056),
                _deviceSerial, model)

            ''Recupera as informações do Drum Magenta
            ReadSnmpSampleDirect(
                host, community, agentSettings, supplyDate, totalPrinted, totalPrinted,
                ResourceStrings.GetString(82443438),
                ResourceStrings.GetString(82443366),
                ResourceStrings.GetString(82443320),
                _dh.Drum_Photoconductor,
                _dh.Color_Magenta,
                category, ResourceStrings.GetString(82390056),
                _deviceSerial, model)

            ''Recupera as informações do Drum Amarelo
            ReadSnmpSampleDirect(
                host, community, agentSettings, supplyDate, totalPrinted, totalPrinted,
                ResourceStrings.GetString(82443290),
                ResourceStrings.GetString(82443730),
                ResourceStrings.GetString(82443700),
                _dh.Drum_Photoconductor,
                _dh.Color_Yellow,
                category, ResourceStrings.GetString(82390056),
                _deviceSerial, model)
            '' - ---------------------------------------------------------------------------------


            '' - --------------------------------------------------------------------------------- Fuser & ADF_Maintenance_Kit
            ''Recupera as informações do Fuser
            ReadSnmpSampleDirect(
                host, community, agentSettings, supplyDate, totalPrinted, totalPrinted,
                ResourceStrings.GetString(82443670),
                ResourceStrings.GetString(82443584),
                ResourceStrings.GetString(82443557),
                _dh.Fuser,
                _dh.Color_Na,
                category, ResourceStrings.GetString(82390056),
                _deviceSerial, model)

            ''Recupera as informações do ADF/Maintenance Kit
            ReadSnmpSampleDirect(
                host, community, agentSettings, supplyDate, totalPrinted, totalPrinted,
                ResourceStrings.GetString(82443526),
                ResourceStrings.GetString(82443952),
                ResourceStrings.GetString(82443925),
                _dh.ADF_Maintenance_Kit,
                _dh.Color_Na,
                category, ResourceStrings.GetString(82390056),
                _deviceSerial, model)
            '' - ---------------------------------------------------------------------------------
#End Region

#Region "Write XML"
            ' The inner handler catches any exception from the two save steps, logs it and lets
            ' the method go on. As a result, Alertas and Eventos below are refreshed even after a
            ' failed save.
            Try
                ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped for this
                ' poll, but the readings above have already been taken.
                WriteXMLData(host, community, agentSettings, dataSource, category, model, reportDate)
                ' This is the only place the serial number queried from the device is used. The
                ' report lines and supply samples use the _deviceSerial field instead, so the two
                ' can differ without any check. The two empty strings and the two resource fields
                ' fill fixed positions in the argument list, and their order must match the
                ' SaveInventoryReport parameters.
                SaveInventoryReport(_deviceName, _deviceSerial, reportDate, dataSource, category, model, series, pagesPerMinute, orientation, String.Empty, String.Empty, host, serialNumber, reportFieldA, reportFieldB)
            Catch ex As Exception
                ' Each error entry begins and ends with the same marker resource. Every line in
                ' between is timestamped with the report date format, but from a new read of the
                ' clock at the moment of failure, not the poll's reportDate.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                ' The exception message goes on its own timestamped line, after a prefix resource
                ' that the SNMP handler also uses.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError is called once per failure, right after the entries for that
                ' failure are added.
                GravaLogError()
            End Try

            ' This runs after the inner Try whether or not saving worked, but it is still inside
            ' the outer Try. If it throws SnmpException, Alertas keeps its earlier value and the
            ' Eventos line does not run.
            Alertas = GetDeviceAlerts(host, community, agentSettings)
            ' Receives the model, name, serial field and total count from this same poll, so the
            ' events match the snapshot written to the report lines.
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, agentSettings, model, _deviceName, _deviceSerial, totalPrinted)
#End Region

        Catch ex As SnmpException
            ' The SNMP failure entry adds the host on its own line as well as the message, so the
            ' log shows which device the failed poll was for.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' This is the method's last step on the SNMP failure path. Nothing after the failing
            ' query runs, and the alert fields are not touched.
            GravaLogError()
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same steps as ReadColorDeviceData but with a different category resource. It
    ''' writes ten report lines instead of twelve, with no weighted counter sums, and samples only
    ''' the four toners, the waste toner and the four drums, with no fuser or ADF/maintenance kit
    ''' call.
    ''' </summary>
    Private Sub ReadBasicDeviceData(ByVal host As String, ByVal community As String, ByVal agentSettings As String)

#Region "First Try"
        ' Handling works as in the color method. Only SnmpException is caught here, and a failing
        ' query skips every later reading, line and save step.
        Try
            Dim communityString As OctetString = New OctetString(community)
            Dim agentParams As AgentParameters = New AgentParameters(communityString)

            Dim reportFieldA As String = ResourceStrings.GetString(82443000)

            Dim reportFieldB As String = ResourceStrings.GetString(82437233)

            ' As in the color method, the two dates come from separate clock reads: reportDate
            ' stamps the lines and the save calls, and supplyDate is passed only to the sampling
            ' calls.
            Dim reportDate As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim supplyDate As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both methods clear and refill the same _reportLines field, so after a poll the list
            ' holds only the lines of whichever method ran last.
            _reportLines.Clear()

            '' - ---------------------------------------------------------------------------------
            Dim category As String = ResourceStrings.GetString(82383976)
            '' - ---------------------------------------------------------------------------------

            '' - --------------------------------------------------------------------------------- Model // Series
            Dim model As String = QueryValueText(host, community, agentSettings, ResourceStrings.GetString(82387172))
            ' As in the color method, series, pagesPerMinute, serialNumber and orientation reach
            ' only SaveInventoryReport and never appear in the report lines.
            Dim series As String = QueryValueText(host, community, agentSettings, ResourceStrings.GetString(82390491))
            '' - ---------------------------------------------------------------------------------

            '' - --------------------------------------------------------------------------------- Serial Number
            Dim serialNumber As String = QueryValueText(host, community, agentSettings, ResourceStrings.GetString(82439233))
            '' - ---------------------------------------------------------------------------------

            '' - --------------------------------------------------------------------------------- ppm
            Dim pagesPerMinute As String = QueryValueText(host, community, agentSettings, ResourceStrings.GetString(82442456))
            '' - ---------------------------------------------------------------------------------

            '' - --------------------------------------------------------------------------------- Orientation
            Dim orientationCode As String = QueryValueText(host, community, agentSettings, ResourceStrings.GetString(82442432))
            ' If the queried code matches none of the five cases, orientation stays empty, and
            ' that empty value is passed to SaveInventoryReport.
            Dim orientation As String = String.Empty
            ' The five code and text resource pairs are the same as in the color method. A change
            ' to the mapping has to be made in both places to keep the two device kinds
            ' consistent.
            Select Case orientationCode
                Case ResourceStrings.GetString(82437027)
                    orientation = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    orientation = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    orientation = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    orientation = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    orientation = ResourceStrings.GetString(82436943)
            End Select
            '' - ---------------------------------------------------------------------------------

            '' - --------------------------------------------------------------------------------- Total Printed
            Dim dataSource As String = ResourceStrings.GetString(82390056)
            ' The total count is read once here and reused for the first report line, the mono
            ' difference, both count arguments of every sampling call, and the events call at the
            ' end.
            Dim totalPrinted As Integer = QueryValueInt(host, community, agentSettings, ResourceStrings.GetString(82387072))
            Dim totalColor As Integer = QueryValueInt(host, community, agentSettings, ResourceStrings.GetString(82390916))
            ' Computed the same way as in the color method. For example, totalPrinted 500 and
            ' totalColor 500 give 0, and a larger color count gives a negative number with no
            ' bound applied.
            Dim totalMono As Integer = totalPrinted - totalColor
            Dim totalOther As Integer = QueryValueInt(host, community, agentSettings, ResourceStrings.GetString(82387216))
            Dim totalGrayscale As Integer = QueryValueInt(host, community, agentSettings, ResourceStrings.GetString(82387072))
            Dim totalColorPrinted As Integer = QueryValueInt(host, community, agentSettings, ResourceStrings.GetString(82390956))
            '' - ---------------------------------------------------------------------------------

            '' - --------------------------------------------------------------------------------- Contadores
            Dim counterA As Integer = QueryValueInt(host, community, agentSettings, ResourceStrings.GetString(82390876))
            ' All four counters are still queried and each is written as its own line, but no
            ' weighted sums are formed from them here.
            Dim counterB As Integer = QueryValueInt(host, community, agentSettings, ResourceStrings.GetString(82386978))
            Dim counterC As Integer = QueryValueInt(host, community, agentSettings, ResourceStrings.GetString(82393351))
            Dim counterD As Integer = QueryValueInt(host, community, agentSettings, ResourceStrings.GetString(82393823))
            '' - ---------------------------------------------------------------------------------

            '' - --------------------------------------------------------------------------------- Device Information
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & totalPrinted)
            ' Uses the same line shape and label resources as the color method, so lines for the
            ' same reading look the same whichever method produced them.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443894) & totalColor)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443870) & totalMono)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388777) & totalGrayscale)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388490) & totalColorPrinted)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388976) & counterA)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388944) & counterB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388912) & counterC)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388887) & counterD)
            ' Written directly after the counterD line, because this method has no sum lines. That
            ' makes it the tenth and last line.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & reportDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437485) & totalOther)
            '' - ---------------------------------------------------------------------------------

            '' - --------------------------------------------------------------------------------- Toners
            ''Recupera as informações do Toner negro
            ReadSnmpSample(
                host, community, agentSettings, supplyDate, totalPrinted, totalPrinted,
                ResourceStrings.GetString(82442369),
                ResourceStrings.GetString(82442339),
                ResourceStrings.GetString(82442309),
                _dh.Toner,
                _dh.Color_Black,
                category, ResourceStrings.GetString(82390056),
                _deviceSerial, model)

            ''Recupera as informações do Toner Ciano
            ReadSnmpSample(
                host, community, agentSettings, supplyDate, totalPrinted, totalPrinted,
                ResourceStrings.GetString(82442279),
                ResourceStrings.GetString(82442745),
                ResourceStrings.GetString(82442715),
                _dh.Toner,
                _dh.Color_Cyan,
                category, ResourceStrings.GetString(82390056),
                _deviceSerial, model)

            ''Recupera as informações do Toner Magenta
            ReadSnmpSample(
                host, community, agentSettings, supplyDate, totalPrinted, totalPrinted,
                ResourceStrings.GetString(82437954),
                ResourceStrings.GetString(82437924),
                ResourceStrings.GetString(82437894),
                _dh.Toner,
                _dh.Color_Magenta,
                category, ResourceStrings.GetString(82390056),
                _deviceSerial, model)

            ''Recupera as informações do Toner Amarelo
            ReadSnmpSample(
                host, community, agentSettings, supplyDate, totalPrinted, totalPrinted,
                ResourceStrings.GetString(82442932),
                ResourceStrings.GetString(82442902),
                ResourceStrings.GetString(82442856),
                _dh.Toner,
                _dh.Color_Yellow,
                category, ResourceStrings.GetString(82390056),
                _deviceSerial, model)

            ''Recupera as informações do Waste Toner
            ReadSnmpSampleDirect(
                host, community, agentSettings, supplyDate, totalPrinted, totalPrinted,
                ResourceStrings.GetString(82442826),
                ResourceStrings.GetString(82442754),
                ResourceStrings.GetString(82443236),
                _dh.Waste_Toner,
                _dh.Color_Na,
                category, ResourceStrings.GetString(82390056),
                _deviceSerial, model)
            '' - ---------------------------------------------------------------------------------


            '' - --------------------------------------------------------------------------------- Drum
            ''Recupera as informações do Drum Negro
            ReadSnmpSampleDirect(
                host, community, agentSettings, supplyDate, totalPrinted, totalPrinted,
                ResourceStrings.GetString(82443206),
                ResourceStrings.GetString(82443134),
                ResourceStrings.GetString(82443088),
                _dh.Drum_Photoconductor,
                _dh.Color_Black,
                category, ResourceStrings.GetString(82390056),
                _deviceSerial, model)

            ''Recupera as informações do Drum Ciano
            ReadSnmpSampleDirect(
                host, community, agentSettings, supplyDate, totalPrinted, totalPrinted,
                ResourceStrings.GetString(82443058),
                ResourceStrings.GetString(82443498),
                ResourceStrings.GetString(82443468),
                _dh.Drum_Photoconductor,
                _dh.Color_Cyan,
                category, ResourceStrings.GetString(82390056),
                _deviceSerial, model)

            ''Recupera as informações do Drum Magenta
            ReadSnmpSampleDirect(
                host, community, agentSettings, supplyDate, totalPrinted, totalPrinted,
                ResourceStrings.GetString(82443438),
                ResourceStrings.GetString(82443366),
                ResourceStrings.GetString(82443320),
                _dh.Drum_Photoconductor,
                _dh.Color_Magenta,
                category, ResourceStrings.GetString(82390056),
                _deviceSerial, model)

            ''Recupera as informações do Drum Amarelo
            ReadSnmpSampleDirect(
                host, community, agentSettings, supplyDate, totalPrinted, totalPrinted,
                ResourceStrings.GetString(82443290),
                ResourceStrings.GetString(82443730),
                ResourceStrings.GetString(82443700),
                _dh.Drum_Photoconductor,
                _dh.Color_Yellow,
                category, ResourceStrings.GetString(82390056),
                _deviceSerial, model)
            '' - ---------------------------------------------------------------------------------
#End Region

#Region "Write XML"
            ' As in the color method, any exception from the two save steps is logged here and
            ' does not stop the alert refresh that follows.
            Try
                ' WriteXMLData runs first. If it throws, SaveInventoryReport is skipped for this
                ' poll, even though the supplies have already been sampled.
                WriteXMLData(host, community, agentSettings, dataSource, category, model, reportDate)
                ' The argument order must match the SaveInventoryReport parameters. The serial
                ' number queried from the device appears only here, while the lines and samples
                ' use the _deviceSerial field.
                SaveInventoryReport(_deviceName, _deviceSerial, reportDate, dataSource, category, model, series, pagesPerMinute, orientation, String.Empty, String.Empty, host, serialNumber, reportFieldA, reportFieldB)
            Catch ex As Exception
                ' Uses the same framed entry as the color method's save failure: a marker line,
                ' two timestamped lines and a closing marker.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' The log is written once for this failure, and the method then goes on to the
                ' alert calls.
                GravaLogError()
            End Try

            ' Runs whether or not the save steps succeeded. An SnmpException here goes to the
            ' outer handler, and Eventos is then left unchanged for this poll.
            Alertas = GetDeviceAlerts(host, community, agentSettings)
            ' Gets the same snapshot values as the report lines, including the single totalPrinted
            ' reading.
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, agentSettings, model, _deviceName, _deviceSerial, totalPrinted)
#End Region

        Catch ex As SnmpException
            ' Same SNMP failure entry as in the color method, with the host and the exception
            ' message on separate timestamped lines between two markers.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' The log is written once, and the method then ends without refreshing Alertas or
            ' Eventos.
            GravaLogError()
        End Try
    End Sub
#End Region
End Class
