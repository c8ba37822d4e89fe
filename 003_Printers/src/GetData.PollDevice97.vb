' Polls one printer over SNMP with a single GET request and turns the answer into report lines, a
' detail line, a supply-level record, alert and event lists, XML output and an inventory record.
' PollDevice97 picks the packet type from the version text, sends thirteen variable bindings, and
' reads the results back by position. Results go into the class's shared _reportLines,
' _detailLines and _errorLog, which the rest of the class reads. Later steps are wrapped in their
' own Try blocks, so a failure there is logged through GravaLogError without stopping the
' remaining steps.
#Region "Imports"

Imports TorneRo.Resources.Library
Imports System.Management
Imports System.Text
Imports SnmpSharpNet

#End Region 'Imports

Partial Public Class GetData

    'Intermediator variables to store data

#Region "Get Data - Including Main Counters"

    ''' <summary>
    ''' The flag parameter is not read anywhere in this body. Only SnmpException is caught at the
    ''' outer level, so other exceptions raised outside the inner Try blocks, such as a failed CInt,
    ''' propagate to the caller.
    ''' </summary>
    Private Sub PollDevice97(ByVal ip As String, ByVal community As String, ByVal versionName As String, ByVal flag As Boolean)

        Try

            'Structured Variables
            Dim response As Object
            Dim pdu As Pdu
            Dim alertRef, supplyStatusText, collectedAt, supplyStatus As String
            Dim agentParams As SnmpSharpNet.AgentParameters
            Dim printerStatus As Integer
            Dim serialNumber, modelName, versionText, lastCalibrationStatus As String
            Dim lastCalibrationDate As Integer

            'Working variables declaration
            Dim communityString As New SnmpSharpNet.OctetString(community)

            'Community
            agentParams = New SnmpSharpNet.AgentParameters(communityString)
            ' auxValue1 and auxValue2 are fixed resource texts that are only passed through to
            ' SaveInventoryReport.
            Dim auxValue1 As String = ResourceStrings.GetString(82439336)
            Dim auxValue2 As String = ResourceStrings.GetString(82439333)
            ' collectedAt and readingDate format two separate Date.Now reads with different
            ' resource formats. collectedAt goes into report lines, detail lines, XML and
            ' inventory, while readingDate goes only to SaveSupplyLevel.
            collectedAt = Format(Date.Now, ResourceStrings.GetString(82439080))

            '***
            Dim readingDate As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Both lists are class fields shared with other methods. Clearing them here means they
            ' hold only this device's lines after the call.
            _reportLines.Clear()
            _detailLines.Clear()

            '***
            '*** Get Info
            '*** 
            versionText = versionName.ToUpper.Trim

            ' The version text is trimmed and upper-cased before being compared with the three
            ' resource values. If none matches, this code sets no version and creates no packet
            ' object, but response is overwritten by target.Request below anyway.
            Select Case versionText

                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    response = New SnmpSharpNet.SnmpV1Packet

                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    response = New SnmpSharpNet.SnmpV2Packet

                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    response = New SnmpSharpNet.SnmpV3Packet

            End Select

            ' In SnmpSharpNet, the UdpTarget arguments are standard SNMP port 161, a 2000 ms
            ' timeout and one retry.
            Dim address As New IpAddress(ip)
            Dim target As New UdpTarget(CType(address, System.Net.IPAddress), 161, 2000, 1)

            ' Values in the response are later read by list position, so the order of the Add
            ' calls below fixes which index holds which value.
            pdu = New Pdu(PduType.Get)

            'Serial Number

            pdu.VbList.Add(ResourceStrings.GetString(82386066))

            ' Name of Printer

            pdu.VbList.Add(ResourceStrings.GetString(82386131))

            ' Toner Level

            pdu.VbList.Add(ResourceStrings.GetString(82442456))

            ' Supply Status

            pdu.VbList.Add(ResourceStrings.GetString(82442432))

            ' Device Alert Ref

            pdu.VbList.Add(ResourceStrings.GetString(82357710))

            ' Device Alert Desc

            pdu.VbList.Add(ResourceStrings.GetString(82357666))

            ' Toner Color

            pdu.VbList.Add(ResourceStrings.GetString(82436163))

            ' Toner Supply Status

            pdu.VbList.Add(ResourceStrings.GetString(82436187))

            'Printer Status ***
            pdu.VbList.Add(ResourceStrings.GetString(82346648))
            ' Together with the Add above, the same resource key is added three times, at
            ' positions 8, 9 and 10. Only position 8 is read. Removing entries would move last
            ' calibration status and date off indexes 11 and 12.
            pdu.VbList.Add(ResourceStrings.GetString(82346648))
            pdu.VbList.Add(ResourceStrings.GetString(82346648))

            'Last Calibration Status ***
            pdu.VbList.Add(ResourceStrings.GetString(82442369))

            'Last Calibration Date ***
            pdu.VbList.Add(ResourceStrings.GetString(82346378))

            Try
                ' The Finally closes the target even when Request throws. In that case the
                ' exception continues to the outer Catch.
                response = target.Request(pdu, agentParams)
            Finally
                target.Close()
            End Try

            ' Each value is read by late binding through three members whose names come from
            ' resource strings, with the middle one indexed by position. Because response is
            ' declared as Object, the same chain works for any packet class that exposes those
            ' members.
            serialNumber = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' modelName is a fixed resource text and is not taken from the response.
            modelName = ResourceStrings.GetString(82433409)

            Dim printerName As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim tonerLevel As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString

            '******************

            '*** STATUS DA IMPRESSORA

            supplyStatusText = String.Empty
            ' supplyStatus is the string form of response position 3. If it matches none of the
            ' five cases below, supplyStatusText stays String.Empty as set just above.
            supplyStatus = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Select Case supplyStatus

                Case ResourceStrings.GetString(82437027)
                    supplyStatusText = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)
                    supplyStatusText = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)
                    supplyStatusText = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)
                    supplyStatusText = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)
                    supplyStatusText = ResourceStrings.GetString(82436943)

            End Select

            alertRef = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString
            Dim alertDescription As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString
            ' Positions 6 and 7 have a resource substring removed from their text before
            ' HexToString converts them, so colour and supply status reach the inventory record as
            ' converted text.
            Dim tonerColor As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim tonerSupplyStatus As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' CInt throws if position 8 is not numeric text. This sits outside any inner Try, so
            ' the whole method would end before any report line is added.
            printerStatus = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            '*** STATUS DA IMPRESSORA

            Dim alertCode As Integer = QueryValueInt(ip, community, versionName, ResourceStrings.GetString(82347468))

            '******************

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectedAt & ResourceStrings.GetString(82438990) & alertRef & ResourceStrings.GetString(82436922) & printerStatus)
            ' alertCode comes from the separate QueryValueInt request rather than the GET above.
            ' The two report lines share the same device, serial, time and alert prefix and differ
            ' only in their label and value.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectedAt & ResourceStrings.GetString(82438990) & alertRef & ResourceStrings.GetString(82390642) & alertCode)

            ' The calibration reads, the detail line and SaveSupplyLevel fail together. A failure
            ' logs the ip and message in a framed block and then carries on to the alert and event
            ' steps.
            Try

                lastCalibrationStatus = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString
                Dim detailA As String = String.Empty
                Dim detailB As String = String.Empty
                ' Supply name and colour always come from _dh's toner and black values here,
                ' whatever the device reported at position 6.
                Dim supplyName As String = _dh.Toner

                lastCalibrationDate = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString)

                Dim supplyColor As String = _dh.Color_Black

                ' The detail line joins eleven fields with the same separator resource used in the
                ' report lines. detailA and detailB are always empty strings, so those two fields
                ' are blank.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & collectedAt & ResourceStrings.GetString(82438990) & alertRef & ResourceStrings.GetString(82438990) & printerStatus & ResourceStrings.GetString(82438990) & lastCalibrationStatus & ResourceStrings.GetString(82438990) & detailA & ResourceStrings.GetString(82438990) & detailB & ResourceStrings.GetString(82438990) & supplyName & ResourceStrings.GetString(82438990) & lastCalibrationDate & ResourceStrings.GetString(82438990) & supplyColor)
                ' Spl_Serial_Doc from _dh is passed as a string. readingDate, not collectedAt, is
                ' the timestamp given here.
                SaveSupplyLevel(_deviceName, _deviceSerial, readingDate, serialNumber, modelName, alertRef, _dh.Toner, _dh.Color_Black, lastCalibrationStatus, printerStatus, CStr(_dh.Spl_Serial_Doc), lastCalibrationDate)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82347598))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ''''''Eventos/Alertas

            Alertas = GetDeviceAlerts(ip, community, versionName)

            ' The event lookup receives the alert reference and printer status already read above.
            ' Alertas comes from the class's own GetDeviceAlerts, while Eventos comes from
            ' _deviceEvents.
            Eventos = _deviceEvents.GetDeviceAlerts(ip, community, versionName, alertRef, _deviceName, _deviceSerial, printerStatus)

            ' Both writes share one Try. If WriteXMLData throws, SaveInventoryReport is skipped.
            Try
                WriteXMLData(ip, community, versionName, modelName, serialNumber, alertRef, collectedAt)
                ' This is the only use of printerName, tonerLevel, alertDescription and the
                ' converted supply fields, so changing their reads affects only the inventory
                ' record.
                SaveInventoryReport(_deviceName, _deviceSerial, collectedAt, modelName, serialNumber, alertRef, alertDescription, tonerLevel, supplyStatusText, tonerColor, tonerSupplyStatus, ip, printerName, auxValue1, auxValue2)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException

            ' This block runs for SNMP failures such as a request that gets no answer after its
            ' retry. Because the report lists were already cleared, they stay empty for this
            ' device.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82346258))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ip)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            ' GravaLogError is called after each error block is appended, both here and in the two
            ' inner Catch blocks.
            GravaLogError()

        End Try

    End Sub

#End Region

End Class
