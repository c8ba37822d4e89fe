' Collects printer readings over SNMP, with one routine per device profile: three ink routines,
' one toner routine and one page-counter routine. Every routine follows the same sequence. It
' clears the shared _reportLines list, reads identity values with QueryValueText, and reads
' supplies or counters. It then calls WriteXMLData and SaveInventoryReport inside an inner Try,
' and finally fills Alertas and Eventos. A failure while writing or saving is logged and skipped,
' an SnmpException ends the routine with a logged block, and any other exception type raised
' outside the inner Try reaches the caller.
Imports TorneRo.Resources.Library.Common
Imports SnmpSharpNet

Partial Public Class GetData


    ''' <summary>
    ''' Reads identity values and six ink supply samples for one device, but no page counters, so
    ''' the count values passed downstream are 0. The only difference from CollectInkSuppliesAlt is
    ''' the printerType resource it records.
    ''' </summary>
    Private Sub CollectInkSupplies2(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String)

        ' Only SnmpException is caught by this outer block. Any other exception type raised
        ' outside the inner Try propagates out of this Sub, and Alertas and Eventos are then left
        ' unchanged.
        Try
            Dim pageCount As Integer
            Dim modelName As String
            Dim printerType As String
            Dim readDate As String
            Dim statusText As String
            Dim statusCode As String
            Dim logTime As String
            Dim source As String
            'PREPARA O SNMP
            'Parameters - struture holding connection parameters
            Dim communityString As New OctetString(community)
            Dim agentParams As New AgentParameters(communityString)
            ' vendor and family are fixed resource values. They are not used for any query and go
            ' only to SaveInventoryReport at the end.
            Dim vendor As String = ResourceStrings.GetString(82443000)
            Dim family As String = ResourceStrings.GetString(82393357)

            ' logTime and readDate both come from Date.Now but use different format resources.
            ' logTime goes to WriteXMLData and SaveInventoryReport, while readDate goes only to
            ' ReadSnmpSample.
            logTime = Format(Date.Now, ResourceStrings.GetString(82439080))
            readDate = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' _reportLines is a class-level list shared by every collector in this class. Clearing
            ' it first keeps lines left by a previous device out of this one's output.
            _reportLines.Clear()

            ' printerType is passed to each ReadSnmpSample call, to WriteXMLData and to
            ' SaveInventoryReport, so it labels everything this routine records.
            printerType = ResourceStrings.GetString(82384640)

            ' Each identity value is a separate QueryValueText round trip with its own resource
            ' key. modelName is also threaded into every sample and the events call, while
            ' systemName, model and serial reach only SaveInventoryReport.
            modelName = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82387537))
            Dim systemName As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82390491))
            Dim model As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439233))
            Dim serial As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))

            statusCode = String.Empty
            statusText = String.Empty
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


            ' pageCount is 0 and fills both count arguments of each ReadSnmpSample call, then goes
            ' to _deviceEvents.GetDeviceAlerts. Ink profiles therefore hand no page totals
            ' downstream.
            pageCount = 0
            ' source holds the same resource string that each ReadSnmpSample call receives
            ' directly. WriteXMLData and SaveInventoryReport get it through this variable, so
            ' change both places together.
            source = ResourceStrings.GetString(82390056)
            ' Each call passes three resource keys plus a supply kind and a color taken from _dh.
            ' Black is sampled twice with different key triples, tagged Color_Black_MB1 and
            ' Color_Black, and the calls run in the order written.
            ReadSnmpSample(ipAddress, community, snmpVersion, readDate, pageCount, pageCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Ink_Cartridge, _dh.Color_Black_MB1, printerType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            ReadSnmpSample(ipAddress, community, snmpVersion, readDate, pageCount, pageCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Ink_Cartridge, _dh.Color_Black, printerType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            ReadSnmpSample(ipAddress, community, snmpVersion, readDate, pageCount, pageCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Ink_Cartridge, _dh.Color_Yellow, printerType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            ReadSnmpSample(ipAddress, community, snmpVersion, readDate, pageCount, pageCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Ink_Cartridge, _dh.Color_Magenta, printerType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            ReadSnmpSample(ipAddress, community, snmpVersion, readDate, pageCount, pageCount, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Ink_Cartridge, _dh.Color_Cyan, printerType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            ' The sixth sample uses the Waste_Ink kind with Color_Na. CollectInkSuppliesCompact
            ' leaves this call out, so keep the two lists in step when changing keys.
            ReadSnmpSample(ipAddress, community, snmpVersion, readDate, pageCount, pageCount, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Waste_Ink, _dh.Color_Na, printerType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)

            ' This catches any exception, SnmpException included, from writing the XML or storing
            ' the record. It logs it as a storage failure and carries on, so alerts and events are
            ' still fetched. If WriteXMLData throws, SaveInventoryReport does not run.
            Try
                WriteXMLData(ipAddress, community, snmpVersion, source, printerType, modelName, logTime)
                ' SaveInventoryReport takes fifteen positional arguments. The two String.Empty
                ' values follow statusText, and vendor and family come last, so any change to its
                ' signature must be mirrored in all five routines.
                SaveInventoryReport(_deviceName, _deviceSerial, logTime, source, printerType, modelName, systemName, serial, statusText, String.Empty, String.Empty, ipAddress, model, vendor, family)
            Catch ex As Exception
                ' The same resource line frames the block before and after. Each inner entry is
                ' prefixed with a fresh Date.Now rather than logTime, so it shows when the failure
                ' was logged, not when the read began.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' GravaLogError is called only after the whole block has been added to _errorLog.
                GravaLogError()
            End Try
            ' Alertas and Eventos are class-level values overwritten on every call. An
            ' SnmpException raised earlier jumps past both, leaving whatever a previous call
            ' stored.
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)
            ' The events call gets the pageCount of 0 set above, because this profile reads no
            ' counter.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, modelName, _deviceName, _deviceSerial, pageCount)

        Catch ex As SnmpException
            ' Unlike the storage block, this handler also logs ipAddress on its own line, so the
            ' device whose SNMP read failed can be identified.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try


    End Sub

    ''' <summary>
    ''' Runs the same sequence and the same six ink samples as CollectInkSupplies2. Only the
    ''' printerType resource recorded with them differs.
    ''' </summary>
    Private Sub CollectInkSuppliesAlt(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String)

        Try
            Dim pageCount As Integer
            Dim modelName As String
            Dim printerType As String
            Dim readDate As String
            Dim statusText As String
            Dim statusCode As String
            Dim logTime As String
            Dim source As String
            'PREPARA O SNMP
            'Parameters - struture holding connection parameters
            Dim communityString As New OctetString(community)
            ' vendor and family use the same resources as the other ink routines.
            Dim agentParams As New AgentParameters(communityString)
            Dim vendor As String = ResourceStrings.GetString(82443000)
            Dim family As String = ResourceStrings.GetString(82393357)

            logTime = Format(Date.Now, ResourceStrings.GetString(82439080))
            readDate = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' The shared _reportLines list is emptied before any read, as in every routine here.
            _reportLines.Clear()

            ' This resource key is the one value that differs from CollectInkSupplies2, so edits
            ' to the sample list must be made in both routines.
            printerType = ResourceStrings.GetString(82389237)

            modelName = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82387537))
            Dim systemName As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82390491))
            Dim model As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439233))
            Dim serial As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))

            statusCode = String.Empty
            statusText = String.Empty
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


            ' As in the other ink routines, both count arguments and the events call receive 0.
            pageCount = 0
            source = ResourceStrings.GetString(82390056)
            ' The key triples, supply kinds and colors match CollectInkSupplies2 call for call,
            ' including the second black sample and the waste-ink sample.
            ReadSnmpSample(ipAddress, community, snmpVersion, readDate, pageCount, pageCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Ink_Cartridge, _dh.Color_Black_MB1, printerType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            ReadSnmpSample(ipAddress, community, snmpVersion, readDate, pageCount, pageCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Ink_Cartridge, _dh.Color_Black, printerType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            ReadSnmpSample(ipAddress, community, snmpVersion, readDate, pageCount, pageCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Ink_Cartridge, _dh.Color_Yellow, printerType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            ReadSnmpSample(ipAddress, community, snmpVersion, readDate, pageCount, pageCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Ink_Cartridge, _dh.Color_Magenta, printerType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            ReadSnmpSample(ipAddress, community, snmpVersion, readDate, pageCount, pageCount, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Ink_Cartridge, _dh.Color_Cyan, printerType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            ReadSnmpSample(ipAddress, community, snmpVersion, readDate, pageCount, pageCount, ResourceStrings.GetString(82443206), ResourceStrings.GetString(82443134), ResourceStrings.GetString(82443088), _dh.Waste_Ink, _dh.Color_Na, printerType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)

            Try
                ' WriteXMLData runs before SaveInventoryReport. If it throws, the save is skipped
                ' but the routine carries on to the alert calls.
                WriteXMLData(ipAddress, community, snmpVersion, source, printerType, modelName, logTime)
                SaveInventoryReport(_deviceName, _deviceSerial, logTime, source, printerType, modelName, systemName, serial, statusText, String.Empty, String.Empty, ipAddress, model, vendor, family)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' Alertas comes from this class's own GetDeviceAlerts, while Eventos comes from the
            ' _deviceEvents member, which also receives modelName, device name, serial and the
            ' page count.
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, modelName, _deviceName, _deviceSerial, pageCount)

        Catch ex As SnmpException
            ' Same SnmpException logging block as the other routines, including the separate
            ' ipAddress line.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try


    End Sub

    ''' <summary>
    ''' Toner profile. Unlike the ink routines, it queries a status code and page counters, writes
    ''' one report line per counter into _reportLines, and passes real page totals to its five
    ''' supply samples.
    ''' </summary>
    Private Sub CollectTonerSupplies2(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String)

        Try
            Dim modelName As String
            Dim logTime As String
            Dim printerType As String
            Dim pageCount As Integer
            Dim statusText As String
            Dim monoPages As Integer
            Dim readDate As String
            Dim statusCode As String
            Dim source As String
            Dim totalPages As Integer
            Dim colorPages As Integer
            Dim firstSum As Integer
            Dim firstCounter As Integer
            Dim secondCounter As Integer
            Dim secondSum As Integer
            Dim thirdCounter As Integer
            Dim fourthCounter As Integer
            'PREPARA O SNMP
            'Parameters - struture holding connection parameters
            Dim communityString As New OctetString(community)
            Dim agentParams As New AgentParameters(communityString)
            Dim vendor As String = ResourceStrings.GetString(82443000)
            ' family uses a different resource from the ink routines, while vendor is the same.
            Dim family As String = ResourceStrings.GetString(82437233)

            logTime = Format(Date.Now, ResourceStrings.GetString(82439080))
            readDate = Format(Date.Now, ResourceStrings.GetString(82413824))
            _reportLines.Clear()

            printerType = ResourceStrings.GetString(82389223)

            ' modelName is read with a different resource key from the ink routines, the same one
            ' CollectPageCounters2 uses.
            modelName = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82387172))
            Dim systemName As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82390491))
            Dim model As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439233))
            Dim serial As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))
            ' In this routine statusCode is queried from the device, so the Select below can
            ' produce a non-empty statusText.
            statusCode = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442432))
            QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436187))
            QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82436163))

            ' statusText starts empty and stays empty when statusCode matches none of the five
            ' keys. The matched text goes only to SaveInventoryReport.
            statusText = String.Empty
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

            source = ResourceStrings.GetString(82390056)
            ' pageCount and totalPages hold the same queried total. monoPages is total minus color
            ' with no clamping: a total of 1200 and a color count of 300 give 900, and a color
            ' count above the total gives a negative value.
            pageCount = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82387018))
            totalPages = pageCount
            colorPages = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82390916))
            monoPages = totalPages - colorPages
            firstSum = 0
            ' Five further counters are read, each with its own resource key and round trip. Their
            ' results feed the report lines below.
            firstCounter = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82390876))
            secondCounter = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82387450))
            secondSum = 0
            thirdCounter = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82386978))
            fourthCounter = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82387410))
            Dim fifthCounter As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82387216))
            ' The sums are computed only after all five counters are read, replacing the zeros
            ' assigned earlier. For example, counters of 40 and 60 give a firstSum of 100.
            firstSum = secondCounter + firstCounter
            secondSum = fourthCounter + thirdCounter

            ' Each report line is the device name, serial, logTime and modelName joined by one
            ' resource separator, then a label resource per counter and the number appended as
            ' text. The total line is always written.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & logTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82436922) & totalPages)
            ' When _deviceName equals this resource string, the color and mono lines are skipped,
            ' yet monoPages is still computed and still passed to ReadSnmpSample. _deviceName must
            ' not be Nothing here, because Equals would then throw outside the SnmpException
            ' handler.
            If _deviceName.Equals(ResourceStrings.GetString(82393959)) Then
            Else
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & logTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82443894) & colorPages)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & logTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82443870) & monoPages)
            End If
            ' The remaining lines go out in a fixed order: firstSum with its two parts, secondSum
            ' with its two parts, then fifthCounter.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & logTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82380239) & firstSum)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & logTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82380222) & firstCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & logTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82380196) & secondCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & logTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82379870) & secondSum)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & logTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82380173) & thirdCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & logTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82380147) & fourthCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & logTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82437485) & fifthCounter)

            ' Toner samples pass pageCount and monoPages instead of zeros. The same key triples
            ' the ink routines use are paired here with other colors: the second triple is Cyan
            ' here but Black there, and the fifth is the waste-toner sample here but Cyan ink
            ' there.
            ReadSnmpSample(ipAddress, community, snmpVersion, readDate, pageCount, monoPages, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, printerType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            ReadSnmpSample(ipAddress, community, snmpVersion, readDate, pageCount, monoPages, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Toner, _dh.Color_Cyan, printerType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            ReadSnmpSample(ipAddress, community, snmpVersion, readDate, pageCount, monoPages, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Toner, _dh.Color_Magenta, printerType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            ReadSnmpSample(ipAddress, community, snmpVersion, readDate, pageCount, monoPages, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Toner, _dh.Color_Yellow, printerType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            ReadSnmpSample(ipAddress, community, snmpVersion, readDate, pageCount, monoPages, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Waste_Toner, _dh.Color_Na, printerType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)

            Try
                WriteXMLData(ipAddress, community, snmpVersion, source, printerType, modelName, logTime)
                ' Here statusText carries the mapped status when a case matched. The other
                ' routines pass it empty.
                SaveInventoryReport(_deviceName, _deviceSerial, logTime, source, printerType, modelName, systemName, serial, statusText, String.Empty, String.Empty, ipAddress, model, vendor, family)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)
            ' Eventos receives the queried total page count here, not 0 as in the ink routines.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, modelName, _deviceName, _deviceSerial, pageCount)

        Catch ex As SnmpException
            ' Same SnmpException logging block as the other routines.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try


    End Sub

    ''' <summary>
    ''' Ink profile with five samples. It matches CollectInkSupplies2 except that it skips the
    ''' waste-ink read and records its own printerType resource.
    ''' </summary>
    Private Sub CollectInkSuppliesCompact(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String)

        Try
            Dim pageCount As Integer
            Dim modelName As String
            Dim printerType As String
            Dim statusText As String
            Dim readDate As String
            Dim statusCode As String
            Dim logTime As String
            Dim source As String
            'PREPARA O SNMP
            'Parameters - struture holding connection parameters
            Dim communityString As New OctetString(community)
            Dim agentParams As New AgentParameters(communityString)
            Dim vendor As String = ResourceStrings.GetString(82443000)
            Dim family As String = ResourceStrings.GetString(82393357)

            logTime = Format(Date.Now, ResourceStrings.GetString(82439080))
            readDate = Format(Date.Now, ResourceStrings.GetString(82413824))
            ' The shared report list is cleared first, as in every routine here.
            _reportLines.Clear()

            ' This printerType resource differs from both other ink routines.
            printerType = ResourceStrings.GetString(82389198)

            modelName = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82387537))
            Dim systemName As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82390491))
            Dim model As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82439233))
            Dim serial As String = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82442456))

            statusCode = String.Empty
            statusText = String.Empty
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


            ' Count arguments are 0 here too, so no page totals reach the samples or the events
            ' call.
            pageCount = 0
            source = ResourceStrings.GetString(82390056)
            ReadSnmpSample(ipAddress, community, snmpVersion, readDate, pageCount, pageCount, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Ink_Cartridge, _dh.Color_Black_MB1, printerType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            ReadSnmpSample(ipAddress, community, snmpVersion, readDate, pageCount, pageCount, ResourceStrings.GetString(82442279), ResourceStrings.GetString(82442745), ResourceStrings.GetString(82442715), _dh.Ink_Cartridge, _dh.Color_Black, printerType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            ReadSnmpSample(ipAddress, community, snmpVersion, readDate, pageCount, pageCount, ResourceStrings.GetString(82437954), ResourceStrings.GetString(82437924), ResourceStrings.GetString(82437894), _dh.Ink_Cartridge, _dh.Color_Yellow, printerType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            ReadSnmpSample(ipAddress, community, snmpVersion, readDate, pageCount, pageCount, ResourceStrings.GetString(82442932), ResourceStrings.GetString(82442902), ResourceStrings.GetString(82442856), _dh.Ink_Cartridge, _dh.Color_Magenta, printerType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)
            ' This is the last sample. No Waste_Ink call follows, so this profile records no waste
            ' reading.
            ReadSnmpSample(ipAddress, community, snmpVersion, readDate, pageCount, pageCount, ResourceStrings.GetString(82442826), ResourceStrings.GetString(82442754), ResourceStrings.GetString(82443236), _dh.Ink_Cartridge, _dh.Color_Cyan, printerType, ResourceStrings.GetString(82390056), _deviceSerial, modelName)

            Try
                WriteXMLData(ipAddress, community, snmpVersion, source, printerType, modelName, logTime)
                ' Arguments are identical to the other ink routines, so statusText is passed as it
                ' was left after the Select above.
                SaveInventoryReport(_deviceName, _deviceSerial, logTime, source, printerType, modelName, systemName, serial, statusText, String.Empty, String.Empty, ipAddress, model, vendor, family)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, modelName, _deviceName, _deviceSerial, pageCount)

        Catch ex As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try


    End Sub

    ''' <summary>
    ''' Counter-only profile. It reads the model and two page counts, writes two report lines, and
    ''' hands further counter work to QueryPrinterCountersWithFallback. It takes no supply samples,
    ''' so it needs no readDate.
    ''' </summary>
    Private Sub CollectPageCounters2(ByVal ipAddress As String, ByVal community As String, ByVal snmpVersion As String)

        Try
            Dim modelName As String
            Dim logTime As String
            Dim pageCount As Integer
            Dim printerType As String
            Dim source As String
            ' vendor and family use different resources from every other routine in this class.
            Dim vendor As String = ResourceStrings.GetString(82439336)
            Dim family As String = ResourceStrings.GetString(82439333)

            logTime = Format(Date.Now, ResourceStrings.GetString(82439080))
            _reportLines.Clear()

            printerType = ResourceStrings.GetString(82391414)

            ' This routine makes no status, system name, model or serial queries, so only
            ' modelName precedes the counters.
            modelName = QueryValueText(ipAddress, community, snmpVersion, ResourceStrings.GetString(82387172))
            ' This total uses a different resource key from the toner routine's total. The second
            ' count has its own key and label.
            pageCount = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82387072))
            Dim secondCount As Integer = QueryValueInt(ipAddress, community, snmpVersion, ResourceStrings.GetString(82387688))
            source = ResourceStrings.GetString(82390056)

            ' Both lines use the same layout as the toner routine's report lines, and they are
            ' written unconditionally, with no device-name check.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & logTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82436922) & pageCount)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & logTime & ResourceStrings.GetString(82438990) & modelName & ResourceStrings.GetString(82437526) & secondCount)

            ' pageCount fills both count arguments, so the two values
            ' QueryPrinterCountersWithFallback receives are always equal.
            QueryPrinterCountersWithFallback(ipAddress, community, snmpVersion, printerType, modelName, pageCount, pageCount)

            Try
                WriteXMLData(ipAddress, community, snmpVersion, source, printerType, modelName, logTime)
                ' Only identity, timing, source, printerType, modelName, ipAddress, vendor and
                ' family carry values. The slots for system name, serial, status and model get
                ' String.Empty because this profile does not read them.
                SaveInventoryReport(_deviceName, _deviceSerial, logTime, source, printerType, modelName, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, ipAddress, String.Empty, vendor, family)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            Alertas = GetDeviceAlerts(ipAddress, community, snmpVersion)
            ' The queried pageCount, not 0, goes to the events call.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, snmpVersion, modelName, _deviceName, _deviceSerial, pageCount)

        Catch ex As SnmpException
            ' Same SnmpException logging block as the other routines. It is reached when any of
            ' the three queries, the fallback call or the alert calls throw one.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ipAddress)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try


    End Sub

End Class
