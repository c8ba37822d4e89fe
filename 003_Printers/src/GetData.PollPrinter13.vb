' Polls one network printer over SNMP and turns the replies into report lines, supply records,
' alerts and inventory output. A single Get request asks for fifteen values, which are read back
' by position from the response through late-bound calls, and nine more counters come from
' separate QueryValueInt calls. The results fill the shared _reportLines and _detailLines lists,
' which are cleared at the start of each poll. They are then passed in order to SaveSupplyLevel,
' the two alert readers, WriteXMLData and SaveInventoryReport. Failures go to _errorLog and are
' flushed by GravaLogError, with separate handlers for the supply step, the output step and SNMP
' errors.
Imports SnmpSharpNet
Partial Public Class GetData
    ''' <summary>
    ''' Takes the printer address as text, which is parsed into an IpAddress below, and takes the
    ''' community and version name that are also forwarded unchanged to every QueryValueInt and
    ''' alert call.
    ''' </summary>
    Private Sub PollPrinter13(ByVal address As String, ByVal community As String, ByVal versionName As String, ByVal extended As Boolean)
		Try
			Dim response As Object
			Dim request As Pdu
			Dim statusText As String
			Dim timeText As String
			Dim stateText As String
			Dim stateCode As String
			Dim agentParams As SnmpSharpNet.AgentParameters
			Dim counterValue As Integer
			Dim modelText As String
			Dim deviceType As String
			Dim supplyText As String
			Dim emptyText As String
			Dim tonerName As String
            Dim tonerPercent As Integer
            Dim colorName As String
            Dim oct As New OctetString(community)
            ' The community string becomes the credential of the agent parameters, and the Select
            ' below then sets their SNMP version.
            agentParams = New AgentParameters(oct)
            Dim serial As String = ResourceStrings.GetString(82439336)
            Dim model As String = ResourceStrings.GetString(82437233)
            ' Taken once, so every report line, detail line and saved record from this poll
            ' carries the same time, while the error log lines format DateTime.Now again when they
            ' are written.
            timeText = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim dateStamp As String
            ' A second formatting of the same moment, passed only to SaveSupplyLevel.
            dateStamp = Format(DateTime.Now, ResourceStrings.GetString(82413824))
            ' Both lists are emptied here, so after the call they hold only this device's lines.
            _reportLines.Clear()
            _detailLines.Clear()
			' The name is uppercased and trimmed before matching, so case and surrounding spaces
			' do not matter. If no case matches, Version keeps whatever AgentParameters was
			' constructed with.
			Select Case versionName.ToUpper.Trim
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
            Dim targetAddress As New IpAddress(address)
            ' Uses the standard SNMP port 161, a 2000 ms timeout and one retry.
            Dim target As New UdpTarget(targetAddress, 161, 2000, 1)
            request = New Pdu(PduType.Get)
            ' The order of these Adds fixes the positions 0 to 14 read back from the response
            ' below, so inserting, removing or reordering an entry shifts every index that
            ' follows.
            request.VbList.Add(ResourceStrings.GetString(82412720))
            request.VbList.Add(ResourceStrings.GetString(82326636))
            request.VbList.Add(ResourceStrings.GetString(82439209))
            request.VbList.Add(ResourceStrings.GetString(82436139))
            request.VbList.Add(ResourceStrings.GetString(82392063))
            request.VbList.Add(ResourceStrings.GetString(82329601))
            request.VbList.Add(ResourceStrings.GetString(82397990))
            request.VbList.Add(ResourceStrings.GetString(82439233))
            ' Positions 8 through 11 are added with the same resource key, so the same OID is
            ' requested four times, and the counter and reading9 to reading11 are read from these
            ' four slots.
            request.VbList.Add(ResourceStrings.GetString(82327039))
            request.VbList.Add(ResourceStrings.GetString(82327039))
            request.VbList.Add(ResourceStrings.GetString(82327039))
            request.VbList.Add(ResourceStrings.GetString(82327039))
            request.VbList.Add(ResourceStrings.GetString(82439468))
            request.VbList.Add(ResourceStrings.GetString(82439425))
            request.VbList.Add(ResourceStrings.GetString(82439906))
            Try
                ' The Finally closes the target even when Request throws, and an SnmpException
                ' from here goes straight to the outer handler.
                response = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try
			' Each of these chains reads a property of the response, then an indexed property at
			' the given position, then a property of that entry, and converts the result with
			' ToString. Position 0 gives the model text.
			modelText = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            deviceType = ResourceStrings.GetString(82326873)
			Dim serialText As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString()
			Dim versionText As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString()
			stateText = String.Empty
			' The code read from position 3 is mapped to one of five texts. Any other code leaves
			' stateText as the empty string set just above.
			stateCode = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString()
			Select Case stateCode
                Case ResourceStrings.GetString(82437027)
                    stateText = ResourceStrings.GetString(82436987)
                Case ResourceStrings.GetString(82437019)
                    stateText = ResourceStrings.GetString(82436983)
                Case ResourceStrings.GetString(82437011)
                    stateText = ResourceStrings.GetString(82436965)
                Case ResourceStrings.GetString(82437003)
                    stateText = ResourceStrings.GetString(82436958)
                Case ResourceStrings.GetString(82436995)
                    stateText = ResourceStrings.GetString(82436943)
            End Select
            statusText = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            Dim stateValue As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString()
            ' Every occurrence of one resource string is removed from the value at position 6
            ' before HexToString converts it. The toner text at position 7 is handled the same
            ' way.
            Dim displayText As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim tonerText As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString().Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' CInt on the text throws if the value is not numeric. This happens outside the inner
            ' handlers, and the outer handler catches only SnmpException, so such an exception
            ' leaves the method.
            counterValue = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 8), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim reading9 As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 9), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim reading10 As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 10), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            Dim reading11 As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 11), ResourceStrings.GetString(82414521), CallType.Get).ToString())
            ' Each report line is the device name, serial, time and status joined by the same
            ' separator resource string, followed by a label resource string and the value. For
            ' example, with name A, serial B, time T, status S and counter 1234, the line reads A,
            ' sep, B, sep, T, sep, S, label, 1234.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeText & ResourceStrings.GetString(82438990) & statusText & ResourceStrings.GetString(82436922) & counterValue)
            ' Each call is its own query with the same address, community and version, so these
            ' nine counters cost nine extra round trips after the main request.
            Dim count1 As Integer = QueryValueInt(address, community, versionName, ResourceStrings.GetString(82332384))
            Dim count2 As Integer = QueryValueInt(address, community, versionName, ResourceStrings.GetString(82332620))
            Dim count3 As Integer = QueryValueInt(address, community, versionName, ResourceStrings.GetString(82332660))
            Dim count4 As Integer = QueryValueInt(address, community, versionName, ResourceStrings.GetString(82332580))
            Dim count5 As Integer = QueryValueInt(address, community, versionName, ResourceStrings.GetString(82332540))
            Dim count6 As Integer = QueryValueInt(address, community, versionName, ResourceStrings.GetString(82332500))
            Dim count7 As Integer = QueryValueInt(address, community, versionName, ResourceStrings.GetString(82332460))
            Dim count8 As Integer = QueryValueInt(address, community, versionName, ResourceStrings.GetString(82332420))
            Dim count9 As Integer = QueryValueInt(address, community, versionName, ResourceStrings.GetString(82332892))

            ' Uses the same prefix as the first report line, with a different label for each
            ' counter, and adds nine lines in count1 to count9 order after the main counter line.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeText & ResourceStrings.GetString(82438990) & statusText & ResourceStrings.GetString(82379870) & count1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeText & ResourceStrings.GetString(82438990) & statusText & ResourceStrings.GetString(82395569) & count2)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeText & ResourceStrings.GetString(82438990) & statusText & ResourceStrings.GetString(82392937) & count3)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeText & ResourceStrings.GetString(82438990) & statusText & ResourceStrings.GetString(82332721) & count4)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeText & ResourceStrings.GetString(82438990) & statusText & ResourceStrings.GetString(82395528) & count5)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeText & ResourceStrings.GetString(82438990) & statusText & ResourceStrings.GetString(82377512) & count6)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeText & ResourceStrings.GetString(82438990) & statusText & ResourceStrings.GetString(82323044) & count7)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeText & ResourceStrings.GetString(82438990) & statusText & ResourceStrings.GetString(82330087) & count8)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeText & ResourceStrings.GetString(82438990) & statusText & ResourceStrings.GetString(82330058) & count9)
            ' A failure anywhere in this block skips the detail line and SaveSupplyLevel,
            ' including a bad value at positions 12 to 14, a failed conversion or a failure inside
            ' the save. The failure is logged and polling continues with the alerts.
            Try
                supplyText = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 12), ResourceStrings.GetString(82414521), CallType.Get).ToString()
                emptyText = String.Empty
                Dim supplyDescription As String = String.Empty
                tonerName = _dh.Toner
                Dim levelValue As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                Dim capacityValue As Integer = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString())
                ' The percentage is level (position 14) divided by capacity (position 13) times
                ' 100. Because / yields a Double, 300 of 600 gives 50, 1 of 3 gives 33.33 which
                ' CInt makes 33, and 1 of 8 gives 12.5 which CInt rounds to the even value 12. A
                ' capacity of 0 gives a non-finite Double that CInt rejects with an exception,
                ' which the handler below catches.
                tonerPercent = CInt(CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 14), ResourceStrings.GetString(82414521), CallType.Get).ToString()) / CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 13), ResourceStrings.GetString(82414521), CallType.Get).ToString()) * 100)
                colorName = _dh.Color_Black
                ' The detail line adds the counter, supply text, empty text, an empty description,
                ' toner name, percentage and colour to the report prefix, joined by the same
                ' separator.
                _detailLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & timeText & ResourceStrings.GetString(82438990) & statusText & ResourceStrings.GetString(82438990) & counterValue & ResourceStrings.GetString(82438990) & supplyText & ResourceStrings.GetString(82438990) & emptyText & ResourceStrings.GetString(82438990) & supplyDescription & ResourceStrings.GetString(82438990) & tonerName & ResourceStrings.GetString(82438990) & tonerPercent & ResourceStrings.GetString(82438990) & colorName)
                ' Unlike the report lines, the saved supply record gets dateStamp rather than
                ' timeText.
                SaveSupplyLevel(_deviceName, _deviceSerial, dateStamp, modelText, deviceType, statusText, tonerName, colorName, supplyText, counterValue, emptyText, tonerPercent)

            Catch ex As Exception
                ' Each error entry is framed by the same resource line before and after, with two
                ' timestamped lines between them: a fixed message, then the exception message.
                ' GravaLogError then writes the log.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82326871))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
			' Runs whether or not the supply block succeeded, and uses the status and counter from
			' the main request.
			Alertas = GetDeviceAlerts(address, community, versionName)
            Eventos = _deviceEvents.GetDeviceAlerts(address, community, versionName, statusText, _deviceName, _deviceSerial, counterValue)
            ' Both writes share one Try, so if WriteXMLData throws, SaveInventoryReport is skipped
            ' for this poll.
            Try
                ' Receives the device type and model read earlier, along with the connection
                ' settings, so it can run its own queries.
                WriteXMLData(address, community, versionName, deviceType, modelText, statusText, timeText)
                ' Receives the serial and model resource values set at the start, along with the
                ' state, version, display and toner texts read from positions 1 to 7.
                SaveInventoryReport(_deviceName, _deviceSerial, timeText, deviceType, modelText, statusText, stateValue, versionText, stateText, displayText, tonerText, address, serialText, serial, model)

            Catch ex As Exception
                _errorLog.Add(ResourceStrings.GetString(82438662))
                ' Uses a different fixed message from the supply handler, so the log shows which
                ' step failed.
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))
                GravaLogError()
            End Try
        Catch ex As SnmpSharpNet.SnmpException
			' Only SnmpSharpNet's SnmpException lands here, from the request or any call above
			' that raises it. Unlike the other handlers, this one also logs the target address.
			_errorLog.Add(ResourceStrings.GetString(82438662))
			_errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82326791))
			_errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
			_errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
			_errorLog.Add(ResourceStrings.GetString(82438662))
			GravaLogError()
		End Try
    End Sub
End Class
