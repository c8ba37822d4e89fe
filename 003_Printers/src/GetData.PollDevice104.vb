' Polls one device over SNMP with a single Get request and turns the reply into counter rows,
' per-color supply records, alerts and an inventory entry. Values are read back from the reply
' purely by position, so the order in which OIDs are added to the request decides which index
' holds the serial, model, counters and supply data. Results go into the class-level _reportLines
' and _detailLines lists, which are cleared first, and out through SaveSupplyLevel, WriteXMLData
' and SaveInventoryReport. Each later stage has its own Try, so a failure is written through
' _errorLog and GravaLogError and the next stage still runs.
Imports SnmpSharpNet

Partial Public Class GetData

#Region " Declarações "

#End Region

#Region " Métodos "

#Region " Métodos Públicos "

#Region " GetData_HP "

    ''' <summary>
    ''' Sends one Get to host on UDP port 161 with the given community and version text, then parses
    ''' the reply in a fixed order. Only SnmpException is caught at this level; any other exception
    ''' raised outside the inner Try blocks reaches the caller.
    ''' </summary>
    Private Sub PollDevice104(ByVal host As String, ByVal community As String, ByVal version As String, ByVal flag As Boolean)

        ' Declared outside the Try because it is set in the first counter block and read again in
        ' the supply block. If that block fails before VbList(10) is parsed, the value stays 0 and
        ' the cyan, magenta and yellow rows are saved with 0.
        Dim secondCounter As Integer

        Try

            Dim response As Object
            Dim requestPdu As Pdu
            Dim deviceModel, timestamp, supplyDescription, supplySerial, supplyType As String
            Dim supplyLevel As Integer
            Dim supplyColor, supplyCode, serialNumber, manufacturer, modelCode As String
            Dim totalCounter As Integer
            Dim modelId As String
            ' Carries the community and the SNMP version chosen below, and is passed to
            ' target.Request with the PDU.
            Dim agentParams As AgentParameters
            Dim currentDate, versionKey As String

            Dim communityString As OctetString = New OctetString(community)
            agentParams = New AgentParameters(communityString)

            ' These two values are not used until the end, where they are passed as the last two
            ' arguments of SaveInventoryReport.
            Dim reportField1 As String = ResourceStrings.GetString(82443000)
            Dim reportField2 As String = ResourceStrings.GetString(82437233)

            ' The same moment is formatted twice. timestamp goes into every report and detail line
            ' and the inventory call. currentDate is passed only to SaveSupplyLevel.
            timestamp = Format(System.DateTime.Now, ResourceStrings.GetString(82439080))
            currentDate = Format(System.DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both lists are class fields, so they are emptied here to hold only this poll's
            ' lines.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Upper-casing and trimming remove case and padding differences in the caller's
            ' version text before the Select compares it.
            versionKey = version.ToUpper().Trim()

            Select Case versionKey

                ' Each case sets the protocol version on agentParams; the packet object stored in
                ' response is replaced by the reply from target.Request.
                Case ResourceStrings.GetString(82414588)

                    agentParams.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet

                Case ResourceStrings.GetString(82414568)

                    agentParams.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet

                Case ResourceStrings.GetString(82414564)

                    agentParams.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet

            End Select

            Dim agentAddress As IpAddress = New IpAddress(host)
            ' The SnmpSharpNet IpAddress is converted to System.Net.IPAddress for UdpTarget. The
            ' target uses port 161, a 2000 ms timeout and 1 retry.
            Dim target As UdpTarget = New UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)

            ' All OIDs go into one Get PDU, so the whole poll costs a single round trip. The
            ' reply's VbList keeps this order, and every index read below depends on it.
            requestPdu = New Pdu(PduType.Get)

            requestPdu.VbList.Add(ResourceStrings.GetString(82386066))
            requestPdu.VbList.Add(ResourceStrings.GetString(82347510))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442456))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442432))
            requestPdu.VbList.Add(ResourceStrings.GetString(82357710))
            requestPdu.VbList.Add(ResourceStrings.GetString(82357666))
            requestPdu.VbList.Add(ResourceStrings.GetString(82386066))
            requestPdu.VbList.Add(ResourceStrings.GetString(82386066))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346648))
            requestPdu.VbList.Add(ResourceStrings.GetString(82352634))
            requestPdu.VbList.Add(ResourceStrings.GetString(82352596))
            requestPdu.VbList.Add(ResourceStrings.GetString(82352558))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346689))
            requestPdu.VbList.Add(ResourceStrings.GetString(82352660))
            requestPdu.VbList.Add(ResourceStrings.GetString(82352505))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442369))
            requestPdu.VbList.Add(ResourceStrings.GetString(82346378))
            requestPdu.VbList.Add(ResourceStrings.GetString(82437954))
            requestPdu.VbList.Add(ResourceStrings.GetString(82353042))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442932))
            requestPdu.VbList.Add(ResourceStrings.GetString(82353005))
            requestPdu.VbList.Add(ResourceStrings.GetString(82442826))
            requestPdu.VbList.Add(ResourceStrings.GetString(82352964))
            requestPdu.VbList.Add(ResourceStrings.GetString(82353080))
            requestPdu.VbList.Add(ResourceStrings.GetString(82353286))

            ' Finally releases the UDP socket whether Request returns or throws. A timeout or
            ' protocol error raises SnmpException, which skips everything below and lands in the
            ' outer Catch.
            Try
                response = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try
            ' response is declared As Object, so .Pdu.VbList is resolved late-bound at run time.
            ' Index 0 becomes the serial number passed to the save routines.
            serialNumber = response.Pdu.VbList(0).Value.ToString()
            ' The manufacturer is a fixed resource string, not a value read from the device.
            manufacturer = ResourceStrings.GetString(82433515)
            Dim location As String = response.Pdu.VbList(1).Value.ToString()
            Dim contact As String = response.Pdu.VbList(2).Value.ToString()
            ' Cleared first so that an unmatched modelId leaves modelCode empty rather than
            ' Nothing when it reaches SaveInventoryReport.
            modelCode = String.Empty

            modelId = response.Pdu.VbList(3).Value.ToString()

            ' Maps the device value at index 3 to a model code by exact string match. Any value
            ' outside the five listed keys falls through, and modelCode stays empty.
            Select Case modelId

                Case ResourceStrings.GetString(82437027)

                    modelCode = ResourceStrings.GetString(82436987)

                Case ResourceStrings.GetString(82437019)

                    modelCode = ResourceStrings.GetString(82436983)

                Case ResourceStrings.GetString(82437011)

                    modelCode = ResourceStrings.GetString(82436965)

                Case ResourceStrings.GetString(82437003)

                    modelCode = ResourceStrings.GetString(82436958)

                Case ResourceStrings.GetString(82436995)

                    modelCode = ResourceStrings.GetString(82436943)

            End Select

            deviceModel = response.Pdu.VbList(4).Value.ToString()
            Dim firmware As String = response.Pdu.VbList(5).Value.ToString()
            Dim emptyField1 As String = String.Empty
            Dim emptyField2 As String = String.Empty
            ' Parsed outside the inner Try blocks. A non-numeric value makes CInt throw
            ' InvalidCastException, which is not an SnmpException, so it leaves this method before
            ' any counter or supply row is written.
            totalCounter = CInt(response.Pdu.VbList(8).Value.ToString())
            ' Every counter row joins _deviceName, _deviceSerial, timestamp and deviceModel with
            ' the same separator string. A label string and the counter value come after them.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82436922) & CStr(totalCounter))

            ' Indexes 9 through 14 are read in order, and each row is appended right after its
            ' value is parsed. If one parse fails, the rows already added stay in _reportLines and
            ' the remaining counters are skipped.
            Try

                Dim firstCounter As Integer = CInt(response.Pdu.VbList(9).Value.ToString())
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82443894) & CStr(firstCounter))
                secondCounter = CInt(response.Pdu.VbList(10).Value.ToString())
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82443870) & CStr(secondCounter))
                Dim thirdCounter As Integer = CInt(response.Pdu.VbList(11).Value.ToString())
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437526) & CStr(thirdCounter))
                Dim fourthCounter As Integer = CInt(response.Pdu.VbList(12).Value.ToString())
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437538) & CStr(fourthCounter))
                Dim fifthCounter As Integer = CInt(response.Pdu.VbList(13).Value.ToString())
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82380239) & CStr(fifthCounter))
                Dim sixthCounter As Integer = CInt(response.Pdu.VbList(14).Value.ToString())
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82390642) & CStr(sixthCounter))
                ' Adds two reply values before writing a single row. For example, "1200" at index
                ' 23 and "300" at index 24 give 1500.
                Dim sumCounter As Integer = CInt(response.Pdu.VbList(23).Value.ToString()) + CInt(response.Pdu.VbList(24).Value.ToString())
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82437485) & CStr(sumCounter))

            Catch ex As Exception

                ' Every error entry uses the same layout: a separator line, a timestamped message,
                ' the host, the exception text, and a closing separator. GravaLogError is then
                ' called to write it out.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82353988))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            Try

                ' Each supply uses a pair of adjacent indexes: the description at 15, 17, 19 or
                ' 21, and the level at the next index. Black, cyan, magenta and yellow are
                ' assigned in that order.
                supplyDescription = response.Pdu.VbList(15).Value.ToString()
                supplySerial = CStr(_dh.Spl_Serial_Doc)
                supplyCode = ResourceStrings.GetString(82392178)
                supplyType = _dh.Toner
                supplyLevel = CInt(response.Pdu.VbList(16).Value.ToString())
                supplyColor = _dh.Color_Black
                ' A detail row has eleven fields in fixed order, all joined by the separator used
                ' for the counter rows. Any consumer that splits these rows depends on that order.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82438990) & CStr(totalCounter) & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                ' Each color is saved as soon as its values are parsed. If a later color fails,
                ' the colors before it are already stored.
                SaveSupplyLevel(_deviceName, _deviceSerial, currentDate, serialNumber, manufacturer, deviceModel, supplyType, supplyColor, supplyDescription, totalCounter, supplySerial, supplyLevel)

                supplyDescription = response.Pdu.VbList(17).Value.ToString()
                supplySerial = CStr(_dh.Spl_Serial_Doc)
                supplyCode = ResourceStrings.GetString(82392178)
                supplyType = _dh.Toner
                supplyLevel = CInt(response.Pdu.VbList(18).Value.ToString())
                supplyColor = _dh.Color_Cyan
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82438990) & CStr(totalCounter) & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                ' Cyan, magenta and yellow are saved with secondCounter, which comes from
                ' VbList(10). Black is saved with totalCounter.
                SaveSupplyLevel(_deviceName, _deviceSerial, currentDate, serialNumber, manufacturer, deviceModel, supplyType, supplyColor, supplyDescription, secondCounter, supplySerial, supplyLevel)

                supplyDescription = response.Pdu.VbList(19).Value.ToString()
                supplySerial = CStr(_dh.Spl_Serial_Doc)
                supplyCode = ResourceStrings.GetString(82392178)
                supplyType = _dh.Toner
                supplyLevel = CInt(response.Pdu.VbList(20).Value.ToString())
                supplyColor = _dh.Color_Magenta
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82438990) & CStr(secondCounter) & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, currentDate, serialNumber, manufacturer, deviceModel, supplyType, supplyColor, supplyDescription, secondCounter, supplySerial, supplyLevel)

                supplyDescription = response.Pdu.VbList(21).Value.ToString()
                supplySerial = CStr(_dh.Spl_Serial_Doc)
                supplyCode = ResourceStrings.GetString(82392178)
                supplyType = _dh.Toner
                supplyLevel = CInt(response.Pdu.VbList(22).Value.ToString())
                supplyColor = _dh.Color_Yellow
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceModel & ResourceStrings.GetString(82438990) & CStr(secondCounter) & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & supplySerial & ResourceStrings.GetString(82438990) & supplyCode & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & CStr(supplyLevel) & ResourceStrings.GetString(82438990) & supplyColor)
                SaveSupplyLevel(_deviceName, _deviceSerial, currentDate, serialNumber, manufacturer, deviceModel, supplyType, supplyColor, supplyDescription, secondCounter, supplySerial, supplyLevel)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82350314))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

            ' These two calls sit outside any inner Try. An exception other than SnmpException
            ' from either one goes to the caller and skips the XML and inventory writes.
            Alertas = GetDeviceAlerts(host, community, version)
            ' Unlike the first alerts call, this one also receives the model, device name, serial
            ' and total counter read above.
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, version, deviceModel, _deviceName, _deviceSerial, totalCounter)

            Try

                ' Runs before SaveInventoryReport in the same Try. If WriteXMLData throws, the
                ' inventory report is not saved.
                WriteXMLData(host, community, version, manufacturer, serialNumber, deviceModel, timestamp)

                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, manufacturer, serialNumber, deviceModel, firmware, contact, modelCode, emptyField1, emptyField2, host, location, reportField1, reportField2)

            Catch ex As Exception

                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' This error entry leaves out the host line that the other handlers include.
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()

            End Try

        Catch SnmpEx As SnmpException

            ' Reached when Request, or any other SnmpSharpNet call in the method, throws
            ' SnmpException. None of the parsing, rows or saves that come after the throwing call
            ' run.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82350242))
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(System.DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & SnmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

#End Region

#End Region

#End Region

End Class
