' Polls one printer over SNMP and turns the reply into inventory report lines. QueryDevice19 sends
' one GET carrying a fixed list of OIDs and reads the answers back by position. It fetches a few
' extra values through QueryValueInt and appends labelled lines to the shared _reportLines buffer,
' using _deviceName and _deviceSerial from class state. The same connection details then go to
' ReadSupplyLevels, GetDeviceAlerts and _deviceEvents before WriteXMLData and SaveInventoryReport
' persist the results. SNMP exceptions are traced and swallowed, and persistence errors are
' written to _errorLog.
Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData

    'DeviceHomolog - Indica se foi possível comunicação com o dispositivo ou não

    Private Sub QueryDevice19(ip As String, read As String, version As String, includeClass As Boolean)
        ' The outer Try catches only SnmpException, such as a request timeout. Any other exception
        ' leaves the method to the caller, for example a non-numeric reply converted to Integer
        ' below, or an index read past the end of the reply list.
        Try
            _logger.TraceLog("ExecuteComand", "Entry")
            ' DeviceHomolog is set to "DeviceOK" before any network traffic. Nothing in this
            ' method sets it to another value, even when the request fails.
            DeviceHomolog = "DeviceOK"

            ' The read string is wrapped as an OctetString and becomes the credential held by
            ' AgentParameters for every request made here.
            Dim oid As OctetString = New OctetString(read)

            Dim param As AgentParameters = New AgentParameters(oid)

            ' These fixed labels are only passed to SaveInventoryReport. They are never set on param.
            Dim authStr As String = "SHA"
            Dim prvStr As String = "AES256"

            Dim myDeviceVersion As String = Format(Date.Now, "g")
            Dim myDeviceDateTime As String = Format(Date.Now, ResourceStrings.GetString(82413824))

            ' Both buffers are shared fields. Clearing them first means a previous device's lines
            ' never reach the report built for this one.
            _reportLines.Clear()
            _detailLines.Clear()

            ' First let's decide which snmp version to use
            Dim packet As Object
            ' The version is trimmed and uppercased, so " v2 " selects Ver2. A value other than
            ' V1, V2 or V3 matches no branch and leaves param.Version as the AgentParameters
            ' constructor set it.
            Select Case version.ToUpper.Trim
                Case "V1"
                    param.Version = SnmpVersion.Ver1
                    packet = New SnmpV1Packet()
                Case "V2"
                    param.Version = SnmpVersion.Ver2
                    packet = New SnmpV2Packet()
                Case "V3"
                    param.Version = SnmpVersion.Ver3
                    packet = New SnmpV3Packet()
            End Select

            ' Create target that will be queried
            Dim target As IpAddress = New IpAddress(ip)

            ' Setup target
            Dim peer As UdpTarget = New UdpTarget(target, 161, 2000, 1)
            ' Create a request packet
            Dim requestPdu As Pdu = New Pdu(PduType.Get)

            ' Add a sysDescr variable binding to the request
            requestPdu.VbList.Add("1.3.6.1.2.1.1.1.0")  'sysDescription
            ' Bindings are read back by index, so the order of these Add calls fixes which value
            ' each VbList(n) below receives. Index 0 is the first Add, index 3 is the fourth, and
            ' so on. Inserting, removing or reordering a line shifts every later index.
            requestPdu.VbList.Add("1.3.6.1.4.1.253.8.53.13.1.1.3.1.3.1")  'prtIdentificationModel
            requestPdu.VbList.Add("1.3.6.1.4.1.253.8.53.13.1.1.3.1.3.1")  'prtIdentificationModel
            requestPdu.VbList.Add("1.3.6.1.4.1.253.8.53.13.1.1.3.1.6.1")  'prtIdentificationOEM - Event
            requestPdu.VbList.Add("1.3.6.1.2.1.43.5.1.1.16.1")  'prtGeneralPrinterName - Event
            requestPdu.VbList.Add("1.3.6.1.2.1.43.15.1.1.4.1.1")  'prtAlertDescription
            requestPdu.VbList.Add("1.3.6.1.2.1.43.15.1.1.5.1.1")  'prtAlertCode
            requestPdu.VbList.Add("1.3.6.1.2.1.43.15.1.1.6.1.1")  'prtAlertSeverityLevel
            requestPdu.VbList.Add("1.3.6.1.2.1.43.15.1.1.3.1.1")  'prtAlertTrainingLevel
            requestPdu.VbList.Add("1.3.6.1.2.1.43.16.5.1.2.1.1")  'prtConsoleDescription
            requestPdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.10") 'prtMarkerSuppliesLevel
            requestPdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.16") 'prtMarkerSuppliesLevel16
            requestPdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.17") 'prtMarkerSuppliesLevel17
            requestPdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.3")  'prtMarkerSuppliesLevel3
            requestPdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.4")  'prtMarkerSuppliesLevel4
            requestPdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.5")  'prtMarkerSuppliesLevel5
            requestPdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.6.1.2")  'prtMarkerSuppliesDescription - Event
            requestPdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.8.1.2")  'prtMarkerSuppliesMaxCapacity
            requestPdu.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.6")  'prtMarkerSuppliesLevel6 - Event

            Try
                ' Close sits in Finally, so the UDP socket is released even when Request throws.
                ' The reply replaces whatever packet the version Select created.
                packet = peer.Request(requestPdu, param)
            Finally
                peer.Close()
            End Try

            _logger.TraceLog("ExecuteComand", "Received")

            Dim deviceInfo As String = ResourceStrings.GetString(82364652)
            Dim callerName As String = "ExecuteComand"
            ' packet is declared As Object, so packet.Pdu.VbList is resolved at run time through
            ' late binding. A member-name mistake here only fails when the line runs.
            Dim sysDescr As String = packet.Pdu.VbList(0).Value.ToString
            _logger.TraceLog("ExecuteComand", ResourceStrings.GetString(82437027))
            Dim prtIdentificationOEM As String = packet.Pdu.VbList(3).Value.ToString
            _logger.TraceLog("ExecuteComand", ResourceStrings.GetString(82437019))
            Dim prtGeneralPrinterName As String = packet.Pdu.VbList(4).Value.ToString
            _logger.TraceLog("ExecuteComand", ResourceStrings.GetString(82437011))
            ' Spaces are stripped so the value reaches HexToString as one continuous run; for
            ' example "41 42" becomes "4142".
            Dim prtAlertDescription5 As String = HexToString(packet.Pdu.VbList(5).Value.ToString.Replace(" ", String.Empty))
            _logger.TraceLog("ExecuteComand", ResourceStrings.GetString(82437003))
            Dim prtAlertDescription6 As String = HexToString(packet.Pdu.VbList(6).Value.ToString.Replace(" ", String.Empty))
            _logger.TraceLog("ExecuteComand", ResourceStrings.GetString(82436995))
            ' Semicolons and commas both act as separators, so "a;b,c" becomes {"a","b","c"}.
            ' Element (1) is read in SaveInventoryReport, and a value with no separator makes that call
            ' fail inside the inner Try.
            Dim prtAlertDescription As String() = packet.Pdu.VbList(8).Value.ToString.Replace(";"c, ","c).Split(","c)
            _logger.TraceLog("ExecuteComand", "prtAlertDescription - " & prtAlertDescription.Count)


            _logger.TraceLog("ExecuteComand", ResourceStrings.GetString(82379703))
            ' Each of these assignments converts the value's text to Integer implicitly. Text such
            ' as "12" converts, but non-numeric text throws an exception that is not an
            ' SnmpException, so the outer Catch does not handle it.
            Dim prtAlertCode As Integer = packet.Pdu.VbList(9).Value.ToString 'prtAlertCode
            _logger.TraceLog("ExecuteComand", ResourceStrings.GetString(82437027))
            Dim prtAlertSeverityLevel As Integer = packet.Pdu.VbList(10).Value.ToString 'prtAlertSeverityLevel
            _logger.TraceLog("ExecuteComand", ResourceStrings.GetString(82437019))
            Dim prtAlertTrainingLevel As Integer = packet.Pdu.VbList(11).Value.ToString 'prtAlertTrainingLevel
            _logger.TraceLog("ExecuteComand", ResourceStrings.GetString(82437011))
            Dim prtAlertGroup As Integer = packet.Pdu.VbList(12).Value.ToString 'prtAlertGroup
            _logger.TraceLog("ExecuteComand", ResourceStrings.GetString(82437003))
            Dim prtAlertGroupIndex As Integer = packet.Pdu.VbList(13).Value.ToString 'prtAlertGroupIndex
            _logger.TraceLog("ExecuteComand", ResourceStrings.GetString(82436995))
            Dim prtAlertLocation As Integer = packet.Pdu.VbList(14).Value.ToString 'prtAlertLocation
            _logger.TraceLog("ExecuteComand", "prtAlertCode")
            ' The derived values combine the raw integers. With group 3, group index 5, code 20,
            ' severity 7 and training level 9: prtAlertTime = 8, prtAlertCodeTime = 20 - 8 = 12,
            ' prtAlertLocation1 = 7 - 3 = 4 and prtAlertLocation2 = 9 - 5 = 4.
            Dim prtAlertTime As Integer = prtAlertGroupIndex + prtAlertGroup
            Dim prtAlertTimes As Integer = packet.Pdu.VbList(15).Value.ToString 'prtAlertTime
            Dim prtAlertCodeTime As Integer = prtAlertCode - prtAlertTime
            Dim prtAlertLocation1 As Integer = prtAlertSeverityLevel - prtAlertGroup
            Dim prtAlertLocation2 As Integer = prtAlertTrainingLevel - prtAlertGroupIndex
            Dim prtConsoleDescription As Integer
            ' This value does not come from the batched reply. QueryValueInt is called with the
            ' same address, read string and version.
            prtConsoleDescription = QueryValueInt(ip, read, version, "1.3.6.1.2.1.43.16.5.1.2.1.1") 'prtConsoleDescription


            ' These three integers appear in the report only when the device-name check at the
            ' Tratado block below matches.
            Dim prtAlertDescriptionTratado14 As Integer = QueryValueInt(ip, read, version, ResourceStrings.GetString(82365938))
            Dim prtAlertLocationTratado As Integer = QueryValueInt(ip, read, version, ResourceStrings.GetString(82365852))
            Dim prtAlertDescriptionTratado15 As Integer = QueryValueInt(ip, read, version, ResourceStrings.GetString(82365889))
            Dim prtConsoleDescriptionTratado As Integer = 0

            _logger.TraceLog("ExecuteComand", "sysDescr")
            ' For one specific device name, prtConsoleDescription is replaced by the sum of two
            ' further QueryValueInt results, and the console value is kept separately in
            ' prtConsoleDescriptionTratado.
            If _deviceName.Equals(ResourceStrings.GetString(82406358)) Then
                prtConsoleDescriptionTratado = QueryValueInt(ip, read, version, "1.3.6.1.2.1.43.16.5.1.2.1.1")
                prtConsoleDescription = QueryValueInt(ip, read, version, ResourceStrings.GetString(82369499)) + QueryValueInt(ip, read, version, ResourceStrings.GetString(82369449))
            End If

            'Get SNMP Version from device, and select between SNMP parameters
            Dim securityLevel As String = packet.Pdu.VbList(7).Value.ToString
            Select Case securityLevel
                Case ResourceStrings.GetString(82437027)
                Case ResourceStrings.GetString(82437019)
                Case ResourceStrings.GetString(82437011)
                Case ResourceStrings.GetString(82437003)
                Case ResourceStrings.GetString(82436995)
            End Select


            ' Every report line starts with the device name, serial, timestamp and sysDescr,
            ' joined by the same resource separator. The label comes directly after sysDescr and
            ' ends in ";" before the value, for example "...sysDescr" & "prtAlertCode;" & 20.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDeviceVersion & ResourceStrings.GetString(82438990) & sysDescr & "prtAlertCode;" & prtAlertCode)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDeviceVersion & ResourceStrings.GetString(82438990) & sysDescr & "prtAlertSeverityLevel;" & prtAlertSeverityLevel)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDeviceVersion & ResourceStrings.GetString(82438990) & sysDescr & "prtAlertTrainingLevel;" & prtAlertTrainingLevel)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDeviceVersion & ResourceStrings.GetString(82438990) & sysDescr & "prtAlertGroup;" & prtAlertGroup)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDeviceVersion & ResourceStrings.GetString(82438990) & sysDescr & "prtAlertGroupIndex;" & prtAlertGroupIndex)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDeviceVersion & ResourceStrings.GetString(82438990) & sysDescr & "prtAlertDescription5;" & prtAlertTime)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDeviceVersion & ResourceStrings.GetString(82438990) & sysDescr & ResourceStrings.GetString(82379870) & prtAlertCodeTime)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDeviceVersion & ResourceStrings.GetString(82438990) & sysDescr & "prtAlertLocation;" & prtAlertLocation1)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDeviceVersion & ResourceStrings.GetString(82438990) & sysDescr & "prtAlertLocation1;" & prtAlertLocation2)

            ' These three extra lines are written only when _deviceName equals this resource
            ' string. The other lines are written for every device.
            If _deviceName.Equals(ResourceStrings.GetString(82369415)) Then
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDeviceVersion & ResourceStrings.GetString(82438990) & sysDescr & "prtAlertDescriptionTratado14;" & prtAlertDescriptionTratado14)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDeviceVersion & ResourceStrings.GetString(82438990) & sysDescr & "prtAlertDescriptionTratado15;" & prtAlertDescriptionTratado15)
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDeviceVersion & ResourceStrings.GetString(82438990) & sysDescr & "prtAlertTrainingLevel2;" & prtAlertLocationTratado)
            End If

            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDeviceVersion & ResourceStrings.GetString(82438990) & sysDescr & "prtAlertLocation2;" & prtAlertLocation)
            ' The value on this line is computed inline: with code 20 and location 6, the line
            ' ends in 14.
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDeviceVersion & ResourceStrings.GetString(82438990) & sysDescr & ResourceStrings.GetString(82437538) & (prtAlertCode - prtAlertLocation))
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDeviceVersion & ResourceStrings.GetString(82438990) & sysDescr & ResourceStrings.GetString(82381431) & prtAlertTimes)
            _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDeviceVersion & ResourceStrings.GetString(82438990) & sysDescr & "prtConsoleDescription5;" & prtConsoleDescription)

            ' This uses the same device-name check as the earlier console query.
            ' prtConsoleDescriptionTratado is 0 unless that branch ran, and it is reported only in
            ' that same case.
            If _deviceName.Equals(ResourceStrings.GetString(82406358)) Then
                _reportLines.Add(_deviceName & ResourceStrings.GetString(82438990) & _deviceSerial & ResourceStrings.GetString(82438990) & myDeviceVersion & ResourceStrings.GetString(82438990) & sysDescr & ResourceStrings.GetString(82369335) & prtConsoleDescriptionTratado)
            End If

            _logger.TraceLog("ExecuteComand", ResourceStrings.GetString(82379655))

            ' The follow-up readers run after the report lines are built and outside the inner
            ' Try. An SnmpException from any of them ends the method through the outer Catch,
            ' before WriteXMLData and SaveInventoryReport run.
            ReadSupplyLevels(ip, read, version, sysDescr, callerName, prtAlertTrainingLevel, prtAlertCode)

            ' Alertas and Eventos are filled from two different GetDeviceAlerts methods. The
            ' second belongs to _deviceEvents and also receives sysDescr, the device identity and
            ' prtAlertCode.
            Alertas = GetDeviceAlerts(ip, read, version)

            Eventos = _deviceEvents.GetDeviceAlerts(ip, read, version, sysDescr, _deviceName, _deviceSerial, prtAlertCode)

            ' Failures in either persistence step are caught here and written as a framed block to
            ' _errorLog, and GravaLogError is called. The method then returns normally, so the
            ' caller cannot tell that nothing was saved.
            Try
                'Attempt to write the data to XML files to read afterwards
                WriteXMLData(ip, read, version, deviceInfo, callerName, sysDescr, myDeviceVersion)

                'Attempt to call the comand to get many values and write to databases
                SaveInventoryReport(_deviceName, _deviceSerial, myDeviceVersion, deviceInfo, callerName, sysDescr, prtAlertDescription(1), prtGeneralPrinterName, String.Empty, prtAlertDescription5, prtAlertDescription6, ip, prtIdentificationOEM, authStr, prvStr)

            Catch ex As Exception
                ' The two separator lines frame the timestamped routine name and exception
                ' message, so each failure shows as its own block in the log.
                _errorLog.Add("=============================================")
                _errorLog.Add(Format(Date.Now, "g") & " - Erro na rotina ExecuteMultiplesComand")
                _errorLog.Add(Format(Date.Now, "g") & " - " & ex.Message)
                _errorLog.Add("=============================================")
                GravaLogError()
            End Try

        Catch err As SnmpException
            ' SNMP errors are only traced. The cleared report buffers stay empty or partly filled,
            ' and nothing is rethrown.
            _logger.TraceLog("ExecuteComand", "Erro de SNMP - " & err.Message)
        End Try
    End Sub


End Class
