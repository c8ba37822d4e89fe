' Polls one device over SNMP with a single Get request of twelve variable bindings, then turns the
' reply into report lines, one supply-level detail line and an inventory record, and also collects
' alerts and events. Control runs from building credentials and a version-specific packet, through
' the request, to reading the results by position, then into separate Try blocks, so a failure in
' supply parsing or in saving does not stop the later steps. _reportLines and _detailLines are
' cleared at the start, so each call rebuilds them for this device only. _errorLog collects
' bracketed entries that GravaLogError writes out.
Imports System.Net
Imports System.Management
Imports Microsoft.Win32
Imports System.Security.Cryptography
Imports System.Text
Imports System.ComponentModel
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Declarations"


#End Region

#Region "Private Functions"

#Region "GetData"
    ''' <summary>
    ''' The version is compared after upper-casing and trimming, so casing and surrounding spaces in
    ''' the caller's value do not change which SNMP version is chosen.
    ''' </summary>
    Private Sub PollDevice5(ByVal host As String, ByVal community As String, ByVal version As String, ByVal flag As Boolean)
        ' Conexao snmp
        Try
            Dim packet As Object
            Dim requestPdu As Pdu
            Dim deviceIndex As String
            Dim statusText As String
            Dim dateStamp As String
            Dim statusCode As String
            Dim agentParams As AgentParameters
            Dim counter As Integer
            Dim description As String
            Dim serialNumber As String
            Dim snmpVersion As String
            Dim supplyValue As String
            Dim emptyValue As String
            Dim toner As String
            Dim tonerPercent As Integer
            Dim tonerColor As String

            'Create the agent credential, parameter and target objects.
            Dim agentCommunity As OctetString = New OctetString(community)
            ' The community string, wrapped as an OctetString, travels in agentParams along with
            ' the version set below; both are used by the single Request call.
            agentParams = New AgentParameters(agentCommunity)
            Dim extraValue1 As String = ResourceStrings.GetString(82439336)
            Dim extraValue2 As String = ResourceStrings.GetString(82439333)
            ' dateStamp and timeStamp come from two separate Date.Now reads with different
            ' formats; dateStamp goes into the report lines, XML and inventory, while timeStamp
            ' goes only to SaveSupplyLevel.
            dateStamp = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim timeStamp As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Both lists are emptied before anything is added, so lines from a previously polled
            ' device never mix with this one.
            _reportLines.Clear()
            _detailLines.Clear()

            snmpVersion = version.ToUpper.Trim

            ' Each branch sets the agent version and a matching packet type; packet is declared
            ' Object, so the later packet.Pdu accesses are late-bound and the Request result
            ' replaces this value anyway.
            Select Case snmpVersion
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver1
                    packet = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver2
                    packet = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpSharpNet.SnmpVersion.Ver3
                    packet = New SnmpV3Packet()
            End Select

            Dim hostAddress As SnmpSharpNet.IpAddress = New SnmpSharpNet.IpAddress(host)
            ' The SnmpSharpNet UdpTarget arguments are port 161, a 2000 ms timeout and 1 retry.
            Dim target As UdpTarget = New UdpTarget(CType(hostAddress, System.Net.IPAddress), 161, 2000, 1)

            ' The order of these Add calls fixes the reply positions 0 to 11 read below, so
            ' inserting or reordering a binding shifts every later index.
            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82326636))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82392063))
            requestPdu.VbList.Add(ResourceStrings.GetString(82326594))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397990))
            requestPdu.VbList.Add(ResourceStrings.GetString(82326553))
            requestPdu.VbList.Add(ResourceStrings.GetString(82327223))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439468))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439425))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439906))

            Try
                ' Finally closes the UDP target even when Request throws; an SnmpException from a
                ' timeout then reaches the outer handler.
                packet = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            description = packet.Pdu.VbList(0).Value.ToString
            serialNumber = ResourceStrings.GetString(82326873)
            Dim value1 As String = packet.Pdu.VbList(1).Value.ToString
            Dim value2 As String = packet.Pdu.VbList(2).Value.ToString
            statusText = String.Empty
            statusCode = packet.Pdu.VbList(3).Value.ToString

            ' Only five codes map to text; any other reply leaves statusText empty for the
            ' inventory record.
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

            deviceIndex = packet.Pdu.VbList(4).Value.ToString
            Dim value5 As String = packet.Pdu.VbList(5).Value.ToString
            ' A separator is stripped from the raw values before HexToString converts them.
            Dim hexValue6 As String = HexToString(packet.Pdu.VbList(6).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim hexValue7 As String = HexToString(packet.Pdu.VbList(7).Value.ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' CInt raises a cast error on a non-numeric reply, and the outer handler catches only
            ' SnmpException, so that error leaves the method.
            counter = CInt(packet.Pdu.VbList(8).Value.ToString)

            ' Pages come from a separate query with the same credentials, not from the batched
            ' request.
            Dim pages As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82327058))

            ' Both report lines share the name, serial, date and index prefix and differ only in
            ' the label and in counter versus pages.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateStamp & ResourceStrings.GetString(82438990) & deviceIndex & ResourceStrings.GetString(82436922) & CStr(counter))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateStamp & ResourceStrings.GetString(82438990) & deviceIndex & ResourceStrings.GetString(82390642) & CStr(pages))

            Try

                supplyValue = packet.Pdu.VbList(9).Value.ToString
                emptyValue = String.Empty
                Dim emptyValue2 As String = String.Empty
                toner = _dh.Toner
                Dim tonerLevel As Integer = CInt(packet.Pdu.VbList(11).Value.ToString)
                Dim tonerMax As Integer = CInt(packet.Pdu.VbList(10).Value.ToString)
                ' The VB "/" divides as Double before scaling, so level 37 over max 150 gives
                ' 24.67, which CInt rounds to 25. A max of 0 gives Infinity or NaN, CInt then
                ' overflows, and the inner Catch logs it.
                tonerPercent = CInt(CInt(packet.Pdu.VbList(11).Value.ToString) / CInt(packet.Pdu.VbList(10).Value.ToString) * 100)
                tonerColor = _dh.Color_Black

                ' The two empty fields keep the column positions fixed for readers of the detail
                ' line.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateStamp & ResourceStrings.GetString(82438990) & deviceIndex & ResourceStrings.GetString(82438990) & CStr(counter) & ResourceStrings.GetString(82438990) & supplyValue & ResourceStrings.GetString(82438990) & emptyValue & ResourceStrings.GetString(82438990) & emptyValue2 & ResourceStrings.GetString(82438990) & toner & ResourceStrings.GetString(82438990) & CStr(tonerPercent) & ResourceStrings.GetString(82438990) & tonerColor)

                ' The timeStamp format is passed here instead of dateStamp.
                SaveSupplyLevel(_deviceName, _deviceSerial, timeStamp, description, serialNumber, deviceIndex, toner, tonerColor, supplyValue, counter, emptyValue, tonerPercent)

            Catch exij As Exception
                ' This handler logs and continues, so alerts, events, XML and inventory still run
                ' when supply data is missing or malformed.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82327528))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exij.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alerts are gathered with the same credentials, and events additionally receive the
            ' index and page counter read above.
            Alertas = GetDeviceAlerts(host, community, version)

            Eventos = _deviceEvents.GetDeviceAlerts(host, community, version, deviceIndex, _deviceName, _deviceSerial, counter)

            Try
                ' If WriteXMLData throws, SaveInventoryReport is skipped, and both cases share one
                ' log entry.
                WriteXMLData(host, community, version, serialNumber, description, deviceIndex, dateStamp)

                SaveInventoryReport(_deviceName, _deviceSerial, dateStamp, serialNumber, description, deviceIndex, value5, value2, statusText, hexValue6, hexValue7, host, value1, extraValue1, extraValue2)
            Catch exej As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exej.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch exih As SnmpException

            ' Only SnmpException lands here, for example a timeout after the retry; the host is
            ' logged so the failing device can be identified.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82327450))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & exih.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()

        End Try

    End Sub

#End Region

#End Region

End Class
