' Polls a printer over SNMP for one reading, turns the reply into counter totals and report lines,
' and hands them on for XML output and storage. Both methods follow the same path. They build
' agent parameters from the community and version word and send one Get request with a fixed OID
' list to UDP port 161. They read the reply bindings by position, add single-value queries through
' QueryValueInt, fill the shared _reportLines buffer, and then call WriteXMLData and
' SaveInventoryReport. The methods read _deviceName and _deviceSerial without setting them, so
' those must hold the current device before a call. SNMP failures are written to _errorLog and
' flushed with GravaLogError instead of being rethrown.
Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData

#Region "Data Gathering -> Events"

   ''' <summary>
   ''' Reads six values in one Get request and derives four totals from extra queries. It writes six
   ''' report lines and queries toner levels before the XML and storage calls.
   ''' </summary>
   Private Sub CollectPrinterData9(ByVal ipAddress As String, ByVal community As String, ByVal version As String, ByVal commit As Boolean)
      Try
         ' DeviceHomolog is reset to empty on every call, before any request is made.
         DeviceHomolog = String.Empty
         ' SNMP community name
         Dim commVarV1 As New OctetString(community)
         ' Define agent parameters class
         Dim aParamV1 As New AgentParameters(commVarV1)
         ' result is declared as Object, so later accesses such as result.Pdu.VbList are
         ' late-bound at run time, and the packet created in the Select below is replaced by
         ' whatever Request returns.
         Dim result As Object
         Dim jobPages As String
         Dim jobJobType As String
         Dim eventoClass As String
         Dim sysUptimeSamsungV1 As String
         ' statusCode and statusDescription are fixed resource values for every reading here, and
         ' they reach only SaveInventoryReport.
         Dim statusCode As String = ResourceStrings.GetString(82439336)
         Dim statusDescription As String = ResourceStrings.GetString(82439333)
         ' Both timestamps come from the local clock when the call starts, not from the device;
         ' sysUptimeStr goes into every report line and the storage call, while the ISO form goes
         ' only to QueryTonerLevels.
         Dim sysUptimeStr As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
         Dim sysUptimeISO8601 As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))
         ' Clearing the shared buffers makes the report hold only this device's lines; anything
         ' left from a previous call is discarded here.
         _reportLines.Clear()
         _detailLines.Clear()
         ' A version word matching none of the cases leaves Version unset here, and the request still goes
         ' out with whatever the AgentParameters already holds.
         Select Case (version.ToUpper().Trim())
            Case ResourceStrings.GetString(82414588)
               aParamV1.Version = SnmpVersion.Ver1
               result = New SnmpV1Packet
            Case ResourceStrings.GetString(82414568)
               aParamV1.Version = SnmpVersion.Ver2
               result = New SnmpV2Packet
            Case ResourceStrings.GetString(82414564)
               aParamV1.Version = SnmpVersion.Ver3
               result = New SnmpV3Packet
            Case Else
         End Select

         ' Construct target
         Dim ipa As New IpAddress(ipAddress)
         ' The agent is addressed on UDP port 161 with a 2000 ms timeout and one retry, following
         ' UdpTarget's address, port, timeout, retry constructor order.
         Dim target As New UdpTarget(ipa, 161, 2000, 1)
         ' Pdu class used for all requests
         Dim pdu As New Pdu(PduType.Get)
         ' Add values to variable binding collection
         pdu.VbList.Add(ResourceStrings.GetString(82386066))
         ' Reply bindings are read back by index below, so the order of these Add calls decides
         ' where each value lands: index 0 is the uptime-like value, 1 and 2 are the two counters,
         ' 3 is the job type code and 5 is the event class.
         pdu.VbList.Add(ResourceStrings.GetString(82439233))
         pdu.VbList.Add(ResourceStrings.GetString(82442456))
         pdu.VbList.Add(ResourceStrings.GetString(82442432))
         pdu.VbList.Add(ResourceStrings.GetString(82439498))
         pdu.VbList.Add(ResourceStrings.GetString(82390088))
         Try
            ' Request blocks until a reply arrives or the retry runs out; failures raised as
            ' SnmpException end up in the outer handler, skipping every step after this one.
            result = target.Request(pdu, aParamV1)
         Finally
            ' Close sits in Finally so the UDP socket is released even when Request throws.
            target.Close()
         End Try
         sysUptimeSamsungV1 = result.Pdu.VbList(0).Value.ToString()
         jobPages = ResourceStrings.GetString(82408263)
         Dim samsungCounterV1Toner As String = result.Pdu.VbList(1).Value.ToString()
         Dim samsungCounterV1 As String = result.Pdu.VbList(2).Value.ToString()
         result.Pdu.VbList(4).Value.ToString()
         jobJobType = String.Empty
         ' The job-type code maps to one of five fixed labels; any other code leaves jobJobType
         ' empty, and that empty value is still passed to SaveInventoryReport.
         Select Case (result.Pdu.VbList(3).Value.ToString())
            Case ResourceStrings.GetString(82437027)
               jobJobType = ResourceStrings.GetString(82436987)
            Case ResourceStrings.GetString(82437019)
               jobJobType = ResourceStrings.GetString(82436983)
            Case ResourceStrings.GetString(82437011)
               jobJobType = ResourceStrings.GetString(82436965)
            Case ResourceStrings.GetString(82437003)
               jobJobType = ResourceStrings.GetString(82436958)
            Case ResourceStrings.GetString(82436995)
               jobJobType = ResourceStrings.GetString(82436943)
            Case Else
         End Select

         ' The event class read here is repeated in every report line and is passed to the toner,
         ' XML and storage calls.
         eventoClass = result.Pdu.VbList(5).Value.ToString()

         Dim prtJobOriginatingUserName As String = String.Empty
         Dim prtJobDocumentName As String = String.Empty
         Dim statusFTP As String = String.Empty

         Dim totalSquawk As Int32 = 0
         ' Each QueryValueInt call is a separate request to the same device, made after the target
         ' above has been closed.
         Dim totalColor As Int32 = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82408471))
         Dim totalOriginal As Int32 = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82409131))
         Dim totalExtra As Int32 = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82409325))
         Dim totalOther As Int32 = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82408933)) + QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82409375))
         totalSquawk = totalColor + totalOriginal
         ' Example: totalColor 100 and totalOriginal 50 give totalSquawk 150; if the two summed
         ' values are 20 and 10, totalOther is 30 and totalBlack is 150 - 30 = 120.
         Dim totalBlack As Int32 = totalSquawk - totalOther

         ' Each line joins device name, serial, timestamp and event class with the same separator
         ' resource, then appends a per-counter label and the value; the six lines differ only in
         ' label and number.
         _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + sysUptimeStr + ResourceStrings.GetString(82438990) + eventoClass + ResourceStrings.GetString(82436922) + CStr(totalSquawk))
         _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + sysUptimeStr + ResourceStrings.GetString(82438990) + eventoClass + ResourceStrings.GetString(82437526) + CStr(totalColor))
         _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + sysUptimeStr + ResourceStrings.GetString(82438990) + eventoClass + ResourceStrings.GetString(82437538) + CStr(totalOriginal))
         _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + sysUptimeStr + ResourceStrings.GetString(82438990) + eventoClass + ResourceStrings.GetString(82380239) + CStr(totalOther))
         _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + sysUptimeStr + ResourceStrings.GetString(82438990) + eventoClass + ResourceStrings.GetString(82379870) + CStr(totalBlack))
         _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + sysUptimeStr + ResourceStrings.GetString(82438990) + eventoClass + ResourceStrings.GetString(82437485) + CStr(totalExtra))

         ' Toner levels are queried with the ISO timestamp, the toner and black-colour fields from
         ' _dh, and the device serial and event class gathered above.
         QueryTonerLevels(ipAddress, community, version, sysUptimeISO8601, totalSquawk, totalSquawk, ResourceStrings.GetString(82442369), ResourceStrings.GetString(82442339), ResourceStrings.GetString(82442309), _dh.Toner, _dh.Color_Black, sysUptimeSamsungV1, jobPages, _deviceSerial, eventoClass)

         ' XML is written before storage. If WriteXMLData throws, SaveInventoryReport is skipped for this
         ' reading and only the error log records it.
         Try
            WriteXMLData(ipAddress, community, version, jobPages, sysUptimeSamsungV1, eventoClass, sysUptimeStr)
            SaveInventoryReport(_deviceName, _deviceSerial, sysUptimeStr, jobPages, sysUptimeSamsungV1, eventoClass, statusFTP, samsungCounterV1, jobJobType, prtJobOriginatingUserName, prtJobDocumentName, ipAddress, samsungCounterV1Toner, statusCode, statusDescription)
         Catch ex As Exception
            ' The log block is framed by the same delimiter line before and after, and
            ' GravaLogError is called immediately, so each failure is flushed on its own.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
         End Try
      Catch e As SnmpException
         ' Only SnmpException is handled at this level; if QueryValueInt or QueryTonerLevels
         ' throws any other exception type, it leaves the method to the caller.
         _errorLog.Add(ResourceStrings.GetString(82438662))
         _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82392920))
         _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ipAddress)
         _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + e.Message)
         _errorLog.Add(ResourceStrings.GetString(82438662))
         GravaLogError()
      End Try
   End Sub

   ''' <summary>
   ''' Like CollectPrinterData9, but reads eight bindings, including a total counter and two
   ''' hex-encoded job strings. It splits the counters into seven report lines and collects alerts
   ''' and events before the XML and storage calls.
   ''' </summary>
   Private Sub CollectPrinterDataWithAlerts(ByVal ipAddress As String, ByVal community As String, ByVal version As String, ByVal commit As Boolean)
      Try
         ' SNMP community name
         Dim commVar As New OctetString(community)
         ' Define agent parameters class
         Dim aParam As New AgentParameters(commVar)
         Dim result As Object
         Dim jobPages As String
         Dim jobQueued As String
         Dim jobJobType As String
         Dim eventoClass As String
         ' This status pair comes from different resource entries than the pair in
         ' CollectPrinterData9, and it too reaches only SaveInventoryReport.
         Dim statusCode As String = ResourceStrings.GetString(82443000)
         Dim statusDescription As String = ResourceStrings.GetString(82437233)
         Dim sysUptimeStr As String = Format(DateTime.Now, ResourceStrings.GetString(82439080))
         Format(DateTime.Now, ResourceStrings.GetString(82413824))

         _reportLines.Clear()
         _detailLines.Clear()

         ' The version matching is the same as in CollectPrinterData9, and an unmatched word
         ' behaves as described there.
         Select Case (version.ToUpper().Trim())
            Case ResourceStrings.GetString(82414588)
               aParam.Version = SnmpVersion.Ver1
               result = New SnmpV1Packet
            Case ResourceStrings.GetString(82414568)
               aParam.Version = SnmpVersion.Ver2
               result = New SnmpV2Packet
            Case ResourceStrings.GetString(82414564)
               aParam.Version = SnmpVersion.Ver3
               result = New SnmpV3Packet
            Case Else
         End Select

         ' Construct target
         Dim ipa As New IpAddress(ipAddress)
         Dim target As New UdpTarget(ipa, 161, 2000, 1)
         ' Pdu class used for all requests
         Dim pdu As New Pdu(PduType.Get)
         ' Add values to variable binding collection
         pdu.VbList.Add(ResourceStrings.GetString(82401073))
         ' Of these eight OIDs, index 1 is read as the event class, 2 and 3 as the two counters, 4
         ' as the job type code, 5 as the total counter, and 6 and 7 as the document and user
         ' names.
         pdu.VbList.Add(ResourceStrings.GetString(82392063))
         pdu.VbList.Add(ResourceStrings.GetString(82391976))
         pdu.VbList.Add(ResourceStrings.GetString(82439209))
         pdu.VbList.Add(ResourceStrings.GetString(82436139))
         pdu.VbList.Add(ResourceStrings.GetString(82408234))
         pdu.VbList.Add(ResourceStrings.GetString(82436187))
         pdu.VbList.Add(ResourceStrings.GetString(82436163))
         ' Make SNMP request
         Try
            ' As above, any SnmpException from this request or from a timeout skips straight to
            ' the outer handler, after Finally closes the socket.
            result = target.Request(pdu, aParam)
         Finally
            target.Close()
         End Try

         jobPages = ResourceStrings.GetString(82408263)
         jobQueued = ResourceStrings.GetString(82413024)
         Dim statusFTP As String = String.Empty
         Dim samsungCounterV1 As String = result.Pdu.VbList(3).Value.ToString()
         Dim samsungCounterV1Toner As String = result.Pdu.VbList(2).Value.ToString()
         eventoClass = result.Pdu.VbList(1).Value.ToString()
         ' CInt throws InvalidCastException when the value is not numeric text; that is not an
         ' SnmpException, so it leaves this method.
         Dim totalCounter As Integer = CInt(result.Pdu.VbList(5).Value.ToString())
         ' Three marker substrings are stripped from the raw value before HexToString decodes it,
         ' and the user name on the next line gets the same three removals.
         Dim prtJobDocumentName As String = HexToString(result.Pdu.VbList(6).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))
         Dim prtJobOriginatingUserName As String = HexToString(result.Pdu.VbList(7).Value.ToString().Replace(ResourceStrings.GetString(82396542), String.Empty).Replace(ResourceStrings.GetString(82396521), String.Empty).Replace(ResourceStrings.GetString(82412121), String.Empty))

         jobJobType = String.Empty
         ' The job-type mapping is the same five-way lookup as in CollectPrinterData9, read here
         ' from index 4, and any unlisted code leaves the label empty.
         Select Case (result.Pdu.VbList(4).Value.ToString())
            Case ResourceStrings.GetString(82437027)
               jobJobType = ResourceStrings.GetString(82436987)
            Case ResourceStrings.GetString(82437019)
               jobJobType = ResourceStrings.GetString(82436983)
            Case ResourceStrings.GetString(82437011)
               jobJobType = ResourceStrings.GetString(82436965)
            Case ResourceStrings.GetString(82437003)
               jobJobType = ResourceStrings.GetString(82436958)
            Case ResourceStrings.GetString(82436995)
               jobJobType = ResourceStrings.GetString(82436943)
            Case Else
         End Select

         ' The line for the total counter is added before the extra queries run, so it stays first
         ' in _reportLines.
         _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + sysUptimeStr + ResourceStrings.GetString(82438990) + eventoClass + ResourceStrings.GetString(82436922) + CStr(totalCounter))

         Dim totalAll As Int32 = 0
         Dim totalGroup As Int32 = 0
         Dim totalOther As Int32 = 0
         Dim totalBlack As Int32 = 0
         Dim totalSquawk As Int32 = 0
         Dim totalExtra As Int32 = 0
         Dim totalExtra2 As Int32 = 0

         ' totalSquawk here sums the same two queries that CollectPrinterData9 keeps apart as
         ' totalColor and totalOriginal.
         totalSquawk = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82408471)) + QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82409131))
         ' Example: totalCounter 1000 and totalSquawk 300 give totalBlack 700; a totalSquawk
         ' larger than totalCounter produces a negative value, which is written as is.
         totalBlack = totalCounter - totalSquawk
         totalGroup = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82409081)) + QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82408883)) + QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82409047)) + QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82408997)) + QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82409459)) + QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82409409))
         totalOther = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82409375)) + QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82408933))
         ' Example: six group values summing to 40 plus a totalOther of 15 give totalAll 55.
         totalAll = totalOther + totalGroup
         totalExtra = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82409325))
         totalExtra2 = QueryValueInt(ipAddress, community, version, ResourceStrings.GetString(82409273))

         ' In this method the label that CollectPrinterData9 pairs with totalOther carries
         ' totalAll, and totalOther gets its own label two lines further down.
         _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + sysUptimeStr + ResourceStrings.GetString(82438990) + eventoClass + ResourceStrings.GetString(82443894) + CStr(totalSquawk))
         _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + sysUptimeStr + ResourceStrings.GetString(82438990) + eventoClass + ResourceStrings.GetString(82443870) + CStr(totalBlack))
         _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + sysUptimeStr + ResourceStrings.GetString(82438990) + eventoClass + ResourceStrings.GetString(82380239) + CStr(totalAll))
         _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + sysUptimeStr + ResourceStrings.GetString(82438990) + eventoClass + ResourceStrings.GetString(82380222) + CStr(totalOther))
         _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + sysUptimeStr + ResourceStrings.GetString(82438990) + eventoClass + ResourceStrings.GetString(82380196) + CStr(totalGroup))
         _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + sysUptimeStr + ResourceStrings.GetString(82438990) + eventoClass + ResourceStrings.GetString(82390642) + CStr(totalExtra2))
         _reportLines.Add(_deviceName + ResourceStrings.GetString(82438990) + _deviceSerial + ResourceStrings.GetString(82438990) + sysUptimeStr + ResourceStrings.GetString(82438990) + eventoClass + ResourceStrings.GetString(82437485) + CStr(totalExtra))

         ' Alertas and Eventos are overwritten on each call; the event query receives the event
         ' class, device identity and totalCounter read above.
         Alertas = GetDeviceAlerts(ipAddress, community, version)
         Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, version, eventoClass, _deviceName, _deviceSerial, totalCounter)

         Try
            ' In the argument position where CollectPrinterData9 passes its first binding value,
            ' this method passes jobQueued, both to WriteXMLData and to SaveInventoryReport.
            WriteXMLData(ipAddress, community, version, jobPages, jobQueued, eventoClass, sysUptimeStr)
            SaveInventoryReport(_deviceName, _deviceSerial, sysUptimeStr, jobPages, jobQueued, eventoClass, statusFTP, samsungCounterV1, jobJobType, prtJobOriginatingUserName, prtJobDocumentName, ipAddress, samsungCounterV1Toner, statusCode, statusDescription)
         Catch ex As Exception
            ' Unlike the matching block in CollectPrinterData9, this log entry also records the IP
            ' address of the device whose output failed.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82439651))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ipAddress)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
         End Try
      Catch e As SnmpException
         ' The SNMP failure block uses its own message resource, so log entries from the two
         ' methods can be told apart.
         _errorLog.Add(ResourceStrings.GetString(82438662))
         _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82405043))
         _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + ipAddress)
         _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) + ResourceStrings.GetString(82413964) + e.Message)
         _errorLog.Add(ResourceStrings.GetString(82438662))
         GravaLogError()
      End Try
   End Sub

#End Region

End Class
