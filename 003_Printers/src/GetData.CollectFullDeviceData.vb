' Polls one device over SNMP and turns its replies into report lines, an XML write, an inventory
' record and alert and event lists, using three variants that differ in which values they query,
' which fixed model code and label they pass on, and how many lines they build. Each variant first
' clears the shared _reportLines list. It then sends one two-value Get request, whose reply
' supplies the identification text shown on every line, and fetches each counter with its own
' QueryValueInt call. The results go to QueryPrinterCountersWithFallback, WriteXMLData and
' SaveInventoryReport in that order. Every variant reads _deviceName and _deviceSerial, so those
' must already describe the device at host, and failures are appended to the shared _errorLog list
' before GravaLogError is called.
Imports SnmpSharpNet

Partial Public Class GetData

    ''' <summary>
    ''' Reads one device's identification value and six counters, then builds eight report lines
    ''' (nine for one named device). It then stores the black toner level, writes the XML and local
    ''' reading, and collects alerts and events.
    ''' </summary>
    Private Sub CollectFullDeviceData(ByVal host As String, ByVal community As String, ByVal versionText As String)
        ' The outer Try catches only SnmpException, so any other exception type raised outside the
        ' inner Try goes to the caller with nothing logged, such as a failed late-bound lookup or
        ' an integer overflow under default checking.
        Try
            Dim responseValue, dateText As String
            Dim totalPages As Integer
            Dim agentParams As AgentParameters
            Dim packet As Object
            Dim requestPdu As Pdu
            Dim modelCode As String
            Dim secondCounter As Integer
            Dim versionKey As String
            Dim firstCounter, firstDiff, thirdCounter As Integer
            Dim statusCode As String
            Dim communityString As New OctetString(community)
            agentParams = New AgentParameters(communityString)
            ' Both labels are used only as the last two arguments of SaveInventoryReport, and this
            ' variant's total label differs from the one the other two variants pass.
            Dim counterLabel As String = ResourceStrings.GetString(82443000)
            Dim totalLabel As String = ResourceStrings.GetString(82439333)
            ' The timestamp is taken once, so every report line and the XML write carry the same
            ' value, while the error log entries below format a fresh Date.Now when they are
            ' written.
            dateText = Format(Date.Now, ResourceStrings.GetString(82439080))
            ' Clearing first keeps lines from an earlier device out of this device's report, and
            ' if the Get request fails the list is left empty.
            _reportLines.Clear()
            ' Upper-casing and trimming make the match ignore letter case and surrounding spaces
            ' in the configured version text.
            versionKey = versionText.ToUpper().Trim()
            ' When no case matches, agentParams keeps the version its constructor set and packet
            ' stays Nothing until the Request result replaces it.
            Select Case versionKey
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet()
            End Select
            Dim address As New IpAddress(host)
            ' The request goes to UDP port 161 with a 2000 ms timeout and one retry.
            Dim target As New UdpTarget(address, 161, 2000, 1)
            requestPdu = New Pdu(PduType.Get)
            ' Both values travel in one Get, and only the second binding of the reply feeds
            ' responseValue below.
            requestPdu.VbList.Add(ResourceStrings.GetString(82386066))
            requestPdu.VbList.Add(ResourceStrings.GetString(82390088))
            Try
                ' Finally closes the target even when Request throws, and that exception then
                ' reaches the outer Catch if it is an SnmpException.
                packet = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try
            ' modelCode is a fixed value per collector, not read from the device. It is passed to
            ' the toner reading and to both written readings.
            modelCode = ResourceStrings.GetString(82388226)
            ' Because packet is declared as Object, the three property reads are resolved at run
            ' time; the middle one passes index 1, so the second binding of the reply is used, and
            ' its text is repeated on every report line.
            responseValue = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Each counter is fetched by a separate QueryValueInt call with the same host,
            ' community and version, so a device that stops answering partway gives values from
            ' different moments.
            totalPages = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82387596))
            firstCounter = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82388094))
            ' Example: a totalPages of 12000 and a firstCounter of 9500 give 2500. Nothing clamps
            ' the result, so a first counter above the total is reported as a negative
            ' value.
            firstDiff = totalPages - firstCounter
            secondCounter = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82388052))
            thirdCounter = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82387831))
            ' Example: a secondCounter of 800 and a thirdCounter of 300 give 500, and like
            ' firstDiff the result is not clamped at zero.
            Dim secondDiff As Integer = secondCounter - thirdCounter
            ' The two extra counters are written to the report in reverse order, B before A.
            Dim extraCounterA As Integer = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82387648))
            Dim extraCounterB As Integer = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82388726))
            ' statusCode is a fixed value, not taken from the reply, and is passed to both the XML
            ' write and the inventory record.
            statusCode = ResourceStrings.GetString(82390056)
            ' String.Equals here is an exact, case-sensitive comparison, so only that precise name
            ' adds a line, and the added line comes first with its own label and totalPages.
            If _deviceName.Equals(ResourceStrings.GetString(82382441)) Then
                ' Every line has the same layout: name, serial, date and responseValue joined by
                ' one separator, then a label and the number, so a totalPages of 12000 makes the
                ' line end with the label followed by 12000.
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & responseValue & ResourceStrings.GetString(82443833) & totalPages)
            End If
            ' These eight lines are always added in this order: total, first counter, first
            ' difference, second counter, third counter, second difference, extra B, extra A.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & responseValue & ResourceStrings.GetString(82436922) & totalPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & responseValue & ResourceStrings.GetString(82443894) & firstCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & responseValue & ResourceStrings.GetString(82443870) & firstDiff)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & responseValue & ResourceStrings.GetString(82380239) & secondCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & responseValue & ResourceStrings.GetString(82380222) & thirdCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & responseValue & ResourceStrings.GetString(82380196) & secondDiff)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & responseValue & ResourceStrings.GetString(82390642) & extraCounterB)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & responseValue & ResourceStrings.GetString(82437485) & extraCounterA)
            ' This call is outside the inner Try, but it traces its own failures, so the XML write,
            ' the local insert and the alerts still run.
            QueryPrinterCountersWithFallback(host, community, versionText, modelCode, responseValue, totalPages, firstDiff)
            ' The inner Try logs a failure of the XML write or the inventory insert and still lets
            ' the two alert collections below run.
            Try
                WriteXMLData(host, community, versionText, statusCode, modelCode, responseValue, dateText)
                ' Apart from the device fields, date, status, model and responseValue, the call
                ' passes host in the twelfth position, two labels last and empty strings in every
                ' other position.
                SaveInventoryReport(_deviceName, _deviceSerial, dateText, statusCode, modelCode, responseValue, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, host, String.Empty, counterLabel, totalLabel)
            Catch ex As Exception
                ' Each log block is framed by the same delimiter entry at its start and end, and
                ' GravaLogError is called once after the block is complete.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
            ' Alertas and Eventos are replaced on every successful pass, and the device event
            ' collector also receives totalPages and the identification text.
            Alertas = GetDeviceAlerts(host, community, versionText)
            Eventos = _deviceEvents.GetDeviceAlerts(host, community, versionText, responseValue, _deviceName, _deviceSerial, totalPages)
        Catch snmpEx As SnmpException
            ' An SNMP failure anywhere outside the inner Try, including the first Get, ends up
            ' here, and the block logs the host so the failing device can be found.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same steps as CollectFullDeviceData but builds five report lines, passes a
    ''' different model code and total label, asks the Get request for a different second value, and
    ''' reads different counter identifiers with no third counter or second difference.
    ''' </summary>
    Private Sub CollectDeviceData4(ByVal host As String, ByVal community As String, ByVal versionText As String)
        Try
            Dim responseValue, dateText As String
            Dim totalPages As Integer
            Dim agentParams As AgentParameters
            Dim packet As Object
            Dim requestPdu As Pdu
            Dim modelCode, versionKey As String
            Dim firstCounter, firstDiff, secondCounter As Integer
            Dim statusCode As String
            Dim communityString As New OctetString(community)
            agentParams = New AgentParameters(communityString)
            Dim counterLabel As String = ResourceStrings.GetString(82443000)
            Dim totalLabel As String = ResourceStrings.GetString(82437233)
            dateText = Format(Date.Now, ResourceStrings.GetString(82439080))
            _reportLines.Clear()
            versionKey = versionText.ToUpper().Trim()
            Select Case versionKey
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet()
            End Select
            Dim address As New IpAddress(host)
            Dim target As New UdpTarget(address, 161, 2000, 1)
            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82386066))
            ' This second binding differs from the full variant's, so responseValue here comes
            ' from a different value on the device.
            requestPdu.VbList.Add(ResourceStrings.GetString(82387172))
            Try
                packet = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try
            ' Each variant passes its own fixed model code, which reaches the counter fallback and
            ' both written readings.
            modelCode = ResourceStrings.GetString(82388687)
            responseValue = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' These three identifiers differ from the ones the full variant and
            ' CollectDeviceDataAlt read, so the total, first and second counters come from other
            ' values on the device.
            totalPages = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82387072))
            firstCounter = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82390916))
            ' Example: a totalPages of 5000 and a firstCounter of 5200 give -200, since nothing
            ' clamps the difference.
            firstDiff = totalPages - firstCounter
            secondCounter = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82387870))
            Dim extraCounter As Integer = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82387648))
            statusCode = ResourceStrings.GetString(82390056)
            ' The five lines come in this order: total, first counter, first difference, second
            ' counter, extra counter, and no name-dependent extra line is added.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & responseValue & ResourceStrings.GetString(82436922) & totalPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & responseValue & ResourceStrings.GetString(82443894) & firstCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & responseValue & ResourceStrings.GetString(82443870) & firstDiff)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & responseValue & ResourceStrings.GetString(82380239) & secondCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & responseValue & ResourceStrings.GetString(82437485) & extraCounter)
            ' It runs outside the inner Try, so an SnmpException from it skips the XML write, the
            ' inventory insert and both alert collections.
            QueryPrinterCountersWithFallback(host, community, versionText, modelCode, responseValue, totalPages, firstDiff)
            Try
                WriteXMLData(host, community, versionText, statusCode, modelCode, responseValue, dateText)
                SaveInventoryReport(_deviceName, _deviceSerial, dateText, statusCode, modelCode, responseValue, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, host, String.Empty, counterLabel, totalLabel)
                ' Unlike the full variant, both alert collections sit inside the inner Try, so a
                ' failing XML write or inventory insert skips them and Alertas and Eventos keep
                ' whatever they held before.
                Alertas = GetDeviceAlerts(host, community, versionText)
                Eventos = _deviceEvents.GetDeviceAlerts(host, community, versionText, responseValue, _deviceName, _deviceSerial, totalPages)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch snmpEx As SnmpException
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

    ''' <summary>
    ''' Matches CollectDeviceData4 step for step, including the Get request and the labels, but
    ''' passes its own model code and reads the total, first and second counters from the same
    ''' identifiers as the full variant.
    ''' </summary>
    Private Sub CollectDeviceDataAlt(ByVal host As String, ByVal community As String, ByVal versionText As String)
        Try
            Dim responseValue, dateText As String
            Dim totalPages As Integer
            Dim agentParams As AgentParameters
            Dim packet As Object
            Dim requestPdu As Pdu
            Dim modelCode, versionKey As String
            Dim firstCounter, firstDiff, secondCounter As Integer
            Dim statusCode As String
            Dim communityString As New OctetString(community)
            agentParams = New AgentParameters(communityString)
            Dim counterLabel As String = ResourceStrings.GetString(82443000)
            Dim totalLabel As String = ResourceStrings.GetString(82437233)
            dateText = Format(Date.Now, ResourceStrings.GetString(82439080))
            _reportLines.Clear()
            versionKey = versionText.ToUpper().Trim()
            Select Case versionKey
                Case ResourceStrings.GetString(82414588)
                    agentParams.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet()
                Case ResourceStrings.GetString(82414568)
                    agentParams.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet()
                Case ResourceStrings.GetString(82414564)
                    agentParams.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet()
            End Select
            Dim address As New IpAddress(host)
            Dim target As New UdpTarget(address, 161, 2000, 1)
            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82386066))
            ' This is the same second binding CollectDeviceData4 requests, so responseValue comes
            ' from the same device value in both variants.
            requestPdu.VbList.Add(ResourceStrings.GetString(82387172))
            Try
                packet = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try
            ' Only this model code separates what this variant writes from CollectDeviceData4 when
            ' both read equal counters.
            modelCode = ResourceStrings.GetString(82382955)
            responseValue = CallByName(CallByName(CallByName(packet, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' These identifiers and the extra counter match the first ones CollectFullDeviceData
            ' reads, so the same device gives the same numbers here.
            totalPages = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82387596))
            firstCounter = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82388094))
            ' Example: a totalPages of 12000 and a firstCounter of 9500 give 2500, matching the
            ' full variant for the same device.
            firstDiff = totalPages - firstCounter
            secondCounter = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82388052))
            Dim extraCounter As Integer = QueryValueInt(host, community, versionText, ResourceStrings.GetString(82387648))
            statusCode = ResourceStrings.GetString(82390056)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & responseValue & ResourceStrings.GetString(82436922) & totalPages)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & responseValue & ResourceStrings.GetString(82443894) & firstCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & responseValue & ResourceStrings.GetString(82443870) & firstDiff)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & responseValue & ResourceStrings.GetString(82380239) & secondCounter)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & responseValue & ResourceStrings.GetString(82437485) & extraCounter)
            ' The counter fallback receives totalPages and firstDiff, the same pair the other two
            ' variants pass.
            QueryPrinterCountersWithFallback(host, community, versionText, modelCode, responseValue, totalPages, firstDiff)
            Try
                WriteXMLData(host, community, versionText, statusCode, modelCode, responseValue, dateText)
                SaveInventoryReport(_deviceName, _deviceSerial, dateText, statusCode, modelCode, responseValue, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, host, String.Empty, counterLabel, totalLabel)
                ' As in CollectDeviceData4, a failure in the two writes above skips both alert
                ' collections.
                Alertas = GetDeviceAlerts(host, community, versionText)
                Eventos = _deviceEvents.GetDeviceAlerts(host, community, versionText, responseValue, _deviceName, _deviceSerial, totalPages)
            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch snmpEx As SnmpException
            ' Logged the same way as the other two variants, so entries from all three cannot be
            ' told apart by their text alone.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82390052))
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & host)
            _errorLog.Add(Format(Date.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & snmpEx.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))
            GravaLogError()
        End Try
    End Sub

End Class
