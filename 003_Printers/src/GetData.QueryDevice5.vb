' Polls one printer over SNMP with a single Get request and turns the reply into page counters, a
' status text and one supply reading. It then passes these to the class's report, storage and
' alert routines. The method clears the shared _reportLines and _detailLines lists and fills them
' with this device's lines. It then calls SaveSupplyLevel, GetDeviceAlerts,
' _deviceEvents.GetDeviceAlerts, WriteXMLData and SaveInventoryReport in that order. Reply values
' are read by list position, so the order of the entries added to the request fixes what each
' index means. Failures go to _errorLog as blocks framed by separator lines and are flushed with
' GravaLogError.
Imports System.Data.SqlClient
Imports TorneRo.Resources.Library
Imports System.Data.OleDb
Imports System.Text
Imports SnmpSharpNet
Imports System.Net
Imports System.Net.Sockets
Imports System.Management
Imports TorneRo.Resources.Library.Types

Partial Public Class GetData

#Region "Snmp - Obtem Dados do Monitor de Impressão"

    ''' <summary>
    ''' Only SnmpException is caught at this level. Any other exception raised outside the two inner
    ''' Try blocks leaves the method, for example a CInt on a non-numeric reply value at index 8 to
    ''' 13.
    ''' </summary>
    Private Sub QueryDevice5(ByVal host As String, ByVal community As String, ByVal snmpVersion As String, ByVal scheduled As Boolean)

        Try

            Dim packet As Object
            Dim description As String
            Dim vendor As String
            Dim statusText As String
            Dim statusCode As String
            Dim deviceId As String
            Dim totalPages As Integer

            ' agentParams carries the community string and, once the version is chosen below, the
            ' protocol version that target.Request uses.
            Dim communityString As OctetString = New OctetString(community)
            Dim agentParams As AgentParameters = New AgentParameters(communityString)

            ' Both static strings are only passed on, as the last two arguments of
            ' SaveInventoryReport.
            Dim staticInfo1 As String = ResourceStrings.GetString(82439336)

            Dim staticInfo2 As String = ResourceStrings.GetString(82437233)

            ' Both values come from Date.Now but use different formats. timestamp goes into every
            ' report line, the XML write and the inventory report. readingDate goes only to
            ' SaveSupplyLevel.
            Dim timestamp As String = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim readingDate As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Clearing first means the lists hold only this device's lines after the call. Lines
            ' from an earlier device are never mixed in.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The version text is upper-cased and trimmed before it is compared with three
            ' resource strings. If nothing matches, agentParams keeps the version set by its
            ' constructor.
            Select Case (snmpVersion.ToUpper.Trim)

                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1
                    packet = New SnmpV1Packet
                    Exit Select
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2
                    packet = New SnmpV2Packet
                    Exit Select
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3
                    packet = New SnmpV3Packet
            End Select

            Dim agentAddress As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(host)
            ' Agent port 161, a 2000 ms timeout and 1 retry, using the explicit conversion from
            ' the SnmpSharpNet address type to System.Net.IPAddress.
            Dim target As UdpTarget = New UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)
            Dim request As Pdu = New Pdu(PduType.Get)
            ' Each string is added to the PDU as a variable binding in order. The reads below
            ' address the reply by these positions: 0 to 4, then 6 to 15. Inserting or removing an
            ' entry shifts every later index.
            request.VbList.Add(ResourceStrings.GetString(82386066))
            request.VbList.Add(ResourceStrings.GetString(82345200))
            request.VbList.Add(ResourceStrings.GetString(82442456))
            request.VbList.Add(ResourceStrings.GetString(82442432))
            request.VbList.Add(ResourceStrings.GetString(82390088))
            request.VbList.Add(ResourceStrings.GetString(82390088))
            request.VbList.Add(ResourceStrings.GetString(82436163))
            request.VbList.Add(ResourceStrings.GetString(82436187))
            request.VbList.Add(ResourceStrings.GetString(82439498))
            request.VbList.Add(ResourceStrings.GetString(82345044))
            request.VbList.Add(ResourceStrings.GetString(82342111))
            request.VbList.Add(ResourceStrings.GetString(82345134))
            request.VbList.Add(ResourceStrings.GetString(82345430))
            request.VbList.Add(ResourceStrings.GetString(82342056))
            request.VbList.Add(ResourceStrings.GetString(82439468))
            request.VbList.Add(ResourceStrings.GetString(82439906))
            Try
                ' Close runs in Finally, so the UDP socket is released even when the request times
                ' out or throws. The reply replaces the packet object chosen above.
                packet = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try

            ' Each reply value is read late-bound through a chain of three properties. The list
            ' index is passed as the argument of the middle property, and the result is converted
            ' to text.
            description = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' vendor is a fixed resource string, not a value read from the device.
            vendor = ResourceStrings.GetString(82433345)

            Dim value1 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            Dim value2 As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            statusText = String.Empty
            ' The raw status at index 3 is mapped to a text below.
            statusCode = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' A code that matches none of the five cases leaves statusText empty. That empty value
            ' still reaches SaveInventoryReport.
            Select Case (statusCode)

                Case ResourceStrings.GetString(82437027)
                    statusText = ResourceStrings.GetString(82436987)
                    Exit Select
                Case ResourceStrings.GetString(82437019)
                    statusText = ResourceStrings.GetString(82436983)
                    Exit Select
                Case ResourceStrings.GetString(82437011)
                    statusText = ResourceStrings.GetString(82436965)
                    Exit Select
                Case ResourceStrings.GetString(82437003)
                    statusText = ResourceStrings.GetString(82436958)
                    Exit Select
                Case ResourceStrings.GetString(82436995)
                    statusText = ResourceStrings.GetString(82436943)
            End Select

            ' deviceId is part of every report line, the detail line, both alert calls and both
            ' saves.
            deviceId = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim emptyInfo As String = String.Empty
            ' For indexes 6 and 7, one resource substring is removed from the text before
            ' HexToString converts it.
            Dim hexValue6 As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim hexValue7 As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' totalPages is also passed to SaveSupplyLevel, the detail line and
            ' _deviceEvents.GetDeviceAlerts.
            totalPages = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            Dim counter9 As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim counter10 As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim counter11 As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            ' The counter at index 9 plus the counter at index 11 is subtracted from the total.
            ' Example: total 1000, counter9 600, counter11 300 gives 100. The result is negative
            ' if the two counters exceed the total.
            Dim difference As Integer = totalPages - (counter11 + counter9)
            ' Adds the counters at indexes 12 and 13. Example: 40 and 25 give 65.
            Dim sum As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString()) + CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            ' Each of the six lines starts with name, serial, timestamp and deviceId joined by the
            ' same separator string. A per-line label string and the value follow. The values come
            ' in this order: total, counter9, counter11, counter10, difference, sum.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82436922) & totalPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437538) & counter9)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437526) & counter11)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82390642) & counter10)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82397900) & difference)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82437485) & sum)

            Try
                ' The supply step has its own Try, so a bad value at index 14 or 15 is only
                ' logged. The six report lines already added stay in place, and the alert and save
                ' steps still run.
                Dim supplyValue As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                Dim supplyEmpty1 As String = String.Empty
                Dim supplyEmpty2 As String = String.Empty
                Dim supplyType As String = _dh.Toner
                Dim supplyLevel As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 15), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Dim supplyColor As String = _dh.Color_Black

                ' Only one supply is recorded, typed as toner and coloured black. The two empty
                ' fields keep their column positions in the separated line.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timestamp & ResourceStrings.GetString(82438990) & deviceId & ResourceStrings.GetString(82438990) & totalPages & ResourceStrings.GetString(82438990) & supplyValue & ResourceStrings.GetString(82438990) & supplyEmpty1 & ResourceStrings.GetString(82438990) & supplyEmpty2 & ResourceStrings.GetString(82438990) & supplyType & ResourceStrings.GetString(82438990) & supplyLevel & ResourceStrings.GetString(82438990) & supplyColor)
                ' SaveSupplyLevel gets readingDate rather than timestamp. It is passed only one of
                ' the two empty values.
                SaveSupplyLevel(_deviceName, _deviceSerial, readingDate, description, vendor, deviceId, supplyType, supplyColor, supplyValue, totalPages, supplyEmpty1, supplyLevel)
            Catch ex As Exception
                ' The error block is framed by two separator lines. The timestamped lines in
                ' between record a fixed message, the host and the exception text. GravaLogError
                ' is then called.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82345235))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

            ' Both alert lookups run whether or not the supply step failed. The second also gets
            ' deviceId, name, serial and totalPages.
            Alertas = GetDeviceAlerts(host, community, snmpVersion)
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, snmpVersion, deviceId, _deviceName, _deviceSerial, totalPages)

            Try
                ' The XML write runs first. If it throws, SaveInventoryReport is skipped and only
                ' the error is logged.
                WriteXMLData(host, community, snmpVersion, vendor, description, deviceId, timestamp)
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, vendor, description, deviceId, emptyInfo, value2, statusText, hexValue6, hexValue7, host, value1, staticInfo1, staticInfo2)
            Catch ex As Exception
                ' This block logs no host, only the fixed message and the exception text.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()
            End Try

        Catch SnmpEx As SnmpException
            ' Reached when the SNMP request fails. It is also reached when any other SnmpSharpNet
            ' call throws SnmpException before the inner Try blocks. Nothing after the failing
            ' point runs, so no saves or alerts happen for this host.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82345675))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & SnmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()
        End Try
    End Sub
#End Region

End Class
