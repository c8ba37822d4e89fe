' Polls one printer over SNMP with a single Get request for nine OIDs and turns the reply into
' model, serial, name, counters and a supply level. It adds a report line, then passes the same
' identity and timestamp to the sheet-counter, supplies or detail, XML and inventory writers, and
' finally to the alert and event readers. The method shares class state: _reportLines and
' _detailLines are emptied first, _deviceName and _deviceSerial identify the device, and errors
' collect in _errorLog until GravaLogError writes them.
Imports SnmpSharpNet

Partial Public Class GetData

#Region " Variables "


#End Region

    Private Sub QueryDeviceCounters2(ByVal ipaddress As String, ByVal community As String, ByVal versao As String)

        ' DeviceHomolog is set before the Try and changes to its second value only when the whole
        ' poll completes, so after an SnmpException it keeps this first value.
        DeviceHomolog = ResourceStrings.GetString(82437252)
        Try
            Dim _oReply As Object
            Dim _pdu As Pdu
            Dim strPrinter_model As String
            Dim strPrinter_serial As String
            Dim agent As AgentParameters

            Dim octetOid As New OctetString(community)
            agent = New AgentParameters(octetOid)

            Dim _getTotalAcumulated As String = ResourceStrings.GetString(82439336)
            Dim _getTotalPrinted As String = ResourceStrings.GetString(82439333)

            Dim _currentBlack As String
            Dim _currentColor As String

            Dim strCurrTime As String = Format(Date.Now, "yyyy-MM-dd HH:mm:ss")

            ' Clearing the shared lists first keeps lines from a previously polled device out of
            ' this device's output.
            _reportLines.Clear()
            _detailLines.Clear()

            ' The version text is upper-cased and trimmed, so " v2c" matches. For any other value
            ' no case runs and the agent version is not set here. The packet created in each case
            ' is replaced by the result of Request.
            Dim snmpver = versao.ToUpper.Trim
            Select Case snmpver
                Case "V1"
                    agent.Version = SnmpVersion.Ver1
                    _oReply = New SnmpV1Packet()
                Case "V2C"
                    agent.Version = SnmpVersion.Ver2
                    _oReply = New SnmpV2Packet()
                Case "V3"
                    agent.Version = SnmpVersion.Ver3
                    _oReply = New SnmpV3Packet()

            End Select


            Dim peer As New SnmpSharpNet.IpAddress(ipaddress)
            ' The arguments are port 161, a 2000 ms timeout and one retry.
            Dim target As New UdpTarget(CType(peer, System.Net.IPAddress), 161, 2000, 1)
            _pdu = New Pdu(PduType.Get)
            ' The replies are read back by position 0 to 8, so adding or reordering OIDs here
            ' means changing every VbList index below.
            _pdu.VbList.Add(ResourceStrings.GetString(82433742))
            _pdu.VbList.Add(ResourceStrings.GetString(82439309))
            _pdu.VbList.Add(ResourceStrings.GetString(82439279))
            _pdu.VbList.Add(ResourceStrings.GetString(82436187))
            _pdu.VbList.Add(ResourceStrings.GetString(82439233))
            _pdu.VbList.Add(ResourceStrings.GetString(82436163))
            _pdu.VbList.Add(ResourceStrings.GetString(82442456))
            _pdu.VbList.Add(ResourceStrings.GetString(82439498))
            _pdu.VbList.Add(ResourceStrings.GetString(82436139))

            ' Finally closes the UDP socket even when Request throws. An SnmpException then goes
            ' to the outer Catch and skips all later steps.
            Try
                _oReply = target.Request(_pdu, agent)
            Finally
                target.Close()
            End Try

            ' Reply positions: 0 is the model, 1 the serial, 2 the name read from the device, 4
            ' the black value and 6 the color value.
            strPrinter_model = _oReply.Pdu.VbList(0).Value.ToString()
            strPrinter_serial = _oReply.Pdu.VbList(1).Value.ToString()
            Dim deviceName As String = _oReply.Pdu.VbList(2).Value.ToString()
            _currentBlack = _oReply.Pdu.VbList(4).Value.ToString()
            _currentColor = _oReply.Pdu.VbList(6).Value.ToString()

            Dim printedColor As String
            Dim printedMono As String
            printedColor = String.Empty
            printedMono = String.Empty

            ' If the value is numeric text, CInt normalises it, so "12345" stays "12345".
            ' Otherwise the "Octet String: " prefix is removed and the rest is decoded as hex.
            Try
                printedColor = CInt(_oReply.Pdu.VbList(3).Value.ToString).ToString
            Catch
                printedColor = HexToString(_oReply.Pdu.VbList(3).Value.ToString.Replace("Octet String: ", String.Empty))
            End Try
            Try
                printedMono = CInt(_oReply.Pdu.VbList(5).Value.ToString).ToString
            Catch
                printedMono = HexToString(_oReply.Pdu.VbList(5).Value.ToString.Replace("Octet String: ", String.Empty))
            End Try

            ' Unlike positions 3 and 5, this total has no hex fallback.
            Dim totalCount As Integer = CInt(_oReply.Pdu.VbList(7).Value.ToString)

            Dim _nivel As String = String.Empty
            Dim _status As String = _oReply.Pdu.VbList(8).Value.ToString
            ' Status codes "01" to "04" map to level names. Any code that is not listed leaves
            ' _nivel empty.
            Select Case _status
                Case "03"
                    _nivel = "LOW"
                Case "02"
                    _nivel = "NORMAL"
                Case "04"
                    _nivel = "EMPTY"
                Case "01"
                    _nivel = "WASTE FULL"
                Case ResourceStrings.GetString(82436995)
                    _nivel = ResourceStrings.GetString(82436943)
            End Select


            Dim KDrum As String = "303"

            ' Fields are separated by "$", and the printer serial and totalCount are joined by ";". It
            ' uses the _deviceName field, not the name read from the device.
            _reportLines.Add(_deviceName & "$" & _deviceSerial & "$" & strCurrTime & "$" & strPrinter_serial & ";" & CStr(totalCount))

            LexmarkGetCounters_sheets(ipaddress, versao, community, _deviceName, _deviceSerial, strCurrTime, strPrinter_serial)

            ' This is an exact, case-sensitive match on the stored device name. It chooses the
            ' detailed poll instead of the supplies query.
            If _deviceName.Equals("BR-5440C") Then
                PollPrinterDetailed(ipaddress, community, versao)
            Else

                QuerySupplies(ipaddress, community, versao)
            End If
            ' A failure in either writer is logged with timestamped lines between blank
            ' separators, and polling still continues to alerts and events.
            Try
                WriteXMLData(ipaddress, community, versao, KDrum, strPrinter_model, strPrinter_serial, strCurrTime)
                SaveInventoryReport(_deviceName, _deviceSerial, strCurrTime, KDrum, strPrinter_model, strPrinter_serial, deviceName, _currentColor, _nivel, printedMono, printedColor, ipaddress, _currentBlack, _getTotalAcumulated, _getTotalPrinted)


            Catch ex As Exception
                _errorLog.Add("")
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & "Error on function Ricoh_GetData_Snmp:")
                _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & ": " & ex.Message())
                _errorLog.Add("")
                GravaLogError()
            End Try


            Alertas = GetDeviceAlerts(ipaddress, community, versao)

            ' The event reader gets the SNMP serial and totalCount along with the stored identity.
            Eventos = _deviceEvents.GetDeviceAlerts(ipaddress, community, versao, strPrinter_serial, _deviceName, _deviceSerial, totalCount)
            DeviceHomolog = ResourceStrings.GetString(82433038)
        Catch ex As SnmpException
            _errorLog.Add("")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & "Error on function GetData_Snmp:")
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & ": " & ipaddress)
            _errorLog.Add(Format(Date.Now, "yyyy-MM-dd HH:mm:ss") & ": " & ex.Message())
            _errorLog.Add("")
            GravaLogError()

        End Try
    End Sub


End Class
