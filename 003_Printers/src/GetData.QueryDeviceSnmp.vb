' Polls one networked device over SNMP and turns its answers into report rows, a supply-level
' record, alerts and an inventory entry. A single Get request carries fifteen OID strings taken
' from ResourceStrings, and the response is read back by position through late-bound CallByName
' chains, which need Option Strict off. Twelve more counters are fetched one at a time through
' QueryValueInt. Results go into the shared _reportLines and _detailLines lists, which are cleared
' first, and are passed to SaveSupplyLevel, WriteXMLData and SaveInventoryReport. Failures are
' added to _errorLog and written out with GravaLogError.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports SnmpSharpNet
Imports System.Text

Imports TorneRo.Resources
Imports TorneRo.Classes

Partial Public Class GetData

#Region "Variables"

#End Region


#Region "Snmp_GetData"

    ''' <summary>
    ''' The method passes community and version unchanged to QueryValueInt and both alert calls.
    ''' Only SnmpException is caught at this level. An InvalidCastException from the CInt reads
    ''' outside the supply block therefore leaves the method and reaches the caller.
    ''' </summary>
    Private Sub QueryDeviceSnmp(ByVal host As String, ByVal community As String, ByVal version As String, ByVal flag As Boolean)
        Try
            Dim serialNumber As String
            Dim packet As Object
            Dim readTime As String
            Dim requestPdu As Pdu
            Dim statusText As String
            Dim statusCode As String
            Dim agentParams As AgentParameters
            Dim queueSize As Integer
            Dim sysName As String
            Dim modelName As String
            Dim versionText As String
            Dim supplyDescription As String
            Dim supplyType As String
            Dim supplyClass As String
            Dim supplyLevel As Integer
            Dim colorName As String

            ' The community is wrapped as an OctetString, and the AgentParameters built from it go
            ' with the one Get request below.
            Dim communityString As New OctetString(community)
            agentParams = New AgentParameters(communityString)
            Dim extraField1 As String = ResourceStrings.GetString(82439336)
            Dim extraField2 As String = ResourceStrings.GetString(82437233)
            ' readTime stamps every report and detail row and is passed to WriteXMLData and
            ' SaveInventoryReport. readDate uses a different format string and goes only to
            ' SaveSupplyLevel.
            readTime = Format(Date.Now, ResourceStrings.GetString(82439080))
            Dim readDate As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' These lists are class fields, so they are cleared here. That keeps only the current
            ' device's rows in them for this call.
            _reportLines.Clear()
            _detailLines.Clear()

            ' Upper-casing and trimming make the version match regardless of case or surrounding
            ' spaces. If no case matches, agentParams.Version keeps the value AgentParameters was
            ' built with.
            versionText = version.ToUpper.Trim
            Select Case versionText
                Case ResourceStrings.GetString(82414588) : agentParams.Version = SnmpVersion.Ver1 : packet = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568) : agentParams.Version = SnmpVersion.Ver2 : packet = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564) : agentParams.Version = SnmpVersion.Ver3 : packet = New SnmpV3Packet()
            End Select

            Dim hostAddress As New IpAddress(host)
            ' The target uses the standard SNMP agent port 161, a 2000 millisecond timeout and one
            ' retry.
            Dim target As New UdpTarget(CType(hostAddress, System.Net.IPAddress), 161, 2000, 1)

            requestPdu = New Pdu(PduType.Get)

            ' The order of these Add calls sets the index used by every CallByName read below,
            ' from 0 for this first entry to 14 for the last. Inserting, removing or reordering an
            ' entry shifts every later read.
            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82326636))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82392063))
            requestPdu.VbList.Add(ResourceStrings.GetString(82329601))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397990))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439233))
            requestPdu.VbList.Add(ResourceStrings.GetString(82327039))
            requestPdu.VbList.Add(ResourceStrings.GetString(82326999))
            requestPdu.VbList.Add(ResourceStrings.GetString(82326957))
            requestPdu.VbList.Add(ResourceStrings.GetString(82326915))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439468))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439425))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439906))

            Try
                ' The response from Request replaces whatever object the version switch stored in
                ' packet. Because packet is typed Object, every later access is late-bound.
                packet = target.Request(requestPdu, agentParams)
            Finally
                ' Close runs in Finally, so the UDP socket is released even when Request throws.
                target.Close()
            End Try

            ' Each read walks three members named by resource strings: a property of the packet,
            ' an indexed getter given the position, and a property whose ToString gives the text.
            ' For example, position 0 here yields sysName from the first OID added.
            sysName = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' modelName is a fixed resource string and is not read from the device. The value the
            ' device reports at position 2 goes into model instead.
            modelName = ResourceStrings.GetString(82326873)
            Dim upTime As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim model As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            statusText = String.Empty
            statusCode = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()

            ' The status code is compared as text against five resource strings. Any other code
            ' leaves statusText empty, and SaveInventoryReport receives that empty string.
            Select Case statusCode
                Case ResourceStrings.GetString(82437027) : statusText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019) : statusText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011) : statusText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003) : statusText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995) : statusText = ResourceStrings.GetString(82436943)
            End Select

            serialNumber = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim description As String = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' For positions 6 and 7, every occurrence of one resource string is removed from the
            ' value text before HexToString converts it.
            Dim macAddress As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim systemLocation As String = HexToString(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))

            ' Positions 8 to 11 must hold numeric text. CInt rounds decimal text and throws
            ' InvalidCastException on anything non-numeric, and this try block does not catch
            ' that.
            queueSize = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim maxQueueSize As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim duplexUnits As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim scannerUnits As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString())

            ' Each report row starts with device name, device serial, read time and serial number
            ' joined by the same separator string. A per-metric label string and the value follow.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readTime + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82436922) + CStr(queueSize))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readTime + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82437538) + CStr(maxQueueSize))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readTime + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82437526) + CStr(duplexUnits))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readTime + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82437485) + CStr(scannerUnits))

            ' These twelve counters are read one by one through QueryValueInt, each with its own
            ' OID string and the original, unnormalized version text.
            Dim input_Tray_Magenta As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82332384))
            Dim input_Tray_Yellow As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82332620))
            Dim input_Tray_Cyan As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82332660))
            Dim input_Tray_Black As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82332580))
            Dim input_Bypass_Magenta As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82332540))
            Dim input_Bypass_Yellow As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82332500))
            Dim input_Bypass_Cyan As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82332460))
            Dim input_Bypass_Black As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82332420))
            Dim input_BypassMultipurpose_Magenta As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82332892))
            Dim input_BypassMultipurpose_Yellow As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82332852))
            Dim input_BypassMultipurpose_Cyan As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82332815))
            Dim input_BypassMultipurpose_Black As Integer = QueryValueInt(host, community, version, ResourceStrings.GetString(82332774))

            ' One row per counter follows, with the same prefix and a label string of its own.
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readTime + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82380239) + CStr(input_Tray_Magenta))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readTime + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82349351) + CStr(input_Tray_Yellow))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readTime + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82379870) + CStr(input_Tray_Cyan))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readTime + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82395569) + CStr(input_Tray_Black))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readTime + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82392937) + CStr(input_Bypass_Magenta))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readTime + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82332721) + CStr(input_Bypass_Yellow))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readTime + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82317326) + CStr(input_Bypass_Cyan))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readTime + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82395528) + CStr(input_Bypass_Black))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readTime + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82377512) + CStr(input_BypassMultipurpose_Magenta))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readTime + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82323044) + CStr(input_BypassMultipurpose_Yellow))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readTime + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82330087) + CStr(input_BypassMultipurpose_Cyan))
            _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readTime + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82330058) + CStr(input_BypassMultipurpose_Black))

            ' The supply readings have their own Try, so a failure here is logged and polling
            ' still goes on to the alerts and the inventory write.
            Try
                supplyDescription = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                supplyType = String.Empty
                Dim supplyColor As String = String.Empty
                ' The supply class and colour name come from fixed _dh values, not from the
                ' device.
                supplyClass = _dh.Toner
                Dim supplyMax As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Dim supplyCurrent As Integer = CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                ' The level is the value at position 14 divided by the value at position 13, times
                ' 100. For example, 30 and 120 give 30 / 120 = 0.25, and 0.25 times 100 is 25.
                ' Because "/" is floating-point division, the fraction survives until the
                ' multiply, and CInt then rounds half to even. If position 13 reads 0, the
                ' quotient is infinite or NaN, CInt throws OverflowException, and the catch below
                ' skips the detail row and SaveSupplyLevel.
                supplyLevel = CInt(CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                colorName = _dh.Color_Black

                ' The detail row adds the queue size and the supply fields after the usual prefix.
                ' supplyType and supplyColor are always empty at this point.
                _detailLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + readTime + ResourceStrings.GetString(82438990) + serialNumber + ResourceStrings.GetString(82438990) + CStr(queueSize) + ResourceStrings.GetString(82438990) + supplyDescription + ResourceStrings.GetString(82438990) + supplyType + ResourceStrings.GetString(82438990) + supplyColor + ResourceStrings.GetString(82438990) + supplyClass + ResourceStrings.GetString(82438990) + CStr(supplyLevel) + ResourceStrings.GetString(82438990) + colorName)

                ' This call runs only when every read and conversion in this block has succeeded.
                SaveSupplyLevel(_deviceName, _deviceSerial, readDate, sysName, modelName, serialNumber, supplyClass, colorName, supplyDescription, queueSize, supplyType, supplyLevel)

            Catch ex As Exception
                ' Each log entry has the same shape: a separator line, a timestamped heading, the
                ' timestamped exception message and a closing separator. GravaLogError then writes
                ' it out.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82326871))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

            ' Alerts are queried whatever the outcome of the supply block. Eventos also receives
            ' the serialNumber and queueSize read earlier, and both results are stored in members
            ' of the class.
            Alertas = GetDeviceAlerts(host, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, version, serialNumber, _deviceName, _deviceSerial, queueSize)

            Try

                ' The XML write comes first. If it throws, SaveInventoryReport is skipped,
                ' and both failures are logged as one entry.
                WriteXMLData(host, community, version, modelName, sysName, serialNumber, readTime)

                SaveInventoryReport(_deviceName, _deviceSerial, readTime, modelName, sysName, serialNumber, description, model, statusText, macAddress, systemLocation, host, upTime, extraField1, extraField2)

            Catch ex As Exception
                ' This entry uses its own heading string but the same separator and message layout
                ' as the supply error.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try

        Catch snmpError As SnmpException
            ' An SnmpException raised anywhere in the outer block lands here, so nothing after the
            ' failing step runs for this device. The host is logged along with the message so the
            ' failing device can be identified.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82326791))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + host)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + snmpError.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try

    End Sub

#End Region

End Class
