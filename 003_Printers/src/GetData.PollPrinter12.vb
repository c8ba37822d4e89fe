' Polls one printer over SNMP, turns the answers into report rows and supply detail rows, and
' passes them to the class's save, alert and XML routines. PollPrinter12 first sends a single GET
' with fifteen OIDs and reads the answers by position. It then makes separate QueryValueInt calls
' for more counters. It fills the shared _reportLines and _detailLines lists, which it clears at
' the start, and reads _deviceName and _deviceSerial, which must already be set for the device.
' Failures in the supply step or the save step are logged to _errorLog and the poll goes on, while
' an SnmpException raised outside those steps ends the poll with its own log block.
Imports System
Imports System.Collections
Imports System.Data.SqlClient
Imports System.Management
Imports System.ServiceProcess
Imports TorneRo.Resources.Library
Imports SnmpSharpNet

Partial Public Class GetData
    Private Sub PollPrinter12(address As String, community As String, version As String, flag As [Boolean])
        Try


            Dim deviceId As String
            Dim response As Object
            Dim currentDate As String
            Dim request As Pdu

            Dim alertName As String
            Dim alertCode As String

            Dim agentParams As AgentParameters

            Dim blackCartridge As Int32

            Dim deviceModel As String
            Dim deviceType As String
            Dim versionText As String
            Dim supplyDescription As String
            Dim supplyColorName As String
            Dim supplyType As String
            Dim supplyPercent As Int32
            Dim supplyColor As String
            Dim communityString As New OctetString(community)
            agentParams = New AgentParameters(communityString)
            ' These strings equal the OIDs added at positions 2 and 3 and are passed on to
            ' SaveInventoryReport. Keep the two in step.
            Dim trayNameOid As String = "1.3.6.1.2.1.43.10.2.1.6.1"
            Dim trayStatusOid As String = "1.3.6.1.2.1.43.10.2.1.5.1"
            Dim currentTime As String

            ' One timestamp is read and split into a date and a time, so every row from this poll
            ' carries the same moment even across the slower follow-up queries.
            Dim readNow As DateTime = DateTime.Now
            currentDate = Format(readNow, "yyyy/MM/dd")
            currentTime = Format(readNow, "HH:mm:ss")

            ' Both lists are shared with the rest of the class, and clearing them here keeps rows
            ' from a previous device out of this poll's output.
            _reportLines.Clear()
            _detailLines.Clear()


            ' Trimming and upper-casing let input such as " v2c " match. The packet created in
            ' each branch is replaced by the result of target.Request below.
            versionText = version.ToUpper.Trim
            Select Case versionText
                Case "V1"
                    agentParams.Version = SnmpVersion.Ver1
                    response = New SnmpV1Packet()


                Case "V2C"
                    agentParams.Version = SnmpVersion.Ver2
                    response = New SnmpV2Packet()


                Case "V3"
                    agentParams.Version = SnmpVersion.Ver3
                    response = New SnmpV3Packet()
            End Select
            Dim agentAddress As New IpAddress(address)
            ' SnmpSharpNet's UdpTarget takes the port, a timeout in milliseconds and a retry
            ' count, so the agent gets 2 seconds on UDP port 161 and one retry.
            Dim target As New UdpTarget(agentAddress, 161, 2000, 1)
            request = New SnmpSharpNet.Pdu(PduType.Get)

            ' Answers are read back by index in this same order, 0 through 14, so inserting,
            ' removing or reordering an OID shifts every VbList(n) read below.
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.1")
            request.VbList.Add("1.3.6.1.2.1.43.8.2.1.10")
            request.VbList.Add("1.3.6.1.2.1.43.10.2.1.6.1")
            request.VbList.Add("1.3.6.1.2.1.43.10.2.1.5.1")
            request.VbList.Add("1.3.6.1.2.1.43.8.2.1.12")
            request.VbList.Add("1.3.6.1.2.1.25.3.5.1.1.1")
            request.VbList.Add("1.3.6.1.2.1.25.3.2.1.3.1")

            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.8")
            request.VbList.Add("1.3.6.1.2.1.43.11.1.1.9")
            request.VbList.Add(ResourceStrings.GetString(82326999))
            request.VbList.Add(ResourceStrings.GetString(82326957))
            request.VbList.Add(ResourceStrings.GetString(82326915))
            request.VbList.Add(ResourceStrings.GetString(82439468))
            request.VbList.Add(ResourceStrings.GetString(82439425))
            request.VbList.Add(ResourceStrings.GetString(82439906))
            Try
                ' The Finally closes the UDP socket whether or not the request throws. An
                ' SnmpException raised here goes straight to the outer handler.
                response = target.Request(request, agentParams)
            Finally
                target.Close()
            End Try

            ' response is declared as Object, so Pdu and VbList are resolved by late binding at
            ' run time.
            deviceModel = response.Pdu.VbList(0).Value.ToString()
            deviceType = ResourceStrings.GetString(82326873)
            Dim value1 As String
            value1 = response.Pdu.VbList(1).Value.ToString()
            Dim value2 As String
            value2 = response.Pdu.VbList(2).Value.ToString()
            alertName = String.Empty
            alertCode = response.Pdu.VbList(3).Value.ToString()
            ' The alert value is compared as exact OID text. Any other value leaves alertName
            ' empty, and that empty name still goes to SaveInventoryReport.
            Select Case alertCode

                Case "1.3.6.1.2.1.43.8.4.1.1"
                    alertName = "HardwareError"

                Case "1.3.6.1.2.1.43.8.4.1.2"
                    alertName = "GeneralError"

                Case "1.3.6.1.2.1.43.8.4.1.3"
                    alertName = "TemperatureError"

                Case "1.3.6.1.2.1.43.8.4.1.4"
                    alertName = "VoltageError"

                Case "1.3.6.1.2.1.43.8.4.1.5"
                    alertName = "MemoryError"

            End Select


            deviceId = response.Pdu.VbList(4).Value.ToString()
            Dim value5 As String
            value5 = response.Pdu.VbList(5).Value.ToString()
            Dim text6 As String
            ' The ESC-prefixed sequence is removed from the raw text before HexToString converts
            ' it, and the same is done for index 7.
            text6 = HexToString(response.Pdu.VbList(6).Value.ToString().Replace(Chr(27) & "&a80C", String.Empty))
            Dim text7 As String
            text7 = HexToString(response.Pdu.VbList(7).Value.ToString().Replace(Chr(27) & "&a80C", String.Empty))
            ' These four index values are converted with CType. A non-numeric answer raises
            ' InvalidCastException, which the outer handler does not take because it catches only
            ' SnmpException, so the exception leaves PollPrinter12 for its caller.
            blackCartridge = CType(response.Pdu.VbList(8).Value.ToString(), Int32)
            Dim remainingUnits As Int32
            remainingUnits = CType(response.Pdu.VbList(9).Value.ToString(), Int32)

            Dim markingCounter As Int32
            markingCounter = CType(response.Pdu.VbList(10).Value.ToString(), Int32)
            Dim pageCounter As Int32
            pageCounter = CType(response.Pdu.VbList(11).Value.ToString(), Int32)
            ' Each report row holds the device name, serial, date, device id, a metric label and
            ' its value, joined by the literal "{sep}" marker.
            _reportLines.Add(_deviceName & "{sep}" & _deviceSerial & "{sep}" & currentDate & "{sep}" & deviceId & "{sep}" & "BlackCartridge" & "{sep}" & CType(blackCartridge, String))
            _reportLines.Add(_deviceName & "{sep}" & _deviceSerial & "{sep}" & currentDate & "{sep}" & deviceId & "{sep}" & "BlackCatridgeEstimateRemainingUnits" & "{sep}" & CType(remainingUnits, String))
            _reportLines.Add(_deviceName & "{sep}" & _deviceSerial & "{sep}" & currentDate & "{sep}" & deviceId & "{sep}" & "BlackCatridgeEstimateMarkingCounter" & "{sep}" & CType(markingCounter, String))
            _reportLines.Add(_deviceName & "{sep}" & _deviceSerial & "{sep}" & currentDate & "{sep}" & deviceId & "{sep}" & "BlackPrinterPageCounter-44" & "{sep}" & CType(pageCounter, String))

            Dim yellowPageCounter As Int32
            ' Each QueryValueInt call is a separate request built from the same address, community
            ' and version, made after the first target has been closed.
            yellowPageCounter = QueryValueInt(address, community, version, "iso.3.6.1.2.1.43.11.1.1.9.1.6")
            Dim yellowRemainingPercentage As Int32
            yellowRemainingPercentage = QueryValueInt(address, community, version, "iso.3.6.1.2.1.43.11.1.1.9.1.1")
            Dim yellowCapacity As Int32
            yellowCapacity = QueryValueInt(address, community, version, "iso.3.6.1.2.1.43.11.1.1.9.1.3")
            Dim blackRemainingPercentage As Int32
            blackRemainingPercentage = QueryValueInt(address, community, version, "iso.3.6.1.2.1.43.11.1.1.9.1.4")
            Dim magentaRemainingPercentage As Int32
            magentaRemainingPercentage = QueryValueInt(address, community, version, "iso.3.6.1.2.1.43.11.1.1.9.1.8")
            Dim blackCapacity As Int32
            blackCapacity = QueryValueInt(address, community, version, "iso.3.6.1.2.1.43.11.1.1.9.1.2")
            Dim yellowPageCounter46, cyanPageCounter, magentaPageCounter, yellowPageCounter47, blackPageCounter45, blackPageCounter43 As Int32
            yellowPageCounter46 = QueryValueInt(address, community, version, "1.3.6.1.2.1.43.11.1.1.9.1.25")
            cyanPageCounter = QueryValueInt(address, community, version, "1.3.6.1.2.1.43.11.1.1.9.1.27")
            magentaPageCounter = QueryValueInt(address, community, version, "1.3.6.1.2.1.43.11.1.1.9.1.9")
            yellowPageCounter47 = QueryValueInt(address, community, version, "1.3.6.1.2.1.43.11.1.1.9.1.11")
            blackPageCounter45 = QueryValueInt(address, community, version, "1.3.6.1.2.1.43.11.1.1.9.1.7")
            blackPageCounter43 = QueryValueInt(address, community, version, "1.3.6.1.2.1.43.11.1.1.9.1.5")

            ' These twelve rows use the same six-field layout as the four above, in the order the
            ' values were fetched.
            _reportLines.Add(_deviceName & "{sep}" & _deviceSerial & "{sep}" & currentDate & "{sep}" & deviceId & "{sep}" & "YellowPrinterPageCounter" & "{sep}" & CType(yellowPageCounter, String))
            _reportLines.Add(_deviceName & "{sep}" & _deviceSerial & "{sep}" & currentDate & "{sep}" & deviceId & "{sep}" & "YellowCartridgeRemainingPercentage" & "{sep}" & CType(yellowRemainingPercentage, String))
            _reportLines.Add(_deviceName & "{sep}" & _deviceSerial & "{sep}" & currentDate & "{sep}" & deviceId & "{sep}" & "YellowCartridgeCapacity" & "{sep}" & CType(yellowCapacity, String))
            _reportLines.Add(_deviceName & "{sep}" & _deviceSerial & "{sep}" & currentDate & "{sep}" & deviceId & "{sep}" & "BlackCartridgeRemainingPercentage" & "{sep}" & CType(blackRemainingPercentage, String))
            _reportLines.Add(_deviceName & "{sep}" & _deviceSerial & "{sep}" & currentDate & "{sep}" & deviceId & "{sep}" & "MagentaCartridgeRemainingPercentage" & "{sep}" & CType(magentaRemainingPercentage, String))
            _reportLines.Add(_deviceName & "{sep}" & _deviceSerial & "{sep}" & currentDate & "{sep}" & deviceId & "{sep}" & "BlackCartridgeCapacity" & "{sep}" & CType(blackCapacity, String))
            _reportLines.Add(_deviceName & "{sep}" & _deviceSerial & "{sep}" & currentDate & "{sep}" & deviceId & "{sep}" & "YellowPrinterPageCounter-46" & "{sep}" & CType(yellowPageCounter46, String))
            _reportLines.Add(_deviceName & "{sep}" & _deviceSerial & "{sep}" & currentDate & "{sep}" & deviceId & "{sep}" & "CyanPrinterPageCounter" & "{sep}" & CType(cyanPageCounter, String))
            _reportLines.Add(_deviceName & "{sep}" & _deviceSerial & "{sep}" & currentDate & "{sep}" & deviceId & "{sep}" & "MagentaPrinterPageCounter" & "{sep}" & CType(magentaPageCounter, String))
            _reportLines.Add(_deviceName & "{sep}" & _deviceSerial & "{sep}" & currentDate & "{sep}" & deviceId & "{sep}" & "YellowPrinterPageCounter-47" & "{sep}" & CType(yellowPageCounter47, String))
            _reportLines.Add(_deviceName & "{sep}" & _deviceSerial & "{sep}" & currentDate & "{sep}" & deviceId & "{sep}" & "BlackPrinterPageCounter-45" & "{sep}" & CType(blackPageCounter45, String))
            _reportLines.Add(_deviceName & "{sep}" & _deviceSerial & "{sep}" & currentDate & "{sep}" & deviceId & "{sep}" & "BlackPrinterPageCounter-43" & "{sep}" & CType(blackPageCounter43, String))

            ' This block is kept separate so that a missing or non-numeric supply answer is logged
            ' and the poll still goes on to the alerts and the inventory save.
            Try

                supplyDescription = response.Pdu.VbList(12).Value.ToString()
                supplyColorName = String.Empty
                Dim supplyExtra As [String]
                supplyExtra = String.Empty
                supplyType = _dh.Toner

                Dim supplyMax As Int32 = CInt(response.Pdu.VbList(14).Value.ToString())
                Dim supplyLevel As Int32 = CInt(response.Pdu.VbList(13).Value.ToString())
                ' The percentage is the value at index 14 divided by the value at index 13, times
                ' 100. Because "/" works in Double, 50 and 200 give 0.25 and then 25. A zero at
                ' index 13 gives Infinity, and CInt then throws OverflowException, which the Catch
                ' below logs.
                supplyPercent = CInt(CInt(response.Pdu.VbList(14).Value.ToString()) / CInt(response.Pdu.VbList(13).Value.ToString()) * 100)
                supplyColor = _dh.Color_Black

                ' The detail row has eleven fields: the same four leading fields, then the black
                ' cartridge value, description, color name, extra text, supply type, percentage
                ' and color.
                _detailLines.Add(_deviceName & "{sep}" & _deviceSerial & "{sep}" & currentDate & "{sep}" & deviceId & "{sep}" & CType(blackCartridge, String) & "{sep}" & supplyDescription & "{sep}" & supplyColorName & "{sep}" & supplyExtra & "{sep}" & supplyType & "{sep}" & CType(supplyPercent, String) & "{sep}" & supplyColor)


                SaveSupplyLevel(_deviceName, _deviceSerial, currentTime, deviceModel, deviceType, deviceId, supplyType, supplyColor, supplyDescription, blackCartridge, supplyColorName, supplyPercent)


            Catch ex As Exception
                ' The error is framed by "{block}" lines before GravaLogError is called. The
                ' logged dates come from a fresh DateTime.Now, not the poll timestamp.
                _errorLog.Add("{block}")
                _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd") & " - SUPRIMENTOS NÃO AVALIADO")
                _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd") & " - ERRO: " & ex.Message)
                _errorLog.Add("{block}")
                GravaLogError()
            End Try
            ' Both alert lookups run whether or not the supply step succeeded. The event lookup
            ' also receives deviceId and the black cartridge value read above.
            Alertas = GetDeviceAlerts(address, community, version)
            Eventos = _deviceEvents.GetDeviceAlerts(address, community, version, deviceId, _deviceName, _deviceSerial, blackCartridge)

            Try

                ' WriteXMLData runs first, and if it throws, SaveInventoryReport is skipped and
                ' only the log block below records the failure.
                WriteXMLData(address, community, version, deviceType, deviceModel, deviceId, currentDate)

                SaveInventoryReport(_deviceName, _deviceSerial, currentDate, deviceType, deviceModel, deviceId, value5, value2, alertName, text6, text7, address, value1, trayNameOid, trayStatusOid)


            Catch ex As Exception
                _errorLog.Add("{block}")
                _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd") & " - POSSIBILIDADE DE DADOS INCONSISTENTES")
                _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd") & " - ERRO: " & ex.Message)
                _errorLog.Add("{block}")
                GravaLogError()
            End Try

        Catch ex As SnmpSharpNet.SnmpException
            ' Unlike the inner handlers, this block also writes the printer address to the log
            ' before the exception message.
            _errorLog.Add("{block}")
            _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd") & " - AVALIAÇÃO NÃO REALIZADA")
            _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd") & " - ERRO: " & address)
            _errorLog.Add(Format(DateTime.Now, "yyyy/MM/dd") & " - ERRO: " & ex.Message)
            _errorLog.Add("{block}")
            GravaLogError()
        End Try
    End Sub

End Class
