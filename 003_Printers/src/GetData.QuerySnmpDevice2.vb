' Polls one network device over SNMP with a single batched Get of fifteen OIDs, then turns the
' reply into report lines, supply-level records and an inventory record. QuerySnmpDevice2 clears
' and refills the shared _reportLines and _detailLines lists, reads reply values by position, and
' passes them to SaveSupplyLevel, WriteXMLData and SaveInventoryReport. The waste-toner values and
' the alerts come from further queries, not from the batched reply. The toner, waste and save
' stages each catch their own failures, write to _errorLog and call GravaLogError, so a failed
' toner or waste stage does not stop the stages after it.
Imports SnmpSharpNet
Imports TorneRo.Resources.Library

Partial Public Class GetData

#Region " Update Stored Data "

    ''' <summary>
    ''' address must parse as an IP address, and versionText is upper-cased and trimmed before
    ''' matching, so case and surrounding spaces do not matter. The outer handler catches only
    ''' SnmpException. Any other exception from reading or converting values 0 to 11, or from the
    ''' two alert calls, goes to the caller.
    ''' </summary>
    Private Sub QuerySnmpDevice2(ByVal address As String, ByVal community As String, ByVal versionText As String, ByVal flag As Boolean)

        Try

            Dim response As Object
            Dim deviceKey, timeStamp, unitName As String, reading1 As Integer
            Dim unitText As String
            Dim field0, keyText, dateStamp, tonerLevel, tonerStatus, tonerName As String, tonerPercent As Integer
            Dim tonerColor, wasteLevel, wasteStatus, wasteName As String, wasteCapacity As Integer, wasteColor As String

            ' The community string is wrapped as an OctetString for AgentParameters, and the SNMP
            ' version is set on agentParams by the Select below.
            Dim host As New OctetString(community), agentParams As New AgentParameters(host)
            Dim fixedText1, fixedText2 As String

            ' These two resource texts are not used in this method except as the last two
            ' arguments of SaveInventoryReport.
            fixedText1 = ResourceStrings.GetString(82439336)
            fixedText2 = ResourceStrings.GetString(82437233)
            ' Both stamps are taken once, so every report line, detail line and supply record from
            ' this call carries the same time. Error-log entries instead format Now at the moment
            ' they are logged.
            timeStamp = Format(Now, ResourceStrings.GetString(82439080))
            dateStamp = Format(Now, ResourceStrings.GetString(82413824))

            ' Clearing first means the lists hold only this device's lines after the call. If a
            ' stage fails partway, its line is missing while earlier lines remain.
            _reportLines.Clear()
            _detailLines.Clear()

            ' If versionText matches none of the three cases, Version is not set here and response
            ' stays Nothing until the request assigns it.
            Select Case versionText.ToUpper.Trim
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    ' Define Packet Class
                    response = New SnmpSharpNet.SnmpV1Packet
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    response = New SnmpSharpNet.SnmpV2Packet
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    ' Whichever packet object a branch creates is replaced by the value Request
                    ' returns, so a branch's lasting effect is the Version it sets.
                    response = New SnmpSharpNet.SnmpV3Packet
            End Select
            ' Construct target
            Dim target As New UdpTarget(New IpAddress(address), 161, 2000, 1)

            ' Define the request Pdu
            Dim rootOid As New Pdu(PduType.Get)

            ' Add Oids to the Pdu
            rootOid.VbList.Add(ResourceStrings.GetString(82412720))
            ' The order of these Add calls fixes the index used to read each value below. The
            ' first OID is index 0 and the fifteenth is index 14, so inserting or moving a line
            ' shifts every later index.
            rootOid.VbList.Add(ResourceStrings.GetString(82326636))
            rootOid.VbList.Add(ResourceStrings.GetString(82439209))
            rootOid.VbList.Add(ResourceStrings.GetString(82436139))
            rootOid.VbList.Add(ResourceStrings.GetString(82392063))
            rootOid.VbList.Add(ResourceStrings.GetString(82326594))
            rootOid.VbList.Add(ResourceStrings.GetString(82397990))
            rootOid.VbList.Add(ResourceStrings.GetString(82326553))
            rootOid.VbList.Add(ResourceStrings.GetString(82327223))
            rootOid.VbList.Add(ResourceStrings.GetString(82327182))
            rootOid.VbList.Add(ResourceStrings.GetString(82327143))
            rootOid.VbList.Add(ResourceStrings.GetString(82327100))
            rootOid.VbList.Add(ResourceStrings.GetString(82439468))
            rootOid.VbList.Add(ResourceStrings.GetString(82439425))
            rootOid.VbList.Add(ResourceStrings.GetString(82439906))

            ' Make a request
            Try
                ' The target sends to UDP port 161, waiting 2000 ms with one retry. The Finally
                ' closes the target whether Request returns or throws.
                response = target.Request(rootOid, agentParams)
            Finally
                target.Close()
            End Try

            '** Dissect Packet and do something with it

            field0 = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' This comes from resources, not from the reply; it is passed as the same argument to
            ' SaveSupplyLevel, WriteXMLData and SaveInventoryReport.
            keyText = ResourceStrings.GetString(82326873)
            ' Each value read walks a chain of three late-bound property gets named by resources,
            ' passing the index only to the middle one, then takes ToString. Fields 1 and 2 are
            ' only forwarded, as the thirteenth and eighth arguments of SaveInventoryReport.
            Dim field1 As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim field2 As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString

            unitName = String.Empty
            ' unitText is compared with five resource values. When none matches, unitName stays
            ' empty, and that empty text goes to SaveInventoryReport.
            unitText = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Select Case unitText
                Case ResourceStrings.GetString(82437027)
                    unitName = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    unitName = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    unitName = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    unitName = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    unitName = ResourceStrings.GetString(82436943)
            End Select

            ' deviceKey (index 4) tags every report and detail line and is also passed to both
            ' supply saves, the event query and the inventory save.
            deviceKey = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim field5 As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' For indices 6 and 7, one resource substring is removed from the text form before
            ' HexToString converts the rest. The results feed SaveInventoryReport.
            Dim hexField6 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim hexField7 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' Readings 8 to 11 must be text that CInt accepts. Otherwise an InvalidCastException
            ' escapes this method before any line is added, because the outer handler catches only
            ' SnmpException. reading1 is reused in every detail line, both supply saves and the
            ' event query.
            reading1 = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim reading2 As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim reading3 As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString)
            Dim reading4 As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' The four lines share a prefix of name, serial, timestamp and key joined by one
            ' separator resource. A different resource precedes each reading, and the lines appear
            ' in reading order 1 to 4.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82436922) & reading1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82437538) & reading2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82437526) & reading3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82437485) & reading4)

            'TONER
            Try
                ' Toner data comes from indices 12 to 14 of the batched reply. Status and note are
                ' always empty here.
                tonerLevel = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString
                tonerStatus = String.Empty
                Dim tonerNote As String = String.Empty
                tonerName = _dh.Toner

                ' Converting indices 14 and 13 before the percentage means a non-numeric value
                ' throws here, before anything is added or saved.
                Dim levelCheck As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                Dim capacityCheck As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString)
                ' The "/" operator divides as floating point, and CInt rounds to the nearest
                ' integer, taking the even one on a tie. For example, 350 / 1000 * 100 gives 35,
                ' and 1 / 8 * 100 = 12.5 gives 12. If index 13 is 0, the result is infinite or NaN
                ' and CInt throws OverflowException, which is caught below, so the toner line and
                ' save are skipped.
                tonerPercent = CInt(CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString) / CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString) * 100)
                tonerColor = _dh.Color_Black

                ' Detail fields run name, serial, timestamp, key, reading1, level, status, note,
                ' supply name, percent, color. The waste line uses the same order, with its
                ' capacity in the percent position.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82438990) & reading1 & ResourceStrings.GetString(82438990) & tonerLevel & ResourceStrings.GetString(82438990) & tonerStatus & ResourceStrings.GetString(82438990) & tonerNote & ResourceStrings.GetString(82438990) & tonerName & ResourceStrings.GetString(82438990) & tonerPercent & ResourceStrings.GetString(82438990) & tonerColor)
                ' The detail line is added before the save, so if SaveSupplyLevel throws, the line
                ' stays in _detailLines while the error is logged.
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, field0, keyText, deviceKey, tonerName, tonerColor, tonerLevel, reading1, tonerStatus, tonerPercent)

            Catch ex As Exception

                ' Each handler writes four entries: a separator, a timestamped stage message, the
                ' timestamped exception message and a closing separator. It then calls
                ' GravaLogError.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82326871))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

            'WASTE TONER
            Try
                ' The waste values come from two separate queries to the same device with the same
                ' community and version. Each can fail on its own, independently of the batched
                ' reply. wasteCapacity fills the percent argument of SaveSupplyLevel.
                wasteLevel = QueryValueText(address, community, versionText, ResourceStrings.GetString(82442279))
                wasteStatus = String.Empty
                Dim wasteNote As String = String.Empty
                wasteName = _dh.Waste_Toner
                wasteCapacity = QueryValueInt(address, community, versionText, ResourceStrings.GetString(82442715))
                wasteColor = _dh.Color_Na

                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeStamp & ResourceStrings.GetString(82438990) & deviceKey & ResourceStrings.GetString(82438990) & reading1 & ResourceStrings.GetString(82438990) & wasteLevel & ResourceStrings.GetString(82438990) & wasteStatus & ResourceStrings.GetString(82438990) & wasteNote & ResourceStrings.GetString(82438990) & wasteName & ResourceStrings.GetString(82438990) & wasteCapacity & ResourceStrings.GetString(82438990) & wasteColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, field0, keyText, deviceKey, wasteName, wasteColor, wasteLevel, reading1, wasteStatus, wasteCapacity)

            Catch ex As Exception

                ' This handler uses the same stage message resource as the toner handler, so the
                ' log text alone does not tell the two blocks apart.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82326871))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

            ' Alertas comes from GetDeviceAlerts on this class. Eventos comes from _deviceEvents,
            ' which also receives the key, name, serial and reading1. Both calls sit outside the
            ' inner Try blocks, so any non-SNMP exception here skips the XML and inventory writes.
            Alertas = GetDeviceAlerts(address, community, versionText)
            Eventos = _deviceEvents.GetDeviceAlerts(address, community, versionText, deviceKey, _deviceName, _deviceSerial, reading1)

            Try
                ' WriteXMLData runs first; if it throws, SaveInventoryReport is skipped and both share one
                ' log entry.
                WriteXMLData(address, community, versionText, keyText, field0, deviceKey, timeStamp)

                ' The inventory record combines reply values from indices 0, 1, 2, 4, 5, 6 and 7
                ' with the address, the mapped unit name and the two fixed resource texts.
                SaveInventoryReport(_deviceName, _deviceSerial, timeStamp, keyText, field0, deviceKey, field5, field2, unitName, hexField6, hexField7, address, field1, fixedText1, fixedText2)

            Catch ex As Exception

                ' This handler's stage message resource differs from the one used by the two
                ' supply handlers.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

        Catch ex As SnmpException

            ' This entry adds the device address to the four-line pattern. Because the inner
            ' handlers catch every Exception, an SnmpException raised inside them is logged there,
            ' not here.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82326791))
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
            _errorLog.Add(Format(Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

    End Sub

#End Region

End Class
