' Polls one SNMP device, turns selected values from its reply into a report line, alert lists and
' saved XML and inventory records, and logs any failure. The method builds agent parameters for
' the SNMP version named in versionText, sends a single Get request, and reads the reply through
' late-bound property calls. The cleared _reportLines and _detailLines fields are shared with the
' rest of the class. A second error handler covers the writing steps, so a failed write is logged
' separately from a failed SNMP exchange.
Imports SnmpSharpNet

Partial Public Class GetData

    Private Sub PollDevice6(ByVal address As String, ByVal community As String, ByVal versionText As String)

        Try

            Dim response As Object
            Dim requestPdu As Pdu
            Dim statusText As String
            Dim deviceStatus As String
            Dim agentParams As AgentParameters

            Dim alertText As String
            Dim dateText As String
            Dim firstValue As String
            Dim fixedValue As String
            Dim counter As Integer

            ' The community text is wrapped in an OctetString because AgentParameters takes that
            ' type rather than a plain string.
            Dim communityString As New OctetString(community)
            agentParams = New AgentParameters(communityString)

            Dim extraText1 As String = ResourceStrings.GetString(82443000)
            Dim extraText2 As String = ResourceStrings.GetString(82437233)
            dateText = Format(DateTime.Now, ResourceStrings.GetString(82439080))
            Dim thirdValue As String = Format(DateTime.Now, ResourceStrings.GetString(82413824))

            ' Both lists are emptied first so lines from a previous poll never mix into this one.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The version text is upper-cased and trimmed before matching. If it matches none of
            ' the three cases, agentParams keeps its default version; response is replaced by the
            ' request result anyway.
            Select Case versionText.ToUpper.Trim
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

            Dim agentAddress As New IpAddress(address)
            ' This targets port 161 with a 2000 ms timeout and one retry.
            Dim target As New UdpTarget(CType(agentAddress, System.Net.IPAddress), 161, 2000, 1)

            ' One Get PDU carries every binding, so all values arrive in one round trip. The code
            ' below reads eight positions, 0 to 7, from the response.
            requestPdu = New Pdu(PduType.Get)
            requestPdu.VbList.Add(ResourceStrings.GetString(82412720))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439233))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439209))
            requestPdu.VbList.Add(ResourceStrings.GetString(82436139))
            requestPdu.VbList.Add(ResourceStrings.GetString(82336028))
            requestPdu.VbList.Add(ResourceStrings.GetString(82397990))
            requestPdu.VbList.Add(ResourceStrings.GetString(82398015))
            requestPdu.VbList.Add(ResourceStrings.GetString(82439498))

            ' Finally closes the UDP target even when Request throws. An SnmpException from here
            ' goes to the outer handler, and the steps after this block are skipped.
            Try
                response = target.Request(requestPdu, agentParams)
            Finally
                target.Close()
            End Try

            ' Each value is read by passing response through three late-bound property lookups
            ' whose names come from ResourceStrings, with the middle lookup indexed by position.
            ' The result is then converted with ToString.
            firstValue = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 0), ResourceStrings.GetString(82414521), CallType.Get).ToString
            fixedValue = ResourceStrings.GetString(82433320)
            Dim secondValue As String = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 1), ResourceStrings.GetString(82414521), CallType.Get).ToString
            thirdValue = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 2), ResourceStrings.GetString(82414521), CallType.Get).ToString
            statusText = String.Empty

            deviceStatus = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 3), ResourceStrings.GetString(82414521), CallType.Get).ToString

            ' This maps the raw status value to display text. A value matching none of the five
            ' cases leaves statusText empty, and SaveInventoryReport receives it that way.
            Select Case deviceStatus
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

            alertText = CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 4), ResourceStrings.GetString(82414521), CallType.Get).ToString

            Dim emptyValue As String = String.Empty
            ' A substring taken from ResourceStrings is stripped before HexToString is called.
            ' Positions 5 and 6 go through the same steps.
            Dim hexValue1 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 5), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            Dim hexValue2 As String = HexToString(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 6), ResourceStrings.GetString(82414521), CallType.Get).ToString.Replace(ResourceStrings.GetString(82412121), String.Empty))
            ' CInt throws on a non-numeric value. That exception is not an SnmpException, so
            ' neither handler in this method catches it.
            counter = CInt(CallByName(CallByName(CallByName(response, ResourceStrings.GetString(82414544), CallType.Get), ResourceStrings.GetString(82414538), CallType.Get, 7), ResourceStrings.GetString(82414521), CallType.Get).ToString)

            ' The report line joins device name, serial, date and alert text with one separator
            ' string, then appends another string and the counter.
            _reportLines.Add(Me._deviceName & ResourceStrings.GetString(82438990) & Me._deviceSerial & ResourceStrings.GetString(82438990) & dateText & ResourceStrings.GetString(82438990) & alertText & ResourceStrings.GetString(82436922) & CStr(counter))

            ' Both alert lookups run outside the inner Try. Only an SnmpException from them is
            ' caught, by the outer handler.
            Alertas = GetDeviceAlerts(address, community, versionText)

            Eventos = _deviceEvents.GetDeviceAlerts(address, community, versionText, alertText, _deviceName, _deviceSerial, counter)

            Try

                ' This inner Try keeps a failed write separate from SNMP errors. The device was
                ' reached, so the handler logs a different message.
                WriteXMLData(address, community, versionText, fixedValue, firstValue, alertText, dateText)

                SaveInventoryReport(Me._deviceName, Me._deviceSerial, dateText, fixedValue, firstValue, alertText, emptyValue, thirdValue, statusText, hexValue1, hexValue2, address, secondValue, extraText1, extraText2)

            Catch ex As Exception

                ' A marker line opens and closes the block. The timestamped lines in between
                ' record the message, the address and the exception text, and GravaLogError then
                ' writes them out.
                _errorLog.Add(ResourceStrings.GetString(82438662))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82439651))
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
                _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
                _errorLog.Add(ResourceStrings.GetString(82438662))

                GravaLogError()

            End Try

        Catch ex As SnmpException

            ' This uses the same block layout as the write-failure handler, but with a different
            ' message, so SNMP failures can be told apart in the log.
            _errorLog.Add(ResourceStrings.GetString(82438662))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82335860))
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & address)
            _errorLog.Add(Format(DateTime.Now, ResourceStrings.GetString(82439080)) & ResourceStrings.GetString(82413964) & ex.Message)
            _errorLog.Add(ResourceStrings.GetString(82438662))

            GravaLogError()

        End Try

    End Sub

End Class
