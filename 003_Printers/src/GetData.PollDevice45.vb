' Polls one printer over SNMP with a single GET request, turns the replies into
' semicolon-separated report lines, and hands the results on to the supply-level, alert, XML and
' inventory routines. The request is built in a fixed order, and every later read picks values by
' their position in that order. _reportLines is cleared at the start, so it holds only this
' device's lines. SNMP failures are written to _errorLog, and so are failures while writing XML or
' saving the inventory.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports SnmpSharpNet
Imports System.ComponentModel
Imports TorneRo.Resources
Imports System.Net

Partial Public Class GetData



    Private Sub PollDevice45(ByVal ipAddress As String, ByVal community As String, ByVal version As String, ByVal flag As Boolean)
        'Acessar MIB da impressora e atribuir para o buffer

        Try

            ' DeviceHomolog is reset to "N" on every poll, before anything can fail.
            DeviceHomolog = "N"

            Dim request As Pdu
            ' result is typed Object, so the later result.Pdu reads are late-bound against
            ' whatever Request returns.
            Dim result As Object

            Dim agentParams As New AgentParameters(New OctetString(community))
            Dim levelOid As String = "1.3.6.1.2.1.43.11.1.1.9"
            Dim counterOid As String = "1.3.6.1.2.1.43.10.2.1.4"
            ' The timestamp is taken once, so every report line from this poll carries the same
            ' time.
            Dim timestamp As String = Format(DateTime.Now, "dd-MM-yyyy HH:mm:ss")
            _reportLines.Clear()


            ' The version is matched after trimming and upper-casing, so " snmpv2 " selects Ver2.
            ' Any other string leaves agentParams with its default version.
            Select Case version.ToUpper().Trim()
                Case "SNMPV1"
                    agentParams.Version = SnmpVersion.Ver1
                    result = New SnmpV1Packet()
                Case "SNMPV2"
                    agentParams.Version = SnmpVersion.Ver2
                    result = New SnmpV2Packet()
                Case "SNMPV3"
                    agentParams.Version = SnmpVersion.Ver3
                    result = New SnmpV3Packet()
            End Select

            ' The target uses port 161, a 2000 ms timeout and 1 retry.
            Dim target As New UdpTarget(New SnmpSharpNet.IpAddress(ipAddress), 161, 2000, 1)

            'Make SNMP request
            request = New Pdu(PduType.Get)
            ' Keep this order. Later code reads replies by index: 0 is description, 1 model, 2, 3,
            ' 5 and 6 are value2 to value6, 4 is status, and 7 to 10 are the counters.
            request.VbList.Add("1.3.6.1.2.1.1.1.0")
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.4.1")
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.6.1.1")
            request.VbList.Add("1.3.6.1.2.1.1.6.0")
            request.VbList.Add("1.3.6.1.2.1.25.3.5.1.1.1")
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.6.1.2")
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.6.1.3")
            request.VbList.Add("1.3.6.1.2.1.25.3.5.1.2.1")
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.6.1.6")
            request.VbList.Add("1.3.6.1.2.1.43.8.2.1.12.1.2")
            request.VbList.Add("1.3.6.1.2.1.43.5.1.1.10.1")
            request.VbList.Add("1.3.6.1.2.1.25.2.4.1.2.3.1")
            request.VbList.Add("1.3.6.1.2.1.25.3.5.1.2.2")
            request.VbList.Add("1.3.6.1.2.1.25.3.5.1.1.2")
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.1")
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.8.1.1")
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.8.1.2")
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.2")
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.3")
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.9.1.4")
            request.VbList.Add("1.3.6.1.2.1.25.3.3.1.2.1")
            request.VbList.Add("1.3.6.1.2.1.25.3.3.1.2.2")
            Try
                ' The Finally closes the UDP target even when Request throws.
                result = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try

            Dim PrinterStatus As String = String.Empty
            ' VbList indices follow the order the OIDs were added above, so index 4 is
            ' "1.3.6.1.2.1.25.3.5.1.1.1". Any reply other than "1" to "5" leaves PrinterStatus
            ' empty.
            Select Case result.Pdu.VbList(4).Value.ToString()
                Case "1"
                    PrinterStatus = "Other"
                Case "2"
                    PrinterStatus = "Unknown"
                Case "3"
                    PrinterStatus = "Idle"
                Case "4"
                    PrinterStatus = "Printing"
                Case "5"
                    PrinterStatus = "Warmup"
            End Select


            Dim totalValue As Integer
            Dim partialValue As Integer
            Dim differenceValue As Integer

            ' CInt needs numeric replies. Only SnmpException is caught below, so a conversion
            ' error leaves this method.
            totalValue = CInt(result.Pdu.VbList(7).Value.ToString())
            partialValue = CInt(result.Pdu.VbList(8).Value.ToString())

            ' Example: a total of 1500 and a partial of 400 give a difference of 1100.
            differenceValue = totalValue - partialValue

            Dim thirdValue As Integer = CInt(result.Pdu.VbList(9).Value.ToString())
            Dim fourthValue As Integer = CInt(result.Pdu.VbList(10).Value.ToString())


            Dim baseOid As String = "1.3.6.1.2.1.43.11.1.1.8.1.1"
            Dim description As String = result.Pdu.VbList(0).Value.ToString()
            Dim model As String = result.Pdu.VbList(1).Value.ToString()
            Dim value2 As String = result.Pdu.VbList(2).Value.ToString()
            Dim value3 As String = result.Pdu.VbList(3).Value.ToString()
            Dim value4 As String = result.Pdu.VbList(4).Value.ToString()
            Dim value5 As String = result.Pdu.VbList(5).Value.ToString()
            Dim value6 As String = result.Pdu.VbList(6).Value.ToString()


            ' Each line is name;serial;timestamp;model;value, and the first line always holds
            ' totalValue.
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timestamp & ";" & model & ";" & totalValue)


            ' The match ignores case. For "TONNER" the partial value comes before the difference.
            ' For any other name the difference comes first.
            If _deviceName.ToUpper().Equals("TONNER") = True Then
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timestamp & ";" & model & ";" & partialValue)
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timestamp & ";" & model & ";" & differenceValue)
            Else
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timestamp & ";" & model & ";" & differenceValue)
                _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timestamp & ";" & model & ";" & partialValue)
            End If

            ' Lines four and five hold the third and fourth counters, so each successful poll adds
            ' five lines.
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timestamp & ";" & model & ";" & _
                   thirdValue)
            _reportLines.Add(_deviceName & ";" & _deviceSerial & ";" & timestamp & ";" & model & ";" & _
                   fourthValue)

            ' ReadSupplyLevels receives the same partialValue that was written to the report
            ' above.
            ReadSupplyLevels(ipAddress, community, version, partialValue)

            Alertas = GetDeviceAlerts(ipAddress, community, version)

            ' This call gets its own result from the _deviceEvents object, separate from the
            ' GetDeviceAlerts call just above. totalValue is passed along with the identity
            ' fields.
            Eventos = _deviceEvents.GetDeviceAlerts(ipAddress, community, version, model, _deviceName, _deviceSerial, totalValue)

            ' The inner Try keeps output errors local. If WriteXMLData throws, SaveInventoryReport
            ' is skipped, but Alertas and Eventos are already set.
            Try
                WriteXMLData(ipAddress, community, version, baseOid, description, model, timestamp)
                ' baseOid, levelOid and counterOid go along with the collected values and
                ' PrinterStatus. PrinterStatus may be empty.
                SaveInventoryReport(_deviceName, _deviceSerial, timestamp, baseOid, description, model, value2, value4, PrinterStatus, value5, value6, ipAddress, value3, levelOid, counterOid)
            Catch ex As Exception
                ' Log entries are framed by blank lines and stamped with the current time, then
                ' GravaLogError is called.
                _errorLog.Add("")
                _errorLog.Add(Format(DateTime.Now, "dd-MM-yyyy HH:mm:ss") & " - Error e.Message: ")
                _errorLog.Add(Format(DateTime.Now, "dd-MM-yyyy HH:mm:ss") & " - Error: " & ex.Message)
                _errorLog.Add("")
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' SNMP Exception

            _errorLog.Add("")
            ' SNMP failures from the request or reply handling are logged with the device address,
            ' so a failed device can be identified.
            _errorLog.Add(Format(DateTime.Now, "dd-MM-yyyy HH:mm:ss") & " - SNMP Error: ")
            _errorLog.Add(Format(DateTime.Now, "dd-MM-yyyy HH:mm:ss") & " - Error: " & ipAddress)
            _errorLog.Add(Format(DateTime.Now, "dd-MM-yyyy HH:mm:ss") & " - Error: " & ex.Message)
            _errorLog.Add("")
            GravaLogError()
        End Try

    End Sub


End Class
