' Builds per-device supply reports for printers reached over SNMP through four Private routines
' that all follow one pattern. Each takes ipadd, cs and pn, clears the shared _reportLines buffer,
' and reads the model and counters through QueryValueText and QueryValueInt. It appends one
' delimited line per counter and calls ReadSnmpSample once per supply. WriteXMLData and
' SaveInventoryReport then run inside their own Try, so a failed save is logged and the routine
' still refreshes Alertas and Eventos. An SnmpException outside that inner Try skips the rest of
' the routine and is written to _errorLog, followed by GravaLogError.
Imports System.Resources
Imports SnmpSharpNet

Imports System.Management
Imports System.ServiceProcess

Partial Public Class GetData

#Region "Private Variables"

#End Region


    ''' <summary>
    ''' Reports page counts and four toner colours, one waste toner and four drums for one device. A
    ''' deducted count is taken away from the page count to give netCount, and that value is passed
    ''' to every supply sample.
    ''' </summary>
    Private Sub ReportTonerAndDrums(ByVal ipadd As String, ByVal cs As String, ByVal pn As String)
        Try

            Dim model As String
            Dim pageCount As Integer
            Dim deviceTag As String
            Dim netCount As Integer
            Dim dcurrDate As String
            Dim dcurrDateTime As String
            Dim deductCount As Integer
            Dim recordType As String

            ' This pair goes only to SaveInventoryReport. ReportInkCartridges and
            ' ReportTonerCounters use the same reportCode key but a different reportSource key.
            Dim reportCode As String = ResourceStrings.GetString(82443000)
            Dim reportSource As String = ResourceStrings.GetString(82437233)

            ' The stamps are taken once, at the start. Every report line and every sample in this
            ' call carries the same date and time, however long the SNMP queries take.
            dcurrDate = Format(Date.Now, ResourceStrings.GetString(82439080))
            dcurrDateTime = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' _reportLines is class state shared by all four routines. Clearing it first means it
            ' holds only this call's lines when WriteXMLData and SaveInventoryReport run below.
            _reportLines.Clear()

            ' Here deviceTag is fixed resource text. ReportInkCartridges and ReportTonerCounters
            ' ask the device for it instead.
            deviceTag = ResourceStrings.GetString(82386561)
            model = QueryValueText(ipadd, cs, pn, ResourceStrings.GetString(82387172))
            pageCount = QueryValueInt(ipadd, cs, pn, ResourceStrings.GetString(82387072))
            deductCount = QueryValueInt(ipadd, cs, pn, ResourceStrings.GetString(82390916))
            ' With a page count of 1000 and a deducted count of 150, netCount is 850. The branch
            ' below may recompute all three values.
            netCount = pageCount - deductCount

            ' These four counters are read once and are not changed by the _deviceName branch.
            ' Their report lines always show the values from these queries.
            Dim counter1 As Integer = QueryValueInt(ipadd, cs, pn, ResourceStrings.GetString(82388052))
            Dim counter2 As Integer = QueryValueInt(ipadd, cs, pn, ResourceStrings.GetString(82387831))
            Dim counter3 As Integer = QueryValueInt(ipadd, cs, pn, ResourceStrings.GetString(82388767))
            Dim counter4 As Integer = QueryValueInt(ipadd, cs, pn, ResourceStrings.GetString(82387648))

            ' recordType uses the same resource key that is passed directly as an argument to each
            ' ReadSnmpSample call, so samples and the saved report share one record type.
            recordType = ResourceStrings.GetString(82390056)

            ' For one device name, the page and deducted counts come from other keys and replace
            ' the values read above. The earlier queries still run, but their results are
            ' discarded.
            If _deviceName.Equals(ResourceStrings.GetString(82393135)) Then
                pageCount = QueryValueInt(ipadd, cs, pn, ResourceStrings.GetString(82390956))
                deductCount = QueryValueInt(ipadd, cs, pn, ResourceStrings.GetString(82386978))
                ' The second deducted counter is counted twice. With a page count of 2000, a first
                ' counter of 100 and a second of 30, deductCount is 100 + 30 * 2 = 160, so
                ' netCount becomes 1840.
                deductCount = deductCount + QueryValueInt(ipadd, cs, pn, ResourceStrings.GetString(82390876)) * 2
                netCount = pageCount - deductCount
            End If

            ' Every line has the same layout: device name, serial, date and model joined by one
            ' separator key, then a label key and the value. The lines are added in a fixed order:
            ' page, deducted, net, then the four counters.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dcurrDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & CStr(pageCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dcurrDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443894) & CStr(deductCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dcurrDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443870) & CStr(netCount))
            ' The same separator and the same leading fields repeat on every line. Only the label
            ' key and the value change between these additions.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dcurrDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82380239) & CStr(counter1))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dcurrDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82380222) & CStr(counter2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dcurrDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82380196) & CStr(counter3))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dcurrDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437485) & CStr(counter4))

            'Toner
            ReadSnmpSample(ipadd, cs, pn, dcurrDateTime, pageCount, netCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, deviceTag, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ' Each supply sample gets the shared stamp, the page count and netCount, and three
            ' resource keys. It also gets a supply kind and a colour from _dh, plus deviceTag, the
            ' record type key, the serial and the model. These come after the branch above, so
            ' they use any overridden counts.
            ReadSnmpSample(ipadd, cs, pn, dcurrDateTime, pageCount, netCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, deviceTag, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ReadSnmpSample(ipadd, cs, pn, dcurrDateTime, pageCount, netCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, deviceTag, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ReadSnmpSample(ipadd, cs, pn, dcurrDateTime, pageCount, netCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, deviceTag, ResourceStrings.GetString(82390056), _deviceSerial, model)
            'Waste Toner
            ReadSnmpSample(ipadd, cs, pn, dcurrDateTime, pageCount, netCount, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, deviceTag, ResourceStrings.GetString(82390056), _deviceSerial, model)
            'Drum Photoconductor
            ReadSnmpSample(ipadd, cs, pn, dcurrDateTime, pageCount, netCount, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Drum_Photoconductor, _dh.Color_Black, deviceTag, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ' The drum samples reuse the order of the toner calls (black, cyan, magenta, yellow),
            ' each with its own triple of keys.
            ReadSnmpSample(ipadd, cs, pn, dcurrDateTime, pageCount, netCount, ResourceStrings.GetString(82443058), ResourceStrings.GetString(82443498), ResourceStrings.GetString(82443468), _dh.Drum_Photoconductor, _dh.Color_Cyan, deviceTag, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ReadSnmpSample(ipadd, cs, pn, dcurrDateTime, pageCount, netCount, ResourceStrings.GetString(82443438), ResourceStrings.GetString(82443366), ResourceStrings.GetString(82443320), _dh.Drum_Photoconductor, _dh.Color_Magenta, deviceTag, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ReadSnmpSample(ipadd, cs, pn, dcurrDateTime, pageCount, netCount, ResourceStrings.GetString(82443290), ResourceStrings.GetString(82443730), ResourceStrings.GetString(82443700), _dh.Drum_Photoconductor, _dh.Color_Yellow, deviceTag, ResourceStrings.GetString(82390056), _deviceSerial, model)

            ' This inner Try catches every Exception type, including an SnmpException raised
            ' inside WriteXMLData. Such a failure is logged here and does not reach the outer
            ' handler, so alerts and events are still read afterwards.
            Try
                WriteXMLData(ipadd, cs, pn, recordType, deviceTag, model, dcurrDate)

                ' The five String.Empty slots and the final one after ipadd are the places where
                ' ReportMaintenanceParts passes infoText, detailText, colorSupply and extraText.
                SaveInventoryReport(_deviceName, _deviceSerial, dcurrDate, recordType, deviceTag, model, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, ipadd, String.Empty, reportCode, reportSource)
            Catch ex As Exception

                ' The same separator key opens and closes the block. The two middle lines are
                ' prefixed with a fresh Date.Now in the short date format, so they can differ from
                ' dcurrDate.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                'Log Error
                GravaLogError()
            End Try

            'Device Alerts
            Alertas = GetDeviceAlerts(ipadd, cs, pn)

            'Device Events
            Eventos = _deviceEvents.GetDeviceAlerts(ipadd, cs, pn, model, _deviceName, _deviceSerial, pageCount)

        Catch ex As SnmpException

            ' This handler is reached only by an SnmpException raised outside the inner Try. The
            ' routine then ends without reading Alertas or Eventos, so those keep whatever values
            ' an earlier call left. Unlike the save-failure block, this block also records ipadd.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipadd)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            'Log Error
            GravaLogError()

        End Try
    End Sub

    ''' <summary>
    ''' Reports maintenance parts for one device: page count, three counters and five part samples.
    ''' No deducted count is computed here, and it passes extra device text and a colour code to
    ''' SaveInventoryReport.
    ''' </summary>
    Private Sub ReportMaintenanceParts(ByVal ipadd As String, ByVal cs As String, ByVal pn As String)


        Try

            Dim model As String
            Dim pageCount As Integer

            Dim deviceTag As String
            Dim dcurrDate As String
            Dim colorSupply As String
            Dim dcurrDateTime As String
            Dim typeCounter As String
            Dim recordType As String

            Dim Paramt As AgentParameters

            ' The community object is built from cs, and the constructor calls for community and
            ' Paramt sit inside the Try along with every SNMP query.
            Dim community As OctetString
            community = New OctetString(cs)
            Paramt = New AgentParameters(community)

            Dim reportCode As String = ResourceStrings.GetString(82439336)
            Dim reportSource As String = ResourceStrings.GetString(82437233)

            dcurrDate = Format(Date.Now, ResourceStrings.GetString(82439080))
            dcurrDateTime = Format(Date.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            ' deviceTag comes from a resource key that differs from the one ReportTonerAndDrums
            ' uses.
            deviceTag = ResourceStrings.GetString(82383204)
            model = QueryValueText(ipadd, cs, pn, ResourceStrings.GetString(82387172))

            ' These three text values are not written to _reportLines. They are used only as
            ' arguments to SaveInventoryReport further down.
            Dim infoText As String = QueryValueText(ipadd, cs, pn, ResourceStrings.GetString(82390491))
            Dim extraText As String = QueryValueText(ipadd, cs, pn, ResourceStrings.GetString(82439233))
            Dim detailText As String = QueryValueText(ipadd, cs, pn, ResourceStrings.GetString(82442456))

            ' typeCounter is text read from the device. It selects the colour code through the
            ' Select Case below.
            typeCounter = QueryValueText(ipadd, cs, pn, ResourceStrings.GetString(82442432))

            colorSupply = String.Empty

            ' The Case values are compared in order, and the first one equal to typeCounter wins.
            ' If nothing matches, colorSupply keeps the String.Empty set just above. For example,
            ' a reply equal to the second Case key gives the second colorSupply key.
            Select Case typeCounter
                Case ResourceStrings.GetString(82437027)
                    colorSupply = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    colorSupply = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    colorSupply = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    colorSupply = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    colorSupply = ResourceStrings.GetString(82436943)
            End Select

            ' Only the raw page count is read here. The ReadSnmpSample calls below pass it in both
            ' count positions because there is no deducted count.
            pageCount = QueryValueInt(ipadd, cs, pn, ResourceStrings.GetString(82387072))

            ' Only the third of these counter keys also appears in the other routines, where it
            ' feeds the line with label key 82437485.
            Dim counter1 As Integer = QueryValueInt(ipadd, cs, pn, ResourceStrings.GetString(82393105))
            Dim counter2 As Integer = QueryValueInt(ipadd, cs, pn, ResourceStrings.GetString(82393577))
            Dim counter3 As Integer = QueryValueInt(ipadd, cs, pn, ResourceStrings.GetString(82387216))

            recordType = ResourceStrings.GetString(82390056)

            ' The line layout matches ReportTonerAndDrums. These four lines are page count,
            ' counter1, counter2 and counter3, in that order.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dcurrDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & CStr(pageCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dcurrDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437526) & CStr(counter1))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dcurrDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437538) & CStr(counter2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dcurrDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437485) & CStr(counter3))

            'Toner Fuser
            ReadSnmpSample(ipadd, cs, pn, dcurrDateTime, pageCount, pageCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, deviceTag, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ' The key triples are the same ones the other routines use for their colour samples.
            ' Here the second and third triples are tagged as fuser and transfer roller, with the
            ' n/a colour from _dh.
            ReadSnmpSample(ipadd, cs, pn, dcurrDateTime, pageCount, pageCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Fuser, _dh.Color_Na, deviceTag, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ReadSnmpSample(ipadd, cs, pn, dcurrDateTime, pageCount, pageCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Transfer_Roller, _dh.Color_Na, deviceTag, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ReadSnmpSample(ipadd, cs, pn, dcurrDateTime, pageCount, pageCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.ADF_Maintenance_Kit, _dh.Color_Na, deviceTag, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ' The fifth triple is the same one ReportTonerAndDrums uses for waste toner. Its
            ' supply argument is converted with CStr before the call.
            ReadSnmpSample(ipadd, cs, pn, dcurrDateTime, pageCount, pageCount, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), CStr(_dh.Tray_1_PaperFeeding_Roller_Unit), _dh.Color_Na, deviceTag, ResourceStrings.GetString(82390056), _deviceSerial, model)

            Try
                WriteXMLData(ipadd, cs, pn, recordType, deviceTag, model, dcurrDate)

                ' Unlike the other routines, this call passes infoText, detailText, colorSupply
                ' and extraText into slots the others leave empty. colorSupply is empty when
                ' typeCounter matched no Case.
                SaveInventoryReport(_deviceName, _deviceSerial, dcurrDate, recordType, deviceTag, model, infoText, detailText, colorSupply, String.Empty, String.Empty, ipadd, extraText, reportCode, reportSource)
            Catch ex As Exception

                ' This error block matches the save-failure block in the other routines, including
                ' the separator key and the date-prefixed lines.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                'Log Error
                GravaLogError()


            End Try

            'Device Alerts
            Alertas = GetDeviceAlerts(ipadd, cs, pn)
            'Device Events
            Eventos = _deviceEvents.GetDeviceAlerts(ipadd, cs, pn, model, _deviceName, _deviceSerial, pageCount)

        Catch ex As SnmpException

            ' As in the other routines, an SnmpException outside the inner Try ends the routine
            ' before alerts and events are read.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipadd)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            'Log Error
            GravaLogError()


        End Try

    End Sub


    ''' <summary>
    ''' Reports page counts, six text-read counters, a seventh counter and four ink cartridge
    ''' colours. The four colours reuse the toner key triples but are tagged with the ink cartridge
    ''' kind from _dh.
    ''' </summary>
    Private Sub ReportInkCartridges(ByVal ipadd As String, ByVal cs As String, ByVal pn As String)
        Try

            Dim model As String
            Dim dcurrDate As String
            Dim pageCount As Integer
            Dim deviceTag As String
            Dim netCount As Integer
            Dim dcurrDateTime As String
            Dim deductCount As Integer
            Dim recordType As String

            Dim reportCode As String = ResourceStrings.GetString(82443000)
            Dim reportSource As String = ResourceStrings.GetString(82439333)

            dcurrDate = Format(Date.Now, ResourceStrings.GetString(82439080))
            dcurrDateTime = Format(Date.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            ' deviceTag is read from the device rather than from a fixed resource string.
            deviceTag = QueryValueText(ipadd, cs, pn, ResourceStrings.GetString(82386099))
            model = QueryValueText(ipadd, cs, pn, ResourceStrings.GetString(82387172))
            pageCount = QueryValueInt(ipadd, cs, pn, ResourceStrings.GetString(82387072))
            deductCount = QueryValueInt(ipadd, cs, pn, ResourceStrings.GetString(82390916))
            ' No device-name branch exists here, so netCount is always the page count minus the
            ' single deducted counter. For example, 500 - 20 gives 480.
            netCount = pageCount - deductCount

            ' counter1 queries the same key as pageCount, but through QueryValueText and CInt. A
            ' reply CInt cannot convert raises an InvalidCastException, which the SnmpException
            ' handler does not catch, so it propagates out of this routine to its caller.
            Dim counter1 As Integer = CInt(QueryValueText(ipadd, cs, pn, ResourceStrings.GetString(82387072)))
            Dim counter2 As Integer = CInt(QueryValueText(ipadd, cs, pn, ResourceStrings.GetString(82390956)))
            Dim counter3 As Integer = CInt(QueryValueText(ipadd, cs, pn, ResourceStrings.GetString(82390876)))
            Dim counter4 As Integer = CInt(QueryValueText(ipadd, cs, pn, ResourceStrings.GetString(82386978)))
            Dim counter5 As Integer = CInt(QueryValueText(ipadd, cs, pn, ResourceStrings.GetString(82387450)))
            Dim counter6 As Integer = CInt(QueryValueText(ipadd, cs, pn, ResourceStrings.GetString(82387410)))
            ' counter7 is the only counter here read with QueryValueInt. Its label key is the one
            ' the other routines use for their last counter.
            Dim counter7 As Integer = QueryValueInt(ipadd, cs, pn, ResourceStrings.GetString(82387216))

            recordType = ResourceStrings.GetString(82390056)

            ' counter7 is written right after the net count and before counter1 to counter6. The
            ' line order does not follow the order in which the counters are read.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dcurrDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & CStr(pageCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dcurrDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443894) & CStr(deductCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dcurrDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443870) & CStr(netCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dcurrDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437485) & CStr(counter7))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dcurrDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388777) & CStr(counter1))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dcurrDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388490) & CStr(counter2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dcurrDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388976) & CStr(counter3))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dcurrDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388944) & CStr(counter4))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dcurrDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82393263) & CStr(counter5))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dcurrDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82393231) & CStr(counter6))

            'Ink Cartridges
            ReadSnmpSample(ipadd, cs, pn, dcurrDateTime, pageCount, netCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Ink_Cartridge, _dh.Color_Black, deviceTag, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ' Every cartridge sample receives netCount, which here is always pageCount minus
            ' deductCount.
            ReadSnmpSample(ipadd, cs, pn, dcurrDateTime, pageCount, netCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Ink_Cartridge, _dh.Color_Cyan, deviceTag, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ReadSnmpSample(ipadd, cs, pn, dcurrDateTime, pageCount, netCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Ink_Cartridge, _dh.Color_Magenta, deviceTag, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ReadSnmpSample(ipadd, cs, pn, dcurrDateTime, pageCount, netCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Ink_Cartridge, _dh.Color_Yellow, deviceTag, ResourceStrings.GetString(82390056), _deviceSerial, model)


            ' Save failures are caught and logged here, so alerts and events are still refreshed.
            Try
                WriteXMLData(ipadd, cs, pn, recordType, deviceTag, model, dcurrDate)

                SaveInventoryReport(_deviceName, _deviceSerial, dcurrDate, recordType, deviceTag, model, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, ipadd, String.Empty, reportCode, reportSource)
            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                'Log Error
                GravaLogError()
            End Try

            'Device Alerts
            Alertas = GetDeviceAlerts(ipadd, cs, pn)
            'Device Events
            Eventos = _deviceEvents.GetDeviceAlerts(ipadd, cs, pn, model, _deviceName, _deviceSerial, pageCount)

        Catch ex As SnmpException
            ' Only SnmpException is handled at this level. Conversion errors from the CInt calls
            ' above pass through to the caller.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipadd)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            'Log Error
            GravaLogError()
        End Try
    End Sub


    ''' <summary>
    ''' Reports the same layout as ReportInkCartridges with two further text-read counters, followed
    ''' by four toner samples. pageCount is read from a different key than in the other three
    ''' routines.
    ''' </summary>
    Private Sub ReportTonerCounters(ByVal ipadd As String, ByVal cs As String, ByVal pn As String)
        Try

            Dim model As String
            Dim dcurrDate As String
            Dim pageCount As Integer
            Dim deviceTag As String
            Dim netCount As Integer
            Dim dcurrDateTime As String
            Dim deductCount As Integer
            Dim recordType As String

            Dim reportCode As String = ResourceStrings.GetString(82443000)
            Dim reportSource As String = ResourceStrings.GetString(82439333)

            dcurrDate = Format(Date.Now, ResourceStrings.GetString(82439080))
            dcurrDateTime = Format(Date.Now, ResourceStrings.GetString(82413824))

            _reportLines.Clear()

            deviceTag = QueryValueText(ipadd, cs, pn, ResourceStrings.GetString(82386099))
            model = QueryValueText(ipadd, cs, pn, ResourceStrings.GetString(82387172))
            ' pageCount uses the key that ReportTonerAndDrums reserves for its device-name branch,
            ' and counter2 below queries that same key again. With a reply of 3000 and a deducted
            ' count of 200, netCount is 2800.
            pageCount = QueryValueInt(ipadd, cs, pn, ResourceStrings.GetString(82390956))
            deductCount = QueryValueInt(ipadd, cs, pn, ResourceStrings.GetString(82390916))
            netCount = pageCount - deductCount

            ' counter1 reads the key the other routines use for pageCount. As in
            ' ReportInkCartridges, CInt throws on a reply it cannot convert, and that exception is
            ' not an SnmpException.
            Dim counter1 As Integer = CInt(QueryValueText(ipadd, cs, pn, ResourceStrings.GetString(82387072)))
            Dim counter2 As Integer = CInt(QueryValueText(ipadd, cs, pn, ResourceStrings.GetString(82390956)))
            Dim counter3 As Integer = CInt(QueryValueText(ipadd, cs, pn, ResourceStrings.GetString(82390876)))
            Dim counter4 As Integer = CInt(QueryValueText(ipadd, cs, pn, ResourceStrings.GetString(82386978)))
            Dim counter5 As Integer = CInt(QueryValueText(ipadd, cs, pn, ResourceStrings.GetString(82387450)))
            Dim counter6 As Integer = CInt(QueryValueText(ipadd, cs, pn, ResourceStrings.GetString(82387410)))
            Dim counter7 As Integer = CInt(QueryValueText(ipadd, cs, pn, ResourceStrings.GetString(82393537)))
            Dim counter8 As Integer = CInt(QueryValueText(ipadd, cs, pn, ResourceStrings.GetString(82393497)))
            ' counter9 is read with QueryValueInt. It is written right after the net count, ahead
            ' of counter1 to counter8.
            Dim counter9 As Integer = QueryValueInt(ipadd, cs, pn, ResourceStrings.GetString(82387216))

            recordType = ResourceStrings.GetString(82390056)

            ' Twelve lines are added in a fixed order: page, deducted, net, counter9, then
            ' counter1 to counter8.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dcurrDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82436922) & CStr(pageCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dcurrDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443894) & CStr(deductCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dcurrDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82443870) & CStr(netCount))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dcurrDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82437485) & CStr(counter9))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dcurrDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388777) & CStr(counter1))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dcurrDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388490) & CStr(counter2))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dcurrDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388976) & CStr(counter3))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dcurrDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388944) & CStr(counter4))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dcurrDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82393263) & CStr(counter5))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dcurrDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82393231) & CStr(counter6))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dcurrDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82393457) & CStr(counter7))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dcurrDate & ResourceStrings.GetString(82438990) & model & ResourceStrings.GetString(82388842) & CStr(counter8))

            'Toner
            ReadSnmpSample(ipadd, cs, pn, dcurrDateTime, pageCount, netCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, deviceTag, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ' The four toner samples use the same key triples and colours as in
            ' ReportTonerAndDrums, with netCount taken from this routine's own page count.
            ReadSnmpSample(ipadd, cs, pn, dcurrDateTime, pageCount, netCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, deviceTag, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ReadSnmpSample(ipadd, cs, pn, dcurrDateTime, pageCount, netCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, deviceTag, ResourceStrings.GetString(82390056), _deviceSerial, model)
            ReadSnmpSample(ipadd, cs, pn, dcurrDateTime, pageCount, netCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, deviceTag, ResourceStrings.GetString(82390056), _deviceSerial, model)

            ' Any exception from WriteXMLData or SaveInventoryReport is logged here, and control
            ' continues to the alert and event reads.
            Try
                WriteXMLData(ipadd, cs, pn, recordType, deviceTag, model, dcurrDate)

                SaveInventoryReport(_deviceName, _deviceSerial, dcurrDate, recordType, deviceTag, model, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, ipadd, String.Empty, reportCode, reportSource)
            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                'Log Error
                GravaLogError()
            End Try

            'Device Alerts
            Alertas = GetDeviceAlerts(ipadd, cs, pn)
            'Device Events
            Eventos = _deviceEvents.GetDeviceAlerts(ipadd, cs, pn, model, _deviceName, _deviceSerial, pageCount)

        Catch ex As SnmpException
            ' Reached only for an SnmpException outside the inner Try. Alertas and Eventos are
            ' then left unchanged by this call.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipadd)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            'Log Error
            GravaLogError()
        End Try
    End Sub


End Class
